' Event handlers for several Foxtable forms fill combo lists from distinct column values, switch
' on grand-total rows, and block closing while a table has unsaved changes. Other handlers check
' form input and write rows: one batch stock-in creates a pjlyjl master row plus one numbered pjrk
' child row per receipt number. Others limit a print list to five rows, confirm deletion of
' entries, import payers from an Excel template and jump from a search list back to a record in
' fssr1 or zjwl1. Most message boxes take their caption from the global variable rjmc. Many tables
' are found by the form's name plus "_table1" or "_Table2", so these handlers only work on forms
' with such tables.
Option Compare Text
Imports System.Data
Imports Foxtable.Web
Imports Foxtable.Lib
Imports UserControl
Imports System.Math
Imports System.Windows.Forms

Partial Public Module UserCode

    '使用"Alt+←"可以返回原来的位置
    Sub AtPqyeC1SSz6M6zUT(ByVal e As Foxtable.ControlEventArgs)
        ' Fills the sender's drop-down with the distinct 临时项目 values of lrcz rows whose 临时列名 is
        ' 'fHR'.
        e.Sender.ComboList = Foxtable.DataTables("lrcz"). _
        GetComboListString("临时项目", "临时列名 = 'fHR'", "")
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AYDfe50KfIYNviuZf(ByVal e As Foxtable.FormEventArgs)
        With Foxtable.Tables(e.Form.Name + "_table1")
            ' The column must have GrandTotal set and the table's total row must be switched on
            ' before the sum appears.
            .Cols("金额合计").GrandTotal = True
            .GrandTotal = True
        End With
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AgCeuYGQEuui4JwWm(ByVal e As Foxtable.FormEventArgs)
        With Foxtable.Tables("pjlyjl")
            .Cols("入库张数").GrandTotal = True
            .Cols("开票张数").GrandTotal = True
            .Cols("正常金额").GrandTotal = True
            .Cols("作废金额").GrandTotal = True
            .Cols("开票总金额").GrandTotal = True
            .Cols("正常张数").GrandTotal = True
            .Cols("作废张数").GrandTotal = True
            .Cols("未开张数").GrandTotal = True
            .GrandTotal = True
        End With
        ' The child table, shown through the pjlyjl relation, gets its own total row for 金额 and
        ' 作废.
        With Foxtable.Tables("pjlyjl.pjrk")
            .Cols("金额").GrandTotal = True
            .Cols("作废").GrandTotal = True
            .GrandTotal = True
        End With
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub A1ZKKNTPGvSLzoo5h(ByVal e As Foxtable.FormEventArgs)
        '判断是否有更改,如有更改应该先保存再关闭
        If Foxtable.Tables(e.Form.Name & "_Table1").DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请保存或者删除后再退出!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Cancelling the closing event keeps the form open, so the unsaved rows of <form
            ' name>_Table1 are not lost.
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AdyPfP3HrXL73A9HG(ByVal e As Foxtable.ControlEventArgs)
        ' Opens the fssr_DY form, passing Int32.MaxValue for both arguments.
        Foxtable.Forms("fssr_DY").Open(Int32.MaxValue, Int32.MaxValue)
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AYW9296BpT01CJerV(ByVal e As Foxtable.ControlEventArgs)
        Dim startTextBox As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim endTextBox As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox2")
        ' Under Option Compare Text, > "" is true for any non-empty text, so the count is shown
        ' only once both numbers are entered.
        If startTextBox.Value > "" And endTextBox.Value > "" Then
            If Val(startTextBox.Value) > Val(endTextBox.Value) Then
                MessageBox.Show("起始编号大于终止编号,请确认", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' The count includes both ends: from 100 to 149 it shows 50.
            e.Form.Controls("Label1").text = "此次入库的单据数量是:" & Val(endTextBox.Value) - Val(startTextBox.Value) + 1 & "张"
            e.Form.Controls("Label1").Visible = True
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AKCSnVrcqyXauFLpx(ByVal e As Foxtable.ControlKeyPressEventArgs)
        '不允许用户在起始编号或者终止编号中输入字母和特殊字符,只允许输入数字
        If Char.IsLetter(e.KeyChar) OrElse Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) OrElse Char.IsWhiteSpace(e.KeyChar) Then
            ' Cancelling the key press drops the character. Digits and control keys such as
            ' Backspace fall through and are accepted.
            e.Cancel = True
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AcXROI9F6TWdKvoLM(ByVal e As Foxtable.ControlEventArgs)
        ' The two arrays pair up by index: control name i is reported with caption i when it is
        ' empty.
        Dim textboxs As String() = "ComboBox3,TextBox1,TextBox2".Split(",")
        Dim textboxs_text As String() = "票据类型,起始编号,终止编号".Split(",")
        For i = 0 To textboxs.Length - 1
            If e.Form.Controls(textboxs(i)).value Is Nothing Then
                MessageBox.Show(textboxs_text(i) & "不能为空,请检查")
                e.Form.Controls(textboxs(i)).Select
                Exit Sub
            End If
        Next
        Dim cd_combobox As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox3")
        Dim start_textbox As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim end_textbox As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox2")
        ' b_num is the number of child rows to add, counting both ends: from 0098 to 0102 it is 5.
        Dim b_num As Integer = Val(end_textbox.Value) - Val(start_textbox.Value) + 1
        ' Ranges whose end minus start is 1000 or more are refused, so at most 1000 numbers (for
        ' example 1 to 1000) go in at once.
        If end_textbox.Value - start_textbox.Value >= 1000 Then
            MessageBox.Show("入库数量请不要超过1000张!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.Ok, MessageBoxIcon.Exclamation)
        Else
            '检查起始票号和终止票号之间是否有已经入库的该票据信息
            Dim si As Decimal = Val(start_textbox.Value)
            Dim ei As Decimal = Val(end_textbox.Value)
            For i As Decimal = si To ei
                ' Each candidate number is padded with zeros to the width of the start text, so 98
                ' with start "0098" is looked up as '0098'. One matching pjrk row aborts the whole
                ' batch before anything is added.
                Dim x As Foxtable.DataRow = Foxtable.DataTables("pjrk").Find("票据号='" & CStr(i).PadLeft(Len(start_textbox.Value), "0") & "'")
                If x IsNot Nothing Then
                    MessageBox.Show("系统中已经存在编号为:" & i & "的票据号,请勿重复入库!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.Ok, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Next
            '子表从零开始,首先增加主表数据
            Dim r_main As Foxtable.Row
            Dim t_main As Foxtable.Table = Foxtable.Tables("pjlyjl")
            ' The master row is added first, so the child rows added next belong to it.
            r_main = t_main.AddNew
            r_main("类别编号") = cd_combobox.Value
            r_main("类别名称") = e.Form.Controls("TextBox3").value
            r_main("入库日期") = Date.Today
            r_main("起始号") = start_textbox.Value
            r_main("终止号") = end_textbox.Value
            r_main("备注") = e.Form.Controls("TextBox4").value

            '批量增加子表一数据
            Dim r_item As Foxtable.Row
            Dim t_item As Foxtable.Table = Foxtable.Tables("pjlyjl.pjrk")
            ' Adds b_num blank rows at once. The loop below numbers every row the child view
            ' shows, so it expects that view to hold just the rows added under the new master row.
            t_item.AddNew(b_num)
            Dim s As String = start_textbox.Value
            For Each r_item In Foxtable.Tables("pjlyjl.pjrk").Rows
                r_item("票据号") = s.PadLeft(Len(start_textbox.Value), "0")
                ' String plus number converts to a number: "0098" + 1 gives 99, which PadLeft
                ' above turns back into "0099".
                s = s + 1
            Next
            MessageBox.Show("批量增加完成,稍后请保存数据", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            '保存主表和子表数据
            Foxtable.DataTables("pjlyjl").Save()
            Foxtable.DataTables("pjrk").Save()
            '保存完毕后关闭窗体
            e.Form.Close()
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub A073GHybPvnmUoflM(ByVal e As Foxtable.ControlEventArgs)
        ' Only a checked option changes the view. Unchecking leaves ListView1 as it is.
        If e.Sender.Checked = True Then
            Dim lv As Foxtable.WinForm.ListView = e.Form.Controls("ListView1")
            lv.View = System.Windows.Forms.View.SmallIcon
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AAUHb5ElQZv4Ji1Cg(ByVal e As Foxtable.ControlEventArgs)
        For Each x As Foxtable.Row In Foxtable.Tables(e.Form.Name + "_table1").Rows
            ' Rows are checked in order, and the first row missing a group or a payer name stops
            ' the save, so nothing is saved while any row is incomplete.
            If x.IsNull("分组一") OrElse x.IsNull("分组二") Then
                MessageBox.Show("请选择学生所属组", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            ElseIf x.IsNull("缴款人") Then
                MessageBox.Show("请输入姓名", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
                Exit Sub
            End If
        Next
        Foxtable.Tables(e.Form.Name + "_table1").DataTable.Save()
        MessageBox.Show("保存成功", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub ACrm6BBNrK7rCquvk(ByVal e As Foxtable.ControlEventArgs)
        ' temp_print is capped at five rows. At the limit the event is cancelled and no row is
        ' added.
        If Foxtable.Tables("temp_print").Rows.Count >= 5 Then
            MessageBox.Show("此单据最大只能增加到5行!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.Ok, MessageBoxIcon.Error)
            e.Cancel = True
        Else
            Foxtable.Tables("temp_print").AddNew
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AQ2TmO3cNoPlAFh3t(ByVal e As Foxtable.FormEventArgs)
        ' Unlike the other close guards, this one checks whichever table is current, not one named
        ' after the form.
        If Foxtable.CurrentTable.DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请先保存再退出", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub Agp3iOuRmdCMsNNHg(ByVal e As Foxtable.BeforeGetImageEventArgs)
        Dim pic As Foxtable.WinForm.PictureBox = e.Sender
        ' Sets fssr1 as the main table, then reads its current row: voided rows (作废 true) get
        ' 作废.png, and no row or a normal row gets an empty file name.
        Foxtable.MainTable = Foxtable.Tables("fssr1")
        Dim r As Foxtable.Row = Foxtable.Tables("fssr1").Current
        If r IsNot Nothing Then
            If r("作废") = True Then
                e.File = "作废.png"
            Else
                e.File = ""
            End If
        Else
            e.File = ""
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AqnUW7T7noAwos3sw(ByVal e As Foxtable.ControlEventArgs)
        ' Each guard runs in order: an empty fssr1, then a locked current document, then no
        ' selected entry.
        If Foxtable.Tables("fssr1").Rows.Count = 0 Then
            MessageBox.Show("无可操作的数据,请点<增加>按钮增加新单据", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If
        If Foxtable.Tables("fssr1").Current.Locked Then
            MessageBox.Show("当前单据已经保存不允许删除分录,如果要删除此单据分录请点修改按钮进行删除操作!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim r As Foxtable.Row = Foxtable.Tables("fssr1.fssr2").Current
        If r IsNot Nothing Then
            If MessageBox.Show("删除当前分录?", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Deletes only the current fssr2 entry under the current fssr1 document. Answering
                ' No cancels the event.
                r.Delete()
            Else
                e.Cancel = True
            End If
        Else
            MessageBox.Show("请选择要删除的分录?", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AraT79EaHcB7KySEW(ByVal e As Foxtable.ControlEventArgs)
        If MessageBox.Show("是否已经将学生的信息复制到模板?选择<是>将进行导入操作,选择<否>将退出当前功能", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Merges the sheet jkrwh$ of Attachments\交款人.xls in the project folder into the jkrwh
            ' table.
            Dim m As New Foxtable.Merger
            m.SourcePath = Foxtable.ProjectPath & "Attachments\交款人.xls"
            m.SourceTableName = "jkrwh$"
            m.DataTableName = "jkrwh"
            m.Format = "excel"
            m.Merge
            Dim wtv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
            ' The tree is rebuilt after the import so that the new groups appear, grouped by 分组一
            ' then 分组二, with the 显示所有 node put back at the top.
            wtv.BuildTree("jkrwh","分组一|分组二","","分组一,分组二")
            wtv.Nodes.Insert("显示所有", "显示所有", "001.ico", 0)
            Messagebox.Show("数据导入完成!")
        else
            e.Cancel = True
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AB7TKHGFlCTrqO9jZ(ByVal e As Foxtable.FormEventArgs)
        Dim TabCtrl As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
        ' Casts the Foxtable tab control to its underlying C1DockingTab to set the Office2010Blue
        ' style.
        CType(TabCtrl.BaseControl, C1.Win.C1Command.C1DockingTab).VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
        Dim wtv As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        ' Builds the same group tree as the import handler, so both must keep the same grouping
        ' arguments.
        wtv.BuildTree("jkrwh","分组一|分组二","","分组一,分组二")
        wtv.Nodes.Insert("显示所有", "显示所有", "001.ico", 0)
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AuZ05WcJ0mezGYFLC(ByVal e As Foxtable.FormEventArgs)
        ' Moves focus back to the drop-down box that owns this form when it opens.
        e.Form.DropDownBox.Select()
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub ALA5Jtjl4df4V3v4X(ByVal e As Foxtable.ControlEventArgs)
        ' Offers the distinct 经办人 values already in fssr1.
        e.Sender.ComboList = Foxtable.DataTables("fssr1").GetComboListString("经办人", "", "")
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub A63UVb7YP64uI0HSQ(ByVal e As Foxtable.ControlEventArgs)
        If Foxtable.Tables(e.Form.Name + "_table1").Current Is Nothing Then
            MessageBox.Show("请选择要修改的数据!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim r As Foxtable.Row = Foxtable.Tables(e.Form.Name + "_table1").Current
            If r IsNot Nothing Then
                Dim x As Foxtable.DataRow
                ' The selected row's 编号 is looked up in fssr1 to reach the full record and its 内码
                ' key.
                x = Foxtable.DataTables("fssr1").Find("[编号] = '" & Foxtable.Tables(e.Form.Name + "_table1").Current("编号") & "'")
                If x IsNot Nothing Then
                    ' Limits the entry table to rows whose 内码 equals the record's, then moves
                    ' fssr1 to that record and closes the picker. If the record is not shown in
                    ' fssr1 (pos below 0), the form stays open.
                    Foxtable.Tables(e.Form.Name + "_Table2").Filter = "内码 =" & x("内码")
                    Dim pos As Integer = Foxtable.Tables("fssr1").FindRow(x)
                    If pos >= 0 Then
                        Foxtable.Tables("fssr1").Position = pos
                        e.Form.Close()
                    End If
                End If
            End If
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub ASQ8udkxyzjTRYYyP(ByVal e As Foxtable.ControlEventArgs)
        ' Any current template row that is added or changed, and not saved, blocks opening the
        ' 模板选择 form.
        If Foxtable.Tables("fsmb1").Current IsNot Nothing AndAlso Foxtable.Tables("fsmb1").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
            messagebox.show("请保存当前模板后再选择!")
        Else
            Foxtable.Forms("模板选择").Open(Int32.MaxValue, Int32.MaxValue)
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AKQfYqbUwIovm5rP2(ByVal e As Foxtable.ControlEventArgs)
        If e.Sender.Checked Then
            ' Checking the box clears and greys out TextBox1 and enables NumericComboBox1.
            ' Unchecking reverses this but leaves the text empty. The 0 and 1 are converted to
            ' False and True.
            e.Form.Controls("TextBox1").Enabled = 0
            e.Form.Controls("TextBox2").text = ""
            e.Form.Controls("TextBox1").text = ""
            e.Form.Controls("TextBox1").BackColor = System.Drawing.Color.Gainsboro
            e.Form.Controls("NumericComboBox1").Enabled = 1
        Else
            e.Form.Controls("TextBox1").Enabled = 1
            e.Form.Controls("TextBox1").BackColor = System.Drawing.Color.White
            e.Form.Controls("NumericComboBox1").Enabled = 0
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AreWSL0hrgZlZSgHj(ByVal e As Foxtable.ControlEventArgs)
        Dim temp_str As String = e.Sender.Value
        If temp_str > "" Then
            If temp_str.EndsWith(",") Then
                ' Trim removes commas at both ends, so "3,5,8," counts as 3 receipts, not 4 with
                ' an empty last item.
                temp_str = temp_str.Trim(",")
            End If
            e.Form.Controls("textbox2").text = "本次批量打印的票据数为:" & temp_str.Split(",").Length & "张"
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AGgfYa6B8o5UYyGUS(ByVal e As Foxtable.ControlKeyPressEventArgs)
        '如果输入的是标点符号
        If Char.IsPunctuation(e.KeyChar) Then
            ' Among punctuation only a comma gets through: under Option Compare Text the full-width
            ' "，" equals "," and is turned into it. Digits and letters are not filtered here.
            If e.KeyChar <> "," Then
                e.Cancel = True
            Else
                If e.KeyChar = "，" Then
                    e.KeyChar = ","
                End If
            End If
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub Aolj9jyxhuWyWpFnW(ByVal e As Foxtable.ControlEventArgs)
        If Foxtable.Tables(e.Form.Name + "_table1").Current Is Nothing Then
            MessageBox.Show("请选择要修改的数据!", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim r As Foxtable.Row = Foxtable.Tables(e.Form.Name + "_table1").Current
            If r IsNot Nothing Then
                Dim x As Foxtable.DataRow = Foxtable.DataTables("zjwl1").Find("[编号] = '" & Foxtable.Tables(e.Form.Name + "_table1").Current("编号") & "'")
                If x IsNot Nothing Then
                    ' Same lookup as the fssr1 handler, but for zjwl1: filter the entries by 内码,
                    ' move to the record, close the form.
                    Foxtable.Tables(e.Form.Name + "_Table2").Filter = "内码 =" & x("内码")
                    Dim pos As Integer = Foxtable.Tables("zjwl1").FindRow(x)

                    If pos >= 0 Then
                        Foxtable.Tables("zjwl1").Position = pos
                        e.Form.Close()
                    End If
                End If
            End If
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub A9YEX6SkacJSymU65(ByVal e As Foxtable.FormEventArgs)
        With Foxtable.Tables(e.Form.Name + "_table1")
            .Cols("合计").GrandTotal = True
            .GrandTotal = True
        End With
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub APan8YKZdDVCUSbdw(ByVal e As Foxtable.ControlEventArgs)
        ' Only warns that a saved (locked) document can't be edited here. Nothing is cancelled.
        If Foxtable.Tables("zjwl1").Current IsNot Nothing AndAlso Foxtable.Tables("zjwl1").Current.DataRow.Locked Then
            MessageBox.Show("当前单据已经保存,如要修改单击修改按钮", Foxtable.Vars.Var("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    '使用"Alt+←"可以返回原来的位置
    Sub AsMJq0zY9ISOMEOMX(ByVal e As Foxtable.ControlEventArgs)
        ' Offers the distinct 付款人 values already in zjwl1.
        e.Sender.ComboList = Foxtable.DataTables("zjwl1").GetComboListString("付款人", "", "")
    End Sub

End Module
