' Sends keystrokes through Windows Forms SendKeys and then puts NumLock, CapsLock and ScrollLock
' back if sending changed them. SafeSendkeys snapshots the keyboard state, calls MySendKeys, and
' snapshots it again. For each lock key whose state differs, it synthesizes a press and release
' through user32.
Imports System.Runtime.InteropServices

Module modSafeSendKey

    Public Enum Enum_SendKeysType
        kEnter = 0
        kTab = 1
        kEsc = 2
        kActiveRibbonTab = 3
    End Enum

    Private Const VK_NUMLOCK As Integer = &H90
    Private Const VK_SCROLL As Integer = &H91
    Private Const VK_CAPITAL As Integer = &H14
    Private Const KEYEVENTF_EXTENDEDKEY As Integer = &H1
    Private Const KEYEVENTF_KEYUP As Integer = &H2

    <DllImport("user32.dll")> Private Function GetKeyboardState(ByVal keyState() As Byte) As Boolean
    End Function
    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Sub keybd_event(ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    End Sub
    <DllImport("user32", EntryPoint:="MapVirtualKeyA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Public Function MapVirtualKey(ByVal code As Integer, ByVal maptype As Integer) As Integer
    End Function
    <DllImport("user32", EntryPoint:="VkKeyScanA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Public Function VkKeyScan(ByVal c As Byte) As Integer
    End Function

    ''' <summary>
    ''' On Error Resume Next means a failure at any step is ignored, including a failed restore. A
    ''' missing bWait means the keys are sent without waiting.
    ''' </summary>
    Public Sub SafeSendkeys(ByVal keysType As Enum_SendKeysType, ByVal keys As String, Optional ByVal bWait As Object = Nothing)
        On Error Resume Next

        ' Each array holds 257 bytes, one more than the 256 that GetKeyboardState fills, indexed
        ' by virtual-key code.
        Dim keyStateBefore() As Byte = New Byte(256) {}
        Dim keyStateAfter() As Byte = New Byte(256) {}
        Dim x As Boolean = GetKeyboardState(keyStateBefore)

        If bWait Is Nothing Then
            MySendKeys(keysType, keys, False)
        Else
            MySendKeys(keysType, keys, CBool(bWait))
        End If

        x = GetKeyboardState(keyStateAfter)

        ' Whole bytes are compared, so a change in either the toggle bit or the pressed bit
        ' triggers a press and release that toggles the key again. NumLock is sent with the
        ' extended-key flag, while the other two are not.
        If keyStateBefore(VK_NUMLOCK) <> keyStateAfter(VK_NUMLOCK) Then
            keybd_event(VK_NUMLOCK, &H45, KEYEVENTF_EXTENDEDKEY, 0)
            keybd_event(VK_NUMLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
        End If

        If keyStateBefore(VK_CAPITAL) <> keyStateAfter(VK_CAPITAL) Then
            keybd_event(VK_CAPITAL, &H3A, 0, 0)
            keybd_event(VK_CAPITAL, &H3A, KEYEVENTF_KEYUP, 0)
        End If

        If keyStateBefore(VK_SCROLL) <> keyStateAfter(VK_SCROLL) Then
            keybd_event(VK_SCROLL, &H46, 0, 0)
            keybd_event(VK_SCROLL, &H46, KEYEVENTF_KEYUP, 0)
        End If
    End Sub

    ''' <summary>
    ''' SendWait blocks until the keys are processed, while Send returns at once. DoEvents then
    ''' pumps pending messages, except when keysType is kActiveRibbonTab, which is the only effect
    ''' keysType has here.
    ''' </summary>
    Public Sub MySendKeys(ByVal keysType As Enum_SendKeysType, ByVal keys As String, Optional ByVal wait As Object = Nothing)
        If wait IsNot Nothing AndAlso CBool(wait) Then
            System.Windows.Forms.SendKeys.SendWait(keys)
        Else
            System.Windows.Forms.SendKeys.Send(keys)
        End If

        If keysType <> Enum_SendKeysType.kActiveRibbonTab Then System.Windows.Forms.Application.DoEvents()
    End Sub
End Module
