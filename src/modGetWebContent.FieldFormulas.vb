' Walks a block of worksheet cells, collects every formula cell and groups cells that share the
' same R1C1 formula on the same sheet into one Formula element under fsNode. Each group records
' the cells it covers as r elements under ranges. A cell that directly continues the group's last
' range along the scan direction is folded into it by fs_mergeRc; otherwise a new r element is
' added and fs_insertPc updates specs. Both functions build nodes from the module's moXML
' document, and every new r element takes the next _nodeCounter value as its i attribute.
Imports System.Xml
Imports ESCore3
Imports ESClientEvent
Imports Microsoft.Office.Interop
Imports ChnCharInfo


Partial Module modGetWebContent

    ''' <summary>
    ''' Reads the block bounds and measure from f. Returns True when the scan finishes; on any
    ''' runtime error it appends the error text to errMsg and returns False, leaving any nodes
    ''' already added in fsNode.
    ''' </summary>
    Private Function f_getFormula_fld(ByVal sh As Excel.Worksheet, ByVal f As XmlElement, _
            ByVal iTStyle As Integer, ByRef fsNode As XmlElement, _
            Optional ByRef errMsg As String = "") As Boolean
        'iTStyle,1	不转换
        '2	行列都转
        '3	只转行
        '4	只转列
        Dim rg As Excel.Range
        Dim r As Integer, c As Integer, r1 As Integer, c1 As Integer
        Dim r2 As Integer, c2 As Integer
        Dim n As XmlElement, pn As XmlElement, nn As XmlElement
        Dim s_Formula As String
        Dim s As String
        Dim shIndex As Integer
        Dim iMeasure As Integer

        ' The sheet index is stored as si so groups from different sheets stay apart in the shared
        ' fsNode.
        shIndex = sh.Index
        On Error GoTo errH
        r1 = CInt(f.GetAttribute("r1"))
        r2 = CInt(f.GetAttribute("r2"))
        c1 = CInt(f.GetAttribute("c1"))
        c2 = CInt(f.GetAttribute("c2"))
        iMeasure = CInt(f.GetAttribute("measure"))
        ' Chooses the scan direction. For example, iTStyle 4 with measure 1 gives s "true": only
        ' column c1 is scanned, each range widens to its merged area's right edge, and vertically
        ' adjacent cells merge. s "false" scans only row r1 and merges across columns.
        If iTStyle = 2 OrElse (iTStyle = 4 AndAlso iMeasure = 1) Then
            s = "true"
            c2 = c1
        ElseIf iTStyle = 3 OrElse (iTStyle = 4 AndAlso iMeasure = 2) Then
            s = "false"
            r2 = r1
        Else
            s = "x"
        End If
        For c = c1 To c2
            For r = r1 To r2
                rg = sh.Cells(r, c).MergeArea
                ' Unmerged cells and cells in the top row of their merge area are handled; lower
                ' rows of a merge are skipped so a merged block is not recorded again. The formula
                ' is always read from the area's top-left cell.
                If IsDBNull(rg.MergeCells) OrElse rg.MergeCells = False OrElse r <= rg.Row Then
                    '只考虑左上角单元格
                    '只考虑包含公式的单元格
                    If Not CBool(rg.Cells(1, 1).HasFormula) Then GoTo no_f1
                    s_Formula = rg.Cells(1, 1).FormulaR1C1
                    ' The lookup key is the sheet index plus the exact R1C1 text, quoted for XPath
                    ' by fs_xPathText.
                    n = CType(fsNode.SelectSingleNode("Formula[@si=""" & shIndex & """ and expression=" & fs_xPathText(s_Formula) & "]"), XmlElement)
                    If n Is Nothing Then
                        ' First occurrence of this formula: builds expression, ranges, specs and
                        ' fs children in that order, with fx set to 0.
                        n = moXML.CreateElement("Formula")
                        fsNode.AppendChild(n)
                        n.SetAttribute("fx", 0)
                        n.SetAttribute("si", shIndex)
                        nn = moXML.CreateElement("expression")
                        n.AppendChild(nn)
                        nn.InnerText = s_Formula
                        nn = moXML.CreateElement("ranges")
                        n.AppendChild(nn)
                        'n=Formula
                        pn = moXML.CreateElement("r")
                        nn.AppendChild(pn)
                        With pn 'r
                            .SetAttribute("si", shIndex)
                            .SetAttribute("i", _nodeCounter)
                            _nodeCounter = _nodeCounter + 1
                            .SetAttribute("r1", r)
                            .SetAttribute("c1", c)
                            ' The range's end stretches across the merged area only on the axis
                            ' that is not scanned: down in "false" mode, right in "true" mode.
                            .SetAttribute("r2", IIf(s = "false", rg.Row + rg.Rows.Count - 1, r))
                            .SetAttribute("c2", IIf(s = "true", rg.Column + rg.Columns.Count - 1, c))
                        End With
                        'pn
                        nn = moXML.CreateElement("specs")
                        n.AppendChild(nn)
                        'n = Formula
                        s_Formula = "(" & Mid(s_Formula, 2) & ")"
                        fs_getSpec(s_Formula, nn, pn, shIndex, r, c, errMsg, 0, 0, False)
                        s_Formula = Mid(s_Formula, 2, Len(s_Formula) - 2)

                        nn = moXML.CreateElement("fs")
                        n.AppendChild(nn)
                        'n = Formula
                        nn.InnerText = s_Formula
                    Else
                        'n是公式节点Formula
                        nn = n.SelectSingleNode("ranges")

                        ' Only the group's most recent range can be extended; a non-adjacent
                        ' repeat gets its own r element and is registered in specs through
                        ' fs_insertPc.
                        pn = nn.LastChild
                        If fs_mergeRc(pn, rg, s) = False Then
                            pn = moXML.CreateElement("r")
                            nn.AppendChild(pn)
                            With pn 'r
                                .SetAttribute("si", shIndex)
                                .SetAttribute("i", _nodeCounter)
                                _nodeCounter = _nodeCounter + 1
                                .SetAttribute("r1", r)
                                .SetAttribute("c1", c)
                                .SetAttribute("r2", IIf(s = "false", rg.Row + rg.Rows.Count - 1, r))
                                .SetAttribute("c2", IIf(s = "true", rg.Column + rg.Columns.Count - 1, c))
                            End With
                            'pn
                            nn = n.SelectSingleNode("specs")
                            fs_insertPc(nn, pn, r, c, errMsg)
                        End If
                    End If
                End If
no_f1:
            Next
        Next
        n = Nothing
        pn = Nothing
        nn = Nothing
        f_getFormula_fld = True
        Exit Function

errH:
        ' The function's return value stays at its default False on this path.
        errMsg = errMsg & vbCrLf & Err.Description
    End Function

    ''' <summary>
    ''' Tries to extend rcNode by the cells of c along rows (flag "true") or columns (any other
    ''' flag). Returns False when rcNode is Nothing, when c does not start right after the stored
    ''' end, or when fs_mergeRc_chkByPara rejects it.
    ''' </summary>
    Private Function fs_mergeRc(ByVal rcNode As XmlElement, ByVal c As Excel.Range, ByVal flag As String) As Boolean
        Dim iAddLen As Integer
        Dim bMerged As Boolean
        bMerged = False
        If rcNode Is Nothing Then Exit Function
        If flag = "true" Then flag = "r" Else flag = "c"
        Dim r As Integer
        ' The stored end is the "2" attribute, falling back to the "1" attribute when no end has
        ' been written yet.
        If rcNode.Attributes.GetNamedItem(flag & "2") Is Nothing Then
            r = CInt(rcNode.GetAttribute(flag & "1"))
        Else
            r = CInt(rcNode.GetAttribute(flag & "2"))
        End If
        If flag = "r" Then
            ' Merges only when the new cells start one step after the stored end. For example,
            ' end 5 and a new range at row 6 spanning 2 rows give an end of 7.
            If c.Row = r + 1 Then
                bMerged = True
                iAddLen = c.Rows.Count
            End If
        Else
            If c.Column = r + 1 Then
                bMerged = True
                iAddLen = c.Columns.Count
            End If
        End If
        If Not bMerged Then GoTo exitH
        bMerged = fs_mergeRc_chkByPara(rcNode, c, flag)
        If Not bMerged Then GoTo exitH
        r = r + iAddLen
        Dim n As XmlElement
        Dim cn As XmlElement
        rcNode.SetAttribute(flag & "2", r)
        For Each cn In rcNode.ChildNodes
            ' Finds the ccs entry with the child's si under rcNode's grandparent, which is the
            ' Formula element when rcNode sits under ranges.
            n = CType(rcNode.ParentNode.ParentNode.SelectSingleNode("ccs[@si='" & cn.GetAttribute("si") & "']"), XmlElement)
            'r2 = csize 的情况
            Dim sCcsEnd As String, sCcsZ As String
            sCcsEnd = n.GetAttribute(flag & "2")
            sCcsZ = n.GetAttribute(flag & "Z")
            ' When the ccs end refers to a row, column or csize, the child's end becomes its start
            ' plus the added length, e.g. start 4 with one added row gives 5; otherwise the
            ' child's end is kept.
            If Left(sCcsEnd, 1) = "c" Or Left(sCcsEnd, 1) = "r" Or sCcsEnd = "csize" Then
                If Not cn.Attributes.GetNamedItem(flag & "1") Is Nothing Then
                    r = CInt(cn.GetAttribute(flag & "1"))
                Else
                    r = CInt(cn.GetAttribute(flag & "2"))
                End If
                r = r + iAddLen
            Else
                r = CInt(cn.GetAttribute(flag & "2"))
            End If
            cn.SetAttribute(flag & "2", r)
            ' The Z value follows the same rule as the end; if the result falls below the child's
            ' start it is replaced by the child's end.
            If Left(sCcsZ, 1) = "c" Or Left(sCcsZ, 1) = "r" Or sCcsZ = "csize" Then
                If Not cn.Attributes.GetNamedItem(flag & "1") Is Nothing Then
                    r = CInt(cn.GetAttribute(flag & "1"))
                Else
                    r = CInt(cn.GetAttribute(flag & "2"))
                End If
                r = r + iAddLen
            ElseIf sCcsZ = "" Then
                r = CInt(cn.GetAttribute(flag & "Z"))
            Else
                r = CInt(cn.GetAttribute(flag & "Z"))
            End If
            If r < CDbl(cn.GetAttribute(flag & "1")) Then
                r = CInt(cn.GetAttribute(flag & "2"))
            End If
            cn.SetAttribute(flag & "Z", r)
        Next
exitH:
        Return bMerged
    End Function


End Module
