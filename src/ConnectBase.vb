' Bridges the Excel add-in to an ESClientEvent.CesClientEvent session: Excel application events
' and ribbon clicks arrive here and are forwarded to the client-event object, while the xlOperator
' field handles menus, workbook closing and logout. A session starts in two steps: login launches
' ESClientLoader.exe, and the loader later calls outerLogin, which builds the client-event object
' and sets _bLogined. Most forwarding methods first check _bLogined, or NeedHookExlEvent_, which
' also requires a managed workbook type. On a COMException most of them call m_oOperator.logout,
' whose afterLogout event clears the session state. DisplayAlerts is switched off around several
' client calls and restored in Finally blocks.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json

Friend Class ConnectBase
    Inherits StandardOleMarshalObject
    ''' <summary>
    ''' Declared WithEvents so the SheetX and WorkbookX handlers below attach as soon as setApp
    ''' assigns the running Excel application, and detach again when OnDisconnect sets it to
    ''' Nothing.
    ''' </summary>
    Private WithEvents m_oApp As Excel.Application

    ''' <summary>
    ''' The live session object; Nothing until outerLogin runs and again after afterLogout or
    ''' OnDisconnect, so every use is meant to sit behind a _bLogined or null check.
    ''' </summary>
    Private m_ClientEvent As ESClientEvent.CesClientEvent

    ''' <summary>
    ''' Created in the constructor and kept for the add-in's lifetime; its OnPasteVOnly, afterLogout
    ''' and ButtonClick events are handled at the end of this class.
    ''' </summary>
    Private WithEvents m_oOperator As xlOperator

    ''' <summary>
    ''' Becomes True only as the last step of outerLogin and returns to False only in the
    ''' afterLogout handler; a successful login call alone does not set it.
    ''' </summary>
    Private _bLogined As Boolean = False
    ''' <summary>
    ''' Marks a placeholder workbook that login adds when none is open, so that outerLogin, or
    ''' login's failure path, can close Workbooks(1) again.
    ''' </summary>
    Private _addWorkBook As Boolean = False
    Sub New()
        m_oOperator = New xlOperator
    End Sub

    Friend Function GetXlOperator() As xlOperator
        GetXlOperator = m_oOperator
    End Function

    Friend Sub OnConnect()
        setApp()
    End Sub

    ''' <summary>
    ''' Order matters here: m_oApp must be assigned first so the Excel event handlers are live, then
    ''' the registry and UI state are refreshed before the operator builds its menus from that
    ''' state.
    ''' </summary>
    Private Sub setApp()
        m_oApp = m_oXl
        ExcelAddin.delRegKey()
        ExcelAddin.setAppInfo()
        CustomUIState.getUIState()
        m_oOperator.initMenu()
        If g_bEqualOrGreaterExcel2007 Then
        End If
    End Sub


    Friend Sub OnDisconnect()
        ' On Error Resume Next lets every later cleanup step run even if deleting the menu or the
        ' registry key fails.
        On Error Resume Next
        m_oOperator.deleteMenu()
        ExcelAddin.delRegKey()
        m_oApp = Nothing
        m_oOperator = Nothing
        m_ClientEvent = Nothing
    End Sub

    Friend Sub closeMe()
        ' Asking the session to close Excel only makes sense once outerLogin has completed and the
        ' client-event object still exists.
        If Not _bLogined Then
            Exit Sub
        End If

        If m_ClientEvent Is Nothing Then
            Exit Sub
        End If
        Try
            m_ClientEvent.CloseExcel()
        Catch exp As COMException
            m_oOperator.logout()
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub ShowHelp()
        Call BaseForm.ShowHelp()
    End Sub

    Friend Sub ShowAbout()
        Dim frm As New frm_AboutMe
        Dim devDir As String = ""
        Dim port As Integer = 0
        Dim useLocal As Boolean = False
        Dim localPort As Integer = 0

        Try
            If _bLogined Then
                If Not m_ClientEvent Is Nothing Then
                End If
            End If
        Catch exp As COMException
            m_oOperator.logout()
        Catch ex As Exception
        End Try
        ' The form is handed the local default values declared above.
        frm.ShowAndReturn(devDir, port, useLocal, localPort)
        frm = Nothing
    End Sub

    Friend Function ExecProc(ByVal ProcName As String, ByRef errMsg As String, ByVal ParamArray Args() As Object) As Boolean
        Try
            ' Exit Function leaves the default False as the result and errMsg untouched, so a
            ' caller that is not logged in, or has no managed workbook open, sees failure with no
            ' message.
            If Not NeedHookExlEvent_(False) Then Exit Function
            Dim i As Integer
            Dim arg() As Object = Nothing
            arg = Args
            ' Trims the ParamArray at the first Nothing, so trailing Nothing arguments are never
            ' sent; for Args (5, Nothing, 7) only one element (5) remains, and if the first
            ' argument is Nothing, ReDim to -1 leaves an empty array.
            If Not arg Is Nothing Then
                For i = 0 To UBound(arg)
                    If arg(i) Is Nothing Then
                        ReDim Preserve arg(i - 1)
                        Exit For
                    End If
                Next
            End If
            ' The fourth argument is 0 here and 1 in ExecQryProc; that number and whether a record
            ' set is requested (Nothing here, Rs there) are the only differences between the two
            ' calls.
            ExecProc = m_ClientEvent.ExecProcedure(ProcName, Nothing, errMsg, 0, arg)
        Catch exp As COMException
            errMsg = exp.Message
            m_oOperator.logout()
            Return False
        Catch ex As Exception
            errMsg = ex.Message
            Return False
        End Try

    End Function


    Friend Function ExecQryProc(ByVal ProcName As String, ByRef Rs As Object, ByRef errMsg As String, ByVal ParamArray Args() As Object) As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Exit Function
            Dim i As Integer
            Dim arg() As Object = Nothing
            arg = Args
            ' Same trimming as in ExecProc: arguments after the first Nothing are dropped before
            ' the call.
            If Not arg Is Nothing Then
                For i = 0 To UBound(arg)
                    If arg(i) Is Nothing Then
                        ReDim Preserve arg(i - 1)
                        Exit For
                    End If
                Next
            End If
            ' Rs is filled by ExecProcedure when it succeeds; on any exception it keeps whatever
            ' the caller passed in.
            ExecQryProc = m_ClientEvent.ExecProcedure(ProcName, Rs, errMsg, 1, arg)
        Catch exp As COMException
            errMsg = exp.Message
            m_oOperator.logout()
            Return False
        Catch ex As Exception
            errMsg = ex.Message
            Return False
        End Try
    End Function

    Friend Function GetByDBFunction(ByVal funcName As String, ByRef Rs As Object, ByRef errMsg As String,
        ByVal ParamArray Args() As Object) As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Exit Function
            Dim i As Integer
            Dim arg() As Object = Nothing
            arg = Args
            ' Same first-Nothing trimming as ExecProc, applied before the database function call.
            If Not arg Is Nothing Then
                For i = 0 To UBound(arg)
                    If arg(i) Is Nothing Then
                        ReDim Preserve arg(i - 1)
                        Exit For
                    End If
                Next
            End If
            GetByDBFunction = m_ClientEvent.GetByDBFunction(funcName, Rs, errMsg, arg)

        Catch exp As COMException
            errMsg = exp.Message
            m_oOperator.logout()
            Return False

        Catch ex As Exception
            errMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All three parameters are optional; op and errMsg are ByRef, so the session can write results
    ''' back through them.
    ''' </summary>
    Friend Sub NFS_OpenDisk(Optional ByRef op As String = "", Optional ByRef errMsg As String = "", Optional remotePath As String = "")
        Try
            If Not NeedHookExlEvent_(False) Then Exit Sub
            Call m_ClientEvent.NFS_OpenDisk(op, errMsg, remotePath)
        Catch exp As COMException
            errMsg = exp.Message
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            errMsg = ex.Message
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string both when no session is active and on failure; only errInfo tells
    ''' the two apart, and in the no-session case it is left as passed.
    ''' </summary>
    Friend Function NFS_listRemoteDir(readable As Boolean, writeable As Boolean, Optional ByRef errInfo As String = "") As String
        Try
            If Not NeedHookExlEvent_(False) Then Return ""
            Return m_ClientEvent.NFS_listRemoteDir(readable, writeable, errInfo)
        Catch exp As COMException
            NFS_listRemoteDir = ""
            errInfo = exp.Message
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            NFS_listRemoteDir = ""
            errInfo = ex.Message
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' This and the next NFS_ wrappers share one pattern: False with no errInfo when not hooked,
    ''' False with errInfo set from the exception message on failure, and a logout only for COM
    ''' failures.
    ''' </summary>
    Friend Function NFS_uploadFolder(localFolder As String, remoteFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Return False
            Return m_ClientEvent.NFS_uploadFolder(localFolder, remoteFolder, errInfo)
        Catch exp As COMException
            errInfo = exp.Message
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errInfo = ex.Message
            Exit Function
        End Try
    End Function

    Friend Function NFS_uploadFile(localFile As String, remoteFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Return False
            Return m_ClientEvent.NFS_uploadFile(localFile, remoteFolder, errInfo)
        Catch exp As COMException
            errInfo = exp.Message
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errInfo = ex.Message
            Exit Function
        End Try
    End Function

    Friend Function NFS_downloadFolder(remoteFolder As String, localFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Return False
            Return m_ClientEvent.NFS_downloadFolder(remoteFolder, localFolder, errInfo)
        Catch exp As COMException
            errInfo = exp.Message
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errInfo = ex.Message
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' newFileName comes before errInfo, so a caller that wants errInfo back must pass newFileName
    ''' explicitly, for example as an empty string.
    ''' </summary>
    Friend Function NFS_downloadFile(remoteFileSpec As String, localFolder As String, Optional newFileName As String = "", Optional ByRef errInfo As String = "") As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Return False
            Return m_ClientEvent.NFS_downloadFile(remoteFileSpec, localFolder, newFileName, errInfo)
        Catch exp As COMException
            errInfo = exp.Message
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errInfo = ex.Message
            Exit Function
        End Try
    End Function

    Friend Function NFS_createRemoteFolder(remoteFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Try
            If Not NeedHookExlEvent_(False) Then Return False
            Return m_ClientEvent.NFS_createRemoteFolder(remoteFolder, errInfo)
        Catch exp As COMException
            errInfo = exp.Message
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errInfo = ex.Message
            Exit Function
        End Try
    End Function

    Friend Function login(ByVal withPara As Boolean, ByVal server As String, ByVal port As Integer,
                          ByVal appDb As String, ByVal UserLogin As String,
                          ByVal UserPwd As String) As Boolean
        ' A second call while a session exists returns the default False immediately, without
        ' launching another loader.
        If _bLogined Then Exit Function
        Dim path As String = ""
        ' The loader must sit in the add-in's own directory; when it is missing an error is shown
        ' and nothing is launched.
        path = My.Application.Info.DirectoryPath & "\ESClientLoader.exe"
        If Not IO.File.Exists(path) Then
            ShowError(ResourceExternal.LoadResString(10390) & path, ResourceExternal.LoadResString(10426))
            Return False
        End If
        Dim cmd As String = ""
        Dim args As String = ""
        Try
            ' The loader arguments include the active workbook's full name, so a workbook must
            ' exist; one is added and remembered in _addWorkBook so it can be closed later.
            If m_oApp.Workbooks.Count = 0 Then
                m_oApp.Workbooks.Add()
                _addWorkBook = True
            End If
            cmd = ResourceExternal.LoadResString(10462) & path & ResourceExternal.LoadResString(10468)
            args = CType(1, String) & ResourceExternal.LoadResString(10474) & m_oApp.ActiveWorkbook.FullName & ResourceExternal.LoadResString(10482)
            ' Server, port, database, user and password are appended only when withPara is True;
            ' the parameterless login overload always passes False, so the loader then starts with
            ' just the workbook name.
            If withPara Then
                args = args & ResourceExternal.LoadResString(10488) & server & ResourceExternal.LoadResString(10496) & port & ResourceExternal.LoadResString(10504) & appDb &
                                    ResourceExternal.LoadResString(10512) & UserLogin & ResourceExternal.LoadResString(10522) & UserPwd &
                                    ResourceExternal.LoadResString(10532)
            End If
            ' Shell is called with Wait set to False, so login returns True as soon as the loader
            ' has started; the session itself only becomes active when the loader calls
            ' outerLogin.
            Shell(cmd & ResourceExternal.LoadResString(10538) & args, AppWinStyle.NormalFocus, False)

            login = True
        Catch exp As System.IO.FileNotFoundException
            Process.Start(cmd, args)
            login = True
        Catch ex As Exception
            ' On any other failure the placeholder workbook added above is closed again before the
            ' error is shown, and the function returns False.
            If _addWorkBook Then
                _addWorkBook = False
                If m_oApp.Workbooks.Count > 0 Then
                    m_oApp.Workbooks(1).Close()
                End If
            End If
            ShowError(ex, ResourceExternal.LoadResString(10544))
        End Try

    End Function

    ''' <summary>
    ''' Convenience overload used by the ribbon's login button; it launches the loader without
    ''' connection parameters.
    ''' </summary>
    Friend Function login() As Boolean
        login = login(False, "", 0, "", "", "")
    End Function

    ''' <summary>
    ''' Called back by the loader with a late-bound object whose ConnState property holds JSON; the
    ''' anonymous template fixes the field names and types that DeserializeAnonymousType maps into.
    ''' </summary>
    Friend Function outerLogin(ByRef oLoader) As Boolean
        Dim oConnState = JsonConvert.DeserializeAnonymousType(oLoader.ConnState, New With {.conn = New CESTypeConnState, .feature = 0, .cmdxml = "",
                                                        .xlhost = 0, .xlformat = 0,
                                                        .appPath = "", .scax = ""})
        ' The shared Init call receives the decoded settings and the operator before any
        ' CesClientEvent instance is built from the loader.
        ESClientEvent.CesClientEvent.Init(oConnState.conn, oConnState.feature, oConnState.cmdxml,
                                          oConnState.scax, oConnState.xlhost, oConnState.xlformat, oConnState.appPath, m_oOperator)
        g_newConnState = oConnState.conn
        m_ClientEvent = New ESClientEvent.CesClientEvent(oLoader)
        ' The operator and the session are linked in both directions, so that operator actions and
        ' session callbacks can reach each other.
        m_ClientEvent.SetExcelOpt(m_oOperator)
        m_oOperator.m_ClientEvent = m_ClientEvent
        Application.EnableVisualStyles()
        Dim frmLogin As New Form

        ' Captures the synchronization context of the thread running outerLogin and stores it on
        ' the operator.
        m_oOperator.SyncContext = Threading.SynchronizationContext.Current

        g_sWorkDir = m_ClientEvent.WorkDir
        ' Ribbon state is rebuilt from the session's visibility, security, designer flag and
        ' lists, and then invalidated so that the ribbon redraws with it.
        m_oOperator.LoginMenuStateChanged(m_ClientEvent.TabVisible, m_ClientEvent.Security, True, m_ClientEvent.IsDesigner, m_ClientEvent.TmpLists, m_ClientEvent.CaseLists, m_ClientEvent.ShortCutLists)
        m_oOperator.InvalidateAll()
        m_oOperator.SetAppAttr(m_ClientEvent.MoveDirect, m_ClientEvent.StatusBar, Not m_ClientEvent.HideEditBox)
        m_oOperator.AddInAdd(ResourceExternal.LoadResString(10728), ResourceExternal.LoadResString(10748))
        ' The placeholder workbook that login added only to have an active workbook name is closed
        ' now that the session is running.
        If _addWorkBook Then
            _addWorkBook = False
            If m_oApp.Workbooks.Count > 0 Then
                m_oApp.Workbooks(1).Close()
            End If
        End If
        outerLogin = True
        ' Set last, so that event handlers guarded by _bLogined ignore Excel events until every
        ' step above has finished.
        _bLogined = True
    End Function


    Public Function checkUserLogin(ByVal server As String, ByVal port As Integer,
                                   ByVal appDb As String, ByVal uId As String) As Boolean
        Try
            ' Returns False straight away unless a session is active.
            checkUserLogin = (_bLogined AndAlso Not m_ClientEvent Is Nothing)
            If Not checkUserLogin Then Return checkUserLogin
            ' For a local-host session the server name is not compared. For example, a session on
            ' port 8080, database "sales" and user "U01" matches ("other", 8080, "SALES", "u01")
            ' when local; otherwise it fails because "OTHER" differs from the session server.
            If m_ClientEvent.IsLocalHost Then
                ' Database and user names are compared after UCase, so case differences do not
                ' matter; the port must match exactly.
                checkUserLogin = (m_ClientEvent.Port = port AndAlso
                      UCase(m_ClientEvent.DB) = UCase(appDb) AndAlso
                      UCase(m_ClientEvent.UserLogin) = UCase(uId))
                Exit Function
            End If
            checkUserLogin = (UCase(m_ClientEvent.Server) = UCase(server) AndAlso
                      m_ClientEvent.Port = port AndAlso
                      UCase(m_ClientEvent.DB) = UCase(appDb) AndAlso
                      UCase(m_ClientEvent.UserLogin) = UCase(uId))
        Catch exp As COMException
            m_oOperator.logout()
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Sub onClickPaste(ByVal control As Microsoft.Office.Core.IRibbonControl, ByRef CancelDefault As Boolean)

        ' The paste override is forwarded only while a session is active; otherwise CancelDefault
        ' keeps its incoming value.
        If Not _bLogined Then Exit Sub
        m_oOperator.onClickPaste(control, CancelDefault)
    End Sub

    Friend Sub buttonClick(ByVal Id As String, Optional ByVal tmpName As String = "", Optional ByVal nodeType As Integer = 0)
        Try
            If Not _bLogined Then Exit Sub
            Dim isEditMode As Boolean = True
            Dim ownEnabled As Boolean
            Dim addWinToProc As Boolean
            Dim actType As Integer
            Dim procWin As Integer = 0
            ' The ribbon node carries the button's attributes; a missing node or an "enabled"
            ' value that cannot convert to Boolean raises an exception, and the generic Catch
            ' below then exits silently.
            Dim node As XmlElement = CustomUIState.getNode(Id)
            ownEnabled = CType(node.GetAttribute("enabled"), Boolean)
            If Not ownEnabled Then Exit Sub
            isEditMode = True
            ' Buttons listed by ItemExists under "editModes"/"execlass" run with edit mode set to
            ' False; all others run with it set to True.
            If PubFunc.ItemExists(Id, "editModes", "execlass") Then
                isEditMode = False
            End If
            m_oOperator.ProcInEditMode(isEditMode)
            procWin = 0
            ' For procType 48 on Excel 2010 or later, the operator's window handle is saved before
            ' the click so that focus can be returned to it afterwards.
            addWinToProc = (CType(node.GetAttribute("procType"), Integer) = 48 AndAlso g_bEqualOrGreaterExcel2010)
            If addWinToProc Then procWin = m_oOperator.MyHwnd()
            actType = node.GetAttribute("actType")
            ' actType 25 opens the rule display; every other actType passes the node's actValue,
            ' converted to Integer and then to CESEnum_MenuPara, to the session together with
            ' tmpName and nodeType.
            If actType = 25 Then
                Call m_ClientEvent.ShowRules()
            Else
                m_ClientEvent.ButonClick(CType(CType(node.GetAttribute("actValue"), Integer), ESClientEvent.CESEnum_MenuPara), tmpName, nodeType)
            End If
            If addWinToProc Then
                Dim hWnd As IntPtr = NativeMethods.GetForegroundWindow()
                ' Only when the click has left another window in the foreground is the saved
                ' window reactivated.
                If CType(procWin, IntPtr) <> hWnd Then
                    ActiveProcByHwnd(procWin)
                End If
            End If
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub shortCutClick(ByVal Id As String)
        ' Shares NewCase with newCaseClick; the True flag tells the session that the request came
        ' from the recent/shortcut menu.
        NewCase(Id, True)
    End Sub

#Disable Warning BC42105 ' 函数并非所有路径都返回值
    Friend Sub ruleCutClick(ByVal Id As String)
        Try
            If Not _bLogined Then Exit Sub
            ' Returns quietly when the node is missing or has no obj_id; the obj_name and stid
            ' attributes are passed as read, even when empty.
            Dim node As XmlElement = CustomUIState.getNode(Id)
            If node Is Nothing Then Exit Sub
            Dim objId As String = node.GetAttribute("obj_id")

            If String.IsNullOrEmpty(objId) Then Exit Sub
            Dim objClass As String
            Dim objName As String = node.GetAttribute("obj_name")

            objClass = node.GetAttribute("stid")
            m_ClientEvent.RuleCutApply(objId, objClass, objName)

        Catch ex As Exception
            ' Any failure, COM failures included, is only shown in a message box here; unlike most
            ' wrappers, this path does not log out.
            MessageBox.Show(ex.Message)

        End Try
    End Sub
#Enable Warning BC42105 ' 函数并非所有路径都返回值

    Friend Sub newCaseClick(ByVal Id As String)
        NewCase(Id, False)
    End Sub

    ''' <summary>
    ''' Shared by shortCutClick (True) and newCaseClick (False); it reads obj_id and stid from the
    ''' ribbon node and asks the session for a new case of that object.
    ''' </summary>
    Private Sub NewCase(ByVal id As String, ByVal clickedRecentMenu As Boolean)
        Try
            If Not _bLogined Then Exit Sub
            Dim node As XmlElement = CustomUIState.getNode(id)
            If node Is Nothing Then Exit Sub
            Dim objId As String = node.GetAttribute("obj_id")
            If String.IsNullOrEmpty(objId) Then Exit Sub
            Dim objClass As String
            objClass = node.GetAttribute("stid")
            m_ClientEvent.NewCase(objId, objClass, clickedRecentMenu)

        Catch ex As Exception
            ' Like ruleCutClick, every exception here is shown to the user and no logout takes
            ' place.
            MessageBox.Show(ex.Message)

        End Try
    End Sub
    Friend Sub openTmpClick(ByVal Id As String)
        Try
            If Not _bLogined Then Exit Sub
            Dim node As XmlElement = CustomUIState.getNode(Id)
            If node Is Nothing Then Exit Sub
            Dim objId As String = node.GetAttribute("obj_id")
            Dim objName As String = node.GetAttribute("obj_name")
            ' Both attribute values have already been copied, so the node reference is released
            ' before the template is opened.
            node = Nothing
            If objId.Length = 0 Then Exit Sub
            openTmp(objId, objName)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    

    Friend Function isNotCaseBook(ByVal fileName As String) As Boolean
        Try
            ' Every uncertain outcome (no session, COM failure with logout, other errors) falls
            ' through to True, so callers treat an unknown book as not being a case book.
            If Not _bLogined Then Return True
            Return m_ClientEvent.IsNotCaseBook(fileName)
        Catch exp As COMException
            m_oOperator.logout()
        Catch ex As Exception
        End Try
        Return True
    End Function

    Friend Sub dealWi(ByVal rcId As String, ByVal wiId As String)
        Try
            If Not _bLogined Then Exit Sub
            ' The third argument is always -1 from this entry point.
            m_ClientEvent.DealWi(rcId, wiId, -1)

        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub AddLink(ByVal path As String, Optional ByVal sh As Integer = 0, Optional ByVal r As Integer = 0, Optional ByVal c As Integer = 0)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            ' If any one of sh, r or c is 0, all three are replaced from the active sheet index
            ' and the active cell; AddLink(p, 2, 5, 0) with cell D7 active on sheet 1 sends sheet
            ' 1, row 7, column 4.
            If sh = 0 OrElse r = 0 OrElse c = 0 Then
                ' The cast to Worksheet throws when the active sheet is a chart sheet; the generic
                ' Catch then makes the call a silent no-op.
                sh = (CType(m_oXl.ActiveSheet, Excel.Worksheet)).Index
                Dim rng As Excel.Range = m_oXl.ActiveCell
                r = rng.Row
                c = rng.Column
                rng = Nothing
            End If
            m_ClientEvent.AddLink(path, sh, r, c)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub AddPicture(ByVal path As String, Optional ByVal sh As Integer = 0, Optional ByVal r As Integer = 0, Optional ByVal c As Integer = 0)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            ' Same defaulting as AddLink: a zero in any position makes the active sheet and cell
            ' supply all three values.
            If sh = 0 OrElse r = 0 OrElse c = 0 Then
                sh = (CType(m_oXl.ActiveSheet, Excel.Worksheet)).Index
                Dim rng As Excel.Range = m_oXl.ActiveCell
                r = rng.Row
                c = rng.Column
                rng = Nothing
            End If
            m_ClientEvent.AddPicture(path, sh, r, c)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Function SaveCase(ByVal beforeClose As Boolean, ByVal noForm As Boolean,
                             ByVal askfillNext As Boolean, ByVal tempSave As Boolean, ByRef errMsg As String) As Boolean
        Try
            ' Requires a case book; for any other book type the result is the default False and
            ' errMsg is untouched.
            If Not NeedHookExlEvent_(True) Then Exit Function
            Return m_ClientEvent.SaveCase(beforeClose, noForm, askfillNext, tempSave, errMsg, False)

        Catch exp As COMException
            ' On a COM failure the result is False but errMsg is not set, unlike the generic
            ' failure below.
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errMsg = ex.Message
            Exit Function
        End Try
    End Function

    Friend Sub ExecQuery(ByVal qryList As String)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.ExecQuery(qryList)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub PopTree(ByVal treeName As String)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.PopTree(treeName)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' NewWordReport and NewReport check only _bLogined, not the book type, so they can run from
    ''' any workbook once a session exists.
    ''' </summary>
    Friend Function NewWordReport(ByVal keyValue As String, ByVal buildWay As Integer) As Boolean
        Try
            If Not _bLogined Then Return False
            Return m_ClientEvent.NewWordReport(keyValue, buildWay)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    Friend Sub AddWordParam(ByVal paramName As String, ByVal v As Object)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.AddWordParam(paramName, v)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Function NewReport(ByVal keyValue As String, ByVal closePre As Boolean, ByVal buildWay As Integer) As Boolean
        Try
            If Not _bLogined Then Return False
            Return m_ClientEvent.NewReport(keyValue, closePre, buildWay)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    Friend Sub AddInitData(ByVal DestFieldName As String, ByVal SrcField As Object, Optional isValue As Boolean = True)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.AddInitData(DestFieldName, SrcField, isValue)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Function GetLockState() As Boolean
        Try
            If Not NeedHookExlEvent_(True) Then Exit Function
            Return m_ClientEvent.GetLockState()
        Catch exp As COMException
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' sid receives the field's one-based sheet index from the session; a failed lookup or a
    ''' non-positive sid makes the whole call report False.
    ''' </summary>
    Friend Function GetFieldAddress(ByVal fieldname As String, Optional ByRef address As String = "", Optional ByRef r1 As Integer = -1, Optional ByRef c1 As Integer = -1, Optional ByRef r2 As Integer = -1, Optional ByRef c2 As Integer = -1) As Boolean
        Try
            If Not _bLogined Then Exit Function
            Dim sid As Integer = -1
            GetFieldAddress = m_ClientEvent.GetFieldAddress(fieldname, address, r1, c1, r2, c2, sid)
            If Not GetFieldAddress OrElse sid <= 0 Then
                GetFieldAddress = False
                Exit Function
            End If
            ' The address is qualified with the sheet name only when the field sits on another
            ' sheet; "B3" on sheet 2 named Data, while sheet 1 is active, becomes "Data!B3".
            If (CType(m_oXl.ActiveSheet, Excel.Worksheet)).Index <> sid Then
                address = (CType(m_oXl.ActiveWorkbook.Worksheets(sid), Excel.Worksheet)).Name & "!" & address
            End If
            GetFieldAddress = True
        Catch exp As COMException
            m_oOperator.logout()
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function ExecUpdate(ByVal URuleNames As String) As Boolean
        Try
            If Not NeedHookExlEvent_(True) Then Exit Function
            Return m_ClientEvent.ExecUpdate(URuleNames)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try
    End Function
    Friend Sub InsertRow(ByVal shIdx As Integer, ByVal base As Integer, ByVal num As Integer)
        Try

            If Not NeedHookExlEvent_(True) Then Exit Sub
            ' Insertions and deletions share two session methods; the first argument is 2 for rows
            ' and 3 for columns, and InsertColumn, DeleteRow and DeleteColumn follow the same
            ' scheme.
            m_ClientEvent.InsertRow(2, shIdx, base, num)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub InsertColumn(ByVal shIdx As Integer, ByVal base As Integer, ByVal num As Integer)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.InsertRow(3, shIdx, base, num)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub DeleteRow(ByVal shIdx As Integer, ByVal base As Integer, ByVal num As Integer)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.DeleteRC(2, shIdx, base, num)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Sub DeleteColumn(ByVal shIdx As Integer, ByVal base As Integer, ByVal num As Integer)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.DeleteRC(3, shIdx, base, num)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Friend Function ProtectBook(Optional ByVal fileName As String = "") As Boolean
        Try
            ' Protect and unprotect check only for an active session; the empty default fileName
            ' is passed through unchanged to the session.
            If Not _bLogined Then Exit Function
            ProtectBook = m_ClientEvent.ProtectBook(fileName)
        Catch exp As COMException
            m_oOperator.logout()
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function UnProtectBook(Optional ByVal fileName As String = "") As Boolean
        Try
            If Not _bLogined Then Exit Function
            UnProtectBook = m_ClientEvent.UnProtectBook(fileName)
        Catch exp As COMException
            m_oOperator.logout()
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function returnWi(Optional ByRef errMsg As String = "") As Boolean
        Try
            If Not NeedHookExlEvent_(True) Then Exit Function
            ' The VBA-facing return call; a COM failure returns False without an errMsg, any other
            ' failure returns False with the exception message.
            Return m_ClientEvent.ReturnWi_VBA(errMsg)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            errMsg = ex.Message
            Exit Function
        End Try
    End Function

    Public Sub PrintReport(Optional ByVal useExcelPrint As Boolean = False)
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            m_ClientEvent.PrintReport(useExcelPrint)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Public Function GetState(ByRef bookType As Integer, ByRef isReadOnly As Boolean) As Boolean
        Try
            ' No login or book-type check: with no session, m_ClientEvent is Nothing, the call
            ' throws, and the generic Catch returns False with bookType and isReadOnly unchanged.
            GetState = m_ClientEvent.GetState(bookType, isReadOnly)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    Public Sub SaveLocal(ByVal path As String)
        m_ClientEvent.SaveLocal(path)
    End Sub

    Friend Sub PastePicFromClipboard()
        Try
            m_ClientEvent.PastePicFromClipboard()
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Only called from openTmpClick after its login and obj_id checks, so it does no checks of its
    ''' own.
    ''' </summary>
    Private Sub openTmp(ByVal rtId As String, ByVal rtName As String)
        Try
            m_ClientEvent.OpenTmp(rtId, rtName)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub


#Disable Warning BC42105 ' 函数并非所有路径都返回值
    ''' <summary>
    ''' Raised by the operator for paste-values-only; it is forwarded only while a session is
    ''' active.
    ''' </summary>
    Private Sub m_oOperator_OnPasteVOnly() Handles m_oOperator.OnPasteVOnly
        If Not _bLogined Then Exit Sub
        Try
            m_ClientEvent.OnPasteVOnly()
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the operator has logged out; clearing the session object and _bLogined first
    ''' makes every guarded handler ignore Excel events during the restore steps that follow.
    ''' </summary>
    Private Sub m_oOperator_afterLogout() Handles m_oOperator.afterLogout
        m_ClientEvent = Nothing
        _bLogined = False
        g_sWorkDir = ""
        ' Restores the application attributes changed by SetAppAttr in outerLogin and removes the
        ' add-in that outerLogin added.
        m_oOperator.RestoreAppAttr()
        m_oOperator.AddinRemove(ResourceExternal.LoadResString(11048), ResourceExternal.LoadResString(11068))
    End Sub

    Private Sub m_oOperator_ButtonClick(ByVal Id As String) Handles m_oOperator.ButtonClick
        Try
            Dim node As XmlElement = CustomUIState.getNode(Id)
            If node Is Nothing Then Exit Sub
            ' nodeType starts from a resource default and is replaced by the node's attribute only
            ' when that attribute exists.
            Dim nodeType As String = ResourceExternal.LoadResString(11078)
            If node.Attributes.GetNamedItem(ResourceExternal.LoadResString(11106)) IsNot Nothing Then
                nodeType = node.GetAttribute(ResourceExternal.LoadResString(11126))
            End If
            Select Case nodeType
                Case ResourceExternal.LoadResString(11146)
                    ' Login, help and about are dispatched without a login check, so these buttons
                    ' also work before a session exists; the other cases check _bLogined inside
                    ' the called method.
                    login()
                Case ResourceExternal.LoadResString(11172)
                    ShowHelp()
                Case ResourceExternal.LoadResString(11196)
                    ShowAbout()
                Case ResourceExternal.LoadResString(11222)
                    openTmpClick(Id)
                Case ResourceExternal.LoadResString(11252)
                    newCaseClick(Id)
                Case ResourceExternal.LoadResString(11282)
                    shortCutClick(Id)
                Case Else
                    ' For any other node type the operator is first switched to edit mode; if it
                    ' then reports InEditMode, buttonClick is routed through the operator's Invoke
                    ' instead of being called directly.
                    m_oOperator.ProcInEditMode(True)
                    If m_oOperator.InEditMode Then
                        m_oOperator.Invoke(Sub() buttonClick(Id), Nothing, False)
                    Else
                        buttonClick(Id)
                    End If
            End Select
        Catch ex As Exception

        End Try

    End Sub


    Private Sub m_oApp_SheetActivate(ByVal Sh As Object) Handles m_oApp.SheetActivate

        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            ' The session hears about the newly active sheet index only on Excel 2013 or later and
            ' only for worksheets; the selection update below runs in every hooked case, with
            ' Opened set to True.
            If g_bEqualOrGreaterExcel2013 AndAlso TypeOf Sh Is Microsoft.Office.Interop.Excel.Worksheet Then
                m_ClientEvent.OnSheetActivate(Sh.Index)
            End If
            Call selectionChangeByOpen(Sh, m_oXl.ActiveCell, True)
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11328))
        End Try
    End Sub

    Private Sub m_oApp_SheetBeforeDoubleClick(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean) Handles m_oApp.SheetBeforeDoubleClick
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            If Not TypeOf Sh Is Microsoft.Office.Interop.Excel.Worksheet Then Exit Sub
            ' Double-clicks are forwarded only for case books, as the bounds of the target block;
            ' B2:D5 gives sr=2, sc=2, er=5, ec=4.
            If CustomUIState.BookType = CESEnum_BookType.BkCase Then

                Dim sr As Integer
                Dim sc As Integer
                Dim er As Integer
                Dim ec As Integer
                sr = Target.Row
                sc = Target.Column
                er = sr + Target.Rows.Count() - 1
                ec = sc + Target.Columns.Count() - 1
                m_oApp.DisplayAlerts = False
                m_ClientEvent.SheetBeforeDoubleClick((CType(Sh, Excel.Worksheet)).Index, sr, sc, er, ec)

            End If

        Catch exp As COMException
            m_oOperator.logout()
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11364))
        Finally
            ' Finally also runs on the early exits above, so DisplayAlerts is set back to True
            ' after every double-click, hooked or not.
            m_oApp.DisplayAlerts = True
        End Try
    End Sub

    Private Sub m_oApp_SheetChange(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles m_oApp.SheetChange
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            Dim isMerge As Boolean
            Dim sr As Integer, sc As Integer, er As Integer, ec As Integer

            ' The changed block is widened to whole merged areas: the start comes from the first
            ' cell's merge area and the end from the last cell's, so B2:C2 with C2 inside merged
            ' C2:D3 becomes B2:D3.
            Dim rc As Excel.Range = Target.Cells(1, 1)
            Dim rng As Excel.Range = rc.MergeArea
            sr = rng.Row
            sc = rng.Column
            rng = Target.Cells(Target.Rows.Count(), Target.Columns.Count())
            rng = rng.MergeArea
            er = rng.Row + rng.Rows.Count - 1
            ec = rng.Column + rng.Columns.Count - 1

            Dim wsh As Excel.Worksheet = Sh
            rng = wsh.Range(wsh.Cells(sr, sc), wsh.Cells(er, ec))
            ' isMerge is True when the first and last cells of the widened block share one merge
            ' area, as with a single merged block or a single unmerged cell; for B2:D3 above, B2
            ' versus C2:D3 gives False.
            isMerge = LCase(CType(rng.Cells(1, 1), Excel.Range).MergeArea.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)) =
                      LCase(CType(rng.Cells(rng.Rows.Count, rng.Columns.Count), Excel.Range).MergeArea.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1))
            m_ClientEvent.SheetChange(wsh.Index, sr, sc, er,
                                      ec, isMerge)


        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11400))
        End Try

    End Sub

    Private Sub m_oApp_SheetFollowHyperlink(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Hyperlink) Handles m_oApp.SheetFollowHyperlink
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            ' Links with an external Address are left to Excel, so only in-document links reach
            ' the session.
            If Len(Target.Address) > 0 Then 'wps支持外部连接（Target.address是外部文件）不生成超链接事件
                Exit Sub
            End If
            ' The position sent to the session is taken from the active cell, not from the
            ' hyperlink object.
            Dim rng As Excel.Range = m_oXl.ActiveCell
            Dim col As Integer
            Dim row As Integer
            row = rng.Row
            col = rng.Column
            m_oApp.DisplayAlerts = False

            Dim bn As String = m_oOperator.ActiveWorkbookName
            ' The session callback is routed through the operator's Invoke rather than called
            ' inline from the Excel event.
            m_oOperator.Invoke(Sub() m_ClientEvent.SheetFollowHyperlink((CType(Sh, Excel.Worksheet)).Index, row, col, False), Nothing, False)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11436))
        Finally
            m_oApp.DisplayAlerts = True
        End Try
    End Sub

    Private Sub m_oApp_SheetSelectionChange(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles m_oApp.SheetSelectionChange
        ' Selection changes reach selectionChangeByOpen with Opened set to False; SheetActivate
        ' uses the same routine with True.
        If Not NeedHookExlEvent_(True) Then Exit Sub
        selectionChangeByOpen(Sh, Target, False)

    End Sub

    Private Sub selectionChangeByOpen(ByVal sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range, ByVal Opened As Boolean)

        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            If Not TypeOf sh Is Microsoft.Office.Interop.Excel.Worksheet Then Exit Sub
            ' Only case books report selections; the block bounds are computed as in the
            ' double-click handler, and only the top-left cell decides the Locked flag.
            If CustomUIState.BookType = CESEnum_BookType.BkCase Then
                Dim r As Integer
                Dim c As Integer
                Dim r1 As Integer
                Dim c1 As Integer
                r = Target.Row
                c = Target.Column
                r1 = r + Target.Rows.Count() - 1
                c1 = c + Target.Columns.Count() - 1
                Dim Locked As Boolean
                Dim rc As Excel.Range = Target.Cells(1, 1)
                Locked = rc.Locked
                m_oApp.DisplayAlerts = False
                m_ClientEvent.SelectionChange((CType(sh, Excel.Worksheet)).Index, r, c, r1, c1, Locked, Opened)
            End If
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11472))
        Finally
            m_oApp.DisplayAlerts = True
        End Try
    End Sub

    Private Sub m_oApp_WorkbookActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles m_oApp.WorkbookActivate
        If Not _bLogined Then Exit Sub
        If m_ClientEvent Is Nothing Then
            Exit Sub
        End If
        Try
            Dim BookName As String = ""
            Dim bkFullName As String = ""
            ' A missing workbook is reported as empty name strings rather than skipped.
            If Not Wb Is Nothing Then
                bkFullName = Wb.FullName
                BookName = Wb.Name
            End If
            m_ClientEvent.OnWorkbookActivate(bkFullName, BookName)
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11508))
        Finally
        End Try
    End Sub

    Private Sub m_oApp_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles m_oApp.WorkbookBeforeClose
        ' Exits early when another handler has already cancelled the close, and for books not held
        ' by the session.
        If Cancel Then Exit Sub
        If Wb Is Nothing Then Exit Sub
        If Not _bLogined Then Exit Sub
        If m_ClientEvent Is Nothing Then Exit Sub
        Dim inCESBook As Boolean = False
        If _bLogined Then
            Try
                ' A COM failure while checking membership logs out and leaves inCESBook False, so
                ' Excel goes on closing the book normally.
                inCESBook = m_ClientEvent.FileInBooks(Wb.FullName)
            Catch exp As COMException
                m_oOperator.logout()
            Catch ex As Exception
            End Try
        End If
        If Not inCESBook Then Exit Sub
        If inCESBook Then
            ' g_bPassClose lets the close through untouched; otherwise Excel's own close is
            ' cancelled and the add-in takes over.
            If g_bPassClose Then Exit Sub
            If Not m_oXl.ScreenUpdating Then m_oXl.ScreenUpdating = True
            Cancel = True
            If Not Wb.Saved Then
                Try
                    m_oApp.DisplayAlerts = False
                    ' Unsaved books are handed to the session's close handling, routed through the
                    ' operator's Invoke on Excel 2013 or later when only one window is open.
                    If g_bEqualOrGreaterExcel2013 AndAlso m_oXl.Windows.Count = 1 Then
                        m_oOperator.Invoke(Sub() m_ClientEvent.OnClose(Wb.FullName), Nothing, False)
                    Else
                        m_ClientEvent.OnClose(Wb.FullName)
                    End If
                Catch exp As COMException
                    m_oOperator.logout()
                Catch ex As Exception
                Finally
                    m_oApp.DisplayAlerts = True
                End Try
            Else
                ' Saved books are closed straight away, with noSave set to False.
                closeBook(Wb.FullName, False)
            End If

            m_oXl.Application.ScreenUpdating = True

        End If

    End Sub
    Private Sub closeBook(ByVal fileName As String, Optional ByVal noSave As Boolean = True, Optional ByRef closed As Boolean = False)
        ' The operator closes the book first, and only then is the session told, through
        ' AfterClose, that the file is gone.
        m_oOperator.CloseBook(noSave, closed, fileName)
        Try
            m_ClientEvent.AfterClose(fileName)
        Catch exp As COMException
            m_oOperator.logout()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub m_oApp_WorkbookBeforePrint(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles m_oApp.WorkbookBeforePrint
        Try
            If Not NeedHookExlEvent_(True) Then Exit Sub
            ' Prints the operator marks as passed are left alone; otherwise printing is allowed
            ' only when CustomUIState.PrintEnabled is set.
            If m_oOperator.IsPassEvent Then Exit Sub
            If Not CustomUIState.PrintEnabled Then
                Cancel = True
                ShowError(ResourceExternal.LoadResString(11544), ResourceExternal.LoadResString(11560))
                Exit Sub
            End If
            ' AfterPrint is called from the before-print event, before Excel prints.
            m_ClientEvent.AfterPrint()
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub m_oApp_WorkbookBeforeSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles m_oApp.WorkbookBeforeSave
        Try
            ' Uses the overload without an argument, so saves are handled for every managed book
            ' type, not only case books.
            If Not NeedHookExlEvent_() Then Exit Sub
            If Cancel Then Exit Sub
            If Wb Is Nothing Then Exit Sub
            ' On Excel 2013 or later, Save As from the dialog is cancelled for case books without
            ' telling the session.
            If SaveAsUI AndAlso g_bEqualOrGreaterExcel2013 AndAlso CustomUIState.BookType = CESEnum_BookType.BkCase Then
                Cancel = True
                Exit Sub
            End If
            m_oApp.DisplayAlerts = False
            ' Before Excel 2013, Cancel is already set to True for case books when it reaches
            ' OnSave; whatever value it holds afterwards goes back to Excel.
            If Not g_bEqualOrGreaterExcel2013 AndAlso CustomUIState.BookType = CESEnum_BookType.BkCase Then
                Cancel = True
            End If
            m_ClientEvent.OnSave(Wb.FullName, Cancel)
            '如果是保存返回Cancel的值为true，wps保存出错（表现为不可编辑文档，选择另存保存才知道里面保存出错）。
            If Cancel Then m_oXl.Application.ScreenUpdating = True
        Catch exp As COMException
            m_oOperator.logout()
            Exit Sub
        Catch ex As Exception
            ShowError(ex, ResourceExternal.LoadResString(11596))
        Finally
            m_oApp.DisplayAlerts = True
        End Try
    End Sub

    ''' <summary>
    ''' Overload used where any managed book type should count.
    ''' </summary>
    Private Function NeedHookExlEvent_() As Boolean
        Return NeedHookExlEvent_(False)
    End Function

    Private Function NeedHookExlEvent_(ByVal hookOnlyOnCase As Boolean) As Boolean
        Try
            If _bLogined Then
                ' True only with an active session and a book type above BkNone; when
                ' hookOnlyOnCase is set, the book must also be BkCase, otherwise the default False
                ' is returned.
                If CustomUIState.BookType > CESEnum_BookType.BkNone Then
                    If hookOnlyOnCase AndAlso CustomUIState.BookType <> CESEnum_BookType.BkCase Then Exit Function

                    NeedHookExlEvent_ = True
                End If
            End If
        Catch ex As Exception
            NeedHookExlEvent_ = False
        End Try
    End Function

#Disable Warning BC42105 ' 函数并非所有路径都返回值
    Private Sub ActiveProcByHwnd(ByVal hwnd As Integer)
        ' Pending messages are processed first, so the window state read below is current.
        Application.DoEvents()
        ' Reads the window style and restores the window first if the minimized style bit is set.
        Dim dwStyle As Integer = NativeMethods.GetWindowLong(CType(hwnd, IntPtr), -16)
        If (dwStyle And &H20000000) = &H20000000 Then
            NativeMethods.ShowWindow(CType(hwnd, IntPtr), NativeMethods.ShowWindowCommands.Restore)
        End If
        ' Setting the window topmost and then not-topmost, without moving or resizing it, lifts it
        ' above other windows without leaving it pinned there; SetForegroundWindow then gives it
        ' focus.
        NativeMethods.SetWindowPos(CType(hwnd, IntPtr), CType(-1, IntPtr), 0, 0, 0, 0, 3)
        NativeMethods.SetWindowPos(CType(hwnd, IntPtr), CType(-2, IntPtr), 0, 0, 0, 0, 3)
        NativeMethods.SetForegroundWindow(CType(hwnd, IntPtr))
    End Sub
#Enable Warning BC42105 ' 函数并非所有路径都返回值
End Class
