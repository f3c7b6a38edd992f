// Tests of part 001 through its forms' bindings: navigation, 收费票据 (sj1), 收据 (pj2), 选择学生,
// 学生信息维护 (交款人, with an import from an .xls made here), 打印参数设置, 软件注册 and 维护收费项目.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using Foxtable;
using static TestKit;
using Data = Foxtable.OO_00oOO;
using WF = Foxtable.WinForm;

public static class FeeTests
{
    static WF.Form Open(string name) { Data.Forms[name].Open(); return Data.Forms[name]; }
    static dynamic C(WF.Form f, string name) => f.Controls[name];
    /// <summary>Raises the WinForms Click of a control, as the user's click does.</summary>
    static void Click(WF.Form f, string name) =>
        typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke((Control)C(f, name).BaseControl, new object[] { EventArgs.Empty });
    static DataTable T(string name) => Data.DataTables[name];

    static void Students()
    {
        foreach (var n in new[] { "甲", "乙", "丙", "丁" })
        {
            var r = T("交款人").AddNew();
            r["年级"] = "小班"; r["班级"] = "一班"; r["缴款人"] = n;
        }
    }

    [Test] public static void Navigation()
    {
        OpenProject();
        var f = Open("收费导航");
        Equal("本软件尚未注册", C(f, "Label12").Text);
        WF.TreeView tree = C(f, "TreeView1");
        tree.ClickNode("收费管理\\收费票据");
        Check(Data.Forms["收费票据"].Opened, "收费票据 opened");
        Answer(DialogResult.OK);
        tree.ClickNode("系统设置\\收据打印模板设置");
        Equal("未注册版本不能编辑模板", LastMessage);
        C(f, "Label12").PerformDoubleClick();
        Check(Data.Forms["未注册限制"].Opened, "limits shown");
        Data.Tables["软件功能"].Position = 1;
        var p = Open("窗口选择");
        ((WF.TreeView)C(p, "TreeView1")).ClickNode("维护收费项目");
        Equal("维护收费项目", Data.Tables["软件功能"].Current["打开窗口"]);
        Check(!p.Opened, "picker closed");
    }

    [Test] public static void FeeReceipts()
    {
        OpenProject();
        T("pj1").AddNew();
        var f = Open("收费票据");
        C(f, "TextBox1").Value = "张三,李四,王五,";
        Equal("本次将打印票据:3张", C(f, "textbox2").Text);
        Answer(DialogResult.Yes);
        Click(f, "Button2");
        var sj1 = T("sj1");
        Equal("王五", sj1.DataRows[2]["学生姓名"]);
        var first = sj1.DataRows[0];
        first["票据号"] = "123";
        Answer(DialogResult.OK);
        Click(f, "Button3");
        Equal("票据与长度应该为10位:年+月+四位流水号", LastMessage);
        first["票据号"] = "2026120001";
        Click(f, "Button3");
        Equal("2026120003", sj1.DataRows[2]["票据号"]);
        first["单价"] = 30; first["数量"] = 2; first["收费项目"] = "保育费"; first["备注"] = "十二月";
        foreach (var b in new[] { "Button5", "Button6", "Button7", "Button8" }) Click(f, b);
        var last = sj1.DataRows[2];
        Check(Equals(last["单价"], 30.0) && Equals(last["收费项目"], "保育费") && Equals(last["备注"], "十二月"), "row 0 copied");
        last["数量"] = 0;
        Answer(DialogResult.OK);
        Click(f, "Button9");
        Equal("输入单价或者数量后再计算金额", LastMessage);
        last["数量"] = 2;
        Click(f, "Button9");
        Equal(60.0, last["金额"]);
        Click(f, "Button10");
        Equal(4, sj1.DataRows.Count);
        Answer(DialogResult.Yes);
        Click(f, "Button11");
        Equal(3, sj1.DataRows.Count);
        Click(f, "Button13");
        Check(File.Exists(Data.ProjectPath + "Reports/打印预览.txt"), "preview");
        Click(f, "Button14");
        Check(File.Exists(Data.ProjectPath + "Reports/交费收据.Xls"), "printed receipt");
        Answer(DialogResult.Yes);
        Click(f, "Button12");
        Equal(0, sj1.DataRows.Count);
        Click(f, "Button15");
        Equal(DataRowState.Unchanged, T("pj1").DataRows[0].RowState, "pj1 saved on close");
    }

    [Test] public static void ReceiptLines()
    {
        OpenProject();
        var f = Open("收据");
        for (int i = 0; i < 4; i++) Click(f, "增加收费明细");
        Answer(DialogResult.OK);
        Click(f, "增加收费明细");
        Equal("此单据最大只能增加到4行!", LastMessage);
        Answer(DialogResult.Yes);
        Click(f, "Button1");
        Equal(3, T("pj2").DataRows.Count);
        Check(!T("pj2").HasChanges(), "lines saved");
        C(f, "TextBox1").Value = "张三";
        f.Close();
        Check(!T("pj1").HasChanges() && (string)T("pj1").DataRows[0]["姓名"] == "张三", "the typed name saved on close");
    }

    [Test] public static void PickStudents()
    {
        OpenProject();
        Students();
        var f = Open("选择学生");
        ((WF.TreeView)C(f, "TreeView1")).ClickNode("小班");
        WF.ListView lv = C(f, "ListView1");
        Equal(4, lv.Rows.Count);
        Answer(DialogResult.OK);
        Click(f, "Button3");
        Equal("未选择交款人,请重新选择!", LastMessage);
        Click(f, "Button1");
        Answer(DialogResult.OK);
        Click(f, "Button3");
        Equal("软件未注册最多只能选择三个学生!", LastMessage);
        Click(f, "Button2");
        lv.Rows[0].Checked = true; lv.Rows[1].Checked = true;
        Answer(DialogResult.OK);
        Click(f, "Button3");
        Equal("甲,乙,", Data.Tables["pj1"].Rows[0]["姓名"]);
        Check(!f.Opened, "closed");
    }

    [Test] public static void StudentMaintenance()
    {
        var folder = OpenProject();
        var wb = new HSSFWorkbook();
        var sh = wb.CreateSheet("jkrwh");
        string[][] rows = { new[] { "年级", "班级", "缴款人" }, new[] { "大班", "二班", "戊" }, new[] { "大班", "二班", "己" } };
        for (int i = 0; i < rows.Length; i++)
            for (int j = 0; j < 3; j++) (sh.GetRow(i) ?? sh.CreateRow(i)).CreateCell(j).SetCellValue(rows[i][j]);
        using (var s = File.Create(Path.Combine(folder, "Attachments", "交款人.xls"))) wb.Write(s);
        Students();
        T("交款人").Save();
        var f = Open("学生信息维护");
        Check(!C(f, "Button5").Enabled && !C(f, "Button7").Enabled, "unregistered: buttons off");
        var t = Data.Tables["学生信息维护_Table1"];
        ((WF.TreeView)C(f, "TreeView1")).ClickNode("小班");
        Equal(4, t.Rows.Count);
        Click(f, "Button2");
        var nr = T("交款人").Find("缴款人 Is Null");
        Equal("小班", nr["年级"]);
        Answer(DialogResult.OK);
        Click(f, "Button4");
        Equal("请选择学生所属组", LastMessage);
        nr["班级"] = "一班"; nr["缴款人"] = "庚";
        Answer(DialogResult.OK);
        Click(f, "Button4");
        Check(!T("交款人").HasChanges(), "saved");
        C(f, "TextBox1").Value = "丙";
        Click(f, "Button1");
        Equal("丙", t.Current["缴款人"]);
        Answer(DialogResult.Yes);
        Click(f, "Button3");
        Check(T("交款人").Find("缴款人 = '丙'") == null, "deleted");
        Answer(DialogResult.Yes, DialogResult.OK);
        Click(f, "Button6");
        Equal(2, T("交款人").Select("年级 = '大班'").Count, "imported");
        Answer(DialogResult.Yes, DialogResult.OK);
        Click(f, "Button9");
        Equal(0, T("交款人").DataRows.Count, "cleared");
    }

    [Test] public static void PrintSettings()
    {
        OpenProject();
        var f = Open("打印参数设置");
        Equal("30", C(f, "0101X").Value);
        C(f, "0104Y").Value = "35";
        Equal("35", C(f, "0106Y").Value);
        C(f, "0101X").Value = "33";
        Answer(DialogResult.OK);
        Click(f, "Button1");
        var r = T("print_conf").Find("F_num = '0101'");
        Check(Equals(r["F_X"], 33.0) && r.RowState == DataRowState.Unchanged, "saved");
        Equal(35.0, T("print_conf").Find("F_num = '0105'")["F_Y"]);
        Check(!f.Opened, "closed");
    }

    [Test] public static void Registration()
    {
        var folder = OpenProject();
        var m = Open("维护收费项目");
        Click(m, "Button1");
        Equal(1, T("参照表").DataRows.Count);
        Click(m, "Button2");
        Equal(0, T("参照表").DataRows.Count);
        var f = Open("软件注册");
        Equal(Data.ComputerId, C(f, "mid").Value);
        Equal("生成注册文件", C(f, "Button3").Text);
        Answer(DialogResult.OK);
        Click(f, "Button3");
        Check(LastMessage.StartsWith("请输入要注册的单位名称"), "unit name asked");
        var d = DateTime.Today;
        Check(File.Exists(Path.Combine(SpecialFolder.MyDocuments, "宇恒幼儿园票据打印软件【用户注册码申请信息】" + d.Year + d.Month + d.Day + ".txt")), "request file");
        Answer(DialogResult.OK);
        Click(f, "Button1");
        Equal("请输入注册码", LastMessage);
        C(f, "tb_dwmc").Value = "阳光幼儿园"; C(f, "sid").Value = "XYZ-1";
        Answer(DialogResult.OK);
        Click(f, "Button1");
        Application.DoEvents(); // the quit the exit posted
        Host.OpenProject(folder, false);
        Equal("XYZ-1", T("config").Find("item = 'ZCM'")["value"]);
        Check(!Equals(Data.Vars["reg"], true), "never registered");
    }
}
