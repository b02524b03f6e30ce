Imports System.Drawing

''' <summary>
''' Base of the add-in's dialogs.
''' </summary>
Public Class BaseForm
    Inherits Form

    ''' <summary>
    ''' Gives every dialog the same fixed, non-resizable frame without minimize or maximize buttons,
    ''' centred on the screen and kept out of the taskbar.
    ''' </summary>
    Public Sub New()
        Font = New Font("Microsoft Sans Serif", 9)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
    End Sub

    ''' <summary>
    ''' Shows the help file that ships beside the add-in.
    ''' </summary>
    Public Shared Sub ShowHelp()
        ' README.md is looked for beside the application; when it is missing, the box shows the
        ' path it looked at instead.
        Dim path As String = My.Application.Info.DirectoryPath & "\README.md"
        Using frm As New BaseForm
            frm.Text = My.Application.Info.Title
            frm.Size = New Size(640, 480)
            Dim txt As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
            txt.Text = If(IO.File.Exists(path), IO.File.ReadAllText(path), path)
            frm.Controls.Add(txt)
            ' Modal; the Using block disposes the form once it closes.
            frm.ShowDialog()
        End Using
    End Sub
End Class
