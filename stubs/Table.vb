' Stand-in for the host's grid tables: Table (a DataGridView over a BindingSource over a DataView of a DataTable),
' its child views "parent.child", form tables, Row/Rows/Col/Cols, styles and the grid's events (through Host.Fire).
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports System.Xml.Linq

Namespace Foxtable
    Partial Public Class Table
        Private _data As DataTable
        Private _view As System.Data.DataView
        Private _filter As String = ""
        Private _keyFilter As String
        Private _parent As Table, _parentCol As String, _childCol As String
        Private _source As Table
        Private ReadOnly _views As New List(Of Table)
        Private _grandTotal As Boolean
        Private _tipCell As DataGridViewCell
        Private _lastPos As Integer = -2, _lastRow As System.Data.DataRow, _binding As Boolean
        Private _added As System.Data.DataRow
        Private ReadOnly _colMap As New Dictionary(Of String, Col)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly CheckedRows As New HashSet(Of System.Data.DataRow)

        ''' <summary>Its Position is the table's Position; bound controls and the grid use it.</summary>
        Public Property BindingSource As New BindingSource()

        ''' <summary>source: a table name (own view of its rows), "parent.child" (the child rows of the parent's current
        ''' row; a form table of another name shares that view's rows and position), or Nothing (filled by DataSource).</summary>
        Public Sub New(name As String, source As String)
            _Name = name
            _Grid = New C1.Win.C1FlexGrid.C1FlexGridBase With {.AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .Dock = DockStyle.Fill}
            HookGrid()
            UseBindingSource(BindingSource)
            If String.IsNullOrEmpty(source) Then Return
            If source.Contains(".") AndAlso Not String.Equals(source, name, StringComparison.OrdinalIgnoreCase) Then
                ShowRowsOf(Tables(source))
            ElseIf source.Contains(".") Then
                Dim p = source.Split("."c)
                _parent = Tables(p(0))
                _data = DataTables(p(1))
                Dim rel = _data.BaseTable.ParentRelations.Cast(Of System.Data.DataRelation)().First(
                    Function(r) String.Equals(r.ParentTable.TableName, _parent.DataTable.BaseTable.TableName, StringComparison.OrdinalIgnoreCase))
                _parentCol = rel.ParentColumns(0).ColumnName
                _childCol = rel.ChildColumns(0).ColumnName
                AddHandler _parent.BindingSource.CurrentChanged, AddressOf RefreshKey
                AddHandler _parent.BindingSource.ListChanged, AddressOf RefreshKey
                RefreshKey(Nothing, Nothing)
                Bind(New System.Data.DataView(_data.BaseTable))
            Else
                _data = DataTables(source)
                Bind(New System.Data.DataView(_data.BaseTable))
            End If
        End Sub

        ''' <summary>Shows the rows of another table (with its filter, position and totals) in this grid.</summary>
        Private Sub ShowRowsOf(s As Table)
            _source = s
            UseBindingSource(s.BindingSource)
            s._views.Add(Me)
            AddHandler Grid.Disposed, Sub() s._views.Remove(Me)
        End Sub

        Private Sub UseBindingSource(bs As BindingSource)
            RemoveHandler BindingSource.CurrentChanged, AddressOf Moved
            RemoveHandler BindingSource.PositionChanged, AddressOf Moved
            RemoveHandler BindingSource.ListChanged, AddressOf ListChanged
            BindingSource = bs
            AddHandler bs.CurrentChanged, AddressOf Moved
            AddHandler bs.PositionChanged, AddressOf Moved
            AddHandler bs.ListChanged, AddressOf ListChanged
            Grid.DataSource = bs
        End Sub

        Private Sub ListChanged(sender As Object, e As EventArgs)
            UpdateTotals()
            ' A row the code added while the filter hid it becomes current once its values show it.
            Dim p = If(_added Is Nothing, -1, IndexOf(_added))
            If p < 0 Then Return
            _added = Nothing
            Position = p
        End Sub

        ''' <summary>PositionChanged fires when the position or the row at it changes (not on edits).</summary>
        Private Sub Moved(sender As Object, e As EventArgs)
            Dim p = Position, r = If(p >= 0, RowAt(p), Nothing)
            If (p = _lastPos AndAlso r Is _lastRow) OrElse (p < 0 AndAlso BindingSource.Count > 0) Then Return
            _lastPos = p
            _lastRow = r
            If Not _binding Then Host.Fire(Name, "PositionChanged", New TableEventArgs(Me))
        End Sub

        Private Sub Bind(view As System.Data.DataView)
            _binding = True
            _view = view
            ApplyFilter()
            Grid.EndEdit()
            Dim first = Grid.Columns.GetFirstColumn(DataGridViewElementStates.Visible)
            If Grid.RowCount > 0 AndAlso first IsNot Nothing Then Grid.CurrentCell = Grid(first.Index, 0) ' else Mono keeps the old column
            Grid.CurrentCell = Nothing
            Grid.DataSource = Nothing
            If _source IsNot Nothing Then
                _source = Nothing
                UseBindingSource(New BindingSource With {.DataSource = view})
            Else
                BindingSource.DataSource = view
                Grid.DataSource = BindingSource
            End If
            _binding = False
            _lastPos = Position
            _lastRow = If(_lastPos >= 0, RowAt(_lastPos), Nothing)
        End Sub

        ''' <summary>The table's data: a project table, or what DataSource gave it.</summary>
        Public ReadOnly Property DataTable As DataTable
            Get
                Return If(_source IsNot Nothing, _source.DataTable, _data)
            End Get
        End Property

        ''' <summary>Shows a cross table's result (a Foxtable.DataTable or a System.Data.DataTable).</summary>
        Public Property DataSource As Object
            Get
                Return DataTable
            End Get
            Set(value As Object)
                _data = If(TryCast(value, DataTable), New DataTable(Name, DirectCast(value, System.Data.DataTable)))
                _filter = ""
                _keyFilter = Nothing
                _colMap.Clear()
                Bind(New System.Data.DataView(_data.BaseTable))
            End Set
        End Property

        ''' <summary>An ADO.NET filter over the shown rows ("" shows all).</summary>
        Public Property Filter As String
            Get
                Return If(_source IsNot Nothing, _source.Filter, _filter)
            End Get
            Set(value As String)
                If _source IsNot Nothing Then
                    _source.Filter = value
                Else
                    _filter = If(value, "")
                    ApplyFilter()
                End If
            End Set
        End Property

        Private Sub ApplyFilter()
            If _view Is Nothing Then Return
            Dim f = _filter
            If _keyFilter IsNot Nothing Then f = If(f = "", _keyFilter, "(" & _keyFilter & ") AND (" & f & ")")
            If _view.RowFilter <> f Then _view.RowFilter = f
        End Sub

        Private Sub RefreshKey(sender As Object, e As EventArgs)
            Dim v = ParentKey()
            _keyFilter = If(v Is Nothing, "1=0", "[" & _childCol & "] = " & Literal(v))
            ApplyFilter()
        End Sub

        Private Function ParentKey() As Object
            Dim p = _parent.Current
            If p Is Nothing OrElse p.BaseRow.RowState = System.Data.DataRowState.Deleted OrElse p.BaseRow.IsNull(_parentCol) Then Return Nothing
            Return p.BaseRow(_parentCol)
        End Function

        Private Shared Function Literal(v As Object) As String
            Dim inv = Globalization.CultureInfo.InvariantCulture
            If TypeOf v Is String Then Return "'" & CStr(v).Replace("'", "''") & "'"
            If TypeOf v Is Date Then Return "#" & CDate(v).ToString("MM/dd/yyyy HH:mm:ss", inv) & "#"
            Return Convert.ToString(v, inv)
        End Function

        Friend Function RowAt(i As Integer) As System.Data.DataRow
            Return DirectCast(BindingSource(i), System.Data.DataRowView).Row
        End Function

        Friend Function IndexOf(r As System.Data.DataRow) As Integer
            For i = 0 To BindingSource.Count - 1
                If RowAt(i) Is r Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The user adds a row with the Down key on the last row (or in an empty grid).</summary>
        Public Property AllowAddNew As Boolean

        Public ReadOnly Property Rows As New Rows(Me)

        Public ReadOnly Property Cols As New Cols(Me)

        Friend Function GetCol(name As String) As Col
            Dim c As Col = Nothing
            If Not _colMap.TryGetValue(name, c) Then
                If DataTable Is Nothing OrElse Not DataTable.BaseTable.Columns.Contains(name) Then Throw New ArgumentException("列不存在: " & name)
                c = New Col(Me, DataTable.BaseTable.Columns(name).ColumnName)
                _colMap(name) = c
            End If
            Return c
        End Function

        ''' <summary>The current row (Nothing when the table shows no rows).</summary>
        Public ReadOnly Property Current As Row
            Get
                Dim p = BindingSource.Position
                Return If(p < 0 OrElse p >= BindingSource.Count, Nothing, New Row(Me, RowAt(p)))
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return If(BindingSource.Count = 0, -1, BindingSource.Position)
            End Get
            Set(value As Integer)
                BindingSource.Position = value
            End Set
        End Property

        ''' <summary>Adds count rows (in a child view with the parent's key) and moves to the last one.</summary>
        Public Function AddNew(Optional count As Integer = 1) As Row
            If _source IsNot Nothing Then Return _source.AddNew(count)
            Grid.EndEdit()
            If _parent IsNot Nothing Then RefreshKey(Nothing, Nothing)
            Dim last As DataRow = Nothing
            For i = 1 To count
                Dim key = If(_parent Is Nothing, Nothing, ParentKey())
                last = DataTable.AddNew()
                If key IsNot Nothing Then last(_childCol) = key
            Next
            If last Is Nothing Then Return Nothing
            Dim p = IndexOf(last.BaseRow)
            If p >= 0 Then Position = p
            _added = If(p >= 0, Nothing, last.BaseRow)
            Return New Row(Me, last.BaseRow)
        End Function

        ''' <summary>The index of a row among the shown rows, or -1.</summary>
        Public Function FindRow(r As DataRow) As Integer
            Return If(r Is Nothing, -1, IndexOf(r.BaseRow))
        End Function

        ''' <summary>The first shown row from start on that matches the filter (wrapping to the top if asked), or -1.</summary>
        Public Function FindRow(filter As String, Optional start As Integer = 0, Optional wrap As Boolean = False) As Integer
            Dim hits As New HashSet(Of System.Data.DataRow)(DataTable.BaseTable.Select(filter))
            Dim n = BindingSource.Count
            For k = 0 To n - 1
                Dim i = Math.Max(start, 0) + k
                If i >= n Then
                    If Not wrap Then Exit For
                    i -= n
                End If
                If hits.Contains(RowAt(i)) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The rows whose check box (the form grid's first column) is ticked.</summary>
        Public Function GetCheckedRows() As List(Of Row)
            Return Rows.Where(Function(r) r.Checked).ToList()
        End Function

        ''' <summary>Shows a total line for the columns whose GrandTotal is set (in their headers).</summary>
        Public Property GrandTotal As Boolean
            Get
                Return _grandTotal
            End Get
            Set(value As Boolean)
                _grandTotal = value
                UpdateTotals()
            End Set
        End Property

        Friend Sub UpdateTotals()
            Dim owner = If(_source, Me)
            For Each gc As DataGridViewColumn In Grid.Columns
                Dim c As Col = Nothing
                If gc.DataPropertyName = "" OrElse Not owner._colMap.TryGetValue(gc.DataPropertyName, c) Then Continue For
                gc.HeaderText = gc.DataPropertyName & If(owner._grandTotal AndAlso c.GrandTotal, " [合计 " & Total(gc.DataPropertyName) & "]", "")
            Next
            For Each v In _views.ToList()
                v.UpdateTotals()
            Next
        End Sub

        Private Function Total(col As String) As Decimal
            Dim s As Decimal = 0
            For i = 0 To BindingSource.Count - 1
                Dim v = RowAt(i)(col)
                If TypeOf v Is Boolean Then
                    s += If(CBool(v), 1, 0)
                ElseIf Not TypeOf v Is DBNull AndAlso IsNumeric(v) Then
                    s += Convert.ToDecimal(v)
                End If
            Next
            Return s
        End Function

        ''' <summary>Fits the columns to their contents (mode 2: the columns fill the grid's width).</summary>
        Public Sub AutoSizeCols(Optional mode As Integer = 0)
            If mode = 2 Then
                Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Else
                Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            End If
        End Sub

        ''' <summary>Gives the cell of row/col a tool tip (the grid shows it while the mouse is on the cell) until
        ''' HideToolTip or, when duration &gt; 0, for duration ms.</summary>
        Public Sub ShowToolTip(text As String, r As Row, c As Col, Optional duration As Integer = -1)
            HideToolTip()
            Dim ci = ColumnIndex(c.Name), ri = IndexOf(r.BaseRow)
            If ci < 0 OrElse ri < 0 OrElse ri >= Grid.RowCount Then Return
            _tipCell = Grid(ci, ri)
            _tipCell.ToolTipText = text
            If duration <= 0 Then Return
            Dim cell = _tipCell, tm As New Timer With {.Interval = duration}
            AddHandler tm.Tick, Sub()
                                    tm.Dispose()
                                    If _tipCell Is cell Then HideToolTip()
                                End Sub
            tm.Start()
        End Sub

        Public Sub HideToolTip()
            If _tipCell IsNot Nothing Then _tipCell.ToolTipText = ""
            _tipCell = Nothing
        End Sub

        Private Function ColumnIndex(col As String) As Integer
            For Each gc As DataGridViewColumn In Grid.Columns
                If String.Equals(gc.DataPropertyName, col, StringComparison.OrdinalIgnoreCase) Then Return gc.Index
            Next
            Return -1
        End Function

        Private Function ColAt(i As Integer) As Col
            If i < 0 OrElse i >= Grid.ColumnCount OrElse Grid.Columns(i).DataPropertyName = "" Then Return Nothing
            Return GetCol(Grid.Columns(i).DataPropertyName)
        End Function

        ' ---- The grid's events ----

        Private Sub HookGrid()
            With Grid
                AddHandler .Enter, Sub() Tables.CurrentTable = Me
                AddHandler .CellDoubleClick, Sub(s As Object, e As DataGridViewCellEventArgs) CellEvent("DoubleClick", e.RowIndex, ColAt(e.ColumnIndex))
                AddHandler .CellMouseEnter, Sub(s As Object, e As DataGridViewCellEventArgs) CellEvent("MouseEnterCell", e.RowIndex, ColAt(e.ColumnIndex))
                AddHandler .CellMouseLeave, Sub(s As Object, e As DataGridViewCellEventArgs) CellEvent("MouseLeaveCell", e.RowIndex, ColAt(e.ColumnIndex))
                AddHandler .CellBeginEdit, AddressOf OnBeginEdit
                AddHandler .EditingControlShowing, AddressOf OnEditingControl
                AddHandler .CellFormatting, AddressOf OnFormatting
                AddHandler .CellPainting, AddressOf OnPainting
                AddHandler .CellMouseClick, AddressOf OnCellClick
                AddHandler .DataBindingComplete, Sub() HideInternalColumns()
                AddHandler .KeyDown, Sub(s As Object, e As KeyEventArgs) If e.KeyCode = Keys.F4 AndAlso .CurrentCell IsNot Nothing Then CellButton(.CurrentCell.RowIndex, .CurrentCell.ColumnIndex)
                AddHandler .KeyDown, Sub(s As Object, e As KeyEventArgs)
                                         If e.KeyCode <> Keys.Down OrElse Not AllowAddNew OrElse Position <> BindingSource.Count - 1 Then Return
                                         AddNew()
                                         e.Handled = True
                                     End Sub
                AddHandler .DataError, Sub(s As Object, e As DataGridViewDataErrorEventArgs)
                                           e.ThrowException = False
                                           MessageBox.Show(e.Exception.Message, Name)
                                       End Sub
            End With
        End Sub

        ''' <summary>Columns the host keeps for itself (_Identifier, _Locked) are not shown.</summary>
        Private Sub HideInternalColumns()
            For Each gc As DataGridViewColumn In Grid.Columns
                If gc.DataPropertyName.StartsWith("_") Then gc.Visible = False
            Next
            UpdateTotals()
            SyncChecks()
        End Sub

        ''' <summary>Fires a table event under the table's name, else under the name of the view it shows.</summary>
        Private Sub FireGrid(eventName As String, e As Object)
            If Not Host.Fire(Name, eventName, e) AndAlso _source IsNot Nothing Then Host.Fire(_source.Name, eventName, e)
        End Sub

        Private Function IsBound(eventName As String) As Boolean
            Return Host.IsBound(Name, eventName) OrElse (_source IsNot Nothing AndAlso Host.IsBound(_source.Name, eventName))
        End Function

        Private Function CellEvent(eventName As String, r As Integer, c As Col) As RowColEventArgs
            If c Is Nothing OrElse r < 0 OrElse r >= BindingSource.Count Then Return Nothing
            Dim row As New Row(Me, RowAt(r))
            Dim e = If(eventName = "DrawCell", New DrawCellEventArgs(Me, row, c), New RowColEventArgs(Me, row, c))
            e.IsFocusCell = (r = Position)
            FireGrid(eventName, e)
            Return e
        End Function

        ''' <summary>Raises a cell event (DoubleClick, MouseEnterCell, PrepareEdit, CellButtonClick, DrawCell...) on
        ''' the current row's cell of column col, as the grid does; returns its arguments (DrawCellEventArgs for DrawCell).</summary>
        Public Function RaiseCellEvent(eventName As String, col As String) As Object
            Return CellEvent(eventName, Position, GetCol(col))
        End Function

        Private Sub OnBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim c = ColAt(e.ColumnIndex)
            If c Is Nothing Then Return
            If DataRow.Wrap(RowAt(e.RowIndex)).Locked Then
                e.Cancel = True
                Return
            End If
            Dim a = CellEvent("PrepareEdit", e.RowIndex, c)
            If a IsNot Nothing AndAlso a.Cancel Then e.Cancel = True
        End Sub

        ''' <summary>A column's ComboList (set by PrepareEdit) becomes the edit box's list of suggestions.</summary>
        Private Sub OnEditingControl(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            Dim tb = TryCast(e.Control, TextBox), c = ColAt(Grid.CurrentCell.ColumnIndex)
            If tb Is Nothing OrElse c Is Nothing Then Return
            If String.IsNullOrEmpty(c.ComboList) Then
                tb.AutoCompleteMode = AutoCompleteMode.None
            Else
                Dim list As New AutoCompleteStringCollection()
                list.AddRange(c.ComboList.Split("|"c))
                tb.AutoCompleteCustomSource = list
                tb.AutoCompleteSource = AutoCompleteSource.CustomSource
                tb.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            End If
        End Sub

        ''' <summary>DrawCell chooses a style of project.xml (&lt;Style Name BackColor ForeColor&gt;); </summary>
        Private Sub OnFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.RowIndex >= BindingSource.Count Then Return
            If Not IsBound("DrawCell") Then Return
            Dim a = DirectCast(CellEvent("DrawCell", e.RowIndex, ColAt(e.ColumnIndex)), DrawCellEventArgs)
            If a Is Nothing OrElse String.IsNullOrEmpty(a.Style) OrElse Host.ProjectXml Is Nothing Then Return
            Dim st = Host.ProjectXml.Elements("Style").FirstOrDefault(Function(x) x.@Name = a.Style)
            If st Is Nothing Then Return
            If st.@BackColor <> "" Then e.CellStyle.BackColor = Color.FromName(st.@BackColor)
            If st.@ForeColor <> "" Then e.CellStyle.ForeColor = Color.FromName(st.@ForeColor)
        End Sub

        ''' <summary>With CellButtonClick bound, the current cell shows a "..." button.</summary>
        Private Sub OnPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse Grid.CurrentCell Is Nothing OrElse Grid.CurrentCell.RowIndex <> e.RowIndex OrElse
               Grid.CurrentCell.ColumnIndex <> e.ColumnIndex OrElse ColAt(e.ColumnIndex) Is Nothing OrElse Not IsBound("CellButtonClick") Then Return
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Dim b As New Rectangle(e.CellBounds.Right - 18, e.CellBounds.Top + 1, 17, e.CellBounds.Height - 2)
            ControlPaint.DrawButton(e.Graphics, b, ButtonState.Normal)
            TextRenderer.DrawText(e.Graphics, "...", Grid.Font, b, Color.Black)
            e.Handled = True
        End Sub

        Private Sub OnCellClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If e.Button = MouseButtons.Right Then
                Position = e.RowIndex
                ShowContextMenu(Grid.PointToClient(Control.MousePosition))
            ElseIf Grid.Columns(e.ColumnIndex).Name = "_check" Then
                Dim r As New Row(Me, RowAt(e.RowIndex))
                r.Checked = Not r.Checked
            ElseIf e.X >= Grid.Columns(e.ColumnIndex).Width - 18 AndAlso IsBound("CellButtonClick") Then
                CellButton(e.RowIndex, e.ColumnIndex)
            End If
        End Sub

        Private Sub CellButton(r As Integer, c As Integer)
            Dim a = CellEvent("CellButtonClick", r, ColAt(c))
            If a IsNot Nothing AndAlso Not a.Cancel Then Grid.BeginEdit(True)
        End Sub

        ''' <summary>Raises BeforeShowContextMenu and shows the menu it chose (if any) at a point of the grid.</summary>
        Public Function ShowContextMenu(at As Point) As ContextMenuStrip
            Dim e As New BeforeShowContextMenuEventArgs(Me)
            FireGrid("BeforeShowContextMenu", e)
            If e.ContextMenu IsNot Nothing AndAlso Grid.Visible Then e.ContextMenu.Show(Grid, at)
            Return e.ContextMenu
        End Function

        ''' <summary>The check-box column shows Row.Checked.</summary>
        Friend Sub SyncChecks()
            If Not Grid.Columns.Contains("_check") Then Return
            For i = 0 To Math.Min(Grid.RowCount, BindingSource.Count) - 1
                Grid("_check", i).Value = CheckedRows.Contains(RowAt(i))
            Next
        End Sub

        ''' <summary>Form tables get a check-box column for GetCheckedRows.</summary>
        Friend Sub AddCheckColumn()
            Grid.Columns.Insert(0, New DataGridViewCheckBoxColumn With {.Name = "_check", .HeaderText = "", .Width = 24, .ReadOnly = True})
        End Sub
    End Class

    ''' <summary>A shown row of a Table.</summary>
    Public Class Row
        Private ReadOnly _table As Table
        Friend ReadOnly BaseRow As System.Data.DataRow

        Friend Sub New(t As Table, r As System.Data.DataRow)
            _table = t
            BaseRow = r
        End Sub

        Public ReadOnly Property DataRow As DataRow
            Get
                Return Foxtable.DataRow.Wrap(BaseRow)
            End Get
        End Property

        Default Public Property Item(col As String) As Object
            Get
                Return DataRow(col)
            End Get
            Set(value As Object)
                DataRow(col) = value
            End Set
        End Property

        Public ReadOnly Property IsNull(col As String) As Boolean
            Get
                Return DataRow.IsNull(col)
            End Get
        End Property

        Public Property Locked As Boolean
            Get
                Return DataRow.Locked
            End Get
            Set(value As Boolean)
                DataRow.Locked = value
            End Set
        End Property

        Public Sub Delete()
            DataRow.Delete()
        End Sub

        Public Sub Reject()
            DataRow.Reject()
        End Sub

        Public Sub Save()
            DataRow.Save()
        End Sub

        ''' <summary>The row's tick in the form grid's check-box column.</summary>
        Public Property Checked As Boolean
            Get
                Return _table.CheckedRows.Contains(BaseRow)
            End Get
            Set(value As Boolean)
                If value Then _table.CheckedRows.Add(BaseRow) Else _table.CheckedRows.Remove(BaseRow)
                _table.SyncChecks()
            End Set
        End Property
    End Class

    ''' <summary>The shown rows of a Table (a snapshot is enumerated, so rows may change meanwhile).</summary>
    Public Class Rows
        Implements IEnumerable(Of Row)
        Private ReadOnly _table As Table

        Friend Sub New(t As Table)
            _table = t
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _table.BindingSource.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_table, _table.RowAt(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A column of a Table: its edit list and its grand total.</summary>
    Public Class Col
        Private ReadOnly _table As Table
        Private _total As Boolean
        Public ReadOnly Property Name As String
        ''' <summary>"a|b|c": the values offered while the cell is edited.</summary>
        Public Property ComboList As String

        Friend Sub New(t As Table, name As String)
            _table = t
            Me.Name = name
        End Sub

        Public Property GrandTotal As Boolean
            Get
                Return _total
            End Get
            Set(value As Boolean)
                _total = value
                _table.UpdateTotals()
            End Set
        End Property
    End Class

    Public Class Cols
        Private ReadOnly _table As Table

        Friend Sub New(t As Table)
            _table = t
        End Sub

        Default Public ReadOnly Property Item(name As String) As Col
            Get
                Return _table.GetCol(name)
            End Get
        End Property
    End Class

    ''' <summary>The tables of the open project and of its open forms: Tables("fssr1"), Tables("fssr1.fssr2").</summary>
    Public Class TableCollection
        Private ReadOnly _tables As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Private _main As Table, _switching As Boolean
        ''' <summary>The table whose grid last had the focus.</summary>
        Friend CurrentTable As Table

        Default Public ReadOnly Property Item(name As String) As Table
            Get
                Dim t As Table = Nothing
                If _tables.TryGetValue(name, t) Then Return t
                Throw New ArgumentException("表不存在: " & name)
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return _tables.ContainsKey(name)
        End Function

        ''' <summary>A Table for every &lt;Table&gt; of project.xml and every "parent.child" of its &lt;Relation&gt;s
        ''' (their events are bound by DataStore.Open and Host.OpenProject).</summary>
        Public Sub LoadProject()
            _tables.Clear()
            _main = Nothing
            CurrentTable = Nothing
            Dim x = Host.ProjectXml
            For Each t In x.Elements("Table")
                _tables(t.@Name) = New Table(t.@Name, t.@Name)
                If _main Is Nothing AndAlso String.Equals(t.@Main, "true", StringComparison.OrdinalIgnoreCase) Then _main = _tables(t.@Name)
            Next
            For Each r In x.Elements("Relation")
                Dim n = r.@Parent & "." & r.@Child
                If Contains(r.@Parent) AndAlso Not Contains(n) Then _tables(n) = New Table(n, n)
            Next
        End Sub

        ''' <summary>A table of a form (Source: a table, a child view, or empty for one filled later by DataSource).</summary>
        Public Function CreateFormTable(name As String, source As String, form As WinForm.Form) As Table
            Dim t As New Table(name, source) With {.Form = form}
            t.AddCheckColumn()
            _tables(name) = t
            Return t
        End Function

        Public Sub Remove(name As String)
            If CurrentTable IsNot Nothing AndAlso String.Equals(CurrentTable.Name, name, StringComparison.OrdinalIgnoreCase) Then CurrentTable = Nothing
            _tables.Remove(name)
        End Sub

        Friend Property Main As Table
            Get
                Return _main
            End Get
            Set(value As Table)
                If value Is _main OrElse _switching Then Return
                _switching = True
                Try
                    Host.Fire("Project", "MainTableChanging", New MaintableChangingEventArgs())
                    _main = value
                    MainWindow.ShowPage(value)
                    Host.Fire("Project", "MainTableChanged", EventArgs.Empty)
                Finally
                    _switching = False
                End Try
            End Set
        End Property
    End Class

    Public Class TableEventArgs
        Inherits EventArgs
        Public ReadOnly Property Table As Table
        Public Sub New(t As Table)
            Table = t
        End Sub
    End Class

    ''' <summary>A cell event of a table's grid.</summary>
    Public Class RowColEventArgs
        Inherits TableEventArgs
        Public ReadOnly Property Row As Row
        Public ReadOnly Property Col As Col
        Public Property Cancel As Boolean
        ''' <summary>True for the cell of the current row.</summary>
        Public Property IsFocusCell As Boolean
        Public Sub New(t As Table, r As Row, c As Col)
            MyBase.New(t)
            Row = r
            Col = c
        End Sub
        Public ReadOnly Property Form As WinForm.Form
            Get
                Return Table.Form
            End Get
        End Property
    End Class

    Public Class DrawCellEventArgs
        Inherits RowColEventArgs
        ''' <summary>The name of a project style to draw the cell with.</summary>
        Public Property Style As String
        Public Sub New(t As Table, r As Row, c As Col)
            MyBase.New(t, r, c)
        End Sub
    End Class

    Public Class BeforeShowContextMenuEventArgs
        Inherits TableEventArgs
        ''' <summary>The menu to show (Nothing: none).</summary>
        Public Property ContextMenu As ContextMenuStrip
        Public Sub New(t As Table)
            MyBase.New(t)
        End Sub
    End Class

    ''' <summary>Arguments of the project event MainTableChanging (raised before the switch: MainTable is still the table left).</summary>
    Public Class MaintableChangingEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>C# callers (part 001) reach Row's default Item as get_Item/set_Item.</summary>
    Public Module RowExtensions
        <Extension>
        Public Function get_Item(r As Row, col As String) As Object
            Return r(col)
        End Function

        <Extension>
        Public Sub set_Item(r As Row, col As String, value As Object)
            r(col) = value
        End Sub
    End Module

    Partial Public Module OO_00oOO
        Public ReadOnly Property Tables As New TableCollection

        ''' <summary>The table the main window shows; setting it raises Project MainTableChanging/MainTableChanged.</summary>
        Public Property MainTable As Table
            Get
                Return Tables.Main
            End Get
            Set(value As Table)
                Tables.Main = value
            End Set
        End Property

        ''' <summary>The table whose grid last had the focus, else MainTable.</summary>
        Public ReadOnly Property CurrentTable As Table
            Get
                Return If(Tables.CurrentTable, MainTable)
            End Get
        End Property
    End Module
End Namespace
