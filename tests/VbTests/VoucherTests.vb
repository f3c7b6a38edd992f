' Tests of fund-transfer vouchers: ZJWL_录入 over zjwl1 / zjwl1.zjwl2, its finder, wl_查询.
Option Explicit On
Imports R = ReceiptTests

Public Class VoucherTests
    Private Shared Function Issued(no As String) As Boolean
        Return CBool(DataTables("pjrk").Find("票据号='" & no & "'")("已开否"))
    End Function

    Private Shared Sub Voucher(no As String, payer As String)
        Dim v = DataTables("zjwl1").AddNew()
        v("编号") = no : v("付款人") = payer : v("日期") = Date.Today
        DataTables("zjwl1").Save()
    End Sub

    ''' <summary>Picks an item from a combo box's list, as the user does.</summary>
    Private Shared Sub Pick(box As String, item As String)
        Dim c = R.Ctl("ZJWL_录入", box)
        c.OpenDropDown()
        Dim cb = CType(c.BaseControl, ComboBox)
        cb.SelectedIndex = cb.Items.IndexOf(item)
    End Sub

    <Test> Public Sub AddSaveModifyDelete()
        OpenProject()
        R.Stock("02", "1001", "1002", "1003")
        Dim v = DataTables("zjwl1").AddNew()
        v("编号") = "0999" : v("经办人") = "王五" : v("复核人") = "李四"
        DataTables("zjwl1").Save()
        Forms("ZJWL_录入").Open()
        R.Click("ZJWL_录入", "zj")
        Equal(1, Tables("zjwl1.zjwl2").Rows.Count, "init_rowzj lines")
        Dim no = R.Ctl("ZJWL_录入", "ComboBox2")
        no.OpenDropDown()
        Equal("1001|1002|1003", no.ComboList)
        Dim f = DataTables("fssr1").AddNew()
        f("编号") = "1009"
        DataTables("fssr1").Save()
        Answer(DialogResult.OK)
        no.Value = "1009"
        Equal("您选择的票据号已经开具或者作废,请重新选择!", LastMessage)
        Equal(Nothing, no.Value, "used number cleared")
        no.Value = "1001"
        Pick("ComboBox5", "王五")
        Pick("ComboBox6", "李四")
        Tables("zjwl1.zjwl2").Current("收款项目") = "押金"
        Tables("zjwl1.zjwl2").Current("金额") = 100
        R.Ctl("ZJWL_录入", "DateTimePicker1").Value = Date.Today
        R.Click("ZJWL_录入", "bc")
        Equal("付款人为必填项,请输入后再保存", R.Ctl("ZJWL_录入", "ComboBox1").Error, "refused")
        R.Ctl("ZJWL_录入", "ComboBox1").Value = "某公司"
        Answer(DialogResult.OK)
        R.Click("ZJWL_录入", "bc")
        Equal("保存成功!", LastMessage)
        Dim b = DataTables("pjrk").Find("票据号='1001'")
        Check(Issued("1001") AndAlso "某公司" = CStr(b("开具单位")) AndAlso CDbl(b("金额")) = 100, "bill 1001 issued")
        Answer(DialogResult.OK)
        R.Click("ZJWL_录入", "xg")
        Equal("当前单据已经可以修改", LastMessage)
        no.Value = "1002"
        Answer(DialogResult.OK, DialogResult.OK)
        R.Click("ZJWL_录入", "bc")
        Equal("已经将原单号:1001改为:1002", Messages(Messages.Count - 2))
        Check(Not Issued("1001") AndAlso Issued("1002"), "1001 freed, 1002 issued")
        R.Click("ZJWL_录入", "zj")
        Pick("ComboBox5", "王五")
        Pick("ComboBox6", "李四")
        no.Value = "1003"
        Tables("zjwl1.zjwl2").Current("收款项目") = "押金"
        Tables("zjwl1.zjwl2").Current("金额") = 50
        R.Ctl("ZJWL_录入", "ComboBox1").Value = "某公司"
        R.Ctl("ZJWL_录入", "DateTimePicker1").Value = Date.Today
        Answer(DialogResult.OK)
        R.Click("ZJWL_录入", "bc")
        Equal("保存成功!", LastMessage, "the same people picked again")
        Check("王五李四" = CStr(Tables("zjwl1").Current("经办人")) & CStr(Tables("zjwl1").Current("复核人")), "picks reach the voucher")
        R.Click("ZJWL_录入", "xs")
        Answer(DialogResult.Yes)
        R.Click("ZJWL_录入", "scdj")
        Equal(2, DataTables("zjwl1").DataRows.Count, "voucher deleted")
        Check(Not Issued("1002"), "1002 freed")
    End Sub

    <Test> Public Sub BrowseFind()
        Dim folder = OpenProject()
        Forms("ZJWL_录入").Open()
        R.RaiseClick(R.Ctl("ZJWL_录入", "ComboBox1"))
        Voucher("1001", "甲")
        Voucher("1002", "乙")
        Tables("zjwl1").Position = 1
        Answer(DialogResult.OK)
        R.Click("ZJWL_录入", "xx")
        Equal("已经是最后一张了", LastMessage)
        R.Click("ZJWL_录入", "xs")
        Equal("1001", Tables("zjwl1").Current("编号"))
        Tables("zjwl1").Current("审核") = True
        Equal("审核.jpg", R.Ctl("ZJWL_录入", "PictureBox1").File)
        DataTables("zjwl1").Save()
        R.Click("ZJWL_录入", "cz")
        Dim t = Tables("zjwl_查找单据_table1")
        t.Position = t.FindRow("编号='1002'")
        R.Click("zjwl_查找单据", "dw")
        Equal("1002", Tables("zjwl1").Current("编号"), "found voucher")
        Check(Not Forms("zjwl_查找单据").Opened, "finder closed")
        Dim l = DataTables("zjwl2").AddNew()
        l("内码") = Tables("zjwl1").Current("内码") : l("金额") = 5
        l.Locked = True
        DataTables("zjwl2").Save()
        Answer(DialogResult.OK, DialogResult.Yes)
        R.Ctl("ZJWL_录入", "ComboBox2").RaiseKeyDown(Keys.F12)
        R.Click("ZJWL_录入", "scdj")
        Equal(1L, MaintenanceTests.Db(folder, "select count(*) from zjwl1"), "voucher 1002, no bill of its number, deleted and saved")
        Equal(0L, MaintenanceTests.Db(folder, "select count(*) from zjwl2"), "its saved line too")
    End Sub

    <Test> Public Sub Query()
        OpenProject()
        Voucher("1001", "甲")
        Voucher("2001", "乙")
        Forms("wl_查询").Open()
        R.Ctl("wl_查询", "ComboBox1").OpenDropDown()
        Check(R.Ctl("wl_查询", "ComboBox1").ComboList Like "*甲*" AndAlso R.Ctl("wl_查询", "ComboBox1").ComboList Like "*乙*", "payer list")
        R.Ctl("wl_查询", "TextBox1").Value = "200"
        R.Click("wl_查询", "cx")
        Dim t = Tables("wl_查询_Table1")
        Equal(1, t.Rows.Count, "filtered")
        t.Position = 0
        Equal("2001", Tables("zjwl1").Current("编号"), "zjwl1 follows")
        t.RaiseCellEvent("DoubleClick", "编号")
        Check(Forms("wl_联查").Opened, "wl_联查 opened")
        R.Click("wl_查询", "qk")
        Equal(Nothing, R.Ctl("wl_查询", "TextBox1").Value, "cleared")
        Answer(DialogResult.OK)
        R.Click("wl_查询", "dc")
        Equal("未注册版本不提供数据导出功能!", LastMessage)
    End Sub
End Class
