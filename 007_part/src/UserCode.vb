' Copies the grouping fields and a payer label from the double-clicked form table's current row
' into fssr1's current row, then closes the form.
Option Compare Text
Imports Foxtable
Public Module UserCode
	Public Sub DoubleClick(ByVal e As RowColEventArgs)
		Dim R As Row = Tables(e.Form.Name & "_table1").Current
		' With no current row, nothing is copied and the form stays open.
		If R Is Nothing Then Exit Sub
		Dim Fenzu1 As String = R("分组一")
		Dim Fenzu2 As String = R("分组二")
		Dim jkr As String = R("缴款人")
		' A payer "A" with groups "X" and "Y" becomes "A(X-Y)".
		jkr = jkr & "(" & Fenzu1 & "-" & Fenzu2 & ")"
		Dim rr As Row = Tables("fssr1").Current
		rr("分组一") = Fenzu1
		rr("分组二") = Fenzu2
		rr("交款人") = jkr
		e.Form.Close()
	End Sub
End Module
