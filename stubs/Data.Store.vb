' Stand-in for the host's database side: DataStore (connects each data source as an SQLite file, creating it from
' the project's schema, loads tables and relations, saves rows) and SQLCommand (Jet-flavoured SQL run on SQLite).
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

Namespace Foxtable
    Public NotInheritable Class DataStore
        Private Shared ReadOnly _connections As New Dictionary(Of String, SqliteConnection)(StringComparer.OrdinalIgnoreCase)
        Private Shared _default As String
        ''' <summary>The hidden column that keeps a row's Locked state in the database.</summary>
        Private Const LockColumn As String = "_Locked"

        ''' <summary>All project tables, with their relations.</summary>
        Public Shared Property DataSet As System.Data.DataSet

        ''' <summary>Connects the project's data sources, loads its tables and relations, binds the tables' events.</summary>
        Public Shared Sub Open(projectXml As XElement)
            Close()
            DataSet = New System.Data.DataSet("Project")
            For Each ds In projectXml.Elements("DataSource")
                Dim name = ds.@Name
                Dim e As New BeforeConnectOuterDataSourceEventArgs(name, ProjectPath)
                Host.Fire("Project", "BeforeConnectOuterDataSource", e)
                Dim m = Regex.Match(If(e.ConnectionString, ""), "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase)
                Dim file = Xl.LocalPath(If(m.Success, m.Groups(1).Value.Trim(), ProjectPath & "data/" & name & ".mdb"))
                Dim create = Not IO.File.Exists(file)
                If create Then Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)))
                Dim cn As New SqliteConnection("Data Source=" & file)
                cn.Open()
                _connections(name) = cn
                If _default Is Nothing Then _default = name
                If create AndAlso ds.@Schema IsNot Nothing Then
                    Using tx = cn.BeginTransaction(), cmd As New SqliteCommand(IO.File.ReadAllText(Path.Combine(ProjectPath, ds.@Schema)), cn, tx)
                        cmd.ExecuteNonQuery()
                        tx.Commit()
                    End Using
                End If
            Next
            For Each t In projectXml.Elements("Table")
                Dim ft = Load(t.@Name, If(t.@Source, _default))
                DataSet.Tables.Add(ft.BaseTable)
                DataTables.Add(ft)
                For Each ev In t.Elements("Event")
                    Host.Bind(ft.Name, ev.@Name, ev.@Handler)
                Next
            Next
            For Each r In projectXml.Elements("Relation")
                Dim p = DataSet.Tables(r.@Parent), c = DataSet.Tables(r.@Child)
                Dim relName = If(DataSet.Relations.Contains(c.TableName), p.TableName & "." & c.TableName, c.TableName)
                DataSet.Relations.Add(New System.Data.DataRelation(relName, p.Columns(r.@ParentColumn), c.Columns(r.@ChildColumn), False))
            Next
            For Each t In projectXml.Elements("Table")
                For Each c In t.Elements("Column").Where(Function(x) x.@Expression IsNot Nothing)
                    DataSet.Tables(t.@Name).Columns(c.@Name).Expression = c.@Expression
                Next
            Next
        End Sub

        Public Shared Sub Close()
            DataTables.Clear()
            For Each cn In _connections.Values
                cn.Close()
            Next
            _connections.Clear()
            _default = Nothing
            DataSet = Nothing
        End Sub

        ''' <summary>The open connection of a data source ("" = the first one).</summary>
        Public Shared Function Connection(name As String) As SqliteConnection
            If String.IsNullOrEmpty(name) Then name = _default
            Dim cn As SqliteConnection = Nothing
            If name Is Nothing OrElse Not _connections.TryGetValue(name, cn) Then Throw New InvalidOperationException("数据源未连接: " & name)
            Return cn
        End Function

        Friend Shared Function ColumnType(declared As String) As Type
            Dim d = If(declared, "").ToUpperInvariant()
            If d.Contains("BOOL") OrElse d = "BIT" OrElse d = "YESNO" Then Return GetType(Boolean)
            If d.Contains("DATE") OrElse d.Contains("TIME") Then Return GetType(Date)
            If d = "BIGINT" Then Return GetType(Long)
            If d.Contains("INT") Then Return GetType(Integer)
            If d.Contains("REAL") OrElse d.Contains("DOUB") OrElse d.Contains("FLOA") OrElse d.Contains("NUM") OrElse d.Contains("DEC") OrElse d.Contains("MONEY") OrElse d.Contains("CURR") Then Return GetType(Double)
            If d = "" Then Return GetType(Object)
            Return GetType(String)
        End Function

        ''' <summary>A database value as the column's type (dates from 'yyyy-MM-dd' text, booleans from -1/0; a null boolean is False, as Jet's Yes/No).</summary>
        Friend Shared Function FromDb(v As Object, type As Type) As Object
            If (v Is Nothing OrElse TypeOf v Is DBNull) AndAlso type Is GetType(Boolean) Then Return False
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse type Is GetType(Object) OrElse v.GetType() Is type Then Return If(v, DBNull.Value)
            If type Is GetType(Date) AndAlso TypeOf v Is String Then Return Date.Parse(CStr(v), CultureInfo.InvariantCulture)
            If type Is GetType(Boolean) AndAlso Not TypeOf v Is String Then Return Convert.ToDouble(v) <> 0
            Return Convert.ChangeType(v, type, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A value as stored: dates as 'yyyy-MM-dd[ HH:mm:ss]' text, booleans as -1/0.</summary>
        Friend Shared Function ToDb(v As Object) As Object
            If TypeOf v Is Date Then
                Dim d = CDate(v)
                Return d.ToString(If(d.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)
            End If
            If TypeOf v Is Boolean Then Return If(CBool(v), -1, 0)
            Return If(v, DBNull.Value)
        End Function

        Friend Shared Function Raw(rd As SqliteDataReader, i As Integer) As Object
            Try
                Return rd.GetValue(i)
            Catch ex As FormatException
                Return rd.GetString(i)
            End Try
        End Function

        ''' <summary>Loads a database table (its rowids and locks kept with the rows).</summary>
        Private Shared Function Load(name As String, source As String) As DataTable
            Dim cn = Connection(source)
            Dim cols As New List(Of String)
            Dim t As New System.Data.DataTable(name)
            Using cmd As New SqliteCommand("PRAGMA table_info([" & name & "])", cn), rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim cname = CStr(rd("name"))
                    If cname = LockColumn Then Continue While
                    cols.Add(cname)
                    Dim c = t.Columns.Add(cname, ColumnType(CStr(If(TypeOf rd("type") Is DBNull, "", rd("type")))))
                    If c.DataType Is GetType(Boolean) Then c.DefaultValue = False
                    If Convert.ToInt64(rd("pk")) = 1 AndAlso c.DataType Is GetType(Integer) Then c.AutoIncrement = True
                End While
            End Using
            If cols.Count = 0 Then Throw New InvalidOperationException("数据库中没有表: " & name)
            Using cmd As New SqliteCommand("SELECT count(*) FROM pragma_table_info('" & name.Replace("'", "''") & "') WHERE name='" & LockColumn & "'", cn)
                If Convert.ToInt64(cmd.ExecuteScalar()) = 0 Then
                    cmd.CommandText = "ALTER TABLE [" & name & "] ADD COLUMN [" & LockColumn & "] INTEGER DEFAULT 0"
                    cmd.ExecuteNonQuery()
                End If
            End Using
            Dim ft As New DataTable(name, t) With {.SourceName = name, .ConnectionName = source, .Quiet = True}
            t.BeginLoadData()
            Dim sql = "SELECT rowid, [" & LockColumn & "], " & String.Join(", ", cols.Select(Function(c) "[" & c & "]")) & " FROM [" & name & "] ORDER BY rowid"
            Using cmd As New SqliteCommand(sql, cn), rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim r = t.NewRow()
                    For i = 0 To cols.Count - 1
                        r(i) = FromDb(Raw(rd, i + 2), t.Columns(i).DataType)
                    Next
                    t.Rows.Add(r)
                    Dim w = DataRow.Wrap(r)
                    w.RowId = rd.GetInt64(0)
                    w.SetLock(Not TypeOf rd(1) Is DBNull AndAlso Convert.ToInt64(rd(1)) <> 0, False)
                End While
            End Using
            t.EndLoadData()
            t.AcceptChanges()
            For Each c In t.Columns.Cast(Of System.Data.DataColumn).Where(Function(x) x.AutoIncrement)
                c.AutoIncrementSeed = 1 + t.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CLng(r(c))).DefaultIfEmpty(0).Max()
            Next
            ft.Quiet = False
            Return ft
        End Function

        ''' <summary>Writes rows' inserts, updates, deletes and lock changes to the table's database source.</summary>
        Friend Shared Sub SaveRows(t As DataTable, rows As List(Of System.Data.DataRow))
            If t Is Nothing OrElse t.SourceName Is Nothing Then Throw New InvalidOperationException("此表没有数据源,不能保存")
            Dim cn = Connection(t.ConnectionName)
            Dim tb = "[" & t.SourceName & "]"
            Dim cols = t.BaseTable.Columns.Cast(Of System.Data.DataColumn).ToList()
            Dim pk As String = Nothing
            Using cmd As New SqliteCommand("SELECT name FROM pragma_table_info('" & t.SourceName.Replace("'", "''") & "') WHERE pk=1 AND upper(type)='INTEGER'", cn)
                pk = TryCast(cmd.ExecuteScalar(), String)
            End Using
            Dim done As New List(Of System.Data.DataRow)
            Using tx = cn.BeginTransaction()
                For Each r In rows
                    Dim w = DataRow.Wrap(r)
                    Using cmd As New SqliteCommand("", cn, tx)
                        cmd.Parameters.AddWithValue("@id", w.RowId)
                        cmd.Parameters.AddWithValue("@lock", If(w.Locked, -1, 0))
                        Dim sets As New List(Of String)
                        For i = 0 To cols.Count - 1
                            If r.RowState = System.Data.DataRowState.Deleted Then Exit For
                            If r.RowState = System.Data.DataRowState.Added AndAlso r.IsNull(i) Then Continue For
                            cmd.Parameters.AddWithValue("@c" & i, ToDb(r(i)))
                            sets.Add(i.ToString())
                        Next
                        Select Case r.RowState
                            Case System.Data.DataRowState.Deleted
                                If w.RowId = 0 Then Continue For
                                cmd.CommandText = "DELETE FROM " & tb & " WHERE rowid=@id"
                            Case System.Data.DataRowState.Added
                                cmd.CommandText = "INSERT INTO " & tb & " ([" & LockColumn & "]" & String.Concat(sets.Select(Function(i) ", [" & cols(CInt(i)).ColumnName & "]")) &
                                    ") VALUES (@lock" & String.Concat(sets.Select(Function(i) ", @c" & i)) & ")"
                            Case System.Data.DataRowState.Modified
                                cmd.CommandText = "UPDATE " & tb & " SET [" & LockColumn & "]=@lock" & String.Concat(sets.Select(Function(i) ", [" & cols(CInt(i)).ColumnName & "]=@c" & i)) & " WHERE rowid=@id"
                            Case Else
                                If Not w.LockDirty OrElse w.RowId = 0 Then Continue For
                                cmd.CommandText = "UPDATE " & tb & " SET [" & LockColumn & "]=@lock WHERE rowid=@id"
                        End Select
                        cmd.ExecuteNonQuery()
                        If r.RowState = System.Data.DataRowState.Added Then
                            cmd.CommandText = "SELECT last_insert_rowid()"
                            w.RowId = Convert.ToInt64(cmd.ExecuteScalar())
                        End If
                    End Using
                    done.Add(r)
                Next
                tx.Commit()
            End Using
            t.Quiet = True
            Try
                For Each r In done
                    Dim w = DataRow.Wrap(r)
                    If pk IsNot Nothing AndAlso r.RowState = System.Data.DataRowState.Added AndAlso r.Table.Columns.Contains(pk) AndAlso r.IsNull(pk) Then r(pk) = w.RowId
                    w.LockDirty = False
                    r.AcceptChanges()
                Next
            Finally
                t.Quiet = False
            End Try
        End Sub

        ''' <summary>Turns the parts' Jet SQL into SQLite: {t} -> [t], #date# -> 'yyyy-MM-dd', True/False -> -1/0,
        ''' Like '*x?' -> Like '%x_', ? -> @p0, @p1...</summary>
        Public Shared Function TranslateSql(jetSql As String) As String
            Dim s = If(jetSql, ""), sb As New StringBuilder, i = 0, n = 0, lastWord = ""
            While i < s.Length
                Dim ch = s(i)
                If ch = "'"c Then
                    Dim j = i + 1
                    While j < s.Length AndAlso Not (s(j) = "'"c AndAlso Not (j + 1 < s.Length AndAlso s(j + 1) = "'"c))
                        j += If(s(j) = "'"c, 2, 1)
                    End While
                    Dim lit = s.Substring(i, Math.Min(j + 1, s.Length) - i)
                    If lastWord = "LIKE" Then lit = lit.Replace("*"c, "%"c).Replace("?"c, "_"c)
                    sb.Append(lit)
                    i = j + 1
                ElseIf ch = "["c OrElse ch = "{"c Then
                    Dim j = s.IndexOf(If(ch = "["c, "]"c, "}"c), i)
                    If j < 0 Then j = s.Length - 1
                    sb.Append("[").Append(s.Substring(i + 1, j - i - 1)).Append("]")
                    i = j + 1
                ElseIf ch = "#"c AndAlso s.IndexOf("#"c, i + 1) > 0 Then
                    Dim j = s.IndexOf("#"c, i + 1)
                    Dim d As Date
                    Dim text = s.Substring(i + 1, j - i - 1)
                    If Not Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then d = Date.Parse(text, CultureInfo.InvariantCulture)
                    sb.Append("'").Append(ToDb(d)).Append("'")
                    i = j + 1
                ElseIf ch = "?"c Then
                    sb.Append("@p").Append(n)
                    n += 1
                    i += 1
                ElseIf Char.IsLetter(ch) OrElse ch = "_"c Then
                    Dim j = i
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    Dim word = s.Substring(i, j - i)
                    lastWord = word.ToUpperInvariant()
                    sb.Append(If(lastWord = "TRUE", "-1", If(lastWord = "FALSE", "0", word)))
                    i = j
                Else
                    If Not Char.IsWhiteSpace(ch) Then lastWord = ""
                    sb.Append(ch)
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>Parameters of a SQLCommand: Add(name, value); "?" placeholders take them in order.</summary>
    Public Class SQLParameters
        Inherits List(Of KeyValuePair(Of String, Object))
        Public Overloads Sub Add(name As String, value As Object)
            Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub
    End Class

    ''' <summary>A SQL statement (Jet-flavoured, see DataStore.TranslateSql) run on a data source.</summary>
    Public Class SQLCommand
        Public Property ConnectionName As String = ""
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New SQLParameters

        Private Function Build() As SqliteCommand
            Dim text = DataStore.TranslateSql(CommandText)
            Dim cmd As New SqliteCommand(text, DataStore.Connection(ConnectionName))
            For i = 0 To Parameters.Count - 1
                Dim p = Parameters(i)
                Dim name = If(text.Contains("@p" & i), "@p" & i, p.Key)
                cmd.Parameters.AddWithValue(name, DataStore.ToDb(If(p.Value, DBNull.Value)))
            Next
            Return cmd
        End Function

        ''' <summary>The first value of the first row (Nothing when null or no row).</summary>
        Public Function ExecuteScalar() As Object
            Using cmd = Build()
                Return DataRow.FromDb(cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>Runs a query and returns its rows as a DataTable; withRowState keeps the rows Added (unsaved) instead of Unchanged.</summary>
        Public Function ExecuteReader(Optional withRowState As Boolean = False) As DataTable
            Dim t As New System.Data.DataTable("SQLCommand")
            Using cmd = Build(), rd = cmd.ExecuteReader()
                For i = 0 To rd.FieldCount - 1
                    Dim name = rd.GetName(i), k = 1
                    While t.Columns.Contains(name)
                        k += 1
                        name = rd.GetName(i) & k
                    End While
                    t.Columns.Add(name, DataStore.ColumnType(rd.GetDataTypeName(i)))
                Next
                t.BeginLoadData()
                While rd.Read()
                    Dim r = t.NewRow()
                    For i = 0 To rd.FieldCount - 1
                        r(i) = DataStore.FromDb(DataStore.Raw(rd, i), t.Columns(i).DataType)
                    Next
                    t.Rows.Add(r)
                End While
                t.EndLoadData()
            End Using
            If Not withRowState Then t.AcceptChanges()
            Return New DataTable("SQLCommand", t)
        End Function
    End Class
End Namespace
