' Turns money amounts and Chinese text into display strings. ESF_mnyToCap builds the capitalised
' Chinese amount from digit words, position units and resource strings. ESF_mnyToUSCap spells an
' amount in three-digit groups through the From1To99 word table. ESF_pinyin reduces each character
' of a string to the first letter of its pinyin. The functions share no state: each rebuilds its
' word tables from StringTable and ResourceExternal on every call, the money functions report
' failures through ShowError, and ESF_pinyin asks ExceptWord before the PinYinConverter library,
' so ExceptWord's pairs take precedence.
Option Explicit On
Imports System.Text
Imports ESCore32_x64
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.Logging
Imports Microsoft.International.Converters

''' <summary>
''' Holds only Shared functions, so callers use it without creating an instance.
''' </summary>
Friend Class ESF_CustomFunction
    '人民币大写金额转换
    Friend Shared Function ESF_mnyToCap(ByVal mny As Decimal) As String
        ' code is indexed directly by a digit character further down, so code(tmp) relies on tmp
        ' converting to a value from 0 to 9.
        Dim code(10) As String    '数字
        ' uom(n) is the unit word for the digit n places left of the units digit. Positions 0, 4
        ' and 8 are the group units that the zero handling re-emits, and the 13 entries cap the
        ' integer part at 13 digits.
        Dim uom(12) As String
        ' For position n counted up from the units digit, arr(0, n) keeps the digit text, arr(1,
        ' n) its word and arr(2, n) its unit.
        Dim arr(3, 20) As String
        Dim tmp As String
        Dim aZero As Boolean
        Dim bMinus As Boolean
        Dim num As Integer
        Dim retstr As String
        Dim strEnd As String
        Dim uomMnyFw As Integer '大写金额长度
        Dim I As Integer
        Dim uomFw As Integer
        Dim rtnMny As Long
        Dim lngW As Integer
        Dim rtnsmp As Integer
        Dim numC As Integer
        For I = 0 To 9
            code(I) = ResourceExternal.LoadResString(StringTable.GetString(12826) & CStr(24523 + I))    '从0到9 的大写汉字
        Next

        uom(0) = ResourceExternal.LoadResString(StringTable.GetString(12832))
        uom(1) = ResourceExternal.LoadResString(StringTable.GetString(12848))
        uom(2) = ResourceExternal.LoadResString(StringTable.GetString(12864))
        uom(3) = ResourceExternal.LoadResString(StringTable.GetString(12880))
        uom(4) = ResourceExternal.LoadResString(StringTable.GetString(12896))
        uom(5) = ResourceExternal.LoadResString(StringTable.GetString(12912))
        uom(6) = ResourceExternal.LoadResString(StringTable.GetString(12928))
        uom(7) = ResourceExternal.LoadResString(StringTable.GetString(12944))
        uom(8) = ResourceExternal.LoadResString(StringTable.GetString(12960))
        uom(9) = ResourceExternal.LoadResString(StringTable.GetString(12976))
        uom(10) = ResourceExternal.LoadResString(StringTable.GetString(12992))
        uom(11) = ResourceExternal.LoadResString(StringTable.GetString(13008))
        uom(12) = ResourceExternal.LoadResString(StringTable.GetString(13024))
        retstr = ""
        strEnd = ""

        On Error GoTo ErrESF_CCTN

        ' The zero test runs before rounding. A nonzero amount under half a cent passes it, rounds
        ' to 0, leaves both parts empty and returns an empty string.
        If mny = 0 Then
            Return code(0) & uom(0) & code(0) & ResourceExternal.LoadResString(StringTable.GetString(13040), StringTable.GetString(13056)) & code(0) & ResourceExternal.LoadResString(StringTable.GetString(13062), StringTable.GetString(13078))
        End If

        '标记原始数字是负数还是正数
        bMinus = (mny < 0)

        '四舍五入
        mny = System.Math.Abs(System.Math.Round(mny, 2, MidpointRounding.AwayFromZero))

        '取整数与小数部分存储以便处理小数位和整数位
        rtnMny = Int(mny)
        ' After rounding to two places, the fraction times 100 is a whole number from 0 to 99; for
        ' example 1005.30 gives rtnMny 1005 and lngW 30.
        lngW = (mny - rtnMny) * 100

        '没有整数时直接到小数位的处理
        If rtnMny <> 0 Then
            retstr = rtnMny
            uomMnyFw = Len(retstr)
            ' Thirteen digits is the most uom can label, because position 12 is its last entry.
            If uomMnyFw > 13 Then  '超过计算器极限位数 13位
                ShowError(ResourceExternal.LoadResString(StringTable.GetString(13084)) & StringTable.GetString(13100), StringTable.GetString(13150))
                Return ""
            End If

            '分解数字
            num = -1
            ' Walks from the units digit leftward so that num becomes the position index; for 1005
            ' the stored digits are 5, 0, 0 and 1 at positions 0 to 3. Characters equal to the
            ' string-table entry are skipped and take no position.
            For I = uomMnyFw To 1 Step -1
                tmp = Mid(retstr, I, 1)
                If tmp = StringTable.GetString(13186) Then
                Else
                    num = num + 1
                    arr(0, num) = tmp     '分解后存第一记录行
                    arr(1, num) = code(tmp)
                    arr(2, num) = uom(num)
                End If
            Next

            uomFw = num
            retstr = ""

            '转为大写金额
            numC = -1
            ' Emits from the highest position down. A zero only sets aZero, so a run of zeros
            ' yields one zero word before the next nonzero digit. numC remembers the last position
            ' written, so a zero at 8, 4 or 0 adds its group unit only when numC is not already a
            ' group position; 100000000 writes the unit at 8 but no bare unit at 4.
            For rtnsmp = uomFw To 0 Step -1
                rtnMny = arr(0, rtnsmp)
                If rtnMny = 0 Then
                    aZero = True    '这里只是跳过原记录不输出以免输出多个零
                    '这里只处理亿、万、圆，不处理角分
                    If (numC = 0 Or numC = 4 Or numC = 8) Then
                    Else
                        If (rtnsmp = 0 Or rtnsmp = 4 Or rtnsmp = 8) Then
                            retstr = retstr & uom(rtnsmp)
                            numC = rtnsmp
                        End If
                    End If
                Else
                    If aZero Then
                        ' Tracing 1005: position 3 writes the one word and uom(3), positions 2 and
                        ' 1 only set aZero, and position 0 writes a zero word, the five word and
                        ' uom(0).
                        retstr = retstr & code(0) & arr(1, rtnsmp) & arr(2, rtnsmp)
                        aZero = False
                    Else
                        retstr = retstr & arr(1, rtnsmp) & arr(2, rtnsmp)
                    End If
                    numC = rtnsmp
                End If
            Next
            '最后一位是零时仍需补上
            If aZero And Not numC = 0 Then
                ' For 100000, every zero after position 4 is skipped because numC is 4, so the
                ' units word for position 0 is added here instead.
                retstr = retstr & uom(0)
            End If
        End If
        ' A nonzero lngW splits into tenths and hundredths. For 30, rtnsmp becomes 0 and lngW 3,
        ' so strEnd ends as the three word, the tenths entry and the entry used for a zero
        ' hundredths digit.
        Select Case lngW
            Case 0
                If Not retstr = "" Then
                    ' A whole amount ends with this closing entry; with an empty integer part
                    ' nothing is added, which is the sub-cent case.
                    strEnd = ResourceExternal.LoadResString(StringTable.GetString(13192))
                End If
            Case Else
                strEnd = ""
                '处理小数个位
                rtnsmp = lngW Mod 10
                lngW = (lngW - rtnsmp) / 10

                '分
                If rtnsmp = 0 Then
                    strEnd = ResourceExternal.LoadResString(StringTable.GetString(13208))
                Else
                    strEnd = code(rtnsmp) & ResourceExternal.LoadResString(StringTable.GetString(13224))
                End If

                '角
                If lngW = 0 Then
                    ' A zero tenths digit adds its entry only after an integer part, so 0.05
                    ' yields just the hundredths text, while 1.05 puts the entry between the
                    ' integer part and the hundredths.
                    If retstr <> "" Then
                        strEnd = ResourceExternal.LoadResString(StringTable.GetString(13240)) & strEnd
                    End If
                Else
                    strEnd = code(lngW) & ResourceExternal.LoadResString(StringTable.GetString(13256)) & strEnd
                End If
        End Select

        '整数与小数部分整合
        If retstr = "" Then
            retstr = strEnd
        Else
            retstr = retstr & strEnd
        End If

        '负数处理
        If bMinus And Not retstr = "" Then
            ' The sign prefix is added only to a nonempty result, so an amount that rounds to zero
            ' never comes back as a bare sign.
            retstr = ResourceExternal.LoadResString(StringTable.GetString(13272)) & retstr
        End If
        Return retstr
ErrESF_CCTN:
        ' Any runtime error after On Error lands here; the result is set to empty before the
        ' message is shown.
        ESF_mnyToCap = ""
        ShowError(ResourceExternal.LoadResString(StringTable.GetString(13288)) & Err.Description, StringTable.GetString(13304))
    End Function

    Friend Shared Function ESF_mnyToUSCap(ByVal mny As Decimal) As String
        Dim sNumber As String = ""
        Dim sDecimals As String = ""
        Dim sNumberer(4) As String
        Dim sNumberCap(4) As String
        Dim sRmb As String
        Dim bMinus As Boolean
        Dim I As Integer

        sRmb = ""
        On Error GoTo err_

        ' Keeps the integer part at most 15 digits, which the fixed 15-character padding below
        ' needs so that the StrDup count is not negative.
        If mny > 922337203685477.0 Then
            Err.Raise(-2147220915, MsgBoxStyle.Exclamation, ResourceExternal.LoadResString(StringTable.GetString(13340)) & StringTable.GetString(13356))
        End If

        bMinus = (mny < 0)
        mny = Math.Abs(mny)

        ' Decimal.ToString keeps the value's scale, so 12.50 gives fractional text 50 and 12.5
        ' gives 5. The text is split at the position of the string-table entry.
        If InStr(mny.ToString, StringTable.GetString(13406)) = 0 Then
            sNumber = mny.ToString
        Else
            sNumber = Left(mny.ToString, InStr(mny.ToString, StringTable.GetString(13412)) - 1)
            sDecimals = Mid(mny.ToString, InStr(mny.ToString, StringTable.GetString(13418)) + 1)
        End If

        '全部先设置一个固定的15位
        For I = 0 To 4
            ' Left-pads the integer digits to 15 characters with the entry text and cuts five
            ' 3-character groups, group 0 being the highest. For a 7-digit integer, groups 0 and 1
            ' are all padding, group 2 ends with the first digit, and groups 3 and 4 hold the last
            ' six digits.
            sNumberer(I) = Mid(StrDup(15 - sNumber.Length, StringTable.GetString(13424)) & sNumber, (I * 3) + 1, 3)
        Next
        '把3位数转成大写
        For I = 0 To 4
            ' Each group gets a hundreds part from its first character and a remainder part from
            ' its last two, joined by the separator entry only when both are nonzero; From1To99
            ' receives the text converted to Integer.
            If CInt(Mid(sNumberer(I), 1, 1)) <> 0 Then
                sNumberCap(I) = From1To99(Mid(sNumberer(I), 1, 1)) & StringTable.GetString(13430)
            End If
            If CInt(Mid(sNumberer(I), 2, 2)) <> 0 Then
                If sNumberCap(I) <> "" Then
                    sNumberCap(I) = sNumberCap(I) & StringTable.GetString(13450) & From1To99(Mid(sNumberer(I), 2, 2))
                Else
                    sNumberCap(I) = From1To99(Mid(sNumberer(I), 2, 2))
                End If
            End If
        Next

        ' A group whose value is zero contributes nothing, not even its scale entry. Group 4 is
        ' the lowest and gets no scale suffix.
        If CInt(sNumberer(0)) <> 0 Then sRmb = sNumberCap(0) & StringTable.GetString(13464)
        If CInt(sNumberer(1)) <> 0 Then sRmb = sRmb & StringTable.GetString(13486) & sNumberCap(1) & StringTable.GetString(13492)
        If CInt(sNumberer(2)) <> 0 Then sRmb = sRmb & StringTable.GetString(13512) & sNumberCap(2) & StringTable.GetString(13518)
        If CInt(sNumberer(3)) <> 0 Then sRmb = sRmb & StringTable.GetString(13538) & sNumberCap(3) & StringTable.GetString(13544)
        If CInt(sNumberer(4)) <> 0 Then sRmb = sRmb & StringTable.GetString(13566) & sNumberCap(4)

        ' mny is not rounded here, so the fraction keeps every digit of its scale; a fraction that
        ' is all zeros is dropped.
        If Not String.IsNullOrEmpty(sDecimals) AndAlso CInt(sDecimals) <> 0 Then
            If sDecimals.Length = 1 Then
                ' A single fractional digit is extended with the entry so that it takes the
                ' two-character path.
                sDecimals = sDecimals & StringTable.GetString(13572)
            End If
            If sDecimals.Length = 2 Then
                If sRmb <> "" Then
                    sRmb = sRmb & StringTable.GetString(13578) & From1To99(sDecimals)
                Else
                    sRmb = From1To99(sDecimals) & StringTable.GetString(13604)
                End If
            Else
                If sRmb <> "" Then
                    sRmb = sRmb & StringTable.GetString(13620)
                Else
                    sRmb = StringTable.GetString(13644)
                End If
                ' Fractions longer than two characters are read out as one digit word per
                ' character, each preceded by the entry.
                For I = 1 To sDecimals.Length
                    sRmb = sRmb & StringTable.GetString(13668) & From1To99(Mid(sDecimals, I, 1))
                Next
            End If
        End If
        sRmb = Trim(sRmb)

        If sRmb <> "" Then
            If bMinus Then sRmb = StringTable.GetString(13674) + sRmb
            ' The sign prefix and closing entry are added only when something was written, and the
            ' whole text is upper-cased.
            Return UCase(sRmb + StringTable.GetString(13696))
        Else
            Return ""
        End If
err_:
        ShowError(Err.Description, StringTable.GetString(13710))
    End Function
    ''' 转换为1到99
    Private Shared Function From1To99(ByVal I As Integer) As String
        Dim X As String = ""
        Dim sWords(99) As String
        sWords(0) = StringTable.GetString(13742)
        sWords(1) = StringTable.GetString(13754)
        sWords(2) = StringTable.GetString(13764)
        sWords(3) = StringTable.GetString(13774)
        sWords(4) = StringTable.GetString(13788)
        sWords(5) = StringTable.GetString(13800)
        sWords(6) = StringTable.GetString(13812)
        sWords(7) = StringTable.GetString(13822)
        sWords(8) = StringTable.GetString(13836)
        sWords(9) = StringTable.GetString(13850)
        sWords(10) = StringTable.GetString(13862)
        sWords(11) = StringTable.GetString(13872)
        sWords(12) = StringTable.GetString(13888)
        sWords(13) = StringTable.GetString(13904)
        sWords(14) = StringTable.GetString(13924)
        sWords(15) = StringTable.GetString(13944)
        sWords(16) = StringTable.GetString(13962)
        sWords(17) = StringTable.GetString(13980)
        sWords(18) = StringTable.GetString(14002)
        sWords(19) = StringTable.GetString(14022)
        sWords(20) = StringTable.GetString(14042)
        sWords(21) = StringTable.GetString(14058)
        sWords(22) = StringTable.GetString(14082)
        sWords(23) = StringTable.GetString(14106)
        sWords(24) = StringTable.GetString(14134)
        sWords(25) = StringTable.GetString(14160)
        sWords(26) = StringTable.GetString(14186)
        sWords(27) = StringTable.GetString(14210)
        sWords(28) = StringTable.GetString(14238)
        sWords(29) = StringTable.GetString(14266)
        sWords(30) = StringTable.GetString(14292)
        sWords(31) = StringTable.GetString(14308)
        sWords(32) = StringTable.GetString(14332)
        sWords(33) = StringTable.GetString(14356)
        sWords(34) = StringTable.GetString(14384)
        sWords(35) = StringTable.GetString(14410)
        sWords(36) = StringTable.GetString(14436)
        sWords(37) = StringTable.GetString(14460)
        sWords(38) = StringTable.GetString(14488)
        sWords(39) = StringTable.GetString(14516)
        sWords(40) = StringTable.GetString(14542)
        sWords(41) = StringTable.GetString(14556)
        sWords(42) = StringTable.GetString(14578)
        sWords(43) = StringTable.GetString(14600)
        sWords(44) = StringTable.GetString(14626)
        sWords(45) = StringTable.GetString(14650)
        sWords(46) = StringTable.GetString(14674)
        sWords(47) = StringTable.GetString(14696)
        sWords(48) = StringTable.GetString(14722)
        sWords(49) = StringTable.GetString(14748)
        sWords(50) = StringTable.GetString(14772)
        sWords(51) = StringTable.GetString(14786)
        sWords(52) = StringTable.GetString(14808)
        sWords(53) = StringTable.GetString(14830)
        sWords(54) = StringTable.GetString(14856)
        sWords(55) = StringTable.GetString(14880)
        sWords(56) = StringTable.GetString(14904)
        sWords(57) = StringTable.GetString(14926)
        sWords(58) = StringTable.GetString(14952)
        sWords(59) = StringTable.GetString(14978)
        sWords(60) = StringTable.GetString(15002)
        sWords(61) = StringTable.GetString(15016)
        sWords(62) = StringTable.GetString(15038)
        sWords(63) = StringTable.GetString(15060)
        sWords(64) = StringTable.GetString(15086)
        sWords(65) = StringTable.GetString(15110)
        sWords(66) = StringTable.GetString(15134)
        sWords(67) = StringTable.GetString(15156)
        sWords(68) = StringTable.GetString(15182)
        sWords(69) = StringTable.GetString(15208)
        sWords(70) = StringTable.GetString(15232)
        sWords(71) = StringTable.GetString(15250)
        sWords(72) = StringTable.GetString(15276)
        sWords(73) = StringTable.GetString(15302)
        sWords(74) = StringTable.GetString(15332)
        sWords(75) = StringTable.GetString(15360)
        sWords(76) = StringTable.GetString(15388)
        sWords(77) = StringTable.GetString(15414)
        sWords(78) = StringTable.GetString(15444)
        sWords(79) = StringTable.GetString(15474)
        sWords(80) = StringTable.GetString(15502)
        sWords(81) = StringTable.GetString(15518)
        sWords(82) = StringTable.GetString(15542)
        sWords(83) = StringTable.GetString(15566)
        sWords(84) = StringTable.GetString(15594)
        sWords(85) = StringTable.GetString(15620)
        sWords(86) = StringTable.GetString(15646)
        sWords(87) = StringTable.GetString(15670)
        sWords(88) = StringTable.GetString(15698)
        sWords(89) = StringTable.GetString(15726)
        sWords(90) = StringTable.GetString(15752)
        sWords(91) = StringTable.GetString(15768)
        sWords(92) = StringTable.GetString(15792)
        sWords(93) = StringTable.GetString(15816)
        sWords(94) = StringTable.GetString(15844)
        sWords(95) = StringTable.GetString(15870)
        sWords(96) = StringTable.GetString(15896)
        sWords(97) = StringTable.GetString(15920)
        sWords(98) = StringTable.GetString(15948)
        sWords(99) = StringTable.GetString(15976)
        ' The table is rebuilt on every call. Only 1 to 99 return an entry; 0 and any value
        ' outside that range give an empty string.
        If I > 0 And I < 100 Then X = sWords(I)
        Return X
    End Function

    '中文转拼音功能
    Friend Shared Function ESF_pinyin(ByVal s As String, Optional ByVal num As Integer = 0) As String
        ' Whitespace-only input returns empty, but other input is processed untrimmed, so leading
        ' spaces count toward num.
        If Trim(s) = "" Then Return ""
        Dim a As PinYinConverter.ChineseChar
        Dim x As Integer
        Dim e As String = ""
        Dim c As String = ""
        If num <= 0 Then '因为无意义，所以采用0省略模拟C语言，这是定义默认参数的唯一方法
            num = Len(s) 'num=0默认全选
        End If
        If num > Len(s) Then '超出最大字符串长度，则使用最大长度，整句汉字转拼音
            num = Len(s)
        End If

        Dim t As String
        ' Each character is converted on its own. num limits how many leading characters are read
        ' and the rest of s is dropped, so a four-character s with num 2 returns two results.
        For x = 1 To num
            Try
                e = Mid(s, x, 1)
                t = ExceptWord(e) '先查找常用的可能的错误
                If t = "" Then
                    ' The converter throws for characters it cannot read, and the Catch keeps the
                    ' original character. Only the first character of the first reading is kept,
                    ' so the output is a string of initials.
                    a = New PinYinConverter.ChineseChar(e)
                    t = a.Pinyins(0).ToString '默认取第一个
                    If Not String.IsNullOrEmpty(t) Then
                        t = t.Substring(0, 1) '多音字没法处理好
                    Else
                        t = e
                    End If
                End If

            Catch ex As Exception
                t = e '无法转换的，仍然返回原值
            End Try
            c = c & t '没有转换成功就使用原有文字，采用追加的方式
        Next
        Return c
    End Function
    ''' <summary>
    ''' 正确处理的汉字
    ''' </summary>
    Private Shared Function ExceptWord(ByVal word As String) As String
        ' Compares the character with nine fixed entries and returns the paired replacement. An
        ' empty result means no override, and ESF_pinyin then falls back to the converter.
        Dim s As String = ""
        '不做排序，这里不是查找，直接写在这里吧
        If word = StringTable.GetString(16002) Then
            s = StringTable.GetString(16008)
        ElseIf word = StringTable.GetString(16014) Then
            s = StringTable.GetString(16020)
        ElseIf word = StringTable.GetString(16026) Then
            s = StringTable.GetString(16032)
        ElseIf word = StringTable.GetString(16038) Then
            s = StringTable.GetString(16044)
        ElseIf word = StringTable.GetString(16050) Then
            s = StringTable.GetString(16056)
        ElseIf word = StringTable.GetString(16062) Then
            s = StringTable.GetString(16068)
        ElseIf word = StringTable.GetString(16074) Then
            s = StringTable.GetString(16080)
        ElseIf word = StringTable.GetString(16086) Then
            s = StringTable.GetString(16092)
        ElseIf word = StringTable.GetString(16098) Then
            s = StringTable.GetString(16104)
        End If
        Return s
    End Function

End Class
