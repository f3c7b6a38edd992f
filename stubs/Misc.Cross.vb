' Stand-in for the host's cross-table builders: CrossTableBuilder (over a project table) and SQLCrossTableBuilder (over
' a Jet-flavoured SQL query run through SQLCommand) compute the cross table from the rows into a new DataTable.
Imports System.Globalization

Namespace Foxtable
    Public Enum DateGroupEnum
        None = 0
        Year = 1
        Month = 2
    End Enum

    Public Class GroupDef
        Public Property Name As String
        Public Property Caption As String
        Public Property DateGroup As DateGroupEnum
    End Class

    ''' <summary>Row groups (HGroups) or column groups (VGroups), outermost first.</summary>
    Public Class GroupDefs
        Inherits List(Of GroupDef)
        Public Sub AddDef(name As String, dateGroup As DateGroupEnum, Optional caption As String = Nothing)
            Add(New GroupDef With {.Name = name, .Caption = If(caption, name), .DateGroup = dateGroup})
        End Sub
        ''' <summary>A date column already grouped by year is grouped by month when added again.</summary>
        Public Sub AddDef(name As String, Optional caption As String = Nothing)
            Dim byYear = Exists(Function(g) g.Name = name AndAlso g.DateGroup = DateGroupEnum.Year)
            AddDef(name, If(byYear, DateGroupEnum.Month, DateGroupEnum.None), caption)
        End Sub
    End Class

    Public Class TotalDef
        Public Property Name As String
        Public Property Caption As String
        ''' <summary>True: counts the rows instead of summing the column.</summary>
        Public Property Count As Boolean
    End Class

    Public Class TotalDefs
        Inherits List(Of TotalDef)
        Public Sub AddDef(name As String, Optional caption As String = Nothing, Optional count As Boolean = False)
            Add(New TotalDef With {.Name = name, .Caption = If(caption, name), .Count = count})
        End Sub
    End Class

    ''' <summary>Rows: one per row-group value (with subtotal rows and a 总计 row); columns: the row groups, then one per
    ''' column-group value and total ("v1_v2_caption"), then "总计_caption" when HorizontalTotal.</summary>
    Public Class CrossTableBuilder
        Public Property Name As String
        Public Property Filter As String
        Public ReadOnly Property HGroups As New GroupDefs
        Public ReadOnly Property VGroups As New GroupDefs
        Public ReadOnly Property Totals As New TotalDefs
        Public Property HorizontalTotal As Boolean
        Public Property VerticalTotal As Boolean
        Public Property Subtotal As Boolean
        ''' <summary>Subtotals for the outermost N row groups (0: every level).</summary>
        Public Property SubtotalLevel As Integer
        Private ReadOnly _source As DataTable

        Public Sub New(name As String, source As DataTable)
            Me.Name = name
            _source = source
        End Sub

        Public Overridable Function BuildDataSource() As DataTable
            Return Cross(_source.BaseTable.Select(If(Filter, "")))
        End Function

        Private Shared Function Key(r As System.Data.DataRow, g As GroupDef) As Object
            Dim v = r(g.Name)
            If v Is DBNull.Value Then Return ""
            If g.DateGroup <> DateGroupEnum.None Then
                Dim d = If(TypeOf v Is String, DateTime.Parse(CStr(v), CultureInfo.InvariantCulture), CDate(v))
                Return If(g.DateGroup = DateGroupEnum.Year, d.Year, d.Month)
            End If
            Return v
        End Function

        Private Shared Function Compare(a As Object(), b As Object()) As Integer
            For i = 0 To a.Length - 1
                Dim c = If(IsNumeric(a(i)) AndAlso IsNumeric(b(i)), CDbl(a(i)).CompareTo(CDbl(b(i))), String.CompareOrdinal(Convert.ToString(a(i)), Convert.ToString(b(i))))
                If c <> 0 Then Return c
            Next
            Return 0
        End Function

        Protected Function Cross(rows As IEnumerable(Of System.Data.DataRow)) As DataTable
            Dim sums As New Dictionary(Of String, Double()), hkeys As New Dictionary(Of String, Object()), vkeys As New Dictionary(Of String, Object())
            For Each r In rows
                Dim h = HGroups.Select(Function(g) Key(r, g)).ToArray(), v = VGroups.Select(Function(g) Key(r, g)).ToArray()
                Dim hk = String.Join(ChrW(1), h), vk = String.Join(ChrW(1), v)
                hkeys(hk) = h
                vkeys(vk) = v
                Dim acc As Double() = Nothing
                If Not sums.TryGetValue(hk & ChrW(2) & vk, acc) Then acc = New Double(Totals.Count - 1) {} : sums(hk & ChrW(2) & vk) = acc
                For t = 0 To Totals.Count - 1
                    Dim x = If(Totals(t).Count, 1, r(Totals(t).Name))
                    If x IsNot DBNull.Value Then acc(t) += CDbl(x)
                Next
            Next
            Dim hs = hkeys.ToList(), vs = vkeys.ToList()
            hs.Sort(Function(a, b) Compare(a.Value, b.Value))
            vs.Sort(Function(a, b) Compare(a.Value, b.Value))

            Dim dt As New System.Data.DataTable(Name)
            For Each g In HGroups
                dt.Columns.Add(g.Caption, GetType(String))
            Next
            For Each v In vs
                For Each t In Totals
                    dt.Columns.Add(String.Join("_", v.Value.Select(Function(o) Convert.ToString(o)).Concat({t.Caption})), GetType(Double))
                Next
            Next
            If HorizontalTotal Then
                For Each t In Totals
                    dt.Columns.Add("总计_" & t.Caption, GetType(Double))
                Next
            End If

            ' One output row covering the data rows whose row-group key starts with `prefix` (depth values), labelled `label`.
            Dim emit = Sub(prefix As Object(), depth As Integer, label As String)
                           Dim nr = dt.NewRow(), c = HGroups.Count, all = New Double(Totals.Count - 1) {}
                           For i = 0 To depth - 1
                               nr(i) = Convert.ToString(prefix(i))
                           Next
                           If depth < HGroups.Count AndAlso label IsNot Nothing Then nr(depth) = label
                           For Each v In vs
                               For t = 0 To Totals.Count - 1
                                   Dim s = 0.0
                                   For Each h In hs
                                       Dim acc As Double() = Nothing
                                       If Compare(h.Value.Take(depth).ToArray(), prefix.Take(depth).ToArray()) = 0 AndAlso sums.TryGetValue(h.Key & ChrW(2) & v.Key, acc) Then s += acc(t)
                                   Next
                                   nr(c) = s : all(t) += s : c += 1
                               Next
                           Next
                           If HorizontalTotal Then
                               For t = 0 To Totals.Count - 1
                                   nr(c + t) = all(t)
                               Next
                           End If
                           dt.Rows.Add(nr)
                       End Sub

            For i = 0 To hs.Count - 1
                emit(hs(i).Value, HGroups.Count, Nothing)
                If Not Subtotal Then Continue For
                For depth = HGroups.Count - 1 To 1 Step -1
                    If SubtotalLevel > 0 AndAlso depth > SubtotalLevel Then Continue For
                    If i = hs.Count - 1 OrElse Compare(hs(i).Value.Take(depth).ToArray(), hs(i + 1).Value.Take(depth).ToArray()) <> 0 Then emit(hs(i).Value, depth, "小计")
                Next
            Next
            If VerticalTotal AndAlso HGroups.Count > 0 Then emit({}, 0, "总计")
            Return New DataTable(Name, dt)
        End Function
    End Class

    ''' <summary>The same cross table over the rows of an SQL query: the table, its AddTable joins and Filter.</summary>
    Public Class SQLCrossTableBuilder
        Inherits CrossTableBuilder
        Public Property ConnectionName As String
        Private ReadOnly _table As String
        Private ReadOnly _joins As New List(Of String)

        Public Sub New(name As String, tableName As String)
            MyBase.New(name, Nothing)
            _table = tableName
        End Sub

        Public Sub AddTable(table1 As String, col1 As String, table2 As String, col2 As String)
            _joins.Add(" INNER JOIN {" & table2 & "} ON {" & table1 & "}.[" & col1 & "] = {" & table2 & "}.[" & col2 & "]")
        End Sub

        Public Overrides Function BuildDataSource() As DataTable
            Dim cols = HGroups.Select(Function(g) g.Name).Concat(VGroups.Select(Function(g) g.Name)).Concat(Totals.Where(Function(t) Not t.Count).Select(Function(t) t.Name)).Distinct()
            Dim cmd As New SQLCommand
            cmd.ConnectionName = ConnectionName
            cmd.CommandText = "SELECT " & If(cols.Any(), String.Join(", ", cols.Select(Function(c) "[" & c & "]")), "*") &
                " FROM {" & _table & "}" & String.Concat(_joins) & If(String.IsNullOrEmpty(Filter), "", " WHERE " & Filter)
            Return Cross(cmd.ExecuteReader(False).BaseTable.Rows.Cast(Of System.Data.DataRow)())
        End Function
    End Class
End Namespace
