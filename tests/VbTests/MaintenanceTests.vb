' Tests of maintenance: payers (交款人_学校模式, with an import from an .xls made here), the lists,
' templates (模板设置), settings (参数配置) and registration (程序注册), which never registers.
Imports System.IO
Imports NPOI.HSSF.UserModel

Public Class MaintenanceTests
    Friend Shared Function Db(folder As String, sql As String) As Object
        Using c As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(folder, "data", "fsdata.mdb"))
            c.Open()
            Return New Mono.Data.Sqlite.SqliteCommand(sql, c).ExecuteScalar()
        End Using
    End Function

    <Test> Public Sub Payers()
        Dim folder = OpenProject()
        Dim wb As New HSSFWorkbook()
        Dim sh = wb.CreateSheet("jkrwh")
        Dim rows = {({"分组一", "分组二", "缴款人"}), ({"小学部", "一年级", "王小明"}), ({"中学部", "初一", "李小红"})}
        For i = 0 To rows.Length - 1
            Dim r = sh.CreateRow(i)
            For j = 0 To 2
                r.CreateCell(j).SetCellValue(rows(i)(j))
            Next
        Next
        Using s = File.Create(Path.Combine(folder, "Attachments", "交款人.xls"))
            wb.Write(s)
        End Using
        Dim f = Open("交款人_学校模式")
        Answer(DialogResult.Yes, DialogResult.OK)
        Click(f, "Button3")
        Equal("数据导入完成!", LastMessage)
        Dim t = Tables("交款人_学校模式_Table1")
        Equal(2, t.Rows.Count, "imported payers")
        Dim tree = CType(f.Controls("TreeView1"), Foxtable.WinForm.TreeView)
        tree.ClickNode("小学部\一年级")
        Equal(1, t.Rows.Count, "node filter")
        Click(f, "Button1")
        Dim nr = t.Current
        Check(nr("分组一") = "小学部" AndAlso nr("分组二") = "一年级" AndAlso nr.IsNull("缴款人"), "the added payer is current")
        Answer(DialogResult.OK)
        Click(f, "Button2")
        Equal("请输入姓名", LastMessage)
        nr("缴款人") = "赵小刚"
        Answer(DialogResult.OK)
        Click(f, "Button2")
        Equal(3L, Db(folder, "select count(*) from jkrwh"), "saved payers")
        Click(f, "Button5")
        Equal(5, DataTables("jkrwh").DataRows.Count, "merged from Attachments\交款人.xls")
        Answer(DialogResult.Yes, DialogResult.OK)
        Click(f, "Button4")
        Equal(0, DataTables("jkrwh").DataRows.Count, "cleared")
    End Sub

    <Test> Public Sub Lists()
        OpenProject()
        Dim f = Open("计量单位维护")
        Dim n = Tables("jldw").Rows.Count
        Click(f, "Button1")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("请点击<保存>或者<删除>按钮!", LastMessage)
        Equal(n + 1, Tables("jldw").Rows.Count)
        Answer(DialogResult.Yes)
        Click(f, "Button2")
        Equal(n, Tables("jldw").Rows.Count)
        Dim k = Open("收款项目")
        Dim n0 = Tables("skxm").Rows.Count
        Raise(Tables("收款项目_Table1").Grid, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Equal(n0 + 1, Tables("skxm").Rows.Count, "the user adds an item")
        Answer(DialogResult.OK)
        k.Close()
        Check(k.Opened, "closing with the item unsaved refused")
        Answer(DialogResult.OK)
        Click(k, "Button1")
        Equal("请输入项目", LastMessage)
        SetValues(k, "TextBox5", "学费收入")
        Answer(DialogResult.OK)
        Click(k, "Button1")
        Equal(DataRowState.Unchanged, DataTables("skxm").Find("收款项目 = '学费收入'").RowState, "item saved")
        Dim m = DataTables("sfxm").DataRows.Count
        Raise(Open("收费项目列表").Controls("收费项目列表_table1").Grid, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Equal(m + 1, DataTables("sfxm").DataRows.Count, "the user adds a fee item")
        Dim p = Open("领用人维护")
        Click(p, "Button1")
        Answer(DialogResult.OK)
        Click(p, "Button2")
        Equal("请选择人员所属组", LastMessage)
        Dim r = Tables("领用人维护_Table1").Current
        r("分组") = "财务" : r("姓名") = "钱七" : r("性别") = "女"
        Answer(DialogResult.OK)
        p.Close()
        Check(p.Opened, "closing with the agent unsaved refused")
        Answer(DialogResult.OK)
        Click(p, "Button2")
        Equal(DataRowState.Unchanged, r.DataRow.RowState, "agent saved")
        Dim d = Open("默认信息维护")
        Answer("孙会计")
        Click(d, "Button4")
        Equal(1, Tables("默认信息维护_table4").Rows.Count, "agent default list")
        Equal("孙会计", Tables("默认信息维护_table4").Current("临时项目"))
        Dim t4 = Tables("默认信息维护_table4")
        Answer("李出纳")
        Click(d, "Button4")
        Raise(t4.Grid, "OnEnter", EventArgs.Empty)
        t4.Position = t4.FindRow("临时项目 = '李出纳'")
        Click(d, "Button5")
        t4.Position = t4.FindRow("临时项目 = '孙会计'")
        Click(d, "Button5")
        Equal("孙会计", DataTables("lrcz").Find("临时列名 = 'JBR' And 备注 = '默认值'")?("临时项目"), "the default moved")
    End Sub

    <Test> Public Sub Templates()
        OpenProject()
        Dim f = Open("模板设置")
        Equal("默认模板", f.Controls("TextBox2").Value)
        Answer(DialogResult.OK)
        Click(f, "Button5")
        Equal("请先点击上方的【修改模板】按钮后再增加分录信息", LastMessage)
        Answer("学费模板")
        Click(f, "Button1")
        Equal("02", f.Controls("TextBox1").Value)
        Dim t = Tables("fsmb1").Current
        Equal("学费模板", t("模板名称"))
        For i = 1 To 5
            Click(f, "Button5")
        Next
        Answer(DialogResult.OK)
        Click(f, "Button5")
        Equal("非税票据模板最大行数为5!", LastMessage)
        Equal(5, Tables("fsmb1.fsmb2").Rows.Count)
        Answer(DialogResult.OK)
        Click(f, "Button3")
        Check(t("默认") = True AndAlso DataTables("fsmb1").Find("模板名称 = '默认模板'")("默认") = False, "new default")
        Answer(DialogResult.Yes)
        Click(f, "Button2")
        Check(DataTables("fsmb1").Find("模板名称 = '学费模板'") Is Nothing AndAlso DataTables("fsmb2").Find("模板编号 = 2") Is Nothing, "deleted")
        Answer(DialogResult.Yes)
        Click(f, "Button2")
        DataTables("fsmb1").Save()
        f.Close()
        Check(Not f.Opened, "closed with no template left")
        f = Open("模板设置")
        Answer("学费模板")
        Click(f, "Button1")
        Equal("01", f.Controls("TextBox1").Value, "the first template")
    End Sub

    <Test> Public Sub Settings()
        Dim folder = OpenProject()
        Dim f = Open("参数配置")
        Equal(DataTables("lsconf").Find("f_vkey='init_rowfs'")("F_val"), f.Controls("TextBox1").Text)
        Equal(True, f.Controls("CheckBox2").Value, "jsje")
        Dim cb1 = f.Controls("CheckBox1")
        Dim was = cb1.Enabled
        f.Controls("CheckBox4").Value = True
        Equal(Not was, cb1.Enabled, "toggle")
        DataTables("jldw").AddNew()("计量单位") = "箱"
        DataTables("jldw").Save()
        ReceiptTests.Stock("01", "0001")
        Answer(DialogResult.OK, DialogResult.Yes, DialogResult.OK)
        Click(f, "Button2")
        Equal("初始完成,系统将自动关闭,请手动再次打开!", LastMessage)
        Equal(0L, Db(folder, "select count(*) from jldw"), "emptied")
        Equal(0L, Db(folder, "select count(*) from pjrk"), "bills deleted with their batches")
        Equal(0.0, Db(folder, "select sum(je) from tjxx"), "tjxx zeroed")
        Application.DoEvents() ' the quit the exit posted
    End Sub

    <Test> Public Sub Registration()
        Dim folder = OpenProject()
        Dim f = Open("程序注册")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("请输入注册码", LastMessage)
        SetValues(f, "tb_dwmc", "", "mid", "M-1", "sid", "")
        Answer(DialogResult.OK)
        Click(f, "Button2")
        Check(LastMessage.StartsWith("请输入要注册的单位名称"), "unit name asked")
        Dim req = Path.Combine(SpecialFolder.MyDocuments, "云帆非税票据管理软件【用户注册码申请信息】" & Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt")
        Check(File.Exists(req) AndAlso File.ReadAllText(req).Contains("机器码:M-1"), "request file")
        SetValues(f, "tb_dwmc", "第一中学", "sid", "ABC-123")
        Answer(DialogResult.OK)
        Click(f, "Button1")
        Equal("ABC-123", Db(folder, "select F_VAL from lsconf where f_vkey='ZCM'"))
        Equal("第一中学", Db(folder, "select F_VAL from lsconf where f_vkey='DWMC'"))
        Check(Not Equals(Vars("reg"), True), "never registered")
        Application.DoEvents()
    End Sub
End Class
