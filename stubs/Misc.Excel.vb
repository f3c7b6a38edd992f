' Stand-in for the host's Excel members: XLS.Book/Sheet (templates filled by Build), Table.SaveExcel and Merger, on NPOI.
Imports System.IO
Imports System.Text.RegularExpressions
Imports NPOI.SS.UserModel

Namespace Foxtable.XLS
    ''' <summary>An Excel workbook opened from a file; Build fills the rows tagged "&lt;TableName&gt;" from that table.</summary>
    Public Class Book
        Friend ReadOnly Workbook As IWorkbook
        Public ReadOnly Property Sheets As SheetCollection

        Public Sub New(file As String)
            Using fs As New FileStream(Xl.LocalPath(file), FileMode.Open, FileAccess.Read)
                Workbook = WorkbookFactory.Create(fs)
            End Using
            Sheets = New SheetCollection(Me)
        End Sub

        ''' <summary>Every row holding a cell "&lt;T&gt;" becomes one row per row of Tables(T), its "[col]" cells filled.</summary>
        Public Sub Build()
            For i = 0 To Workbook.NumberOfSheets - 1
                Dim sh = Workbook.GetSheetAt(i)
                For r = sh.LastRowNum To 0 Step -1
                    Dim row = sh.GetRow(r)
                    If row Is Nothing Then Continue For
                    Dim tag = row.Cells.FirstOrDefault(Function(c) c.CellType = CellType.String AndAlso Regex.IsMatch(c.StringCellValue, "^<.+>$"))
                    If tag IsNot Nothing Then FillRows(sh, row, tag)
                Next
            Next
        End Sub

        Private Sub FillRows(sh As ISheet, row As IRow, tag As ICell)
            Dim t = Tables(tag.StringCellValue.Trim("<"c, ">"c))
            tag.SetCellType(CellType.Blank)
            Dim tpl = row.Cells.Select(Function(c) Tuple.Create(c.ColumnIndex, If(c.CellType = CellType.String, c.StringCellValue, ""), c.CellStyle)).ToList()
            Dim rows As New List(Of System.Data.DataRow)
            For Each tr As Row In t.Rows
                rows.Add(tr.DataRow.BaseRow)
            Next
            If rows.Count > 1 AndAlso row.RowNum < sh.LastRowNum Then sh.ShiftRows(row.RowNum + 1, sh.LastRowNum, rows.Count - 1)
            For i = 0 To Math.Max(rows.Count, 1) - 1
                Dim target = If(i = 0, row, sh.CreateRow(row.RowNum + i))
                target.Height = row.Height
                For Each c In tpl
                    Dim cell = If(target.GetCell(c.Item1), target.CreateCell(c.Item1))
                    cell.CellStyle = c.Item3
                    If rows.Count = 0 Then
                        cell.SetCellType(CellType.Blank)
                    Else
                        Xl.Put(cell, Fill(c.Item2, rows(i)))
                    End If
                Next
            Next
        End Sub

        ''' <summary>"[col]" gives the column's value; text around fields gets their text.</summary>
        Private Shared Function Fill(text As String, r As System.Data.DataRow) As Object
            Dim fieldValue = Function(m As Match) If(r.Table.Columns.Contains(m.Groups(1).Value), r(m.Groups(1).Value), DBNull.Value)
            Dim whole = Regex.Match(text, "^\[([^\]]+)\]$")
            If whole.Success Then Return fieldValue(whole)
            Return Regex.Replace(text, "\[([^\]]+)\]", Function(m) Convert.ToString(fieldValue(m)))
        End Function

        Public Sub Save(file As String)
            Xl.Write(Workbook, file)
        End Sub
    End Class

    Public Class SheetCollection
        Private ReadOnly _book As Book
        Friend Sub New(book As Book)
            _book = book
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Sheet
            Get
                Return New Sheet(_book.Workbook.GetSheetAt(index))
            End Get
        End Property
    End Class

    Public Class Sheet
        Private ReadOnly _sheet As ISheet
        Friend Sub New(sheet As ISheet)
            _sheet = sheet
        End Sub
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Cell
            Get
                Dim r = If(_sheet.GetRow(row), _sheet.CreateRow(row))
                Return New Cell(If(r.GetCell(col), r.CreateCell(col)))
            End Get
        End Property
    End Class

    Public Class Cell
        Private ReadOnly _cell As ICell
        Friend Sub New(cell As ICell)
            _cell = cell
        End Sub
        Public Property Value As Object
            Get
                Return Xl.Read(_cell)
            End Get
            Set(v As Object)
                Xl.Put(_cell, v)
            End Set
        End Property
    End Class
End Namespace

Namespace Foxtable
    ''' <summary>Options of Table.SaveExcel: CellStyle gives a bold header and date-formatted date cells.</summary>
    Public Class SaveExcelFlags
        Public Property CellStyle As Boolean
    End Class

    Partial Public Class Table
        ''' <summary>Writes the table's shown columns and rows to sheet `sheetName` of `file` (replacing that sheet).</summary>
        Public Sub SaveExcel(file As String, sheetName As String, Optional flags As SaveExcelFlags = Nothing)
            Dim wb As IWorkbook
            If System.IO.File.Exists(Xl.LocalPath(file)) Then
                Using fs As New FileStream(Xl.LocalPath(file), FileMode.Open, FileAccess.Read)
                    wb = WorkbookFactory.Create(fs)
                End Using
                Dim old = wb.GetSheetIndex(sheetName)
                If old >= 0 Then wb.RemoveSheetAt(old)
            Else
                wb = New NPOI.HSSF.UserModel.HSSFWorkbook()
            End If
            Dim sh = wb.CreateSheet(sheetName)
            Dim cols As New List(Of Tuple(Of String, String))
            For Each gc As System.Windows.Forms.DataGridViewColumn In Grid.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn)().OrderBy(Function(c) c.DisplayIndex)
                If gc.Visible AndAlso gc.DataPropertyName <> "" Then cols.Add(Tuple.Create(gc.DataPropertyName, gc.HeaderText))
            Next
            If cols.Count = 0 Then
                For Each dc As System.Data.DataColumn In Me.DataTable.BaseTable.Columns
                    cols.Add(Tuple.Create(dc.ColumnName, If(dc.Caption, dc.ColumnName)))
                Next
            End If
            Dim styled = flags IsNot Nothing AndAlso flags.CellStyle
            Dim head = sh.CreateRow(0)
            For i = 0 To cols.Count - 1
                Dim c = head.CreateCell(i)
                c.SetCellValue(cols(i).Item2)
                If styled Then
                    Dim st = wb.CreateCellStyle(), f = wb.CreateFont()
                    f.Boldweight = FontBoldWeight.Bold
                    st.SetFont(f)
                    c.CellStyle = st
                End If
            Next
            Dim n = 1
            For Each r As Row In Rows
                Dim xr = sh.CreateRow(n)
                For i = 0 To cols.Count - 1
                    Dim v = r.DataRow.BaseRow(cols(i).Item1)
                    Xl.Put(xr.CreateCell(i), If(Not styled AndAlso TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), v))
                Next
                n += 1
            Next
            Xl.Write(wb, file)
        End Sub
    End Class

    ''' <summary>Appends the rows of an Excel sheet (first row = column names) to a project table, by column name.</summary>
    Public Class Merger
        Public Property SourcePath As String
        ''' <summary>The sheet, as "name$".</summary>
        Public Property SourceTableName As String
        Public Property DataTableName As String
        Public Property Format As String = "excel"

        Public Sub Merge()
            If Not String.Equals(Format, "excel", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Merger: format " & Format)
            Dim wb As IWorkbook
            Using fs As New FileStream(Xl.LocalPath(SourcePath), FileMode.Open, FileAccess.Read)
                wb = WorkbookFactory.Create(fs)
            End Using
            Dim sh = wb.GetSheet(SourceTableName.TrimEnd("$"c))
            If sh Is Nothing Then Throw New ArgumentException("Merger: no sheet " & SourceTableName)
            Dim dt = DataTables(DataTableName).BaseTable
            Dim head = sh.GetRow(sh.FirstRowNum)
            For r = sh.FirstRowNum + 1 To sh.LastRowNum
                Dim xr = sh.GetRow(r)
                If xr Is Nothing Then Continue For
                Dim nr = dt.NewRow(), any = False
                For Each hc In head.Cells
                    Dim name = Convert.ToString(Xl.Read(hc))
                    Dim v = Xl.Read(xr.GetCell(hc.ColumnIndex))
                    If v Is Nothing OrElse Not dt.Columns.Contains(name) Then Continue For
                    Dim type = dt.Columns(name).DataType
                    nr(name) = If(type Is GetType(Boolean) AndAlso TypeOf v Is String, CBool(v), Convert.ChangeType(v, type))
                    any = True
                Next
                If any Then dt.Rows.Add(nr)
            Next
        End Sub
    End Class

    ''' <summary>Cell and file helpers of the Excel stand-ins.</summary>
    Friend Module Xl
        Private ReadOnly _dateStyles As New System.Runtime.CompilerServices.ConditionalWeakTable(Of IWorkbook, ICellStyle)

        ''' <summary>The parts write Windows paths; on Unix the separators become "/".</summary>
        Function LocalPath(p As String) As String
            Return If(Path.DirectorySeparatorChar = "/"c, p.Replace("\"c, "/"c), p)
        End Function

        Function Read(c As ICell) As Object
            If c Is Nothing Then Return Nothing
            Dim t = If(c.CellType = CellType.Formula, c.CachedFormulaResultType, c.CellType)
            Select Case t
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(c) Then Return c.DateCellValue
                    Return c.NumericCellValue
                Case CellType.String
                    Return If(c.StringCellValue = "", Nothing, c.StringCellValue)
                Case CellType.Boolean
                    Return c.BooleanCellValue
            End Select
            Return Nothing
        End Function

        Sub Put(c As ICell, v As Object)
            If v Is Nothing OrElse v Is DBNull.Value Then
                c.SetCellType(CellType.Blank)
            ElseIf TypeOf v Is Boolean Then
                c.SetCellValue(CBool(v))
            ElseIf TypeOf v Is Date Then
                c.SetCellValue(CDate(v))
                c.CellStyle = _dateStyles.GetValue(c.Sheet.Workbook, Function(wb)
                                                                        Dim st = wb.CreateCellStyle()
                                                                        st.CloneStyleFrom(c.CellStyle)
                                                                        st.DataFormat = wb.CreateDataFormat().GetFormat("yyyy-mm-dd")
                                                                        Return st
                                                                    End Function)
            ElseIf IsNumeric(v) AndAlso Not TypeOf v Is String Then
                c.SetCellValue(CDbl(v))
            Else
                c.SetCellValue(Convert.ToString(v))
            End If
        End Sub

        Sub Write(wb As IWorkbook, file As String)
            Dim p = LocalPath(file)
            Dim dir = Path.GetDirectoryName(Path.GetFullPath(p))
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Using fs As New FileStream(p, FileMode.Create, FileAccess.Write)
                wb.Write(fs)
            End Using
        End Sub
    End Module
End Namespace
