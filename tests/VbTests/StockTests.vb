' Tests of bill stock (票据入库列表, 批量入库, context menu "modify", 票据类型, 单位资料), and FormSteps: the few
' steps the form tests share (open a form, click a control, set a value).
Imports System.Reflection
Imports WF = Foxtable.WinForm

Public Module FormSteps
    Public Function Open(name As String) As WF.Form
        OO_00oOO.Forms(name).Open()
        Return OO_00oOO.Forms(name)
    End Function

    ''' <summary>Raises the WinForms Click of a control as the user's click does (also on a tab page not shown).</summary>
    Public Sub Click(f As WF.Form, name As String)
        Raise(CType(f.Controls(name).BaseControl, Control), "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Raises a WinForms event of a control through its On method ("OnClick", "OnKeyDown", "OnEnter").</summary>
    Public Sub Raise(c As Control, onMethod As String, e As EventArgs)
        GetType(Control).GetMethod(onMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    Public Sub SetValues(f As WF.Form, ParamArray nameValues As Object())
        For i = 0 To nameValues.Length - 1 Step 2
            f.Controls(CStr(nameValues(i))).Value = nameValues(i + 1)
        Next
    End Sub

    ''' <summary>Stocks bills start..end through 批量入库 (answers its message); returns the form.</summary>
    Public Function StockIn(first As String, last As String, ParamArray answers As Object()) As WF.Form
        Dim f = Open("批量入库")
        SetValues(f, "ComboBox3", "01", "TextBox1", first, "TextBox2", last)
        Answer(If(answers.Length = 0, {DialogResult.OK}, answers))
        Click(f, "Button1")
        Return f
    End Function
End Module

Public Class StockTests
    <Test> Public Sub BatchStockIn()
        OpenProject()
        Dim f = StockIn("0098", "0102")
        Equal("此次入库的单据数量是:5张", f.Controls("Label1").Text)
        Equal(5, DataTables("pjrk").Select("票据号 In ('0098','0099','0100','0101','0102')").Count, "stocked bills")
        Dim batch = DataTables("pjlyjl").Find("起始号 = '0098'")
        Check(batch IsNot Nothing AndAlso batch("终止号") = "0102" AndAlso batch.RowState = DataRowState.Unchanged, "saved batch")
        Equal(5, batch.GetChildRows("pjrk").Count, "bills of the batch")
        Check(Not f.Opened, "form closed")
        Equal(Nothing, f.Controls("TextBox1").RaiseKeyPress("a"), "letter refused")
    End Sub

    <Test> Public Sub BatchStockInRefused()
        OpenProject()
        Dim f = Open("批量入库")
        SetValues(f, "TextBox1", "1", "TextBox2", "5")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("票据类型不能为空,请检查", LastMessage)
        SetValues(f, "ComboBox3", "01", "TextBox2", "1001")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("入库数量请不要超过1000张!", LastMessage)
        StockIn("0200", "0201")
        Dim n = DataTables("pjrk").DataRows.Count
        StockIn("0201", "0203")
        Equal("系统中已经存在编号为:201的票据号,请勿重复入库!", LastMessage)
        Equal(n, DataTables("pjrk").DataRows.Count, "nothing stocked")
    End Sub

    <Test> Public Sub DeleteBatch()
        OpenProject()
        StockIn("300", "302")
        StockIn("400", "401")
        Dim f = Open("票据入库列表")
        Dim t = Tables("票据入库列表_Table1")
        t.Position = t.FindRow(DataTables("pjlyjl").Find("起始号 = '400'"))
        Tables("pjlyjl.pjrk").Current("已开否") = True
        Answer(DialogResult.OK)
        Click(f, "Button2")
        Equal("本次入库单据已经发生业务不允许删除!", LastMessage)
        t.Position = t.FindRow(DataTables("pjlyjl").Find("起始号 = '300'"))
        Answer(DialogResult.Yes, DialogResult.OK)
        Click(f, "Button2")
        Check(DataTables("pjlyjl").Find("起始号 = '300'") Is Nothing, "batch 300 deleted")
        Equal(2, DataTables("pjrk").DataRows.Count, "its bills deleted with it")
        Dim b = DataTables("pjlyjl").Find("起始号 = '400'"), bills = b.GetChildRows("pjrk")
        bills(0)("开具单位") = "某单位" : bills(0)("金额") = 50 ' issued, as 002's saves write it
        bills(1)("作废") = True : bills(1)("作废日期") = Date.Today ' voided, as 005 writes it
        Equal("1 1 0 1 50", String.Join(" ", b("开票张数"), b("作废张数"), b("未开张数"), b("正常张数"), b("正常金额")), "the batch's counts")
        Answer(DialogResult.OK)
        Click(f, "Button4")
        Equal("有未保存的数据,请保存或者删除后再退出", LastMessage)
        Check(f.Opened, "exit refused while unsaved")
    End Sub

    <Test> Public Sub VoidAndRestore()
        OpenProject()
        StockIn("500", "501")
        Open("票据入库列表")
        Dim pjrk = Tables("票据入库列表_Table2")
        Dim menu = pjrk.ShowContextMenu(New Drawing.Point(5, 5))
        Check(menu Is OO_00oOO.ContextMenus("modify"), "a user's menu")
        menu.Close()
        Answer(DialogResult.Yes)
        menu.Items(0).PerformClick()
        Dim r = pjrk.Current
        Check(r("作废") = True AndAlso r("作废日期") = Date.Today, "voided today")
        Check(CStr(r("备注说明")).Contains("本张票据人为作废"), "void note")
        Equal("作废", CType(pjrk.RaiseCellEvent("DrawCell", "票据号"), DrawCellEventArgs).Style, "void style")
        Answer(DialogResult.Yes)
        menu.Items(1).PerformClick()
        Check(r("作废") = False AndAlso r.IsNull("作废日期"), "restored")
        r("已开否") = True
        Equal("已开", CType(pjrk.RaiseCellEvent("DrawCell", "票据号"), DrawCellEventArgs).Style, "issued style")
        r("开具单位") = "某单位"
        Answer(DialogResult.OK)
        menu.Items(0).PerformClick()
        Equal("此单据已经参与过业务,不允许通过此功能作废!", LastMessage)
        Check(r("作废") = False, "used bill not voided")
        r("已开否") = False : r("开具单位") = "" ' freed as 002's number change frees it
        Answer(DialogResult.Yes)
        menu.Items(0).PerformClick()
        Check(r("作废") = True, "a freed bill voided")
    End Sub

    <Test> Public Sub TypesAndUnits()
        OpenProject()
        Dim f = Open("票据类型")
        Dim n = Tables("pjlx").Rows.Count
        Click(f, "Button1")
        Equal(n + 1, Tables("pjlx").Rows.Count, "type added")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("请点击<保存>或者<删除>按钮", LastMessage)
        Answer(DialogResult.Yes)
        Click(f, "Button2")
        Equal(n, Tables("pjlx").Rows.Count, "type deleted")
        Dim u = Open("单位资料")
        Click(u, "Button1")
        Answer(DialogResult.OK)
        Click(u, "Button2")
        Equal("请输入单位名称", LastMessage)
        SetValues(u, "TextBox5", "第一中学")
        Answer(DialogResult.OK)
        Click(u, "Button2")
        Check(DataTables("dwzd").Find("单位名称 = '第一中学'").RowState = DataRowState.Unchanged, "unit saved")
        Click(u, "Button1")
        SetValues(u, "TextBox5", "第二中学")
        Answer(DialogResult.OK)
        u.Close()
        Check(u.Opened, "closing with the unit unsaved refused")
    End Sub
End Class
