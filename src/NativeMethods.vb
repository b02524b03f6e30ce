Imports System.Runtime.InteropServices
Imports System.Text

Friend Class NativeMethods
    ''' <summary>
    ''' The predefined root key for the current user, passed as hKey to RegOpenKeyEx.
    ''' </summary>
    Friend Const HKEY_CURRENT_USER As Integer = &H80000001

    ''' <summary>
    ''' Values for ShowWindow's nCmdShow; Restore brings a minimized window back to its earlier size
    ''' and position.
    ''' </summary>
    Friend Enum ShowWindowCommands
        Hide = 0
        Normal = 1
        Minimize = 6
        Restore = 9
    End Enum

    <DllImport("user32.dll")> Friend Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("user32.dll")> Friend Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll")> Friend Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    End Function
    <DllImport("user32.dll")> Friend Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As ShowWindowCommands) As Boolean
    End Function
    <DllImport("user32.dll")> Friend Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Returns 0 on success and writes the opened key handle through phkResult; that handle is what
    ''' RegDeleteValue and RegEnumValue take, and RegCloseKey releases it.
    ''' </summary>
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto)> Friend Shared Function RegOpenKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    End Function
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto)> Friend Shared Function RegDeleteValue(ByVal hKey As Integer, ByVal lpValueName As String) As Integer
    End Function
    <DllImport("advapi32.dll")> Friend Shared Function RegCloseKey(ByVal hKey As Integer) As Integer
    End Function
    ''' <summary>
    ''' lpcValueName carries the name buffer's size in characters in and the name's length out, so
    ''' it has to be reset before each call; passing 0 for lpData asks for no value data.
    ''' </summary>
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto)> Friend Shared Function RegEnumValue(ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As StringBuilder, ByRef lpcValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
    End Function
End Class
