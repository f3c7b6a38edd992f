' Tests of non-tax receipts: form 录入 over fssr1 / fssr1.fssr2 and the forms it opens,
' driven through the forms' bindings and the tables' events.
Option Explicit On

Public Class ReceiptTests
    ''' <summary>A stock batch of category kind ('01' receipts, '02' vouchers) with these unused bill numbers.</summary>
    Friend Shared Sub Stock(kind As String, ParamArray nos As String())
        Dim b = DataTables("pjlyjl").AddNew()
        b("类别编号") = kind
        DataTables("pjlyjl").Save()
        For Each n In nos
            Dim r = DataTables("pjrk").AddNew()
            r("内码") = b("内码")
            r("票据号") = n
        Next
        DataTables("pjrk").Save()
    End Sub

    Friend Shared Sub Conf(key As String, value As String)
        DataTables("lsconf").Find("f_vkey='" & key & "'")("F_VAL") = value
        DataTables("lsconf").Save()
    End Sub

    Friend Shared Function Ctl(form As String, name As String) As Object
        Return Forms(form).Controls(name)
    End Function

    Friend Shared Sub Click(form As String, name As String)
        CType(Ctl(form, name), WinForm.Button).PerformClick()
    End Sub

    Private Shared Function Bill(no As String) As DataRow
        Return DataTables("pjrk").Find("票据号='" & no & "'")
    End Function

    ''' <summary>A saved receipt (内码 n, number no) with one line.</summary>
    Private Shared Sub Saved(no As String, n As Integer)
        Dim r = DataTables("fssr1").AddNew()
        r("内码") = n
        r("编号") = no
        DataTables("fssr1").Save()
        Dim l = DataTables("fssr2").AddNew()
        l("内码") = n
        l("金额") = 10
        DataTables("fssr2").Save()
    End Sub

    ''' <summary>Opens 录入 with bills 0005, 0006 in stock and adds a receipt (one line: 96 元/人 × 3).</summary>
    Private Shared Sub NewReceipt()
        OpenProject()
        Stock("01", "0005", "0006")
        Conf("init_rowfs", "1")
        Forms("录入").Open()
        Click("录入", "zjdj1")
        Dim l = Tables("fssr1.fssr2").Current
        l("项目编码") = "001"
        l("项目名称") = "资料费"
        l("标准") = "96 元/人"
        l("数量") = 3
        Ctl("录入", "ComboBox1").Value = "张三"
        Ctl("录入", "ComboBox6").Value = "李四"
    End Sub

    Private Shared Sub SaveReceipt()
        Answer(DialogResult.OK)
        Click("录入", "bc")
        Equal("保存成功!", LastMessage)
    End Sub

    <Test> Public Sub AddAndSave()
        NewReceipt()
        Dim r = Tables("fssr1").Current
        Equal("0005", r("编号"), "first unused bill")
        Equal(1, CInt(r("内码")), "内码 = max + 1")
        Equal(Date.Today, CDate(r("日期")))
        Equal("000001", Ctl("录入", "ComboBox3").Value, "default unit code")
        Equal(1, Tables("fssr1.fssr2").Rows.Count, "init_rowfs lines")
        Equal(288.0, CDbl(Tables("fssr1.fssr2").Current("金额")), "96 × 3")
        Answer(DialogResult.OK)
        Click("录入", "zjdj1")
        Equal("请点击保存按钮后再新增单据!", LastMessage)
        SaveReceipt()
        Dim b = Bill("0005")
        Check(CBool(b("已开否")), "bill 0005 issued")
        Equal("张三", b("开具单位"))
        Equal(Date.Today, CDate(b("开票日期")))
        Equal(288.0, CDbl(b("金额")))
        Check(Tables("fssr1").Current.Locked, "saved receipt locked")
        Click("录入", "zjdj1")
        Equal("0006", Tables("fssr1").Current("编号"), "next Add")
        Equal(2, CInt(Tables("fssr1").Current("内码")), "内码 = max + 1")
        Answer(DialogResult.Yes)
        Forms("录入").Close()
        Equal("确认不保存退出?", LastMessage)
        Equal(1, DataTables("fssr1").DataRows.Count, "unsaved receipt dropped")
    End Sub

    ''' <summary>Raises a control's Click (WinForms has no PerformClick but on buttons).</summary>
    Friend Shared Sub RaiseClick(c As Object)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c.BaseControl, {EventArgs.Empty})
    End Sub

    ''' <summary>Closes 录入 without saving the new receipt.</summary>
    Private Shared Sub Discard()
        Answer(DialogResult.Yes)
        Forms("录入").Close()
    End Sub

    <Test> Public Sub Lines()
        NewReceipt()
        Answer(DialogResult.OK)
        Click("录入", "Button10")
        Equal("软件未注册不能增加分录!", LastMessage)
        Answer(DialogResult.OK)
        Tables("fssr1.fssr2").Current("标准") = "9x"
        Check(LastMessage.StartsWith("66标准字段格式不正确"), "标准 refused")
        Check(Tables("fssr1.fssr2").Current.IsNull("标准"), "标准 cleared")
        Tables("fssr1.fssr2").Current("标准") = "2.5 元/人"
        Equal(7.5, CDbl(Tables("fssr1.fssr2").Current("金额")), "3 × 2.5")
        Tables("录入_Table1").RaiseCellEvent("MouseEnterCell", "标准")
        Check(Tables("录入_Table1").Grid.Rows(0).Cells("标准").ToolTipText.StartsWith("此标准格式"), "tooltip on 标准")
        Dim x = DataTables("sfxm").AddNew()
        x("项目编码") = "002" : x("项目名称") = "证书费" : x("单位") = "本" : x("标准") = "20"
        Tables("录入_Table1").RaiseCellEvent("CellButtonClick", "项目编码")
        Check(Forms("录入_选择项目").Opened, "item picker opened")
        Tables("录入_选择项目_table1").RaiseCellEvent("DoubleClick", "项目名称")
        Check(Not Forms("录入_选择项目").Opened, "picker closed")
        Equal("证书费", Tables("fssr1.fssr2").Current("项目名称"))
        Equal(60.0, CDbl(Tables("fssr1.fssr2").Current("金额")), "3 × 20")
        Tables("录入_Table1").RaiseCellEvent("PrepareEdit", "单位")
        Check(Tables("录入_Table1").Cols("单位").ComboList.Contains("件"), "unit list from jldw")
        Answer(DialogResult.Yes)
        Click("录入", "Button01")
        Equal(0, Tables("fssr1.fssr2").Rows.Count, "line deleted")
        Discard()
    End Sub

    <Test> Public Sub PayerAndPeople()
        NewReceipt()
        Dim p = DataTables("jkrwh").AddNew()
        p("分组一") = "一级" : p("分组二") = "2班" : p("缴款人") = "王五"
        Dim a = DataTables("jbrxx").AddNew()
        a("分组") = "财务组" : a("姓名") = "钱七"
        Dim j = DataTables("lrcz").AddNew()
        j("临时列名") = "JBR" : j("临时项目") = "赵六"
        Ctl("录入", "DropBox2").OpenDropDown()
        Tables("录入_选择交款人_table1").RaiseCellEvent("DoubleClick", "缴款人")
        Check(Not Forms("录入_选择交款人").Opened, "payer picker closed")
        Equal("王五(一级-2班)", Tables("fssr1").Current("交款人"))
        Equal("2班", Tables("fssr1").Current("分组二"))
        Ctl("录入", "ComboBox5").OpenDropDown()
        Equal("赵六", Ctl("录入", "ComboBox5").ComboList, "agent list")
        Ctl("录入", "DropBox1").OpenDropDown()
        Answer(DialogResult.OK)
        Ctl("录入_选择经办人", "TreeView1").ClickNode("财务组")
        Equal("请选择人员", LastMessage)
        Ctl("录入_选择经办人", "TreeView1").ClickNode("财务组\钱七")
        Equal("钱七", Tables("fssr1").Current("经办人"))
        Equal("财务组", Tables("fssr1").Current("经办人分组"))
        Check(Not Forms("录入_选择经办人").Opened, "agent picker closed")
        Discard()
    End Sub

    <Test> Public Sub BillNumber()
        NewReceipt()
        Ctl("录入", "ComboBox2").OpenDropDown()
        Equal("0005|0006", Ctl("录入", "ComboBox2").ComboList)
        Saved("0009", 9)
        Answer(DialogResult.OK)
        Ctl("录入", "ComboBox2").Value = "0009"
        Equal("您选择的票据号已经开具或者作废,请重新选择!", LastMessage)
        Check(Tables("fssr1").Current.IsNull("编号"), "used number cleared")
        Discard()
    End Sub

    <Test> Public Sub SaveRefused()
        NewReceipt()
        Ctl("录入", "ComboBox1").Value = Nothing
        Click("录入", "bc")
        Equal("缴款人不能为空", Ctl("录入", "ComboBox1").Error)
        Check(Not CBool(Bill("0005")("已开否")), "bill not issued")
        Discard()
    End Sub

    <Test> Public Sub ModifyAndGuards()
        NewReceipt()
        SaveReceipt()
        Answer(DialogResult.OK)
        RaiseClick(Ctl("录入", "ComboBox1"))
        Equal("当前单据已经保存,如要修改单击修改按钮", LastMessage)
        Answer(DialogResult.OK)
        Click("录入", "xg")
        Equal("当前单据已经可以修改", LastMessage)
        Check(Not Tables("fssr1").Current.Locked, "unlocked")
        Ctl("录入", "ComboBox2").Value = "0006"
        Answer(DialogResult.OK, DialogResult.OK)
        Click("录入", "bc")
        Equal("已经将原单号:0005改为:0006", Messages(Messages.Count - 2))
        Check(Not CBool(Bill("0005")("已开否")) AndAlso CBool(Bill("0006")("已开否")), "0005 freed, 0006 issued")
        Answer(DialogResult.OK)
        Ctl("录入", "ComboBox2").RaiseKeyDown(Keys.F12)
        Check(CBool(Vars("del_shenhedj")), "F12 allows editing")
        Tables("fssr1").Current.DataRow.Locked = False
        Tables("fssr1").Current("审核") = True
        Equal("审核", CType(Tables("fssr1").RaiseCellEvent("DrawCell", "编号"), DrawCellEventArgs).Style)
        Answer(DialogResult.No)
        Forms("录入").Close()
        Check(Forms("录入").Opened, "closing unsaved refused")
        Tables("fssr1").Current.DataRow.Reject()
    End Sub

    <Test> Public Sub Audit()
        NewReceipt()
        SaveReceipt()
        Answer(DialogResult.Yes)
        Click("录入", "shdj")
        Dim r = Tables("fssr1").Current
        Check(CBool(r("审核")) AndAlso Object.Equals(Date.Today, r("审核日期")), "audited today")
        Equal(DataRowState.Unchanged, r.DataRow.RowState, "saved")
    End Sub

    <Test> Public Sub DeleteAndBrowse()
        NewReceipt()
        SaveReceipt()
        Dim d = Tables("fssr1").Current.DataRow
        d.Locked = False
        d("审核") = True
        d.Locked = True
        Answer(DialogResult.OK)
        Click("录入", "scdj")
        Equal("此单据已经审核不允许删除", LastMessage)
        Saved("0001", 1)
        Tables("fssr1").Position = 0
        Answer(DialogResult.OK)
        Click("录入", "xs")
        Equal("已经是第一张了", LastMessage)
        Click("录入", "cz")
        Tables("录入_查找单据_table1").Position = Tables("录入_查找单据_table1").FindRow("编号='0001'")
        Click("录入_查找单据", "dw")
        Equal("0001", Tables("fssr1").Current("编号"), "found receipt")
        Tables("fssr1").Current("作废") = True
        Equal("作废.png", Ctl("录入", "PictureBox1").File)
        Tables("fssr1").Current("作废") = False
        Tables("fssr1").Position = Tables("fssr1").FindRow("编号='0005'")
        Answer(DialogResult.OK, DialogResult.Yes)
        Ctl("录入", "ComboBox2").RaiseKeyDown(Keys.F12)
        Click("录入", "scdj")
        Equal(Nothing, DataTables("fssr1").Find("编号='0005'"), "receipt deleted")
        Check(DataTables("fssr2").Find("项目名称='资料费'") Is Nothing, "its saved line deleted")
        Check(Not CBool(Bill("0005")("已开否")), "bill 0005 freed")
        Click("录入", "dy")
        Check(Forms("fssr_DY").Opened, "print positions opened")
    End Sub

    <Test> Public Sub Templates()
        NewReceipt()
        SaveReceipt()
        Conf("fsmbzj", "Y")
        DataTables("fsmb1").ReplaceFor("默认", False)
        DataTables("fsmb1").Save()
        Answer(DialogResult.OK)
        Click("录入", "zjdj1")
        Equal("未设置默认模板,请到模板功能下设置默认模板", LastMessage)
        Equal(1, Tables("fssr1").Rows.Count, "no receipt half made")
        Conf("fsmbzj", "N")
        Click("录入", "zjdj1")
        Dim tv = Ctl("录入_模板选择", "TreeView1")
        tv.ClickNode("1")
        Check(Forms("录入_模板选择").Opened, "a template number is no choice")
        tv.ClickNode("1\默认模板")
        Check(Not Forms("录入_模板选择").Opened, "chooser closed")
        Equal("资料费", Tables("fssr1.fssr2").Current("项目名称"), "template line copied")
        Discard()
        Forms("模板设置").Open()
        Click("模板设置", "Button4")
        Ctl("模板选择", "TreeView1").ClickNode("1\默认模板")
        Check(Not Forms("模板选择").Opened, "模板选择 closed")
        Equal("默认模板", Tables("fsmb1").Current("模板名称"))
    End Sub
End Class
