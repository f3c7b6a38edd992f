' Stand-in for the host's forms (owner: the forms area). Contract members that the other areas use.
Namespace Foxtable.WinForm
    Partial Public Class Form
        Public Property Name As String
    End Class
End Namespace
