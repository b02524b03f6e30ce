Imports System.Drawing

''' <summary>
''' The About dialog: the add-in's name and version, and the four values its caller passes in and
''' reads back.
''' </summary>
Public Class frm_AboutMe
    Inherits BaseForm

    Private lblName As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Private lblDevDir As New Label With {.Location = New Point(12, 44), .AutoSize = True, .Text = "Dev dir"}
    Private txtDevDir As New TextBox With {.Location = New Point(110, 40), .Width = 220}
    Private lblPort As New Label With {.Location = New Point(12, 74), .AutoSize = True, .Text = "Port"}
    ''' <summary>
    ''' Friend, unlike most fields here, so code elsewhere in the project can reach the port boxes.
    ''' </summary>
    Friend txtPort As New TextBox With {.Location = New Point(110, 70), .Width = 80}
    Private chkUseLocal As New CheckBox With {.Location = New Point(12, 100), .AutoSize = True, .Text = "Use local"}
    Private lblLocalPort As New Label With {.Location = New Point(12, 134), .AutoSize = True, .Text = "Local port"}
    Friend txtLocalPort As New TextBox With {.Location = New Point(110, 130), .Width = 80}
    Private btnOK As New Button With {.Location = New Point(174, 170), .Text = "OK", .DialogResult = DialogResult.OK}
    Private btnCancel As New Button With {.Location = New Point(255, 170), .Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "About"
        ClientSize = New Size(345, 205)
        lblName.Text = My.Application.Info.Title & " " & My.Application.Info.Version.ToString
        Controls.AddRange(New Control() {lblName, lblDevDir, txtDevDir, lblPort, txtPort, chkUseLocal, lblLocalPort, txtLocalPort, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
        ' Both port boxes share one key filter.
        AddHandler txtPort.KeyPress, AddressOf Number_KeyPress
        AddHandler txtLocalPort.KeyPress, AddressOf Number_KeyPress
        ResourceControl.LoadResStrings(Me)
    End Sub

    ''' <summary>
    ''' Setting Handled to True drops the typed character, so only keys IsNumberInput accepts reach
    ''' the box.
    ''' </summary>
    Friend Sub Number_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not IsNumberInput(e.KeyChar)
    End Sub

    ''' <summary>
    ''' The ByRef values fill the controls before the dialog opens and are written back only on OK;
    ''' Cancel or closing the window leaves the caller's variables as they were.
    ''' </summary>
    Public Function ShowAndReturn(ByRef devDir As String, ByRef port As Integer, ByRef useLocal As Boolean, ByRef localPort As Integer) As DialogResult
        txtDevDir.Text = devDir
        txtPort.Text = CStr(port)
        chkUseLocal.Checked = useLocal
        txtLocalPort.Text = CStr(localPort)
        ' Assigning to the function name sets its return value, which the If below reads back.
        ShowAndReturn = ShowDialog()
        If ShowAndReturn = DialogResult.OK Then
            devDir = txtDevDir.Text
            ' Val reads the leading number, so "8080" gives 8080 and an empty box gives 0; the
            ' result is narrowed to Integer.
            port = Val(txtPort.Text)
            useLocal = chkUseLocal.Checked
            localPort = Val(txtLocalPort.Text)
        End If
    End Function
End Class
