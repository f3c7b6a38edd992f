' Ribbon and context-menu handlers for a ticket-register project. The help buttons open a help
' file under the project folder. Backup copies the live database data\fsdata.mdb to a user-chosen
' .dat file, and restore copies a chosen .dat file back over it. Two row commands on table
' pjlyjl.pjrk void or un-void the current ticket number, but only while it is unused. The last
' handler calls Syscmd.Project.Update.
Option Compare Text

Imports Foxtable

Public Module UserCode
    Sub AOC5OK2xVbY6xSRnZ(ByVal e As Foxtable.RibbonButtonEventArgs)
        Dim p As New Foxtable.Process
        p.File = ProjectPath & "/help/系统帮助.chm"
        p.Start()
    End Sub


    Sub AJIwdweQAGBrHgzlP(ByVal e As Foxtable.RibbonButtonEventArgs)
        '[备份系统全部数据]
        '系统自带“备份”按钮的执行代码,请勿删除此按钮
        '如果此按钮被删除,备份数据将无法继续进行
        Dim sfd As New System.Windows.Forms.SaveFileDialog
        sfd.Filter = "备份文件|*.dat"
        sfd.Title = "请选择保存路径及保存文件名!"
        sfd.InitialDirectory = ProjectPath & "databak\"
        ' The yyyyMMdd stamp gives each day's backup its own default name, so two backups taken on
        ' the same day share a name unless the user changes it.
        sfd.FileName = "fsdata" & Format(Date.Today, "yyyyMMdd")
        If sfd.ShowDialog = DialogResult.OK Then
            ' The overwrite flag True lets a same-day backup replace the earlier file without an
            ' error.
            FileSys.CopyFile(ProjectPath & "data\fsdata.mdb", sfd.FileName, True)
            MessageBox.Show("数据备份成功~", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    Sub ABmU8ZZ0hfa2R0XQ3(ByVal e As Foxtable.ContextCommandEventArgs)
        '[恢复未作废票据号]
        '本段代码为通过按钮事件触发
        Dim r As Foxtable.Row = Tables("pjlyjl.pjrk").Current	'获取列表当前行
        If r IsNot Nothing Then
            If r("作废") = True Then
                ' A ticket counts as unused only when the issuing unit, amount and issue date are
                ' all null; any filled field blocks the restore.
                If r.IsNull("开具单位") And r.IsNull("金额") And r.IsNull("开票日期") Then
                    If System.Windows.Forms.MessageBox.Show("确认将当前票据号恢复到未作废状态吗?", Vars.Var("rjmc"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning) = DialogResult.Yes Then
                        r("作废") = False
                        r("作废日期") = Nothing
                        ' The whole remark is cleared, including the text the void command
                        ' appended, so any earlier notes are lost too.
                        r("备注说明") = Nothing

                    Else
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("此单据已经参与过业务,不允许通过此功能恢复正常", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If

            Else
                MessageBox.Show("此单据未作废,不能恢复!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If

        Exit Sub

    End Sub


    Sub ARqLUpHJG1ew2Q5oC(ByVal e As Foxtable.RibbonButtonEventArgs)
        Dim p As New Foxtable.Process
        p.File = ProjectPath & "/help/系统帮助.chm"
        p.Start()

    End Sub


    Sub AsXzxYQaZY7nw4Xyw(ByVal e As Foxtable.ContextCommandEventArgs)
        '[作废当前行]
        '本段代码为通过按钮事件触发
        Dim r As Foxtable.Row = Tables("pjlyjl.pjrk").Current	'获取列表当前行
        If r IsNot Nothing Then
            ' This is the same unused test as the restore command, so both commands only ever act
            ' on tickets with no business data.
            If r.IsNull("开具单位") And r.IsNull("金额") And r.IsNull("开票日期") Then
                If System.Windows.Forms.MessageBox.Show("本操作一般用于由于印刷问题而造成的残次票据的处理,确认继续吗?", Vars.Var("rjmc"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning) = DialogResult.Yes Then
                    r("作废") = True
                    r("作废日期") = Date.Today
                    ' Each void appends to the existing remark rather than replacing it.
                    r("备注说明") = r("备注说明") & "本张票据人为作废,日期为:" & Date.Today & ";  "
                Else
                    Exit Sub
                End If

            Else
                MessageBox.Show("此单据已经参与过业务,不允许通过此功能作废!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End If
    End Sub


    Sub AyzA3rMKtG8TxPMdY(ByVal e As Foxtable.RibbonButtonEventArgs)
        '系统自带还原数据事件,请勿删除
        '如果此按钮被删除,还原数据功能将无法继续进行

        If System.Windows.Forms.MessageBox.Show("进行数据还原会丢失当前的所有数据,是否进行还原?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            Dim ofd As New System.Windows.Forms.OpenFileDialog
            ofd.Filter = "备份文件|*.dat"
            ofd.InitialDirectory = ProjectPath & "databak\"
            If ofd.ShowDialog = DialogResult.OK Then
                ' The chosen file overwrites the live database outright, which is why the user was
                ' warned first that current data will be lost.
                FileSys.CopyFile(ofd.FileName, ProjectPath & "data\fsdata.mdb", True)
                MessageBox.Show("数据还原完毕,系统将自动关闭,请重新打开软件!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The project exits after the copy, so the restored database is only used once the
                ' software is reopened.
                Syscmd.Project.Exit()
            End If

        End If

    End Sub


    Sub AoSckT8oYSwoxJ22c(ByVal e As Foxtable.RibbonButtonEventArgs)
        '[更新本程序]
        Syscmd.Project.Update()

    End Sub
End Module
