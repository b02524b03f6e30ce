''' <summary>
''' Builds the ribbon definition from the stored "CustomUI" text: adjusts it to the host flags,
''' resolves numeric labels to resource strings and returns the serialized document. It also
''' assembles menu markup for two dynamic menus from the child nodes CustomUIState returns for a
''' top-menu value.
''' </summary>
Class CustomUI

    Friend Shared Function GetCustomUIXml() As String
        Dim xmlContent As String
        xmlContent = CustomUIState.readFile("CustomUI")

        ' A plain text replace, so every occurrence, ids and callback names included, changes
        ' before parsing.
        If Not g_bEqualOrGreaterExcel2010 Then
            xmlContent = xmlContent.Replace("MenuDesign2007", "MenuDesign")
        End If
        Dim xmlDoc As System.Xml.XmlDocument
        xmlDoc = New System.Xml.XmlDocument

        Call xmlDoc.LoadXml(xmlContent)
        Dim ElementCollection As System.Xml.XmlNodeList
        ' The path is relative to the document element, so only its direct children with a label
        ' are matched; nested elements keep theirs.
        ElementCollection = xmlDoc.DocumentElement.SelectNodes("*[@label]")

        Dim strLabelID As String = ""
        Dim e, e2 As System.Xml.XmlElement
        For Each e In ElementCollection
            strLabelID = e.GetAttribute("label")
            ' For example "$$$12" becomes "12", which is numeric and is replaced by resource
            ' "CUI12"; a non-numeric label stays exactly as written, markers included.
            strLabelID = strLabelID.Replace("$$$", "")
            If IsNumeric(strLabelID) Then
                strLabelID = ResourceExternal.LoadResString("CUI" & strLabelID)
                e.SetAttribute("label", strLabelID)
            End If
        Next

        If (g_bIsWps) Then

            ElementCollection = xmlDoc.DocumentElement.SelectNodes("*[@screentip]")
            For Each e2 In ElementCollection
                e2.SetAttribute("supertip", e2.Attributes("screentip").Value)
                e2.SetAttribute("screentip", "")
                e2.RemoveAttribute("onLoadImage")
            Next
        End If

        GetCustomUIXml = xmlDoc.OuterXml
    End Function

    Friend Shared Function getCaseContent() As String
        Return getContent(CESEnum_TopMenu.Reports)
    End Function

    Friend Shared Function getTmpContent() As String
        Return getContent(CESEnum_TopMenu.Design)
    End Function
    ''' <summary>
    ''' Returns "" when no node exists for Id; otherwise one button per child inside a menu whose id
    ''' is always "ReportTmpList".
    ''' </summary>
    Private Shared Function getContent(ByVal Id As CESEnum_TopMenu) As String
        Dim oNode As System.Xml.XmlElement = CustomUIState.getDynamicMenuNode(Id)
        If oNode Is Nothing Then
            Return ""
        End If

        Dim sXml As String = "<menu itemSize=""large"" id=""ReportTmpList"">"
        Dim sId As String = ""
        Dim imageMso As String = ""
        For Each oItem As System.Xml.XmlElement In oNode.ChildNodes
            With oItem
                Dim sSize As String = ""
                If .Attributes.GetNamedItem("size") IsNot Nothing Then
                    sSize = " size=""" & .GetAttribute("size") & """"
                End If

                If (.GetAttribute("LabelID").Contains("CUI")) Then
                    imageMso = ResourceExternal.LoadResString(.GetAttribute("LabelID"))
                Else
                    imageMso = .GetAttribute("LabelID")
                End If

                sId = .GetAttribute("id")

                ' onBtnClick items are rerouted to onMenuClick and keep their label; other items
                ' keep their own onAction and get no label.
                If .GetAttribute("onAction") = "onBtnClick" Then
                    sXml &= "<button" & sSize & " label=""" & .GetAttribute("label") & """ imageMso=""" & imageMso & """ onAction=""onMenuClick"" id=""" & sId & """/>"

                Else
                    sXml &= "<button" & sSize & " onAction=""" & .GetAttribute("onAction") & """ imageMso=""" & imageMso & """ id=""" & sId & """/>"
                End If

            End With
        Next

        sXml &= "</menu>"

        Return sXml

    End Function


End Class
