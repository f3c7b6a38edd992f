' chs2py: the pinyin lookup that part 004's GetPY calls (chs2py.convert); it gives the Mandarin reading
' (kMandarin) of a character from the Unihan data of Debian's package unicode-data. Unihan reads those files.
Imports System.IO
Imports ICSharpCode.SharpZipLib.BZip2

Namespace Foxtable
    Public Class chs2py
        ''' <summary>The Mandarin reading of a character, as Unihan writes it (e.g. 中 gives zhōng); "" when it has none.</summary>
        Public Shared Function convert(word As String) As String
            If String.IsNullOrEmpty(word) Then Return ""
            Dim reading As String = Nothing
            If Unihan.Field("Unihan_Readings.txt.bz2", "kMandarin").TryGetValue(Char.ConvertToUtf32(word, 0), reading) Then
                Return reading.Split(" "c)(0)
            End If
            Return ""
        End Function
    End Class

    ''' <summary>Reads one field of a Unihan file (/usr/share/unicode/*.txt.bz2) into a table by code point, read once.</summary>
    Public Module Unihan
        Public Folder As String = "/usr/share/unicode/"
        Private ReadOnly _tables As New Dictionary(Of String, Dictionary(Of Integer, String))

        Public Function Field(fileName As String, name As String) As Dictionary(Of Integer, String)
            Dim key = fileName & "|" & name
            SyncLock _tables
                Dim table As Dictionary(Of Integer, String) = Nothing
                If _tables.TryGetValue(key, table) Then Return table
                table = New Dictionary(Of Integer, String)
                Using reader As New StreamReader(New BZip2InputStream(File.OpenRead(Path.Combine(Folder, fileName))), System.Text.Encoding.UTF8)
                    Dim line = reader.ReadLine()
                    While line IsNot Nothing
                        ' A line is "U+4E2D<TAB>kMandarin<TAB>zhōng"; lines starting with # are comments.
                        Dim cells = line.Split(ControlChars.Tab)
                        If cells.Length = 3 AndAlso cells(1) = name AndAlso cells(0).StartsWith("U+") Then
                            table(Convert.ToInt32(cells(0).Substring(2), 16)) = cells(2)
                        End If
                        line = reader.ReadLine()
                    End While
                End Using
                _tables(key) = table
                Return table
            End SyncLock
        End Function
    End Module
End Namespace
