' Event handlers for several forms. The largest one issues a batch of receipts. It checks the
' payer and receipt lists and the staged detail rows, then confirms each receipt number is still
' free in the database. It then marks the receipts in pjrk, adds fssr1 rows with fssr2 children
' copied from temp_print, saves, and locks those rows. The other handlers save simple tables after
' required-field checks, pick an image for voided records, build row filters or a cross-table
' report, and warn when the current fssr1 row is already locked. All message boxes take their
' caption from the shared variable rjmc.
Option Compare Text

Imports System.Windows.Forms

Partial Public Module UserCode

    Public Sub AySy3kFZgRBJgB1CY(ByVal e As Foxtable.ControlEventArgs)
        ' The count covers only rows already stored in fssr1, not the batch being issued. So with
        ' reg off, 49 stored rows still let a batch of any size through, while 50 stops it.
        Dim count As Integer = OO_00oOO.DataTables("fssr1").SQLCompute("count(编号)")

        If OO_00oOO.Vars.Var("reg") = False And count >= 50 Then

            MessageBox.Show("未注册版本开具张数不能不能超过50张", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub

        End If

        Dim ts As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim tb As WinForm.TextBox = e.Form.Controls("TextBox3")

        If ts.Value Is Nothing Then
            MessageBox.Show("请确定交款人是否正确输入!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ts.Select()
            Exit Sub
        End If

        If tb.Value Is Nothing Then
            MessageBox.Show("请选择票据号!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            tb.Select()
            Exit Sub
        End If

        ' Trimming drops only leading and trailing commas, so "a,b," gives 2 entries while "a,,b"
        ' gives 3, one of them empty.
        Dim fkc As Integer = ts.Value.Trim(",").Split(",").Length

        Dim zsc As Integer = tb.Value.trim(",").split(",").length
        Dim rspj As Row '定义分录变量
        Dim strpj As String
        Dim i As Integer
        Dim str As String


        ' Payers and receipt numbers are paired by position: payer i is written with receipt i.
        ' Equal counts are therefore required.
        If fkc <> zsc Then
            MessageBox.Show("您输入的交款人的个数与所选择的票据号码个数不匹配,请重新选择!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If CType(e.Form.Controls("ComboBox3"), WinForm.ComboBox).Value Is Nothing Then
            MessageBox.Show("请选择执收单位编码!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            CType(e.Form.Controls("ComboBox3"), WinForm.ComboBox).Select()
            Exit Sub
        End If

        If CType(e.Form.Controls("DateTimePicker1"), WinForm.DateTimePicker).Value Is Nothing Then
            MessageBox.Show("请选择开票日期!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            CType(e.Form.Controls("DateTimePicker1"), WinForm.DateTimePicker).Select()
            Exit Sub
        End If

        ' Every staged line must have code, name and amount. One incomplete line aborts the batch
        ' before anything is written.
        For Each rstmp As Row In OO_00oOO.Tables("temp_print").Rows
            If rstmp.IsNull("项目编码") = True _
                OrElse rstmp.IsNull("项目名称") = True _
                OrElse rstmp.IsNull("金额") = True Then
                MessageBox.Show("数据分录不完整,请输入完整或者将其删除!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

        Next

        Dim fkr() As String = ts.Value.Trim(",").Split(",")
        Dim pjh() As String = tb.Value.trim(",").split(",")

        Dim fs As SQLCommand = New SQLCommand
        fs.ConnectionName = "fsdata"
        fs.CommandText = "select 票据号 from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and (已开否=0 and 作废=0)"
        Dim dt2 As Foxtable.DataTable = fs.ExecuteReader()
        Dim strtmp As String
        strtmp = dt2.GetComboListString("票据号")

        For Each pjhtmp As String In pjh '开始逐个判断票据是否已经开具

            ' strtmp lists every category 01 receipt number that is neither issued nor voided. Any
            ' selected number outside it stops the whole batch before anything is written; a
            ' number is matched whole, between its "|" separators.
            If ("|" & strtmp & "|").Contains("|" & pjhtmp & "|") = False Then
                MessageBox.Show("当前批次票据已经开具,无须重复保存!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Next

        Dim rowpjrk As Foxtable.DataRow
        ' Each pass handles one receipt. It updates its pjrk row if found, adds one fssr1 row with
        ' its children, and saves all three tables. A failure on a later receipt therefore leaves
        ' the earlier ones saved.
        For i = 0 To zsc - 1

            ' A receipt number absent from pjrk is skipped here, but still gets its fssr1 row
            ' below.
            rowpjrk = OO_00oOO.DataTables("pjrk").Find("票据号 ='" & pjh(i) & "'")

            If rowpjrk Is Nothing = False Then
                rowpjrk("已开否") = True
                rowpjrk("开具单位") = fkr(i)
                rowpjrk("开票日期") = CType(e.Form.Controls("DateTimePicker1"), WinForm.DateTimePicker).Value
                ' Every receipt in the batch gets the same total of all staged amounts. For
                ' example, staged lines of 10 and 15 give each receipt 25.
                rowpjrk("金额") = OO_00oOO.DataTables("temp_print").Compute("sum(金额)")
            End If

            rspj = OO_00oOO.Tables("fssr1").AddNew  '新增一个分录

            rspj("交款人") = fkr(i)

            rspj("编号") = pjh(i)

            rspj("单位编码") = CType(e.Form.Controls("ComboBox3"), WinForm.ComboBox).Value

            rspj("日期") = CType(e.Form.Controls("DateTimePicker1"), WinForm.DateTimePicker).Value

            rspj("检验码") = CType(e.Form.Controls("ComboBox4"), WinForm.ComboBox).Value

            rspj("经办人") = CType(e.Form.Controls("ComboBox5"), WinForm.ComboBox).Value

            rspj("复核人") = CType(e.Form.Controls("ComboBox6"), WinForm.ComboBox).Value

            ' Today is turned into text with the current culture's date format.
            rspj("备注信息") = "于" & Today & "批量生成"

            '进行分组
            str = fkr(i)
            Dim openPos As Integer = str.IndexOf("(")
            Dim closePos As Integer = str.IndexOf(")")
            Dim dashPos As Integer = str.IndexOf("-")

            ' A picked payer reads "name(g1-g2)": for "A(3-2)" the open bracket is at 1, the dash at 3
            ' and the close bracket at 5, so 分组一 is "3" and 分组二 is "2". A typed payer (its box
            ' refuses "(") keeps both groups empty.
            If openPos >= 0 Then
                ' Both Substring calls need a "-" and a ")" after the "(". Without them the
                ' computed length is negative and Substring throws.
                rspj("分组一") = str.Substring(openPos + 1, dashPos - openPos - 1)
                rspj("分组二") = str.Substring(dashPos + 1, closePos - dashPos - 1)
            End If

            ' Every receipt receives its own copy of all staged lines. Three receipts with two
            ' staged lines add six child rows.
            For j As Integer = 0 To OO_00oOO.DataTables("temp_print").DataRows.Count - 1

                Dim rspj2 As Row

                rspj2 = OO_00oOO.Tables("fssr1.fssr2").AddNew
                rspj2("项目编码") = OO_00oOO.DataTables("temp_print").DataRows(j)("项目编码")

                rspj2("项目名称") = OO_00oOO.DataTables("temp_print").DataRows(j)("项目名称")

                rspj2("单位") = OO_00oOO.DataTables("temp_print").DataRows(j)("单位")

                rspj2("数量") = OO_00oOO.DataTables("temp_print").DataRows(j)("数量")

                rspj2("标准") = OO_00oOO.DataTables("temp_print").DataRows(j)("标准")

                rspj2("金额") = OO_00oOO.DataTables("temp_print").DataRows(j)("金额")

            Next

            '执行更新语句...


            OO_00oOO.DataTables("pjrk").Save()
            ' Saving inside the loop writes each receipt before the next one is built.
            OO_00oOO.DataTables("fssr1").Save()
            OO_00oOO.Tables("fssr1.fssr2").DataTable.Save() '保存子分录表的数据
        Next

        For Each pjhtmp As String In pjh
            ' strpj starts as Nothing, and &= treats that as empty. Receipts A1 and A2 give
            ' "'A1','A2',", and the trim then removes the last comma.
            strpj &= "'" & pjhtmp & "',"
        Next

        strpj = strpj.Trim(",")
        ' The quoted list is kept in temp_str for use outside this handler.
        OO_00oOO.Vars.Var("temp_str") = strpj

        Dim DR As List(Of Foxtable.DataRow)
        ' The In list picks exactly this batch's fssr1 rows among the loaded ones. Locking them
        ' and their fssr2 children is what triggers the warning in the handler that checks Locked.
        DR = OO_00oOO.DataTables("fssr1").Select("[编号] In (" & strpj & ")")

        For Each dr1 As Foxtable.DataRow In DR

            dr1.Locked = True

            For Each dr2 As Foxtable.DataRow In dr1.GetChildRows("fssr2")
                dr2.Locked = True
            Next

        Next

        ' A second save is needed so the lock flags set above are stored too.
        OO_00oOO.DataTables("fssr1").Save() '保存主表数据
        OO_00oOO.Tables("fssr1.fssr2").DataTable.Save() '保存子表数据

        MessageBox.Show(zsc & "张票据保存成功!", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)


    End Sub

    Public Sub AxAcv1zPMGIdIv5EN(ByVal e As Foxtable.ControlEventArgs)
        ' Rows are checked in order. The first one missing group, name or sex stops the handler,
        ' and nothing is saved.
        For Each rs As Row In OO_00oOO.Tables(e.Form.Name & "_table1").Rows
            If rs.IsNull("分组") Then
                MessageBox.Show("请选择人员所属组", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If

            If rs.IsNull("姓名") Then
                MessageBox.Show("请输入姓名", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If

            If rs.IsNull("性别") Then
                MessageBox.Show("请输入性别", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If

        Next


        OO_00oOO.Tables(e.Form.Name & "_table1").DataTable.Save()

        MessageBox.Show("保存成功", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)


    End Sub

    Public Sub A1LsXdkl8PkyugiGL(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()

    End Sub

    ''' <summary>
    ''' Flips CheckBox1 between enabled and disabled on each call.
    ''' </summary>
    Public Sub A2OLx5iR0SjvIEtmG(ByVal e As Foxtable.ControlEventArgs)
        Dim CBtmp As WinForm.CheckBox = e.Form.Controls("CheckBox1")
        If CBtmp.Enabled = True Then
            CBtmp.Enabled = False
        Else
            CBtmp.Enabled = True
        End If
    End Sub

    Public Sub AySxSZIOVaaEawdU6(ByVal e As Foxtable.ControlEventArgs)

        ' Only TextBox5 is required. The save then writes every pending change in skxm, not just
        ' this entry.
        If e.Form.Controls("TextBox5").Value Is Nothing Then
            MessageBox.Show("请输入项目", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        OO_00oOO.DataTables("skxm").Save()
        MessageBox.Show("保存成功", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Public Sub A1W6ciEelzP5FLtHh(ByVal e As Foxtable.BeforeGetImageEventArgs)
        Dim pic As WinForm.PictureBox = e.Sender
        ' Besides choosing the image, this also makes zjwl1 the main table.
        OO_00oOO.MainTable = OO_00oOO.Tables("zjwl1")
        Dim DR As Row = OO_00oOO.Tables("zjwl1").Current
        ' An empty file name is used both when there is no current row and when the row is not
        ' voided.
        If DR Is Nothing = False Then
            If DR("作废") = True Then
                e.File = "作废.png"
            Else
                e.File = ""
            End If
        Else
            e.File = ""
        End If

    End Sub

    Public Sub AAaBoKaONC23pKicb(ByVal e As Foxtable.ControlEventArgs)
        Dim S As String
        Dim DT1 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim DT2 As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim TX As WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim CB1 As WinForm.ComboBox = e.Form.Controls("ComboBox1")
        Dim CB2 As WinForm.ComboBox = e.Form.Controls("ComboBox2")

        ' S starts as Nothing, which compares as empty, so " AND " is added only after a first
        ' condition. With only DateTimePicker2 and ComboBox1 set, S becomes "日期 <= #d# AND 复核人=
        ' 'x'".
        With DT1
            If .Value Is Nothing = False Then

                S = "日期 >= #" & .Value & "#"

            End If
        End With

        With DT2
            If .Value Is Nothing = False Then

                If S > "" Then
                    S &= " AND "
                End If

                S &= "日期 <= #" & .Value & "#"
            End If
        End With

        With TX
            If .Value Is Nothing = False Then

                If S > "" Then
                    S &= " AND "
                End If

                ' Number, reviewer and handler are matched exactly, with the control value placed
                ' between single quotes.
                S &= "编号= '" & .Value & "'"
            End If
        End With

        With CB1
            If .Value Is Nothing = False Then

                If S > "" Then
                    S &= " AND "
                End If

                S &= "复核人= '" & .Value & "'"
            End If
        End With

        With CB2
            If .Value Is Nothing = False Then

                If S > "" Then
                    S &= " AND "
                End If

                S &= "经办人 = '" & .Value & "'"
            End If
        End With

        ' Replaces any earlier filter on the form's table1 with the conditions collected here.
        OO_00oOO.Tables(e.Form.Name & "_table1").Filter = S

    End Sub

    Public Sub Ax4gaDve9Etb7QeBv(ByVal e As Foxtable.ControlEventArgs)
        ' The lock tested here is the one set when a batch of receipts is saved.
        If OO_00oOO.Tables("fssr1").Current IsNot Nothing AndAlso OO_00oOO.Tables("fssr1").Current.DataRow.Locked = True Then

            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    Public Sub AtX9G233EHIg0iaw6(ByVal e As Foxtable.ControlEventArgs)
        ' The list is built from the payer values in the fssr1 rows currently loaded.
        e.Sender.ComboList = OO_00oOO.DataTables("fssr1").GetComboListString("交款人")

    End Sub

    Public Sub A3p6XlIOOmSXTj64l(ByVal e As Foxtable.ControlEventArgs)

        Dim startDT As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim endDT As WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim check1 As WinForm.CheckBox = e.Form.Controls("CheckBox1")
        Dim check2 As WinForm.CheckBox = e.Form.Controls("CheckBox2")
        Dim check3 As WinForm.CheckBox = e.Form.Controls("CheckBox3")

        ' Both ends of the date range are required, since the filter below uses both.
        If startDT.Value Is Nothing OrElse endDT.Value Is Nothing Then
            MessageBox.Show("请选择查询开始日期和结束日期", OO_00oOO.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The report joins fssr1 and fssr2 on 内码. Rows group by year, then optionally month, then
        ' item name, then optionally standard. Columns group by 分组一 and optionally 分组二, and each
        ' cell sums 金额 for non-voided rows in the date range.
        Dim sb As New SQLCrossTableBuilder("查询统计", "fssr1")

        sb.ConnectionName = "fsdata" '设置SQL数据库的连接名，连接名是在工程项目属性的“连接字符串”中设定的
        sb.Filter = "日期>=#" & startDT.Value & "# and 日期 <= #" & endDT.Value & "# and 作废= false" '设置过滤

        sb.AddTable("fssr1", "内码", "fssr2", "内码")
        sb.HGroups.AddDef("日期", DateGroupEnum.Year, "年度")
        If check2.Checked = True Then
            sb.HGroups.AddDef("日期", "月份")
        End If
        sb.HGroups.AddDef("项目名称")
        If check3.Checked = True Then
            sb.HGroups.AddDef("标准")
        End If

        sb.VGroups.AddDef("分组一", "级部")
        If check1.Checked = True Then
            sb.VGroups.AddDef("分组二", "班级")
        End If
        sb.Totals.AddDef("金额", "开票金额", False) '添加合计项目
        sb.HorizontalTotal = True '横向添加总计
        sb.VerticalTotal = True '纵向添加总计

        sb.Subtotal = True
        ' Only month on with standard off gives level 2; every other mix of the two boxes gives
        ' level 1.
        If check3.Checked = True And check2.Checked = True Then

            sb.SubtotalLevel = 1

        ElseIf check3.Checked = True And check2.Checked = False Then

            sb.SubtotalLevel = 1

        ElseIf check3.Checked = False And check2.Checked = True Then

            sb.SubtotalLevel = 2

        Else

            sb.SubtotalLevel = 1

        End If

        ' The built result replaces whatever data source the form's table1 had before.
        OO_00oOO.Tables(e.Form.Name & "_table1").DataSource = sb.BuildDataSource

        OO_00oOO.Tables(e.Form.Name & "_table1").AutoSizeCols(2)

    End Sub

End Module
