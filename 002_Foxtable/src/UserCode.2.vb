' Event handlers for a Foxtable bill module. They delete stock-in records, stop forms closing
' while rows are unsaved, add bills and their detail lines, batch-approve checked bills, build a
' cross-table statistics query, filter a grid by item name and fill tree views. Every handler
' reaches tables, data tables, forms and variables through OO_00oOO, and uses Vars("rjmc") as the
' message box caption. Vars("reg") gates several actions: adding detail lines, batch approval and,
' past 50 bills, adding bills. Option Compare Text makes string comparisons with = ignore case, so
' the "Y"/"N" test on the configuration value also matches "y" or "n".
Option Compare Text

Imports Foxtable.Event

Partial Public Module UserCode

    '自定义代码请写在此行之后

    'PJyl.vb
    ' 删除按钮(UI)事件 (Button)
    Public Sub ANmLhOu2NX4sbkquv(ByVal e As Foxtable.ControlEventArgs) '处理 删除按钮 的 Click 事件 
        ' Current is Nothing when no pjlyjl row is selected, so it is checked before any child
        ' rows are read.
        Dim rRowLy As Foxtable.Row = OO_00oOO.Tables("pjlyjl").Current
        '判断票据入库时的记录是否全部开具,只有全部没有开具过才允许删除
        If rRowLy Is Nothing Then
            MessageBox.Show("请选择某条记录后再点击删除!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Walks the stock-in detail rows through the "pjrk" relation. A single row that is issued
        ' or voided blocks the delete. A record with no child rows can be deleted.
        For Each drowRk As DataRow In OO_00oOO.Tables("pjlyjl").Current.DataRow.GetChildRows("pjrk") '入库明细子表
            If drowRk.Item("已开否") = True OrElse drowRk.Item("作废") = True Then '当子表有记录已开否或者作废的时候,就不允许删除
                MessageBox.Show("本次入库单据已经发生业务不允许删除!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Next drowRk

        If MessageBox.Show("确认删除此次入库的单据?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            OO_00oOO.Tables("pjlyjl").Current.Delete()
            MessageBox.Show("删除成功!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Answering No sets e.Cancel, so the click counts as cancelled and the record stays.
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Enabled is flipped on every change rather than set from the sender's value. CheckBox1
    ''' therefore alternates: one change from an enabled start disables it, and the next change
    ''' re-enables it.
    ''' </summary>
    Public Sub AO7XkdMbQ2FQiW2xf(ByVal e As Foxtable.ControlEventArgs) '处理 是否管理收入部门(jbr)  的 ValueChanged 事件 
        Dim CheckBox1 As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox1")
        If CheckBox1.Enabled Then
            CheckBox1.Enabled = False
        Else
            CheckBox1.Enabled = True
        End If

    End Sub

    Public Sub AtUpgDjxKvPAmonUc(ByVal e As Foxtable.FormEventArgs) ' Form 的 Closing 事件
        ' Only the table of this form's grid is checked for unsaved changes.
        If OO_00oOO.Tables(e.Form.Name & "_Table1").DataTable.HasChanges Then
            MessageBox.Show("有未保存的数据,请先保存再退出", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        End If

    End Sub

    Public Sub AOX63DhUzDfaf9ygc(ByVal e As Foxtable.ControlEventArgs) '处理 票面金额(票据入库) 的 ValueChanged 事件 
        ' Each change of the face amount is copied into the three other amount controls, so all
        ' four stay equal while typing.
        e.Form.Controls("0203Y").value = e.Sender.Value
        e.Form.Controls("0204Y").value = e.Sender.Value
        e.Form.Controls("0205Y").value = e.Sender.Value
    End Sub

    ' 补打入库开票单(UI)事件 (Button)
    Public Sub AETmRRWGYOgH8bAeU(ByVal e As Foxtable.ControlEventArgs) '处理 补打入库开票单 的 Click 事件 
        '01凭据票据管理
        OO_00oOO.Forms("fssr_DY").Open()
    End Sub

    Public Sub A67Yb5rQTeK3Ztw7g(ByVal e As Foxtable.FormEventArgs) ' Form 的 Load 事件
        Dim tab As Foxtable.WinForm.TabControl = e.Form.Controls("TabControl1")
        CType(tab.BaseControl, C1.Win.C1Command.C1DockingTab).VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
        Dim treev1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        ' Builds a two-level tree from jkrwh grouped by 分组一 then 分组二. The "显示所有" node is then
        ' inserted at index 0 so it appears above the groups.
        treev1.BuildTree("jkrwh", "分组一|分组二", "", "分组一,分组二")
        treev1.Nodes.Insert("显示所有", "显示所有", "001.ico", 0)
    End Sub

    Public Sub A0Yi0OYDUKyYkX98g(ByVal e As Foxtable.FormEventArgs) ' Form 的 Closing 事件
        ' Stops at the first row of the form's grid table whose state is not Unchanged, such as an
        ' added or modified row, and cancels the close.
        For Each rowzjmb As Foxtable.Row In OO_00oOO.Tables(e.Form.Name + "_table1").Rows
            If rowzjmb.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请先<保存>数据后再退出!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                e.Cancel = True
                Return
            End If
        Next
    End Sub


    ' 增加分录(sjfldyz) 的 ButtonClick 事件
    ' 如果在主表增加分录，请直接将代码写在Row_New事件
    Public Sub AgyffeLbFAB3Za5H3(ByVal e As Foxtable.ControlEventArgs) '处理 增加分录 的 ButtonClick 事件
        ' Unregistered copies cannot add any detail line.
        If OO_00oOO.Vars("reg") = False Then
            MessageBox.Show("软件未注册不能增加分录!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        '处理增加分录的业务需要先判断主表单据是否是已经保存的单据,如果是已经保存的单据则不能再次增加分录
        If OO_00oOO.Tables("fssr1").Current.Locked = True Then
            MessageBox.Show("当前单据已经保存不允许增加分录,如果要修改此单据请点修改按钮进行修改~", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Caps a bill at five detail rows. With 4 rows, one more is added; with 5, the request is
        ' refused and the button click is cancelled.
        If OO_00oOO.Tables("fssr1.fssr2").Rows.Count >= 5 Then '如果是已经有五行的单据则不能再次新增一行
            MessageBox.Show("此单据最大只能增加到5行!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
            Return
        End If

        OO_00oOO.Tables("fssr1.fssr2").AddNew()

    End Sub

    ' 增加单据(zjdj1) 的 ButtonClick 事件(FormButton)
    Public Sub A9hBGHEgqsPPMAIUI(ByVal e As Foxtable.ControlEventArgs) '处理 增加单据 的 ButtonClick 事件

        ' Unregistered copies may hold up to 50 bills. At 49 rows a new bill is still allowed; at
        ' 50 the registration form opens instead.
        If OO_00oOO.Vars("reg") = False AndAlso OO_00oOO.Tables("fssr1").Rows.Count >= 50 Then
            MessageBox.Show("软件未注册,单据开具记录不能超过50条", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            OO_00oOO.Forms("程序注册").Open()
            Return
        End If

        ' When bills already exist, the current one must be saved before another is added. The
        ' Else branch handles the very first bill.
        If OO_00oOO.Tables("fssr1").Rows.Count > 0 Then
            If OO_00oOO.Tables("fssr1").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请点击保存按钮后再新增单据!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            OO_00oOO.Tables("fssr1").AddNew() '此处只有在是没有保存的才允许新增,因为在table_rownew里面修改主表状态会触发Current_Changed,进一步影响子表的按钮状态
            '先判断是否开启默认值,再根据默认值的类型选择使用模板还是空白单据
            Dim Drow_fsmbzj As DataRow = OO_00oOO.DataTables("lsconf").Find("f_vkey='fsmbzj'")
            If Drow_fsmbzj IsNot Nothing Then '如果有开票默认值的配置就执行下面的逻辑
                If Drow_fsmbzj.Item("F_val") = "Y" Then
                    '使用默认的收入模板来填充明细子表
                    Dim row_fsmb As DataRow = OO_00oOO.DataTables("fsmb1").Find("默认=true")
                    If row_fsmb IsNot Nothing Then
                        For Each row_fsmb_2 As DataRow In row_fsmb.GetChildRows("fsmb2")
                            ' Each detail row of the default fsmb1 template becomes one new detail
                            ' row, copying code, name, unit and standard; other columns stay
                            ' empty.
                            Dim Row_Newfsmb As Foxtable.Row = OO_00oOO.Tables("fssr1.fssr2").AddNew()
                            Row_Newfsmb.Item("项目编码") = row_fsmb_2.Item("项目编码")
                            Row_Newfsmb.Item("项目名称") = row_fsmb_2.Item("项目名称")
                            Row_Newfsmb.Item("单位") = row_fsmb_2.Item("单位")
                            Row_Newfsmb.Item("标准") = row_fsmb_2.Item("标准")
                        Next
                    Else
                        ' The new master row has already been added: it is deleted again before
                        ' returning, so no bill without number or add-mode buttons stays behind.
                        MessageBox.Show("未设置默认模板,请到模板功能下设置默认模板", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        OO_00oOO.Tables("fssr1").Current.Delete()
                        Return
                    End If
                ElseIf Drow_fsmbzj.Item("F_val") = "N" Then
                    OO_00oOO.Forms("录入_模板选择").Open()
                End If
            End If
        Else

            ' For the first bill, the init_rowfs setting in lsconf gives the number of blank
            ' detail rows to add.
            OO_00oOO.Tables("fssr1").AddNew()
            Dim Drow_rowfs = OO_00oOO.DataTables("lsconf").Find("f_vkey='init_rowfs'")
            OO_00oOO.Tables("fssr1.fssr2").AddNew(Drow_rowfs.Item("f_val")) '此处要等表添加完,用户修改完判断按钮显示状态的参数后再用Vars给按钮赋值
        End If

        ' Puts the form in add mode: the add, delete-line and save buttons are enabled, the modify
        ' button is disabled and the title changes.
        e.Form.Controls("Button10").Enabled = 1
        e.Form.Controls("Button01").Enabled = 1
        e.Form.Controls("bc").Enabled = 1
        e.Form.Controls("xg").Enabled = 0
        e.Form.Text = "单据增加状态"

        '自动生成末尾编号
        Dim Command1 As New SQLCommand
        Dim Dtable1 As DataTable
        With Command1
            .ConnectionName = "fsdata"
            ' Reads the numbers of bills of category '01' that are neither issued nor voided,
            ' joining the stock-in details to their pjlyjl record by 内码.
            .CommandText = "select 票据号 from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and (已开否=0 and 作废=0)"
            Dtable1 = .ExecuteReader
        End With
        ' GetComboListString joins the distinct numbers with "|", and the first one becomes the
        ' bill number. For example, "A001|A002" gives "A001", while a single value is used as it
        ' is.
        Dim str As String = Dtable1.GetComboListString("票据号")
        If str.Contains("|") Then
            OO_00oOO.Tables("fssr1").Current.Item("编号") = str.Substring(0, str.IndexOf("|"))
        Else
            OO_00oOO.Tables("fssr1").Current.Item("编号") = str

        End If

    End Sub

    ' 批量审核(button3)的按钮单击事件(Button)
    Public Sub AliNMVpdhnvGioJ1S(ByVal e As Foxtable.ControlEventArgs) '处理 批量审核 的 控件Click 事件
        '批量审核前先检查审核状态和勾选的单据数量
        If OO_00oOO.Vars("reg") = False Then
            MessageBox.Show("未注册版不支持批量审核!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' A first pass counts the checked rows and notes whether any of them is already approved.
        ' Approval only runs when at least one row is checked and none is approved.
        Dim number As Integer
        Dim b1 As Boolean = False
        With OO_00oOO.Tables("批量打印_Table1")
            For Each dr As Foxtable.Row In .GetCheckedRows
                number += 1
                If dr("审核") = True Then
                    b1 = True
                End If
            Next
            If number = 0 Then
                MessageBox.Show("请选择要审核的单据后再执行此操作", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf b1 = True Then
                MessageBox.Show("您选择的单据有已经审核通过的单据,请重新选择再执行此操作~", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                If MessageBox.Show("您总共选择了" & number & "张单据,请确认审核?" & vbCrLf & "点击【是】继续,点击【否】取消!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    If MessageBox.Show("审核的单据就不能修改了确认审核?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' After two confirmations, every checked row gets 审核 = True and today's
                        ' date. The success message reuses the count taken in the first pass.
                        For Each dr As Foxtable.Row In .GetCheckedRows
                            dr("审核") = True
                            dr("审核日期") = Date.Today
                        Next dr
                        MessageBox.Show("本次有:" & number & "张单据审核通过!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            End If
        End With

    End Sub

    ' 增加删除按钮(删除行) 的 ButtonClick 事件
    Public Sub AlO5RUMOq4CAVub7b(ByVal e As Foxtable.ControlEventArgs) '处理 增加删除按钮 的 ButtonClick 事件
        If MessageBox.Show("确认删除当前行吗?", OO_00oOO.Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The delete runs only after confirmation, and only when the form's table has a
            ' current row.
            Dim row As Foxtable.Row = OO_00oOO.Tables(e.Form.Name + "_table1").Current
            If row IsNot Nothing Then
                row.Delete()
            End If
        Else
            e.Cancel = True
        End If
    End Sub

    ' 增加行BodyButton(添加一行) 的 ButtonClick 事件
    Public Sub AmqrOOm5Kmy4ARijN(ByVal e As Foxtable.ControlEventArgs) '处理 经办人分组 的 ButtonClick 事件
        ' Only one unsaved jldw row is allowed at a time. A new row is refused until the current
        ' one is saved or deleted.
        If OO_00oOO.Tables("jldw").Rows.Count > 0 Then
            If OO_00oOO.Tables("jldw").Current.DataRow.RowState <> DataRowState.Unchanged Then
                MessageBox.Show("请点击<保存>或者<删除>按钮!", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        OO_00oOO.Tables("jldw").AddNew()

    End Sub

    ' 清除文本(Button1) 的 单击 事件(Button)
    Public Sub A7zd9NJQ7CDQUQ9Hb(ByVal e As Foxtable.ListViewRowEventArgs) '处理 清除文本 的 ListViewRowClick 事件 

    End Sub

    ' 查询按钮(button8) 的 单击 事件(Button)统计i 单据业务统计  AEAEuYbz7ZQuRsDE7
    Public Sub AEAEuYbz7ZQuRsDE7(ByVal e As Foxtable.ControlEventArgs) '处理 查询按钮 的 控件Click 事件 

        '横向不要按日分  纵向只有分组可以选  纵向不分组不能选到人

        Dim Dt_start As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker1")
        Dim Dt_end As Foxtable.WinForm.DateTimePicker = e.Form.Controls("DateTimePicker2")
        Dim Ckb_jbrfz As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox1")
        Dim Ckb_year As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox2")
        Dim Ckb_bz As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox3")
        Dim ckb_shdate As Foxtable.WinForm.CheckBox = e.Form.Controls("CheckBox4")


        ' Both dates are required because each filter below uses them as a closed range.
        If Dt_start.Value Is Nothing OrElse Dt_end.Value Is Nothing Then
            MessageBox.Show("请选择查询开始日期和结束日期", OO_00oOO.Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim builder As New SQLCrossTableBuilder("查询统计", "fssr1")
        builder.ConnectionName = "fsdata"
        ' CheckBox4 switches the range, and later the year and month columns, from 日期 to 审核日期.
        ' Voided bills are always excluded.
        If ckb_shdate.Checked = True Then
            builder.Filter = "审核日期>=#" & Dt_start.Value & "# and 审核日期 <= #" & Dt_end.Value & "# and 作废= false"
        Else
            builder.Filter = "日期>=#" & Dt_start.Value & "# and 日期 <= #" & Dt_end.Value & "# and 作废= false"
        End If

        ' Joins fssr1 to fssr2 on 内码 so that detail columns such as 项目名称, 标准 and 金额 can be grouped
        ' and summed.
        builder.AddTable("fssr1", "内码", "fssr2", "内码")

        '横向分组条件
        If ckb_shdate.Checked = True Then
            ' Column groups nest in the order they are added: year, then month if CheckBox2 is
            ' checked, then item name, then standard if CheckBox3 is checked.
            builder.HGroups.AddDef("审核日期", DateGroupEnum.Year, "年度")
        Else
            builder.HGroups.AddDef("日期", DateGroupEnum.Year, "年度")
        End If

        If Ckb_year.Checked = True Then
            If ckb_shdate.Checked = True Then
                builder.HGroups.AddDef("审核日期", "月份")
            Else
                builder.HGroups.AddDef("日期", "月份")
            End If
        End If

        builder.HGroups.AddDef("项目名称")

        If Ckb_bz.Checked = True Then
            builder.HGroups.AddDef("标准")
        End If


        '纵向分组条件
        builder.VGroups.AddDef("经办人分组")

        If Ckb_jbrfz.Checked Then
            builder.VGroups.AddDef("经办人")
        End If

        ' Sums 金额 under the caption 开票金额.
        builder.Totals.AddDef("金额", "开票金额", False)
        builder.HorizontalTotal = True '启用横向累计和/均值
        builder.VerticalTotal = True  '启用纵向累计和/均值
        builder.Subtotal = True '启用中间小计
        ' Only month grouping without standard grouping gives level 2; the other three
        ' combinations give level 1. For example, CheckBox2 checked with CheckBox3 unchecked gives
        ' SubtotalLevel = 2.
        If Ckb_bz.Checked = True And Ckb_year.Checked = True Then
            builder.SubtotalLevel = 1 '只有level1中间有小计
        ElseIf Ckb_bz.Checked = True And Ckb_year.Checked = False Then
            builder.SubtotalLevel = 1
        ElseIf Ckb_bz.Checked = False And Ckb_year.Checked = True Then
            builder.SubtotalLevel = 2
        Else
            builder.SubtotalLevel = 1
        End If

        '把交叉表的数据赋值到表1
        OO_00oOO.Tables(e.Form.Name + "_table1").DataSource = builder.BuildDataSource
        OO_00oOO.Tables(e.Form.Name + "_table1").AutoSizeCols(2) '2代表单元格充满可见区域
    End Sub


    ' Name p 的 ValueChanged 事件
    Public Sub AJc9wsdObZh5iXpxL(ByVal e As Foxtable.ControlEventArgs) '【收入明细中，个人输入项目内容名称为关键词对表格明细中项目名称进行筛选】的 ValueChanged 事件

        Dim ntext As String = e.Form.Controls("TextBox1").Text '获取输入框的值
        Dim ntable As Foxtable.Table = OO_00oOO.Tables(e.Form.Name + "_table1") '定义一个Table对象 ntable
        ' An empty box clears the filter and shows every row again.
        If ntext = "" Then
            ntable.Filter = "" '将Table的Filter属性设置为空,相当于清除自定义筛选
        Else
            ' Single quotes are doubled and * wildcards are added on both sides, so "a'b" becomes
            ' '*a''b*' and matches the text anywhere in 项目名称.
            ntext = "'*" + ntext.Replace("'", "''") + "*'"
            ntable.Filter = "项目名称 Like " + ntext + " " '将Table的Filter属性设置为构建的查询字符串，相当于设置了自定义筛选
        End If

    End Sub

    Public Sub ATTLcpbkI1kKAIx7i(ByVal e As Foxtable.ControlKeyPressEventArgs) ' Name p 的 KeyPress 事件
        '限定输入框只能输入数字
        If Char.IsLetter(e.KeyChar) OrElse Char.IsPunctuation(e.KeyChar) OrElse Char.IsSymbol(e.KeyChar) OrElse Char.IsWhiteSpace(e.KeyChar) Then
            e.Cancel = True
        End If

    End Sub


    Public Sub AQAhye2lXB6eY1jWj(ByVal e As Foxtable.FormEventArgs) ' Form 的 Load 事件
        Dim treev1 As Foxtable.WinForm.TreeView = e.Form.Controls("TreeView1")
        ' Builds a tree from jbrxx with groups first and names beneath them, then expands every
        ' node.
        treev1.BuildTree("jbrxx", "分组|姓名", "", "")
        treev1.ExpandAll()
    End Sub

    'zdmoban
    ' 删除模板(tsmbza) 的 ButtonClick 事件
    Public Sub Af1w4YGIgUjjZZx5S(ByVal e As Foxtable.ControlEventArgs) '处理 删除模板 的 ButtonClick 事件
        Dim TB As Foxtable.Table = OO_00oOO.Tables("fsmb1")

        ' Nothing happens when no template is selected.
        If TB.Current Is Nothing Then
        Else
            If MessageBox.Show("确认删除当前模板吗?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' The template row and each of its fsmb2 child rows are unlocked before they are
                ' deleted, children first, then the template itself.
                TB.Current.DataRow.Locked = False
                For Each cdr As DataRow In TB.Current.DataRow.GetChildRows("fsmb2")
                    cdr.Locked = False
                    cdr.Delete()
                Next
                TB.Current.Delete()
            Else
                e.Cancel = True
            End If
        End If
    End Sub

End Module
