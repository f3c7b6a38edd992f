' Event handlers for a Foxtable project's forms, all working through tables, data tables, forms
' and variables reached from OO_00oOO, with Vars("rjmc") used as every message box caption. The
' grid handlers guard the current row: adding, moving or deleting is blocked while it holds
' unsaved changes, or is only warned about when the row is locked. Deleting a zjwl1 slip clears
' the linked pjrk receipt's issue fields so that the load handler's query of unissued, unvoided
' receipts lists that number again. Other handlers save registration keys to lsconf, load print
' positions from print_conf, fill combo lists from lrcz, and copy fsmb2 template lines into
' fssr1.fssr2 from a tree that the last handler builds. Option Compare Text makes VB string
' comparisons here case-insensitive.
Option Compare Text

Partial Public Module UserCode

        Public Sub AjxkAizMrFdpEGI56(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("pjlx").Rows.Count > 0 Then
            ' Any state other than Unchanged (added, modified or deleted) means the current row is
            ' not saved yet, so a new row is refused until the user saves or deletes it.
            If OO_00oOO.Tables("pjlx").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请点击<保存>或者<删除>按钮", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                OO_00oOO.Tables("pjlx").AddNew()
            End If
        Else
            ' An empty table has no current row to check, so a row is added without the state
            ' test.
            OO_00oOO.Tables("pjlx").AddNew()
        End If

        End Sub

        Public Sub Ay8cVmWMeAKmViO8a(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.CurrentTable.Current Is Nothing = False Then
            ' Toggles the default marker. When this row's 备注 is empty, 备注 is first cleared on
            ' every lrcz row with the same 临时列名, so afterwards only this row carries "默认值" for
            ' that name; a second click clears it again.
            If OO_00oOO.CurrentTable.Current.IsNull("备注") = True Then
                OO_00oOO.DataTables("lrcz").ReplaceFor("备注", "", "临时列名='" & OO_00oOO.CurrentTable.Current.Item("临时列名") & "'")
                OO_00oOO.CurrentTable.Current.Item("备注") = "默认值"
            Else
                OO_00oOO.CurrentTable.Current.Item("备注") = ""
            End If
        End If

        End Sub

        Public Sub AgpnJF5Hy4xJq0xf0(ByVal e As Foxtable.ControlEventArgs)

            If e.Form.Controls("sid").value = Nothing Then
                MessageBox.Show("请输入注册码", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf e.Form.Controls("tb_dwmc").value = Nothing Then
                MessageBox.Show("单位名称为空,请输入单位名称后再保存,一经注册单位名称不允许修改", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
            ' Find returns the first match or Nothing, so lsconf must already hold rows keyed
            ' DWMC, ZCM and jqm before these writes. The mid value is written without being
            ' checked.
            Dim row As Foxtable.DataRow = OO_00oOO.DataTables("lsconf").Find("f_vkey = 'DWMC'", "", 0)
            row.Item("f_val") = e.Form.Controls("tb_dwmc").value
            row = OO_00oOO.DataTables("lsconf").Find("f_vkey = 'ZCM'", "", 0)
            row.Item("f_val") = e.Form.Controls("sid").value
            row = OO_00oOO.DataTables("lsconf").Find("f_vkey = 'jqm'", "", 0)
            row.Item("f_val") = e.Form.Controls("mid").value
            OO_00oOO.DataTables("lsconf").Save
            e.Form.Close()
            MessageBox.Show("请重新登陆本系统判断注册码是否有效", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The project exits straight after saving, so the new registration values are only
            ' judged at the next login.
            Syscmd.Project.Exit(True)
            End If

        End Sub

        Public Sub Aq9dXkarQPWgr6ThX(ByVal e As Foxtable.FormEventArgs)

            Dim row As DataRow
            ' Each print_conf row whose F_num starts with 01 drives three controls named from its
            ' F_num: for F_num "0105" these are 0105X, 0105Y and chb0105. The checkbox is only
            ' ever set here, never cleared, so it keeps its designer state unless F_P is "1".
            For Each row In OO_00oOO.DataTables("print_conf").Select("F_num like '01%'")
                e.Form.Controls(row.Item("F_num") & "X").value = row.Item("F_X")
            e.Form.Controls(row.Item("F_num") & "Y").value = row.Item("F_Y")
            If row.Item("F_P") = "1" Then
                e.Form.Controls("chb" & row.Item("F_num")).checked = 1
            End If
         Next

            ' When Vars("reg") is False, chb0120 is forced on and disabled, so it cannot be
            ' unticked on this form.
            If OO_00oOO.Vars("reg") = False Then
                e.Form.Controls("chb0120").checked = True
                e.Form.Controls("chb0120").Enabled = False
            End If

        End Sub

        Public Sub AzvB0yK5rXLXcMICS(ByVal e As Foxtable.ControlEventArgs)

             ' This only informs the user; it neither cancels the event nor unlocks the row.
             If OO_00oOO.Tables("zjwl1").Current IsNot Nothing AndAlso OO_00oOO.Tables("zjwl1").Current.DataRow.Locked = True Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        End Sub

        Public Sub AwH1gPqY6tz7LnWWY(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("dwzd").Rows.Count > 0 Then
            Dim row As Foxtable.Row = OO_00oOO.Tables("dwzd").Current
                ' Choosing No returns at once; the deletion itself stays pending until dwzd is
                ' saved, as the save handler below does.
                If MessageBox.Show("确认要删除吗?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                row.Delete()
            Else
                Return
            End If
            row = Nothing
        End If

        End Sub

        Public Sub Acs22BCQCENF2V6VD(ByVal e As Foxtable.ControlEventArgs)

              OO_00oOO.Forms("录入_批量_select_skr").Open(Int32.MaxValue, Int32.MaxValue)

        End Sub

        Public Sub AW55xBrXcr6gCl6dJ(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("zjwl1").Rows.Count = 0 Then
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
        Else
            ' Moving off an unsaved slip is refused, so pending edits are never left behind on
            ' another position.
            If OO_00oOO.Tables("zjwl1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("当前单据未保存,请保存后再操作", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Position is zero-based, so 0 is the first slip.
                If OO_00oOO.Tables("zjwl1").Position = 0 Then
                    MessageBox.Show("已经是第一张了", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    OO_00oOO.Tables("zjwl1").Position -= 1
                End If

            End If
        End If

        End Sub

        Public Sub A8lO7IQQHcKBgcg5W(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("zjwl1").Rows.Count = 0 Then
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
        Else
            ' The receipt row is looked up before the slip is deleted, using the number currently
            ' shown in ComboBox2; it can be Nothing when no pjrk row has that 票据号.
            Dim row1 As Foxtable.DataRow = OO_00oOO.DataTables("pjrk").Find("票据号 = '" & e.Form.Controls("ComboBox2").Value & "'", "", 0)

            Dim row As Foxtable.DataRow
            ' When del_shenhedj is False, audited slips cannot be deleted. Both branches unlock and
            ' delete the child lines before the header row.
            If OO_00oOO.Vars("del_shenhedj") = False Then
                If OO_00oOO.Tables("zjwl1").Current.Item("审核") = True Then
                    MessageBox.Show("此单据已经审核不允许删除", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                If MessageBox.Show("单据删除后,此号码会被释放,确认删除本张单据吗?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OO_00oOO.Tables("zjwl1").Current.Locked = False

                    ' Child lines are reached through the zjwl2 relation of the current slip. Each
                    ' is unlocked before Delete, and the header follows only after all of them.
                    For Each row In OO_00oOO.Tables("zjwl1").Current.DataRow.GetChildRows("zjwl2")
                        row.Locked = False
                        row.Delete()
                    Next

                    OO_00oOO.Tables("zjwl1").Current.Delete()
                    If row1 IsNot Nothing Then
                        ' Resetting 已开否 and 作废 to False returns the receipt to the pool that the
                        ' load handler counts with 已开否=0 and 作废=0, which is how the number is
                        ' "released".
                        row1.Item("已开否") = False
                        row1.Item("开具单位") = Nothing
                        row1.Item("开票日期") = Nothing
                        row1.Item("金额") = Nothing
                        row1.Item("作废") = False
                        row1.Item("作废日期") = Nothing
                    End If
                    ' The header table is saved first, then the lines, then the receipt table.
                    OO_00oOO.DataTables("zjwl1").Save()
                    OO_00oOO.DataTables("zjwl2").Save
                    OO_00oOO.DataTables("pjrk").Save()
                Else
                    e.Cancel = True
                End If
            Else
                If MessageBox.Show("确认删除本张单据吗?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    OO_00oOO.Tables("zjwl1").Current.Locked = False
                    For Each row In OO_00oOO.Tables("zjwl1").Current.DataRow.GetChildRows("zjwl2")
                        row.Locked = False
                        row.Delete()
                    Next
                    OO_00oOO.Tables("zjwl1").Current.Delete()
                    If row1 IsNot Nothing Then
                        row1.Item("已开否") = False
                        row1.Item("开具单位") = Nothing
                        row1.Item("开票日期") = Nothing
                        row1.Item("金额") = Nothing
                        row1.Item("作废") = False
                        row1.Item("作废日期") = Nothing
                    End If
                    ' The three saves run whether or not a matching receipt row was found.
                    OO_00oOO.DataTables("zjwl1").Save()
                    OO_00oOO.DataTables("zjwl2").Save
                    OO_00oOO.DataTables("pjrk").Save()
                Else
                    e.Cancel = True
                End If
            End If

            ' These buttons are reset after either answer to the dialog; only the audited-slip
            ' Return skips them.
            e.Form.Controls("Button10").Enabled = 0
            e.Form.Controls("Button01").Enabled = 0
            e.Form.Controls("xg").Enabled = 1

            e.Form.Controls("bc").Enabled = 0
        End If

        End Sub

        Public Sub ARHrseATXRZlss3Zu(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("zjwl1").Current IsNot Nothing AndAlso OO_00oOO.Tables("zjwl1").Current.DataRow.Locked = True Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        End Sub

        Public Sub Ai6HncEq27VtyCrOX(ByVal e As Foxtable.ControlEventArgs)

			' GetComboListString joins the 临时项目 values of lrcz rows whose 临时列名 is JYM into one
			' "|"-separated list for the combo box.
			e.Sender.ComboList = OO_00oOO.DataTables("lrcz").GetComboListString("临时项目", "临时列名 = 'JYM'", "")

        End Sub

        Public Sub AYtxjkTP6JZxQMtyN(ByVal e As Foxtable.ControlEventArgs)

             Dim lv As WinForm.ListView = e.Form.Controls("ListView1")
            For Each lvr As WinForm.ListViewRow In lv.Rows
                lvr.Checked = True
            Next

        End Sub

        Public Sub AlahjvUkYXzFvjArQ(ByVal e As Foxtable.BindingEventArgs)

            ' The bound value is reduced to its year, so a date in 2021 shows as 2021; this is
            ' late-bound on whatever object the binding supplies.
            e.Value = e.Value.year()

        End Sub

        Public Sub AbDHtVhJaEsbirCmO(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("fssr1").Current IsNot Nothing AndAlso OO_00oOO.Tables("fssr1").Current.DataRow.Locked = True Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        End Sub

        Public Sub AWVOx1cDjU8TWmm7h(ByVal e As Foxtable.ControlEventArgs)

				e.Sender.ComboList = OO_00oOO.DataTables("lrcz").GetComboListString("临时项目", "临时列名 = 'JBR'", "")

        End Sub

        Public Sub AaiEISW3nBRSaVb5P(ByVal e As Foxtable.ControlEventArgs)

            If OO_00oOO.Tables("jldw").Rows.Count > 0 Then
            Dim row As Foxtable.Row = OO_00oOO.Tables("jldw").Current
                If MessageBox.Show("确认要删除吗?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                row.Delete()
            Else
                Return
            End If
            row = Nothing
        End If

        End Sub

        Public Sub AOR1fGInvsfAqEmqM(ByVal e As Foxtable.ControlEventArgs)

            ' Only a Nothing value blocks the save. Saving dwzd also commits any row deletions
            ' left pending by the delete handler above.
            If e.Form.Controls("TextBox5").value Is Nothing Then
            MessageBox.Show("请输入单位名称", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Else
            OO_00oOO.DataTables("dwzd").Save
            MessageBox.Show("保存成功", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        End Sub

        Public Sub AB9ylmpiX729Pe6le(ByVal e As Foxtable.ControlEventArgs)

            Dim lv As WinForm.ListView = e.Form.Controls("ListView1")
            For Each lvr As WinForm.ListViewRow In lv.Rows
                lvr.Checked = False
            Next

        End Sub

        Public Sub AB3MoujYNqsYyUQSc(ByVal e As Foxtable.FormEventArgs)

            Dim tb As WinForm.TabControl = e.Form.Controls("TabControl1")
            tb.BaseControl.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue

            Dim cmd As New Foxtable.SQLCommand
            cmd.ConnectionName = "fsdata"
            ' The count comes first so the list views are filled only when at least one receipt of
            ' category 01 is neither issued nor voided; with a count of 0 the form keeps its
            ' designer state.
            cmd.CommandText = "select count(票据号) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and (已开否=0 and 作废=0)"
            If cmd.ExecuteScalar = 0 Then
            Else
                cmd.CommandText = "select 票据号 from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and (已开否=0 and 作废=0)"
                Dim dt As DataTable = cmd.ExecuteReader(False)
                ' The receipt numbers become one "|"-joined string, which is split again below;
                ' for numbers A1 and A2 that is "A1|A2", giving two list rows and the label
                ' "<<共2张可用".
                Dim s As String = dt.GetComboListString("票据号", "", "")

                Dim lv1 As WinForm.ListView = e.Form.Controls("ListView1")
                Dim lv2 As WinForm.ListView = e.Form.Controls("ListView2")
                Dim all() As WinForm.ListView = {lv1, lv2}
                For Each lv As WinForm.ListView In all
                    lv.View = View.List
                    lv.Images.AddSmallImage("img", "tjtb.png")
                Next
                ' Only ListView1 is cleared, re-imaged, switched to SmallIcon and filled;
                ' ListView2 only gets the List view and the image from the loop above.
                lv1.Rows.Clear()
                lv1.Images.Clear()
                lv1.Images.AddSmallImage("img", "tjtb.png")
                lv1.View = View.SmallIcon
                For Each str As String In s.Split("|")
                    Dim lvr As WinForm.ListViewRow = lv1.Rows.Add()
                    lvr.Text = str
                    lvr.ImageKey = "img"
                Next
                e.Form.Controls("Label3").Visible = 1
                e.Form.Controls("Label3").text = "<<共" & s.Split("|").Length & "张可用"

            End If

        End Sub

        Public Sub AAgsYVxXOzNzE2UCJ(ByVal e As Foxtable.ControlEventArgs)

            e.Form.Close()

        End Sub

        Public Sub AM7PNuEhiZxXj0mmK(ByVal e As Foxtable.FormEventArgs)

            Dim tb As WinForm.TabControl = e.Form.Controls("TabControl1")
            tb.BaseControl.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
            Dim table As Foxtable.Table = OO_00oOO.Tables("wl_查询_Table1")
            ' A grand total row is shown, with the 合计 column summed.
            table.Cols("合计").GrandTotal = True
            table.GrandTotal = True
            table = Nothing

        End Sub

        Public Sub ANExqtJbLV5mNQnn8(ByVal e As Foxtable.ControlEventArgs)

             If OO_00oOO.Tables("zjwl1").Rows.Count = 0 Then
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
        Else
            If OO_00oOO.Tables("zjwl1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("当前单据未保存,请保存后再操作", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' The last slip sits at Rows.Count - 1, so at that position there is no next slip
                ' to move to.
                If OO_00oOO.Tables("zjwl1").Position = OO_00oOO.Tables("zjwl1").Rows.Count - 1 Then
                    MessageBox.Show("已经是最后一张了", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    OO_00oOO.Tables("zjwl1").Position += 1
                End If
            End If
        End If

        End Sub

Public Sub A024C0ps2TJWniE8g(ByVal e As Foxtable.TreeViewEventArgs)

            Dim row As Foxtable.DataRow = e.Node.DataRow

        ' Level 0 nodes are the 模板编号 groups that the tree builder below creates, so they are
        ' cancelled and return before the form closes; level 1 nodes are the 模板名称 entries under
        ' them.
        Select Case e.Node.Level

            Case 0
                e.Cancel = True
                Return
            Case 1
                ' The node's own DataRow only gives the 模板编号; the matching FSMB1 row is fetched so
                ' its fsmb2 child lines can be read.
                Dim row1 As DataRow = OO_00oOO.DataTables("FSMB1").Find("[模板编号] = '" & row.Item("模板编号") & "'", "", 0)

                If row1 Is Nothing = False Then
                    For Each row2 As Foxtable.DataRow In row1.GetChildRows("fsmb2")

                        Dim r As Foxtable.Row

                        ' fssr1.fssr2 is the child table shown under fssr1's current row, so each
                        ' copied template line is added to the slip currently selected there.
                        r = OO_00oOO.Tables("fssr1.fssr2").AddNew()
                        r.Item("项目编码") = row2.Item("项目编码")
                        r.Item("项目名称") = row2.Item("项目名称")
                        r.Item("单位") = row2.Item("单位")
                        r.Item("标准") = row2.Item("标准")

                    Next
                End If

        End Select
    ' Only a level 1 node reaches this point, so the form closes after its template lines are
    ' copied, even when no FSMB1 row was found.
    e.Form.Close()

        End Sub

        Public Sub AjutpGNZckVdzEoOH(ByVal e As Foxtable.FormEventArgs)

            Dim tv As WinForm.TreeView = e.Form.Controls("TreeView1")
            ' Groups fsmb1 rows by 模板编号 and then 模板名称, giving the two node levels that the
            ' template selection handler above relies on.
            tv.BuildTree("fsmb1", "模板编号|模板名称", "", "")
            tv.ExpandAll()

        End Sub

End Module
