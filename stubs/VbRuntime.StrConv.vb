' Stand-in for one Visual Basic runtime member, StrConv, whose SimplifiedChinese and TraditionalChinese conversions
' throw PlatformNotSupportedException under Mono: those two map each character through Unihan's kSimplifiedVariant /
' kTraditionalVariant (the first listed that differs from the character); every other conversion is left to Microsoft.VisualBasic.Strings.StrConv.
' Code that imports Foxtable (part 004) reaches this one before the project-level Microsoft.VisualBasic import.
Imports Microsoft.VisualBasic

Namespace Foxtable
    Public Module VbRuntime
        Public Function StrConv(str As String, conversion As VbStrConv, Optional localeID As Integer = 0) As String
            Dim chinese = conversion And (VbStrConv.SimplifiedChinese Or VbStrConv.TraditionalChinese)
            Dim rest = conversion And Not chinese
            If rest <> VbStrConv.None OrElse chinese = VbStrConv.None Then str = Strings.StrConv(str, rest, localeID)
            If chinese = VbStrConv.None OrElse str Is Nothing Then Return str
            If chinese = (VbStrConv.SimplifiedChinese Or VbStrConv.TraditionalChinese) Then Throw New ArgumentException("Conversion")
            Dim variants = Unihan.Field("Unihan_Variants.txt.bz2", If(chinese = VbStrConv.SimplifiedChinese, "kSimplifiedVariant", "kTraditionalVariant"))
            Dim sb As New System.Text.StringBuilder(str.Length)
            Dim i = 0
            While i < str.Length
                Dim cp = Char.ConvertToUtf32(str, i)
                Dim width = If(Char.IsSurrogatePair(str, i), 2, 1)
                Dim target As String = Nothing
                ' A value lists code points, e.g. "U+570B" or "U+4E11 U+919C" (possibly with a <source tag); the
                ' first that differs from the character is taken ("U+5F00 U+958B" for 开 lists 开 itself first).
                If variants.TryGetValue(cp, target) Then
                    Dim cps = target.Split(" "c).Select(Function(v) Convert.ToInt32(v.Split("<"c)(0).Substring(2), 16))
                    sb.Append(Char.ConvertFromUtf32(cps.Where(Function(v) v <> cp).DefaultIfEmpty(cp).First()))
                Else
                    sb.Append(str, i, width)
                End If
                i += width
            End While
            Return sb.ToString()
        End Function
    End Module
End Namespace
