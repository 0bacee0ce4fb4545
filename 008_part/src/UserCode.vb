Option Compare Text

Public Module UserCode
    Public jqm As String
    Public _name As String

#Region "拼音"
    ''' <summary>
    ''' With Initial set, the work goes to GetPY2 and yields one initial per character. Otherwise
    ''' each character that is a letter with a negative Asc value is converted through chs2py, and
    ''' every other character is copied as is. A space goes before each converted character unless
    ''' nothing has been written yet, so "ab" followed by one such character gives "ab", a space,
    ''' then its pinyin; characters copied after it get no separator.
    ''' </summary>
    Function GetPY(ByVal Val As String, Optional ByVal Initial As Boolean = False) As String
        '获取拼音码,Val指定中文字符串,Initial指定是否只取首字母
        Dim Result As String = ""
        If Initial = True Then
            Return GetPY2(Val)
        End If
        For Each c As Char In Val
            If Char.IsLetter(c) AndAlso Asc(c) < 0 Then
                If Not Result = "" Then Result += " "
                Dim py As String = Foxtable.chs2py.convert(c)
                ' If the converter returns an empty string, the original character is kept, so no
                ' input character disappears from the output.
                If py > "" Then Result += py Else Result += c
            Else
                Result += c
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Walks the string one character at a time and lets GetGbkX map each one. GetGbkX returns
    ''' either a single letter or the character itself, so the output has as many characters as the
    ''' input.
    ''' </summary>
    Function GetPY2(ByVal strWords As String) As String
        Dim i As Integer
        Dim Result As String = "" ' 声明返回值字符串
        Dim singleChar As String = ""

        ' 按Ansi方法求出各汉字拼音的首个字母
        For i = 0 To strWords.Length - 1
            singleChar = strWords.Substring(i, 1)
            Result += GetGbkX(singleChar)
        Next
        ' 返回汉字的首个拼音字母。
        Return Result
    End Function

    ''' <summary>
    ''' Finds the first boundary character that the input sorts before. Anything before the first
    ''' boundary, or at or after the last one, is returned unchanged; anything between two
    ''' consecutive boundaries gets the letter of the lower range. The first match wins, so the
    ''' checks must stay in ascending boundary order. No branch returns I, U or V, and CompareTo
    ''' uses the current culture's ordering, not Option Compare Text.
    ''' </summary>
    Private Function GetGbkX(ByVal str As String) As String
        If str.CompareTo("吖") < 0 Then Return str
        If str.CompareTo("八") < 0 Then Return "A"
        If str.CompareTo("嚓") < 0 Then Return "B"
        If str.CompareTo("咑") < 0 Then Return "C"
        If str.CompareTo("妸") < 0 Then Return "D"
        If str.CompareTo("发") < 0 Then Return "E"
        If str.CompareTo("旮") < 0 Then Return "F"
        If str.CompareTo("铪") < 0 Then Return "G"
        If str.CompareTo("讥") < 0 Then Return "H"
        If str.CompareTo("咔") < 0 Then Return "J"
        If str.CompareTo("垃") < 0 Then Return "K"
        If str.CompareTo("嘸") < 0 Then Return "L"
        If str.CompareTo("拏") < 0 Then Return "M"
        If str.CompareTo("噢") < 0 Then Return "N"
        If str.CompareTo("妑") < 0 Then Return "O"
        If str.CompareTo("七") < 0 Then Return "P"
        If str.CompareTo("亽") < 0 Then Return "Q"
        If str.CompareTo("仨") < 0 Then Return "R"
        If str.CompareTo("他") < 0 Then Return "S"
        If str.CompareTo("哇") < 0 Then Return "T"
        If str.CompareTo("夕") < 0 Then Return "W"
        If str.CompareTo("丫") < 0 Then Return "X"
        If str.CompareTo("帀") < 0 Then Return "Y"
        If str.CompareTo("咗") < 0 Then Return "Z"
        Return str
    End Function

#End Region
#Region "分数"
    ''' <summary>
    ''' Expands V as a continued fraction term by term and returns the latest convergent as
    ''' "numerator/denominator". Each pass takes the integer part a, forms the next convergent with
    ''' p = a*p1 + p0 and q = a*q1 + q0, where m/x hold the previous pair and lastm/lastB the one
    ''' before. It stops when the remainder is below EPS or the convergent is within Precision of V;
    ''' otherwise it inverts the remainder for the next term. At most 31 terms are computed.
    ''' </summary>
    Function Fract(ByVal V As Double, Optional ByVal Precision As Double = 0.001) As String
        '求分数
        '用[a1,a2,a3...] 这样的序列表示一个连分数的好处在于,可以让你比较轻松理解便于推导.

        Const N As Long = 30            '  N = 要求计算的连分数的项数。
        Const EPS As Double = 0.000001
        Dim a As Long                   '  每一项的连分数表示的整数部分
        Dim a1 As Double                '  临时存储计算的中间变量，用于循环。

        Dim k As Long
        Dim mint As Long                '  每次计算的分子.
        Dim m As Long                   '  上一项分数的分子.
        Dim b As Long                   '  每次计算的分母.
        Dim x As Long                   '  上一项分数的分母.
        Dim lastB As Long               '  再上一项分数的分母.
        Dim lastm As Long               '  再上一项分数的分子.

        ' Seeding the previous convergent as 1/0 and the one before as 0/1 makes the first pass
        ' produce a/1, the integer part of V.
        a1 = V
        m = 1
        x = 0
        lastm = 0
        lastB = 1
        ' Example V = 0.75: the terms 0, 1, 3 give the convergents 0/1, 1/1 and 3/4, and after the
        ' third term the remainder is below EPS, so "3/4" is returned. For pi with the default
        ' Precision, 22/7 is off by about 0.00126, so the loop goes on to 333/106, which is off by
        ' about 0.00008, and returns that.
        For k = 0 To N
            ' The Double from Math.Floor is stored in a Long by implicit conversion; because it is
            ' the floor, a1 - a always lies in [0, 1), even for negative V.
            a = Math.Floor(a1)
            a1 = a1 - a
            mint = m * a + lastm
            b = x * a + lastB
            lastm = m
            lastB = x
            m = mint
            x = b
            ' Ending on a near-zero remainder keeps 1 / a1 from producing a huge next term for
            ' values whose expansion is already exact.
            If a1 < EPS Then Exit For
            If (Math.Abs(V - mint / b) < Precision) Then Exit For
            a1 = 1 / a1
        Next
        Return CStr(mint) & "/" & CStr(b)
    End Function
#End Region
#Region "身份证"
#Region "读出生日方法"
    ''' <summary>
    ''' Reads the date digits of an ID number through 1-based Mid. With 15 characters, positions 7
    ''' to 12 are a two-digit year, month and day; with 18 characters, positions 7 to 14 are a
    ''' four-digit year, month and day. The pieces are joined with "-" and parsed only if IsDate
    ''' accepts them. Any other length or an unparsable date leaves the Date default value, which is
    ''' returned unchanged.
    ''' </summary>
    Function ReadBirthDay(ByVal strNo As String) As Date
        '以下为读出生日方法
        Dim rBirthDate As Date
        If Len(strNo) = 15 Then
            If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
                rBirthDate = Date.Parse(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2))
            End If
        ElseIf Len(strNo) = 18 Then
            If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
                rBirthDate = Date.Parse(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2))
            End If
        End If
        ' Date.Parse may resolve a two-digit year into the future; such a date is moved back 100
        ' years and read as the previous century.
        If rBirthDate > Date.Today Then
            rBirthDate = rBirthDate.AddYears(-100)
        End If
        Return rBirthDate
    End Function
#End Region

#Region "验证身份证"
    ''' <summary>
    ''' Accepts only 18-character numbers. Each of the first 17 characters is multiplied by its
    ''' weight in AW, the sum is reduced mod 11, and the remainder indexes VC to give the expected
    ''' 18th character. Example: a weighted sum of 100 leaves 1, so the last character must be VC(1)
    ''' = "0", while a remainder of 2 requires "X". A non-digit among the first 17 makes CInt throw
    ''' instead of returning False.
    ''' </summary>
    Function ValidPIN(ByVal Pin As String) As Boolean
        '“10×7+9×9+8×10+7×5+6×8+5×4+4×2+3×1+2×6+1×3+0×7+9×9+8×10+7×5+6×8+5×4+4×2+1” 
        If Pin.Length <> 18 Then
            Return False
        End If
        '进行模11校验
        Dim AW As Integer()
        AW = New Integer() {7, 9, 10, 5, 8, 4, 2, 1, 6, 3, 7, 9, 10, 5, 8, 4, 2}
        Dim VC As String = "10X98765432"
        Dim i As Integer
        Dim sum As Integer
        Dim ch As String
        For i = 0 To 16
            ch = Pin(i)
            sum += CInt(ch) * AW(i)
        Next
        sum = sum Mod 11
        Return VC(sum) = Pin(17)
    End Function
#End Region

#Region "读出性别"
    ''' <summary>
    ''' Applies the same length and date checks as ReadBirthDay, then reads the sex digit: the last
    ''' character for 15-character numbers, the 17th for 18-character ones. An even digit returns 女
    ''' and an odd one 男. Failing either check returns an empty string, and a non-digit in that
    ''' position makes Integer.Parse throw.
    ''' </summary>
    Function ReadSex(ByVal strNo As String) As String
        Dim isFemale As Boolean
        If Len(strNo) = 15 Then
            If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
                isFemale = Integer.Parse(Right(strNo, 1)) Mod 2 = 0
                Return IIf(isFemale, "女", "男").ToString
            End If
        ElseIf Len(strNo) = 18 Then
            If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
                isFemale = Integer.Parse(Mid(strNo, 17, 1)) Mod 2 = 0
                Return IIf(isFemale, "女", "男").ToString
            End If
        End If
        Return ""
    End Function
#End Region
#End Region
#Region "日期转换"
    ''' <summary>
    ''' CUDate and CLDate differ only in the 11-character table they pass to CDateVal: entries 0 to
    ''' 9 are the digits and entry 10 is the ten character.
    ''' </summary>
    Function CUDate(ByVal dt As Date) As String
        '将日期转成大写日期
        Return CDateVal(dt, "零壹贰叁肆伍陆柒捌玖拾")
    End Function

    ''' <summary>
    ''' The zero here is ○, unlike the 零 that CLNUM uses for the same lowercase style.
    ''' </summary>
    Function CLDate(ByVal dt As Date) As String
        '将日期转成小写日期
        Return CDateVal(dt, "○一二三四五六七八九十")
    End Function

    ''' <summary>
    ''' Writes a date in the financial capital style: the year digit by digit, the month and day
    ''' always with at least two characters. Months 1 to 9 get a leading 零, month 10 becomes 零壹拾,
    ''' and 11 and 12 become 壹拾 plus the ones digit. Days 1 to 9 get 零; days 10, 20 and 30 become 零,
    ''' then the tens digit, then 拾; other days become tens digit, 拾 and ones digit, so 15 gives 壹拾伍
    ''' and 20 gives 零贰拾.
    ''' </summary>
    Function CCDate(ByVal dt As Date)
        '将日期转成财务专用大写
        Dim CNUM As String = "零壹贰叁肆伍陆柒捌玖拾"
        Dim Year As Integer = dt.Year
        Dim Month As Integer = dt.Month
        Dim Day As Integer = dt.Day
        Dim strYear As String
        Dim strMonth As String
        Dim strDay As String
        Dim Temp As String = Year.ToString
        Dim index As Integer

        strYear = ""
        strMonth = ""
        strDay = ""
        For index = 0 To Temp.Length - 1
            ' Each year character is parsed back to a digit and used as an index into CNUM, so a
            ' four-digit year becomes four numerals, with 零 for any zero digit.
            strYear = strYear & CNUM(Integer.Parse(Temp(index)))
        Next

        '处理月份
        If Month < 10 Then
            strMonth = "零" + CNUM(Month)
        ElseIf Month = 10 Then
            strMonth = "零壹拾"
        Else
            strMonth = "壹拾" & CNUM(Month Mod 10)
        End If

        '处理天数
        If Day < 10 Then
            strDay = "零" + CNUM(Day)
        ElseIf Day Mod 10 = 0 Then
            ' Mid is 1-based, so Day \ 10 + 1 picks the tens numeral: for day 20, 20 \ 10 + 1 = 3,
            ' the third character, 贰.
            strDay = "零" + Mid(CNUM, Day \ 10 + 1, 1) & "拾"
        Else
            strDay = Mid(CNUM, Day \ 10 + 1, 1) & "拾"
            If Day Mod 10 > 0 Then
                strDay = strDay & Mid(CNUM, Day Mod 10 + 1, 1)
            End If
        End If

        Return strYear & "年" & strMonth & "月" & strDay & "日"

    End Function

    ''' <summary>
    ''' Converts with a table whose index equals the digit and whose index 10 is ten. The year is
    ''' written digit by digit. Months 11 and 12 become ten plus the ones digit. Days 10 to 19 start
    ''' with ten alone and days 20 to 31 with the tens digit and then ten, and a nonzero ones digit
    ''' is appended. With the lowercase table, 15 gives 十五, 20 gives 二十 and 31 gives 三十一.
    ''' </summary>
    Private Function CDateVal(ByVal dt As Date, ByVal Numbers As String) As String
        Dim Year As Integer = dt.Year
        Dim Month As Integer = dt.Month
        Dim Day As Integer = dt.Day
        Dim strYear As String
        Dim strMonth As String
        Dim strDay As String
        Dim Temp As String = Year.ToString
        Dim index As Integer

        strYear = ""
        strMonth = ""
        strDay = ""
        For index = 0 To Temp.Length - 1
            strYear = strYear & Numbers(Integer.Parse(Temp(index)))
        Next

        '处理月份
        If Month < 10 Then
            strMonth = Numbers(Month)
        ElseIf Month = 10 Then
            strMonth = Numbers(10)
        Else
            strMonth = Numbers(10) & Numbers(Month Mod 10)
        End If

        '处理天数
        If Day < 10 Then
            strDay = Numbers(Day)
        Else
            If Day \ 10 = 1 Then
                strDay = Numbers(10)
            Else
                strDay = Numbers(Day \ 10) & Numbers(10)
            End If
            If Day Mod 10 > 0 Then
                strDay = strDay & Numbers(Day Mod 10)
            End If
        End If

        Return strYear & "年" & strMonth & "月" & strDay & "日"

    End Function
#End Region
#Region "GetDigit"
    ''' <summary>
    ''' Picks one character out of a number string. The integer part is reversed, so Position 0 is
    ''' the units digit, 1 the tens, and so on. A Position equal to the integer length returns
    ''' Symbol, just left of the top digit; anything farther returns Nothing, which is Chr(0) for a
    ''' Char. Negative positions read the fraction: -1 is the first decimal and -2 the second, with
    ''' "0" when that decimal is absent. Example "123.4": 0 gives "3", 2 gives "1", 3 gives "￥", 4
    ''' gives Nothing, -1 gives "4" and -2 gives "0".
    ''' </summary>
    Function GetDigit(ByVal Str As String, ByVal Position As Integer, Optional ByVal Symbol As Char = "￥"c) As Char
        Dim strparts() As String

        If Str = "" Then Return Nothing

        strparts = Str.Split("."c)

        ' An empty integer part, as in ".5", sends every non-negative position past this branch to
        ' the final Nothing.
        If strparts(0).Length > 0 And Position >= 0 Then
            strparts(0) = StrReverse(strparts(0))
            If strparts(0).Length > Position Then
                Return strparts(0)(Position)
            ElseIf strparts(0).Length = Position Then
                Return Symbol
            Else
                Return Nothing
            End If
        ElseIf strparts.Length > 1 And Position < 0 Then
            If strparts(1).Length >= Math.Abs(Position) Then
                Return strparts(1)(Math.Abs(Position) - 1)
            Else
                Return "0"
            End If
        ElseIf Position < 0 Then
            Return "0"
        Else
            Return Nothing
        End If
    End Function
#End Region


#Region "数字转换"
#Region "转换通用"
#Region "中文数字转成大小写"
    ''' <summary>
    ''' Returns non-numeric input unchanged. Numeric input goes through CUNumber, and a value from 1
    ''' to 9 after CLng gets a leading 零, so "5" gives 零伍 while "15" gives 壹拾伍.
    ''' </summary>
    Function CCNumber(ByVal ValStr As String) As String
        '将小写数字转中文数字
        If IsNumeric(ValStr) Then
            Dim val As Long
            val = CLng(ValStr)
            Dim Result As String
            Result = CUNumber(ValStr)
            If val > 0 And val < 10 Then
                Result = "零" & Result
            End If
            Return Result
        Else
            Return ValStr
        End If
    End Function

    ''' <summary>
    ''' Writes an amount in capital numerals with 元: the integer part goes through CUNumber and a
    ''' nonzero fraction through ConvertXiaoShu. Example: "12" and "12.00" both give 壹拾贰元整, "12.5"
    ''' gives 壹拾贰元伍角整 and "12.05" gives 壹拾贰元零伍分. Nothing returns Nothing.
    ''' </summary>
    Function CUMoney(ByVal str As String) As String
        Dim parts() As String
        Dim Result As String

        If str Is Nothing Then
            Return Nothing
        End If

        parts = str.Split("."c)

        '取小数点后面2位
        If parts.Length = 1 OrElse Val(parts(1)) = 0 Then
            Return CUNumber(parts(0)) + "元整"
        End If

        Result = CUNumber(parts(0)) + "元"
        Result = Result + ConvertXiaoShu(parts(1))

        Return Result
    End Function
    ''' <summary>
    ''' Writes a number in capital numerals. The integer part is cut into four-digit groups from the
    ''' right; each group is written by ConvertThousand and, from the second group on, followed by
    ''' 万, 亿 or 兆 from CNUM, with a 零 inserted where the join would otherwise hide a zero. At most
    ''' four groups, sixteen digits, are handled. Digits after the point follow 点 one by one.
    ''' Non-numeric input returns an empty string, and any zero value returns 零.
    ''' </summary>
    Function CUNumber(ByVal ValStr As String) As String
        Dim CNUM As String   '数字字符
        Dim xsStr As String
        Dim lngVal As Long
        Dim curStr As String
        Dim upStr As String
        Dim tempStr As String
        Dim totalstr As String
        Dim m As Integer
        Dim loopcount As Integer

        xsStr = ""
        curStr = ""
        upStr = ""
        tempStr = ""
        totalstr = ""
        CNUM = "万亿兆"

        '去掉末尾的小数点
        ValStr = ValStr.TrimEnd("."c)

        If Not IsNumeric(ValStr) Then
            Return ""
        End If

        ' Val of text such as "0.000" is also zero, so every all-zero input returns here before
        ' the split.
        If Val(ValStr) = 0 Then
            Return "零"
        End If

        '按小数点分隔字符串
        lngVal = CLng(Math.Floor(Val(ValStr)))
        If ValStr.IndexOf(".") >= 0 Then
            xsStr = ValStr.Substring(ValStr.IndexOf("."c) + 1)
        End If

        If lngVal > 0 Then '处理整数部分
            ValStr = lngVal.ToString

            For loopcount = 1 To 4
                '先取4个数字一组
                tempStr = Right(ValStr, 4)
                ' Parsing the group as Long strips its leading zeros, so "0500" becomes "500".
                ' ConvertThousand relies on this, and totalstr's length later shows whether the
                ' lower group had leading zeros.
                lngVal = Long.Parse(tempStr)
                tempStr = lngVal.ToString

                If (loopcount = 1) Then  '前4位数字特殊处理
                    upStr = ConvertThousand(tempStr)
                Else

                    curStr = ""
                    If (lngVal > 0) Then
                        curStr = ConvertThousand(tempStr) & CNUM(loopcount - 2)
                    End If

                    ' A 零 goes between this group and the text below it when this group is zero,
                    ' when the lower group had fewer than four significant digits, or when this
                    ' group ends in 0; otherwise the two are joined directly. Example 100500: the
                    ' lower group "0500" leaves totalstr "500", so 壹拾万 and 伍佰 join as 壹拾万零伍佰.
                    If upStr > "" Then
                        '每一组要与上一组相连，中间有零就补零
                        If (lngVal = 0 OrElse totalstr.Length < 4) Then
                        Else
                            If (tempStr.EndsWith("0") = False) Then
                                GoTo SkipZero
                            End If
                        End If

                        ' With a zero group, this can put a 零 next to one that is already there:
                        ' for 100000001 the middle group gives 零壹 and the top group adds another
                        ' 零, making 壹亿零零壹 before the replaces below.
                        upStr = curStr & "零" & upStr
                        GoTo ExitZero

SkipZero:

                        upStr = curStr & upStr
ExitZero:

                    Else
                        upStr = curStr
                    End If

                End If
                '最后剩余的数字
                totalstr = tempStr
                ' The loop stops once the remaining text has four or fewer digits; otherwise the
                ' four digits just handled are cut off the right.
                If (ValStr.Length <= 4) Then Exit For
                ValStr = ValStr.Substring(0, ValStr.Length - 4)
            Next
            '替换连续的零

            upStr = upStr.Replace("零零", "零")
            ' Two passes are needed because Replace works on non-overlapping pairs: a run of three
            ' or four 零 becomes two after the first pass and one after the second, so 壹亿零零壹 ends
            ' as 壹亿零壹.
            upStr = upStr.Replace("零零", "零")
        End If

        ' Example "1.05" gives 壹点零伍. "0.5" gives 零点伍, because the integer part was skipped and
        ' upStr is still empty.
        If (xsStr > "") Then  '处理小数点后面的数字
            If upStr = "" Then
                upStr = "零点"
            Else
                upStr = upStr + "点"
            End If
            '小数点后面是否带有0，有几个写几个
            m = xsStr.Length - xsStr.TrimStart("0"c).Length
            If m > 0 Then
                ' m is at least 1 here, and padding a one-character 零 to width m gives exactly m
                ' of them, one per leading zero of the fraction.
                upStr = upStr + "零".PadLeft(m, "零"c)
            End If
            ' CUNUM takes an Integer, so the remaining digits are converted implicitly; trailing
            ' zeros stay, so "50" gives 伍零.
            If xsStr.TrimStart("0"c) > "" Then upStr = upStr + CUNUM(xsStr)
        End If

        Return upStr
    End Function

    ''' <summary>
    ''' ConvertThousand and ConvertXiaoShu pass one character at a time and join the results; a
    ''' non-digit yields Nothing, which joins as nothing.
    ''' </summary>
    Function CUDigit(ByVal x As Char) As String
        '返回单个大写数字,如 数字0-9,则返回"零壹贰叁肆伍陆柒捌玖"
        Dim Result As String
        If Not IsNumeric(x) Then Return Nothing
        '取出数值
        Result = ""
        Select Case x
            Case "1"c
                Result = "壹"
            Case "2"c
                Result = "贰"
            Case "3"c
                Result = "叁"
            Case "4"c
                Result = "肆"
            Case "5"c
                Result = "伍"
            Case "6"c
                Result = "陆"
            Case "7"c
                Result = "柒"
            Case "8"c
                Result = "捌"
            Case "9"c
                Result = "玖"
            Case "0"c
                Result = "零"
        End Select

        Return Result
    End Function

    ''' <summary>
    ''' Writes a group of up to four digits, which must have no leading zeros, by walking it
    ''' reversed: position 0 is units, 1 tens (拾), 2 hundreds (佰), 3 thousands (仟). A zero in the
    ''' tens or hundreds place adds 零 only if something lower was already written, and each pass
    ''' collapses 零零. So "1005" gives 壹仟零伍, "1050" gives 壹仟零伍拾 and "0" gives an empty string.
    ''' </summary>
    Private Function ConvertThousand(ByVal StrVal As String) As String
        Dim KTemp As Char
        StrVal = StrReverse(StrVal)
        Dim Result As String = ""
        For i As Integer = 0 To StrVal.Length - 1
            KTemp = StrVal(i)
            Select Case i
                Case 0
                    If Val(KTemp) > 0 Then
                        Result = CUDigit(StrVal(i))
                    End If
                Case 1
                    If Val(KTemp) > 0 Then
                        Result = CUDigit(StrVal(i)) + "拾" + Result
                    Else
                        If Not Result = "" Then
                            Result = "零" + Result
                        End If
                    End If
                Case 2
                    If Val(KTemp) > 0 Then
                        Result = CUDigit(StrVal(i)) + "佰" + Result
                    Else
                        If Not Result = "" Then
                            Result = "零" + Result
                        End If
                    End If
                Case 3
                    ' Without leading zeros, a fourth digit is never 0, so this case needs no zero
                    ' test.
                    Result = CUDigit(StrVal(i)) + "仟" + Result
            End Select
            Result = Result.Replace("零零", "零")
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Writes the first one or two fraction digits as 角 and 分 and ignores any further digits. One
    ''' digit ends with 角整. With two, a zero 分 is dropped and a zero 角 becomes a plain 零, so "50"
    ''' gives 伍角 and "05" gives 零伍分. An empty string would fail at str(0); CUMoney calls this only
    ''' with a nonzero fraction.
    ''' </summary>
    Private Function ConvertXiaoShu(ByVal str As String) As String
        Dim result As String
        Dim len As Integer

        len = str.Length
        '取一个小数
        If len = 1 Then
            result = CUDigit(str(0)) + "角整"
            Return result
        End If

        '取2个小数
        result = CUDigit(str(0)) + "角"
        result = result + CUDigit(str(1)) + "分"

        result = result.Replace("零分", "")
        result = result.Replace("零角", "零")
        Return result
    End Function
#End Region
#Region "转换成英文"
    ''' <summary>
    ''' Writes an integer in English words, three digits at a time from the right: each group goes
    ''' through ConvertHundreds and is followed by the scale word in StrSet. Index 1 has no scale
    ''' word, and a group that converts to nothing is skipped together with its scale. Example
    ''' 1234567 gives "One Million Two Hundred And Thirty Four Thousand Five Hundred And Sixty
    ''' Seven". Text longer than 16 characters shows a message box, and text that is not a whole
    ''' Int64 or is zero returns empty.
    ''' </summary>
    Function EUNumber(ByVal MyNumber As String) As String
        Dim Temp As String = ""
        Dim Index As Integer
        Dim StrSet(9) As String
        Dim StrUnit As String

        StrSet(2) = " Thousand "
        StrSet(3) = " Million "
        StrSet(4) = " Billion "
        StrSet(5) = " Trillion "
        StrSet(6) = " Quadrillion "

        ' The length test runs before Trim, so surrounding spaces count toward the 16 characters.
        If MyNumber.Length > 16 Then
            MessageBox.Show("EUNumber不能转换超过16个有效数字的整数！",
                            "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return ""
        End If

        MyNumber = MyNumber.Trim

        Dim Num As Int64 = 0
        If Int64.TryParse(MyNumber, Num) = False Then Return ""
        ' Parsing and formatting again removes leading zeros and a "+" sign, so the three-digit
        ' groups line up with the real digits.
        MyNumber = Int64.Parse(MyNumber.Trim).ToString

        Index = 1
        While Not MyNumber = ""
            StrUnit = ConvertHundreds(Right(MyNumber, 3))
            If Not StrUnit = "" Then
                Temp = StrUnit & StrSet(Index) & Temp
            End If
            If Len(MyNumber) > 3 Then
                MyNumber = Left(MyNumber, Len(MyNumber) - 3)
            Else
                MyNumber = ""
            End If
            Index = Index + 1
        End While
        Return Temp
    End Function

    '转换金额数值
    Function EUMoney(ByVal MyNumber As String) As String
        ' Splits at the first point. The part after it is padded with "00" and cut to two
        ' characters, so ".5" reads as 50 cents, and goes through ConvertTens; the part before
        ' goes through EUNumber. The singular word is chosen only for an exact "One", and the two
        ' parts are joined with " And ", so "1.01" gives "One Dollar And One Cent" and "2.05"
        ' gives "Two Dollars And Five Cents".
        Dim Result As String = ""
        MyNumber = Trim(MyNumber)
        '  Looking for a period in the left of the number.
        Dim DecimalPosition As Integer = InStr(MyNumber, ".")
        ' If there is a period, move the number data that is to the
        '  right to the left part.

        If DecimalPosition > 0 Then
            Dim StrSet As String
            StrSet = Left(Mid(MyNumber, DecimalPosition + 1) + "00", 2)
            Result = ConvertTens(StrSet)

            MyNumber = Trim(Left(MyNumber, DecimalPosition - 1))
        End If
        Dim Temp As String
        Temp = EUNumber(MyNumber)

        Select Case Temp
            Case ""
                Temp = ""
            Case "One"
                Temp = "One Dollar"
            Case Else
                Temp = Temp & " Dollars"
        End Select

        Select Case Result
            Case ""
                Result = ""
            Case "One"
                Result = "One Cent"
            Case Else
                Result = Result & " Cents"
        End Select

        If Temp > "" And Result > "" Then
            Return Temp & " And " & Result
        Else
            Return Temp & Result
        End If
    End Function

    ''' <summary>
    ''' Pads the group to three digits. A nonzero hundreds digit gives "X Hundred ", plus "And "
    ''' when the last two digits are not 00. The tens and ones then go through ConvertTens when the
    ''' tens digit is nonzero, or ConvertDigit otherwise. Example "105" gives "One Hundred And Five"
    ''' and "115" gives "One Hundred And Fifteen"; a zero group returns empty, which lets EUNumber
    ''' skip its scale word.
    ''' </summary>
    Private Function ConvertHundreds(ByVal MyNumber As String) As String
        ' Converts a number from 100-999 into text
        Dim Result As String = ""

        ' Exit if there is nothing to convert.
        If (Val(MyNumber) = 0) Then Return ""

        ' Append leading zeros to number.
        MyNumber = Right("000" & MyNumber, 3)

        ' Do we have a hundreds place digit to convert?
        If Left(MyNumber, 1) <> "0" Then
            Result = ConvertDigit(Left(MyNumber, 1)) & " Hundred "
            If Mid(MyNumber, 2) <> "00" Then
                ' Add & if there is something after hundreds.
                Result = Result & "And "
            End If
        End If

        If Mid(MyNumber, 2, 1) <> "0" Then
            'Converts the tens and ones place digit.
            Result = Result & ConvertTens(Mid(MyNumber, 2))
        Else
            Result = Result & ConvertDigit(Mid(MyNumber, 3))
        End If

        Return Trim(Result)
    End Function

    ' Converts a number from 10 to 99 into text.
    Private Function ConvertTens(ByVal MyTens As String) As String
        ' A first digit of 1 picks a teen word by the whole value. Any other first digit picks a
        ' tens word ending in a space, and the ones digit is appended. A leading 0, as in the
        ' cents "05", matches no tens word and yields only "Five".
        Dim Result As String = ""

        ' Is value between 10 and 19?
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
            ' .. otherwise it's between 20 and 99.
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

            ' Convert ones place digit.
            Result = Result & ConvertDigit(Right(MyTens, 1))
        End If

        Return Result
    End Function
    ''' <summary>
    ''' Val turns the digit text into a number. Zero, empty or other text returns an empty string,
    ''' which is how zeros drop out of the English output.
    ''' </summary>
    Private Function ConvertDigit(ByVal MyDigit As String) As String
        Select Case Val(MyDigit)
            Case 1
                Return "One"
            Case 2
                Return "Two"
            Case 3
                Return "Three"
            Case 4
                Return "Four"
            Case 5
                Return "Five"
            Case 6
                Return "Six"
            Case 7
                Return "Seven"
            Case 8
                Return "Eight"
            Case 9
                Return "Nine"
            Case Else
                Return ""
        End Select
    End Function

#End Region
#End Region
#End Region
#Region "字符串处理"
    Function StrToWide(ByVal Val As String) As String
        '半角转全角
        Return StrConv(Val, VbStrConv.Wide)
    End Function
    Function StrToNarrow(ByVal Val As String) As String
        '全角转半角
        Return StrConv(Val, VbStrConv.Narrow)
    End Function
    Function StrToSimplified(ByVal Val As String) As String
        '繁体转简体
        Return StrConv(Val, VbStrConv.SimplifiedChinese)
    End Function
    Function StrToTraditional(ByVal Val As String) As String
        '简体转繁体
        Return StrConv(Val, VbStrConv.TraditionalChinese)
    End Function
    ''' <summary>
    ''' Uses the current thread's culture. TextInfo.ToTitleCase leaves words that are entirely upper
    ''' case unchanged, so "ABC def" becomes "ABC Def".
    ''' </summary>
    Function StrToTitleCase(ByVal val As String) As String
        '将字符串转换为适当的大小写形式。Title Case：首字母大写。
        Dim ti As System.Globalization.TextInfo = Threading.Thread.CurrentThread.CurrentCulture.TextInfo
        Return ti.ToTitleCase(val)
    End Function

#End Region
#Region "进制转换"
    ''' <summary>
    ''' Builds the digits by repeated division by 2, putting each remainder in front: 6 gives 0,
    ''' then 1, then 1, so "110". Zero and negative values skip the loop and return an empty string,
    ''' whereas DecToHex gives "0" for zero.
    ''' </summary>
    Function DecToBin(ByVal Dec As Long) As String
        '十进制转二进制
        Dim Result As String = ""
        While Dec > 0
            Result = (Dec Mod 2).ToString & Result
            Dec = Dec \ 2
        End While
        Return Result
    End Function

    ''' <summary>
    ''' Hex writes a negative Long as its two's-complement digits, so -1 gives sixteen F characters.
    ''' </summary>
    Function DecToHex(ByVal Dec As Long) As String
        '十进制转十六进制
        Return Hex(Dec)
    End Function

    Function DecToOct(ByVal Dec As Long) As String
        '十进制转八进制
        Return Oct(Dec)
    End Function

    ''' <summary>
    ''' Convert.ToInt64 with base 16 throws FormatException on a character that is not a hex digit;
    ''' OctToDec and BinToDec behave the same way for their bases.
    ''' </summary>
    Function HexToDec(ByVal Val As String) As Long
        '十六进制转十进制
        Return Convert.ToInt64(Val, 16)
    End Function
    Function OctToDec(ByVal Val As String) As Long
        '八进制转十进制
        Return Convert.ToInt64(Val, 8)
    End Function

    Function BinToDec(ByVal Val As String) As Long
        '二进制转十进制
        Return Convert.ToInt64(Val, 2)
    End Function
#End Region
#Region "转中文"
    ''' <summary>
    ''' Maps each decimal digit to a capital numeral with no place units, so 1050 gives 壹零伍零.
    ''' Because the argument is an Integer, leading zeros are already gone, which is why CUNumber
    ''' writes them separately. A negative value fails, because "-" cannot be parsed as a digit.
    ''' </summary>
    Function CUNUM(ByVal val As Integer) As String
        '逐位转成中文大写数字,比如45得出 肆伍
        Dim str As String = val.ToString
        Dim temp As String = ""
        Dim basenum As String = "零壹贰叁肆伍陆柒捌玖拾"


        For Each c As Char In str
            Dim s As Integer = Integer.Parse(c)
            temp += basenum(s)
        Next
        Return temp
    End Function


    ''' <summary>
    ''' Uses the same digit-by-digit mapping with lowercase numerals, so 2050 gives 二零五零.
    ''' </summary>
    Function CLNUM(ByVal val As Integer) As String
        Dim str As String = val.ToString
        Dim temp As String = ""
        Dim basenum As String = "零一二三四五六七八九十"

        For Each c As Char In str
            Dim s As Integer = Integer.Parse(c)
            temp += basenum(s)
        Next
        Return temp
    End Function
#End Region

#Region "Function DateYMD(dt1 As Date,dt2 As Date, ByRef Year As Integer,ByRef Month As Integer,ByRef Day As Integer)"
    ''' <summary>
    ''' Returns the gap between two dates as whole years, whole months and leftover days through the
    ''' ByRef arguments, after ordering the dates so the earlier one is the start. It takes the year
    ''' and month differences, steps back a year when adding the years passes dt2, then a month when
    ''' adding years and months passes it, and counts the remaining days. Example: month 11 of one
    ''' year to month 2 of the next starts as y = 1, m = -9; adding 12 months passes dt2, so y
    ''' becomes 0 and m becomes 3.
    ''' </summary>
    Sub DateYMD(ByVal dt1 As Date, ByVal dt2 As Date, ByRef y As Integer, ByRef m As Integer, ByRef d As Integer)
        '计算两个日期之间，中间差几年几个月零几天

        Dim tempdate As Date
        If dt1 > dt2 Then
            tempdate = dt1
            dt1 = dt2
            dt2 = tempdate
        End If
        y = dt2.Year - dt1.Year
        m = dt2.Month - dt1.Month

        If dt1.AddMonths(y * 12) > dt2 Then
            y -= 1
            m += 12
        End If

        If dt1.AddMonths(y * 12 + m) > dt2 Then m -= 1
        ' AddMonths clamps to the last day of a shorter month, so a start on day 31 counts the
        ' leftover days from that month's last day.
        tempdate = dt1.AddMonths(y * 12 + m)
        ' TotalDays is a Double that includes any time-of-day difference, and it is converted to
        ' the Integer d on assignment.
        d = (dt2 - tempdate).TotalDays
    End Sub

    Sub Method_1()

    End Sub
#End Region

#Region "线程调用"
    Sub Method_2()

    End Sub

    Sub Method_3()

    End Sub

    ''' <summary>
    ''' Its single Object parameter matches ParameterizedThreadStart, so it can be given to a
    ''' Thread. It passes obj to the project function "多线程操作" through Foxtable.Functions.Execute.
    ''' </summary>
    Sub thread_sub1(ByVal obj As Object)
        Foxtable.Functions.Execute("多线程操作", obj)
    End Sub
#End Region

#Region "MD5加密"
    ''' <summary>
    ''' Text is encoded as UTF-8 before hashing, so ASCII text hashes as its plain bytes and
    ''' Chinese text keeps every character. Code 16 returns bytes 4 to 11, the middle 16
    ''' hex characters of the 32-character form; any other Code returns all 32.
    ''' </summary>
    Function MD5(strSource As String, Code As Short) As String
        Dim sor As Byte()
        Dim result As Byte()
        Dim enc As New System.Text.UTF8Encoding()
        ' CryptoConfig.CreateFromName maps the name "MD5" to the framework's MD5 implementation;
        ' the cast exposes ComputeHash.
        Dim md5Hasher As System.Security.Cryptography.HashAlgorithm = CType(System.Security.Cryptography.CryptoConfig.CreateFromName("MD5"), System.Security.Cryptography.HashAlgorithm)
        Dim strResult As String = ""

        sor = enc.GetBytes(strSource)

        result = md5Hasher.ComputeHash(sor)

        Select Case Code
            Case 16
                For i As Integer = 4 To 11
                    ' Hex drops leading zeros, so PadLeft keeps two characters per byte: byte 10
                    ' gives "A", padded to "0A", lowered to "0a".
                    strResult += Hex(result(i)).PadLeft(2, "0"c).ToLower()
                Next
            Case 32
                For i As Integer = 0 To 15
                    strResult &= Hex(result(i)).PadLeft(2, "0"c).ToLower()
                Next
            Case Else
                For i As Integer = 0 To 15
                    strResult &= Hex(result(i)).PadLeft(2, "0"c).ToLower()
                Next
        End Select

        Return strResult
    End Function
#End Region

#Region "Class：计算机-公用单元定义"
    Public Class commonUtlity
        ''' <summary>
        ''' Divides by m until the value is below m, moving up one unit each time, then rounds. With
        ''' m = 1024, 8589934592 bytes gives 8 and "GB"; with m = 1000, 500107862016 gives about
        ''' 500.1, so "500GB". Values below m stay in bytes.
        ''' </summary>
        Public Shared Function ToGB(ByVal size As Double, ByVal m As Double) As String
            Dim units() As String = {"B", "KB", "MB", "GB", "TB", "PB"}
            Dim i As Integer = 0
            While (size >= m)
                size /= m
                i += 1
            End While
            Return Math.Round(size) & units(i)
        End Function
    End Class
#End Region

#Region "Class：计算机-通过WMI获取计算机信息"

#Region "enum：Win32_xxx"
    ''' <summary>
    ''' The member names are what matter: each is passed through ToString as a WMI class name, so a
    ''' member must be spelled as the class it queries.
    ''' </summary>
    Public Enum WindowsAPIType
        'WMI中的几个重要的类 
        'Win32_BIOS 
        'Win32_ComputerSystem 
        'Win32_DiskDrive 
        'Win32_Environment 
        'Win32_NetworkAdapter 
        'Win32_NetworkAdapterConfiguration 
        'Win32_OperatingSystem 
        'Win32_Process 
        'Win32_Processor 
        'Win32_PhysicalMemory 
        'Win32_Service 
        'Win32_VideoController 
        'Win32_LogicalDisk 
        'Win32_SoundDevice 
        'Win32_Keyboard 
        'Win32_DesktopMonitor 
        'Win32_PointingDevice 
        'Win32_DMAChannel 
        'Win32_Face 
        'Win32_ComputerSystemProduct 
        'Win32_OperatingSystem 

        Win32_PhysicalMemory
        Win32_Processor
        win32_DiskDrive
        Win32_ComputerSystemProduct
        Win32_DesktopMonitor
        Win32_VideoController
        Win32_OperatingSystem
    End Enum
#End Region

#Region "enum：Win32_xxx Keys"
    ''' <summary>
    ''' Each member's ToString likewise is the WMI property name read from the query results.
    ''' </summary>
    Public Enum WindowsAPIKeys
        Name
        VideoProcessor
        AdapterRAM
        ScreenWidth
        ScreenHeight
        Version
        Size
        Capacity
        NumberOfCores
    End Enum
#End Region

    ''' <summary>
    ''' Reads hardware and system details through WMI, one class per method. Most methods catch
    ''' every failure and fall back to a fixed default, an empty result or "查询失败".
    ''' </summary>
    Public Class Computer
        ' This class has one shared instance
        Private Shared _instance As Computer
        ' This object is only used in locking
        Private Shared ReadOnly _lock As New Object

        ' The constructor is private so no objects
        ' can be created externally
        Private Sub New()

        End Sub
        '-------------------------------
        ' This function provides the only way
        ' to get an instance of this class
        '-------------------------------
        Public Shared Function CreateComputer() As Computer
            ' The unlocked check skips the lock once the instance exists. The check inside the
            ' lock keeps two threads that both saw Nothing from each creating an instance.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New Computer
                    End If
                End SyncLock
            End If
            Return _instance
        End Function
        '-------------------------------

#Region "获取处理器信息"
        Public Function GetCPU() As Dictionary(Of String, String)
            Dim strResult As New Dictionary(Of String, String)
            Try
                Dim clsHw As System.Management.ManagementClass = _
                    New Management.ManagementClass(WindowsAPIType.Win32_Processor.ToString())
                Dim colMoHws As System.Management.ManagementObjectCollection = clsHw.GetInstances()
                For Each objMo As Management.ManagementObject In colMoHws
                    Dim CpuName As String = objMo.Item(WindowsAPIKeys.Name.ToString()).ToString
                    ' Only the first processor is read. For a name such as "Model-X100 CPU @
                    ' 3.20GHz" the key is "Model处理器" and the value is " 3.20GHz"; a name with no
                    ' '@' gives an empty value. Any failure leaves the dictionary empty.
                    Dim strs() As String = CpuName.Split("@"c)
                    strResult.Add(strs(0).Split("-"c)(0) & "处理器", If(strs.Length > 1, strs(1), ""))
                    Exit For
                Next
            Catch
            End Try
            Return strResult
        End Function
        ''' <summary>
        ''' Adds NumberOfCores over every processor instance. A total of exactly 2 returns 双核, and
        ''' any other total returns the count followed by 核, including "0核" when no instance is
        ''' found. A query failure or an unparsable value keeps "查询失败".
        ''' </summary>
        Public Function GetCPU_Count() As String
            Dim strResult As String = "查询失败"
            Try
                Dim CPU_Count As Integer = 0
                Dim WmiSearcher As New System.Management.ManagementObjectSearcher("Select * from " & WindowsAPIType.Win32_Processor.ToString())
                For Each queryObj As Object In WmiSearcher.Get()
                    CPU_Count += Integer.Parse(queryObj(WindowsAPIKeys.NumberOfCores.ToString).ToString)
                Next
                If CPU_Count = 2 Then
                    Return "双核"
                Else
                    strResult = CPU_Count.ToString & "核"
                End If
            Catch
            End Try
            Return strResult
        End Function
#End Region

#Region "获取内存信息"
        ''' <summary>
        ''' Requests only Capacity for every memory module, adds the sizes and formats the total in
        ''' base-1024 units. Modules without a value are skipped, an unparsable value returns
        ''' "查询失败", and errors from the query itself are not caught here.
        ''' </summary>
        Public Function GetPhisicalMemory() As String
            Dim TotalCapacity As Long
            Dim searcher As New Management.ManagementObjectSearcher()
            '搜索所有物理内存信息 
            searcher.Query = New Management.SelectQuery(WindowsAPIType.Win32_PhysicalMemory.ToString(), "", {WindowsAPIKeys.Capacity.ToString()})
            Dim information As Management.ManagementObjectCollection = searcher.Get()
            Dim info As Management.ManagementObjectCollection.ManagementObjectEnumerator = information.GetEnumerator()
            TotalCapacity = 0
            While info.MoveNext()
                Dim query As Object = info.Current
                '单条内存容量 
                If query.Properties(WindowsAPIKeys.Capacity.ToString()).Value IsNot Nothing Then
                    Try
                        TotalCapacity += Long.Parse(query.Properties(WindowsAPIKeys.Capacity.ToString()).Value.ToString)
                    Catch
                        Return "查询失败"
                    End Try
                End If
            End While
            Return commonUtlity.ToGB(TotalCapacity, 1024)
        End Function
#End Region

#Region "获取硬盘信息"
        ''' <summary>
        ''' Formats each drive's Size in base-1000 units and joins them with "+", such as
        ''' "500GB+1TB". The text is assigned only after the loop, so any failure returns an empty
        ''' string rather than a partial list.
        ''' </summary>
        Public Function GetDiskSize() As String
            Dim strResult As String = String.Empty
            Dim strSizeResult As New Text.StringBuilder
            Try
                Dim clsHw As System.Management.ManagementClass = _
                    New Management.ManagementClass(WindowsAPIType.win32_DiskDrive.ToString())
                Dim colMoHws As System.Management.ManagementObjectCollection = clsHw.GetInstances()
                For Each objMo As Management.ManagementObject In colMoHws
                    Dim Capacity As Long = Convert.ToInt64(objMo.Item(WindowsAPIKeys.Size.ToString).ToString)
                    strSizeResult.Append(commonUtlity.ToGB(Capacity, 1000) & "+")
                Next
                strResult = strSizeResult.ToString.TrimEnd("+"c)
            Catch
            End Try
            Return strResult
        End Function
#End Region

#Region "获取系统信息:1.设备版本 2.分辨率"
        ''' <summary>
        ''' Returns the Version of the first product instance; the default text stays when there is
        ''' no instance or reading fails.
        ''' </summary>
        Public Function GetVersion() As String
            '查询失败：电脑主板没有设置相关序列以至不能获取此信息
            Dim strResult As String = "查询失败"
            Try
                Dim clsHw As System.Management.ManagementClass = _
                    New Management.ManagementClass(WindowsAPIType.Win32_ComputerSystemProduct.ToString())
                Dim colMoHws As System.Management.ManagementObjectCollection = clsHw.GetInstances()
                For Each objMo As Management.ManagementObject In colMoHws
                    strResult = objMo.Item(WindowsAPIKeys.Version.ToString).ToString
                    Exit For
                Next
            Catch
            End Try
            Return strResult
        End Function
        ''' <summary>
        ''' Returns ScreenWidth*ScreenHeight of the first monitor. If there is no monitor or a
        ''' property is missing, the exception is caught and the fixed default is returned.
        ''' </summary>
        Public Function GetFenbianlv() As String
            Dim strResult As String = "1920*1080"
            Try
                Dim clsHw As System.Management.ManagementClass = _
                    New Management.ManagementClass(WindowsAPIType.Win32_DesktopMonitor.ToString())
                Dim colMoHws As System.Management.ManagementObjectCollection = clsHw.GetInstances()
                For Each objMo As Management.ManagementObject In colMoHws
                    strResult = objMo.Item(WindowsAPIKeys.ScreenWidth.ToString).ToString & "*" &
                        objMo.Item(WindowsAPIKeys.ScreenHeight.ToString).ToString
                    Exit For
                Next
            Catch
            End Try
            Return strResult
        End Function
#End Region

#Region "获取显卡信息"
        ''' <summary>
        ''' Keeps only the first controller, using its VideoProcessor text without "Family" as the
        ''' key and its AdapterRAM in base-1024 units as the value. Any failure, including a missing
        ''' property, leaves the dictionary empty.
        ''' </summary>
        Public Function GetVideoController() As Dictionary(Of String, String)
            Dim strResult As New Dictionary(Of String, String)
            Try
                Dim clsHw As System.Management.ManagementClass =
                    New Management.ManagementClass(WindowsAPIType.Win32_VideoController.ToString)
                Dim colMoHws As System.Management.ManagementObjectCollection = clsHw.GetInstances()
                For Each objMo As Management.ManagementObject In colMoHws
                    strResult.Add(objMo.Item(WindowsAPIKeys.VideoProcessor.ToString).ToString.Replace("Family", ""),
                            commonUtlity.ToGB(Convert.ToInt64(objMo.Item(WindowsAPIKeys.AdapterRAM.ToString).ToString), 1024))
                    Exit For
                Next
            Catch
            End Try
            Return strResult
        End Function
#End Region

#Region "获取操作系统信息"
        ''' <summary>
        ''' Takes the first operating system's Name, keeps the text before the first "|" and removes
        ''' "Microsoft", so the space that followed that word stays at the front. A failure keeps
        ''' the default text.
        ''' </summary>
        Public Function GetOS_Version() As String
            Dim strResult As String = "Windows 10"
            Try
                Dim clsHw As System.Management.ManagementClass = _
            New Management.ManagementClass(WindowsAPIType.Win32_OperatingSystem.ToString())
                Dim colMoHws As System.Management.ManagementObjectCollection = clsHw.GetInstances()
                For Each objMo As Management.ManagementObject In colMoHws
                    strResult = objMo.Item(WindowsAPIKeys.Name.ToString).ToString.Split("|"c)(0).Replace("Microsoft", "")
                    Exit For
                Next
            Catch
            End Try
            Return strResult
        End Function
#End Region
    End Class

#End Region

End Module
