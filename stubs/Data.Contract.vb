' Stand-in for the host's data layer (owner: the data area). Contract members that the other areas use.
Namespace Foxtable
    Partial Public Class DataTable
        ''' <summary>The System.Data.DataTable that holds the rows.</summary>
        Public ReadOnly Property BaseTable As System.Data.DataTable
        Public ReadOnly Property Name As String
        Public Sub New(name As String, base As System.Data.DataTable)
            Me.Name = name
            BaseTable = base
        End Sub
    End Class

    Partial Public Class DataRow
        Public ReadOnly Property BaseRow As System.Data.DataRow
        Public Sub New(row As System.Data.DataRow)
            BaseRow = row
        End Sub
    End Class

    ''' <summary>A table shown in a grid: a project table ("fssr1"), a child view ("fssr1.fssr2") or a form's table.</summary>
    Partial Public Class Table
        Public ReadOnly Property Name As String
        ''' <summary>The grid that shows the table; the forms area puts it on a form.</summary>
        Public ReadOnly Property Grid As System.Windows.Forms.DataGridView
        ''' <summary>The form the table sits on (Nothing for the main tables).</summary>
        Public Property Form As Foxtable.WinForm.Form
    End Class

    Partial Public Module OO_00oOO
    End Module
End Namespace
