' Stand-in for the host's data rows: DataRow (values, IsNull, Locked, RowState, Delete, GetChildRows, Save) and
' DataRowState; C# reaches the default Item through the get_Item/set_Item extensions.
Imports System.Runtime.CompilerServices

Namespace Foxtable
    ''' <summary>Same values as System.Data.DataRowState.</summary>
    Public Enum DataRowState
        Detached = 1
        Unchanged = 2
        Added = 4
        Deleted = 8
        Modified = 16
    End Enum

    Partial Public Class DataRow
        Private Shared ReadOnly _wrappers As New ConditionalWeakTable(Of System.Data.DataRow, DataRow)
        ''' <summary>The row's rowid in the database (0 while not saved).</summary>
        Friend RowId As Long
        Private _locked As Boolean
        ''' <summary>True when Locked changed since the last save.</summary>
        Friend LockDirty As Boolean

        ''' <summary>The one wrapper of a System.Data.DataRow.</summary>
        Public Shared Function Wrap(r As System.Data.DataRow) As DataRow
            If r Is Nothing Then Return Nothing
            Return _wrappers.GetValue(r, Function(x) New DataRow(x))
        End Function

        ''' <summary>DBNull reads as Nothing (VB takes it as "", 0 or False).</summary>
        Friend Shared Function FromDb(v As Object) As Object
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        ''' <summary>Nothing and "" store DBNull (so does a blank in a non-text column).</summary>
        Friend Shared Function ToColumn(c As System.Data.DataColumn, v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If TypeOf v Is String AndAlso If(c.DataType Is GetType(String), CStr(v), CStr(v).Trim()) = "" Then Return DBNull.Value
            Return v
        End Function

        Private Function Version() As System.Data.DataRowVersion
            Return If(BaseRow.RowState = System.Data.DataRowState.Deleted, System.Data.DataRowVersion.Original, System.Data.DataRowVersion.Default)
        End Function

        Public ReadOnly Property DataTable As DataTable
            Get
                Return DataTable.Of(BaseRow.Table)
            End Get
        End Property

        ''' <summary>A column's value; the code may set it on a locked row (the lock stops the user's edits).</summary>
        Default Public Property Item(col As String) As Object
            Get
                Return FromDb(BaseRow(col, Version()))
            End Get
            Set(value As Object)
                SetValue(BaseRow.Table.Columns(col), value, col)
            End Set
        End Property

        Default Public Property Item(index As Integer) As Object
            Get
                Return FromDb(BaseRow(index, Version()))
            End Get
            Set(value As Object)
                SetValue(BaseRow.Table.Columns(index), value, index.ToString())
            End Set
        End Property

        Private Sub SetValue(c As System.Data.DataColumn, value As Object, name As String)
            If c Is Nothing Then Throw New ArgumentException("列不存在: " & name)
            Dim v = ToColumn(c, value)
            If Object.Equals(BaseRow(c), v) Then Return
            BaseRow(c) = v
        End Sub

        Public ReadOnly Property IsNull(col As String) As Boolean
            Get
                Return BaseRow.IsNull(BaseRow.Table.Columns(col), Version())
            End Get
        End Property

        ''' <summary>A locked row refuses the user's edits and deletion; the lock is saved with the row.</summary>
        Public Property Locked As Boolean
            Get
                Return _locked
            End Get
            Set(value As Boolean)
                If value <> _locked Then SetLock(value, True)
            End Set
        End Property

        Friend Sub SetLock(value As Boolean, dirty As Boolean)
            _locked = value
            LockDirty = dirty
        End Sub

        Public ReadOnly Property RowState As DataRowState
            Get
                Return CType(BaseRow.RowState, DataRowState)
            End Get
        End Property

        ''' <summary>Deletes the row (raising DataRowDeleting) unless it is locked or the handler cancels.</summary>
        Public Sub Delete()
            If _locked OrElse BaseRow.RowState = System.Data.DataRowState.Deleted OrElse BaseRow.RowState = System.Data.DataRowState.Detached Then Return
            Dim t = DataTable
            If t IsNot Nothing Then
                Dim e As New DataRowEventArgs(t, Me)
                Host.Fire(t.Name, "DataRowDeleting", e)
                If e.Cancel Then Return
            End If
            ' As the host does, the child rows of the project's relations go with their parent.
            For Each rel As System.Data.DataRelation In BaseRow.Table.ChildRelations
                For Each c In BaseRow.GetChildRows(rel)
                    Wrap(c).Delete()
                Next
            Next
            BaseRow.Delete()
        End Sub

        ''' <summary>Undoes the unsaved changes of the row (an unsaved new row goes away).</summary>
        Public Sub Reject()
            BaseRow.RejectChanges()
        End Sub

        ''' <summary>Writes this row's change to the database.</summary>
        Public Sub Save()
            DataStore.SaveRows(DataTable, New List(Of System.Data.DataRow) From {BaseRow})
        End Sub

        ''' <summary>The child rows through the relation named by the child table (or the relation name).</summary>
        Public Function GetChildRows(relation As String) As List(Of DataRow)
            Dim rel = BaseRow.Table.ChildRelations.Cast(Of System.Data.DataRelation).FirstOrDefault(
                Function(x) String.Equals(x.RelationName, relation, StringComparison.OrdinalIgnoreCase) OrElse
                            String.Equals(x.ChildTable.TableName, relation, StringComparison.OrdinalIgnoreCase))
            If rel Is Nothing Then Throw New ArgumentException("关联不存在: " & relation)
            Return BaseRow.GetChildRows(rel, Version()).Select(Function(r) Wrap(r)).ToList()
        End Function
    End Class

    ''' <summary>C# callers (part 001) read and write the default Item as get_Item/set_Item.</summary>
    Public Module DataRowExtensions
        <Extension>
        Public Function get_Item(r As DataRow, col As String) As Object
            Return r.Item(col)
        End Function
        <Extension>
        Public Sub set_Item(r As DataRow, col As String, value As Object)
            r.Item(col) = value
        End Sub
    End Module
End Namespace
