' Tests of the queries: FS_查询, FS_交款人统计, FS_经办人统计, the grid exports, the item keyword filter and
' the digit-only key filter.
Public Class QueryTests
    ''' <summary>A saved receipt (fssr1) with one line (fssr2) of the given item and amount.</summary>
    Private Shared Sub Receipt(no As String, day As Date, g1 As String, jbr As String, item As String, amount As Double)
        Dim r = DataTables("fssr1").AddNew()
        r("编号") = no : r("日期") = day : r("交款人") = "张三" : r("分组一") = g1 : r("分组二") = "一班"
        r("经办人分组") = "财务" : r("经办人") = jbr : r("作废") = False
        Dim l = DataTables("fssr2").AddNew()
        l("内码") = r("内码") : l("项目编码") = "01" : l("项目名称") = item : l("标准") = CStr(amount) : l("数量") = 1 : l("金额") = amount
        DataTables("fssr1").Save()
        DataTables("fssr2").Save()
    End Sub

    Private Shared ReadOnly Day1 As Date = New Date(Date.Today.Year, Date.Today.Month, 1)

    Private Shared Sub SomeReceipts()
        OpenProject()
        Receipt("F0001", Day1, "小学部", "李四", "学费", 100)
        Receipt("F0002", Day1.AddDays(1), "中学部", "王五", "书费", 50)
        Receipt("F0003", Day1.AddYears(-1), "中学部", "王五", "书费", 7)
    End Sub

    ''' <summary>The value of a column in the 总计 row of a cross table.</summary>
    Private Shared Function GrandTotal(form As String, col As String) As Double
        Dim dt = Tables(form & "_table1").DataTable.BaseTable
        Return CDbl(dt.Rows(dt.Rows.Count - 1)(col))
    End Function

    <Test> Public Sub Query()
        SomeReceipts()
        Dim f = Open("FS_查询")
        Equal(2, Tables("FS_查询_Table1").Rows.Count, "this month's receipts")
        SetValues(f, "TextBox1", "F0002")
        Click(f, "Button1")
        Equal(1, Tables("FS_查询_Table1").Rows.Count, "by number")
        Equal("F0002", Tables("FS_查询_Table1").Current("编号"))
        Dim agents = CType(f.Controls("ComboBox2"), Foxtable.WinForm.ComboBox)
        agents.OpenDropDown()
        Equal("李四|王五", agents.ComboList)
        Answer(DialogResult.OK)
        Click(f, "Button2")
        Equal("未注册版本不提供数据导出功能!", LastMessage)
    End Sub

    <Test> Public Sub PayerCrossTable()
        SomeReceipts()
        Dim f = Open("FS_交款人统计")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("请选择查询开始日期和结束日期", LastMessage)
        SetValues(f, "DateTimePicker1", Day1.AddYears(-1), "DateTimePicker2", Day1.AddMonths(1).AddDays(-1))
        Click(f, "Button1")
        Equal(157.0, GrandTotal("FS_交款人统计", "总计_开票金额"))
        Equal(100.0, GrandTotal("FS_交款人统计", "小学部_开票金额"))
        Click(f, "Button2")
        Equal(57.0, GrandTotal("FS_交款人统计", "中学部_开票金额"))
    End Sub

    <Test> Public Sub AgentCrossTable()
        SomeReceipts()
        Dim f = Open("FS_经办人统计")
        SetValues(f, "DateTimePicker1", Day1, "DateTimePicker2", Day1.AddMonths(1).AddDays(-1))
        f.Controls("CheckBox1").Value = True
        Click(f, "Button1")
        Equal(150.0, GrandTotal("FS_经办人统计", "总计_开票金额"))
        Equal(50.0, GrandTotal("FS_经办人统计", "财务_王五_开票金额"))
        Click(f, "Button2")
        Equal(100.0, GrandTotal("FS_经办人统计", "财务_李四_开票金额"))
        SetValues(f, "DateTimePicker2", Nothing)
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("请选择查询开始日期和结束日期", LastMessage)
    End Sub

    <Test> Public Sub ExportRefusedUnregistered()
        OpenProject()
        For Each form In {"FS_经办人统计", "FS_交款人统计"}
            Dim f = Open(form)
            Answer(DialogResult.OK)
            Click(f, "Button3")
            Equal("未注册版本不提供数据导出功能!", LastMessage)
        Next
    End Sub

    <Test> Public Sub KeywordAndDigitFilters()
        OpenProject()
        For Each n In {"学费", "住宿费", "书本费"}
            DataTables("sfxm").AddNew()("项目名称") = n
        Next
        Dim f = Open("收费项目列表")
        SetValues(f, "TextBox1", "费")
        Equal(3, Tables("收费项目列表_table1").Rows.Count)
        SetValues(f, "TextBox1", "宿")
        Equal(1, Tables("收费项目列表_table1").Rows.Count)
        Equal("住宿费", Tables("收费项目列表_table1").Current("项目名称"))
        Dim p = Open("参数配置")
        Equal(Nothing, p.Controls("TextBox1").RaiseKeyPress("x"), "letter refused")
        Equal("7", p.Controls("TextBox1").RaiseKeyPress("7"))
    End Sub
End Class
