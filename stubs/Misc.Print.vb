' Stand-in for the host's PrintDoc and the C1.C1Preview render objects it holds. There is no print previewer here:
' Preview() writes a plain-text rendering of the document to Reports\打印预览.txt under the project and to the console.
Imports System.IO
Imports System.Text

Namespace C1.C1Preview
    Public Enum AlignHorzEnum
        Left = 0
        Center = 1
    End Enum

    Public Enum AlignVertEnum
        Top = 0
        Center = 1
    End Enum

    ''' <summary>A length (the documents use millimetres).</summary>
    Public Structure Unit
        Public ReadOnly Value As Double
        Public Sub New(v As Double)
            Value = v
        End Sub
        Public Shared Widening Operator CType(v As Double) As Unit
            Return New Unit(v)
        End Operator
    End Structure

    ''' <summary>A grid line (thin); its presence draws the table's borders.</summary>
    Public Class LineDef
    End Class

    Public Class Spacing
        Public Property Bottom As Unit
        Public WriteOnly Property All As Unit
            Set(v As Unit)
                Bottom = v
            End Set
        End Property
    End Class

    Public Class GridLines
        Public Property All As LineDef
    End Class

    Public Class Style
        Public Property FontBold As Boolean
        Public Property FontSize As Single = 10
        Public Property TextAlignHorz As AlignHorzEnum
        Public Property TextAlignVert As AlignVertEnum
        Public ReadOnly Property Spacing As New Spacing
        Public ReadOnly Property GridLines As New GridLines
    End Class

    Public MustInherit Class RenderObject
        Public ReadOnly Property Style As New Style
        Public Property Height As Unit
        Friend MustOverride Sub Render(sb As StringBuilder, width As Integer)

        ''' <summary>Text width in columns: CJK characters take two.</summary>
        Friend Shared Function TextWidth(s As String) As Integer
            Return s.Sum(Function(ch) If(AscW(ch) >= &H2E80, 2, 1))
        End Function
    End Class

    Public Class RenderText
        Inherits RenderObject
        Public Property Text As String = ""
        Friend Overrides Sub Render(sb As StringBuilder, width As Integer)
            Dim t = If(Style.FontBold, "**" & Text & "**", Text)
            Dim pad = If(Style.TextAlignHorz = AlignHorzEnum.Center, Math.Max(0, (width - TextWidth(t)) \ 2), 0)
            sb.AppendLine(New String(" "c, pad) & t)
            If Style.Spacing.Bottom.Value > 0 Then sb.AppendLine()
        End Sub
    End Class

    Public Class TableVector
        Public Property Width As Unit
    End Class

    ''' <summary>The rows or columns of a RenderTable; an index past Count grows it, as cells do.</summary>
    Public Class TableVectorCollection
        Private ReadOnly _items As New List(Of TableVector)
        Public Property Count As Integer
            Get
                Return _items.Count
            End Get
            Set(n As Integer)
                While _items.Count < n
                    _items.Add(New TableVector)
                End While
                If _items.Count > n Then _items.RemoveRange(n, _items.Count - n)
            End Set
        End Property
        Default Public ReadOnly Property Item(i As Integer) As TableVector
            Get
                If i >= Count Then Count = i + 1
                Return _items(i)
            End Get
        End Property
    End Class

    Public Class TableCell
        Public Property Text As String = ""
    End Class

    Public Class TableCellCollection
        Private ReadOnly _table As RenderTable
        Private ReadOnly _cells As New Dictionary(Of Tuple(Of Integer, Integer), TableCell)
        Friend Sub New(table As RenderTable)
            _table = table
        End Sub
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As TableCell
            Get
                Dim k = Tuple.Create(row, col), c As TableCell = Nothing
                If Not _cells.TryGetValue(k, c) Then
                    c = New TableCell : _cells(k) = c
                    Dim unused = _table.Rows(row) : unused = _table.Cols(col)
                End If
                Return c
            End Get
        End Property
    End Class

    Public Class RenderTable
        Inherits RenderObject
        Public ReadOnly Property Rows As New TableVectorCollection
        Public ReadOnly Property Cols As New TableVectorCollection
        Public ReadOnly Property CellStyle As New Style
        Public ReadOnly Property Cells As TableCellCollection
        Public Sub New()
            Cells = New TableCellCollection(Me)
        End Sub

        Friend Overrides Sub Render(sb As StringBuilder, width As Integer)
            Dim w = Enumerable.Range(0, Cols.Count).Select(Function(c) Enumerable.Range(0, Rows.Count).Max(Function(r) TextWidth(Cells(r, c).Text)) + 2).ToArray()
            Dim lines = Style.GridLines.All IsNot Nothing
            Dim rule = "+" & String.Join("+", w.Select(Function(n) New String("-"c, n))) & "+"
            If lines Then sb.AppendLine(rule)
            For r = 0 To Rows.Count - 1
                Dim rr = r
                Dim parts = Enumerable.Range(0, Cols.Count).Select(Function(c) " " & Cells(rr, c).Text & New String(" "c, w(c) - 1 - TextWidth(Cells(rr, c).Text)))
                sb.AppendLine(If(lines, "|" & String.Join("|", parts) & "|", String.Join(" ", parts)))
                If lines Then sb.AppendLine(rule)
            Next
        End Sub
    End Class

    Public Class RenderArea
        Public ReadOnly Property Children As New List(Of RenderObject)
    End Class
End Namespace

Namespace Foxtable
    ''' <summary>A printable document of C1.C1Preview render objects.</summary>
    Public Class PrintDoc
        Public ReadOnly Property Body As New C1.C1Preview.RenderArea

        Public Function RenderText() As String
            Dim sb As New StringBuilder
            For Each o In Body.Children
                o.Render(sb, 60)
            Next
            Return sb.ToString()
        End Function

        Public Sub Preview()
            Dim file = Path.Combine(ProjectPath, "Reports", "打印预览.txt")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim text = RenderText()
            System.IO.File.WriteAllText(file, text, Encoding.UTF8)
            Console.WriteLine("PrintDoc.Preview: no previewer in this stand-in; the page as text (also in " & file & "):")
            Console.Write(text)
        End Sub
    End Class
End Namespace
