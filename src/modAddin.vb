Imports Microsoft.Office.Interop

Module modAddin
    Public m_oXl As Excel.Application

    Public g_bRibbonX As Boolean = False
    Public g_bEqualOrGreaterExcel2007 As Boolean = False
    Public g_bEqualOrGreaterExcel2010 As Boolean = False
    Public g_bEqualOrGreaterExcel2013 As Boolean = False
    Public g_bEqualOrGreaterExcel2016 As Boolean = False
    Public g_bIsWps As Boolean = False
    ''' <summary>
    ''' Set while the add-in closes a book itself, so WorkbookBeforeClose lets the close through.
    ''' </summary>
    Public g_bPassClose As Boolean = False
    Public g_newConnState As CESTypeConnState = New CESTypeConnState
    Public g_sWorkDir As String = ""

    Public Const MENU_ID As String = "Menu_"

    Public Sub ShowError(ByVal msg As String, ByVal title As String)
        ErrorControl.EchoError(-1, msg, title, , m_oXl.Hwnd)
    End Sub

    Public Sub ShowError(ByVal ex As Exception, ByVal title As String)
        ErrorControl.EchoError(ex, -1, title, m_oXl.Hwnd)
    End Sub

    ''' <summary>
    ''' Enables or disables Excel's built-in controls with the given ids on every command bar.
    ''' </summary>
    Public Sub dealExlMenu(ByVal enable As Boolean, ByVal ParamArray menus() As CESEnum_ExlMenu)
        On Error Resume Next
        For Each menu As CESEnum_ExlMenu In menus
            Dim ctls As Microsoft.Office.Core.CommandBarControls = m_oXl.CommandBars.FindControls(Id:=CInt(menu))
            If ctls IsNot Nothing Then
                For Each ctl As Microsoft.Office.Core.CommandBarControl In ctls
                    ctl.Enabled = enable
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Enables or disables the cell menu's items whose captions are given; the accelerator mark is
    ''' ignored in the comparison.
    ''' </summary>
    Public Sub EnableExlTool(ByVal enable As Boolean, ByVal ParamArray captions() As String)
        On Error Resume Next
        Dim names As List(Of String) = captions.Select(Function(s) s.Replace("&", "")).ToList
        For Each ctl As Microsoft.Office.Core.CommandBarControl In m_oXl.CommandBars("Cell").Controls
            If names.Contains(ctl.Caption.Replace("&", "")) Then ctl.Enabled = enable
        Next
    End Sub
End Module
