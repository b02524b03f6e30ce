' Loads a ribbon definition from an embedded XML resource, keeps it in one shared XmlDocument, and
' answers ribbon queries (labels, visibility, images, dynamic menu contents) by reading or
' rewriting attributes on its elements. Every element lookup goes through getNode, which serves
' elements from an id-keyed dictionary that getUIState fills, so getUIState must run before any
' other member touches the tree. The create methods rebuild or refill menu children from delimited
' strings and keep the dictionary in step with the elements they add or remove. A shared BookState
' value holds the current workbook's flags; SetBookProp and the individual properties write it,
' and the enabled and visible properties read it back.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESClient10.ResourceExternal
''' <summary>
''' All state is Shared, so there is one ribbon tree and one book state for the whole process, and
''' every caller sees the same values.
''' </summary>
Friend Class CustomUIState
    ''' <summary>
    ''' A structure held in a Shared field, so assignments such as m_oBookState.Paste = x change the
    ''' stored value in place rather than a copy.
    ''' </summary>
    Private Shared m_oBookState As BookState
    ''' <summary>
    ''' Cache from id to element; getNode may also store Nothing here for an id that is not in the
    ''' tree.
    ''' </summary>
    Private Shared m_hMenu As New Dictionary(Of String, XmlElement)
    Private Shared m_oXml As New XmlDocument

    Private Shared m_oRoot As XmlElement
    Const casePrefix As String = "Case_" '案件菜单的id
    Const tmpPrefix As String = "Tmp_" '模板菜单的id
    Const topPrefix As String = "TopMenu_" '顶层菜单的id
    Const menuPrefix As String = "Menu_"
    Const buttonClick As String = "Button_Click"
    Const newCase As String = "newCase_Click"
    Const openTmp As String = "openTmp_Click"
    ''' <summary>
    ''' Reads an embedded text resource whose name is the class namespace, then ".GridLayout.", then
    ''' fileName, and returns its whole content.
    ''' </summary>
    Friend Shared Function readFile(ByVal fileName As String) As String
        Dim oAsm As Assembly = GetType(CustomUIState).Assembly
        Dim ioStream As Stream = oAsm.GetManifestResourceStream(GetType(CustomUIState).Namespace & ".GridLayout." & fileName)
        ' If no resource has that name, GetManifestResourceStream returns Nothing and this
        ' constructor throws.
        Dim oReader As StreamReader = New StreamReader(ioStream)
        readFile = oReader.ReadToEnd()
        oReader.Close()
        oReader = Nothing
        ioStream.Close()
        ioStream = Nothing
        oAsm = Nothing
    End Function

    Friend Shared Sub getUIState()
        Dim xml As String = readFile("customUI1.xml")
        ' The placeholder is replaced with the Office custom UI namespace declaration before
        ' parsing, so the document's elements load in that namespace.
        xml = xml.Replace("ESC_XMLNAMESPACE", "xmlns=""http://schemas.microsoft.com/office/2009/07/customui""")
        m_oXml.LoadXml(xml)
        m_oRoot = m_oXml.DocumentElement
        ' Clearing first lets the method be called again to reload the tree without Add failing on
        ' ids already cached.
        m_hMenu.Clear()
        Dim xel As XmlNodeList = m_oRoot.SelectNodes("//*[@id]")
        For Each xn As XmlNode In xel
            ' Dictionary.Add throws if two elements in the resource share an id, so ids in the XML
            ' must be unique.
            m_hMenu.Add(CType(xn, XmlElement).GetAttribute("id"), CType(xn, XmlElement))
        Next

    End Sub


    ''' <summary>
    ''' 根据id,获取一个节点元素，缓存所有id带节点到一个hashtable中，减少节点查询次数
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <remarks></remarks>
    Friend Shared Function getNode(ByVal Id As String) As XmlElement
        If m_hMenu.ContainsKey(Id) Then
            Return m_hMenu(Id)
        Else
            ' Ids added after loading are searched for here. When none matches, SelectSingleNode
            ' gives Nothing, and that Nothing is cached and returned, so later calls with the same
            ' id return Nothing without searching.
            Dim oRet As XmlElement = m_oRoot.SelectSingleNode("//*[@id=""" & Id & """]")
            m_hMenu.Add(Id, oRet)
            Return oRet
        End If
    End Function

    Friend Shared Function getDynamicMenuNode(ByVal Id As CESEnum_TopMenu) As XmlElement
        ' Concatenating the enum gives its numeric value, so for example a member with value 3
        ' yields the id "TopMenu_3".
        Return getNode(topPrefix & Id)
    End Function


    ''' <summary>
    ''' 批量创建案件/案件下拉菜单，会递规地，清空上一次设置的案件/案件的所有下拉菜单
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Sub createTmpRecent(ByVal strLists As String)
        createRecent(CESEnum_TopMenu.Design, "Tmp_", strLists, "openTmp_Click")
    End Sub

    Friend Shared Sub createCaseRecent(ByVal strLists As String)
        createRecent(CESEnum_TopMenu.Reports, "Case_", strLists, "newCase_Click")
    End Sub

    Friend Shared Sub createShortCut(ByVal strLists As String)
        ' The Rule top menu has a fixed set of children; this method only refills their attributes
        ' and never adds or removes children.
        Dim oRuleTopMenu As XmlElement = getNode(topPrefix & CESEnum_TopMenu.Rule)
        Dim count As Integer = 0
        Dim lstSh() As String = Nothing
        Dim lstRt() As String = Nothing
        ' If strLists has no ",," part, lst has one element and GetValue(1) throws, so callers
        ' must always include the separator.
        If Not String.IsNullOrEmpty(strLists) AndAlso strLists.Length > 0 AndAlso strLists <> "," Then
            ' The expected form is shortcut names split by ",", then ",,", then class names split
            ' by ";". For example, "A,B,,x;y" gives a count of 2, and the first child gets title
            ' A, stid x and parameter "1".
            Dim lst() As String = Split(strLists, ",,")
            lstSh = Split(lst.GetValue(0).ToString, ",")
            lstRt = Split(lst.GetValue(1).ToString, ";")
            count = lstSh.Length
        End If

        ' categoryNumber records how many slots are in use; ShtVisible reads it back.
        oRuleTopMenu.SetAttribute("categoryNumber", count)
        Dim i As Integer = 0
        Dim sh As String = ""
        Dim rt As String = ""
        Dim panelPara As String = "0"
        For Each menuNode As XmlElement In oRuleTopMenu.ChildNodes
            sh = ""
            rt = ""
            panelPara = "0"
            ' Slots past count are blanked and given dynamicPanelPara "0". Names beyond the number
            ' of children are dropped, and lstRt needs at least count entries or GetValue(i)
            ' throws.
            If i < count Then
                sh = lstSh.GetValue(i).ToString
                rt = lstRt.GetValue(i).ToString
                panelPara = "1"
            End If
            With menuNode
                .SetAttribute("stid", rt)
                .SetAttribute("obj_id", sh)
                .SetAttribute("title", sh)
                .SetAttribute("dynamicPanelPara", panelPara)
            End With
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Works like createShortCut, but on the RulePanelTrace children, with three ",,,"-separated
    ''' lists: object ids, titles and descriptions, each split by ",".
    ''' </summary>
    Friend Shared Sub createRuleCut(ByVal strLists As String)
        Dim oRuleTopMenu As XmlElement = getNode("RulePanelTrace")
        Dim count As Integer = 0
        Dim lstObjId() As String = Nothing
        Dim lstTitle() As String = Nothing
        Dim lstDsc() As String = Nothing
        If Not String.IsNullOrEmpty(strLists) AndAlso strLists.Length > 0 AndAlso strLists <> ",,," Then
            Dim lst() As String = Split(strLists, ",,,")
            lstObjId = Split(lst.GetValue(0).ToString, ",")
            lstTitle = Split(lst.GetValue(1).ToString, ",")
            lstDsc = Split(lst.GetValue(2).ToString, ",")
            ' count follows the object id list, so the title and description lists need at least
            ' as many entries, or the loop below throws.
            count = lstObjId.Length
        End If
        oRuleTopMenu.SetAttribute("categoryNumber", count)
        Dim i As Integer = 0
        Dim objId As String = ""
        Dim title As String = ""
        Dim rdsc As String = ""
        Dim panelPara As String = ""
        For Each menuNode As XmlElement In oRuleTopMenu.ChildNodes
            objId = ""
            title = ""
            rdsc = ""
            ' Unused slots get an empty dynamicPanelPara here, where createShortCut writes "0".
            panelPara = ""
            If i < count Then
                objId = lstObjId.GetValue(i).ToString
                title = lstTitle.GetValue(i).ToString
                rdsc = lstDsc.GetValue(i).ToString
                panelPara = "1"
            End If
            With menuNode
                .SetAttribute("title", title)
                .SetAttribute("obj_id", objId)
                .SetAttribute("description", rdsc)
                .SetAttribute("dynamicPanelPara", panelPara)
            End With
            i += 1
        Next
    End Sub

    ''' <summary>
    '''批量创建案件/案件下拉菜单，会递规地，清空上一次设置的案件/案件的所有下拉菜单
    ''' </summary>
    ''' <param name="menuId">菜单一级的id</param>
    ''' <param name="prefix">菜单前缀</param>
    ''' <param name="strLists"></param>
    ''' <param name="onAction"></param>
    ''' <remarks></remarks>
    Private Shared Sub createRecent(ByVal menuId As CESEnum_TopMenu, ByVal prefix As String, ByVal strLists As String, ByVal onAction As String)
        Dim parentNode As XmlElement = getNode(topPrefix & menuId)
        ' The first itemCount children are fixed entries from the resource and survive; only the
        ' children after them are dynamic. The Reports menu keeps three fixed children, every
        ' other menu keeps two.
        Dim itemCount As Integer = 2
        If menuId = CESEnum_TopMenu.Reports Then
            itemCount = 3
        End If
        ' Removes from the end until only the fixed children are left, and evicts each removed id
        ' from the cache so getNode cannot return a detached element.
        While (parentNode.ChildNodes.Count > itemCount)
            Dim xmlMenu As XmlElement = parentNode.ChildNodes.Item(parentNode.ChildNodes.Count - 1)
            If m_hMenu.ContainsKey(xmlMenu.GetAttribute("id")) Then
                m_hMenu.Remove(xmlMenu.GetAttribute("id"))
            End If
            parentNode.RemoveChild(xmlMenu)
        End While
        If Not String.IsNullOrEmpty(strLists) Then
            If strLists.Length = 0 Then Return
            If strLists = "," Then Return
            ' The expected form is names, then ",,", then full names, for example
            ' "a,b,,Alpha,Beta". That gives the ids Tmp_a and Tmp_b with the labels "Alph" and
            ' "Beta", and the full names as obj_name.
            Dim parts As Array = Split(strLists, ",,")
            Dim lstName As Array = Split(parts.GetValue(0).ToString, ",")
            Dim lstFullName As Array = Split(parts.GetValue(1).ToString, ",")
            ' With more than one ",," the string is split only at the first one. For example,
            ' "a,,b,,c" gives the names ["a"] and the full names from "b,,c", which are ["b", "",
            ' "c"].
            If parts.Length > 2 Then
                Dim idx As Integer = strLists.IndexOf(",,")
                lstName = Split(strLists.Substring(0, idx), ",")
                lstFullName = Split(strLists.Substring(idx + 2), ",")
            End If
            Dim i As Integer = 0
            For Each itemName As String In lstName
                ' Each new item is appended after the fixed children, in the order of the names.
                Dim oNode As XmlElement = m_oXml.CreateElement("menuElement")
                parentNode.AppendChild(oNode)
                Dim itemId As String = prefix & itemName
                With oNode
                    .SetAttribute("id", itemId)
                    ' There must be a full name for every name, or the index throws.
                    .SetAttribute("label", Left(lstFullName(i), 4))
                    .SetAttribute("obj_id", itemName)
                    .SetAttribute("obj_name", lstFullName(i))
                    .SetAttribute("onAction", onAction)
                    ' Only the first dynamic item gets the getImage callback.
                    If (i = 0) Then .SetAttribute("getImage", "loadImage")
                End With
                i += 1
                ' A repeated name replaces the cache entry with the newer element, but both
                ' elements stay in the menu.
                If m_hMenu.ContainsKey(itemId) Then
                    m_hMenu.Remove(itemId)
                End If
                m_hMenu.Add(itemId, oNode)
            Next
        End If

    End Sub


#Region "Label"

    ''' <summary>
    ''' The getter uses the label attribute when it is present and not empty. Otherwise it loads the
    ''' resource string "MD" plus the element's ViewModel attribute. An element with neither label
    ''' nor ViewModel looks up just "MD".
    ''' </summary>
    Friend Shared Property Label(ByVal Id As String) As String
        Get
            Dim sReturn As String = ""
            Dim oEl As XmlElement = getNode(Id)
            ' getNode returns Nothing for an unknown id, so this line throws for ids not in the
            ' tree.
            If oEl.Attributes.GetNamedItem("label") IsNot Nothing Then
                sReturn = oEl.GetAttribute("label")
            End If
            If sReturn.Length = 0 Then
                sReturn = LoadResString("MD" & oEl.GetAttribute("ViewModel"))
            End If
            Return sReturn
        End Get
        Set(value As String)
            Dim oEl As XmlElement = getNode(Id)
            oEl.SetAttribute("label", value)
        End Set
    End Property

    Friend Shared ReadOnly Property LabelRibbonX(ByVal Id As String) As String
        Get
            Dim sReturn As String = ""
            Dim oEl As XmlElement = getNode(Id)
            ' Unlike Label, this always ignores any label attribute and uses the resource string,
            ' then appends "##".
            sReturn = LoadResString("MD" & oEl.GetAttribute("ViewModel"))
            sReturn &= "##"
            Return sReturn
        End Get
    End Property


    Friend Shared Property Label(ByVal Id As CESEnum_MenuPara) As String
        Get
            ' Menu ids are "Menu_" plus the enum's numeric value, and the call goes to the String
            ' overload.
            Dim sId As String = "Menu_" & Id
            Label = Label(sId)
        End Get
        Set(value As String)
            Dim sId As String = "Menu_" & Id
            Label(sId) = value
        End Set
    End Property

#End Region

#Region "Visible"

    Friend Shared Property Visible(ByVal Id As CESEnum_TopMenu) As Boolean
        Get
            Dim sId As String = "TopMenu_" & Id
            Visible = Visible(sId)
        End Get
        Set(value As Boolean)
            Dim sId As String = "TopMenu_" & Id
            Visible(sId) = value
        End Set
    End Property

    Friend Shared Property Visible(ByVal Id As CESEnum_MenuPara) As Boolean
        Get
            Dim sId As String = "Menu_" & Id
            Visible = Visible(sId)
        End Get
        Set(value As Boolean)
            Dim sId As String = "Menu_" & Id
            Visible(sId) = value
        End Set
    End Property

    Friend Shared Property Visible(ByVal Id As String) As Boolean
        Get
            Dim oEl As XmlElement = getNode(Id)
            ' The attribute is converted with VB string-to-Boolean rules, so "1" gives True and
            ' "0" gives False, matching what the setter writes. A missing attribute reads as "",
            ' and the conversion then throws.
            Return CType(oEl.GetAttribute("visible"), Boolean)
        End Get
        Set(value As Boolean)
            Dim oEl As XmlElement = getNode(Id)
            ' Ids that resolve to no element show a message box instead of throwing.
            If oEl Is Nothing Then
                MsgBox(Id & "未曾设定过")
            Else
                ' IIf returns Object, so the number is converted to the string "1" or "0" when it
                ' is stored.
                oEl.SetAttribute("visible", IIf(value, 1, 0))
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property ShtVisible As Boolean
        Get
            Dim oEl As XmlElement = getNode(topPrefix & CESEnum_TopMenu.Rule)
            ' Returns True once createShortCut has recorded at least one entry. A categoryNumber
            ' that is empty or not a number makes CInt throw.
            Return (CInt(oEl.GetAttribute("categoryNumber")) > 0)
        End Get
    End Property
    Friend Shared ReadOnly Property ShtRuleCutVisible As Boolean
        Get
            Dim oEl As XmlElement = getNode("RulePanelTrace")
            Return (CInt(oEl.GetAttribute("categoryNumber")) > 0)
        End Get
    End Property

    Friend Shared ReadOnly Property ShtLabel(ByVal Id As String) As String
        Get
            Dim oEl As XmlElement = getNode(Id)
            Dim sReturn As String = oEl.GetAttribute("title")
            ' A slot that createShortCut blanked has an empty title, so it falls back to the
            ' ShtConstraint menu label.
            If (sReturn.Length = 0) Then
                sReturn = Label(CESEnum_MenuPara.ShtConstraint)
            End If
            Return sReturn
        End Get
    End Property

    Friend Shared ReadOnly Property ShtRuleLabel(ByVal Id As String) As String
        Get
            Dim oEl As XmlElement = getNode(Id)
            Dim sReturn As String = oEl.GetAttribute("title")
            If (sReturn.Length = 0) Then
                ' Blank RulePanelTrace slots fall back to the RuleCutPanel menu label in the same
                ' way.
                sReturn = Label(CESEnum_MenuPara.RuleCutPanel)
            End If
            Return sReturn
        End Get
    End Property

    Friend Shared ReadOnly Property rtId(ByVal Id As String) As String
        Get
            Dim oEl As XmlElement = getNode(Id)
            Dim sReturn As String
            ' conditionId is first converted to Boolean. A value such as "5" converts to True and
            ' is returned as "5". "0" or "False" gives "", and an attribute that is missing or not
            ' numeric throws.
            If Not CType(oEl.GetAttribute("conditionId"), Boolean) Then
                sReturn = ""
            Else
                sReturn = oEl.GetAttribute("conditionId")
            End If
            Return sReturn
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Maps a menu entry to a fixed integer image id. Several entries share a value, and any entry
    ''' not listed gives 0.
    ''' </summary>
    Friend Shared Function faceId(ByVal Id As CESEnum_MenuPara) As Integer
        Dim iImageId As Integer = 0
        Select Case Id
            Case CESEnum_MenuPara.Help
                iImageId = 3998
            Case CESEnum_MenuPara.TmpNew
                iImageId = 18
            Case CESEnum_MenuPara.TmpOpen, CESEnum_MenuPara.FillSelect
                iImageId = 23
            Case CESEnum_MenuPara.MyWork
                iImageId = 1992
            Case CESEnum_MenuPara.TmpProp
                iImageId = 917
            Case CESEnum_MenuPara.TmpAuth
                iImageId = 2131
            Case CESEnum_MenuPara.FldSingle
                iImageId = 586
            Case CESEnum_MenuPara.FldMulti
                iImageId = 501
            Case CESEnum_MenuPara.Table
                iImageId = 523
            Case CESEnum_MenuPara.Rule
                iImageId = 215
            Case CESEnum_MenuPara.Workflow
                iImageId = 1048
            Case CESEnum_MenuPara.PrtProp,
                    CESEnum_MenuPara.FillPrint
                iImageId = 4
            Case CESEnum_MenuPara.CaseSave
                iImageId = 3
            Case CESEnum_MenuPara.ApplyRule
                iImageId = 215
            Case CESEnum_MenuPara.FillInsRow
                iImageId = 296
            Case CESEnum_MenuPara.FillDelRow
                iImageId = 293
            Case CESEnum_MenuPara.FillInsColumn
                iImageId = 297
            Case CESEnum_MenuPara.FillDelColumn
                iImageId = 294
            Case CESEnum_MenuPara.FillLink
                iImageId = 1576
            Case CESEnum_MenuPara.FillPicture
                iImageId = 2619
            Case CESEnum_MenuPara.FillDate
                iImageId = 1106
            Case CESEnum_MenuPara.FillPopup
                iImageId = 1553
            Case CESEnum_MenuPara.FillPrevPage
                iImageId = 1017
            Case CESEnum_MenuPara.FillNextPage
                iImageId = 1018
            Case CESEnum_MenuPara.FillTempSave
                iImageId = 271
            Case CESEnum_MenuPara.FillUntreadWI
                iImageId = 326
            Case CESEnum_MenuPara.FillMerge
                iImageId = 798
            Case CESEnum_MenuPara.FillUnMerge
                iImageId = 800
            Case CESEnum_MenuPara.FillRelatedDocs
                iImageId = 1048
            Case CESEnum_MenuPara.GatherFingerprint
                iImageId = 2619
            Case Else
                iImageId = 0
        End Select
        faceId = iImageId
    End Function

    ''' <summary>
    ''' 设置Excel菜单的可用性，这个和isBookReady不重复；后面的菜单状态一方面是根据可见性，一方面是根据是不是案件/行政/模板来分析的；设计菜单这个里面没有，不知道为什么
    ''' </summary>
    ''' <param name="bk"></param>
    ''' <remarks></remarks>
    Friend Shared Sub SetBookProp(ByVal bk As CESEnum_BookType, ByVal paste As Boolean, ByVal pasteVOnly As Boolean, ByVal tmpPropLockFormula As Boolean)
        ' Security is not touched here and keeps whatever was last set through the Security
        ' property.
        m_oBookState.Bk = bk
        m_oBookState.Paste = paste
        m_oBookState.PasteVOnly = pasteVOnly
        m_oBookState.TmpPropLockFormula = tmpPropLockFormula
        ' NotCaseBook is derived from bk here and in the BookType setter, but the NotCaseBook
        ' setter can still set it independently.
        m_oBookState.NotCaseBook = (bk <> CESEnum_BookType.BkCase)
        ' Only template books force TabVisible on. Other book types leave it at its previous value
        ' instead of turning it off.
        If bk = CESEnum_BookType.BkTmp Then
            TabVisible = True
        End If
    End Sub

    Friend Shared ReadOnly Property PrintEnabled As Boolean
        Get
            ' Printing is enabled for every non-case book; for a case book it follows the
            ' visibility of the FillPrint menu.
            Dim vRet As Boolean = m_oBookState.NotCaseBook
            If Not vRet Then
                vRet = CustomUIState.Visible(CESEnum_MenuPara.FillPrint)
            End If
            PrintEnabled = vRet
        End Get
    End Property

    Friend Shared ReadOnly Property TmpPropLockFormula As Boolean
        Get
            TmpPropLockFormula = m_oBookState.TmpPropLockFormula
        End Get
    End Property

    Friend Shared Property Security As Boolean
        Get
            ' Reports True only for a case book whose stored Security flag is set, so a stored
            ' True reads as False while a non-case book is open.
            Security = Not m_oBookState.NotCaseBook AndAlso m_oBookState.Security
        End Get
        Set(value As Boolean)
            m_oBookState.Security = value
        End Set
    End Property

    Friend Shared Property TabVisible As Boolean
        Get
            TabVisible = m_oBookState.TabVisible
        End Get
        Set(value As Boolean)
            m_oBookState.TabVisible = value
        End Set
    End Property

    Friend Shared Property PasteVisible As Boolean
        Get
            PasteVisible = m_oBookState.Paste
        End Get
        Set(value As Boolean)
            m_oBookState.Paste = value
        End Set
    End Property

    Friend Shared Property PasteVOnly As Boolean
        Get
            Return m_oBookState.PasteVOnly
        End Get
        Set(value As Boolean)
            m_oBookState.PasteVOnly = value
        End Set
    End Property

    Friend Shared Property BookType As CESEnum_BookType
        Get
            BookType = m_oBookState.Bk
        End Get
        Set(value As CESEnum_BookType)
            m_oBookState.Bk = value
            ' Keeps NotCaseBook consistent with the new book type, the same way SetBookProp does.
            NotCaseBook = (value <> CESEnum_BookType.BkCase)
        End Set
    End Property

    Friend Shared Property NotCaseBook As Boolean
        Get
            NotCaseBook = m_oBookState.NotCaseBook
        End Get
        Set(value As Boolean)
            m_oBookState.NotCaseBook = value
        End Set
    End Property

    ''' <summary>
    ''' Plain value holder for the per-book flags; the constructor just copies each argument to the
    ''' field of the same name.
    ''' </summary>
    Public Structure BookState
        Sub New(
                ByVal tabVisible As Boolean,
                ByVal notCaseBook As Boolean,
                ByVal paste As Boolean,
                ByVal pasteVOnly As Boolean,
                ByVal security As Boolean,
                ByVal bk As CESEnum_BookType,
                ByVal tmpPropLockFormula As Boolean)
            Me.TabVisible = tabVisible
            Me.NotCaseBook = notCaseBook
            Me.Paste = paste
            Me.PasteVOnly = pasteVOnly
            Me.Security = security
            Me.Bk = bk
            Me.TmpPropLockFormula = tmpPropLockFormula
        End Sub
        Dim TabVisible As Boolean
        Dim NotCaseBook As Boolean
        Dim Paste As Boolean
        Dim PasteVOnly As Boolean
        Dim Security As Boolean
        Dim Bk As CESEnum_BookType
        Dim TmpPropLockFormula As Boolean
    End Structure

End Class
