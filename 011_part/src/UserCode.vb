' Keeps the zjwl1 table's current row in step with the row selected in another table by matching
' their 内码 values, and opens the wl_联查 form on double-click.
Option Compare Text

Imports Foxtable

Module UserCode

    ''' <summary>
    ''' 行变更后发生
    ''' </summary>
    Public Sub PositionChanged(ByVal e As TableEventArgs)
        If e.Table.Rows.Count > 0 Then
            Dim dr As DataRow
            ' Apostrophes in the 内码 value are doubled so the value stays inside the quoted filter
            ' literal.
            dr = DataTables("zjwl1").Find("[内码] = '" & Replace(e.Table.Current("内码") & "", "'", "''") & "'", "", 0)
            If Not dr Is Nothing Then
                Dim rowindex As Integer = Tables("zjwl1").FindRow(dr)
                If rowindex >= 0 Then
                    Tables("zjwl1").Position = rowindex
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 双击后发生
    ''' </summary>
    Public Sub DoubleClick(ByVal e As RowColEventArgs)
        Forms("wl_联查").Open(Integer.MaxValue, Integer.MaxValue)
    End Sub

End Module
