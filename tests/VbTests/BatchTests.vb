' Tests of batch issue and printing: 录入_批量 and its pickers, 批量打印, 不存档打印, fssr_DY, zjwl_DY.
Option Explicit On
Imports R = ReceiptTests

Public Class BatchTests
    Private Shared Sub Payer(g1 As String, g2 As String, name As String)
        Dim p = DataTables("jkrwh").AddNew()
        p("分组一") = g1 : p("分组二") = g2 : p("缴款人") = name
    End Sub

    <Test> Public Sub BatchIssue()
        OpenProject()
        R.Stock("01", "0005", "0006")
        Payer("一级", "2班", "王五")
        Payer("一级", "3班", "赵六")
        Payer("二级", "1班", "孙七")
        Forms("录入_批量").Open()
        Equal(",", R.Ctl("录入_批量", "TextBox1").RaiseKeyPress("，"), "only commas")
        R.Click("录入_批量", "xzjkr")
        R.Click("录入_批量_select_skr", "qx")
        Answer(DialogResult.OK)
        R.Click("录入_批量_select_skr", "qd")
        Equal("王五(一级-2班),赵六(一级-3班),", R.Ctl("录入_批量", "TextBox1").Value, "payers of group 一级")
        Equal("本次批量生成的票据数为:2张", R.Ctl("录入_批量", "TextBox2").Text)
        R.Click("录入_批量", "xzpjh")
        For k = 1 To 2
            For Each i As ListViewItem In CType(R.Ctl("录入_批量_select_pjh", "ListView1").BaseControl, ListView).Items
                i.Selected = True
            Next
            R.Click("录入_批量_select_pjh", "yx")
            If k = 1 Then R.Click("录入_批量_select_pjh", "qbzx")
        Next
        Equal(2, R.Ctl("录入_批量_select_pjh", "ListView2").Rows.Count, "chosen, after all went back once")
        Answer(DialogResult.OK)
        R.Click("录入_批量_select_pjh", "qd")
        Equal("0005,0006,", R.Ctl("录入_批量", "TextBox3").Value, "numbers")
        R.Click("录入_批量", "zjfl")
        Dim l = Tables("temp_print").Current
        l("项目编码") = "001" : l("项目名称") = "资料费" : l("标准") = "50" : l("数量") = 1
        R.Ctl("录入_批量", "ComboBox3").Value = "000001"
        R.Ctl("录入_批量", "DateTimePicker1").Value = Date.Today
        R.Ctl("录入_批量", "TextBox3").Value = "0005,"
        Answer(DialogResult.OK)
        R.Click("录入_批量", "bc")
        Equal("您输入的交款人的个数与所选择的票据号码个数不匹配,请重新选择!", LastMessage)
        R.Ctl("录入_批量", "TextBox3").Value = "0005,0006,"
        Answer(DialogResult.OK)
        R.Click("录入_批量", "bc")
        Equal("2张票据保存成功!", LastMessage)
        Dim f = DataTables("fssr1").Find("编号='0006'")
        Check(f IsNot Nothing AndAlso "赵六(一级-3班)" = CStr(f("交款人")) AndAlso "3班" = CStr(f("分组二")), "receipt 0006")
        Equal(1, f.GetChildRows("fssr2").Count, "its line")
        Dim b = DataTables("pjrk").Find("票据号='0006'")
        Check(CBool(b("已开否")) AndAlso CDbl(b("金额")) = 50, "bill 0006 issued")
        R.Stock("01", "0007", "0008")
        R.Ctl("录入_批量", "TextBox1").Value = "赵一,钱二,"
        R.Ctl("录入_批量", "TextBox3").Value = "0007,0008,"
        Answer(DialogResult.OK)
        R.Click("录入_批量", "bc")
        Equal("2张票据保存成功!", LastMessage, "typed payers")
        f = DataTables("fssr1").Find("编号='0008'")
        Check(f IsNot Nothing AndAlso "钱二" = CStr(f("交款人")) AndAlso f.IsNull("分组一"), "receipt 0008, no groups")
        R.Click("录入_批量", "dy")
        Equal(2, Tables("批量打印_Table1").Rows.Count, "the batch to print")
        R.Stock("01", "1", "10")
        R.Ctl("录入_批量", "TextBox1").Value = "周八,"
        R.Ctl("录入_批量", "TextBox3").Value = "1,"
        For Each said In {"1张票据保存成功!", "当前批次票据已经开具,无须重复保存!"}
            Answer(DialogResult.OK)
            R.Click("录入_批量", "bc")
            Equal(said, LastMessage, "bill 1 issued once, 10 still free")
        Next
    End Sub

    <Test> Public Sub BatchPrint()
        OpenProject()
        For Each n In {"0001", "0002"}
            Dim r = DataTables("fssr1").AddNew()
            r("编号") = n
            r("作废") = (n = "0002")
        Next
        DataTables("fssr1").Save()
        Forms("批量打印").Open()
        Dim t = Tables("批量打印_Table1")
        Equal(1, t.Rows.Count, "today's, not voided")
        R.Ctl("批量打印", "CheckBox1").Checked = False
        R.Ctl("批量打印", "CheckBox2").Checked = True
        Equal(2, t.Rows.Count, "today's")
        R.Click("批量打印", "qx")
        Equal(2, t.GetCheckedRows().Count, "all ticked")
        Answer(DialogResult.OK)
        R.Click("批量打印", "button3")
        Equal("未注册版不支持批量审核!", LastMessage)
        R.Ctl("批量打印", "TextBox3").Value = "0002"
        R.Click("批量打印", "cx")
        Equal("0002", t.Rows(0)("编号"))
    End Sub

    <Test> Public Sub NoArchivePrint()
        OpenProject()
        Forms("不存档打印").Open()
        Dim c = R.Ctl("不存档打印", "TextBox1")
        Equal(Nothing, c.RaiseKeyPress("；"), "only the comma")
        Equal(",", c.RaiseKeyPress("，"), "Chinese comma typed as English")
        c.Value = "a,b,c,"
        Equal("本次批量打印的票据数为:3张", R.Ctl("不存档打印", "TextBox2").Text)
        R.Ctl("不存档打印", "CheckBox1").Checked = True
        Check(Not c.Enabled AndAlso R.Ctl("不存档打印", "NumericComboBox1").Enabled, "count box instead of payers")
        R.Ctl("不存档打印", "NumericComboBox1").Value = 4
        Equal("本次批量打印的票据数为:4张【交款人留空】", R.Ctl("不存档打印", "TextBox2").Text)
        For i = 1 To 5
            R.Click("不存档打印", "zjfl")
        Next
        Answer(DialogResult.OK)
        R.Click("不存档打印", "zjfl")
        Equal("此单据最大只能增加到5行!", LastMessage)
        Answer(DialogResult.Yes)
        R.Click("不存档打印", "scfl")
        Equal(4, Tables("temp_print").Rows.Count)
    End Sub

    <Test> Public Sub PrintPositions()
        OpenProject()
        DataTables("fssr1").AddNew()("日期") = #3/15/2025#
        Forms("fssr_DY").Open()
        Equal("2025-3-15", R.Ctl("fssr_DY", "nian").Text & "-" & R.Ctl("fssr_DY", "yue").Text & "-" & R.Ctl("fssr_DY", "ri").Text)
        Equal("30", R.Ctl("fssr_DY", "0101X").Value)
        Check(R.Ctl("fssr_DY", "chb0120").Checked AndAlso Not R.Ctl("fssr_DY", "chb0120").Enabled, "chb0120 forced")
        R.Ctl("fssr_DY", "0113Y").Value = "50"
        Equal("50", R.Ctl("fssr_DY", "0110Y").Value, "Y copied")
        Answer(DialogResult.OK)
        R.Click("fssr_DY", "bc")
        Equal(50.0, CDbl(DataTables("print_conf").Find("F_num='0110'")("F_Y")), "saved")
        Forms("zjwl_DY").Open()
        R.Ctl("zjwl_DY", "0206Y").Value = "77"
        Equal("77", R.Ctl("zjwl_DY", "0208Y").Value, "Y copied")
        R.Ctl("zjwl_DY", "0209Y").Value = "88"
        Equal("88", R.Ctl("zjwl_DY", "0210Y").Value, "0209Y copied")
        R.Ctl("zjwl_DY", "chb0211").Checked = True
        Answer(DialogResult.OK)
        R.Click("zjwl_DY", "bc")
        Dim p = DataTables("print_conf").Find("F_num='0211'")
        Check("1" = CStr(p("F_P")) AndAlso CDbl(DataTables("print_conf").Find("F_num='0207'")("F_Y")) = 77, "saved")
    End Sub
End Class
