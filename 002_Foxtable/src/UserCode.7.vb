' Event handlers for the project's forms, each acting on named tables, form controls and global
' Vars entries through the event args it receives. Navigation and approval both act on the current
' row of the "fssr1" table and refuse to run when the table is empty or that row is unsaved.
' Several handlers work on a "<form name>_Table1" grid: TreeView handlers filter it or add rows
' pre-filled from the selected node's group. Vars("reg") decides whether batch storage is limited,
' whether export is allowed and which registration text file is written. Option Compare Text makes
' string comparisons in this file, such as the node-name checks, case-insensitive.
Option Compare Text
Imports Foxtable.ExtendFunction

Partial Public Module UserCode

    Public Sub Ayw6nZtCKcuom87sL(ByVal e As Foxtable.ControlEventArgs) '向上
        ' The empty check comes first because with no rows there is no current row whose state
        ' could be read.
        If Tables("fssr1").Rows.Count = 0 Then
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        ' Any state but Unchanged blocks the move: an added, modified or deleted current row, not
        ' only new or deleted ones.
        If Tables("fssr1").Current.DataRow.RowState <> DataRowState.Unchanged Then
            '当前行处于新行或删除状态时不允许定位
            MessageBox.Show("当前单据未保存,请保存后再操作", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Tables("fssr1").Position = 0 Then
            MessageBox.Show("已经是第一张了", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Position is zero-based and the Position = 0 branch stops it from reaching -1; for
            ' example, position 3 becomes 2.
            Tables("fssr1").Position = Tables("fssr1").Position - 1
        End If

    End Sub

    Public Sub ADqjzhVPvvkEUJiQi(ByVal e As Foxtable.FormEventArgs) '关闭前
        ' Checks the table of this form's grid; setting Cancel keeps the form open until changes
        ' are saved.
        If Tables(e.Form.Name & "_Table1").DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请先保存再退出", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If


    End Sub

    Public Sub ACK9WXBdkrXLVEDnv(ByVal e As Foxtable.ControlEventArgs) '退出
        e.Form.Close()

    End Sub

    Public Sub AQqP3oUwdhOHu6QFe(ByVal e As Foxtable.TreeViewEventArgs) 'TreeView节点选定后
        ' The 显示所有 node is recognised by its Name, while the group filters below use each node's
        ' Text.
        If CType(e.Node, CustomTreeNodeProperty).Name = "显示所有" Then
            Tables(e.Form.Name() & "_Table1").Filter = ""
        Else
            ' A level 0 node matches 分组一 only. A level 1 node must also match its parent's text in
            ' 分组一, so same-named second-level groups under different parents stay apart. Deeper
            ' levels leave the existing filter unchanged.
            If e.Node.Level = 0 Then
                Tables(e.Form.Name() & "_Table1").Filter = "分组一 ='" & CType(e.Node, CustomTreeNodeProperty).Text & "'"
            ElseIf e.Node.Level = 1 Then
                Tables(e.Form.Name() & "_Table1").Filter = "[分组二] ='" & CType(e.Node, CustomTreeNodeProperty).Text & "' and [分组一] ='" & CType(e.Node.ParentNode, CustomTreeNodeProperty).Text & "'"

            End If
        End If

    End Sub

    Public Sub AdRy8Bo3NS79McdaM(ByVal e As Foxtable.ControlEventArgs) '单据审核
        ' Each guard exits with a message: no rows, unsaved current row, or already approved.
        If Tables("fssr1").Rows.Count = 0 Then
            MessageBox.Show("无可审核的单据,请点<增加>按钮增加新单据", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        Dim dr As Row
        dr = Tables("fssr1").Current


        If dr.DataRow.RowState <> DataRowState.Unchanged Then
            MessageBox.Show("请保存单据后再执行审核操作!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If dr.Item("审核") = True Then
            MessageBox.Show("当前单据已经审核不需要重复审核!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("审核的单据就不能修改了确认审核?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            ' The row is locked, stamped with today's date and saved by itself only after the user
            ' answers Yes, so an approval is stored at once.
            dr.Locked = True
            dr.Item("审核") = True
            dr.Item("审核日期") = Date.Today
            dr.Save()
        End If

    End Sub

    Public Sub AU5EupOF9HUHPGtsi(ByVal e As Foxtable.ControlEventArgs) '批量入库
        ' Without registration the batch form opens only while the pjlyjl table holds fewer than
        ' 15 rows; 14 rows opens it, 15 shows the limit message. With registration it opens
        ' directly.
        If Vars("reg") = False Then
            If DataTables("pjlyjl").DataRows.Count >= 15 Then
                MessageBox.Show("软件未注册入库次数不能超过15次", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                Forms("批量入库").Open()
            End If
        Else
            Forms("批量入库").Open()
        End If


    End Sub

    Public Sub AVRuVdk0HcXZ078ER(ByVal e As Foxtable.ControlEventArgs) 'TreeView添加节点

        Dim tree As Foxtable.WinForm.treeview
        tree = e.Form.Controls("TreeView1")

        ' With no selected node there is no group to copy, so nothing is added.
        If tree.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If CType(tree.SelectedNode, CustomTreeNodeProperty).Name <> "显示所有" Then
            Dim tn1name As String, dr As Row
            ' A level 0 node fills 分组一 from its Name. A level 1 node fills 分组二 from its own Name
            ' and 分组一 from its parent's Name. Deeper levels add no row.
            If tree.SelectedNode.Level = 0 Then

                tn1name = CType(tree.SelectedNode, CustomTreeNodeProperty).Name
                dr = Tables(e.Form.Name & "_Table1").AddNew

                dr.Item("分组一") = tn1name

            ElseIf tree.SelectedNode.Level = 1 Then
                Dim tn1name1 As String, dr1 As Row
                tn1name1 = CType(tree.SelectedNode, CustomTreeNodeProperty).Name
                dr1 = Tables(e.Form.Name & "_Table1").AddNew
                dr1.Item("分组二") = tn1name1
                dr1.Item("分组一") = CType(tree.SelectedNode.ParentNode, CustomTreeNodeProperty).Name
            End If

        Else

            ' The 显示所有 node adds a blank row with no group values.
            Tables(e.Form.Name & "_Table1").AddNew

        End If
    End Sub

    Public Sub AuqS4IIc1nW9lLD0q(ByVal e As Foxtable.ControlEventArgs) '数据导出
        ' Export is refused outright when Vars("reg") is False.
        If Vars("reg") = False Then
            MessageBox.Show("未注册版本不提供数据导出功能!", "云帆非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim dialog As New System.Windows.Forms.SaveFileDialog
        dialog.Filter = "Excel文件|*.xls"
        If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then '如果用户单击OK按钮
            Dim filename As String = dialog.FileName '获取文件名
            ' Any existing file at the chosen path is deleted permanently before saving, so the
            ' new workbook replaces it.
            If FileSys.FileExists(filename) = True Then
                FileSys.DeleteFile(filename, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            End If
            Dim flags As New SaveExcelFlags
            flags.CellStyle = True '是否保存单元格样式

            Tables(e.Form.Name & "_Table1").SaveExcel(filename, "数据", flags)
            ' Answering Yes starts a process on the file path, which opens it with its associated
            ' program.
            If MessageBox.Show("数据导出成功!文件存放路径:" & filename & "是否打开?", "打开提示", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                '打开导出的文件
                Dim pro As New Foxtable.Process

                pro.File = filename

                pro.Start()
            Else
            End If

        End If

    End Sub

    Public Sub ALxjQgebf9PKtil54(ByVal e As Foxtable.ControlEventArgs) '清空
        Dim dt1 As Foxtable.WinForm.datetimepicker
        Dim dt2 As Foxtable.WinForm.datetimepicker
        Dim cb As Foxtable.WinForm.combobox
        Dim tb1 As Foxtable.WinForm.textbox
        Dim tb2 As Foxtable.WinForm.textbox

        ' The controls are looked up by fixed names, so renaming any of them on the form breaks
        ' this reset.
        dt1 = e.Form.Controls("DateTimePicker1")
        dt2 = e.Form.Controls("DateTimePicker2")
        cb = e.Form.Controls("ComboBox1")
        tb1 = e.Form.Controls("TextBox1")
        tb2 = e.Form.Controls("TextBox2")
        dt1.Value = ""
        dt2.Value = ""
        cb.Value = ""
        tb1.Value = ""
        tb2.Value = ""
    End Sub

    Public Sub AaGPicK7rKXH22jDH(ByVal e As Foxtable.ControlEventArgs) '设置下拉列表项
        ' GetComboListString returns the column's values joined with "|", the form a combo list
        ' expects.
        e.Sender.ComboList = DataTables("zjwl1").GetComboListString("经办人")

    End Sub

    Public Sub A8FwqAsf5biH6F78a(ByVal e As Foxtable.ControlEventArgs) ' 删除分录
        If Tables("temp_print").Rows.Count = 0 Then
            MessageBox.Show("无可操作的数据,请点<增加>按钮增加新单据", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        Dim row1 As Row
        row1 = Tables("temp_print").Current

        ' Current can be Nothing when no row is selected even though rows exist.
        If row1 IsNot Nothing Then

            If MessageBox.Show("删除当前分录?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                row1.Delete()
            Else
                ' Answering No sets Cancel on the event instead of deleting.
                e.Cancel = True
            End If


        Else
            MessageBox.Show("请选择要删除的分录?", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
        ' Save runs on every path past the empty-table check, so a deletion is written to the
        ' store right away.
        DataTables("temP_print").Save()
    End Sub

    Public Sub AjWV4ROzuiQuqYmgp(ByVal e As Foxtable.ControlEventArgs) '交款人数据合并

        Dim merge1 As New Merger()
        ' Rows come from 交款人.xls in the project's Attachments folder. The "$" suffix on jkrwh$
        ' names an Excel worksheet, and its rows are merged into the jkrwh DataTable.
        merge1.SourcePath = Foxtable.ProjectPath & "Attachments\交款人.xls"
        merge1.SourceTableName = "jkrwh$"

        merge1.DataTableName = "jkrwh"
        merge1.Format = "excel"
        merge1.Merge()
    End Sub

    Public Sub AOSvV341nvv7L6LNR(ByVal e As Foxtable.ControlEventArgs) '设置票据名称

        Dim dr As DataRow
        ' The control's value is spliced into the filter inside single quotes. When no pjlx row
        ' matches, TextBox3 keeps its previous value.
        dr = DataTables("pjlx").Find("票据代码 = '" & e.Sender.Value & "'")
        If dr IsNot Nothing Then
            e.Form.Controls("TextBox3").Value = dr.Item("票据名称")
        End If


    End Sub

    Public Sub A8eNXBTg4nDE3wk3i(ByVal e As Foxtable.ControlEventArgs) '设置票据代码下拉
        e.Sender.combolist = DataTables("pjlx").GetComboListString("票据代码")


    End Sub

    Public Sub A5MDs0cq8itJAX1qK(ByVal e As Foxtable.ControlEventArgs) '单位名称下拉
        ' Both lists are joined with "|", so the dropdown offers 单位名称 values from dwzd followed by
        ' 付款人 values from zjwl1.
        e.Sender.ComboList = DataTables("dwzd").GetComboListString("单位名称") & "|" & DataTables("zjwl1").GetComboListString("付款人")

    End Sub

    Public Sub Avh2RmAa3JvCScnQW(ByVal e As Foxtable.TreeViewEventArgs) 'treeview点击节点后过滤 
        If CType(e.Node, CustomTreeNodeProperty).Name = "显示所有" Then
            Tables("领用人维护_Table1").Filter = ""
        Else
            ' This filter matches only the single 分组 column of the fixed 领用人维护 form's table,
            ' unlike the two-level tree handler.
            Tables("领用人维护_Table1").Filter = "分组='" & CType(e.Node, CustomTreeNodeProperty).Text & "'"
        End If
    End Sub

    Public Sub AWskWEkYHHGW8PlWh(ByVal e As Foxtable.ControlEventArgs) '计算批量打印时数字内容
        Dim num1 As Integer
        ' The value is converted to Integer. When it is zero or negative, textbox2 keeps its
        ' previous text; a value of 5 produces the message with 5.
        num1 = e.Sender.Value
        If num1 > 0 Then
            e.Form.Controls("textbox2").text = "本次批量打印的票据数为:" & num1 & "张【交款人留空】"
        End If

    End Sub

    Public Sub ARLukXJjS6VhefLww(ByVal e As Foxtable.ControlEventArgs) '设置下来公式
        ' Only 临时项目 values from rows whose 临时列名 is 'fHR' are offered.
        e.Sender.ComboList = DataTables("lrcz").GetComboListString("临时项目", "临时列名 = 'fHR'")
    End Sub

    Public Sub A0stCkPqAeFY7kP5Z(ByVal e As Foxtable.ControlEventArgs) '付款方式分录行删除
        ' The question is asked before the current row is looked up. If there is no current row,
        ' Yes does nothing, and No sets Cancel.
        If MessageBox.Show("确认删除当前行吗?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            Dim dr As Row
            dr = Tables(e.Form.Name & "_table1").Current
            If dr IsNot Nothing Then
                dr.Delete()
            End If

        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub AvYvLJho6vjC75Ps2(ByVal e As Foxtable.ControlEventArgs) '保存并关闭
        Dim dwmc, email, Savefile, sqm, savefile1 As String
        ' The inputs come from the tb_dwmc, mid and sid controls. mid is stored as email but is
        ' written out as the machine code.
        dwmc = e.Form.Controls("tb_dwmc").value
        email = e.Form.Controls("mid").value
        sqm = e.Form.Controls("sid").value
        savefile = "您的注册信息如下:" & vbCrLf & vbCrLf & "单位名称:" & dwmc & vbCrLf & vbCrLf & "机器码:" & email & vbCrLf & vbCrLf & "授权码:" & sqm & vbCrLf & vbCrLf & "保存时间:" & Date.Today & vbCrLf & vbCrLf & "如果有技术问题请联系我们,邮件地址:support@mail.example,我们将尽快帮您处理问题!"

        savefile1 = "云帆非税票据管理系统用户注册码申请信息:" & vbCrLf & vbCrLf & "单位名称:" & dwmc & vbCrLf & vbCrLf & "机器码:" & email & vbCrLf & vbCrLf & "申请时间:" & Date.Today & vbCrLf & vbCrLf & "请将此文件发送邮件到support@mail.example,我们将尽快给您注册软件!"

        ' The file names append year, month and day without zero-padding; for example, month 3 and
        ' day 5 contribute "35".
        Dim Savefilename As String = SpecialFolder.MyDocuments & "\云帆非税票据管理软件【授权信息】" & Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"
        Dim Savefilename1 As String = SpecialFolder.MyDocuments & "\云帆非税票据管理软件【用户注册码申请信息】" & Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"

        If Vars("reg") = False Then

            ' Without registration, the application file is written even when the unit name is
            ' empty. Only when a name is present is the file then opened.
            FileSys.WriteAllText(Savefilename1, savefile1, False)
            If dwmc = "" Then
                MessageBox.Show("请输入要注册的单位名称,此名称为单位的真实名称,注册后不可修改请正确输入!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                e.Form.Controls("tb_dwmc").Select()
            Else
                MessageBox.Show("稍后会生成单位信息,请将此信息发送给我们,业务QQ:10000001 或 邮箱:support@mail.example!我们将会为您提供注册码!", "云帆非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Dim pro As New Foxtable.Process
                ' This path is built with the same expression as Savefilename1, so it opens the
                ' file just written.
                pro.File = SpecialFolder.MyDocuments & "\云帆非税票据管理软件【用户注册码申请信息】" & Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"

                pro.Start()
            End If
        Else

            ' False means the file is overwritten rather than appended to. The authorization file
            ' is then opened with its associated program.
            FileSys.WriteAllText(Savefilename, savefile, False)


            MessageBox.Show("注册信息已经保存到:我的文档中,请妥善保存!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Dim pro1 As New Foxtable.Process
            pro1.File = SpecialFolder.MyDocuments & "\云帆非税票据管理软件【授权信息】" & Date.Today.Year & Date.Today.Month & Date.Today.Day & ".txt"

            pro1.Start()

        End If


    End Sub

End Module
