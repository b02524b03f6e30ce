' Computes an evaluation depth for each rc formula node in an XML tree and stores it on that node
' as the srelc attribute. f_calculateFsDeepth asks f_getFormulaDeepth for every rc node. Then, if
' any rc carries isf='1', it clears the cached results on rc nodes marked isfb='1' and computes
' them again. f_getFormulaDeepth walks each section child of an rc, looks up the cells that
' section covers, recurses into their formulas and keeps the deepest result. srelc is the shared
' cache: a node that already has it is never recomputed, so clearing must come before the second
' pass.
Option Explicit On

Imports System.Xml

Module modCalFormulaDeep
    '计算运算深度
    Public Sub f_calculateFsDeepth(ByRef oFs As XmlElement, Optional ByRef errMsg As String = "")
        Dim oList As XmlNodeList, oRNode As XmlElement
        ' GetElementsByTagName returns rc elements at any depth below oFs. Each call stores srelc,
        ' so later rc nodes that reach earlier ones through recursion reuse the stored value.
        oList = oFs.GetElementsByTagName("rc")
        For Each oRNode In oList
            f_getFormulaDeepth(oFs, oRNode, errMsg)
        Next
        ' An XPath path starting with // searches the whole document that owns oFs, not only its
        ' subtree. The second pass runs only when at least one isf='1' node exists.
        oList = oFs.SelectNodes("//rc[@isf='1']")
        If oList.Count > 0 Then
            oList = oFs.SelectNodes("//rc[@isfb='1']")
            For Each oRNode In oList
                ' Removing srelc is what forces recomputation, because f_getFormulaDeepth returns
                ' any stored srelc at once.
                oRNode.RemoveAttribute("isfb")
                oRNode.RemoveAttribute("stabsf")
                oRNode.RemoveAttribute("etabsf")
                oRNode.RemoveAttribute("srelc")
            Next
            ' Every node is cleared before any is recomputed, so recursion that reaches another
            ' cleared node computes it fresh instead of reading its old srelc.
            For Each oRNode In oList
                f_getFormulaDeepth(oFs, oRNode, errMsg)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Result is the largest adjusted cell depth, plus one for each cycle hit, plus 1. ids is
    ''' passed ByVal, so each recursive branch carries its own chain of tags and sibling branches
    ''' don't see each other's.
    ''' </summary>
    Private Function f_getFormulaDeepth(ByRef oFs As XmlElement, ByRef rcNode As XmlElement, ByRef errMsg As String, Optional ByVal ids As String = "") As Integer
        ' A stored srelc is returned at once, so an rc node's depth is worked out again only after
        ' f_calculateFsDeepth clears it; other lookups reuse it.
        If Not rcNode.Attributes.GetNamedItem("srelc") Is Nothing Then
            Return CInt(rcNode.GetAttribute("srelc"))
        End If

        Dim oSect As XmlElement, oCell As XmlElement
        Dim flag As String = ""
        ' From here on, any error appends a tab, the error text and a line break to errMsg and
        ' exits. If that happens before the result is assigned, the function returns 0. A bad
        ' srelc value at the Return above is not covered by this handler and raises to the caller.
        On Error GoTo L1
        Dim depth As Integer = 0
        Dim sd As Integer = 0
        Dim scTag As String = rcNode.GetAttribute("tag")
        ' ids grows as a comma-joined chain of the rc tags on the current recursion path, e.g. "a"
        ' then "a,b".
        If ids.Length = 0 Then
            ids = scTag
        Else
            ids &= "," & scTag
        End If

        Dim lStartTab As Integer
        Dim lEndTab As Integer
        Dim iSt As Integer
        Dim iEt As Integer
        Dim lTabs As Integer
        Dim iTabs As Integer
        Dim i As Integer
        Dim cellDepth As Integer
        Dim rate As Integer
        Dim sTag As String
        For Each oSect In rcNode.ChildNodes
            lStartTab = CInt(oSect.GetAttribute("stab"))
            iSt = CInt(oSect.GetAttribute("ctrlsi"))
            lEndTab = CInt(oSect.GetAttribute("etab"))
            iEt = CInt(oSect.GetAttribute("ctrlei"))
            iTabs = CInt(oSect.GetAttribute("tabs"))

            ' A VB For loop with a start greater than its end runs zero times, so a reversed range
            ' adds nothing in this pass.
            For lTabs = lStartTab To lEndTab
                For i = iSt To iEt
                    '计算单元格公式
                    '读取小于该单元格的公式if中最大行深则该单元格行深=最大行深+1
                    oCell = oFs.SelectSingleNode(StringTable.eZ4PBJm4t(17558) & iTabs & StringTable.eZ4PBJm4t(17592) & lTabs & StringTable.eZ4PBJm4t(17618) & lTabs & StringTable.eZ4PBJm4t(17632) & i & StringTable.eZ4PBJm4t(17666) & i & StringTable.eZ4PBJm4t(17680))
                    If oCell Is Nothing Then
                        cellDepth = 0
                    Else
                        If oCell.Attributes.GetNamedItem(StringTable.eZ4PBJm4t(17696)) Is Nothing Then
                            sTag = oCell.GetAttribute(StringTable.eZ4PBJm4t(17708))
                            ' A cell whose tag is already on the ids chain would recurse forever.
                            ' Instead it counts 0 and adds one to depth, which is added once at
                            ' the end.
                            If InStr(StringTable.eZ4PBJm4t(17714) & ids & StringTable.eZ4PBJm4t(17720), StringTable.eZ4PBJm4t(17726) & sTag & StringTable.eZ4PBJm4t(17732)) > 0 Then
                                cellDepth = 0
                                depth += 1
                            Else
                                cellDepth = f_getFormulaDeepth(oFs, oCell, errMsg, ids)
                            End If
                        Else
                            cellDepth = CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17738)))
                        End If
                        If cellDepth > 0 Then
                            ' When the first attribute exceeds the second, the depth is shifted by
                            ' the distance from a stored position times a rate. Example: cellDepth
                            ' 2, lTabs 5, stored 3, rate 1 gives 2+(5-3)*1 = 4. CInt rounds any
                            ' fractional result.
                            If CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17750))) > CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17758))) Then
                                rate = CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17766)))
                                cellDepth = CInt(cellDepth + (lTabs - CDbl(oCell.GetAttribute(StringTable.eZ4PBJm4t(17778)))) * rate)
                            ElseIf CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17786))) > CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17794))) Then
                                rate = CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(17802)))
                                cellDepth = CInt(cellDepth + (i - CDbl(oCell.GetAttribute(StringTable.eZ4PBJm4t(17814)))) * rate)
                            End If
                        End If
                    End If
                    If sd < cellDepth Then
                        sd = cellDepth
                    End If
                Next
            Next
        Next
        ' Example: deepest cell 3 and one cycle hit give 3+1+1 = 5.
        sd += depth + 1
        ' srelc is stored before the reverse pass, so recursion during that pass sees the forward
        ' depth for this node.
        rcNode.SetAttribute("srelc", sd)

        f_getFormulaDeepth = sd

        ' A node counts as reversed when stab exceeds etab, or otherwise when ctrlsi exceeds
        ' ctrlei. The stab test wins when both hold.
        If CInt(rcNode.GetAttribute("stab")) > CInt(rcNode.GetAttribute("etab")) Then
            flag = "stab"
        ElseIf CInt(rcNode.GetAttribute("ctrlsi")) > CInt(rcNode.GetAttribute("ctrlei")) Then
            flag = "ctrlsi"
        End If
        If flag <> "" Then
            ' iForwardDepth keeps the forward depth so the reverse result can be compared with it.
            Dim iForwardDepth As Integer = sd
            '先清除原值
            sd = 0
            depth = 0
            Dim iShift As Integer
            rcNode.SetAttribute("reverse", -1)
            For Each oSect In rcNode.ChildNodes
                lStartTab = CInt(oSect.GetAttribute("stab"))
                iSt = CInt(oSect.GetAttribute("ctrlsi"))
                lEndTab = CInt(oSect.GetAttribute("etab"))
                iEt = CInt(oSect.GetAttribute("ctrlei"))
                iTabs = CInt(oSect.GetAttribute("tabs"))
                ' In the stab case, only sections carrying stabsf get their bounds moved. In the
                ' ctrlsi case, only sections carrying isfb do.
                If flag = "stab" Then
                    '反序标从etab重新开始=0
                    If oSect.Attributes.GetNamedItem("stabsf") IsNot Nothing Then
                        If CInt(oSect.GetAttribute("stab")) > CInt(oSect.GetAttribute("etab")) Then
                            lStartTab += 1
                        End If
                        If CInt(oSect.GetAttribute("ctrlsi")) > CInt(oSect.GetAttribute("ctrlei")) Then
                            lEndTab += 1
                        End If
                    End If
                Else
                    If oSect.Attributes.GetNamedItem("isfb") IsNot Nothing Then
                        If CInt(oSect.GetAttribute("stab")) > CInt(oSect.GetAttribute("etab")) Then
                            iSt += 1
                        End If
                        If CInt(oSect.GetAttribute("ctrlsi")) > CInt(oSect.GetAttribute("ctrlei")) Then
                            iEt += 1
                        End If
                    End If
                End If
                For lTabs = lStartTab To lEndTab
                    For i = iSt To iEt
                        '计算单元格公式
                        '读取小于该单元格的公式if中最大行深则该单元格行深=最大行深+1
                        oCell = oFs.SelectSingleNode(StringTable.eZ4PBJm4t(18040) & iTabs & StringTable.eZ4PBJm4t(18074) & lTabs & StringTable.eZ4PBJm4t(18100) & lTabs & StringTable.eZ4PBJm4t(18114) & i & StringTable.eZ4PBJm4t(18148) & i & StringTable.eZ4PBJm4t(18162))
                        If oCell Is Nothing Then
                            cellDepth = 0
                        Else
                            If oCell.Attributes.GetNamedItem(StringTable.eZ4PBJm4t(18178)) Is Nothing Then
                                sTag = oCell.GetAttribute(StringTable.eZ4PBJm4t(18190))
                                If InStr(StringTable.eZ4PBJm4t(18196) & ids & StringTable.eZ4PBJm4t(18202), StringTable.eZ4PBJm4t(18208) & sTag & StringTable.eZ4PBJm4t(18214)) > 0 Then
                                    cellDepth = 0
                                    depth += 1
                                Else
                                    cellDepth = f_getFormulaDeepth(oFs, oCell, errMsg, ids)
                                End If
                            Else
                                cellDepth = CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18220)))
                            End If
                            If cellDepth > 0 Then
                                If CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18232))) > CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18240))) Then
                                    rate = CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18248)))
                                    cellDepth = CInt(cellDepth + (lTabs - CDbl(oCell.GetAttribute(StringTable.eZ4PBJm4t(18260)))) * rate)
                                ElseIf CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18268))) > CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18276))) Then
                                    rate = CInt(oCell.GetAttribute(StringTable.eZ4PBJm4t(18284)))
                                    cellDepth = CInt(cellDepth + (i - CDbl(oCell.GetAttribute(StringTable.eZ4PBJm4t(18296)))) * rate)
                                End If
                            End If
                        End If
                        If sd < cellDepth Then
                            sd = cellDepth
                        End If
                    Next
                Next
            Next
            sd = sd + depth + 1
            ' The shift is reverse depth minus forward depth. Forward 4 and reverse 6 give csft 2.
            ' Reverse 3 gives -1, so csft is clamped to 0 and isf3 is set to 1.
            iShift = sd - iForwardDepth
            If iShift < 0 Then
                rcNode.SetAttribute("csft", 0)
                rcNode.SetAttribute("isf3", 1)
            Else
                rcNode.SetAttribute("csft", iShift)
            End If
        End If

L0:
        oCell = Nothing
        oSect = Nothing
        Exit Function
L1:
        ' Messages accumulate across all rc nodes and recursion levels because errMsg is passed
        ' ByRef all the way down.
        errMsg = errMsg & vbTab & Err.Description & vbCrLf
        Resume L0
    End Function

End Module
