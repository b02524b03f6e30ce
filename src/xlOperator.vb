Imports Microsoft.Office.Interop
Imports System.Threading

''' <summary>
''' The Excel operator the client drives Excel through. ConnectBase owns it; the client gets it
''' through CesClientEvent.Init and SetExcelOpt.
''' </summary>
Public Class xlOperator
    Public Event afterLogout()
    Public Event ButtonClick(ByVal Id As String)
    Public Event OnPasteVOnly()

    Public m_ClientEvent As ESClientEvent.CesClientEvent
    Public SyncContext As SynchronizationContext

    Private m_bIsPassEvent As Boolean = False
    Private m_oMenuButtons As New List(Of Microsoft.Office.Core.CommandBarButton)
    Private m_iMoveDirect As Integer
    Private m_bStatusBar As Boolean
    Private m_bFormulaBar As Boolean
    Private m_bAppAttrSaved As Boolean = False

    ''' <summary>
    ''' Adds the items of the menu-state node "CellMenu" to Excel's cell menu. A click raises
    ''' ButtonClick with the item's id.
    ''' </summary>
    Public Sub initMenu()
        SetBookProp(CESEnum_BookType.BkNone, True, False, False)
        Dim oMenu As System.Xml.XmlElement = CustomUIState.getNode("CellMenu")
        If oMenu Is Nothing Then Exit Sub
        Try
            Dim oBar As Microsoft.Office.Core.CommandBar = m_oXl.CommandBars("Cell")
            For Each oNode As System.Xml.XmlElement In oMenu.ChildNodes
                Dim oBtn As Microsoft.Office.Core.CommandBarButton = oBar.Controls.Add(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton, Temporary:=True)
                oBtn.Caption = CustomUIState.Label(oNode.GetAttribute("id"))
                oBtn.FaceId = CustomUIState.faceId(CInt(oNode.GetAttribute("actValue")))
                oBtn.Tag = oNode.GetAttribute("id")
                AddHandler oBtn.Click, AddressOf MenuButton_Click
                m_oMenuButtons.Add(oBtn)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes what initMenu added and turns Excel's own menus and keys back on.
    ''' </summary>
    Public Sub deleteMenu()
        On Error Resume Next
        For Each oBtn As Microsoft.Office.Core.CommandBarButton In m_oMenuButtons
            RemoveHandler oBtn.Click, AddressOf MenuButton_Click
            oBtn.Delete()
        Next
        m_oMenuButtons.Clear()
        CustomUIState.Security = False
        SetBookProp(CESEnum_BookType.BkNone, True, False, False)
    End Sub

    Private Sub MenuButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean)
        RaiseEvent ButtonClick(Ctrl.Tag)
    End Sub

    ''' <summary>
    ''' Puts the menus back to their state before login, then raises afterLogout.
    ''' </summary>
    Public Sub logout()
        LoginMenuStateChanged(False, False, False, False, "", "", "")
        SetRuleCut("")
        SetBookProp(CESEnum_BookType.BkNone, True, False, False)
        InvalidateAll()
        RaiseEvent afterLogout()
    End Sub

    ''' <summary>
    ''' Runs the action through SyncContext when there is one (Send when wait, else Post), else at
    ''' once.
    ''' </summary>
    Public Sub Invoke(ByVal action As Action, ByVal args As Object, ByVal wait As Boolean)
        If SyncContext Is Nothing Then
            action()
        ElseIf wait Then
            SyncContext.Send(Sub(o) action(), args)
        Else
            SyncContext.Post(Sub(o) action(), args)
        End If
    End Sub

    ''' <summary>
    ''' True while Excel is in cell-edit mode.
    ''' </summary>
    Public ReadOnly Property InEditMode As Boolean
        Get
            Return Not m_oXl.Ready
        End Get
    End Property

    ''' <summary>
    ''' A command that may not run in cell-edit mode ends the edit first.
    ''' </summary>
    Public Sub ProcInEditMode(ByVal canInEdit As Boolean)
        If Not canInEdit AndAlso InEditMode Then
            modSafeSendKey.SafeSendkeys(modSafeSendKey.Enum_SendKeysType.kEnter, "{ENTER}", True)
        End If
    End Sub

    Public Property IsPassEvent As Boolean
        Get
            Return m_bIsPassEvent
        End Get
        Set(value As Boolean)
            m_bIsPassEvent = value
        End Set
    End Property

    Public Function MyHwnd() As Integer
        Return m_oXl.Hwnd
    End Function

    Public ReadOnly Property ActiveWorkbookName As String
        Get
            If m_oXl.ActiveWorkbook Is Nothing Then Return ""
            Return m_oXl.ActiveWorkbook.Name
        End Get
    End Property

    ''' <summary>
    ''' Closes the book named fileName, or the active book, past the add-in's own close handling.
    ''' </summary>
    Public Sub CloseBook(ByVal noSave As Boolean, ByRef closed As Boolean, ByVal fileName As String)
        Dim wb As Excel.Workbook = m_oXl.ActiveWorkbook
        For Each oBk As Excel.Workbook In m_oXl.Workbooks
            If String.Equals(oBk.FullName, fileName, StringComparison.OrdinalIgnoreCase) Then wb = oBk
        Next
        If wb Is Nothing Then Exit Sub
        g_bPassClose = True
        Try
            wb.Close(SaveChanges:=Not noSave)
            closed = True
        Finally
            g_bPassClose = False
        End Try
    End Sub

    ''' <summary>
    ''' The client tells the active book's type; the menus, Excel's menus and keys follow it.
    ''' </summary>
    Public Sub SetBookProp(ByVal bk As CESEnum_BookType, ByVal paste As Boolean, ByVal pasteVOnly As Boolean, ByVal tmpPropLockFormula As Boolean)
        CustomUIState.SetBookProp(bk, paste, pasteVOnly, tmpPropLockFormula)
        CustomMenu.Invalidate()
        CustomMenu.DealExlMenuPaste()
        CustomMenu.dealExlMenu()
        CustomMenu.InvalidateControl("MyGroupWork")
        ExcelAddin.dealExlMenu()
        ExcelAddin.DealHotKey_CtrlV(Not CustomUIState.PasteVOnly)
        ExcelAddin.DealHotKey_AltF11()
    End Sub

    Public Sub LoginMenuStateChanged(ByVal tabVisible As Boolean, ByVal security As Boolean, ByVal loginOk As Boolean, ByVal isDesigner As Boolean,
                                     ByVal tmpLists As String, ByVal caseLists As String, ByVal shortCutLists As String)
        CustomUIState.TabVisible = tabVisible
        CustomUIState.Security = security
        CustomUIState.Visible("btnLogin") = Not loginOk
        CustomUIState.Visible("MenuDesign2007") = isDesigner
        CustomUIState.Visible("MenuDesign") = isDesigner
        CustomUIState.createTmpRecent(tmpLists)
        CustomUIState.createCaseRecent(caseLists)
        CustomUIState.createShortCut(shortCutLists)
        CustomMenu.showTmpRecent()
        CustomMenu.showCaseRecent()
        CustomMenu.showShortCut()
    End Sub

    ''' <summary>
    ''' The client hands its rule cuts: ids, titles and descriptions split by ",,,", the items by ",".
    ''' </summary>
    Public Sub SetRuleCut(ByVal ruleCutLists As String)
        CustomUIState.createRuleCut(ruleCutLists)
        CustomMenu.showRuleCut()
    End Sub

    Public Sub InvalidateAll()
        RibbonXControl.InvalidateControl("")
    End Sub

    ''' <summary>
    ''' Saves Excel's move-after-return direction, status bar and formula bar, then sets them.
    ''' </summary>
    Public Sub SetAppAttr(ByVal moveDirect As Integer, ByVal statusBar As Boolean, ByVal showEditBox As Boolean)
        If Not m_bAppAttrSaved Then
            m_iMoveDirect = m_oXl.MoveAfterReturnDirection
            m_bStatusBar = m_oXl.DisplayStatusBar
            m_bFormulaBar = m_oXl.DisplayFormulaBar
            m_bAppAttrSaved = True
        End If
        m_oXl.MoveAfterReturnDirection = moveDirect
        m_oXl.DisplayStatusBar = statusBar
        m_oXl.DisplayFormulaBar = showEditBox
    End Sub

    Public Sub RestoreAppAttr()
        If Not m_bAppAttrSaved Then Exit Sub
        m_oXl.MoveAfterReturnDirection = m_iMoveDirect
        m_oXl.DisplayStatusBar = m_bStatusBar
        m_oXl.DisplayFormulaBar = m_bFormulaBar
        m_bAppAttrSaved = False
    End Sub

    ''' <summary>
    ''' Installs the add-in file found beside this add-in.
    ''' </summary>
    Public Sub AddInAdd(ByVal title As String, ByVal fileName As String)
        Dim path As String = My.Application.Info.DirectoryPath & "\" & fileName
        If fileName = "" OrElse Not IO.File.Exists(path) Then Exit Sub
        m_oXl.AddIns.Add(path).Installed = True
    End Sub

    Public Sub AddinRemove(ByVal title As String, ByVal fileName As String)
        For Each oAddIn As Excel.AddIn In m_oXl.AddIns
            If oAddIn.Installed AndAlso (oAddIn.Title = title OrElse oAddIn.Name = fileName) Then oAddIn.Installed = False
        Next
    End Sub

    Public Sub onClickPaste(ByVal control As Microsoft.Office.Core.IRibbonControl, ByRef CancelDefault As Boolean)
        If CustomUIState.PasteVOnly AndAlso Not CustomUIState.NotCaseBook Then
            CancelDefault = True
            RaiseEvent OnPasteVOnly()
        End If
    End Sub

    Public Function GetShapeAttribute(Optional ByVal IsAllSheet As Boolean = False) As String
        Return ExcelAddin.GetShapeAttribute(IsAllSheet)
    End Function

    Public Function GetWebContent(ByRef xml As String, ByVal sBk As String, ByVal tabs As String, Optional ByVal sPath As String = "", Optional ByRef errMsg As String = "") As Boolean
        Return modGetWebContent.tmp_createWebContent(xml, sBk, tabs, sPath, errMsg)
    End Function
End Class
