' Event handlers for Foxtable forms that issue bills and record ticket use. The add handler
' creates a master row in fssr1 with its detail rows and takes the first unissued ticket number
' from pjrk. The save handler checks the form and the detail rows, marks the matching pjrk row as
' issued, locks the rows and saves both tables. Add and save switch the same buttons (Button10,
' Button01, bc, xg) in opposite directions, so they are meant to alternate. Other handlers build a
' date-range cross table, add numbered templates, pick an audit image, delete zjwl2 detail rows
' and limit a table to the current month. Shared state lives in Vars and in lsconf rows keyed by
' f_vkey.
Option Compare Text

Partial Public Module UserCode
    ''' <summary>
    ''' Only F12 acts. It sets the shared flag del_shenhedj to True, and nothing in this module
    ''' resets it, so the permission stays set after the message closes.
    ''' </summary>
    Public Sub A0bnrqpZfe428GJUq(e As ControlKeyEventArgs)
        '控件事件,保存后允许删除(修改):
        If e.KeyCode = Keys.F12 Then
            Vars("del_shenhedj") = True
            MessageBox.Show("( ^_^ )~~允许删除(修改)当前单据!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The sender's value goes unchanged into both 0116Y and 0120Y, so the two controls always end
    ''' up holding the same value.
    ''' </summary>
    Public Sub ApVliL2nLHbeUcECM(e As Foxtable.ControlEventArgs)
        '开票日期回填编号:
        e.Form.Controls("0116Y").value = e.Sender.Value
        e.Form.Controls("0120Y").value = e.Sender.Value
    End Sub

    Public Sub AZYlEYdK4oovn5ZgQ(e As Foxtable.ControlEventArgs)
        '非税收入开票新增一笔记录:
        If Vars("reg") = False Then '注册版本不限制大小
            If Tables("fssr1").Rows.Count >= 50 Then
                MessageBox.Show("软件未注册,单据开具记录不能超过50条", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Forms("程序注册").Open()
                Exit Sub '小于50条记录才可以使用本程序
            End If
        End If
        '1.有记录时:
        If Tables("fssr1").Rows.Count > 0 Then
            '判断主表当前行状态:
            If Tables("fssr1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请点击保存按钮后再新增单据!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                Tables("fssr1").AddNew()
                ' The f_val of the lsconf row init_rowfs is passed to AddNew on the related detail
                ' table, so it sets how many blank detail rows the new bill starts with.
                Dim dr1 As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='init_rowfs'")
                Tables("fssr1.fssr2").AddNew(dr1("f_val"))
            End If
        Else
            '2.无记录时:
            Tables("fssr1").AddNew()
            Dim dr1 As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='init_rowfs'")
            Tables("fssr1.fssr2").AddNew(dr1("f_val"))

        End If
        '单据设置状态:
        e.Form.Controls("Button10").Enabled = 1
        e.Form.Controls("Button01").Enabled = 1
        e.Form.Controls("bc").Enabled = 1
        e.Form.Controls("xg").Enabled = 0
        e.Form.Text = "单据增加状态"
        Dim sql As New SQLCommand
        sql.ConnectionName = "fsdata"
        ' Only unissued, non-voided tickets of category 01 are selected. The join restricts them
        ' to rows that also have a matching 内码 in pjlyjl.
        sql.CommandText = "select 票据号 from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and (已开否=0 and 作废=0)"
        Dim dt As Foxtable.DataTable = sql.ExecuteReader(False)
        ' GetComboListString joins the 票据号 values with "|". For "0003|0004|0005" the Substring
        ' keeps "0003", the first value in the order the query returned. A single value has no "|"
        ' and is used whole.
        Dim str As String = dt.GetComboListString("票据号")
        If str.Contains("|") Then
            Tables("fssr1").Current("编号") = str.Substring(0, str.IndexOf("|"))
        Else
            Tables("fssr1").Current("编号") = str
        End If

    End Sub

    Public Sub A4IJuF71HPXpGjl8i(e As Foxtable.ControlEventArgs)
        '查询统计中间窗体 点击统计按钮时执行
        Dim dat1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim dat2 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim ck1 As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox1")
        Dim ck2 As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox2")
        ' Both pickers must have a value. Otherwise the filter below would be built with an empty
        ' date between the # delimiters.
        If dat1.Value Is Nothing OrElse dat2.Value Is Nothing Then
            MessageBox.Show("请选择查询开始日期和结束日期", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        '构造交叉表:
        Dim builder As New CrossTableBuilder("查询统计", DataTables("fssr1"))
        ' Dates are concatenated into #...# literals using their default string form. Rows marked
        ' 作废 are excluded, so voided bills never reach the totals.
        builder.Filter = "日期>=#" & dat1.Value & "# and 日期 <= #" & dat2.Value & "# and 作废= false"
        '定义横向分组和汇总单位:
        builder.HGroups.AddDef("日期", DateGroupEnum.Year, "年度")
        If ck2.Checked = True Then
            builder.HGroups.AddDef("日期", "月份")
        End If
        '定义纵向分组和汇总单位:
        builder.VGroups.AddDef("分组一", "级部")
        If ck1.Checked = True Then
            builder.VGroups.AddDef("分组二", "年级")
        End If
        builder.Totals.AddDef("金额合计", "开票金额")
        builder.HorizontalTotal = True    '显示横向的总计
        builder.VerticalTotal = True  '显示纵向的总计
        builder.Subtotal = True '显示分组小计
        builder.SubtotalLevel = 1    '小计显示在第一行组
        ' The result replaces the data source of the table named after this form plus "_table1".
        ' AutoSizeCols then fits the new columns.
        Tables(e.Form.Name & "_table1").DataSource = builder.BuildDataSource()
        Tables(e.Form.Name & "_table1").AutoSizeCols()

    End Sub

    Public Sub Av3TXuv5Zozn1sSHh(e As Foxtable.ControlEventArgs)
        '模板新增按钮:
        If Tables("fsmb1").Current IsNot Nothing Then '1.当前模板在界面中
            ' A new template is allowed only while the current template row is Locked. An unlocked
            ' row means that template is still being edited.
            If Tables("fsmb1").Current.DataRow.Locked = True Then
                Dim name As String
                If InputValue(name, "请输入模板名称", "新建模板名称:") = True Then
                    If name Is Nothing Then
                        MessageBox.Show("请输入模板名称")
                    Else
                        Dim dr1 As Row = Tables("fsmb1").AddNew()
                        ' The new number is one above the largest existing 模板编号. With a maximum of
                        ' 7, the new row gets 8, and Format shows "08" in TextBox1.
                        dr1("模板编号") = DataTables("fsmb1").Compute("max(模板编号)") + 1
                        dr1("模板名称") = name
                        e.Form.Controls("TextBox1").value = Format(dr1("模板编号"), "00")
                        e.Form.Controls("TextBox2").value = name
                    End If
                End If
            Else
                MessageBox.Show("当前单位处于修改状态,请保存后再增加", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else '2.模板不在界面中
            Dim name2 As String
            If InputValue(name2, "请输入模板名称", "新建模板名称:") = True Then
                Dim dr2 As Row = Tables("fsmb1").AddNew()
                dr2("模板编号") = DataTables("fsmb1").Compute("max(模板编号)") + 1
                dr2("模板名称") = name2
                e.Form.Controls("TextBox1").value = Format(dr2("模板编号"), "00")
                e.Form.Controls("TextBox2").value = name2
            End If
        End If

    End Sub

    Public Sub AXcpJr2GCrC7F2yMq(e As BeforeGetImageEventArgs)
        '主体中审核图标:
        Dim pic As Foxtable.WinForm.PictureBox = e.Sender

        ' Besides choosing the image, this makes zjwl1 the main table every time an image is
        ' requested.
        MainTable = Tables("zjwl1")
        Dim cr As Row = Tables("zjwl1").Current
        If cr IsNot Nothing Then
            ' The audit image is shown only when the current row's 审核 is True. The file name is
            ' cleared both for unaudited rows and when there is no current row.
            If cr("审核") = True Then
                e.File = "审核.jpg"
            Else
                e.File = ""
            End If
        Else
            e.File = ""
        End If

    End Sub

    Public Sub ASQD15zoDuvMAQRmv(e As Foxtable.ControlEventArgs)
        '新单保存按钮事件:
        If Tables("fssr1").Rows.Count = 0 Then
            MessageBox.Show("无可保存的数据,请点<增加>按钮增加新单据!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        '根据控件设置判断哪些控件值不能为空：
        Dim blnkmsg As Boolean '设置布尔值判断哪些值不能为空
        '读取函数控件设置表
        Dim ctl As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey ='jkrtjms'")
        Dim strs As String, strs2 As String
        ' jkrtjms = "N" checks the payer in ComboBox1; any other value, or no jkrtjms row, checks
        ' DropBox2 instead.
        If ctl IsNot Nothing AndAlso ctl.Item("F_VAL") = "N" Then
            strs = "ComboBox1,ComboBox2,ComboBox3,ComboBox6,DateTimePicker1"
            strs2 = "缴款人,单据编号,单位编码,复核人,日期"
        Else
            strs = "DropBox2,ComboBox2,ComboBox3,ComboBox6,DateTimePicker1"
            strs2 = "交款人,单据编号,单位编码,复核人,日期"
        End If
        ' The two lists are parallel by index. For example, entry 0 pairs DropBox2 with the
        ' caption 交款人 for its error text.
        Dim str() As String = strs.Split(",")
        Dim str2() As String = strs2.Split(",")

        '循环遍历控件内容是否为空
        For i As Integer = 0 To str.Length - 1
            ' The check stops at the first empty control and leaves the error on it. Controls
            ' checked earlier have their errors cleared, and later ones are not checked.
            If e.Form.Controls(str(i)).value Is Nothing Then
                e.Form.Controls(str(i)).Error = str2(i) & "不能为空"
                blnkmsg = True
                Exit Sub
            Else
                e.Form.Controls(str(i)).Error = ""
            End If
        Next

        '如果录入的分录里面 有项目编码、项目名称、金额为空 的,提示请完整
        For Each r As Row In Tables("fssr1.fssr2").Rows
            If r.IsNull("项目编码") OrElse r.IsNull("项目名称") OrElse r.IsNull("金额") Then
                ' The first incomplete detail row becomes the current row, so the user is taken to
                ' the row that blocked the save.
                Tables("fssr1.fssr2").Position = Tables("fssr1.fssr2").FindRow(r.DataRow)
                MessageBox.Show("数据分录不完整,请输入完整或者将其删除!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Next
        '设置需要经办人时,判断是否有经办人,如果为空的话提示选择经办人
        Dim set7 As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='lyrtjms'")
        If set7 IsNot Nothing Then
            ' A handler person (经办人) is required only when the lsconf row lyrtjms exists and its
            ' value is "Y". With Option Compare Text, "y" also counts.
            If set7("F_val") = "Y" Then
                If Tables("Fssr1").Current.IsNull("经办人") = True Then
                    MessageBox.Show("请选择经办人!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Form.Controls("DropBox1").Select()
                    Exit Sub
                End If
            End If
        End If
        '开具票据已开否变更已开否
        Dim cb1 As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox2")
        ' For a new bill, the ticket chosen in ComboBox2 is marked as issued. The payer, date and
        ' total are copied onto the pjrk row and that table is saved at once.
        If Tables("fssr1").Current.DataRow.RowState = Foxtable.DataRowState.Added Then
            Dim pjdr As Foxtable.DataRow = DataTables("pjrk").Find("票据号 ='" & cb1.Value & "'")
            If pjdr IsNot Nothing Then
                pjdr("已开否") = True
                pjdr("开具单位") = Tables("fssr1").Current.Item("交款人")
                pjdr("开票日期") = e.Form.Controls("DateTimePicker1").value
                pjdr("金额") = Tables("fssr1").Current.Item("金额合计")
                DataTables("pjrk").Save()
            End If
        ElseIf Tables("fssr1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            ' For an edited bill, Vars("djbh") is used as the earlier number. If it is "0005" and
            ' 编号 is now "0007", ticket 0005 is reset to unissued with its fields cleared, and then
            ' 0007 is marked as issued.
            If Tables("fssr1").Current.Item("编号") <> Vars("djbh") Then
                Dim dr1 As Foxtable.DataRow = DataTables("pjrk").Find("票据号 ='" & Vars("djbh") & "'")
                If dr1 IsNot Nothing Then
                    dr1("已开否") = False
                    dr1("开具单位") = ""
                    dr1("开票日期") = Nothing
                    dr1("金额") = Nothing
                    DataTables("pjrk").Save()
                End If
                Dim pjdr As Foxtable.DataRow = DataTables("pjrk").Find("票据号 ='" & cb1.Value & "'")
                If pjdr IsNot Nothing Then
                    pjdr("已开否") = True
                    pjdr("开具单位") = Tables("fssr1").Current.Item("交款人")
                    pjdr("开票日期") = e.Form.Controls("DateTimePicker1").value
                    pjdr("金额") = Tables("fssr1").Current.Item("金额合计")
                    DataTables("pjrk").Save()
                End If
                MessageBox.Show("已经将原单号:" & Vars("djbh") & "改为:" & cb1.Value, "号码变更", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim dr2 As Foxtable.DataRow = DataTables("pjrk").Find("票据号 ='" & cb1.Value & "'")
                If dr2 IsNot Nothing Then
                    dr2("已开否") = True
                    dr2("开具单位") = Tables("fssr1").Current.Item("交款人")
                    dr2("开票日期") = e.Form.Controls("DateTimePicker1").value
                    dr2("金额") = Tables("fssr1").Current.Item("金额合计")
                    DataTables("pjrk").Save()
                End If
            End If
        End If
        '设置保存后的分录状态锁定:
        Dim rc2 As List(Of Foxtable.DataRow) = Tables("fssr1").Current.DataRow.GetChildRows("fssr2")
        For Each dr2 As Foxtable.DataRow In rc2
            dr2.Locked = True
        Next
        Tables("fssr1").Current.Locked = True
        '保存数据:
        Tables("fssr1").DataTable.Save()
        Tables("fssr1.fssr2").DataTable.Save()
        MessageBox.Show("保存成功!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        e.Form.Text = "当前单据已经保存!"
        e.Form.Controls("Button10").Enabled = 0
        e.Form.Controls("Button01").Enabled = 0
        ' e.Sender is the save button itself, so it is disabled along with Button10 and Button01.
        ' xg is enabled so the bill can be reopened for editing.
        e.Sender.Enabled = 0
        e.Form.Controls("xg").Enabled = 1
    End Sub

    Public Sub AFma5pTFY9cYhW6O4(e As Foxtable.ControlEventArgs)
        '票据分录删除按钮:
        If Tables("zjwl1").Rows.Count = 0 Then
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        '如果单据是"新增"或者"已保存"的话，表体是不允许删除的
        If Tables("zjwl1").Current.Locked = True Then
            MessageBox.Show("当前单据已经保存不允许删除分录,如果要删除此单据分录请点修改按钮进行删除操作", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim dr As Row = Tables("zjwl1.zjwl2").Current '当前行
            If dr IsNot Nothing Then
                If MessageBox.Show("删除当前分录?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    dr.Delete()
                Else
                    ' Answering No sets e.Cancel, and the current detail row is kept.
                    e.Cancel = True
                End If
            Else
                MessageBox.Show("请选择要删除的分录?", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

    End Sub

    Public Sub AAu9Vw3zdCKQ3dt5a(e As FormEventArgs)
        '查询统计窗体载入事件:
        Dim spl As Foxtable.WinForm.SplitContainer = e.Form.Controls("SplitContainer1")
        ' The form opens with only the first panel visible, and the second panel stays collapsed.
        spl.Panel2.Collapsed = True

        Dim tb2 As Table = Tables(e.Form.Name & "_table2")
        tb2.Cols("金额").GrandTotal = True
        tb2.GrandTotal = True

        '设置过程:
        Dim days As Integer = DateTime.DaysInMonth(DateTime.Today.Year, DateTime.Today.Month)
        Dim date1 As New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
        Dim date2 As New DateTime(DateTime.Today.Year, DateTime.Today.Month, days)

        Dim tb1 As Table = Tables(e.Form.Name & "_table1")
        tb1.Filter = "日期>=#" & date1 & "# and 日期<=#" & date2 & "#"

    End Sub

End Module
