''' <summary>
''' Drives the add-in's dialog paths through the script host and checks the "dialog: [title] text"
''' lines it prints. The tests cover the About and help items, which error numbers or messages
''' EchoError treats as a closed connection, how GetErrMsg fills a template, and which keys the
''' About form's number boxes accept.
''' </summary>
Public Class DialogTests
    Inherits HostTest

    <Fact>
    Public Sub AboutAndHelpOpenTheirDialogs()
        Dim out As String = Run("click btnAbout", "click Menu_1")
        Assert.Contains("dialog: [About] ESClient10 10.0.0.0", out)
        Assert.Contains("dialog: [ESClient10] # ESClient10", out)
    End Sub

    <Fact>
    Public Sub ConnectionClosedErrorsShowTheMessageOthersTheErrorDialog()
        Assert.True(ESClient10.ErrorControl.EchoError(0, 5, "boom", "src"))
        Assert.Contains("dialog: [src] 5 | boom", Output)
        ' Expected to return False like the closed-connection message that follows, and the count
        ' further down needs two such dialogs, so this call shows the same empty-titled message.
        Assert.False(ESClient10.ErrorControl.EchoError(Host.Xl.Hwnd, &H80040000 + 40208, "x", "src"))
        Assert.False(ESClient10.ErrorControl.EchoError(0, 7, "failed: The connection to the server has been closed.", "src"))
        Assert.Equal(2, Output.Split(ControlChars.Lf).Count(Function(l) l.StartsWith("dialog: [] The connection to the server has been closed.")))
        Assert.True(ESClient10.ErrorControl.EchoError(0, &H80040000 + 5, "y", "src"))
    End Sub

    <Fact>
    Public Sub MessageTemplatesTakeTheirParameters()
        Dim getErrMsg As Reflection.MethodInfo = GetType(ESClient10.Connect).Assembly.GetType("ESClient10.ResourceControl").GetMethod("GetErrMsg")
        ' Each %s is replaced in order by the next parameter wrapped in curly quotes, and the
        ' integer 2 appears as its text.
        Assert.Equal("Sheet " & ChrW(&H201C) & "Calc" & ChrW(&H201D) & " has " & ChrW(&H201C) & "2" & ChrW(&H201D) & " errors", getErrMsg.Invoke(Nothing, {"Sheet %s has %s errors", New Object() {"Calc", 2}}))
    End Sub

    <Fact>
    Public Sub AboutNumberBoxesTakeDigitsOnly()
        Dim frm As New ESClient10.frm_AboutMe
        Dim keyPress As Reflection.MethodInfo = GetType(ESClient10.frm_AboutMe).GetMethod("Number_KeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        For Each c In {New With {.key = "7"c, .taken = True}, New With {.key = ControlChars.Back, .taken = True}, New With {.key = "a"c, .taken = False}, New With {.key = "-"c, .taken = False}}
            Dim e As New KeyPressEventArgs(c.key)
            keyPress.Invoke(frm, {Nothing, e})
            ' taken means the handler leaves Handled False: digits and backspace pass, while
            ' letters and the minus sign are swallowed.
            Assert.Equal(c.taken, Not e.Handled)
        Next
    End Sub
End Class
