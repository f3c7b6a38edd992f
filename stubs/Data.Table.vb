' Stand-in for the host's data tables: DataTables (the collection), DataTable (filters, Compute, AddNew, Save...),
' DataCol, and the data events they raise (DataRowAdding/Added, DataColChanging/Changed, DataRowDeleting).
Imports System.Runtime.CompilerServices

Namespace Foxtable
    Public Class DataTableCollection
        Implements IEnumerable(Of DataTable)
        Private ReadOnly _tables As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(name As String) As DataTable
            Get
                Dim t As DataTable = Nothing
                If Not _tables.TryGetValue(name, t) Then Throw New ArgumentException("数据表不存在: " & name)
                Return t
            End Get
        End Property

        ''' <summary>Writes the changes of every project table to the database.</summary>
        Public Sub Save()
            For Each t In _tables.Values
                If t.SourceName IsNot Nothing Then t.Save()
            Next
        End Sub

        Friend Sub Add(t As DataTable)
            _tables(t.Name) = t
        End Sub

        Friend Sub Clear()
            _tables.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DataTable) Implements IEnumerable(Of DataTable).GetEnumerator
            Return _tables.Values.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Partial Public Class DataTable
        Private Shared ReadOnly _byBase As New ConditionalWeakTable(Of System.Data.DataTable, DataTable)
        ''' <summary>The database table that Save writes to (Nothing for a query's result).</summary>
        Public Property SourceName As String
        ''' <summary>The data source (connection) name of SourceName.</summary>
        Public Property ConnectionName As String
        ''' <summary>True while rows are loaded or saved: no data events then.</summary>
        Friend Quiet As Boolean
        Private _adding As System.Data.DataRow
        Private _old As Object
        Private _redraw As Integer

        ''' <summary>The wrapper of a System.Data.DataTable (Nothing when it has none).</summary>
        Public Shared Function [Of](base As System.Data.DataTable) As DataTable
            Dim t As DataTable = Nothing
            If base IsNot Nothing Then _byBase.TryGetValue(base, t)
            Return t
        End Function

        ''' <summary>The first wrapper of a base table owns its events (wrap a project table again and it stays silent).</summary>
        Private Sub Hook()
            Dim owner As DataTable = Nothing
            If _byBase.TryGetValue(BaseTable, owner) Then Return
            _byBase.Add(BaseTable, Me)
            AddHandler BaseTable.TableNewRow, AddressOf OnNewRow
            AddHandler BaseTable.RowChanged, AddressOf OnRowChanged
            AddHandler BaseTable.ColumnChanging, AddressOf OnColumnChanging
            AddHandler BaseTable.ColumnChanged, AddressOf OnColumnChanged
        End Sub

        Private Sub OnNewRow(sender As Object, e As System.Data.DataTableNewRowEventArgs)
            If Quiet Then Return
            _adding = e.Row
            Try
                Host.Fire(Name, "DataRowAdding", New DataRowEventArgs(Me, DataRow.Wrap(e.Row)))
            Finally
                _adding = Nothing
            End Try
        End Sub

        Private Sub OnRowChanged(sender As Object, e As System.Data.DataRowChangeEventArgs)
            If Not Quiet AndAlso e.Action = System.Data.DataRowAction.Add Then
                Host.Fire(Name, "DataRowAdded", New DataRowEventArgs(Me, DataRow.Wrap(e.Row)))
            End If
        End Sub

        Private Sub OnColumnChanging(sender As Object, e As System.Data.DataColumnChangeEventArgs)
            If Quiet OrElse e.Row Is _adding Then Return
            _old = DataRow.FromDb(e.Row(e.Column))
            Host.Fire(Name, "DataColChanging", New DataColEventArgs(Me, DataRow.Wrap(e.Row), New DataCol(e.Column), _old))
        End Sub

        Private Sub OnColumnChanged(sender As Object, e As System.Data.DataColumnChangeEventArgs)
            If Quiet OrElse e.Row Is _adding Then Return
            Host.Fire(Name, "DataColChanged", New DataColEventArgs(Me, DataRow.Wrap(e.Row), New DataCol(e.Column), _old))
        End Sub

        ''' <summary>The rows that are not deleted, in table order.</summary>
        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return Wrap(BaseTable.Select("", "", System.Data.DataViewRowState.CurrentRows))
            End Get
        End Property

        Private Shared Function Wrap(rows As IEnumerable(Of System.Data.DataRow)) As List(Of DataRow)
            Return rows.Select(Function(r) DataRow.Wrap(r)).ToList()
        End Function

        ''' <summary>The index-th row (in sort order) that matches the ADO.NET filter, or Nothing.</summary>
        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim rows = BaseTable.Select(filter, sort)
            Return If(index >= 0 AndAlso index < rows.Length, DataRow.Wrap(rows(index)), Nothing)
        End Function

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Return Wrap(BaseTable.Select(filter, sort))
        End Function

        ''' <summary>An ADO.NET aggregate over the rows that match the filter; Nothing when there is no value.</summary>
        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Return DataRow.FromDb(BaseTable.Compute(expression, If(filter, "")))
        End Function

        ''' <summary>The aggregate computed by the database over the saved rows.</summary>
        Public Function SQLCompute(expression As String, Optional filter As String = "") As Object
            Dim cmd As New SQLCommand With {.ConnectionName = ConnectionName}
            cmd.CommandText = "select " & expression & " from {" & SourceName & "}" & If(String.IsNullOrEmpty(filter), "", " where " & filter)
            Return cmd.ExecuteScalar()
        End Function

        ''' <summary>The distinct non-empty values of a column, ordered by sort (by the column when empty).</summary>
        Public Function GetValues(col As String, Optional filter As String = "", Optional sort As String = "") As List(Of String)
            Dim c = BaseTable.Columns(col)
            If c Is Nothing Then Throw New ArgumentException("列不存在: " & col)
            Dim list As New List(Of String)
            For Each r In BaseTable.Select(filter, If(String.IsNullOrEmpty(sort), "[" & c.ColumnName & "]", sort))
                Dim s = If(r.IsNull(c), "", r(c).ToString())
                If s <> "" AndAlso Not list.Contains(s) Then list.Add(s)
            Next
            Return list
        End Function

        Public Function GetComboListString(col As String, Optional filter As String = "", Optional sort As String = "") As String
            Return String.Join("|", GetValues(col, filter, sort))
        End Function

        ''' <summary>Adds count rows (each raises DataRowAdding, then DataRowAdded); returns the last one.</summary>
        Public Function AddNew(Optional count As Integer = 1) As DataRow
            Dim last As DataRow = Nothing
            For i = 1 To count
                Dim r = BaseTable.NewRow()
                BaseTable.Rows.Add(r)
                last = DataRow.Wrap(r)
            Next
            Return last
        End Function

        ''' <summary>Deletes the unlocked rows that match the filter ("" = all).</summary>
        Public Sub DeleteFor(filter As String)
            For Each r In BaseTable.Select(filter)
                DataRow.Wrap(r).Delete()
            Next
        End Sub

        ''' <summary>Sets a column on every row that matches the filter, locked rows included.</summary>
        Public Sub ReplaceFor(col As String, value As Object, Optional filter As String = "")
            Dim c = BaseTable.Columns(col)
            For Each r In BaseTable.Select(filter)
                r(c) = DataRow.ToColumn(c, value)
            Next
        End Sub

        Public Function HasChanges() As Boolean
            Return BaseTable.Rows.Cast(Of System.Data.DataRow).Any(Function(r) r.RowState <> System.Data.DataRowState.Unchanged OrElse DataRow.Wrap(r).LockDirty)
        End Function

        ''' <summary>Writes added, changed and deleted rows (and lock changes) to the database.</summary>
        Public Sub Save()
            DataStore.SaveRows(Me, BaseTable.Rows.Cast(Of System.Data.DataRow).ToList())
        End Sub

        ''' <summary>Suspends change notifications and index upkeep (so views don't redraw) until ResumeRedraw.</summary>
        Public Sub StopRedraw()
            _redraw += 1
            If _redraw = 1 Then BaseTable.BeginLoadData()
        End Sub

        Public Sub ResumeRedraw()
            If _redraw = 0 Then Return
            _redraw -= 1
            If _redraw = 0 Then BaseTable.EndLoadData()
        End Sub
    End Class

    ''' <summary>A column of a DataTable.</summary>
    Public Class DataCol
        Public ReadOnly Property BaseColumn As System.Data.DataColumn
        Public Sub New(c As System.Data.DataColumn)
            BaseColumn = c
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return BaseColumn.ColumnName
            End Get
        End Property
    End Class

    Public Class DataRowEventArgs
        Inherits EventArgs
        Public ReadOnly Property DataTable As DataTable
        Public ReadOnly Property DataRow As DataRow
        ''' <summary>DataRowDeleting: True keeps the row.</summary>
        Public Property Cancel As Boolean
        Public Sub New(t As DataTable, r As DataRow)
            DataTable = t
            DataRow = r
        End Sub
    End Class

    Public Class DataColEventArgs
        Inherits DataRowEventArgs
        Public ReadOnly Property DataCol As DataCol
        Public ReadOnly Property OldValue As Object
        Public Sub New(t As DataTable, r As DataRow, c As DataCol, oldValue As Object)
            MyBase.New(t, r)
            DataCol = c
            Me.OldValue = oldValue
        End Sub
    End Class

    Public Class BeforeConnectOuterDataSourceEventArgs
        Inherits EventArgs
        Public ReadOnly Property Name As String
        Public ReadOnly Property ProjectPath As String
        Public Property ConnectionString As String
        Public Sub New(name As String, projectPath As String)
            Me.Name = name
            Me.ProjectPath = projectPath
        End Sub
    End Class

    Public Class BeforeCloseProjectEventArgs
        Inherits EventArgs
    End Class
End Namespace
