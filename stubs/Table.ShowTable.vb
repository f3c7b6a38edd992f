' Stand-in for the form designer's grid binding: a form grid that shows a project table itself,
' <Table Name="f_Table1" ShowTable="pjlyjl"/>, as a form embedding a main table does: its rows, filter and position
' are those of Tables("pjlyjl"), so a row chosen in the form is the Current the handlers read (and child views such as
' pjlyjl.pjrk follow it).
Namespace Foxtable
    Partial Public Class Table
        Public WriteOnly Property ShowTable As String
            Set(value As String)
                ShowRowsOf(Tables(value))
            End Set
        End Property
    End Class
End Namespace
