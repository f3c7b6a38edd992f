' Stand-in for the form designer's list binding (used by 录入_批量_select_skr, whose handlers read the list but
' never fill it): a ListView whose rows are a table's rows, narrowed to the node chosen in a tree built from that table.
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm
    Partial Public Class ListView
        Private _fields As String() = {}, _source As String

        ''' <summary>The columns, "name=field|name" (a bare name shows the field of that name); set before Source.</summary>
        Public Property Fields As String
            Get
                Return String.Join("|", _fields)
            End Get
            Set(v As String)
                _fields = v.Split("|"c)
                Columns.Clear()
                For Each f In _fields
                    Dim c = Columns.Add()
                    c.Name = f.Split("="c)(0)
                    c.Text = c.Name
                Next
            End Set
        End Property

        ''' <summary>"table" or "table:TreeView1:a|b": the rows of the table; with a tree (declared before the list), the
        ''' tree is built from the columns a|b and the rows are those under its chosen node (its first node at start).</summary>
        Public Property Source As String
            Get
                Return _source
            End Get
            Set(v As String)
                _source = v
                Dim p = v.Split(":"c)
                If p.Length < 3 Then
                    Fill(p(0), "")
                    Return
                End If
                Dim tree = DirectCast(Form.Controls(p(1)), TreeView)
                Dim cols = p(2).Split("|"c)
                tree.BuildTree(p(0), p(2))
                Dim tv = DirectCast(tree.BaseControl, SWF.TreeView)
                AddHandler tv.AfterSelect, Sub(s, e)
                                               Dim f = "", n = e.Node
                                               While n IsNot Nothing
                                                   f = If(f = "", "", f & " AND ") & "[" & cols(n.Level) & "] = '" & n.Text.Replace("'", "''") & "'"
                                                   n = n.Parent
                                               End While
                                               Fill(p(0), f)
                                           End Sub
                If tv.Nodes.Count > 0 Then tv.SelectedNode = tv.Nodes(0)
            End Set
        End Property

        Private Sub Fill(table As String, filter As String)
            Rows.Clear()
            For Each r As System.Data.DataRow In DataTables(table).BaseTable.Select(filter)
                Dim row = Rows.Add()
                For Each f In _fields
                    Dim kv = f.Split("="c)
                    Dim v = r(kv(kv.Length - 1))
                    row(kv(0)) = If(IsDBNull(v), "", CStr(v))
                Next
            Next
        End Sub
    End Class
End Namespace
