' Event handlers for Foxtable forms that manage receipts and their templates. They unlock a bill
' and its child rows for editing, cap how many entry rows can be added, and build grid filters
' from form controls. They also move ticket numbers between two list views, block closing with
' unsaved changes, and export a grid through an Excel template. The handlers share state only
' through OO_00oOO: its Tables and DataTables, and Vars entries such as rjmc, which is used as the
' caption of almost every message box.
Option Compare Text

Partial Public Module UserCode

    ''' <summary>
    ''' Unlocks the current zjwl1 row and every child row reached through the zjwl2 relation, then
    ''' enables Button10, Button01 and bc and disables the clicked button. When Vars("del_shenhedj")
    ''' is False, a row whose 审核 column is True is refused. Otherwise the audit state is ignored and
    ''' the unlock always happens.
    ''' </summary>
    Public Sub ACynSLj6heN7U8ivj(ByVal e As Foxtable.ControlEventArgs)
        '检查数据表的记录数
        If OO_00oOO.Tables("zjwl1").Rows.Count = 0 Then
            '如果没有记录，说明没有任何单据，则显示不可用的提示
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        Dim dr As Row
        dr = OO_00oOO.Tables("zjwl1").Current
        ' Vars("djbh1") is set to the current 编号 before any check, so it changes even when the
        ' edit is then refused.
        OO_00oOO.Vars("djbh1") = dr("编号")
        Dim ChildRows As List(Of Foxtable.DataRow), ChildRow, ChildRow1 As Foxtable.DataRow

        If OO_00oOO.Vars("del_shenhedj") = False Then
            If dr("审核") = True Then
                MessageBox.Show("当前单据已经审核不能修改", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                '单据可以修改
                If OO_00oOO.Tables("zjwl1").Current Is Nothing = False Then
                    OO_00oOO.Tables("zjwl1").Current.Locked = False
                    ' Header and children are unlocked together, so the bill's detail lines become
                    ' editable in the same step.
                    ChildRows = OO_00oOO.Tables("zjwl1").Current.DataRow.GetChildRows("zjwl2")
                    For Each ChildRow In ChildRows
                        ChildRow.Locked = False
                    Next
                End If
                MessageBox.Show("当前单据已经可以修改", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                e.Form.Text = "当前单据正在被编辑!"
            End If
        Else
            If OO_00oOO.Tables("zjwl1").Current Is Nothing = False Then
                OO_00oOO.Tables("zjwl1").Current.Locked = False
                ChildRows = OO_00oOO.Tables("zjwl1").Current.DataRow.GetChildRows("zjwl2")
                For Each ChildRow1 In ChildRows
                    ChildRow1.Locked = False
                Next
            End If
            MessageBox.Show("当前单据已经可以修改", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            e.Form.Text = "当前单据正在被编辑!"
        End If
        '无论主录入表是什么状态其下挂的子表都可以修改
        e.Form.Controls("Button10").Enabled = 1
        e.Form.Controls("Button01").Enabled = 1
        e.Sender.Enabled = 0
        e.Form.Controls("bc").Enabled = 1 '将保存按钮可用

    End Sub

    ''' <summary>
    ''' Adds an entry to the fsmb2 child grid of fsmb1, but only while the current template row is
    ''' unlocked.
    ''' </summary>
    Public Sub AgHm0CDhi32f4tH2w(ByVal e As Foxtable.ControlEventArgs)
        Dim fsmb1 As Table = OO_00oOO.Tables("fsmb1")
        If fsmb1.Current.DataRow.Locked = True Then
            MessageBox.Show("请先点击上方的【修改模板】按钮后再增加分录信息", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' A count above 4 means five entries already exist. With 4 rows the check passes and a
        ' fifth is added; with 5 the add is refused, so a template holds at most five entries.
        If OO_00oOO.Tables("fsmb1.fsmb2").Rows.Count > 4 Then
            MessageBox.Show("非税票据模板最大行数为5!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        OO_00oOO.Tables("fsmb1.fsmb2").AddNew() '添加一个分录
    End Sub

    ''' <summary>
    ''' Builds a filter for the form's grid from an optional lower bound (TextBox3), an optional
    ''' upper bound (TextBox4) and the radio buttons. RadioButton9 keeps voided rows and
    ''' RadioButton8 keeps non-voided ones. RadioButton7 adds no clause. For example, TextBox3 =
    ''' "A001" with TextBox4 empty and RadioButton8 checked gives "编号 &gt;= 'A001' And 作废 = false".
    ''' </summary>
    Public Sub AOGDD6EiZvi6rjdE1(ByVal e As Foxtable.ControlEventArgs)
        Dim tb As WinForm.TextBox = e.Form.Controls("TextBox3")
        Dim tb1 As WinForm.TextBox = e.Form.Controls("TextBox4")
        Dim box1 As WinForm.RadioButton = e.Form.Controls("RadioButton7")
        Dim box2 As WinForm.RadioButton = e.Form.Controls("RadioButton8")
        Dim box3 As WinForm.RadioButton = e.Form.Controls("RadioButton9")

        Dim filter As String
        With tb
            If .Value Is Nothing = False Then
                filter = "编号 >= '" & .Value & "'"
            End If
        End With
        With tb1
            If .Value Is Nothing = False Then
                ' A filter still holding Nothing compares as empty, so " AND " is added only after
                ' an earlier clause. The bounds are quoted, so the filter compares them as text: '10'
                ' sorts before '9'.
                If filter > "" Then filter &= " AND "
                filter &= "编号 <= '" & .Value & "'"
            End If
        End With
        If box3.Checked = True Then
            If filter > "" Then filter &= " And "
            filter &= "作废 = True"
        End If
        If box2.Checked = True Then
            If filter > "" Then filter &= " And "
            filter &= "作废 = false"
        End If
        ' The grid table is named after the form plus "_Table1", the same convention used by the
        ' close check and the export below.
        OO_00oOO.Tables(e.Form.Name & "_Table1").Filter = filter
    End Sub

    ''' <summary>
    ''' Adds a row to temp_print unless it already holds five. A full table sets e.Cancel so the
    ''' triggering event is cancelled as well.
    ''' </summary>
    Public Sub AbOp8PeGVcTKYpyBY(ByVal e As Foxtable.ControlEventArgs)
        '选择计划1——允许增加
        If OO_00oOO.Tables("temp_print").Rows.Count >= 5 Then
            MessageBox.Show("此单据最大只能增加到5行!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        Else
            OO_00oOO.Tables("temp_print").AddNew()
        End If
    End Sub

    Public Sub Azv7vpEpqMZWkZSyb(ByVal e As Foxtable.ControlEventArgs)

    End Sub

    ''' <summary>
    ''' Only informs the user; nothing is cancelled, so the action continues on the locked row.
    ''' </summary>
    Public Sub AAwW0yq7i1LbkH7TI(ByVal e As Foxtable.ControlEventArgs)
        If OO_00oOO.Tables("zjwl1").Current IsNot Nothing AndAlso OO_00oOO.Tables("zjwl1").Current.DataRow.Locked = True Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' Fills the sender's drop-down with ticket numbers from the fsdata connection. It joins pjrk
    ''' to pjlyjl on 内码 and keeps category '02' tickets that are neither issued (已开否 = 0) nor voided
    ''' (作废 = 0).
    ''' </summary>
    Public Sub AR7qu2jTkVRv1LdyP(ByVal e As Foxtable.ControlEventArgs)
        Dim Sql As SQLCommand
        Sql = New SQLCommand
        Sql.ConnectionName = "fsdata"
        Sql.CommandText = "select 票据号 from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and (已开否=0 and 作废=0)"
        Dim tb As Foxtable.DataTable = Sql.ExecuteReader(False) '通过调用SQL语句返回票据ID
        '将票据ID带入票据的下拉列表中
        e.Sender.ComboList = tb.GetComboListString("票据号", "", "")
    End Sub

    ''' <summary>
    ''' While the current zjwl1 row is editable, checks the chosen number against 编号 in fssr1. Any
    ''' match clears the choice and returns focus to the control.
    ''' </summary>
    Public Sub AE4aFEsUcxgMmcV1i(ByVal e As Foxtable.ControlEventArgs)
        If OO_00oOO.Tables("zjwl1").Current.Locked = False Then
            Dim sql As SQLCommand
            sql = New SQLCommand
            sql.ConnectionName = "fsdata"
            ' Appending "" turns Nothing into an empty string, and doubling single quotes stops a
            ' quote in the value from ending the SQL literal.
            sql.CommandText = "select count(编号) from {fssr1} where [编号]='" & Replace(e.Sender.Value & "", "'", "''") & "'"
            Dim k As Integer = sql.ExecuteScalar
            If k <> 0 Then
                MessageBox.Show("您选择的票据号已经开具或者作废,请重新选择!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Sender.Value = Nothing
                e.Sender.Select()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves every ticket shown in ListView2 back into ListView1 and refreshes the two labels with
    ''' the new counts.
    ''' </summary>
    Public Sub A7JM7aFL586Tu1Lf0(ByVal e As Foxtable.ControlEventArgs)
        Dim View1, View2 As WinForm.ListView
        View1 = e.Form.Controls("ListView1")
        View2 = e.Form.Controls("ListView2")
        View2.View = View.SmallIcon
        Dim dr, dr1, dr2 As ListViewRow
        For Each dr1 In View2.Rows
            dr = View1.Rows.Add '新增一个行
            View1.Images.AddSmallImage("img", "tjtb.png") '显示图片
            dr.Text = dr1.Text
            dr.ImageKey = "img"
        Next
        For Each dr2 In View2.Rows
            View2.Rows.Clear()
        Next
        e.Form.Controls("Label4").Visible = 1
        ' Labels are rebuilt from Rows.Count after the move, so they show the counts left in each
        ' list.
        e.Form.Controls("Label4").text = "已选择" & View2.Rows.Count & "张>>"
        e.Form.Controls("Label3").text = "<<共" & View1.Rows.Count & "张可用"
    End Sub

    ''' <summary>
    ''' Cancels closing the form while its grid table has unsaved changes.
    ''' </summary>
    Public Sub AEbi9KoKTA88jB4ri(ByVal e As Foxtable.FormEventArgs)
        ' Only the table of this form's grid is checked for unsaved changes.
        If OO_00oOO.Tables(e.Form.Name & "_Table1").DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请先保存再退出", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            e.Cancel = True '不允许退出 
        End If
    End Sub

    Public Sub AONEpkAJzClkOk0ER(ByVal e As Foxtable.ControlEventArgs)
        OO_00oOO.Forms("模板设置").Open(Integer.MaxValue, Integer.MaxValue) '打开"模板设置"窗口
    End Sub

    Public Sub AVJOtTEztEDKH8XW1(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

    ''' <summary>
    ''' Asks for a reviewer name and stores it in lrcz under 临时列名 "FHR". That is the row the
    ''' reviewer drop-down below reads back. Dismissing the prompt cancels the event and adds
    ''' nothing.
    ''' </summary>
    Public Sub ATwUFsff52klFJXU0(ByVal e As Foxtable.ControlEventArgs)
        Dim textr As String '定义一个string类型的变量
        If OO_00oOO.InputValue(textr, "增加复核人", "请输入常用复核人,以便下次录入直接参照") Then
            Dim dra As Foxtable.DataRow
            dra = OO_00oOO.DataTables("lrcz").AddNew(1) '新增一笔临时录入过的记录
            dra("临时列名") = "FHR"
            dra("临时项目") = textr
        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub AvLpymklIP6wN9NiL(ByVal e As Foxtable.BindingEventArgs)
        ' Replaces the bound date with its month number, so a value in March shows as 3.
        e.Value = e.Value.month   '取月份
    End Sub

    ''' <summary>
    ''' Level 0 nodes cancel and leave the form open. A level 1 node finds the FSMB1 row with the
    ''' same 模板编号, moves the fsmb1 grid to it when that row is visible there (FindRow &gt;= 0), and
    ''' closes the form. Deeper nodes just close it.
    ''' </summary>
    Public Sub AL7rpRXFeEbVScrV7(ByVal e As Foxtable.TreeViewEventArgs)
        Dim dr As Foxtable.DataRow = e.Node.DataRow
        Select Case e.Node.Level
            Case 0
                e.Cancel = True
                Exit Sub
            Case 1
                Dim mdr As Foxtable.DataRow = OO_00oOO.DataTables("FSMB1").Find("[模板编号] = '" & dr("模板编号") & "'", "", 0)
                If mdr Is Nothing = False Then
                    Dim mpos As Integer = OO_00oOO.Tables("fsmb1").FindRow(mdr)
                    If mpos >= 0 Then '成功找到，则定位
                        OO_00oOO.Tables("fsmb1").Position = mpos
                    End If
                End If

        End Select

        e.Form.Close() '关闭窗口
    End Sub

    Public Sub AzVFI0vpA5JPEGeae(ByVal e As Foxtable.ControlEventArgs)
        ' Copies the sender's value into control 0114Y.
        e.Form.Controls("0114Y").value = e.Sender.Value
    End Sub

    Public Sub AVp5jExAJoO2jJfbW(ByVal e As Foxtable.ControlEventArgs)
        If OO_00oOO.Tables("fssr1").Current IsNot Nothing AndAlso OO_00oOO.Tables("fssr1").Current.DataRow.Locked = True Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    Public Sub AeHRWY1BfyhGhaGjD(ByVal e As Foxtable.ControlEventArgs)
        Dim View1, View2 As WinForm.ListView
        View1 = e.Form.Controls("ListView1")
        View2 = e.Form.Controls("ListView2")
        View2.View = View.SmallIcon

        Dim dr, dr1 As ListViewRow
        If View1.SelectedRows.Count = 0 Then
            MessageBox.Show("请选择左边票据号再点击此按钮!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        For Each dr In View1.SelectedRows
            dr.Delete()
            dr1 = View2.Rows.Add '新增一个行
            View2.Images.AddSmallImage("img", "tjtb.png") '显示图片
            dr1.Text = dr.Text
            dr1.ImageKey = "img"
        Next

        e.Form.Controls("Label4").Visible = 1
        e.Form.Controls("Label4").text = "已选择" & View2.Rows.Count & "张>>"
        e.Form.Controls("Label3").text = "<<共" & View1.Rows.Count & "张可用"
    End Sub

    ''' <summary>
    ''' On load, the grid shows today's non-voided rows, and the pickers span the current month.
    ''' DaysInMonth supplies the last day, e.g. 30 in a 30-day month. When 录入_批量 is open, the date
    ''' filter is replaced by an 编号 In list built from Vars("temp_str").
    ''' </summary>
    Public Sub AgR4wCHdfHY4U5s7z(ByVal e As Foxtable.FormEventArgs)
        OO_00oOO.Tables("批量打印_Table1").Filter = "日期= #" & Date.Today & "# and 作废= false"
        Dim days As Integer = System.DateTime.DaysInMonth(System.DateTime.Today.Year, System.DateTime.Today.Month)
        e.Form.Controls("DateTimePicker1").value = New System.DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, 1)
        e.Form.Controls("DateTimePicker2").value = New System.DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, days)
        '如果录入_批量已经打开，重新查询其中所有的数据,票据号跟随发生变化
        If OO_00oOO.Forms("录入_批量").Opened = True Then
            OO_00oOO.Tables("批量打印_Table1").Filter = "编号  In  (" & OO_00oOO.Vars("temp_str") & ")"
        End If
    End Sub

    ''' <summary>
    ''' Opens the search form only when the current fssr1 row has no pending edits (RowState
    ''' Unchanged). An empty table does nothing.
    ''' </summary>
    Public Sub A4RH9F6KN2GgQ4Zee(ByVal e As Foxtable.ControlEventArgs)
        If OO_00oOO.Tables("fssr1").Rows.Count = 0 Then Exit Sub
        If OO_00oOO.Tables("fssr1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            MessageBox.Show("请保存当前单据后再进行查找操作!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        OO_00oOO.Forms("录入_查找单据").Show(Integer.MaxValue, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' Copies the sender's value into the five controls 0108Y to 0112Y.
    ''' </summary>
    Public Sub AJMIH6191xpxk7nmY(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Controls("0109Y").value = e.Sender.Value
        e.Form.Controls("0110Y").value = e.Sender.Value
        e.Form.Controls("0108Y").value = e.Sender.Value
        e.Form.Controls("0111Y").value = e.Sender.Value
        e.Form.Controls("0112Y").value = e.Sender.Value
    End Sub

    Public Sub AcGNd6GCeSm3JmGsu(ByVal e As Foxtable.ControlEventArgs)
        ' Lists stored reviewer names, i.e. lrcz rows whose 临时列名 matches the filter.
        e.Sender.ComboList = OO_00oOO.DataTables("lrcz").GetComboListString("临时项目", "临时列名 = 'fHR'", "")
    End Sub

    ''' <summary>
    ''' Exports the form's grid only when Vars("reg") is True and the grid has rows. A template
    ''' workbook is opened and a tag naming the grid table is written at row 3, column 0. Build
    ''' expands it, and the result is saved under Reports and opened with the program associated
    ''' with the file.
    ''' </summary>
    Public Sub AdYC0LSOaUgaa9wWL(ByVal e As Foxtable.ControlEventArgs)
        If OO_00oOO.Vars("reg") = False Then
            MessageBox.Show("未注册版本不提供数据导出功能!", "星河非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If OO_00oOO.Tables(e.Form.Name & "_Table1").Rows.Count = 0 Then
            MessageBox.Show("请查询后再执行导出操作!", "星河非税票据管理系统", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim Book As XLS.Book
        Book = New XLS.Book(OO_00oOO.ProjectPath & "Attachments\非税收入.xls") '新建一个excel
        Dim Filename As String = OO_00oOO.ProjectPath & "Reports\非税收入流水查询.xls"
        Dim Sheet As XLS.Sheet = Book.Sheets(0)
        Sheet(3, 0).Value = "<" & e.Form.Name & "_Table1>"

        Book.Build()
        Book.Save(Filename) '将模板保存成项目中的模板
        Dim p As New Foxtable.Process
        p.File = Filename
        p.Start() '启动进程
    End Sub

    ''' <summary>
    ''' Acts only when the sender becomes checked, filtering to today's rows. CheckBox1 decides
    ''' whether voided rows are also removed. Unchecking leaves the current filter in place.
    ''' </summary>
    Public Sub AcjxLajt5s7LLWrC6(ByVal e As Foxtable.ControlEventArgs)
        Dim CheckBox1 As WinForm.CheckBox = e.Form.Controls("CheckBox1")
        If e.Sender.Checked = True Then
            If CheckBox1.Checked = True Then
                OO_00oOO.Tables("批量打印_Table1").Filter = "日期= #" & Date.Today & "# and 作废 =false"
            Else
                ' Without CheckBox1, today's voided rows stay visible too.
                OO_00oOO.Tables("批量打印_Table1").Filter = "日期= #" & Date.Today & "#"
            End If

        End If

    End Sub

End Module
