' Gathers shared helpers for a Foxtable project: a 32-pixel image list that the module constructor
' fills once, a double-click handler that maps a selected item's caption to a form or an external
' launch, and text converters for pinyin, Chinese uppercase numerals and money, English money
' words, Chinese dates, ID numbers, number bases and date differences. The converters chain
' together. CUMoney splits at the point and passes the integer part to CUNumber, which works in
' four-digit groups through ConvertThousand and CUDigit. EUMoney feeds EUNumber, which works in
' three-digit groups through ConvertHundreds, ConvertTens and ConvertDigit. Option Compare Text
' makes the string operators and Select Case compare without regard to case, but String.CompareTo
' in GetGbkX keeps its own culture-sensitive ordering.
Option Compare Text
Imports Foxtable

''' <summary>
''' 此模块用于编写自动调用的过程函数，这些过程函数可任意命名。
''' 自动过程函数是指被设置事件的调用，或被其他过程函数调用的函数
''' </summary>
Public Module UserCode
    ''' <summary>
    ''' Shared across the application and filled by the module constructor, which runs once before
    ''' any member of the module is first used.
    ''' </summary>
    Public ImageList As New ImageList()
    Sub New()
        ' The size is set before any image is added, so every picture below is held at 32×32
        ' whatever its source size.
        ImageList.ImageSize = New Size(32, 32)
        ' The first argument becomes the image's key as text, so images are found by keys such as
        ' "0". Keys 10 to 13 are added after 14 to 16, so lookup by position and lookup by key
        ' agree only for positions 0 to 9.
        ImageList.Images.Add(0, GetImage("advanced_data_grid.png"))
        ImageList.Images.Add(1, GetImage("align_center.png"))
        ImageList.Images.Add(2, GetImage("align_left.png"))
        ImageList.Images.Add(3, GetImage("chart_column.png"))
        ImageList.Images.Add(4, GetImage("chart_line_edit.png"))
        ImageList.Images.Add(5, GetImage("chart_pie.png"))
        ImageList.Images.Add(6, GetImage("gear_in.png"))
        ImageList.Images.Add(7, GetImage("participation_rate.png"))
        ImageList.Images.Add(8, GetImage("setting_tools.png"))
        ImageList.Images.Add(9, GetImage("save_money.png"))
        ImageList.Images.Add(14, GetImage("change_password.png"))
        ImageList.Images.Add(15, GetImage("internet_explorer.png"))
        ImageList.Images.Add(16, GetImage("QQ.png"))
        ImageList.Images.Add(12, GetImage("hammer.png"))
        ImageList.Images.Add(11, GetImage("gcp_rms.png"))
        ImageList.Images.Add(10, GetImage("gcp.png"))
        ImageList.Images.Add(13, GetImage("mail_server_setting.png"))
        ImageList.Images.Add(17, GetImage("transform_crop_resize.png"))
        ImageList.Images.Add(18, GetImage("columnchart.png"))
    End Sub

    Sub Method_1()

    End Sub
    Sub Method_2()

    End Sub
    Sub Method_3()

    End Sub
    Sub QJ_doubleclick(sender As Object, e As EventArgs)

        ' Dispatches on the caption of the first selected item. Sender is late-bound, so it must
        ' expose SelectedItems with at least one entry, and an empty selection throws. Under
        ' Option Compare Text the captions match regardless of letter case.
        Select Case sender.SelectedItems(0).Text
            Case "非税收入单开具"
                Forms("录入").Show(Integer.MaxValue, Integer.MaxValue)
            Case "资金往来单开具"
                Forms("ZJWL_录入").Show(Integer.MaxValue, Integer.MaxValue)
            Case "票据入库管理"
                Forms("票据入库列表").Show(Integer.MaxValue, Integer.MaxValue)
            Case "非税单据"
                Forms("fssr_DY").Show(Integer.MaxValue, Integer.MaxValue)
            Case "资金往来"
                Forms("zjwl_DY").Show(Integer.MaxValue, Integer.MaxValue)
            Case "非税单据查询"
                Forms("FS_查询").Show(Integer.MaxValue, Integer.MaxValue)
            Case "资金往来查询"
                Forms("wl_查询").Show(Integer.MaxValue, Integer.MaxValue)
            Case "系统设置"
                Forms("参数配置").Show(Integer.MaxValue, Integer.MaxValue)
            Case "交款人维护"
                Forms("交款人_学校模式").Open(Integer.MaxValue, Integer.MaxValue)
            Case "收费项目维护"
                Forms("收费项目列表").Open(Integer.MaxValue, Integer.MaxValue)
            Case "计量单位维护"
                Forms("计量单位维护").Open(Integer.MaxValue, Integer.MaxValue)
            Case "开票默认信息维护"
                Forms("默认信息维护").Open(Integer.MaxValue, Integer.MaxValue)
            Case "收款摘要维护"
                Forms("收款项目").Open(Integer.MaxValue, Integer.MaxValue)
            Case "程序注册"
                Forms("程序注册").Open(Integer.MaxValue, Integer.MaxValue)
            Case "联系QQ"
                Dim p As New Foxtable.Process
                p.File = "tencent://message/?uin=10001000"
                p.Start()
            Case "访问网站"
                Dim p1 As New Foxtable.Process
                p1.File = "http://www.vendor.example"
                p1.Start()
            Case "非税票据批量打印"
                Forms("批量打印").Open(Integer.MaxValue, Integer.MaxValue)
            Case "非税票据不存档打印"
                Forms("不存档打印").Open(Integer.MaxValue, Integer.MaxValue)
            Case "非税票据批量存档开具"
                Forms("录入_批量").Open(Integer.MaxValue, Integer.MaxValue)
            Case "非税票据模板维护"
                Forms("模板设置").Open(Integer.MaxValue, Integer.MaxValue)
            Case "领用人员维护"
                Forms("领用人维护").Open(Integer.MaxValue, Integer.MaxValue)
            Case "领用人统计"
                Forms("FS_经办人统计").Open(Integer.MaxValue, Integer.MaxValue)
            Case "交款人统计"
                Forms("FS_交款人统计").Open(Integer.MaxValue, Integer.MaxValue)
            ' Any caption not listed above shows a notice and opens nothing.
            Case Else
                MessageBox.Show("此功能未开放....Waiting~")
        End Select

    End Sub

#Region "获取文字汉语拼音"
    '获取汉字的拼音
    'Val:欲获取拼音的字符串
    'Initial:是否获取各个汉字拼音的首字母还是获取完整拼音,默认为获取完整拼音
    Public Function GetPY(ByVal Val As String, Optional ByVal Initial As Boolean = False) As String
        Dim Result As String = ""
        Dim PinYin As String

        If Initial Then Return GetPY2(Val)
        ' Each character is tested with Asc. Under a double-byte system code page, Asc packs both
        ' bytes into a signed 16-bit value that turns negative when the lead byte's high bit is
        ' set, so the test depends on the system code page. Every other character is copied
        ' unchanged.
        For Each Word As Char In Val

            'Asc(Word)<0才为汉字
            If Char.IsLetter(Word) AndAlso Asc(Word) < 0 Then
                ' A space goes before each converted character whenever anything precedes it, even
                ' a non-Chinese character, so "a" followed by one Chinese character yields "a", a
                ' space, then its pinyin.
                If Result > "" Then Result += " "

                PinYin = chs2py.convert(Word)

                ' When chs2py.convert returns an empty string the original character is kept, so
                ' unconvertible characters still appear in the result.
                If PinYin > "" Then
                    Result += PinYin
                Else
                    Result += Word
                End If
            Else
                Result += Word
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Builds the initials one character at a time. GetGbkX returns exactly one character for each
    ''' one it receives, so the result has the same length as the input.
    ''' </summary>
    Public Function GetPY2(ByVal strWords As String) As String
        Dim strTemp As String = ""
        Dim str1 As String = ""
        For i As Integer = 0 To strWords.Length - 1
            str1 = strWords.Substring(i, 1)
            strTemp = strTemp & GetGbkX(str1)
        Next

        Return strTemp
    End Function
    ''' <summary>
    ''' Classifies one character by where it falls among ascending boundary characters: the first
    ''' boundary it sorts below picks the letter. The checks must stay in ascending order because
    ''' each assumes all earlier checks failed. There are no boundaries for I, U or V, so those
    ''' letters are never returned. CompareTo uses the current culture's collation, not Option
    ''' Compare, so results follow that culture's ordering of Chinese characters.
    ''' </summary>
    Private Function GetGbkX(ByVal str As String) As String
        ' Characters sorting before the lowest boundary are returned unchanged.
        If (str.CompareTo("吖") < 0) Then
            Return str
        End If
        If (str.CompareTo("八") < 0) Then
            Return "A"
        End If
        If (str.CompareTo("嚓") < 0) Then
            Return "B"
        End If
        If (str.CompareTo("咑") < 0) Then
            Return "C"
        End If
        If (str.CompareTo("妸") < 0) Then
            Return "D"
        End If
        If (str.CompareTo("发") < 0) Then
            Return "E"
        End If
        If (str.CompareTo("旮") < 0) Then
            Return "F"
        End If
        If (str.CompareTo("铪") < 0) Then
            Return "G"
        End If
        If (str.CompareTo("讥") < 0) Then
            Return "H"
        End If
        If (str.CompareTo("咔") < 0) Then
            Return "J"
        End If
        If (str.CompareTo("垃") < 0) Then
            Return "K"
        End If
        If (str.CompareTo("嘸") < 0) Then
            Return "L"
        End If
        If (str.CompareTo("拏") < 0) Then
            Return "M"
        End If
        If (str.CompareTo("噢") < 0) Then
            Return "N"
        End If
        If (str.CompareTo("妑") < 0) Then
            Return "O"
        End If
        If (str.CompareTo("七") < 0) Then
            Return "P"
        End If
        If (str.CompareTo("亽") < 0) Then
            Return "Q"
        End If
        If (str.CompareTo("仨") < 0) Then
            Return "R"
        End If
        If (str.CompareTo("他") < 0) Then
            Return "S"
        End If
        If (str.CompareTo("哇") < 0) Then
            Return "T"
        End If
        If (str.CompareTo("夕") < 0) Then
            Return "W"
        End If
        If (str.CompareTo("丫") < 0) Then
            Return "X"
        End If
        If (str.CompareTo("帀") < 0) Then
            Return "Y"
        End If
        If (str.CompareTo("咗") < 0) Then
            Return "Z"
        End If
        ' Characters sorting at or after the final boundary fall through unchanged.
        Return str
    End Function

#End Region

#Region "取分数"
    '输入一个小数和精确度（默认0.001）
    '输出分数形式字符串
    Public Function Fract(ByVal V As Double, Optional ByVal Precision As Double = 0.001) As String
        ' Approximates V by continued-fraction convergents N/K, seeded with H1=1, H0=0, K1=0,
        ' K0=1. It returns the first convergent within Precision of V, or the one reached after 31
        ' passes. For V=0.75 the first two passes give 0/1 and 1/1; the third leaves a remainder
        ' under Diff and returns "3/4".
        Dim i, H1, H0, K1, K0, A, N, K, MaxIter As Long
        Dim LastF, Diff As Double
        MaxIter = 30
        Diff = 0.000001    'Difference to conclude calculation
        LastF = V
        H1 = 1 : H0 = 0 : K1 = 0 : K0 = 1
        For i = 0 To MaxIter
            ' A is the next continued-fraction term. The Double floor is stored in a Long, so V
            ' must lie within the Long range.
            A = Math.Floor(LastF)
            LastF = LastF - A
            '..........N(n)=An*N(n-1)+N(n-2)................
            N = A * H1 + H0
            '..........D(n)=An*D(n-1)+D(n-2).........................
            K = A * K1 + K0
            ' The two previous numerators and denominators shift down so the next pass can apply
            ' the recurrence again.
            H0 = H1 : H1 = N : K0 = K1 : K1 = K
            'This prevents a division by zero in case the number V
            'to be approximated is a rational...
            If LastF < Diff Then GoTo CF
            'calculate Rational N(n)/D(n) as an approximation of V
            If Math.Abs(V - N / K) < Precision Then GoTo CF
            ' Inverting the fractional remainder gives the value whose floor is the next term. The
            ' remainder check above keeps this from dividing by a near-zero value, so an integer V
            ' such as 2 returns "2/1" on the first pass.
            LastF = 1.0# / LastF
        Next
CF:
        ' N and K hold the last convergent computed, whichever way the loop ended.
        Fract = CStr(N) & "/" & CStr(K)
    End Function
#End Region

#Region "获取身份证里的出生日期"
    '读取身份证号中的出生日期信息
    Public Function ReadBirthDay(ByVal strNo As String) As Date
        ' Stays at its default, Date.MinValue, when the length is neither 15 nor 18 or the
        ' embedded date isn't valid. Callers must test for that value rather than expect an error.
        Dim BirthDay As Date

        If Len(strNo) = 15 Then
            ' A 15-character number carries a two-digit year in characters 7–8, followed by month
            ' and day. The culture's parsing rules resolve the two-digit year, and IsDate runs
            ' first so Date.Parse never sees invalid text.
            If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
                BirthDay = Date.Parse(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2))
            End If
        ElseIf Len(strNo) = 18 Then
            ' For 18 characters, characters 7–14 are joined into year-month-day text with a
            ' four-digit year.
            If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
                BirthDay = Date.Parse(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2))
            End If
        End If
        ' A parsed date later than today, such as a two-digit year resolved into the future, is
        ' moved back a century. The default date is never later than today, so it passes through
        ' unchanged.
        If BirthDay > Date.Today Then BirthDay = BirthDay.AddYears(-100)
        ReadBirthDay = BirthDay

    End Function
#End Region

#Region "验证身份证号是否真伪"
    '检查身份证号码是否有效
    '18位身份证号GB11643-1999(验证方法2)
    Public Function ValidPIN(ByVal Pin As String) As Boolean
        Dim CheckCodes As String
        Dim Power(16) As Integer
        Dim Res, I, Sum As Integer
        Dim Char17 As String
        ' Checked first so that Pin(17) and the loop's indexes up to 16 are always in range. A
        ' Nothing argument throws here on Length.
        If Pin.Length <> 18 Then
            ValidPIN = False
            Exit Function
        End If
        CheckCodes = "10X98765432"
        Power(0) = 7
        Power(1) = 9
        Power(2) = 10
        Power(3) = 5
        Power(4) = 8
        Power(5) = 4
        Power(6) = 2
        Power(7) = 1
        Power(8) = 6
        Power(9) = 3
        Power(10) = 7
        Power(11) = 9
        Power(12) = 10
        Power(13) = 5
        Power(14) = 8
        Power(15) = 4
        Power(16) = 2
        ' Power(I) equals 2 to the power (17 − I) mod 11, and CheckCodes maps the remainder of the
        ' weighted sum to the expected 18th character; a remainder of 2 expects X. A non-digit
        ' among the first 17 characters makes CInt throw instead of returning False.
        For I = 0 To 16
            Char17 = Pin(I)
            Sum = Sum + (CInt(Char17) * Power(I))
        Next
        ' For example, a weighted sum of 100 leaves 100 Mod 11 = 1, so the 18th character must be
        ' "0", the character at index 1 of CheckCodes.
        Res = Sum Mod 11
        If CheckCodes(Res) = Pin(17) Then
            ValidPIN = True
        Else
            ValidPIN = False
        End If

    End Function

#End Region

#Region "根据身份证号找出性别"
    '读取身份证号中的性别信息
    Public Function ReadSex(ByVal strNo As String) As String
        ' Stays empty when the length is neither 15 nor 18 or the embedded birth date is invalid.
        ' These are the same checks ReadBirthDay applies.
        Dim sex As String = ""

        If Len(strNo) = 15 Then
            If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
                ' The sex digit is the last character of a 15-character number: even gives 女 and
                ' odd gives 男. A non-digit there makes Integer.Parse throw.
                sex = IIf(Integer.Parse(Right(strNo, 1)) Mod 2 = 0, "女", "男").ToString()
            End If
        ElseIf Len(strNo) = 18 Then
            If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
                ' In an 18-character number the sex digit is the 17th, so the final check
                ' character, which may be X, is never parsed.
                sex = IIf(Integer.Parse(Mid(strNo, 17, 1)) Mod 2 = 0, "女", "男").ToString()
            End If
        End If
        ReadSex = sex
    End Function
#End Region

#Region "日期中文转换"
    '将日期转换为大写中文 的形式
    '如：贰零零贰年捌月拾捌日
    Public Function CUDate(ByVal dt As Date) As String
        ' Index 10 of the digit string supplies the tens character that CDateVal uses for months
        ' and days from 10 up.
        CUDate = CDateVal(dt, "零壹贰叁肆伍陆柒捌玖拾")
    End Function

    '将日期转换为小写中文 的形式
    '如：二○○二年八月十八日
    Public Function CLDate(ByVal dt As Date) As String
        ' Uses ○ for zero, which can appear only in the year, because CDateVal never writes a zero
        ' digit for a month or day.
        CLDate = CDateVal(dt, "○一二三四五六七八九十")
    End Function

#End Region

#Region "日期中文转换"
    ''' <summary>
    ''' Unlike CDateVal, this always gives the month and day a tens part: values below 10 get a
    ''' leading 零, and 10 to 19 are written with 壹 before 拾.
    ''' </summary>
    Public Function CCDate(ByVal dt As Date)
        '将日期转换为中文大小写混写 的形式
        '如：贰零零贰年零捌月壹拾捌日

        Dim Numbers As String = "零壹贰叁肆伍陆柒捌玖拾"
        Dim Y As Integer = dt.Year
        Dim M As Integer = dt.Month
        Dim D As Integer = dt.Day
        Dim yo As String
        Dim mo As String
        Dim da As String

        Dim tempY As String = Y.ToString

        Dim i As Integer
        For i = 0 To tempY.Length - 1
            yo = yo & Numbers(Integer.Parse(tempY(i)))
        Next
        ' Months 1–9 become 零 plus the digit, 10 is 壹拾, and 11–12 append the units digit.
        If M < 10 Then
            mo = "零" & Numbers(M)
        ElseIf M = 10 Then
            mo = "壹拾"
        Else
            mo = "壹拾" & Numbers(M Mod 10)
        End If
        If D < 10 Then
            da = "零" & Numbers(D)
        Else
            ' Mid is 1-based, so D \ 10 + 1 selects the tens digit's character. Day 25 gives 贰拾
            ' and then 伍 for the units, while day 20 stops at 贰拾.
            da = Mid(Numbers, D \ 10 + 1, 1) & "拾"
            If D Mod 10 > 0 Then da = da & Mid(Numbers, (D Mod 10) + 1, 1)
        End If

        CCDate = yo & "年" & mo & "月" & da & "日"
    End Function

    '按指定的数字字符将日期转换为中文形式
    Private Function CDateVal(ByVal dt As Date, ByVal Numbers As String) As String
        ' Writes the year digit by digit and the month and day as counting numerals. Every numeral
        ' is read from Numbers by digit value, with index 10 as the tens character.
        Dim Y As Integer = dt.Year
        Dim M As Integer = dt.Month
        Dim D As Integer = dt.Day
        Dim yo As String = ""
        Dim mo As String = ""
        Dim da As String = ""

        Dim tempY As String = Y.ToString

        For i As Integer = 0 To tempY.Length - 1
            yo = yo & Numbers(Integer.Parse(tempY(i)))
        Next
        If M < 10 Then
            mo = Numbers(M)
        ElseIf M = 10 Then
            mo = Numbers(10)
        Else
            mo = Numbers(10) & Numbers(M Mod 10)
        End If
        If D < 10 Then
            da = Numbers(D)
        Else
            ' Days 10–19 begin with the tens character alone, while 20–31 put the tens digit
            ' before it. With the lowercase set, day 15 becomes 十五 and day 25 becomes 二十五.
            If D \ 10 = 1 Then
                da = Numbers(10)
            Else
                da = Numbers(D \ 10) & Numbers(10)
            End If
            If D Mod 10 > 0 Then da = da & Numbers(D Mod 10)
        End If

        CDateVal = yo & "年" & mo & "月" & da & "日"
    End Function
#End Region

#Region "根据指定的小数位位数获取数字"
    '根据指定的小数位位数获取数字
    'Str:货币字符串，只允许左边为整数，右边为小数，不支持科学计数
    'Position：小数点位数，0代表个位 正数向左 负数向右
    'Symbol：用于替换第1位左的数字的字符
    Public Function GetDigit(ByVal Str As String, ByVal Position As Integer, Optional ByVal Symbol As Char = "￥") As Char
        ' Splits the text at the point, then reads integer digits from the right and fraction
        ' digits from the left. For "123.45", Position 0 gives 3, 2 gives 1, 3 gives Symbol, -1
        ' gives 4, -2 gives 5 and -3 gives 0. Position 4 falls through to the final return.
        If Str = "" Then Return ""
        Dim Temp As String()
        Temp = Str.Split(".")
        If Temp(0).Length > 0 And Position >= 0 Then
            ' Reversing the integer part lets Position index it directly, with 0 as the ones
            ' digit.
            Temp(0) = StrReverse(Temp(0))
            If Temp(0).Length > Position Then Return Temp(0)(Position)
            ' The position just left of the highest digit gets Symbol, so the sign lands
            ' immediately before the amount's first digit.
            If Temp(0).Length = Position Then Return Symbol
        ElseIf Temp.Length > 1 And Position < 0 Then
            ' A missing or short fraction yields "0" for any negative Position, so fraction places
            ' are always filled.
            If Temp(1).Length >= Math.Abs(Position) Then Return Temp(1)(Math.Abs(Position) - 1)
            Return "0"
        Else
            '超出范围时的处理
            If Position < 0 Then Return "0"
        End If
        Return ""
    End Function
#End Region

#Region "中文文字转金字模拟"
    '数字转换为中文 转换范围超过 万亿兆的10个0后，会显示为0
    Public Function CCNumber(ByVal ValStr As String) As String
        ' Numeric text is converted to Long, which rounds any fraction, and then written by
        ' CUNumber. Values 1 to 9 get a leading 零, so "5" becomes 零伍; non-numeric text is returned
        ' unchanged.
        If IsNumeric(ValStr) Then
            Dim Val As Long = ValStr
            CCNumber = CUNumber(ValStr)
            If Val > 0 And Val < 10 Then CCNumber = "零" & CCNumber
        Else
            CCNumber = ValStr
        End If

    End Function
#End Region

#Region "数字转中文人民币形式"
    '数字转换为中文人民币形式，支持最长为15位的整数部分加上两位小数
    '支持以万作为单位的。
    Public Function CUMoney(ByVal str As String) As String
        If str Is Nothing Then Return Nothing
        Dim temp() As String
        Dim RTStr As String

        temp = str.Split(".")
        ' With no point, or a fraction that evaluates to zero such as "12.00", the amount ends in
        ' 元整; otherwise ConvertXiaoShu appends the jiao and fen. "12.50" yields 壹拾贰元伍角 and "12.05"
        ' yields 壹拾贰元零伍分.
        If temp.Length = 1 OrElse Val(temp(1)) = 0 Then
            RTStr = CUNumber(temp(0)) & "元整"
        Else
            RTStr = CUNumber(temp(0)) & "元"
            RTStr = RTStr & ConvertXiaoShu(temp(1))
        End If

        Return RTStr
    End Function
#End Region

#Region "阿拉伯数字转中文形式"
    '阿拉伯数字转中文形式，支持最长为15位的整数部分
    '转换使用大写汉字
    Public Function CUNumber(ByVal ValStr As String) As String
        ' Writes the integer part in four-digit groups from the right, joined by 万, 亿 and 兆, with
        ' 零 wherever a gap of zeros lies between groups. Any fraction follows 点, written digit by
        ' digit. Non-numeric input gives an empty string and any zero value gives 零.
        Dim TempStr As String = ""
        Dim TempValue As Long
        Dim thousand As String = ""
        Dim Last As String = ""
        Dim Result As String = ""
        Dim Units As String = "万亿兆"
        Dim xiaoshu As String = ""

        ValStr = ValStr.TrimEnd(".")
        If Not IsNumeric(ValStr) Then Return ""
        If Val(ValStr) = 0 Then Return "零"
        ' Val reads the text as a Double before flooring, which sets the precision of long integer
        ' parts. A negative value skips the integer part entirely.
        TempValue = Math.Floor(Val(ValStr))
        ' The fraction digits come from the text, not the floored value, so leading zeros such as
        ' those in "3.05" survive.
        If ValStr.IndexOf(".") >= 0 Then xiaoshu = ValStr.Substring(ValStr.IndexOf("."c) + 1)
        If TempValue > 0 Then
            ValStr = TempValue.ToString

            ' Four passes cover at most sixteen integer digits, and Units(i - 2) gives 万, 亿 and 兆
            ' to the second, third and fourth groups. For 10005, the first group "0005" parses to
            ' 5 and gives 伍, and the second group 1 gives 壹万.
            For i As Integer = 1 To 4
                thousand = Right(ValStr, 4)
                TempValue = Long.Parse(thousand)
                thousand = TempValue.ToString

                If i = 1 Then
                    Result = ConvertThousand(thousand)
                Else
                    TempStr = ""
                    If TempValue > 0 Then
                        TempStr = ConvertThousand(thousand) & Units(i - 2)
                    End If
                    If Result > "" Then
                        ' A 零 separates this group from the lower text when this group is zero,
                        ' when the lower group had fewer than four significant digits, or when
                        ' this group ends in 0. In 10005 the lower group "5" is short, so the
                        ' result is 壹万零伍. For 20000 the lower text is empty, so the result is just
                        ' 贰万.
                        If TempValue = 0 OrElse Last.Length < 4 OrElse thousand.EndsWith("0") Then
                            Result = TempStr & "零" & Result
                        Else
                            Result = TempStr & Result
                        End If
                    Else
                        Result = TempStr
                    End If
                End If
                Last = thousand
                If ValStr.Length > 4 Then
                    ValStr = ValStr.Substring(0, ValStr.Length - 4)
                Else
                    Exit For
                End If
            Next

            ' Zero groups can stack several 零 in a row, and two collapsing passes reduce runs of
            ' up to four to one.
            Result = Result.Replace("零零", "零")
            Result = Result.Replace("零零", "零")
        End If


        If xiaoshu > "" Then
            If Result = "" Then
                Result = "零点"
            Else
                Result = Result & "点"
            End If
            ' h counts the fraction's leading zeros, each written as 零, and CUNUM writes the
            ' remaining digits because CInt drops those zeros. "3.05" becomes 叁点零伍. The digits
            ' after the leading zeros must fit in an Integer, or CInt throws.
            Dim h As Integer = xiaoshu.Length - xiaoshu.TrimStart("0"c).Length
            If h > 0 Then
                Result = Result & "零".PadLeft(h, "零"c)
            End If
            If h < xiaoshu.Length Then Result = Result & CUNUM(CInt(xiaoshu))

        End If
        Return Result

    End Function

    '单个数字字符转换为中文大写
    Public Function CUDigit(ByVal x As Char) As String
        ' Non-numeric input returns Nothing; each digit 0–9 maps to its uppercase Chinese form.
        If Not IsNumeric(x) Then Return Nothing
        Dim RTStr As String = ""
        Select Case x
            Case "1"c
                RTStr = "壹"
            Case "2"c
                RTStr = "贰"
            Case "3"c
                RTStr = "叁"
            Case "4"c
                RTStr = "肆"
            Case "5"c
                RTStr = "伍"
            Case "6"c
                RTStr = "陆"
            Case "7"c
                RTStr = "柒"
            Case "8"c
                RTStr = "捌"
            Case "9"c
                RTStr = "玖"
            Case "0"c
                RTStr = "零"
        End Select
        Return RTStr

    End Function


    Private Function ConvertThousand(ByVal StrVal As String) As String
        ' Reversing puts the ones digit at index 0, so the case number is the digit's place. A
        ' zero in the tens or hundreds place adds 零 only when a nonzero lower digit already
        ' exists, and the replace after each digit keeps at most one 零. "1005" gives 壹仟零伍, "1500"
        ' gives 壹仟伍佰, and "10" gives 壹拾.
        StrVal = StrReverse(StrVal)
        Dim length As Integer = StrVal.Length
        Dim tempChar As Char
        Dim rtstr As String = ""
        For i As Integer = 0 To length - 1
            tempChar = StrVal.Chars(i)
            Select Case i
                Case 0
                    If Val(tempChar) > 0 Then
                        rtstr = CUDigit(StrVal.Chars(i))
                    End If
                Case 1
                    If Val(tempChar) > 0 Then
                        rtstr = CUDigit(StrVal.Chars(i)) & "拾" & rtstr
                    ElseIf rtstr > "" Then
                        rtstr = "零" & rtstr
                    End If
                Case 2
                    If Val(tempChar) > 0 Then
                        rtstr = CUDigit(StrVal.Chars(i)) & "佰" & rtstr
                    ElseIf rtstr > "" Then
                        rtstr = "零" & rtstr
                    End If
                Case 3
                    ' The thousands digit is written unconditionally; CUNumber passes groups
                    ' already parsed to a Long, so a four-character group never starts with 0.
                    ' Digits past the fourth place fall to the empty Case Else.
                    rtstr = CUDigit(StrVal.Chars(i)) & "仟" & rtstr
                Case Else

            End Select
            rtstr = rtstr.Replace("零零", "零")
        Next
        Return rtstr
    End Function

    Private Function ConvertXiaoShu(ByVal str As String) As String
        ' Only the first two fraction digits are read. A single digit ends in 角整, and any digits
        ' after the second are ignored.
        Dim Length As Integer = str.Length
        If Length = 1 Then
            Return CUDigit(str.Chars(0)) & "角整"
        Else
            ConvertXiaoShu = CUDigit(str.Chars(0)) & "角"
            ConvertXiaoShu = ConvertXiaoShu & CUDigit(str.Chars(1)) & "分"
            ' Removing 零分 drops an empty fen. Replacing 零角 with 零 keeps the gap marker when only
            ' fen is present, so "05" becomes 零伍分.
            ConvertXiaoShu = ConvertXiaoShu.Replace("零分", "")
            ConvertXiaoShu = ConvertXiaoShu.Replace("零角", "零")

        End If
    End Function
#End Region


#Region "将阿拉伯数字转换为英文表现形式"
    '将阿拉伯数字转换为英文表现形式,最大16位有效数字
    Public Function EUNumber(ByVal MyNumber As String) As String
        ' Index 1 of PowerUnits stays Nothing, which concatenates as empty text, so the lowest
        ' three-digit group gets no suffix. Groups are read from the right by ConvertHundreds, and
        ' all-zero groups add nothing.
        Dim PowerUnits(9) As String
        Dim Result As String = ""
        Dim ConvertIndex As Integer
        Dim Temp As String

        PowerUnits(2) = " Thousand "
        PowerUnits(3) = " Million "
        PowerUnits(4) = " Billion "
        PowerUnits(5) = " Trillion "
        PowerUnits(6) = " Quadrillion "

        ' The length is checked on the raw text before trimming, so surrounding spaces count
        ' toward the limit of 16.
        If MyNumber.Length > 16 Then
            MessageBox.Show("EUNumber不能转换超过16个有效数字的整数！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return ""
        End If

        ' Parsing and re-printing the Long strips leading zeros and surrounding spaces. Text that
        ' isn't a whole number returns an empty string without a message.
        If Long.TryParse(MyNumber.Trim, Nothing) Then
            MyNumber = Long.Parse(MyNumber.Trim).ToString()
        Else
            Return ""
        End If
        ConvertIndex = 1

        Do Until MyNumber = ""
            ' For 1234567 the groups 567, 234 and 1 give "One Million Two Hundred And Thirty Four
            ' Thousand Five Hundred And Sixty Seven".
            Temp = ConvertHundreds(Right(MyNumber, 3))
            If Temp <> "" Then
                Result = Temp & PowerUnits(ConvertIndex) & Result
            End If
            If Len(MyNumber) > 3 Then
                MyNumber = Left(MyNumber, Len(MyNumber) - 3)
            Else
                MyNumber = ""
            End If
            ConvertIndex = ConvertIndex + 1
        Loop

        Return (Result)

    End Function

    ''' <summary>
    ''' Splits the amount at the first point, writes up to two cent digits with ConvertTens and the
    ''' whole part with EUNumber, then adds singular or plural unit words. The two parts are joined
    ''' with And when both are present, so "21.35" gives "Twenty One Dollars And Thirty Five Cents".
    ''' </summary>
    Public Function EUMoney(ByVal MyNumber As String) As String
        Dim Result As String = ""
        Dim DollarsAndCents As String
        Dim Dollars As String
        Dim Cents As String



        MyNumber = Trim(MyNumber)


        Dim DecimalPlace As Integer = InStr(MyNumber, ".", CompareMethod.Text)

        If DecimalPlace > 0 Then
            ' Appending "00" and keeping two characters pads short fractions, so ".5" counts as
            ' fifty cents and ".05" as five. Digits past the second are ignored.
            Cents = Left(Mid(MyNumber, DecimalPlace + 1) & "00", 2)
            Result = ConvertTens(Cents)
            MyNumber = Trim(Left(MyNumber, DecimalPlace - 1))
        End If

        Dollars = EUNumber(MyNumber)
        ' An empty or zero whole part leaves Dollars empty, so only the cents phrase is returned.
        Select Case Dollars
            Case ""
                Dollars = ""
            Case "One"
                Dollars = "One Dollar"
            Case Else
                Dollars = Dollars & " Dollars"
        End Select

        Select Case Result
            Case ""
                Result = ""
            Case "One"
                Result = "One Cent"
            Case Else
                Result = Result & " Cents"
        End Select

        If Dollars > "" And Result > "" Then
            DollarsAndCents = Dollars & " And " & Result
        Else
            DollarsAndCents = Dollars & Result
        End If

        Return (DollarsAndCents)
    End Function

    ''' <summary>
    ''' Returns an empty string for an all-zero group. Otherwise it pads the group to three digits
    ''' and builds the hundreds, then the tens or units, adding And after Hundred whenever the last
    ''' two digits aren't 00; "105" gives "One Hundred And Five".
    ''' </summary>
    Private Function ConvertHundreds(ByVal MyNumber As String) As String
        Dim Result As String = ""

        If Val(MyNumber) = 0 Then
            Return ("")
        End If

        MyNumber = Right("000" & MyNumber, 3)

        If Left(MyNumber, 1) <> "0" Then
            Result = ConvertDigit(Left(MyNumber, 1)) & " Hundred "
            If Mid(MyNumber, 2) <> "00" Then
                Result = Result & "And "
            End If
        End If

        ' A nonzero tens digit sends both digits to ConvertTens for teens and tens words;
        ' otherwise only the units digit is written.
        If Mid(MyNumber, 2, 1) <> "0" Then
            Result = Result & ConvertTens(Mid(MyNumber, 2))
        Else
            Result = Result & ConvertDigit(Mid(MyNumber, 3))
        End If

        Return (Trim(Result))
    End Function

    ''' <summary>
    ''' Expects two digit characters. A leading 1 selects the teens word, any other leading digit
    ''' gives its tens word followed by the units word, and a leading 0 leaves only the units word.
    ''' </summary>
    Private Function ConvertTens(ByVal MyTens As String) As String
        Dim Result As String = ""
        If Val(Left(MyTens, 1)) = 1 Then
            Select Case Val(MyTens)
                Case 10
                    Result = "Ten"
                Case 11
                    Result = "Eleven"
                Case 12
                    Result = "Twelve"
                Case 13
                    Result = "Thirteen"
                Case 14
                    Result = "Fourteen"
                Case 15
                    Result = "Fifteen"
                Case 16
                    Result = "Sixteen"
                Case 17
                    Result = "Seventeen"
                Case 18
                    Result = "Eighteen"
                Case 19
                    Result = "Nineteen"
            End Select
        Else
            Select Case Val(Left(MyTens, 1))
                Case 2
                    Result = "Twenty "
                Case 3
                    Result = "Thirty "
                Case 4
                    Result = "Forty "
                Case 5
                    Result = "Fifty "
                Case 6
                    Result = "Sixty "
                Case 7
                    Result = "Seventy "
                Case 8
                    Result = "Eighty "
                Case 9
                    Result = "Ninety "
            End Select
            Result = Result & ConvertDigit(Right(MyTens, 1))
        End If
        Return (Result)
    End Function

    Private Function ConvertDigit(ByVal MyDigit As String) As String
        Dim Result As String
        ' Zero and non-digits give an empty string, which drops zero places from the callers'
        ' output.
        Select Case Val(MyDigit)
            Case 1
                Result = "One"
            Case 2
                Result = "Two"
            Case 3
                Result = "Three"
            Case 4
                Result = "Four"
            Case 5
                Result = "Five"
            Case 6
                Result = "Six"
            Case 7
                Result = "Seven"
            Case 8
                Result = "Eight"
            Case 9
                Result = "Nine"
            Case Else
                Result = ""
        End Select
        Return (Result)
    End Function
#End Region

#Region "半角字符转全角"
    '半角字符转全角
    Function StrToWide(ByVal Val As String) As String
        Return StrConv(Val, VbStrConv.Wide)
    End Function
#End Region

#Region "全角字符转半角"
    '全角字符转半角
    Function StrToNarrow(ByVal Val As String) As String
        Return StrConv(Val, VbStrConv.Narrow)
    End Function
#End Region

#Region "转换为简体中文"
    '将汉字转换为简体汉字
    Function StrToSimplified(ByVal Val As String) As String
        Return StrConv(Val, VbStrConv.SimplifiedChinese)
    End Function
#End Region

#Region "转换为繁体中文"
    '将汉字转换为繁体汉字
    Function StrToTraditional(ByVal Val As String) As String
        Return StrConv(Val, VbStrConv.TraditionalChinese)
    End Function
#End Region

#Region "将字符串各单词的首字母改为大写"
    '将字符串各单词的首字母改为大写
    Function StrToTitleCase(ByVal val As String) As String
        ' ToTitleCase follows the current thread's culture and leaves words written entirely in
        ' capitals unchanged.
        Return System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(val)
    End Function
#End Region

#Region "转换为二进制"
    '将整数转换为二进制
    Function DecToBin(ByVal Dec As Long) As String
        Dim Result As String = ""
        ' Repeated division by 2 builds the bits from lowest to highest, so 6 gives "110". Zero
        ' and negative values never enter the loop, so they give an empty string.
        While Dec > 0
            Result = Dec Mod 2 & Result
            Dec = Dec \ 2
        End While
        Return Result
    End Function
#End Region

#Region "转换为十六进制"
    '将整数转换为十六进制
    Function DecToHex(ByVal Dec As Long) As String
        Return Hex(Dec)
    End Function
#End Region

#Region "转换为八进制"
    '将整数转换为八进制
    Function DecToOct(ByVal Dec As Long) As String
        Return Oct(Dec)
    End Function
#End Region

#Region "十六进制转换为十进制"
    '将十六进制整数转换为十进制整数
    Function HexToDec(ByVal Val As String) As Long
        ' Throws FormatException on characters outside the base; OctToDec and BinToDec below
        ' behave the same way.
        Return Convert.ToInt64(Val, 16)
    End Function
#End Region

#Region "八进制转换为十进制"
    '将八进制整数转换为十进制整数
    Function OctToDec(ByVal Val As String) As Long
        Return Convert.ToInt64(Val, 8)
    End Function
#End Region

#Region "二进制转换为十进制"
    '将二进制整数转换为十进制整数
    Function BinToDec(ByVal Val As String) As Long
        Return Convert.ToInt64(Val, 2)
    End Function
#End Region

#Region "数字逐位转换为中文"
    '数字逐位转换为中文大写，如：2016→贰零壹陆
    Public Function CUNUM(ByVal val As Integer) As String
        ' Each character of the decimal text indexes Chi, so a negative value's minus sign makes
        ' Integer.Parse throw. Index 10 of Chi is never reached.
        Dim Numbers As String = val.ToString
        Dim RTStr As String = ""
        Dim Chi As String = "零壹贰叁肆伍陆柒捌玖拾"

        For Each x As Char In Numbers
            RTStr = RTStr & Chi(Integer.Parse(x))
        Next
        CUNUM = RTStr
    End Function

    '数字逐位转换为中文小写，如：2016→二零一六
    Public Function CLNUM(ByVal val As Integer) As String
        Dim Numbers As String = val.ToString
        Dim RTStr As String = ""
        Dim Chi As String = "零一二三四五六七八九十"

        For Each x As Char In Numbers
            RTStr = RTStr & Chi(Integer.Parse(x))
        Next
        CLNUM = RTStr
    End Function

#End Region

#Region "取得两个日期之间的年月日"
    ''' <summary>
    ''' Returns, through the ByRef arguments, the whole years, then months, then remaining days from
    ''' the earlier date to the later. The dates are swapped first when needed, so argument order
    ''' doesn't matter.
    ''' </summary>
    Public Sub DateYMD(ByVal dt1 As Date, ByVal dt2 As Date, ByRef y As Integer, ByRef m As Integer, ByRef d As Integer)
        ' 取得年月日
        Dim t As Date
        If dt1 > dt2 Then
            t = dt1
            dt1 = dt2
            dt2 = t
        End If
        y = dt2.Year - dt1.Year
        m = dt2.Month - dt1.Month
        ' If adding the raw year difference overshoots, one year is borrowed into months. A start
        ' in month 11 and an end in month 2 of the next year gives y=1, m=-9, which becomes y=0,
        ' m=3.
        If dt1.AddMonths(y * 12) > dt2 Then
            y = y - 1
            m = m + 12
        End If
        ' AddMonths clamps to the month's last day, so a start on the 31st steps to the 30th in
        ' shorter months. If the full month count still lands past dt2, one month is dropped so
        ' the day count stays non-negative.
        If dt1.AddMonths(y * 12 + m) > dt2 Then m = m - 1
        t = dt1.AddMonths(y * 12 + m)

        ' CInt rounds the remaining span, so time-of-day parts are rounded to whole days rather
        ' than truncated.
        d = CInt((dt2 - t).TotalDays)

    End Sub

#End Region




End Module
