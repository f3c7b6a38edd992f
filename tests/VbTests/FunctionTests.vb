' Tests of part 004's shared functions, called as the project's expressions call them.
Public Class FunctionTests
    <Test> Public Sub ChineseMoneyAndNumbers()
        OpenProject()
        Equal("壹仟贰佰叁拾肆元伍角", CUMoney("1234.50"))
        Equal("壹万零伍", CUNumber("10005"))
        Equal("零伍", CCNumber("5"))
        Equal("柒", CUDigit("7"c))
        Equal("贰零壹陆", CUNUM(2016))
        Equal("二零一六", CLNUM(2016))
        Equal("1"c, GetDigit("123.45", 2))
        Equal("￥"c, GetDigit("123.45", 3))
        ' The module loaded with its ImageList (19 images from the project's images).
        Dim images = CType(Reflection.Assembly.Load("Part004").GetType("UserCode").GetField("ImageList").GetValue(Nothing), ImageList)
        Equal(19, images.Images.Count)
    End Sub

    <Test> Public Sub ChineseDates()
        Equal("贰零零贰年捌月拾捌日", CUDate(#2002-08-18#))
        Equal("二○○二年八月十八日", CLDate(#2002-08-18#))
        Equal("贰零零贰年零捌月壹拾捌日", CCDate(#2002-08-18#))
        Dim y, m, d As Integer
        DateYMD(#2021-03-01#, #2020-01-31#, y, m, d)
        Equal("1 1 1", y & " " & m & " " & d)
    End Sub

    <Test> Public Sub IdentityNumbers()
        Check(ValidPIN("11010519491231002X"), "valid number refused")
        Check(Not ValidPIN("110105194912310021"), "wrong check digit accepted")
        Check(Not ValidPIN("1101051949123100"), "short number accepted")
        Equal(#1949-12-31#, ReadBirthDay("11010519491231002X"))
        Equal("女", ReadSex("11010519491231002X"))
    End Sub

    <Test> Public Sub English()
        Equal("One Dollar And One Cent", EUMoney("1.01"))
        Equal("Twelve Thousand Three Hundred And Forty Five", EUNumber("12345"))
        Equal("One Quadrillion Five", EUNumber("1000000000000005"))
        Answer(DialogResult.OK)
        Equal("", EUNumber("12345678901234567"))
        Equal("EUNumber不能转换超过16个有效数字的整数！", LastMessage)
    End Sub

    <Test> Public Sub Pinyin()
        Check(Asc("中"c) < 0, "not a double-byte system code page (LANG=zh_CN.GBK)")
        Equal("zhōng guóA", GetPY("中国A"))
        Equal("ab1", GetPY("ab1", True))
    End Sub

    <Test> Public Sub BasesFractionsText()
        Equal("110", DecToBin(6))
        Equal("FF", DecToHex(255))
        Equal("10", DecToOct(8))
        Equal(255L, HexToDec("ff"))
        Equal(15L, OctToDec("17"))
        Equal(6L, BinToDec("110"))
        Equal("3/4", Fract(0.75))
        Equal("ａｂ１", StrToWide("ab1"))
        Equal("ab1", StrToNarrow("ａｂ１"))
        Equal("国语", StrToSimplified("國語"))
        Equal("國語會計開票個萬", StrToTraditional("国语会计开票个万"))
        Equal("Hello World", StrToTitleCase("hello world"))
    End Sub
End Class
