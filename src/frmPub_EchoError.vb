Imports System.Drawing

''' <summary>
''' The error dialog: number, description and source of an error.
''' </summary>
Public Class frmPub_EchoError
    Inherits BaseForm

    Private lblNumber As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    ''' <summary>
    ''' Read-only so the description can be selected and copied but not edited.
    ''' </summary>
    Private txtDesc As New TextBox With {.Location = New Point(12, 38), .Size = New Size(360, 90), .Multiline = True, .ReadOnly = True}
    ''' <summary>
    ''' Its DialogResult closes the modal dialog with OK, and as AcceptButton it also answers Enter.
    ''' </summary>
    Private btnOK As New Button With {.Location = New Point(297, 140), .Text = "OK", .DialogResult = DialogResult.OK}

    Public Sub New()
        ClientSize = New Size(385, 175)
        Controls.AddRange(New Control() {lblNumber, txtDesc, btnOK})
        AcceptButton = btnOK
    End Sub

    ''' <summary>
    ''' Shows the source as the caption and the number and description in the fields, then waits
    ''' modally; the result is OK from the button, or Cancel when the window is closed another way.
    ''' </summary>
    Public Function ShowAndReturn(ByVal errNumber As Integer, ByVal errDesc As String, ByVal errSource As String) As DialogResult
        Text = errSource
        lblNumber.Text = CStr(errNumber)
        txtDesc.Text = errDesc
        Return ShowDialog()
    End Function
End Class
