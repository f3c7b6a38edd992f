' Event handlers for Foxtable windows: one builds a row filter for the form's own table from its
' date, payer, number, amount and status controls, one checks a start and end number pair and
' shows how many tickets it spans, one rejects non-digit keystrokes, one adds a row to dwzd, one
' copies chosen ticket numbers into the 录入_批量 window, and one clears the form's table and rebuilds
' its tree. They share no state, only the form and table names they look up and the Vars("rjmc")
' caption used on every message box. With text comparison, the `> ""` checks below compare strings
' case-insensitively.
Option Compare Text

Partial Public Module UserCode


    '录入页面,查询条件过滤报表中的信息
    Sub AYQBdWn5P78NL4dQy(ByVal e As Foxtable.ControlEventArgs) '实现目标: 点击按钮后过滤报表中的信息
        Dim sql As String
        Dim DateTimePicker1 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim DateTimePicker2 As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim ComboBox1 As Foxtable.WinForm.ComboBox = e.Form.Controls("ComboBox1")
        Dim RadioButton1 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton1")
        Dim RadioButton2 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton2")
        Dim RadioButton3 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton3")
        Dim TextBox1 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim TextBox2 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox2")
        Dim RadioButton5 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton5")
        Dim RadioButton6 As Foxtable.WinForm.RadioButton = e.Form.Controls("RadioButton6")

        '最基础部分的
        With DateTimePicker1
            If Not .Value Is Nothing Then '开始日期  
                ' Each later condition is joined with AND only when sql already holds text; for
                ' example a start date plus payer 张三 gives 日期 >= #date# AND 付款人= '张三'.
                sql = "日期 >= #" & .Value & "#"
            End If
        End With

        With DateTimePicker2
            If Not .Value Is Nothing Then '结束日期
                ' sql starts as Nothing, which VB compares as an empty string, so the first
                ' condition added gets no leading AND.
                If sql > "" Then sql += " AND "
                sql = sql & "日期 <= #" & .Value & "#"
            End If
        End With

        '付款人
        With ComboBox1
            If Not .Value Is Nothing Then
                If sql > "" Then sql += " AND "
                ' Single quotes are doubled so a value such as O'Neil becomes O''Neil and stays
                ' inside the quoted literal.
                sql = sql & "付款人= '" & CStr(.Value).Replace("'", "''") & "'"
            End If
        End With


        '单据编号
        With TextBox1
            If Not .Value Is Nothing Then
                If sql > "" Then sql += " AND "
                ' Wrapping the text in % makes this a contains match on the number, not an exact
                ' one.
                sql = sql & "编号 like '%" & CStr(.Value).Replace("'", "''") & "%'"
            End If
        End With

        '金额
        With TextBox2
            If Not .Value Is Nothing Then
                If sql > "" Then sql += " AND "
                sql = sql & "合计 = '" & CStr(.Value).Replace("'", "''") & "'"
            End If
        End With

        '作废 false 未审核
        '透明 true 已审核 

        If RadioButton3.Checked Then
            ' The status buttons only add conditions; when several are checked, their conditions
            ' are all ANDed together.
            If sql > "" Then sql += " And "
            sql += "作废 = True"
        End If

        If RadioButton5.Checked Then
            If sql > "" Then sql += " And "
            sql += "审核 = true"
        End If

        If RadioButton6.Checked Then
            If sql > "" Then sql += " And "
            sql += "审核 = false"
        End If

        If RadioButton2.Checked Then
            If sql > "" Then sql += " And "
            sql += "作废 = false"
        End If

        '已经制作完毕,需调用表1中的数据,设置连接表数据进行过滤
        '使连接表的全部
        Tables(e.Form.Name & "_Table1").Filter = sql 'sql = filter,设置过滤指定的语句


    End Sub

    ' 文本转换
    Sub ALlGLGnmJrBVPLcVT(ByVal e As Foxtable.ControlEventArgs)
        Dim TextBox1 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim TextBox2 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox2")
        ' The check runs only once an end number is entered; Val reads each box as a number, so an
        ' empty or non-numeric start counts as 0.
        If TextBox2.Value > "" Then '即判断是否为空
            '弹出消息框,不满足则提示信息,终止

            If Val(TextBox1.Value) > Val(TextBox2.Value) Then

                MessageBox.Show("起始编号大于终止编号,请确认", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Leaves Label1 as it was when the range is reversed.
                Exit Sub

            Else
                ' Arithmetic binds tighter than &, so the count is worked out before joining;
                ' start 101 and end 150 give 150 - 101 + 1 = 50.
                e.Form.Controls("Label1").Text = "此次入库的单据数量是:" & Val(TextBox2.Value) - Val(TextBox1.Value) + 1 & "张"
                e.Form.Controls("Label1").Visible = True

            End If

        End If

        
    End Sub


    '限制文本只能录入数字
    Sub AvF4CxBPvcHjiIvc4(ByVal e As Foxtable.ControlKeyPressEventArgs)
        '字母、标点、空白和符号不能输入
        If Char.IsLetter(e.KeyChar) _
            OrElse Char.IsPunctuation(e.KeyChar) _
            OrElse Char.IsSymbol(e.KeyChar) _
            OrElse Char.IsWhiteSpace(e.KeyChar) Then
            '取消事件
            e.Cancel = True
        End If
    End Sub

    '单位资料中添加新单位,注意:防止重复添加
    Sub AwgpXqOHOi3QfDrG9(ByVal e As Foxtable.ControlEventArgs)
        '默认申明后,赋值的过程
        If Tables("dwzd").Rows.Count > 0 Then
            ' Rows.Count is checked first so Current is read only when the table has rows; a
            ' current row that has been added or edited must be saved or deleted before another
            ' new row is added.
            If Tables("dwzd").Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged Then
                MessageBox.Show("请点击<保存>或者<删除>按钮", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                Tables("dwzd").AddNew()
            End If
        Else
            Tables("dwzd").AddNew()
        End If
    End Sub


    '领票窗体中的选择票据之后弹出的票据窗体的确定按钮
    Sub ApeO6z9ilMw7JqbOA(ByVal e As Foxtable.ControlEventArgs)
        Dim piaoju As String
        Dim listview1 As Foxtable.WinForm.ListView = e.Form.Controls("ListView1") '目前已有的票据号
        Dim listview2 As Foxtable.WinForm.ListView = e.Form.Controls("ListView2") '选择的票据号
        ' An empty selection stops here, so the target window is never updated with an empty list.
        If listview2.Rows.Count = 0 Then
            MessageBox.Show("请选择票据号后再点击确定按钮!", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim lvr As Foxtable.WinForm.ListViewRow
        For Each lvr In listview2.Rows '遍历每一行
            ' piaoju starts as Nothing, which concatenates as empty; each number is followed by a
            ' comma, so A1 and A2 give "A1,A2,".
            piaoju = piaoju & lvr.Text & ","
        Next
        MessageBox.Show("总共选择了:" & listview2.Rows.Count & "个票据号:" & vbCrLf & piaoju, Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)

        '将选择的票据同步到录入_批量窗体中.
        If Forms("录入_批量").Opened Then '判断录入_批量窗体是否打开
            '下方进行同步
            Forms("录入_批量").Controls("textbox3").value = piaoju
            ' The label shows the count of selected rows, not a count parsed from the text.
            Forms("录入_批量").Controls("Label01").Visible = True '让Label01可以显示   
            Forms("录入_批量").Controls("Label01").text = "总共:" & listview2.Rows.Count & "张" '将listview2选择票据号中的数量统计出来.

        End If
        ' The picker closes whether or not 录入_批量 was open.
        e.Form.Close()  '关闭窗体
    End Sub

    '清空本次导入的信息
    Sub AcU4FNby7OZzsPZW5(ByVal e As Foxtable.ControlEventArgs)
        If MessageBox.Show("确认清空所有学生信息吗?", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            '在MessageBox.Show()窗体中,当点击到"确定"后,也需要进行处理,方可进行删除.
            '第一步,确认 第二步,删除所有的Datatable信息(通过Datatble.DeleteFor进行处理) 第三步:进行提示删除成功
            Tables(e.Form.Name & "_table1").DataTable.DeleteFor("")
            ' DeleteFor with an empty condition was called just before this, to remove the table's
            ' rows.
            MessageBox.Show("当前信息已经被删除", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Dim treeview1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1") '设置清空所表之后,treeview要进行重新设置
            
            ' The tree is rebuilt from jkrwh, grouped by 分组一 and then 分组二, so it matches the
            ' cleared data.
            treeview1.BuildTree("jkrwh", "分组一|分组二", "", "分组一,分组二")
            ' Inserting at index 0 puts the 显示所有 node above the grouped nodes.
            treeview1.Nodes.Insert("显示所有", "显示所有", "001.ico", 0) '设置此行,统一使用直到跳窗体查询的时候才更新

        Else
            ' Answering No sets Cancel on the event, and nothing is deleted.
            e.Cancel = True
        End If

    End Sub

End Module
