' Stand-in for the maker's client (ESClientEvent.CesClientEvent), a server-backed program that
' can't be had. Every call prints one line "client: Member(arg, ...)" and answers from the loader
' object's ConnState JSON (which also carries this stand-in's own data) and from what it was told.
' It never calls a server.
Imports Newtonsoft.Json.Linq

Namespace ESClientEvent
    Public Class CesClientEvent
        Private Shared s_oConn As CESTypeConnState
        Private Shared s_oOperator As Object
        Private ReadOnly m_oData As JObject
        Private m_sActiveBook As String = ""
        Private ReadOnly m_oRemote As New List(Of String)

        Public Shared Sub Init(ByVal conn As CESTypeConnState, ByVal feature As Integer, ByVal cmdxml As String, ByVal scax As String,
                               ByVal xlhost As Integer, ByVal xlformat As Integer, ByVal appPath As String, ByVal xlOperator As Object)
            s_oConn = conn
            s_oOperator = xlOperator
            Print("Init", conn.loginInfo.loginOk, feature, cmdxml, scax, xlhost, xlformat, appPath)
        End Sub

        Public Sub New(ByVal loader As Object)
            m_oData = JObject.Parse(loader.ConnState)
            Print("New", Server, Port, DB, UserLogin)
        End Sub

        Private Shared Sub Print(ByVal member As String, ByVal ParamArray args() As Object)
            Console.WriteLine("client: " & member & "(" & String.Join(", ", args.Select(Function(a) Show(a))) & ")")
        End Sub

        Private Shared Function Show(ByVal a As Object) As String
            If a Is Nothing Then Return "Nothing"
            If TypeOf a Is Array Then Return "[" & String.Join(", ", CType(a, Array).Cast(Of Object).Select(Function(x) Show(x))) & "]"
            Return a.ToString
        End Function

        Private Function Data(ByVal key As String, ByVal defaultValue As Object) As Object
            Dim t As JToken = m_oData(key)
            If t Is Nothing Then Return defaultValue
            Return CType(t, JValue).Value
        End Function

        Private Function Conn(ByVal key As String) As JToken
            Return If(m_oData("conn") Is Nothing, Nothing, m_oData("conn")(key))
        End Function

        Private Function InList(ByVal key As String, ByVal fileName As String) As Boolean
            Dim lst As JArray = TryCast(m_oData(key), JArray)
            Return lst IsNot Nothing AndAlso lst.Any(Function(p) String.Equals(p.ToString, fileName, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Function BookTypeOf(ByVal fileName As String) As CESEnum_BookType
            If InList("CaseBooks", fileName) Then Return CESEnum_BookType.BkCase
            If InList("TmpBooks", fileName) Then Return CESEnum_BookType.BkTmp
            Return CESEnum_BookType.BkNone
        End Function

#Region "State"
        Public ReadOnly Property Server As String
            Get
                Return If(Conn("Server"), "").ToString
            End Get
        End Property
        Public ReadOnly Property Port As Integer
            Get
                Return CInt(If(Conn("Port"), 0))
            End Get
        End Property
        Public ReadOnly Property DB As String
            Get
                Return If(Conn("DB"), "").ToString
            End Get
        End Property
        Public ReadOnly Property UserLogin As String
            Get
                Return If(Conn("UserLogin"), "").ToString
            End Get
        End Property
        Public ReadOnly Property IsLocalHost As Boolean
            Get
                Return CBool(If(Conn("IsLocalHost"), False))
            End Get
        End Property
        Public ReadOnly Property WorkDir As String
            Get
                Return Data("WorkDir", "")
            End Get
        End Property
        Public ReadOnly Property TabVisible As Boolean
            Get
                Return Data("TabVisible", True)
            End Get
        End Property
        Public ReadOnly Property Security As Boolean
            Get
                Return Data("Security", False)
            End Get
        End Property
        Public ReadOnly Property IsDesigner As Boolean
            Get
                Return Data("IsDesigner", False)
            End Get
        End Property
        Public ReadOnly Property TmpLists As String
            Get
                Return Data("TmpLists", "")
            End Get
        End Property
        Public ReadOnly Property CaseLists As String
            Get
                Return Data("CaseLists", "")
            End Get
        End Property
        Public ReadOnly Property ShortCutLists As String
            Get
                Return Data("ShortCutLists", "")
            End Get
        End Property
        Public ReadOnly Property MoveDirect As Integer
            Get
                Return Data("MoveDirect", -4121)
            End Get
        End Property
        Public ReadOnly Property StatusBar As Boolean
            Get
                Return Data("StatusBar", True)
            End Get
        End Property
        Public ReadOnly Property HideEditBox As Boolean
            Get
                Return Data("HideEditBox", False)
            End Get
        End Property
#End Region

        Public Sub SetExcelOpt(ByVal xlOperator As Object)
            s_oOperator = xlOperator
            Print("SetExcelOpt", xlOperator.GetType.Name)
            xlOperator.SetRuleCut(Data("RuleCutLists", ""))
        End Sub

        Public Sub OnWorkbookActivate(ByVal fullName As String, ByVal name As String)
            Print("OnWorkbookActivate", fullName, name)
            m_sActiveBook = fullName
            s_oOperator.SetBookProp(BookTypeOf(fullName), Data("Paste", True), Data("PasteVOnly", False), Data("TmpPropLockFormula", False))
        End Sub

        Public Function FileInBooks(ByVal fileName As String) As Boolean
            Print("FileInBooks", fileName)
            Return BookTypeOf(fileName) <> CESEnum_BookType.BkNone
        End Function

        Public Function IsNotCaseBook(ByVal fileName As String) As Boolean
            Print("IsNotCaseBook", fileName)
            Return BookTypeOf(fileName) <> CESEnum_BookType.BkCase
        End Function

        Public Function GetState(ByRef bookType As Integer, ByRef isReadOnly As Boolean) As Boolean
            bookType = BookTypeOf(m_sActiveBook)
            isReadOnly = Data("ReadOnly", False)
            Print("GetState", bookType, isReadOnly)
            Return True
        End Function

        Public Function GetLockState() As Boolean
            Print("GetLockState")
            Return Data("Locked", False)
        End Function

        Public Function GetFieldAddress(ByVal fieldName As String, ByRef address As String, ByRef r1 As Integer, ByRef c1 As Integer,
                                        ByRef r2 As Integer, ByRef c2 As Integer, ByRef sid As Integer) As Boolean
            Print("GetFieldAddress", fieldName)
            Dim f As JToken = If(m_oData("Fields"), New JObject)(fieldName)
            If f Is Nothing Then Return False
            sid = f("sid") : address = f("address") : r1 = f("r1") : c1 = f("c1") : r2 = f("r2") : c2 = f("c2")
            Return True
        End Function

        Public Function ExecProcedure(ByVal procName As String, ByRef Rs As Object, ByRef errMsg As String, ByVal kind As Integer, ByVal args() As Object) As Boolean
            Print("ExecProcedure", procName, kind, args)
            If kind = 1 Then Rs = args
            errMsg = ""
            Return True
        End Function

        Public Function GetByDBFunction(ByVal funcName As String, ByRef Rs As Object, ByRef errMsg As String, ByVal args() As Object) As Boolean
            Print("GetByDBFunction", funcName, args)
            Rs = args
            errMsg = ""
            Return True
        End Function

#Region "NFS"
        Public Sub NFS_OpenDisk(ByRef op As String, ByRef errMsg As String, ByVal remotePath As String)
            Print("NFS_OpenDisk", op, remotePath)
            op = remotePath
            errMsg = ""
        End Sub

        Public Function NFS_listRemoteDir(ByVal readable As Boolean, ByVal writeable As Boolean, ByRef errInfo As String) As String
            Print("NFS_listRemoteDir", readable, writeable)
            Return String.Join(",", m_oRemote)
        End Function

        Public Function NFS_createRemoteFolder(ByVal remoteFolder As String, ByRef errInfo As String) As Boolean
            Print("NFS_createRemoteFolder", remoteFolder)
            If Not m_oRemote.Contains(remoteFolder) Then m_oRemote.Add(remoteFolder)
            Return True
        End Function

        Public Function NFS_uploadFolder(ByVal localFolder As String, ByVal remoteFolder As String, ByRef errInfo As String) As Boolean
            Print("NFS_uploadFolder", localFolder, remoteFolder)
            If Not IO.Directory.Exists(localFolder) Then errInfo = "not found: " & localFolder : Return False
            Return NFS_createRemoteFolder(remoteFolder, errInfo)
        End Function

        Public Function NFS_uploadFile(ByVal localFile As String, ByVal remoteFolder As String, ByRef errInfo As String) As Boolean
            Print("NFS_uploadFile", localFile, remoteFolder)
            If Not IO.File.Exists(localFile) Then errInfo = "not found: " & localFile : Return False
            Return NFS_createRemoteFolder(remoteFolder, errInfo)
        End Function

        Public Function NFS_downloadFolder(ByVal remoteFolder As String, ByVal localFolder As String, ByRef errInfo As String) As Boolean
            Print("NFS_downloadFolder", remoteFolder, localFolder)
            If Not m_oRemote.Contains(remoteFolder) Then errInfo = "not found: " & remoteFolder : Return False
            Return True
        End Function

        Public Function NFS_downloadFile(ByVal remoteFileSpec As String, ByVal localFolder As String, ByVal newFileName As String, ByRef errInfo As String) As Boolean
            Print("NFS_downloadFile", remoteFileSpec, localFolder, newFileName)
            Return NFS_downloadFolder(IO.Path.GetDirectoryName(remoteFileSpec), localFolder, errInfo)
        End Function
#End Region

#Region "Commands"
        Public Sub CloseExcel()
            Print("CloseExcel")
        End Sub
        Public Sub ShowRules()
            Print("ShowRules")
        End Sub
        Public Sub ButonClick(ByVal para As CESEnum_MenuPara, ByVal tmpName As String, ByVal nodeType As Integer)
            Print("ButonClick", para, tmpName, nodeType)
        End Sub
        Public Sub RuleCutApply(ByVal objId As String, ByVal objClass As String, ByVal objName As String)
            Print("RuleCutApply", objId, objClass, objName)
        End Sub
        Public Sub NewCase(ByVal objId As String, ByVal objClass As String, ByVal clickedRecentMenu As Boolean)
            Print("NewCase", objId, objClass, clickedRecentMenu)
        End Sub
        Public Sub OpenTmp(ByVal rtId As String, ByVal rtName As String)
            Print("OpenTmp", rtId, rtName)
        End Sub
        Public Sub DealWi(ByVal rcId As String, ByVal wiId As String, ByVal n As Integer)
            Print("DealWi", rcId, wiId, n)
        End Sub
        Public Sub AddLink(ByVal path As String, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer)
            Print("AddLink", path, sh, r, c)
        End Sub
        Public Sub AddPicture(ByVal path As String, ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer)
            Print("AddPicture", path, sh, r, c)
        End Sub
        Public Function SaveCase(ByVal beforeClose As Boolean, ByVal noForm As Boolean, ByVal askfillNext As Boolean, ByVal tempSave As Boolean,
                                 ByRef errMsg As String, ByVal fromMenu As Boolean) As Boolean
            Print("SaveCase", beforeClose, noForm, askfillNext, tempSave, fromMenu)
            errMsg = ""
            Return True
        End Function
        Public Sub ExecQuery(ByVal qryList As String)
            Print("ExecQuery", qryList)
        End Sub
        Public Sub PopTree(ByVal treeName As String)
            Print("PopTree", treeName)
        End Sub
        Public Function NewWordReport(ByVal keyValue As String, ByVal buildWay As Integer) As Boolean
            Print("NewWordReport", keyValue, buildWay)
            Return True
        End Function
        Public Sub AddWordParam(ByVal paramName As String, ByVal v As Object)
            Print("AddWordParam", paramName, v)
        End Sub
        Public Function NewReport(ByVal keyValue As String, ByVal closePre As Boolean, ByVal buildWay As Integer) As Boolean
            Print("NewReport", keyValue, closePre, buildWay)
            Return True
        End Function
        Public Sub AddInitData(ByVal destFieldName As String, ByVal srcField As Object, ByVal isValue As Boolean)
            Print("AddInitData", destFieldName, srcField, isValue)
        End Sub
        Public Function ExecUpdate(ByVal uRuleNames As String) As Boolean
            Print("ExecUpdate", uRuleNames)
            Return True
        End Function
        Public Sub InsertRow(ByVal kind As Integer, ByVal shIdx As Integer, ByVal base As Integer, ByVal num As Integer)
            Print("InsertRow", kind, shIdx, base, num)
        End Sub
        Public Sub DeleteRC(ByVal kind As Integer, ByVal shIdx As Integer, ByVal base As Integer, ByVal num As Integer)
            Print("DeleteRC", kind, shIdx, base, num)
        End Sub
        Public Function ProtectBook(ByVal fileName As String) As Boolean
            Print("ProtectBook", fileName)
            Return True
        End Function
        Public Function UnProtectBook(ByVal fileName As String) As Boolean
            Print("UnProtectBook", fileName)
            Return True
        End Function
        Public Function ReturnWi_VBA(ByRef errMsg As String) As Boolean
            Print("ReturnWi_VBA")
            errMsg = ""
            Return True
        End Function
        Public Sub PrintReport(ByVal useExcelPrint As Boolean)
            Print("PrintReport", useExcelPrint)
        End Sub
        Public Sub SaveLocal(ByVal path As String)
            Print("SaveLocal", path)
        End Sub
        Public Sub PastePicFromClipboard()
            Print("PastePicFromClipboard")
        End Sub
        Public Sub OnPasteVOnly()
            Print("OnPasteVOnly")
        End Sub
#End Region

#Region "Excel events"
        Public Sub OnSheetActivate(ByVal index As Integer)
            Print("OnSheetActivate", index)
        End Sub
        Public Sub SheetBeforeDoubleClick(ByVal index As Integer, ByVal sr As Integer, ByVal sc As Integer, ByVal er As Integer, ByVal ec As Integer)
            Print("SheetBeforeDoubleClick", index, sr, sc, er, ec)
        End Sub
        Public Sub SheetChange(ByVal index As Integer, ByVal sr As Integer, ByVal sc As Integer, ByVal er As Integer, ByVal ec As Integer, ByVal isMerge As Boolean)
            Print("SheetChange", index, sr, sc, er, ec, isMerge)
        End Sub
        Public Sub SheetFollowHyperlink(ByVal index As Integer, ByVal row As Integer, ByVal col As Integer, ByVal b As Boolean)
            Print("SheetFollowHyperlink", index, row, col, b)
        End Sub
        Public Sub SelectionChange(ByVal index As Integer, ByVal r As Integer, ByVal c As Integer, ByVal r1 As Integer, ByVal c1 As Integer,
                                   ByVal locked As Boolean, ByVal opened As Boolean)
            Print("SelectionChange", index, r, c, r1, c1, locked, opened)
        End Sub
        Public Sub OnClose(ByVal fileName As String)
            Print("OnClose", fileName)
        End Sub
        Public Sub AfterClose(ByVal fileName As String)
            Print("AfterClose", fileName)
        End Sub
        Public Sub AfterPrint()
            Print("AfterPrint")
        End Sub
        Public Sub OnSave(ByVal fileName As String, ByRef Cancel As Boolean)
            Print("OnSave", fileName, Cancel)
        End Sub
#End Region
    End Class
End Namespace
