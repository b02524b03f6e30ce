' Shared helpers for exporting and opening spreadsheet files: they map a format enum to an
' extension, make a caption usable as a file name, and convert between spreadsheet serial day
' numbers and date text. F_NumToDate and F_DateToNum apply opposite one-day shifts above serial
' 59, so the spreadsheet's 29 February 1900 is skipped in both directions. OpenFileWithDefaultApp
' tries Excel directly, then the associated program, then the Open With dialog, and stops at the
' first success.
Imports ESCore3_x64.ESEnum

Module ModPubFunc
    Public Function GetExp(ByVal fileFormat As CESEnum_fileFormat) As String
        Select Case fileFormat
            Case CESEnum_fileFormat.Xlsx
                GetExp = "xlsx"
            Case CESEnum_fileFormat.Xlsm
                GetExp = "xlsm"
            Case CESEnum_fileFormat.Xlsb
                GetExp = "xlsb"
            ' Any other enum value, including unknown ones, falls back to the legacy extension.
            Case Else
                GetExp = "xls"
        End Select
    End Function
    Public Function ReplaceFileName(ByVal rtName As String) As String
        Dim retStr As String

        retStr = rtName
        ' Characters that Windows forbids in file names become underscores. Dots are replaced too,
        ' so the result has no extension separator. A double quote becomes a space.
        retStr = Replace(retStr, "/", "_")
        retStr = Replace(retStr, "|", "_")
        retStr = Replace(retStr, ".", "_")
        retStr = Replace(retStr, ">", "_")
        retStr = Replace(retStr, "<", "_")
        retStr = Replace(retStr, "\", "_")
        retStr = Replace(retStr, "*", "_")
        retStr = Replace(retStr, ":", "_")
        retStr = Replace(retStr, "?", "_")
        retStr = Replace(retStr, """", " ")
        ReplaceFileName = retStr
    End Function

    Public Function F_NumToDate(ByVal x As Object, Optional ByVal fmt As Integer = 0, Optional ByVal timeFmt As CESEnum_TimeFmt = CESEnum_TimeFmt.DateOrTime) As String
        'Params:            fmt:    1: 返回值为普通的格式化的日期和时间
        '                           0: 返回int(x)=43474时为2019-01-08
        '                   timeFmt:0:返回内容包括日期及时间
        '                           1:返回内容只包括日期 (有问题，有时间部分时也以时间形式返回)
        '                           2:返回内容只包括时间 (有问题，有日期部分也以日期形式返回)

        If Not IsNumeric(x) Then Return ""
        If x < 0 Then Return ""

        'Workbook.Day()中的单位是双精度，数字之整数部分为日期，数之小数部分为时间。见polyHelp
        'eg. x=34666.5   z=int(x)        =34666
        '                y=x-z           =0.5
        Dim lsz As Integer = 1000
        ' All time parts are counted in milliseconds. lsd is 86,400,000 per day, which fits in
        ' Integer.
        Dim lsm As Integer = 60 * lsz
        Dim lsh As Integer = 60 * lsm
        Dim lsd As Integer = 24 * lsh
        Dim a As Double         'a:为日期部份。 cmp:19920101=33604  eg:1992/9/4=33848
        Dim b As Date           'b:a所对应的日期数值，用于返回值
        Dim tm As Double        'tm:该时间点的相对00:00:00的相对时间。（单位为日）
        a = Int(x)
        tm = CDbl(x) - a
        If a = 0 Then a = -1
        ' Worked example: x=43474.25 gives a=43474. Because a is above 59 it becomes 43473, and b
        ' becomes 1900-01-01 plus 43472 days, which is 8 January 2019. The fraction tm=0.25 later
        ' yields H=6, m=0, s=0.
        If a > 59 Then          '因Excel将1900/2/29设为有效日期
            a = a - 1
        End If
        b = DateAdd("d", a - 1, #1/1/1900#)
        Dim H As Integer
        Dim m As Integer
        Dim s As Integer
        Dim sDate As String
        If fmt = 1 Then
            sDate = Format(CStr(Year(b)) & "年" & CStr(Month(b)) & "月" & CStr(DateAndTime.Day(b)), "00:00:00")
        Else
            sDate = Format(b, "yyyy-mm-dd")
        End If

        H = lsd * tm \ lsh
        m = (lsd * tm - H * lsh) \ lsm
        s = (lsd * tm - H * lsh - m * lsm) \ lsz
        ' Integer division rounds its Double operand first, so a fraction just below 1 can produce
        ' hour 24. That case rolls over to the next day.
        If H = 24 Then
            H = 0
            sDate = Format(CDate(sDate).AddDays(1), "yyyy-mm-dd")
        End If
        Dim timsStr As String = H & "时" & m & "分" & s
        ' PureDate drops the time text. PureTime replaces the date text with a fixed string.
        If timeFmt = CESEnum_TimeFmt.PureDate Then timsStr = ""
        If timeFmt = CESEnum_TimeFmt.PureTime Then sDate = "00:00:00"

        F_NumToDate = sDate & " " & timsStr
    End Function


    Public Function IsLong(ByVal Expression) As Boolean
        Try
            If Not IsNumeric(Expression) Then
                IsLong = False
                Exit Function
            End If
            ' CLng rounds, so 2.5 compares unequal to 2 and gives False. Values outside the Long
            ' range throw, and the Catch returns False.
            IsLong = (CDbl(Expression) = CLng(Expression))
        Catch
            IsLong = False
        End Try
    End Function
    Public Function MyIsDate(ByVal v) As Boolean
        Try
            ' IsDate can throw on unusual objects, so any exception counts as not a date.
            MyIsDate = IsDate(v)
        Catch ex As Exception
            MyIsDate = False
        End Try
    End Function

    Public Function IsNumberInput(ByVal c As Char) As Boolean
        '仅输入阿拉伯数字
        If (c < "0"c OrElse c > "9"c) AndAlso c <> ControlChars.Back Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function F_DateToNum(ByVal s As String) As Double
        Dim lsz As Integer = 1000
        Dim lsm As Integer = 60 * lsz
        Dim lsh As Integer = 60 * lsm
        Dim lsd As Integer = 24 * lsh
        Dim d As Date
        Dim a As Double, tm As Double
        ' Input that is not a date exits early and returns the Double default of 0.
        If MyIsDate(s) = False Then Exit Function
        d = CDate(s)
        ' This reverses F_NumToDate. For 2019-01-08, DateDiff gives 43472, plus 1 is 43473, and
        ' the shift above 59 makes it 43474.
        a = DateDiff("d", #1/1/1900#, d) + 1
        ' Dates far enough before 1900 clamp to serial 0.
        If a < 0 Then
            a = 0
        End If
        If a > 59 Then
            a = a + 1
        End If

        Dim H As Integer
        Dim m As Integer
        Dim sec As Integer
        H = Hour(d)
        m = Minute(d)
        sec = Second(d)
        ' The time of day becomes a day fraction rounded to eight decimals; 06:00:00 gives 0.25.
        ' The formatted string is converted back to Double when assigned.
        tm = Format((((CLng(H * lsh + m * lsm + sec * lsz))) / lsd), "0.00000000")
        F_DateToNum = a + tm
    End Function
    Const SW_SHOWDEFAULT = 10
    ''' <summary>
    ''' This is the ANSI shell32 entry point. A return above 32 means success, and smaller values
    ''' are error codes such as SE_ERR_NOASSOC.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
    ByVal hwnd As IntPtr, _
    ByVal lpOperation As String, _
    ByVal lpFile As String, _
    ByVal lpParameters As String, _
    ByVal lpDirectory As String, _
    ByVal nShowCmd As Integer) As Integer
    Private Const SE_ERR_NOASSOC = 31
    Public Function OpenFileWithDefaultApp(ByVal lpFile As String) As Boolean


        ''这是最有效的方法,电脑只支持excel文件,
        If OpenExcelFile(lpFile) Then Return True

        Dim r As Integer
        Dim argStr As String
        ''第一种方式,一般能打开么个文件指定的默认程序
        r = ShellExecute(0, Nothing, lpFile, Nothing, Nothing, SW_SHOWDEFAULT)
        If r > 32 Then Return True '正常打开,返回真.这个32是微软定的一个常量,没有为什么.
        If r = SE_ERR_NOASSOC Then
            ''如果出了SE_ERR_NOASSOC错误,则采用另外一种方法,ShellExecuteA对excel(可能其他的也一样)还有个BUG，导致打不开文件
            argStr = "shell32.dll,OpenAs_RunDLL " & lpFile
            '第二个参数的意思是打开方式,我们这里把嵌套的shell调用这个程序,给出文件名,让系统来选择合适的程序打开
            r = ShellExecute(0, "open", "rundll32.exe", argStr, Nothing, SW_SHOWDEFAULT)
            If r > 32 Then Return True
        End If

        ' False is returned only when ShellExecute fails and either the error is not "no
        ' association" or the Open With attempt also fails.
        Return False
    End Function


    Private Function OpenExcelFile(ByVal FileName As String) As Boolean
        Try
            Dim fe As String = System.IO.Path.GetExtension(FileName)
            ' The comparison is case-sensitive, so ".XLS" falls through to the shell path.
            If fe <> ".xls" And fe <> ".xlsx" Then
                Return False
            End If
            System.Diagnostics.Process.Start("EXCEL.exe", """" & FileName & """")
        Catch ex As Exception
            MsgBox("打开" & FileName & "出错:" & ex.Message)
        End Try
        ' True is also returned after a start failure has been shown to the user, so the shell
        ' fallbacks are skipped in that case.
        Return True
    End Function

End Module
