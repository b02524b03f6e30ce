' Runs an Excel COM add-in: Office creates it through its COM registration, drives its lifetime
' through IDTExtensibility2 and asks it for ribbon XML and callbacks through IRibbonExtensibility.
' OnConnection stores the Excel Application in m_oXl and starts the ConnectBase instance, and
' OnDisconnection tears both down again. Nearly every other member forwards to that one
' ConnectBase or reads CustomUIState, so the working state lives there rather than in this class.
' Ribbon callbacks supply visibility, labels and images, and click handlers hand work to
' ConnectBase. The public non-ribbon methods form the automation surface that other code reaches
' once OnConnection has made this instance the COMAddIn's Object.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Extensibility

Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.IO

''' <summary>
''' The GUID and ProgId are what COM registration uses to find this class. Inheriting
''' StandardOleMarshalObject makes calls from other apartments arrive through the standard OLE
''' marshaler on the creating thread, instead of running free-threaded.
''' </summary>
<GuidAttribute("2A42F236-B075-4cfd-A0FC-1415DAE1E253"), ProgId("ESClient10.EsExcelAddIn")> _
Public Class Connect
    Inherits StandardOleMarshalObject
    Implements Extensibility.IDTExtensibility2
    Implements Microsoft.Office.Core.IRibbonExtensibility

    <DllImport("ole32.dll")> _
    Public Shared Function CoRegisterMessageFilter(lpMessageFilter As System.Windows.Forms.IMessageFilter, lplpMessageFilter As System.Windows.Forms.IMessageFilter) As Int32
    End Function

    ''' <summary>
    ''' Parsed copy of the ribbon XML. It is filled only by GetCustomUI when g_bIsWps is set, and
    ''' getImage reads it to find each control's image attributes.
    ''' </summary>
    Private m_oUIXml As XmlDocument
    ''' <summary>
    ''' Set True as the last step of OnConnection and False as the last step of OnDisconnection.
    ''' Connected reports it.
    ''' </summary>
    Private _bConnected As Boolean = False
    ''' <summary>
    ''' Created together with this object and used by almost every member. OnDisconnection sets it
    ''' to Nothing, so no delegating member may be called after disconnection.
    ''' </summary>
    Private m_oConnectBase As New ConnectBase
    ''' <summary>
    ''' Set by GetCustomUI. Once it is True, OnStartupComplete skips adding the blank workbook.
    ''' </summary>
    Private m_bGetCustomUICalled As Boolean = False
    Private m_bWorkBookAdded As Boolean = False


    Public Function GetXlOperator() As Object
        Return m_oConnectBase.GetXlOperator()
    End Function


    Public Sub OnBeginShutdown(ByRef custom As Array) Implements IDTExtensibility2.OnBeginShutdown
        m_oConnectBase.closeMe()
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As Array) Implements IDTExtensibility2.OnAddInsUpdate
    End Sub

    ''' <summary>
    ''' This adds a blank workbook only when Excel is hidden, has no workbooks, GetCustomUI has
    ''' not been called yet under g_bIsWps-independent RibbonX, and another connected COM
    ''' add-in's description starts with "bridetro-". m_bWorkBookAdded records this so
    ''' outerLogin can close it.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As Array) Implements IDTExtensibility2.OnStartupComplete
        ' OnConnection assigns m_oXl, so without a connection there is nothing to inspect.
        If m_oXl Is Nothing Then Exit Sub
        Dim bIsHide As Boolean = Not m_oXl.Visible
        If m_bGetCustomUICalled = False AndAlso g_bRibbonX Then
            If bIsHide AndAlso m_oXl.Workbooks.Count = 0 Then
                Dim bHasESAddIn As Boolean = False
                Dim iCnt As Integer = m_oXl.COMAddIns.Count
                Dim idx As Integer
                ' COMAddIns is a 1-based collection, so the loop runs from 1 to Count inclusive
                ' and stops at the first connected add-in that matches.
                For idx = 1 To iCnt
                    Dim oAddin As COMAddIn = m_oXl.COMAddIns.Item(idx)
                    With oAddin
                        If .Connect AndAlso .Description.ToLower.StartsWith("bridetro-") Then
                            bHasESAddIn = True
                            Exit For
                        End If
                    End With
                Next
                If bHasESAddIn Then
                    m_oXl.Workbooks.Add()
                    m_bWorkBookAdded = True
                End If
            End If
        End If

        ' Windows Forms requires this setting before any control is created in the process; it
        ' throws once a control already exists. Calling it here at startup keeps it ahead of any
        ' form the add-in shows later.
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection

        ' This uses two separate Try blocks so that a failure in ConnectBase.OnDisconnect still
        ' lets the global references below be released.
        Try
            m_oConnectBase.OnDisconnect()
            m_oConnectBase = Nothing
        Catch
        End Try
        Try
            ' Clearing the references to g_newConnState and the Excel Application, then running
            ' the collect-and-finalize cycle twice, lets finalizers release COM wrappers on the
            ' first pass and collect what they freed on the second. Without this, Excel may stay
            ' alive after the add-in unloads.
            g_newConnState = Nothing
            m_oXl = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As Exception
        End Try
        _bConnected = False
    End Sub


    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
        ' Publishing this instance as the COMAddIn's Object lets other code call the public
        ' methods below through Application.COMAddIns(...).Object.
        CType(addInInst, COMAddIn).Object = Me
        m_oXl = CType(application, Microsoft.Office.Interop.Excel.Application)
        ' ConnectBase is started only after m_oXl is set, in case its start-up reads the Excel
        ' Application.
        m_oConnectBase.OnConnect()

        _bConnected = True
    End Sub


    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Debug.Print("GetCustomUI")
        m_bGetCustomUICalled = True
        ' Assigning to the function name sets the return value. The next lines read that same XML
        ' back to build m_oUIXml, which is needed only when g_bIsWps is set.
        GetCustomUI = CustomUI.GetCustomUIXml()
        If g_bIsWps Then
            m_oUIXml = New XmlDocument
            m_oUIXml.LoadXml(GetCustomUI)
        End If
    End Function

    Public Sub rxIRibbonUI_OnLoad(ribbon As IRibbonUI)
        RibbonXControl.setRibbonX(ribbon)
    End Sub

#Region "RibbonX callback"
    Public Function getTmpContent(control As IRibbonControl) As String
        getTmpContent = CustomUI.getTmpContent
    End Function

    Public Function getCaseContent(control As IRibbonControl) As String
        getCaseContent = CustomUI.getCaseContent
    End Function

    Public Function getLabel(control As IRibbonControl) As String
        getLabel = CustomUIState.Label(control.Id)
    End Function

    Public Function getLabelRibbonX(control As IRibbonControl) As String
        getLabelRibbonX = CustomUIState.LabelRibbonX(control.Id)
    End Function

    Public Function getVisible(ByVal control As IRibbonControl) As Boolean
        getVisible = CustomUIState.Visible(control.Id)
        ' For the message-center menu, the visibility from CustomUIState is further reduced: when
        ' a login has succeeded and loginInfo.feature is 0 or less, the item is hidden.
        ' g_newConnState must be non-Nothing at this point, so this callback relies on being
        ' called between OnConnection and OnDisconnection.
        If control.Id = MENU_ID & GSMT.消息中心 Then
            If getVisible AndAlso g_newConnState.loginInfo.loginOk AndAlso g_newConnState.loginInfo.feature <= 0 Then getVisible = False
        End If
    End Function

    Public Function getImage(ByVal control As IRibbonControl) As System.Drawing.Image
        Dim bmp As System.Drawing.Bitmap
        ' This requires m_oUIXml, which GetCustomUI loads only when g_bIsWps is set. The control
        ' id is pasted straight into the XPath, and the matching element must carry an image
        ' attribute.
        Dim e As System.Xml.XmlElement = m_oUIXml.SelectSingleNode("//control[@id='" & control.Id & "']")
        ' The resource name is the image attribute plus a size suffix: image="save" with
        ' imageeso="large" gives "save24", and any other imageeso value gives "save16".
        Dim imgName As String = e.Attributes("image").Value & IIf(e.GetAttribute("imageeso") = "large", 24, 16)
        bmp = My.Resources.ResourceStrings.ResourceManager.GetObject(imgName)

        getImage = bmp
    End Function


    Public Function getShtVisible(control As IRibbonControl) As Boolean
        getShtVisible = CustomUIState.ShtVisible
    End Function

    Public Function getShtRultCutVisible(control As IRibbonControl) As Boolean
        getShtRultCutVisible = CustomUIState.ShtRuleCutVisible
    End Function

    Public Function getSecurity(control As IRibbonControl) As Boolean
        getSecurity = Not CustomUIState.Security
    End Function

    Public Function getNotCaseBook(control As IRibbonControl) As Boolean
        getNotCaseBook = CustomUIState.NotCaseBook
    End Function

    Public Function getPasteVisible(control As IRibbonControl) As Boolean
        getPasteVisible = CustomUIState.PasteVisible
    End Function

    Public Function getPasteVOnly(control As IRibbonControl) As Boolean
        ' A non-case book makes this True regardless of the paste state. Otherwise it is True only
        ' when paste is visible and PasteVOnly is set. For example, NotCaseBook=False,
        ' PasteVisible=True and PasteVOnly=True gives True here and False in getNotPasteVOnly.
        Dim bRet As Boolean = CustomUIState.NotCaseBook
        If bRet = False Then
            bRet = CustomUIState.PasteVisible
            If bRet Then
                bRet = CustomUIState.PasteVOnly
            End If
        End If
        getPasteVOnly = bRet
    End Function

    Public Function getNotPasteVOnly(control As IRibbonControl) As Boolean
        ' This mirrors getPasteVOnly except for the last step. When NotCaseBook is True, both
        ' callbacks return True. When paste is not visible, both return False. Otherwise exactly
        ' one of them is True, chosen by PasteVOnly.
        Dim bRet As Boolean = CustomUIState.NotCaseBook
        If bRet = False Then
            bRet = CustomUIState.PasteVisible
            If bRet Then
                bRet = Not CustomUIState.PasteVOnly
            End If
        End If
        getNotPasteVOnly = bRet
    End Function


    Public Function getTabVisible(control As IRibbonControl) As Boolean
        getTabVisible = CustomUIState.TabVisible
    End Function

    Public Function getShtLabel(control As IRibbonControl) As String
        getShtLabel = CustomUIState.ShtLabel(control.Id)
    End Function

    Public Function getShtRuleLabel(control As IRibbonControl) As String
        getShtRuleLabel = CustomUIState.ShtRuleLabel(control.Id)
    End Function

    Public Sub login_Click(ByVal control As IRibbonControl)
        m_oConnectBase.login()
    End Sub

    Public Sub onClickPaste(ByVal control As IRibbonControl, ByRef CancelDefault As Boolean)
        ' CancelDefault is reset before ConnectBase sees it, so the built-in paste runs unless
        ' ConnectBase sets it to True. Because it is ByRef, the final value goes back to Office.
        CancelDefault = False
        m_oConnectBase.onClickPaste(control, CancelDefault)
    End Sub

    Public Sub Button_Click(ByVal control As IRibbonControl)
        ' These click handlers do not call ConnectBase directly. Each wraps the call in a lambda
        ' and passes it to the object returned by GetXlOperator, along with Nothing and False. By
        ' contrast, login_Click, Help_Click and About_Click call ConnectBase directly.
        m_oConnectBase.GetXlOperator.Invoke(Sub() m_oConnectBase.buttonClick(control.Id), Nothing, False)
    End Sub

    Public Sub newCase_Click(ByVal control As IRibbonControl)
        m_oConnectBase.GetXlOperator.Invoke(Sub() m_oConnectBase.newCaseClick(control.Id), Nothing, False)
    End Sub

    Public Sub openTmp_Click(ByVal control As IRibbonControl)
        m_oConnectBase.GetXlOperator.Invoke(Sub() m_oConnectBase.openTmpClick(control.Id), Nothing, False)
    End Sub

    Public Sub shortCut_Click(ByVal control As IRibbonControl)
        m_oConnectBase.GetXlOperator.Invoke(Sub() m_oConnectBase.shortCutClick(control.Id), Nothing, False)
    End Sub

    Public Sub ruleCut_Click(ByVal control As IRibbonControl)
        m_oConnectBase.GetXlOperator.Invoke(Sub() m_oConnectBase.ruleCutClick(control.Id), Nothing, False)
    End Sub

    Public Sub Help_Click(ByVal control As IRibbonControl)
        m_oConnectBase.ShowHelp()
    End Sub

    Public Sub About_Click(ByVal control As IRibbonControl)
        m_oConnectBase.ShowAbout()
    End Sub
#End Region

    Public Function Connected() As Boolean
        Connected = _bConnected
    End Function

    Public Function login(server As String, port As Integer, appDb As String, uid As String, pwd As String) As Boolean
        ' This passes True as the first argument together with explicit server and credentials,
        ' whereas login_Click uses the parameterless ConnectBase.login.
        Return m_oConnectBase.login(True, server, port, appDb, uid, pwd)
    End Function

    Public Function ESF_combine(ByVal rng As Microsoft.Office.Interop.Excel.Range, Optional split As String = ",") As String
        ' The result starts as an empty string, and each kept cell value is added through
        ' PubFunc.AppItemToList with the separator. Cells inside a merge area other than its
        ' top-left, and cells that are Nothing or empty, are skipped. For example, A1="x", A2=""
        ' and A3="y" lead to calls for "x" and "y" only. Any exception returns "" and discards the
        ' partial result.
        Try
            ESF_combine = ""
            For Each cl As Microsoft.Office.Interop.Excel.Range In rng.Cells
                If Not IsMerged(cl) Then
                    If Not cl.Value Is Nothing AndAlso Not String.IsNullOrEmpty(cl.Value) Then
                        PubFunc.AppItemToList(cl.Value.ToString, ESF_combine, split)
                    End If
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' An unmerged cell's MergeArea is the cell itself, so only cells that are inside a merged
    ''' block but not at its top-left return True. The top-left cell keeps its value. Exceptions
    ''' count as not merged.
    ''' </summary>
    Private Function IsMerged(c As Microsoft.Office.Interop.Excel.Range) As Boolean
        Try
            If Not c.MergeArea Is Nothing Then
                If c.Row <> c.MergeArea.Row OrElse c.Column <> c.MergeArea.Column Then
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>将金额数字转为大写</summary>
    Public Function ESF_mnyToCap(mny As Decimal) As String
        Return ESF_CustomFunction.ESF_mnyToCap(mny)
    End Function

    Public Function ESF_mnyToUSCap(mny As Decimal) As String
        Return ESF_CustomFunction.ESF_mnyToUSCap(mny)
    End Function
    Public Function ESF_pinyin(s As String, Optional num As Integer = 0) As String
        Return ESF_CustomFunction.ESF_pinyin(s, num)
    End Function

    Public Sub PastePicFromClipboard()
        m_oConnectBase.PastePicFromClipboard()
    End Sub

    Public Function SaveCase(
            Optional beforeClose As Boolean = False,
            Optional noForm As Boolean = False,
            Optional askfillNext As Boolean = True,
            Optional tempSave As Boolean = False,
            Optional ByRef errMsg As String = "") As Boolean
        Return m_oConnectBase.SaveCase(beforeClose, noForm, askfillNext, tempSave, errMsg)
    End Function

    Public Sub ExecQuery(qryList As String)
        ' A blank or whitespace-only list returns without reaching ConnectBase.
        If qryList.Trim.Length = 0 Then Return

        m_oConnectBase.ExecQuery(qryList)
    End Sub

    Public Sub PopTree(Optional treeName As String = "")
        m_oConnectBase.PopTree(treeName)
    End Sub

    Public Function NewWordReport(Name As String) As Boolean
        ' The by-name and by-number variants call the same ConnectBase method and differ only in
        ' the final argument, 2 or 3. NewReport and NewReportById use the same pattern.
        Return m_oConnectBase.NewWordReport(Name, 2)
    End Function

    Public Function NewWordReportByNo(no As String) As Boolean
        Return m_oConnectBase.NewWordReport(no, 3)
    End Function

    Public Sub AddWordParam(paramName As String, v As Object)
        m_oConnectBase.AddWordParam(paramName, v)
    End Sub

    Public Function NewReport(Name As String, Optional closePre As Boolean = False) As Boolean
        Return m_oConnectBase.NewReport(Name, closePre, 2)
    End Function
    Public Function NewReportById(Id As String, Optional closePre As Boolean = False) As Boolean
        Return m_oConnectBase.NewReport(Id, closePre, 3)
    End Function
    Public Sub AddInitData(DestFieldName As String, SrcField As Object, Optional isValue As Boolean = True)
        m_oConnectBase.AddInitData(DestFieldName, SrcField, isValue)
    End Sub

    Public Function ExecUpdate(URuleNames As String) As Boolean
        Return m_oConnectBase.ExecUpdate(URuleNames)
    End Function

    Public Sub InsertRow(shIdx As Integer, base As Integer, num As Integer)
        m_oConnectBase.InsertRow(shIdx, base, num)
    End Sub
    Public Sub InsertColumn(shIdx As Integer, base As Integer, num As Integer)
        m_oConnectBase.InsertColumn(shIdx, base, num)
    End Sub
    Public Sub DeleteRow(shIdx As Integer, base As Integer, num As Integer)
        m_oConnectBase.DeleteRow(shIdx, base, num)
    End Sub
    Public Sub DeleteColumn(shIdx As Integer, base As Integer, num As Integer)
        m_oConnectBase.DeleteColumn(shIdx, base, num)
    End Sub

    Public Function ExecProc(ProcName As String, ByRef errMsg As String,
            Optional arg1 As Object = Nothing,
            Optional arg2 As Object = Nothing,
            Optional arg3 As Object = Nothing,
            Optional arg4 As Object = Nothing,
            Optional arg5 As Object = Nothing,
            Optional arg6 As Object = Nothing,
            Optional arg7 As Object = Nothing,
            Optional arg8 As Object = Nothing,
            Optional arg9 As Object = Nothing,
            Optional arg10 As Object = Nothing,
            Optional arg11 As Object = Nothing,
            Optional arg12 As Object = Nothing,
            Optional arg13 As Object = Nothing,
            Optional arg14 As Object = Nothing,
            Optional arg15 As Object = Nothing) As Boolean
        ' All fifteen optional arguments are passed by position, so any the caller omits arrive as
        ' Nothing. errMsg is ByRef, so ConnectBase's message reaches the caller. ExecQryProc and
        ' GetByDBFunction also return their result set through the ByRef Rs.
        Return m_oConnectBase.ExecProc(ProcName, errMsg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10, arg11, arg12, arg13, arg14, arg15)
    End Function

    Public Function ExecQryProc(ProcName As String, ByRef Rs As Object, ByRef errMsg As String,
            Optional arg1 As Object = Nothing,
            Optional arg2 As Object = Nothing,
            Optional arg3 As Object = Nothing,
            Optional arg4 As Object = Nothing,
            Optional arg5 As Object = Nothing,
            Optional arg6 As Object = Nothing,
            Optional arg7 As Object = Nothing,
            Optional arg8 As Object = Nothing,
            Optional arg9 As Object = Nothing,
            Optional arg10 As Object = Nothing,
            Optional arg11 As Object = Nothing,
            Optional arg12 As Object = Nothing,
            Optional arg13 As Object = Nothing,
            Optional arg14 As Object = Nothing,
            Optional arg15 As Object = Nothing) As Boolean
        Return m_oConnectBase.ExecQryProc(ProcName, Rs, errMsg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10, arg11, arg12, arg13, arg14, arg15)
    End Function

    Public Function GetByDBFunction(funcName As String, ByRef Rs As Object, ByRef errMsg As String,
            Optional arg1 As Object = Nothing,
            Optional arg2 As Object = Nothing,
            Optional arg3 As Object = Nothing,
            Optional arg4 As Object = Nothing,
            Optional arg5 As Object = Nothing,
            Optional arg6 As Object = Nothing,
            Optional arg7 As Object = Nothing,
            Optional arg8 As Object = Nothing,
            Optional arg9 As Object = Nothing,
            Optional arg10 As Object = Nothing,
            Optional arg11 As Object = Nothing,
            Optional arg12 As Object = Nothing,
            Optional arg13 As Object = Nothing,
            Optional arg14 As Object = Nothing,
            Optional arg15 As Object = Nothing) As Boolean
        Return m_oConnectBase.GetByDBFunction(funcName, Rs, errMsg, arg1, arg2, arg3, arg4, arg5, arg6, arg7, arg8, arg9, arg10, arg11, arg12, arg13, arg14, arg15)
    End Function

    Public Function GetLockState() As Boolean
        Return m_oConnectBase.GetLockState()
    End Function

    Public Function GetFieldAddress(
        fieldname As String,
        Optional ByRef address As String = "",
        Optional ByRef r1 As Integer = -1,
        Optional ByRef c1 As Integer = -1,
        Optional ByRef r2 As Integer = -1,
        Optional ByRef c2 As Integer = -1) As Boolean
        ' The address and row/column bounds come back through the ByRef parameters. They keep
        ' their defaults ("" and -1) unless ConnectBase writes them.
        Return m_oConnectBase.GetFieldAddress(fieldname, address, r1, c1, r2, c2)
    End Function



    Public Function GetInstallPath() As String
        ' Returns the directory of the assembly that holds this add-in, not the workbook's folder.
        Return My.Application.Info.DirectoryPath
    End Function

    Public Sub NFS_OpenDisk(Optional ByRef op As String = "", Optional ByRef errMsg As String = "", Optional remotePath As String = "")
        ' The op and errMsg parameters are ByRef, so ConnectBase can report results back through
        ' them. The NFS_* methods below likewise return errors through ByRef errInfo or errMsg.
        m_oConnectBase.NFS_OpenDisk(op, errMsg, remotePath)
    End Sub

    Public Function NFS_listRemoteDir(readable As Boolean, writeable As Boolean, Optional ByRef errMsg As String = "") As String
        Return m_oConnectBase.NFS_listRemoteDir(readable, writeable, errMsg)
    End Function

    Public Function NFS_uploadFolder(localFolder As String, remoteFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Return m_oConnectBase.NFS_uploadFolder(localFolder, remoteFolder, errInfo)
    End Function
    Public Function NFS_uploadFile(localFile As String, remoteFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Return m_oConnectBase.NFS_uploadFile(localFile, remoteFolder, errInfo)
    End Function

    Public Function NFS_downloadFolder(remoteFolder As String, localFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Return m_oConnectBase.NFS_downloadFolder(remoteFolder, localFolder, errInfo)
    End Function

    Public Function NFS_downloadFile(remoteFileSpec As String, localFolder As String, Optional newFileName As String = "", Optional ByRef errInfo As String = "") As Boolean
        Return m_oConnectBase.NFS_downloadFile(remoteFileSpec, localFolder, newFileName, errInfo)
    End Function

    Public Function NFS_createRemoteFolder(remoteFolder As String, Optional ByRef errInfo As String = "") As Boolean
        Return m_oConnectBase.NFS_createRemoteFolder(remoteFolder, errInfo)
    End Function

    Public Function ProtectBook(Optional fileName As String = "") As Boolean
        Return m_oConnectBase.ProtectBook(fileName)
    End Function
    Public Function UnProtectBook(Optional fileName As String = "") As Boolean
        Return m_oConnectBase.UnProtectBook(fileName)
    End Function

    Public Function IsNotCaseBook(Optional fileName As String = "") As Boolean
        ' With no file name, this answers from the current ribbon state. With a name, it asks
        ' ConnectBase about that specific file.
        If String.IsNullOrEmpty(fileName) Then
            Return CustomUIState.NotCaseBook
        Else
            Return m_oConnectBase.isNotCaseBook(fileName)
        End If
    End Function

    Public Function outerLogin(ByRef connectBase As Object) As Boolean
        ' When OnStartupComplete added a blank workbook, the flag is cleared before window 1 is
        ' closed, so a later outerLogin does not close another window.
        If m_bWorkBookAdded AndAlso m_oXl.Windows.Count > 0 Then
            m_bWorkBookAdded = False
            m_oXl.Windows.Item(1).Close()
        End If
        Return m_oConnectBase.outerLogin(connectBase)
    End Function

    Public Function checkUserLogin(server As String, port As Integer, appDb As String, uId As String) As Boolean
        Return m_oConnectBase.checkUserLogin(server, port, appDb, uId)
    End Function

    Public Sub dealWi(rcId As String, wiId As String)
        m_oConnectBase.dealWi(rcId, wiId)
    End Sub

    Public Sub AddLink(path As String, Optional sh As Integer = 0, Optional r As Integer = 0, Optional c As Integer = 0)
        m_oConnectBase.AddLink(path, sh, r, c)
    End Sub

    Public Sub AddPicture(path As String, Optional sh As Integer = 0, Optional r As Integer = 0, Optional c As Integer = 0)
        m_oConnectBase.AddPicture(path, sh, r, c)
    End Sub

    Public Function ReturnWi(Optional ByRef errMsg As String = "") As Boolean
        Return m_oConnectBase.returnWi(errMsg)
    End Function

    Public Sub PrintReport(Optional useExcelPrint As Boolean = False)
        m_oConnectBase.PrintReport(useExcelPrint)
    End Sub

    Public Sub ShowWorkBench(Optional tmpName As String = "", Optional nodeType As Integer = 0)
        ' Opening the workbench follows the same path as the ribbon's file-handling menu button,
        ' passing the template name and node type through to buttonClick.
        m_oConnectBase.buttonClick(MENU_ID & GSMT.文件处理, tmpName, nodeType)
    End Sub

    Public Function GetState(ByRef bookType As Integer, ByRef isReadOnly As Boolean) As Boolean
        ' bookType and isReadOnly are ByRef, so the book state is returned through them alongside
        ' the Boolean result.
        Return m_oConnectBase.GetState(bookType, isReadOnly)
    End Function

    Public Sub SaveLocal(Optional path As String = "")
        m_oConnectBase.SaveLocal(path)
    End Sub

End Class
