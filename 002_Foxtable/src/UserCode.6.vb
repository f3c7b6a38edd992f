' Event handlers for Foxtable forms that edit, delete, search, total and export fee documents,
' built on header table fssr1 with child rows in fssr2 and ticket stock in pjrk. Shared state
' passes through Vars: the F12 key handler sets Vars("del_shenhedj") to True, and after that the
' edit and delete handlers skip the 审核 check. Vars("rjmc") is the caption of most message boxes,
' and Vars("reg") gates export. The load, edit and delete handlers each set the same buttons
' (Button10, Button01, bc, xg), so a change to one handler's button states affects the others.
' Option Compare Text makes the string comparisons below case-insensitive.
Option Compare Text
Imports System.Drawing.Color

Public Module UserCode
    '非税收入处理单据--单据修改按钮事件--ControlClick事件
    Public Sub AFcrS1LsGoJndwe2c(ByVal e As Foxtable.ControlEventArgs)

        ' The code below reads the current row, which exists only when the table has rows, so an
        ' empty table exits here.
        If Tables("fssr1").Rows.Count = 0 Then          '判断有无可修改数据
            MessageBox.Show("无可修改的数据,请点<增加>按钮增加新单据", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        Dim cr As Row = Tables("fssr1").Current
        ' The number is stored before any check, so Vars("djbh") is set even when the edit is
        ' refused below.
        Vars("djbh") = cr.Item("编号")
        ' Without the F12 override an approved document is refused. With the override, the Else
        ' branch unlocks at once, skipping both the approval check and the confirmation message.
        If Vars("del_shenhedj") = False Then
            If cr.Item("审核") = True Then   '判断主单是否已经审核
                MessageBox.Show("当前单据已经审核不能修改", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Tables("fssr1").Current.Locked = False      '解锁主单数据
            ' Unlocking the header row is not enough: every fssr2 child row has its own Locked
            ' flag, so each one is unlocked as well.
            Dim xrows As List(Of Foxtable.DataRow) = Tables("fssr1").Current.DataRow.GetChildRows("fssr2")   '定义变量row1
            For Each row1 As Foxtable.DataRow In xrows                               '循环子表数据,置为可修改状态
                row1.Locked = False
            Next
            MessageBox.Show("当前单据已经可以修改", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Text = "当前单据正在被编辑!"
        Else
            Tables("fssr1").Current.Locked = False      '解锁主单数据
            '子表
            Dim rows As List(Of Foxtable.DataRow) = Tables("fssr1").Current.DataRow.GetChildRows("fssr2")   '定义出变量row
            For Each row As Foxtable.DataRow In rows
                row.Locked = False
            Next
        End If
        ' After unlocking, Button10, Button01 and bc are enabled and the clicked button is
        ' disabled so it can't be pressed again. The AfterLoad handler sets the first two from the
        ' lock state instead.
        e.Form.Controls("Button10").Enabled = True
        e.Form.Controls("Button01").Enabled = True
        e.Sender.Enabled = False         '禁止重复按
        e.Form.Controls("bc").Enabled = True
    End Sub

    '单据查询--列印--ControlClick事件
    Public Sub AVgGAdRHTBOM3joy6(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As Table = Tables("批量打印_Table1")
        If tb.Rows.Count = 0 Then
            MessageBox.Show("当前无数据,请查询完成再点击此按钮!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Checks every row in the result table, which selects the whole query result in one click.
        For Each r As Row In tb.Rows
            r.Checked = True
        Next
    End Sub

    '默认信息维护--Form加载事件--FirstLoad事件
    Public Sub Au9ZNvlMOkYvJhbbN(ByVal e As Foxtable.FormEventArgs)
        ' The four grids are split by the 临时列名 code, so each tab shows one kind of default. The
        ' add-check-code handler writes rows tagged 'JYM', the value table2 filters on.
        Tables("默认信息维护_table1").Filter = "临时列名='DWBM'"
        Tables("默认信息维护_table2").Filter = "临时列名='JYM'"
        Tables("默认信息维护_table3").Filter = "临时列名='FHR'"
        Tables("默认信息维护_table4").Filter = "临时列名='JBR'"

        Dim ts As WinForm.TabControl = e.Form.Controls("TabControl1")
        ' The wrapper's BaseControl is cast to C1DockingTab because the visual style is set on the
        ' underlying control.
        CType(ts.BaseControl, C1.Win.C1Command.C1DockingTab).VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
    End Sub

    '资金往来单据--左转到查找单据--ControlClick事件
    Public Sub A2uuxH0RtCNBArUqp(ByVal e As Foxtable.ControlEventArgs)

        If Tables("zjwl1").Rows.Count = 0 Then
            Exit Sub
        End If

        ' Any row state other than Unchanged blocks the search, including Added for a new, unsaved
        ' document.
        If Tables("zjwl1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            MessageBox.Show("请保存当前单据后再进行查找操作!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Forms("zjwl_查找单据").Show(Integer.MaxValue, Integer.MaxValue)

    End Sub

    '票据流转记录--artForm关闭事件--ControlKeyDown事件
    Public Sub AbwKPm4M4eypv1voJ(ByVal e As Foxtable.ControlEventArgs)

        ' The pjlyjl table is checked before pjrk, and the first one with pending changes stops
        ' the close. A table whose view has no rows is not checked even if its DataTable has
        ' changes.
        If Tables("pjlyjl").Rows.Count > 0 AndAlso DataTables("pjlyjl").HasChanges() Then
            MessageBox.Show("有未保存的数据,请保存或者删除后再退出", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If Tables("pjrk").Rows.Count > 0 AndAlso DataTables("pjrk").HasChanges() Then
            MessageBox.Show("有未保存的数据,请保存或者删除后再退出", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        e.Form.Close()
    End Sub

    '收入处理单据--Form加载事件--AfterLoad事件
    Public Sub AHOM1ynen1LEexZGg(ByVal e As Foxtable.FormEventArgs)
        With Tables("fssr1.fssr2")
            ' Grand totals are turned on for the 数量 and 金额 columns of the child view, and the
            ' total row is switched on for the view itself.
            .Cols("数量").GrandTotal = True
            .Cols("金额").GrandTotal = True
            .GrandTotal = True
        End With

        MainTable = Tables("fssr1")          '发生事项加载时显示最后一条单据记录但不锁定
        ' Selects the last row. With no rows the position is -1 and Current is Nothing, so the
        ' button block below is skipped.
        Tables("fssr1").Position = Tables("fssr1").Rows.Count - 1
        If Not Tables("fssr1").Current Is Nothing Then '判断若当前行主表不为空时,
            ' A locked document disables Button10 and Button01. An unlocked one, such as a new
            ' unsaved row, enables both.
            If Tables("fssr1").Current.Locked = True Then '且已锁定时,让<修改>和<删除>按钮为不可用状态
                e.Form.Controls("Button10").Enabled = False
                e.Form.Controls("Button01").Enabled = False
            Else                        '否则所有按钮可用
                e.Form.Controls("Button10").Enabled = True
                e.Form.Controls("Button01").Enabled = True
            End If
        End If
        e.Form.Controls("bc").Enabled = False        '初始时禁止重复按

        ' If the lsconf setting is "Y" (or "y", under Option Compare Text), ComboBox5 is hidden
        ' and DropBox1 is shown. Any other value hides DropBox1. If there is no setting row, both
        ' controls stay visible.
        Dim r As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='lyrtjms'")
        If Not r Is Nothing Then
            If r.Item("F_val") = "Y" Then
                e.Form.Controls("ComboBox5").Visible = 0
            Else
                e.Form.Controls("DropBox1").Visible = 0
            End If
        End If

        ' Same pattern for the jkrtjms key, choosing between ComboBox1 and DropBox2.
        r = DataTables("lsconf").Find("f_vkey='jkrtjms'")
        If Not r Is Nothing Then
            If r.Item("F_val") = "Y" Then
                e.Form.Controls("ComboBox1").Visible = 0
            Else
                e.Form.Controls("DropBox2").Visible = 0
            End If
        End If


    End Sub

    '非税收入处理单据--Form关闭事件--关闭事件
    Public Sub AI9Q9IoABbGYlP4zp(ByVal e As Foxtable.FormEventArgs)

        If Not Tables("fssr1.fssr2").Current Is Nothing Or Not Tables("fssr1").Current Is Nothing Then '若当前行不为空
            ' For a new, unsaved document, answering Yes deletes the child rows first and then the
            ' header. Answering No sets e.Cancel so the form stays open.
            If Tables("fssr1").Current.DataRow.RowState = Foxtable.DataRowState.Added Then  '单据新加而未保存时删除
                If MessageBox.Show("确认不保存退出?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Dim frows As List(Of Foxtable.DataRow) = Tables("fssr1").Current.DataRow.GetChildRows("fssr2")   '定义出变量row
                    For Each frow As Foxtable.DataRow In frows
                        frow.Delete()
                    Next
                    Tables("fssr1").Current.Delete()
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf Tables("fssr1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then   '若不等于无修改状态(即修改后未保存)
                If MessageBox.Show("当前单据已修改,确认不保存当前单据退出吗?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Tables("fssr1").Current.Reject()    '取消当前单据修改
                    '子表方法
                    Dim srows As List(Of Foxtable.DataRow) = Tables("fssr1").Current.DataRow.GetChildRows("fssr2")   '定义出变量row
                    For Each srow As Foxtable.DataRow In srows
                        srow.Reject()
                    Next
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If
    End Sub

    '如一事件 ControlKeyDown 代码
    Public Sub AEVlyya4Q81TC3HQU(ByVal e As Foxtable.ControlKeyEventArgs)
        ' Only F12 sets the override. Once it is True, the edit and delete handlers no longer
        ' check 审核.
        If e.KeyCode = Keys.F12 Then
            Vars("del_shenhedj") = True
            MessageBox.Show("( ^_^ )~~允许删除(修改)当前单据!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    '批量打印--导出数据到excel--ControlClick事件
    Public Sub AyUcuaGVRrVoU80Co(ByVal e As Foxtable.ControlEventArgs)
        ' Export requires Vars("reg") to be True. This check and the ones below use a fixed
        ' caption instead of Vars("rjmc").
        If Vars("reg") = False Then
            MessageBox.Show("未注册版本不提供数据导出功能!", "示例非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The table name comes from the form name; for example, form 批量打印 gives 批量打印_Table1.
        Dim tb As Table = Tables(e.Form.Name & "_Table1")
        If tb.Rows.Count = 0 Then
            MessageBox.Show("请查询后再执行导出操作!", "示例非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        ' The output path is fixed, so each export overwrites the previous file.
        Dim strFile As String = ProjectPath & "Reports\资金往来流水查询.xls"                                              '导出文件的完整名称
        '''''''''''''''''''''有特殊要求不要修改下面的代码'''''''''''''''''''''''''''''''''
        Dim b As New XLS.Book(ProjectPath & "Attachments\资金往来.xls")  '打开Excel模板文件
        Dim s As XLS.Sheet = b.Sheets(0)                                 '获取第一个工作表
        ' The template's cell at row 3, column 0 gets a tag such as "<批量打印_Table1>". Build then
        ' fills that table's rows into the sheet.
        s(3, 0).Value = "<" & e.Form.Name & "_Table1" & ">"            '单元格里面使用类似于"<Table1>"的格式表示要套打的Table名称
        b.Build()                                                         '生成结果
        b.Save(strFile)                                                   '保存结果
        Dim p As New Foxtable.Process                                     '打开文件
        p.File = strFile
        p.Start()
    End Sub

    '统计溯源--生成统计报表--ControlClick事件
    Public Sub AuePDG0NefWRCL3dG(ByVal e As Foxtable.ControlEventArgs)

        Dim DateTimePicker1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim dateTimePicker2 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim CheckBox4 As WinForm.CheckBox = e.Form.Controls("CheckBox4")
        ' CheckBox1 adds 经办人 under 经办人分组. CheckBox2 adds month grouping.
        Dim CheckBox1 As WinForm.CheckBox = e.Form.Controls("CheckBox1")
        Dim CheckBox2 As WinForm.CheckBox = e.Form.Controls("CheckBox2")

        ' Both dates are required because each one is put directly into the filter string.
        If DateTimePicker1.Value Is Nothing OrElse dateTimePicker2.Value Is Nothing Then
            MessageBox.Show("请选择查询开始日期和结束日期", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim cb As CrossTableBuilder = New CrossTableBuilder("查询统计", DataTables("fssr1"))

        ' CheckBox4 switches the date field to 审核日期, both in this filter and in the year and month
        ' groups below. Rows with 作废 = true are always excluded.
        If CheckBox4.Checked Then
            cb.Filter = "审核日期>=#" & DateTimePicker1.Value & "# and 审核日期 <= #" & dateTimePicker2.Value & "# and 作废= false"
        Else
            cb.Filter = "日期>=#" & DateTimePicker1.Value & "# and 日期 <= #" & dateTimePicker2.Value & "# and 作废= false"
        End If

        If CheckBox4.Checked Then
            ' Year is always the outer horizontal group. When CheckBox2 is checked, month is added
            ' under it.
            cb.HGroups.AddDef("审核日期", Foxtable.DateGroupEnum.Year, "年度")          '把日期进行年度分组
        Else
            cb.HGroups.AddDef("日期", Foxtable.DateGroupEnum.Year, "年度")          '把日期进行年度分组
        End If
        If CheckBox2.Checked = True Then
            If CheckBox4.Checked Then
                cb.HGroups.AddDef("审核日期", "月份")
            Else
                cb.HGroups.AddDef("日期", "月份")
            End If


        End If '如果复选框选择为真;则显示月份
        cb.VGroups.AddDef("经办人分组")

        If CheckBox1.Checked = True Then
            cb.VGroups.AddDef("经办人")
        End If
        ' Sums 开票金额 into a column titled 金额合计.
        cb.Totals.AddDef("金额合计", "开票金额", False)
        '设置总计
        cb.HorizontalTotal = True                                                '设置水平总计
        cb.VerticalTotal = True                                                 '设置垂直总计
        ' Subtotals are turned on, but SubtotalLevel 1 limits them to a single subtotal row.
        cb.Subtotal = True                                              '显示所有水平方向分组小计
        cb.SubtotalLevel = 1                                            '设置只显示一行小计行
        ' The built result replaces the data source of the form's "_table1" table each time the
        ' button is clicked.
        Tables(e.Form.Name & "_table1").DataSource = cb.BuildDataSource()
        Tables(e.Form.Name & "_table1").AutoSizeCols(2)                 '自动调整列宽




    End Sub

    '收款项目设置--规则公式设置--ControlClick事件
    Public Sub AazCdn2GbXPpfHSst(ByVal e As Foxtable.ControlEventArgs)

        Dim CheckBox1 As WinForm.CheckBox = e.Form.Controls("CheckBox1")
        ' Each click flips CheckBox1 between enabled and disabled.
        If CheckBox1.Enabled = True Then
            CheckBox1.Enabled = False
        Else
            CheckBox1.Enabled = True
        End If

    End Sub

    '收款项目设置--返回--ControlClick事件
    Public Sub APBAlHMbfUbyBNxS0(ByVal e As Foxtable.ControlEventArgs)

        ' Only the current row's state is checked, so edits left in other skxm rows do not block
        ' the close.
        If Tables("skxm").Rows.Count > 0 Then                                                  '如有数据
            If Tables("skxm").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then                 '判断当前行是不是改变,
                MessageBox.Show("请先保存修改数据后再退出", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        e.Form.Close()
    End Sub

    '单据查询--返回--ControlClick事件
    Public Sub AcDnRpQZI72fQLKYh(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    '领用人维护--增加二级分组--ControlClick事件
    Public Sub AAQmDtAGyuKr4t9a1(ByVal e As Foxtable.ControlEventArgs)
        Dim tree As WinForm.TreeView = e.Form.Controls("TreeView1")
        If tree.SelectedNode IsNot Nothing Then
            ' When the selected node is a group, its name is written into the new row's 分组.
            ' Selecting the "显示所有" node, or no node, adds a row with no group.
            If DirectCast(tree.SelectedNode, CustomTreeNodeProperty).Name <> "显示所有" Then
                Dim groupName As String = DirectCast(tree.SelectedNode, CustomTreeNodeProperty).Name
                Dim r As Row = Tables("领用人维护_Table1").AddNew()
                r.Item("分组") = groupName
            Else
                Dim groupName As String = DirectCast(tree.SelectedNode, CustomTreeNodeProperty).Name
                Dim r As Row = Tables("领用人维护_Table1").AddNew
            End If
        Else
            Tables("领用人维护_Table1").AddNew
        End If

        Exit Sub
    End Sub

    '单位信息维护--增加校验码--ControlClick事件
    Public Sub AL3evnkXV4U3fdGgi(ByVal e As Foxtable.ControlEventArgs)
        Dim checkCode As String
        ' InputValue returns True only when the user confirms. The new lrcz row is tagged 'JYM' so
        ' it appears in the check-code grid of the defaults form.
        If InputValue(checkCode, "增加检验码", "请输入常用校验码") = True Then

            Dim r As Foxtable.DataRow = DataTables("lrcz").AddNew
            r.Item("临时列名") = "JYM"
            r.Item("临时项目") = checkCode
        Else
            e.Cancel = True
        End If

        Exit Sub

    End Sub

    '单据修改--删除单据--ControlClick事件
    Public Sub AVjiwMwooEOnsZxpF(ByVal e As Foxtable.ControlEventArgs)

        If Tables("fssr1").Rows.Count = 0 Then          '判断有无可修改数据
            MessageBox.Show("无可删除的数据,请点<增加>按钮增加新单据", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        ' The ticket is looked up in pjrk by the number in ComboBox2 before the document is
        ' deleted, so it can still be released afterwards.
        Dim pjdr As Foxtable.DataRow = DataTables("pjrk").Find("票据号 = '" & e.Form.Controls("ComboBox2").value & "'")   '筛选出当前票据

        ' Without the F12 override, an approved document can't be deleted.
        If Vars("del_shenhedj") = False Then
            If Tables("fssr1").Current.Item("审核") = True Then
                MessageBox.Show("此单据已经审核不允许删除", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If System.Windows.Forms.MessageBox.Show("单据删除后,此号码会被释放,确认删除本张单据吗", Vars("rjmc"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

                Tables("fssr1").Current.Locked = False      '解锁主单数据
                '子表
                Dim rows As List(Of Foxtable.DataRow) = Tables("fssr1").Current.DataRow.GetChildRows("fssr2")   '定义出变量row

                ' Each child row is unlocked and deleted before the header row is deleted.
                For Each row As Foxtable.DataRow In rows
                    row.Locked = False
                    row.Delete()
                Next

                Tables("fssr1").Current.Delete()
                ' Resets the ticket's 已开否 and 作废 flags and clears its issue fields, which frees
                ' the number for reuse as the prompt says. If the ticket is not found, the
                ' document is still deleted.
                If Not pjdr Is Nothing Then
                    pjdr.Item("已开否") = False
                    pjdr.Item("开具单位") = Nothing
                    pjdr.Item("开票日期") = Nothing
                    pjdr.Item("金额") = Nothing
                    pjdr.Item("作废") = False
                    pjdr.Item("作废日期") = Nothing
                End If

                ' Saves the header deletions, the child deletions and the ticket reset, in that
                ' order.
                DataTables("fssr1").Save()
                DataTables("fssr2").Save()
                DataTables("pjrk").Save()
            Else
                e.Cancel = True
            End If
        Else
            If System.Windows.Forms.MessageBox.Show("单据删除后,此号码会被释放,确认删除本张单据吗?", Vars("rjmc"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                Tables("fssr1").Current.Locked = False      '解锁主单数据
                For Each row As Foxtable.DataRow In Tables("fssr1").Current.DataRow.GetChildRows("fssr2")
                    row.Locked = False
                    row.Delete()
                Next
                Tables("fssr1").Current.Delete()
                If Not pjdr Is Nothing Then
                    pjdr.Item("已开否") = False
                    pjdr.Item("开具单位") = Nothing
                    pjdr.Item("开票日期") = Nothing
                    pjdr.Item("金额") = Nothing
                    pjdr.Item("作废") = False
                    pjdr.Item("作废日期") = Nothing
                End If

                DataTables("fssr1").Save()
                DataTables("fssr2").Save()
                DataTables("pjrk").Save()
            Else
                e.Cancel = True
            End If
        End If
        ' These button states are set after a deletion and also when the user answers No. They are
        ' skipped only when the approval check exits early.
        e.Form.Controls("Button10").Enabled = 0
        e.Form.Controls("Button01").Enabled = 0
        e.Form.Controls("xg").Enabled = 1           '删除完后恢复可以修改
        e.Form.Controls("bc").Enabled = 0

    End Sub

    '收款项目设置--设置常用项目--ComboBoxSelectionChangeCommitted事件
    Public Sub AVbyXS2hpVFeDu1x2(ByVal e As Foxtable.ControlEventArgs)
        ' Copies the committed selection into the 0210Y control.
        e.Form.Controls("0210Y").value = e.Sender.Value
        Exit Sub
    End Sub

End Module
