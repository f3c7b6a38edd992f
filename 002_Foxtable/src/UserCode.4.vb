' Form event handlers for a receipt-management application built on Foxtable, covering Excel
' export, payer selection, combo-list filling, default-template marking, handler picking,
' print-position loading, data initialization, new-document entry, row deletion and batch-print
' launch. They share state only through the global Vars collection and through fixed table, form
' and control names: Vars("reg") gates export, the new-document count and one print checkbox,
' Vars("rjmc") titles most dialogs, and Vars("temp_str") decides whether batch printing may open.
' Option Compare Text makes every string comparison here case-insensitive, including the checks of
' Vars values against text.
Option Compare Text

Imports Microsoft.Office.Interop
Imports System
Imports System.Security.Cryptography
Imports C1.C1Report.Html
Imports C1.C1Report.Xls
Imports C1.C1Pdf
Imports System.IO
Imports Foxtable.Drawing
Imports C1.Win.C1Command
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Windows.Forms

Partial Public Module UserCode

    Public Sub AierNI9xXi1tghIvw(ByVal e As Foxtable.ControlEventArgs)
        If Vars("reg") = False Then
            MessageBox.Show("未注册版本不提供数据导出功能!", "宇恒非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim so As New SaveFileDialog

        so.Filter = "Excel文件|*.xls"

        If so.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim filename As String = so.FileName

        ' Any existing file is deleted permanently, not sent to the recycle bin, so SaveExcel
        ' writes a fresh workbook; only error dialogs appear during the delete.
        If FileSys.FileExists(filename) Then FileSys.DeleteFile(filename, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Dim flag As New SaveExcelFlags

        flag.CellStyle = True
        ' The exported table is found by convention: a form named "Q" exports table "Q_Table1" to
        ' a sheet called 数据, keeping cell styles.
        Tables(e.Form.Name & "_Table1").SaveExcel(filename, "数据", flag)

        If MessageBox.Show("数据导出成功!文件存放路径:" & filename & "是否打开?", "打开提示", MessageBoxButtons.YesNo) = DialogResult.Yes Then '提示打开
            Dim proc As New Process
            ' Starting a process on the file path lets the shell open the workbook with its
            ' associated program.
            proc.File = filename
            proc.Start()
        Else
            Exit Sub
        End If
    End Sub

    Public Sub AwX7kferiqjSrykKH(ByVal e As Foxtable.ControlEventArgs)
        Dim count As Integer
        Dim lvw As Foxtable.WinForm.ListView = e.Form.Controls("ListView1")
        Dim trv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        Dim groupName As String
        Dim names As String = Nothing

        ' The first pass only counts checked rows so that the 1 to 100 limit is enforced before
        ' any names are built.
        For Each r As Foxtable.WinForm.ListViewRow In lvw.Rows
            If r.Checked Then
                count = count + 1
            End If
        Next

        If count = 0 Then
            MessageBox.Show("未选择交款人,请重新选择!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        ElseIf count > 100 Then
            MessageBox.Show("为保证系统的稳定性,选择的人数不得超过100人!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' A root node (Level 0) is itself the group, while a child node (Level 1) takes the group
        ' from its parent. If neither level is selected, names stays Nothing and that is what
        ' reaches TextBox1.
        If trv.SelectedNode.Level = 0 Then
            names = ""
            groupName = trv.SelectedNode.Text
            For Each r As Foxtable.WinForm.ListViewRow In lvw.CheckedRows
                ' Each entry has the form payer(group-subgroup), and every entry ends with a
                ' comma. Two checked rows give "a(G-x),b(G-y),".
                names = names & r("交款人") & "(" & groupName & "-" & r("分组二") & "),"
            Next
            MessageBox.Show("选择了" & count & "个交款人:" & vbCrLf & names, Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf trv.SelectedNode.Level = 1 Then
            names = ""
            groupName = trv.SelectedNode.ParentNode.Text
            For Each r As Foxtable.WinForm.ListViewRow In lvw.CheckedRows
                names = names & r("交款人") & "(" & groupName & "-" & r("分组二") & "),"
            Next
            MessageBox.Show("选择了" & count & "个交款人:" & vbCrLf & names, Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' The list is handed to the batch-entry form only if it is open; the picker closes either
        ' way.
        If Forms("录入_批量").Opened Then
            Forms("录入_批量").Controls("TextBox1").value = names
        End If
        e.Form.Close()
    End Sub

    Public Sub AsROzyvl4NVgebq2W(ByVal e As Foxtable.ControlEventArgs)
        ' This only warns when the current row is locked and does not cancel the event.
        If Tables("fssr1").Current IsNot Nothing AndAlso Tables("fssr1").Current.DataRow.Locked Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub AJzKWfYiJKXMc4Qff(ByVal e As Foxtable.ControlEventArgs)
        ' The list holds 临时项目 values from lrcz rows whose 临时列名 is 'DWBM'.
        e.Sender.ComboList = DataTables("lrcz").GetComboListString("临时项目", "临时列名 = 'DWBM'", "")
    End Sub

    Public Sub AVdqcJ0kxseEavu6b(ByVal e As Foxtable.ControlEventArgs)
        Dim t As Foxtable.Table = Tables("fsmb1")

        If t.Current Is Nothing Then Exit Sub

        ' The flag is cleared on every fsmb1 row first, so only the current template ends up
        ' marked default. The row is unlocked for the write and locked again afterwards.
        DataTables("fsmb1").ReplaceFor("默认", False)
        t.Current.DataRow.Locked = False
        t.Current.Item("默认") = True

        MessageBox.Show("设置默认模板成功!")
        t.Current.datarow.Locked = True
    End Sub

    Public Sub At1HR5plDzhjNsNdl(ByVal e As Foxtable.ControlEventArgs)
        ' Unit names and payer names are joined with "|" into one combo list.
        e.Sender.ComboList = DataTables("dwzd").GetComboListString("单位名称", "", "") & "|" & DataTables("fssr1").GetComboListString("交款人", "", "")
    End Sub

    Public Sub A2bTjQEo6YIo2jZ7d(ByVal e As Foxtable.TreeViewEventArgs)
        Dim datarow As Foxtable.DataRow = e.Node.DataRow
        Dim row As Foxtable.Row = Nothing

        ' Root nodes are groups and cannot be chosen, so the selection is cancelled.
        If e.Node.Level = 0 Then
            MessageBox.Show("请选择人员", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
            Exit Sub
        ElseIf e.Node.Level = 1 Then
            Dim tname As String = e.Form.DropDownBox.BindingField
            ' BindingField has the form "table.column". The part before the first dot names the
            ' table whose current row receives the handler.
            tname = tname.Split(".")(0)
            row = Tables(tname).Current
        End If

        row.Item("经办人分组") = datarow.Item("分组")
        row.Item("经办人") = datarow.Item("姓名")
        e.Form.DropDownBox.Value = datarow.Item("姓名")
        e.Form.DropDownBox.CloseDropdown()
    End Sub

    Public Sub Av4qgov4TuHKfCe3l(ByVal e As Foxtable.FormEventArgs)
        ' Only print_conf rows whose F_num starts with "02" are loaded. Each row drives controls
        ' named from its code: F_num "0216" fills "0216X" and "0216Y" and checks "chb0216" when
        ' F_P is "1".
        Dim rowsc = DataTables("print_conf").Select("F_num like '02%'")

        For Each r As Foxtable.DataRow In rowsc
            e.Form.Controls(r.Item("F_num") & "X").Value = r.Item("F_X")
            e.Form.Controls(r.Item("F_num") & "Y").Value = r.Item("F_Y")


            If r.Item("F_P") = "1" Then
                e.Form.Controls("chb" & r.Item("F_num")).Checked = 1
            End If

        Next
        ' Unregistered copies force chb0216 on and keep it from being changed.
        If Vars("reg") = False Then
            e.Form.Controls("chb0216").Checked = True
            e.Form.Controls("chb0216").Enabled = False

        End If
    End Sub

    Public Sub ATBTseq3MoBnQToOl(ByVal e As Foxtable.ControlEventArgs)
        ' This first dialog only informs. The Yes/No prompt that follows decides whether to
        ' proceed.
        MessageBox.Show("初始化数据一般在系统启用前将演示数据清除掉,当前数据将全部丢失!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Dim dr As Foxtable.DataRow
        Dim tableList As String
        Dim tableNames() As String

        If MessageBox.Show("初始化后当前数据库内的业务信息将全部丢失,请慎重操作,如果不是第一次使用本软件,请不要使用,初始前一定要做数据备份,确认初始化吗?" & vbCrLf & "点击<是>初始化,点击<否>返回!", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then
            tableList = "fssr2,fssr1,zjwl2,zjwl1,pjlyjl,fsmb2,fsmb1,jkrwh,sfxm,skxm,jldw,lrcz,jbrxx,temp_print"
            tableNames = tableList.Split(",")
            For Each tableName As String In tableNames
                ' Rows are unlocked before DeleteFor runs on each listed table.
                For Each r As Foxtable.DataRow In DataTables(tableName).DataRows
                    r.Locked = False
                Next
                DataTables(tableName).DeleteFor("")
            Next

            ' tjxx rows are kept, and only their sl and je counters are reset to zero.
            For Each r As Foxtable.DataRow In DataTables("tjxx").DataRows
                r.Item("sl") = 0
                r.Item("je") = 0
            Next

            ' Four lsconf flags are set back to "N". Each Find takes the first row matching its
            ' key.
            dr = DataTables("lsconf").Find("F_vkey ='jsje'", "", 0)
            dr.Item("F_val") = "N"
            dr = DataTables("lsconf").Find("F_vkey='FSMBZJ'", "", 0)
            dr.Item("F_val") = "N"
            dr = DataTables("lsconf").Find("F_vkey ='LYRTJMS'", "", 0)
            dr.Item("F_val") = "N"
            dr = DataTables("lsconf").Find("F_vkey ='LYRTJMS_CS'", "", 0)
            dr.Item("F_val") = "N"

            MessageBox.Show("初始完成,系统将自动关闭,请手动再次打开!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The project exits after initialization, and the user must restart it by hand.
            Syscmd.Project.Exit(True)
        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub AHYSXCms1wrsvC3Wg(ByVal e As Foxtable.ControlEventArgs)
        ' Unregistered copies stop at 50 zjwl1 rows and open the registration form.
        If Vars("reg") = False AndAlso Tables("zjwl1").Rows.Count >= 50 Then
            MessageBox.Show("软件未注册,单据开具记录不能超过50条", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Forms("程序注册").Open(Integer.MaxValue, Integer.MaxValue)
            Exit Sub
        End If

        If Tables("zjwl1").Rows.Count > 0 Then
            ' The current document must be saved (RowState Unchanged) before another is added.
            If Tables("zjwl1").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请点击保存按钮后再新增单据!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Tables("zjwl1").AddNew()
            ' The init_rowzj setting in lsconf supplies the argument to AddNew on the zjwl1.zjwl2
            ' relation table for the new document.
            Dim dr As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='init_rowzj'", "", 0)
            Tables("zjwl1.zjwl2").AddNew(dr.Item("f_val"))
        Else
            Tables("zjwl1").AddNew()
            Dim dr As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='init_rowzj'", "", 0)
            Tables("zjwl1.zjwl2").AddNew(dr.Item("f_val"))
        End If

        ' The form enters add mode: save and the two editing buttons are enabled, and modify is
        ' disabled.
        e.Form.Controls("Button10").Enabled = 1
        e.Form.Controls("Button01").Enabled = 1
        e.Form.Controls("bc").Enabled = 1
        e.Form.Controls("xg").Enabled = 0
        e.Form.Text = "单据增加状态!"
    End Sub

    Public Sub AjZWiU9wEz8RiE26b(ByVal e As Foxtable.ControlEventArgs)
        ' The current pjlx row is deleted only after the user confirms, and only when the table
        ' has rows.
        If Tables("pjlx").Rows.Count > 0 Then
            Dim r As Foxtable.Row = Tables("pjlx").Current
            If MessageBox.Show("确认要删除吗?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                r.Delete()
            Else
                Exit Sub
            End If
            r = Nothing
        End If
    End Sub

    Public Sub AJySdhixDbYmLiM20(ByVal e As Foxtable.ControlEventArgs)
        ' An empty temp_str is treated as not yet saved, as the message states, so batch printing
        ' does not open.
        If Vars("temp_str") = "" Then
            MessageBox.Show("请保存后再执行打印操作!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Forms("批量打印").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub

End Module
