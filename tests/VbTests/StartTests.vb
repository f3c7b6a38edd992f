' Tests of the start: open the project from a fresh copy, main form, function list, statistics
' drill-down, main table switch, backup and restore; through the project's own bindings.
Option Explicit On
Imports System.IO

Public Class StartTests
    ''' <summary>A receipt (one line of amount) dated d, saved.</summary>
    Private Shared Sub AddReceipt(no As String, d As Date, amount As Double)
        Dim r = DataTables("fssr1").AddNew()
        r("编号") = no
        r("日期") = d
        DataTables("fssr1").Save()
        Dim l = DataTables("fssr2").AddNew()
        l("内码") = r("内码")
        l("项目名称") = "资料费"
        l("金额") = amount
        DataTables("fssr2").Save()
    End Sub

    Private Shared Function FindText(c As Control, text As String) As Boolean
        Return All(c).Any(Function(x) x.Text.Contains(text))
    End Function

    <Test> Public Sub OpenFreshProject()
        Dim folder = OpenProject()
        Check(File.Exists(Path.Combine(folder, "data", "fsdata.mdb")), "data\fsdata.mdb made from the schema")
        For Each k In {"init_rowfs", "init_rowzj", "rjmc", "version"}
            Check(DataTables("lsconf").Find("f_vkey='" & k & "'") IsNot Nothing, "lsconf " & k)
        Next
        Equal("宇恒非税票据管理系统", Vars("rjmc"), "Vars rjmc")
        AddReceipt("0000001", Date.Today, 50)
        AddReceipt("0000002", Date.Today.AddMonths(-1), 70)
        DataTables("dwzd").AddNew()("单位名称") = "某单位"
        Host.CloseProject()
        Host.OpenProject(folder, False)
        Equal(1, DataTables("dwzd").DataRows.Count, "closing saved the unsaved row")
        Dim dr = DataTables("tjxx").Find("name='fs_total_d'")
        Equal(1, CInt(dr("sl")), "receipts today")
        Equal(50.0, CDbl(dr("je")), "amount today")
        Equal(1, CInt(DataTables("tjxx").Find("name='fs_total_m'")("sl")), "receipts this month")
        Forms("main").Open()
        Check(FindText(Forms("main").BaseForm, "非税票据:1张【50元】"), "statistics bar shows today's receipt")
        Check(FindText(Forms("main").BaseForm, "本月开票统计信息"), "monthly page")
    End Sub

    Private Shared Sub DoubleClickEntry(text As String)
        Dim lv = Forms("main").Controls("ListView1")
        Dim b = CType(lv.BaseControl, ListView)
        Dim item = b.Items.Cast(Of ListViewItem).FirstOrDefault(Function(i) i.Text = text)
        If item Is Nothing Then item = b.Items.Add(text)
        b.SelectedItems.Clear()
        item.Selected = True
        lv.PerformDoubleClick()
    End Sub

    <Test> Public Sub FunctionList()
        OpenProject()
        Forms("main").Open()
        Dim b = CType(Forms("main").Controls("ListView1").BaseControl, ListView)
        Check(b.Items.Count >= 21 AndAlso b.LargeImageList IsNot Nothing, "entries with icons")
        DoubleClickEntry("票据入库管理")
        Check(Forms("票据入库列表").Opened, "票据入库列表 opened")
        Answer(DialogResult.OK)
        DoubleClickEntry("未知功能")
        Equal("此功能未开放....Waiting~", LastMessage)
    End Sub

    <Test> Public Sub StatisticsLink()
        OpenProject()
        AddReceipt("0000001", Date.Today, 50)
        AddReceipt("0000002", Date.Today.AddMonths(-1), 70)
        Forms("main").Open()
        CType(Forms("main").Controls("TopicBar1"), WinForm.TopicBar).ClickLink("rtj", "fs_R")
        Check(Forms("main_联查_FS").Opened, "drill-down opened")
        Equal("非税票据开具当日流水统计信息:", Forms("main_联查_FS").Text)
        Dim t = Tables("main_联查_FS_table1")
        Equal(1, t.Rows.Count, "today's receipts")
        Equal("0000001", t.Rows(0)("编号"))
    End Sub

    <Test> Public Sub MainTableSwitch()
        OpenProject()
        Dim r = DataTables("zjwl1").AddNew()
        r("编号") = "0000009"
        DataTables("zjwl1").Save()
        MainWindow.Show()
        Forms("main").Close()
        MainTable = Tables("zjwl1")
        Check(Forms("main").Opened, "a plain user is sent to main")
        Equal("0000009", Vars("djbh1"))
        Equal("zjwl1", All(MainWindow.Window).OfType(Of TabControl)().First().SelectedTab.Name, "the window shows the main table's page")
        Dim redraw = GetType(Foxtable.DataTable).GetField("_redraw", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Equal(0, redraw.GetValue(DataTables("fssr1")), "fssr1, left, redraws again")
        Forms("main").Close()
        User.Type = UserTypeEnum.Developer
        Try
            MainTable = Tables("fssr1")
            Check(Not Forms("main").Opened, "a developer keeps the table")
        Finally
            User.Type = UserTypeEnum.User
        End Try
    End Sub

    Private Shared Sub Ribbon(text As String)
        Dim b = Host.ProjectXml.Element("Ribbon").Elements("Button").First(Function(x) x.@Text = text)
        Host.Invoke(b.@Handler, Nothing)
    End Sub

    <Test> Public Sub BackupRestore()
        Dim folder = OpenProject()
        Dim mdb = Path.Combine(folder, "data", "fsdata.mdb")
        Dim dat = Path.Combine(folder, "databak", "备份.dat")
        Answer(DialogResult.OK)
        Ribbon("更新程序")
        Check(LastMessage.Contains("更新服务器"), "update says the vendor's server is not here")
        AddReceipt("0000001", Date.Today, 50)
        Answer(dat, DialogResult.OK)
        Ribbon("备份数据")
        Equal("数据备份成功~", LastMessage)
        Check(File.ReadAllBytes(dat).SequenceEqual(File.ReadAllBytes(mdb)), "backup is a copy of fsdata.mdb")
        AddReceipt("0000002", Date.Today, 60)
        Answer(DialogResult.No)
        Ribbon("还原数据")
        Equal(2, DataTables("fssr1").DataRows.Count, "refused restore keeps the data")
        Answer(DialogResult.Yes, dat, DialogResult.OK)
        Ribbon("还原数据")
        Check(Host.ProjectXml Is Nothing, "the program closed after the restore")
        Host.OpenProject(folder, False)
        Equal(1, DataTables("fssr1").DataRows.Count, "reopened on the restored backup")
    End Sub
End Class
