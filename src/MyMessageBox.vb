' Wraps MessageBox.Show in two public entry points: an OK-only notice and a question prompt. Each
' takes its caption from a resource string and forwards to a private overload that does the actual
' display.
Imports System.Windows.Forms
Imports ESCore3
Imports ESCore3.VersionInterface

Public Class MyMessageBox
    Public Shared Sub EchoMsg(ByVal msg As String, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Information)
        MyMessageBox.EchoMsg(msg, ResourceExternal.LoadResString("790602"), icon)
    End Sub

    Private Shared Sub EchoMsg(ByVal msg As String, ByVal source As String, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Information)
        ' The box is owned by the Excel main window, reached through its handle, so the notice is
        ' tied to that window.
        MessageBox.Show(New WindowWrapper(CType(m_oXl.Hwnd, IntPtr)), msg, source, MessageBoxButtons.OK, icon)
    End Sub

    Public Shared Function EchoMsg(ByVal msg As String, ByVal buttons As MessageBoxButtons, Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button2) As DialogResult
        Return MyMessageBox.EchoMsg(msg, ResourceExternal.LoadResString("790607"), buttons, MessageBoxIcon.Question, defaultButton)
    End Function

    Private Shared Function EchoMsg(ByVal msg As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        ' Unlike the notice overload, no owner window is passed here, so the prompt is not
        ' parented to Excel.
        Return MessageBox.Show(msg, caption, buttons, icon, defaultButton)
    End Function

End Class
