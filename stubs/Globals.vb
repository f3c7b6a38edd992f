' Stand-in for the host program's global members: module Foxtable.OO_00oOO (Vars, User, ProjectPath here;
' the other areas add theirs in Partial Module files of their own).
Namespace Foxtable
    Public Enum UserTypeEnum
        Developer = 0
        Administrator = 1
        User = 2
    End Enum

    ''' <summary>The logged-in user; the start's setting FOXTABLE_USERTYPE chooses the type (a plain user by default).</summary>
    Public Class UserInfo
        Public Property Name As String = "user"
        Public Property Type As UserTypeEnum = UserTypeEnum.User
    End Class

    ''' <summary>The project's session variables: Vars("x") and Vars.Var("x").</summary>
    Public Class VarCollection
        Private ReadOnly _vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Default Public Property Item(name As String) As Object
            Get
                Dim v As Object = Nothing
                _vars.TryGetValue(name, v)
                Return v
            End Get
            Set(value As Object)
                _vars(name) = value
            End Set
        End Property
        Public Property Var(name As String) As Object
            Get
                Return Item(name)
            End Get
            Set(value As Object)
                Item(name) = value
            End Set
        End Property
        Public Sub Clear()
            _vars.Clear()
        End Sub
    End Class

    Partial Public Module OO_00oOO
        Public ReadOnly Property Vars As New VarCollection
        Public ReadOnly Property User As New UserInfo
        ''' <summary>The open project's folder, ending with a separator.</summary>
        Public Property ProjectPath As String = ""
    End Module
End Namespace
