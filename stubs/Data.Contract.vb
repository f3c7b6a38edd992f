' Stand-in for the host's data layer. Contract members that the other areas use.
Namespace Foxtable
    Partial Public Class DataTable
        ''' <summary>The System.Data.DataTable that holds the rows.</summary>
        Public ReadOnly Property BaseTable As System.Data.DataTable
        Public ReadOnly Property Name As String
        ''' <summary>Wraps any System.Data.DataTable; its data events fire under this name.</summary>
        Public Sub New(name As String, base As System.Data.DataTable)
            Me.Name = name
            BaseTable = base
            Hook()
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
        ''' <summary>The project's tables: DataTables("fssr1").</summary>
        Public ReadOnly Property DataTables As New DataTableCollection
    End Module
End Namespace
