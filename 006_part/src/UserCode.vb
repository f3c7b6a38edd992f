' Event handlers for a Foxtable table that give the 标准 column a format hint on hover, fill the 单位
' drop-down from jldw, and open a picker form from the 项目编码 cell button. DataColChanged keeps 金额
' equal to 数量 times the number parsed from 标准, but only when the lsconf row keyed jsje allows it.
Option Compare Text
Imports Foxtable
Public Module UserCode

    Public Sub MouseEnterCell(ByVal e As RowColEventArgs)
        If e.Col.Name = "标准" Then
            e.Table.ShowToolTip("此标准格式为纯数字或者数字+空格+字符,如:96 元/人", e.Row, e.Col, -1)
        End If
    End Sub

    Public Sub MouseLeaveCell(ByVal e As RowColEventArgs)
        If e.Col.Name = "标准" Then

            e.Table.HideToolTip()
        End If
    End Sub

    Public Sub PrepareEdit(ByVal e As RowColEventArgs)
        If e.IsFocusCell Then
            If e.Col.Name = "单位" Then
                ' The list is rebuilt each time the focused cell enters edit, so it reflects the
                ' current jldw rows.
                e.Col.ComboList = DataTables("jldw").GetComboListString("计量单位", "", "")
            End If
        End If
    End Sub

    Public Sub CellButtonClick(ByVal e As RowColEventArgs)

        If e.Col.Name = "项目编码" Then
            e.Cancel = True
            Forms("录入_选择项目").Open(Integer.MaxValue, Integer.MaxValue)
        End If
    End Sub

    Public Sub DataColChanged(ByVal e As DataColEventArgs)
        Dim Biaozhun As Double
        Dim configR As DataRow = DataTables("lsconf").Find("f_vkey='jsje'", "", 0)

        If Not configR Is Nothing Then
            ' Under Option Compare Text, "n" also disables the calculation.
            If configR.Item("F_val") = "N" Then Exit Sub
        Else
            ' On first run, a disabled setting row is created and this change is skipped.
            configR = DataTables("lsconf").AddNew(1)
            configR.Item("f_vkey") = "jsje"
            configR.Item("F_val") = "N"
            configR.Item("F_note") = "自动计算非税票据金额"
            Exit Sub
        End If

        Dim tmpstr As String = e.DataRow.Item("标准")


        ' "96 元/人" gives Val("96") = 96, and "98" gives 98 after the digit check; text not
        ' starting with a digit leaves Biaozhun at 0.
        If tmpstr > "" AndAlso Char.IsDigit(tmpstr.Substring(0, 1)) Then
            If tmpstr.Contains(" ") Then
                Biaozhun = Val(tmpstr.Substring(0, tmpstr.IndexOf(" ")))
            Else
                For i As Integer = 0 To tmpstr.Length - 1
                    If Not Char.IsDigit(tmpstr(i)) Then
                        MessageBox.Show("66标准字段格式不正确,正确的格式为:纯数字【如:98】或者以数字开头中间必须带空格【98 元/份】,请重新设置")
                        e.DataRow.Item("标准") = ""
                        Exit Sub
                    End If
                Next
                Biaozhun = tmpstr

            End If
        End If


        ' With 数量 3 and 标准 "96 元/人", 金额 becomes 288.
        If e.DataCol.Name = "数量" OrElse e.DataCol.Name = "标准" Then
            If e.DataRow.IsNull("数量") OrElse e.DataRow.IsNull("标准") Then
                e.DataRow.Item("金额") = Nothing
            Else
                e.DataRow.Item("金额") = e.DataRow.Item("数量") * Biaozhun
            End If
        End If

    End Sub

End Module
