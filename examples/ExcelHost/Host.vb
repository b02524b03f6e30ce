' The start: a short console program that does Excel's part for the add-in, and the loader's
' callback, from a script (a file or standard input), printing what the host sees.
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.VisualBasic.CompilerServices
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Host
    ''' <summary>
    ''' The application object the add-in connects to; Load builds it with the requested version and
    ''' with the hidden window's handle as its Hwnd, and the xl, sheet and range commands all act
    ''' through it.
    ''' </summary>
    Public Xl As Excel.Application
    Public AddIn As Object
    ''' <summary>
    ''' Handed to the add-in's onLoad callback and read by the invalidations command; it stays
    ''' Nothing when Load skips the ribbon.
    ''' </summary>
    Public Ribbon As RibbonUI
    Public UIXml As New Xml.XmlDocument
    Public ComAddIn As COMAddIn
    ''' <summary>
    ''' Polls every 200 ms for dialogs the add-in opens; a modal dialog's message loop still
    ''' delivers these ticks on the same thread, so m_oTimer_Tick can answer a dialog while the call
    ''' that showed it is still waiting.
    ''' </summary>
    Private WithEvents m_oTimer As New Timer With {.Interval = 200}
    ''' <summary>
    ''' Never shown: only its handle is used, and reading Handle creates it.
    ''' </summary>
    Private ReadOnly m_oWindow As New Form With {.Text = "Excel"}

    ''' <summary>
    ''' The loader object the client program hands to outerLogin.
    ''' </summary>
    Public Class Loader
        Public Property ConnState As String
    End Class

    ''' <summary>
    ''' Connects the add-in in the order Excel does at startup: register the COMAddIn, OnConnection,
    ''' ribbon loading, then OnStartupComplete; the timer starts last.
    ''' </summary>
    Public Sub Load(Optional ByVal version As String = "16.0")
        Xl = New Excel.Application With {.Version = version, .Hwnd = CInt(m_oWindow.Handle)}
        ComAddIn = New COMAddIn With {.ProgId = "ESClient10.EsExcelAddIn", .Description = "ESClient10 add-in", .Connect = True}
        Xl.COMAddIns.Add(ComAddIn)
        ' Creates the add-in through COM by its ProgId and drives it through the IDTExtensibility2
        ' interface; ComAddIn is its add-in instance, and ComAddIn.Object is read into AddIn only
        ' after OnConnection.
        Dim connect As Extensibility.IDTExtensibility2 = CreateObject(ComAddIn.ProgId)
        connect.OnConnection(Xl, Extensibility.ext_ConnectMode.ext_cm_Startup, ComAddIn, Nothing)
        AddIn = ComAddIn.Object
        ' Excel 2003 (11.0) has no ribbon: it asks for no ribbon XML and loads none.
        If Val(version) >= 12 Then
            UIXml.LoadXml(CType(AddIn, IRibbonExtensibility).GetCustomUI("Microsoft.Excel.Workbook"))
            Ribbon = New RibbonUI
            CallByName(AddIn, UIXml.DocumentElement.GetAttribute("onLoad"), CallType.Method, Ribbon)
        End If
        connect.OnStartupComplete(Nothing)
        m_oTimer.Start()
    End Sub

    ''' <summary>
    ''' Does nothing once the add-in reports itself disconnected, so a second call only returns.
    ''' </summary>
    Public Sub Unload()
        If Not AddIn.Connected() Then Exit Sub
        Dim connect As Extensibility.IDTExtensibility2 = AddIn
        connect.OnBeginShutdown(Nothing)
        connect.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Console.WriteLine("unloaded: Connected=" & AddIn.Connected())
        m_oTimer.Stop()
    End Sub

    ''' <summary>
    ''' Answers each dialog as a user would: prints its caption and texts, then closes it.
    ''' </summary>
    Private Sub m_oTimer_Tick(sender As Object, e As EventArgs) Handles m_oTimer.Tick
        ' The open forms are copied to a list first because closing a form removes it from
        ' Application.OpenForms during the loop; invisible forms, like the hidden window, are
        ' skipped.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Visible Then Continue For
            Dim texts As New List(Of String)
            ' Dialogs whose type declares a private instance field named msgbox_text get its value
            ' listed first; for other types GetField returns Nothing and only the control texts
            ' are listed.
            Dim msg As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If msg IsNot Nothing Then texts.Add(msg.GetValue(f))
            AddTexts(f, texts)
            Console.WriteLine("dialog: [" & f.Text & "] " & String.Join(" | ", texts))
            ' When EXCELHOST_SHOTS names a directory, each dialog is also saved there as a PNG
            ' named by the current tick count before it is closed.
            Dim shots As String = Environment.GetEnvironmentVariable("EXCELHOST_SHOTS")
            If Not String.IsNullOrEmpty(shots) Then
                f.Refresh()
                Application.DoEvents()
                Using bmp As New Drawing.Bitmap(f.Width, f.Height), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                    ' Copies what the screen shows at the form's position and size, so the picture
                    ' shows the dialog only when nothing covers it; the Refresh and DoEvents above
                    ' let it paint first.
                    g.CopyFromScreen(f.Location, Drawing.Point.Empty, f.Size)
                    bmp.Save(IO.Path.Combine(shots, "dialog" & Now.Ticks & ".png"))
                End Using
            End If
            ' Setting DialogResult to OK makes a ShowDialog caller see OK, as if the user pressed
            ' an OK button; Close also ends forms shown without ShowDialog.
            f.DialogResult = DialogResult.OK
            f.Close()
        Next
    End Sub

    ''' <summary>
    ''' Collects texts depth-first, parents before children, keeping only the first line of each,
    ''' trimmed and cut to 60 characters plus "..." when longer; controls with empty text add
    ''' nothing, but their children are still visited.
    ''' </summary>
    Private Shared Sub AddTexts(ByVal c As Control, ByVal texts As List(Of String))
        For Each child As Control In c.Controls
            Dim t As String = If(child.Text, "").Split(ControlChars.Lf)(0).Trim
            If t <> "" Then texts.Add(If(t.Length > 60, t.Substring(0, 60) & "...", t))
            AddTexts(child, texts)
        Next
    End Sub

    Public Sub Run(ByVal reader As IO.TextReader)
        Do
            Dim line As String = reader.ReadLine()
            If line Is Nothing Then Exit Do
            Exec(line)
        Loop
    End Sub

    ''' <summary>
    ''' Blank lines are ignored and lines starting with # are echoed as script comments; others are
    ''' echoed with "&gt; " and run, and any exception is printed instead of thrown, so the script
    ''' continues with the next line.
    ''' </summary>
    Public Sub Exec(ByVal line As String)
        line = line.Trim
        If line = "" Then Exit Sub
        If line.StartsWith("#") Then Console.WriteLine(line) : Exit Sub
        Console.WriteLine("> " & line)
        Dim t As List(Of String) = Tokens(line)
        Try
            ' Only the command word is lower-cased, so commands are case-insensitive while their
            ' arguments keep their case.
            Command(t(0).ToLower, t.Skip(1).ToList)
        Catch ex As Exception
            ' Errors from CallMember's reflective Invoke arrive wrapped in
            ' TargetInvocationException; one level is unwrapped so the add-in's own exception is
            ' printed.
            Dim inner As Exception = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
            Console.WriteLine("error: " & inner.GetType.Name & ": " & inner.Message)
        End Try
        For i As Integer = 1 To 3
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Arguments are read by position, so a missing one raises ArgumentOutOfRangeException, which
    ''' Exec prints.
    ''' </summary>
    Private Sub Command(ByVal cmd As String, ByVal a As List(Of String))
        Select Case cmd
            Case "ribbon" : Render()
            Case "click" : Click(a(0))
            Case "call" : CallMember(AddIn, a(0), a.Skip(1))
            Case "op" : CallMember(AddIn.GetXlOperator(), a(0), a.Skip(1))
            ' For example "xl Workbooks(1).Name" walks the path with GetPath and prints the final
            ' value through Show.
            Case "xl" : Console.WriteLine(a(0) & " = " & Show(GetPath(Xl, a(0))))
            Case "login"
                ' The text of the file named by the first argument becomes the Loader's ConnState,
                ' and outerLogin's return value is printed.
                Dim ld As New Loader With {.ConnState = IO.File.ReadAllText(a(0))}
                Console.WriteLine("=> " & Show(AddIn.outerLogin(ld)))
            Case "newbook" : Xl.Workbooks.Add()
            Case "book" : Xl.Workbooks(a(0)).Activate()
            Case "sheet"
                Dim sh As Excel.Worksheet = Nothing
                ' The last sheet with an equal name wins; when none matches, a sheet is added to
                ' the active book and given that name.
                For Each s As Excel.Worksheet In Xl.ActiveWorkbook.Worksheets
                    If s.Name = a(0) Then sh = s
                Next
                If sh Is Nothing Then
                    sh = Xl.ActiveWorkbook.Worksheets.Add()
                    sh.Name = a(0)
                End If
                sh.Activate()
            Case "type"
                ' A value starting with "=" is stored as a formula as written; anything else goes
                ' through Arg, so type A1 42 stores the Integer 42 and type A1 "42" stores the
                ' text 42.
                If a(1).StartsWith("=") Then Rng(a(0)).Formula = a(1) Else Rng(a(0)).Value = Arg(a(1))
            Case "prop" : SetPath(Rng(a(0)), a(1), Arg(a(2)))
            Case "merge" : Rng(a(0)).Merge()
            Case "select" : Rng(a(0)).Select()
            Case "dblclick" : Console.WriteLine("=> Cancel " & Xl.DoubleClick(Rng(a(0))))
            Case "link" : Xl.ActiveSheet.Hyperlinks.Add(Rng(a(0)), Arg(a(1)), If(a.Count > 2, Arg(a(2)), ""))
            Case "follow" : Xl.FollowHyperlink(Rng(a(0)).Hyperlinks(1))
            Case "chart"
                Dim r As Excel.Range = Rng(a(0))
                ' The chart is placed 10 points below the range's bottom edge, 300 wide and 200
                ' high, and takes the range as its source data.
                Dim co As Excel.ChartObject = Xl.ActiveSheet.ChartObjects().Add(r.Left, r.Top + r.Height + 10, 300, 200)
                co.Chart.SetSourceData(r)
            Case "picture"
                Dim r As Excel.Range = Rng(a(0))
                Xl.ActiveSheet.Shapes.AddPicture(a(1), False, True, r.Left, r.Top, 100, 60)
            ' "editmode on" sets Ready to False, as while a cell is being edited; any other
            ' argument sets it back to True.
            Case "editmode" : Xl.Ready = (a(0) <> "on")
            Case "save" : Xl.ActiveWorkbook.Save()
            Case "saveas" : Xl.ActiveWorkbook.SaveAs(a(0))
            Case "print" : Xl.ActiveWorkbook.PrintOut()
            Case "close" : If a.Count > 0 Then Xl.Workbooks(a(0)).Close() Else Xl.ActiveWorkbook.Close()
            Case "books"
                For Each wb As Excel.Workbook In Xl.Workbooks
                    Console.WriteLine("  " & wb.FullName & If(wb Is Xl.ActiveWorkbook, " (active)", "") & " saved=" & wb.Saved)
                Next
            Case "invalidations"
                ' The recorded calls are cleared after printing, so each listing shows only what
                ' happened since the previous one.
                Console.WriteLine("ribbon: " & String.Join(", ", Ribbon.Calls))
                Ribbon.Calls.Clear()
            Case Else : Console.WriteLine("unknown command " & cmd)
        End Select
    End Sub

    Private Function Rng(ByVal address As String) As Excel.Range
        ' Addresses refer to the active sheet, so a sheet command changes where later type, prop
        ' and select commands act.
        Return Xl.ActiveSheet.Range(address)
    End Function

    ''' <summary>
    ''' Prints each control of the ribbon XML with what its callbacks give.
    ''' </summary>
    Public Sub Render()
        ' Lists every element that has an id, in document order; controls inside dynamic menus
        ' appear only through their menu's getContent value. A getLabel callback takes precedence
        ' over a fixed label attribute.
        For Each e As Xml.XmlElement In UIXml.DocumentElement.SelectNodes("//*[@id]")
            Dim parts As New List(Of String) From {e.GetAttribute("id")}
            Dim ctl As New RibbonControl(e.GetAttribute("id"))
            parts.Add("label=" & If(e.HasAttribute("getLabel"), Callback(e, "getLabel", ctl), e.GetAttribute("label")))
            For Each cb As String In {"getVisible", "getEnabled", "getContent", "getImage"}
                ' The printed key is the callback name without "get", lower-cased, so getEnabled
                ' prints "enabled=".
                If e.HasAttribute(cb) Then parts.Add(cb.Substring(3).ToLower & "=" & Show(Callback(e, cb, ctl)))
            Next
            Console.WriteLine("  " & String.Join(" ", parts))
        Next
    End Sub

    Private Function Callback(ByVal e As Xml.XmlElement, ByVal attr As String, ByVal ctl As RibbonControl) As Object
        Try
            ' On failure the exception type name in parentheses is returned instead, so one
            ' failing callback does not stop Render.
            Return CallByName(AddIn, e.GetAttribute(attr), CallType.Method, ctl)
        Catch ex As Exception
            Return "(" & If(ex.InnerException, ex).GetType.Name & ")"
        End Try
    End Function

    Public Sub Click(ByVal id As String)
        Dim e As Xml.XmlElement = UIXml.SelectSingleNode("//*[@id='" & id & "']")
        ' Only when the id is not in the static ribbon XML is each dynamic menu's getContent XML
        ' loaded and searched, stopping at the first menu that holds it; an id found nowhere
        ' leaves e Nothing and the next line throws, which Exec prints.
        For Each menu As Xml.XmlElement In UIXml.SelectNodes("//*[@getContent]")
            If e IsNot Nothing Then Exit For
            Dim content As New Xml.XmlDocument
            content.LoadXml(Callback(menu, "getContent", New RibbonControl(menu.GetAttribute("id"))))
            e = content.SelectSingleNode("//*[@id='" & id & "']")
        Next
        Dim onAction As String = e.GetAttribute("onAction")
        Dim ctl As New RibbonControl(id)
        ' onClickPaste gets CancelDefault as a second, ByRef argument: the copy-back flags {False,
        ' True} make LateCall write its final value into args(1), which starts False and is
        ' printed afterwards.
        If onAction = "onClickPaste" Then
            Dim args() As Object = {ctl, False}
            NewLateBinding.LateCall(AddIn, Nothing, onAction, args, Nothing, Nothing, {False, True}, True)
            Console.WriteLine("=> CancelDefault " & args(1))
        Else
            CallByName(AddIn, onAction, CallType.Method, ctl)
        End If
    End Sub

    ''' <summary>
    ''' Calls a public member by name with typed-in arguments, printing the result and ByRef values.
    ''' </summary>
    Public Sub CallMember(ByVal target As Object, ByVal name As String, ByVal typed As IEnumerable(Of String))
        ' Among public methods with that name, keeps those taking at least the given number of
        ' arguments with every extra parameter optional, and prefers the fewest parameters; with
        ' one argument, F(a) beats F(a, Optional b). When no method fits, the name is read as a
        ' property with the arguments as indexes.
        Dim args As List(Of Object) = typed.Select(Function(s) Arg(s)).ToList
        Dim m As MethodInfo = target.GetType.GetMethods.Where(Function(x) x.Name = name AndAlso x.GetParameters.Length >= args.Count AndAlso
                                    x.GetParameters.Skip(args.Count).All(Function(p) p.IsOptional)).OrderBy(Function(x) x.GetParameters.Length).FirstOrDefault
        If m Is Nothing Then
            Console.WriteLine("=> " & Show(CallByName(target, name, CallType.Get, args.ToArray)))
            Exit Sub
        End If
        Dim ps() As ParameterInfo = m.GetParameters
        Dim values(ps.Length - 1) As Object
        For i As Integer = 0 To ps.Length - 1
            ' A ByRef parameter's type is the reference type T&, so its element type T is used for
            ' matching and conversion.
            Dim pt As Type = If(ps(i).ParameterType.IsByRef, ps(i).ParameterType.GetElementType, ps(i).ParameterType)
            If i >= args.Count Then
                ' DBNull.Value marks a parameter without a recorded default, and is passed as
                ' Nothing.
                values(i) = If(ps(i).DefaultValue Is DBNull.Value, Nothing, ps(i).DefaultValue)
            ElseIf args(i) Is Nothing OrElse pt.IsInstanceOfType(args(i)) Then
                values(i) = args(i)
            Else
                values(i) = Conversions.ChangeType(args(i), pt)
            End If
        Next
        ' Invoke copies ByRef results back into values, which is why the loop below prints
        ' values(i) after the call.
        Dim result As Object = m.Invoke(target, values)
        Console.WriteLine("=> " & If(m.ReturnType Is GetType(Void), "done", Show(result)))
        For i As Integer = 0 To ps.Length - 1
            If ps(i).ParameterType.IsByRef Then Console.WriteLine("   " & ps(i).Name & " = " & Show(values(i)))
        Next
    End Sub

    ''' <summary>
    ''' "text" is a string, =A1:B3 a range of the active sheet, True/False, numbers, nothing.
    ''' </summary>
    Public Function Arg(ByVal s As String) As Object
        ' The checks run in this order, so a quoted "5" stays text while an unquoted 5 becomes an
        ' Integer; quotes are trimmed from both ends. Only exact True and False become Booleans,
        ' and a number too large for Integer or with a fraction, such as 1.5, becomes a Decimal
        ' read with the invariant culture.
        If s.StartsWith("""") Then Return s.Trim(""""c)
        If s.StartsWith("=") Then Return Rng(s.Substring(1))
        If s.ToLower = "nothing" Then Return Nothing
        If s = "True" OrElse s = "False" Then Return CBool(s)
        Dim i As Integer
        If Integer.TryParse(s, i) Then Return i
        Dim d As Decimal
        If Decimal.TryParse(s, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return s
    End Function

    Public Shared Function Show(ByVal v As Object) As String
        If v Is Nothing Then Return "Nothing"
        If TypeOf v Is String Then Return """" & v & """"
        ' Arrays print element by element; a multi-dimensional array, such as a range's values, is
        ' flattened in row order, so a 2×2 block prints as [a, b, c, d].
        If TypeOf v Is Array Then Return "[" & String.Join(", ", CType(v, Array).Cast(Of Object).Select(Function(x) Show(x))) & "]"
        Return v.ToString
    End Function

    ''' <summary>
    ''' Each dot-separated segment is read as a property, and a segment "Name(n)" passes the integer
    ''' n as its index: "Workbooks(1).Name" reads Workbooks with 1, then Name.
    ''' </summary>
    Private Shared Function GetPath(ByVal o As Object, ByVal path As String) As Object
        For Each p As String In path.Split("."c)
            Dim k As Integer = p.IndexOf("("c)
            o = If(k < 0, CallByName(o, p, CallType.Get), CallByName(o, p.Substring(0, k), CallType.Get, CInt(p.Substring(k + 1).TrimEnd(")"c))))
        Next
        Return o
    End Function

    Private Shared Sub SetPath(ByVal o As Object, ByVal path As String, ByVal value As Object)
        Dim i As Integer = path.LastIndexOf("."c)
        ' A path without a dot leaves i at -1, so the whole path names a member of o itself.
        If i >= 0 Then o = GetPath(o, path.Substring(0, i))
        Dim name As String = path.Substring(i + 1)
        ' The last segment is called as a method with the value when o's type has a public method
        ' of that name, and otherwise assigned as a property, as in "Font.Bold" with True.
        CallByName(o, name, If(o.GetType.GetMethod(name) Is Nothing, CallType.Let, CallType.Method), value)
    End Sub

    Private Shared Function Tokens(ByVal line As String) As List(Of String)
        ' A double-quoted run is one token with its quotes kept, for Arg to recognise; otherwise
        ' tokens are runs of non-space characters, so link A1 "my site" splits into link, A1 and
        ' "my site".
        Return Text.RegularExpressions.Regex.Matches(line, """[^""]*""|\S+").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Value).ToList
    End Function
End Class
