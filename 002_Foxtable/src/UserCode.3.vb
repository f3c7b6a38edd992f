' Event handlers for Foxtable forms that record receipts and issued ticket numbers. They keep a
' form from closing while its edits are unsaved, and they check and save a voucher with its detail
' rows, marking the matching ticket in pjrk as issued. They also fill combo lists from the fsdata
' connection, reject ticket numbers already used in fssr1, move ticket numbers between two list
' views, and store print offsets in print_conf. The handlers share state only through Foxtable
' tables and the globals rjmc (every message box caption) and djbh1. When a voucher is saved after
' an edit, djbh1 names the ticket number it is compared with and released from.
Option Compare Text
Imports Foxtable.WinForm

Partial Module UserCode

    ''' <summary>
    ''' Checks every row of the table named after the form plus "_table1". The first row that is not
    ''' Unchanged shows the warning and leaves the form open, so the form closes only when all rows
    ''' are unchanged; an empty table closes at once.
    ''' </summary>
    Public Sub AMRcoSqwwDRbX2MgM(ByVal e As Foxtable.ControlEventArgs)
        '退出录入单据前判断是否已经保存的事件
        For Each row As Row In Tables(e.Form.Name & "_table1").Rows
            If row.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请先<保存>数据后再退出!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Next
        e.Form.Close()
    End Sub

    Public Sub ASLTftc3wNmf3sv4f(ByVal e As Foxtable.ControlEventArgs)
        Dim bhs() As String
        Dim zfstr As String = e.Sender.Value
        ' A Nothing or empty value compares as not greater than "", so nothing is counted until
        ' something has been typed.
        If zfstr > "" Then
            '表示已经输入
            If zfstr.EndsWith(",") Then
                ' Trim removes commas from both ends, not only the last one, so ",A1,A2," becomes
                ' "A1,A2" and counts 2. Empty entries between doubled commas still count, so
                ' "A1,,A2" gives 3.
                zfstr = zfstr.Trim(",")
            End If
            bhs = zfstr.Split(",")
            e.Form.Controls("textbox2").text = "本次批量生成的票据数为:" & bhs.Length & "张"
            e.Form.Controls("Label11").Visible = 1
            e.Form.Controls("Label11").text = "总共:" & bhs.Length & "人"
        End If
    End Sub

    Public Sub A5M3RDwiwV3EPChrq(ByVal e As Foxtable.ControlKeyPressEventArgs)
        '限制只能输入英文状态下的逗号
        If Char.IsPunctuation(e.KeyChar) Then
            If e.KeyChar <> "," Then
                e.Cancel = True
            ElseIf e.KeyChar = "，" Then
                e.KeyChar = ","
            End If
        End If
    End Sub

    Public Sub AVKa88T0J1NHaJzYZ(ByVal e As Foxtable.ControlEventArgs)
        '保存打印参数
        Dim Drs As List(Of DataRow)
        ' Each print_conf row whose F_num starts with 02 reads its offsets from controls named
        ' after it, e.g. row 0205 reads 0205X and 0205Y, so every such row needs both controls on
        ' this form.
        Drs = DataTables("print_conf").Select("F_num like '02%'")
        For Each drBZ As DataRow In Drs
            drBZ.Item("F_X") = e.Form.Controls(drBZ.Item("F_num") & "X").value
            drBZ.Item("F_Y") = e.Form.Controls(drBZ.Item("F_num") & "Y").value
            ' Only 0205, 0211 and 0212 carry a print flag, stored in F_P as the text "1" or "0"
            ' from the check box named chb plus F_num.
            If drBZ.Item("F_num") = "0205" OrElse drBZ.Item("F_num") = "0211" OrElse drBZ.Item("F_num") = "0212" Then
                If e.Form.Controls("chb" & drBZ.Item("F_num")).checked = True Then
                    drBZ.Item("F_P") = "1"
                Else
                    drBZ.Item("F_P") = "0"
                End If
            End If
        Next
        ' One save after the loop writes all changed rows before the confirmation and close.
        DataTables("print_conf").Save()
        MessageBox.Show("打印参数更新成功", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        e.Form.Close()
    End Sub

    Public Sub AG5ROA8msqeMZncYb(ByVal e As Foxtable.ControlEventArgs)
        '设置绝对坐标Y
        e.Form.Controls("0207Y").value = e.Sender.Value
        e.Form.Controls("0208Y").value = e.Sender.Value
    End Sub

    Public Sub AiR2v2nxN2QzxmEUp(ByVal e As Foxtable.ControlEventArgs)
        '增加校验码
        Dim dr As DataRow
        Dim newmc As String
        ' InputValue fills newmc and returns True on confirm. The new lrcz row is tagged JYM in
        ' 临时列名 so the entry can be told apart from other kinds. On cancel the event is cancelled.
        If InputValue(newmc, "增加检验码", "请输入常用校验码") = True Then
            dr = DataTables("lrcz").AddNew(1)
            dr.item("临时列名") = "JYM"
            dr.item("临时项目") = newmc
        Else
            e.Cancel = True
        End If
    End Sub

    Public Sub AIRBXQfLRlqZMA5qn(ByVal e As Foxtable.ControlEventArgs)
        Dim hjtext As String()
        Dim text As String()
        Dim i As Integer
        Dim boo As Boolean
        '必添特殊处理
        Dim ctlstr As String = "ComboBox1,ComboBox2,ComboBox6,DateTimePicker1"
        Dim hjstr As String = "付款人,单据编号,复核人,日期"
        ' Without a current voucher there is nothing to check, so the handler stops before
        ' touching any control.
        If Tables("zjwl1").Rows.Count = 0 Then
            MessageBox.Show("无数据,请点<增加>按钮增加新单据", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        ' The two lists are parallel by position, so ComboBox2 gets the label 单据编号. The check
        ' stops at the first empty control, so only one error shows at a time and later controls
        ' keep their old error text.
        text = ctlstr.Split(",")
        hjtext = hjstr.Split(",")
        For i = 0 To text.Length - 1
            If e.Form.Controls(text(i)).value Is Nothing Then
                e.Form.Controls(text(i)).Error = hjtext(i) & "为必填项,请输入后再保存"
                boo = True
                Exit Sub
            Else
                e.Form.Controls(text(i)).Error = ""
            End If
        Next
        ' Each detail row needs both 收款项目 and 金额. The first incomplete row becomes the current
        ' position so the user sees it, and nothing is saved.
        For Each row As Row In Tables("zjwl1.zjwl2").Rows
            If row.IsNull("收款项目") OrElse row.IsNull("金额") Then
                Tables("zjwl1.zjwl2").Position = Tables("zjwl1.zjwl2").FindRow(row.DataRow)
                MessageBox.Show("数据分录不完整,请输入完整或者将其删除!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Next
        '对于新增
        '查找对应开具的票据号
        Dim cbox2 As ComboBox
        cbox2 = e.Form.Controls("ComboBox2")
        '处理票据开具状态
        If Tables("zjwl1").Current.DataRow.RowState = DataRowState.Added Then
            Dim rkdr As DataRow = DataTables("pjrk").Find("票据号 ='" & cbox2.Value & "'", "", 0)
            If rkdr IsNot Nothing Then
                rkdr.Item("已开否") = True
                rkdr.Item("开具单位") = e.Form.Controls("ComboBox1").value
                rkdr.Item("开票日期") = e.Form.Controls("DateTimePicker1").value
                rkdr.Item("金额") = Tables("zjwl1").Current.Item("合计")
                DataTables("pjrk").Save()
            End If
        ElseIf Tables("zjwl1").Current.DataRow.RowState <> DataRowState.Unchanged AndAlso Tables("zjwl1").Current.Item("编号") <> Vars.Var("djbh1") Then
            '修改当初改单据号时,如果原来票号已经发出,则
            Dim rkdr As DataRow = DataTables("pjrk").Find("票据号 ='" & Vars.Var("djbh1") & "'", "", 0)
            ' For an edited voucher whose 编号 differs from djbh1, the ticket under the old number
            ' is reset to not issued. That reset is written by the pjrk save below, which runs
            ' only when the new ticket is found.
            If rkdr IsNot Nothing Then
                rkdr.Item("已开否") = False
                rkdr.Item("开具单位") = ""
                rkdr.Item("开票日期") = Nothing
                rkdr.Item("金额") = Nothing
            End If
            '新增期票号,改变开具状态
            Dim ndr As DataRow = DataTables("pjrk").Find("票据号 ='" & cbox2.Value & "'", "", 0)
            If ndr IsNot Nothing Then
                ndr.Item("已开否") = True
                ndr.Item("开具单位") = e.Form.Controls("ComboBox1").value
                ndr.Item("开票日期") = e.Form.Controls("DateTimePicker1").value
                ndr.Item("金额") = Tables("zjwl1").Current.Item("合计")
                DataTables("pjrk").Save()
            End If
            MessageBox.Show("已经将原单号:" & Vars.Var("djbh1") & "改为:" & cbox2.Value, Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The voucher and all its zjwl2 child rows are locked before saving, so they stay
        ' read-only until the xg button is used. The parent table is saved before the child table.
        Dim childrowlist As List(Of DataRow)
        childrowlist = Tables("zjwl1").Current.DataRow.GetChildRows("zjwl2")
        For Each dr As DataRow In childrowlist
            dr.Locked = True
        Next
        Tables("zjwl1").Current.Locked = True
        Tables("zjwl1").DataTable.Save()
        Tables("zjwl1.zjwl2").DataTable.Save()
        MessageBox.Show("保存成功!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        e.Form.Text = "当前单据已经保存!"
        ' After a save the save-related buttons turn off and only xg is enabled, so the next step
        ' is editing rather than saving again.
        e.Form.Controls("Button10").Enabled = 0
        e.Form.Controls("Button01").Enabled = 0
        e.Sender.Enabled = 0
        e.Form.Controls("xg").Enabled = 1
    End Sub

    Public Sub AWSz8KMLjda0c764A(ByVal e As Foxtable.FormEventArgs)
        '表示加载事件
        Dim tab As TabControl = e.Form.Controls("TabControl1")
        CType(tab.BaseControl, C1.Win.C1Command.C1DockingTab).VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue

        ' A grand total row shows the sum of 金额合计 for whatever the filter below leaves visible.
        With Tables("FS_查询_Table1")
            .Cols("金额合计").GrandTotal = True
            .GrandTotal = True
        End With
        Dim i As Integer
        Dim dat1, dat2 As DateTime
        ' The range covers the current month: on any day of a 30-day month it runs from the 1st to
        ' the 30th. The same bounds go into both date pickers.
        i = DateTime.DaysInMonth(DateTime.Today.Year, DateTime.Today.Month)
        dat1 = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
        dat2 = New DateTime(DateTime.Today.Year, DateTime.Today.Month, i)
        Tables("FS_查询_Table1").Filter = "日期 >=#" & dat1 & "# and 日期 <=#" & dat2 & "#"
        e.Form.Controls("DateTimePicker1").value = dat1
        e.Form.Controls("DateTimePicker2").value = dat2
    End Sub

    Public Sub A6LsJLLtYiaiygiUO(ByVal e As Foxtable.ControlEventArgs)
        ' This only warns; it does not stop the user from interacting with a locked voucher.
        If Tables("fssr1").Current IsNot Nothing AndAlso Tables("fssr1").Current.DataRow.Locked Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub AZNkkru7q2lydVCn4(ByVal e As Foxtable.ControlEventArgs)
        Dim cmd As SQLCommand = New SQLCommand()
        cmd.ConnectionName = "fsdata"
        ' The list offers tickets of category 01 joined to pjlyjl by 内码 that are neither issued
        ' nor voided.
        cmd.CommandText = "select 票据号 from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and (已开否=0 and 作废=0)"
        Dim dt As DataTable = cmd.ExecuteReader(False)
        e.Sender.ComboList = dt.GetComboListString("票据号", "", "")
    End Sub

    Public Sub AV6D9rbbr4gtHuovb(ByVal e As Foxtable.ControlEventArgs)
        Dim count As Integer
        ' Only for an unlocked voucher. A parameterised count of fssr1 rows with this 编号 that is
        ' not zero means the number is taken, so the value is cleared and focus returns.
        If Tables("fssr1").Current.Locked = False Then
            Dim cmd As SQLCommand = New SQLCommand()
            cmd.ConnectionName = "fsdata"
            cmd.CommandText = "select count(编号) from {fssr1} where [编号]=?"
            cmd.Parameters.Add("@编号", e.Sender.Value)
            count = cmd.ExecuteScalar()
            If count <> 0 Then
                MessageBox.Show("您选择的票据号已经开具或者作废,请重新选择!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Sender.Value = Nothing
                e.Sender.Select()
            End If
        End If
    End Sub

    Public Sub ARgp9xYfHqzrrx8ag(ByVal e As Foxtable.ControlEventArgs)
        '退出录入单据前判断是否已经保存的事件
        If Tables("jldw").Rows.Count > 0 Then
            If Tables("jldw").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请先保存修改数据后再退出!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                e.Form.Close()
            End If
        Else
            e.Form.Close()
        End If
    End Sub

    Public Sub AVWikYlmPHKY32CT2(ByVal e As Foxtable.ControlEventArgs)
        '交款人
        If e.Form.Controls("TextBox1").value Is Nothing Then
            MessageBox.Show("请先确认交款人后再选择票据号", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The ticket picker opens only after a payer has been entered in TextBox1.
        Forms("录入_批量_select_pjh").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

    Public Sub AMb4cjmaG9dfqShOw(ByVal e As Foxtable.FormEventArgs)
        '表示加载事件
        Dim max As Integer
        ' The row with the largest 模板编号 becomes current, and its number and name fill the text
        ' boxes; a maximum of 0 or less leaves them untouched.
        max = DataTables("fsmb1").Compute("max(模板编号)")
        If max > 0 Then
            Dim dr As Row
            Tables("fsmb1").Position = Tables("fsmb1").FindRow("模板编号 = " & max)
            dr = Tables("fsmb1").Current
            e.Form.Controls("TextBox1").value = dr.item("模板编号")
            e.Form.Controls("TextBox2").value = dr.item("模板名称")
        End If
    End Sub

    Public Sub ApuYJbq8a9hqDxx8E(ByVal e As Foxtable.FormEventArgs)
        '退出录入单据前判断是否已经保存的事件
        If Tables("fsmb1").Current IsNot Nothing AndAlso Tables("fsmb1").Current.DataRow.RowState <> DataRowState.Unchanged Then
            MessageBox.Show("请先<保存>数据后再退出!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        End If
    End Sub

    Public Sub AMraS3xRiEHIgZ6np(ByVal e As Foxtable.ControlEventArgs)
        '设置生成票据号
        Dim listv1 As ListView = e.Form.Controls("ListView1")
        Dim listv2 As ListView = e.Form.Controls("ListView2")
        listv1.View = View.SmallIcon
        ' Each selected ticket leaves ListView2 and is re-added to ListView1 with the same text
        ' and icon. The labels then show the counts left in ListView2 and now in ListView1.
        If listv2.SelectedRows.Count = 0 Then
            MessageBox.Show("请选择右边票据号再点击此按钮!", Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Dim row1, row2 As ListViewRow
            For Each row2 In listv2.SelectedRows
                row2.Delete()
                row1 = listv1.Rows.Add()
                listv1.Images.AddSmallImage("img", "tjtb.png")
                row1.Text = row2.Text
                row1.ImageKey = "img"
            Next
            e.Form.Controls("Label4").Visible = 1
            e.Form.Controls("Label4").text = "已选择" & listv2.Rows.Count & "张>>"
            e.Form.Controls("Label3").text = "<<共" & listv1.Rows.Count & "张可用"
        End If
    End Sub

    ''' <summary>
    ''' The 复核人 choices are the distinct values already stored in that column of zjwl1.
    ''' </summary>
    Public Sub AiPhpfdmgdj1pTioV(ByVal e As Foxtable.ControlEventArgs)
        '复核人
        e.Sender.ComboList = DataTables("zjwl1").GetComboListString("复核人", "", "")
    End Sub

End Module
