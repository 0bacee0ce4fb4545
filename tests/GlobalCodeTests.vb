' 008: the global code, called with the start's call command.
Imports Xunit

''' <summary>
''' Each test calls one global function through the call command and compares the trimmed output.
''' The output is a [Result] line, or one [ByRef] line per ByRef argument.
''' </summary>
Public Class GlobalCodeTests
    ''' <summary>
    ''' This is a field initialiser, and xUnit makes a new class instance per test, so each test
    ''' gets its own Session.
    ''' </summary>
    Private ReadOnly S As New Session

    Private Function Result(ByVal command As String) As String
        ' Trim drops the trailing line break so that whole-line equality works.
        Return S.Run("call " & command).Trim()
    End Function

    <Fact>
    Public Sub Pinyin()
        Assert.Equal("[Result] zhong guoA", Result("GetPY 中国A"))
        ' The syllable for 绿 keeps its ü.
        Assert.Equal("[Result] lü", Result("GetPY 绿"))
    End Sub

    <Fact>
    Public Sub Fraction()
        Assert.Equal("[Result] 3/4", Result("Fract 0.75"))
        ' The second argument is a tolerance: 3.142857 within 0.0001 gives 22/7.
        Assert.Equal("[Result] 22/7", Result("Fract 3.142857 0.0001"))
    End Sub

    <Fact>
    Public Sub IdentityNumbers()
        ' The birth date comes from digits 7 to 14 of the 18-digit number, here 19900307.
        Assert.Equal("[Result] 1990-03-07 00:00:00", Result("ReadBirthDay 110101199003074514"))
        Assert.Equal("[Result] True", Result("ValidPIN 110101199003074514"))
        ' Changing only the final check digit turns the result False.
        Assert.Equal("[Result] False", Result("ValidPIN 110101199003074515"))
        Assert.Equal("[Result] 男", Result("ReadSex 110101199003074514"))
        ' The sex comes from the 17th digit of an 18-digit number (1, odd, so 男) or the last digit
        ' of a 15-digit one (2, even, so 女). Any other length gives an empty result.
        Assert.Equal("[Result] 女", Result("ReadSex 110101900307452"))
        Assert.Equal("[Result]", Result("ReadSex 12345"))
    End Sub

    <Fact>
    Public Sub ChineseDates()
        Assert.Equal("[Result] 贰零贰肆年拾贰月贰拾伍日", Result("CUDate 2024-12-25"))
        Assert.Equal("[Result] 二○二四年十二月二十五日", Result("CLDate 2024-12-25"))
        Assert.Equal("[Result] 贰零贰叁年零壹月壹拾伍日", Result("CCDate 2023-01-15"))
        ' CCDate pads the month and day as well, so 10 becomes 零壹拾 and 20 becomes 零贰拾.
        Assert.Equal("[Result] 贰零贰叁年零壹拾月零贰拾日", Result("CCDate 2023-10-20"))
    End Sub

    <Fact>
    Public Sub Digit()
        Assert.Equal("[Result] 3", Result("GetDigit 123.4 0"))
        ' Position 0 is the units digit of 123.4, so positions 0, 1 and 2 give 3, 2 and 1.
        ' Position 3, past the leading digit, gives ￥.
        Assert.Equal("[Result] ￥", Result("GetDigit 123.4 3"))
        Assert.Equal("[Result] 4", Result("GetDigit 123.4 -1"))
        ' Negative positions reach the decimals: -1 gives 4, and -2 gives 0 because there is no
        ' second decimal.
        Assert.Equal("[Result] 0", Result("GetDigit 123.4 -2"))
    End Sub

    <Fact>
    Public Sub ChineseNumbers()
        ' CCNumber puts 零 before a single digit.
        Assert.Equal("[Result] 零伍", Result("CCNumber 5"))
        Assert.Equal("[Result] 壹仟贰佰叁拾肆元伍角陆分", Result("CUMoney 1234.56"))
        Assert.Equal("[Result] 壹万零伍", Result("CUNumber 10005"))
        ' Ten to the twelfth is written 兆, and the zero group between 兆 and the next group becomes
        ' a single 零.
        Assert.Equal("[Result] 壹兆零伍仟陆佰柒拾捌万壹仟贰佰叁拾肆", Result("CUNumber 1000056781234"))
        Assert.Equal("[Result] 叁点零伍", Result("CUNumber 3.05"))
        Assert.Equal("[Result] 柒", Result("CUDigit 7"))
        Assert.Equal("[Result] 肆伍", Result("CUNUM 45"))
        Assert.Equal("[Result] 四五", Result("CLNUM 45"))
    End Sub

    <Fact>
    Public Sub EnglishNumbers()
        Assert.Equal("[Result] One Million Two Hundred And Thirty Four Thousand Five Hundred And Sixty Seven", Result("EUNumber 1234567"))
        ' The double space before Cents is part of the expected text.
        Assert.Equal("[Result] Twelve Dollars And Fifty  Cents", Result("EUMoney 12.5"))
        ' Seventeen significant digits exceed the limit, and this is reported by message box
        ' rather than as a result.
        Assert.Contains("[MessageBox] 提示: EUNumber不能转换超过16个有效数字的整数", Result("EUNumber 12345678901234567"))
    End Sub

    <Fact>
    Public Sub StringConversions()
        Assert.Equal("[Result] ａｂｃ", Result("StrToWide abc"))
        Assert.Equal("[Result] ABC", Result("StrToNarrow ＡＢＣ"))
        Assert.Equal("[Result] 汉语", Result("StrToSimplified 漢語"))
        Assert.Equal("[Result] 漢語", Result("StrToTraditional 汉语"))
        Assert.Equal("[Result] Hello World", Result("StrToTitleCase hello world"))
    End Sub

    <Fact>
    Public Sub Bases()
        Assert.Equal("[Result] 1010", Result("DecToBin 10"))
        Assert.Equal("[Result] FF", Result("DecToHex 255"))
        Assert.Equal("[Result] 10", Result("DecToOct 8"))
        Assert.Equal("[Result] 10", Result("BinToDec 1010"))
        Assert.Equal("[Result] 255", Result("HexToDec FF"))
        Assert.Equal("[Result] 8", Result("OctToDec 10"))
    End Sub

    <Fact>
    Public Sub YearsMonthsDays()
        ' From 2020-01-31 to 2020-03-01 counts as zero years, one month and one day. Line endings
        ' are normalised before comparing.
        Assert.Equal("[ByRef] y=0" & vbLf & "[ByRef] m=1" & vbLf & "[ByRef] d=1", Result("DateYMD 2020-03-01 2020-01-31").Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub MD5()
        Assert.Equal("[Result] 900150983cd24fb0d6963f7d28e17f72", Result("MD5 abc 32"))
        ' The 16-character form is characters 9 to 24 of the 32-character digest.
        Assert.Equal("[Result] 3cd24fb0d6963f7d", Result("MD5 abc 16"))
        Assert.Equal("[Result] 615db57aa314529aaa0fbe95b3e95bd3", Result("MD5 张三 32"))
    End Sub

    <Fact>
    Public Sub ComputerInformation()
        ' Total memory is read in kB from the first line of /proc/meminfo and rounded to whole
        ' gigabytes, so this test needs Linux.
        Dim kb = CLng(IO.File.ReadAllLines("/proc/meminfo")(0).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1))
        Assert.Equal("[Result] " & Math.Round(kb / 1024 / 1024) & "GB", Result("Computer.GetPhisicalMemory"))
        ' Exactly two processors are written 双核; any other count is the number followed by 核.
        Assert.Equal("[Result] " & If(Environment.ProcessorCount = 2, "双核", Environment.ProcessorCount & "核"), Result("Computer.GetCPU_Count"))
        Assert.Matches("^\[Result\] \d+[KMGTP]?B", Result("Computer.GetDiskSize"))
        Assert.Matches("^\[Result\] \d+\*\d+$", Result("Computer.GetFenbianlv"))
        ' The expected system name is PRETTY_NAME from /etc/os-release with its quotes removed.
        Assert.Contains(IO.File.ReadAllLines("/etc/os-release").First(Function(l) l.StartsWith("PRETTY_NAME=")).Substring(12).Trim(""""c), Result("Computer.GetOS_Version"))
        ' 8589934592 divided by 1024 three times is 8.
        Assert.Equal("[Result] 8GB", Result("commonUtlity.ToGB 8589934592 1024"))
    End Sub

    <Fact>
    Public Sub ThreadSubHandsOnToAProjectFunction()
        ' The call passes on to a project function that does not exist, so the error surfaces as
        ' an ArgumentException.
        Assert.Equal("[Error] ArgumentException: 没有此函数: 多线程操作", Result("thread_sub1 x"))
    End Sub
End Class
