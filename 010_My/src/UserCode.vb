' Copies the item code, name, unit and standard of the current row in the double-clicked form's
' table into the current row of a target table chosen by which forms are open, then closes that
' form.
Option Compare Text

Imports Foxtable

Public Module UserCode

    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        If OO_00oOO.Forms("录入").Opened Then
            Dim row2 = OO_00oOO.Tables(e.Form.Name & "_table1").Current
            If row2 IsNot Nothing Then
                Dim row = OO_00oOO.Tables("fssr1.fssr2").Current
                row("项目编码") = row2("项目编码")
                row("项目名称") = row2("项目名称")
                row("单位") = row2("单位")
                row("标准") = row2("标准")
            End If
        End If

        ' This check is separate from the one above, so both target rows are filled when both
        ' kinds of form are open.
        If OO_00oOO.Forms("不存档打印").Opened Or OO_00oOO.Forms("录入_批量").Opened Then
            Dim row2 = OO_00oOO.Tables(e.Form.Name & "_table1").Current
            If row2 IsNot Nothing Then
                Dim row = OO_00oOO.Tables("temp_print").Current
                row("项目编码") = row2("项目编码")
                row("项目名称") = row2("项目名称")
                row("单位") = row2("单位")
                row("标准") = row2("标准")
            End If
        End If

        ' The form closes even when nothing was copied.
        e.Form.Close()
    End Sub
End Module
