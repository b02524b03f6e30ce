' Turns a cell's data validation and conditional formats into XML elements built on the module's
' shared moXML document, with every element and attribute name taken from StringTable.
' f_getDataValidation builds one node per cell and, for each of the two formulas, either creates a
' formula node holding a Range node and a spec filled by fs_getSpec, or, when dvsAllNode already
' holds a node for the same sheet and formula text, adds the cell to that node's ranges.
' f_getFormula_dv applies the same strip, wrap, fs_getSpec and unwrap steps to one given node.
' f_getFormatConditions appends one group per cell under fcsAllNode, with a header node for the
' cell and one node per FormatCondition carrying its type, operator, CSS and formulas. The
' module-level _rangeCounter numbers each Range node created here, and both cell-level functions
' skip cells of a merged area other than its top-left one.
Option Explicit On
Imports Microsoft.Office.Interop

Partial Module modGetWebContent

#Region "***---数据有效性---***"
    ''' <summary>
    ''' dvsAllNode is both searched for earlier formula nodes and the parent this cell's node joins
    ''' at the end, so the output for a cell depends on the cells already passed in.
    ''' </summary>
    Private Function f_getDataValidation(ByVal sheetId As Integer, ByVal c As Excel.Range, _
            ByRef dvsAllNode As Xml.XmlElement, Optional ByRef errMsg As String = "") As Boolean

        Dim r, c1 As Integer
        Dim oFmNode2, oFmNode3, oFmNode As Xml.XmlElement
        Dim oAllNode, oRangeNode, oValidNode As Xml.XmlElement
        Dim oRangeNodes As Xml.XmlNodeList
        Dim sFormula As String

        '合并范围的防错处理
        If Not IsDBNull(c.MergeCells) Then
            ' Only the top-left cell of a merged area goes on: for B3 inside A2:C4, Row 3 > 2, so
            ' the function leaves at once, while A2 passes both tests. The DBNull test keeps CBool
            ' from being applied to a null MergeCells.
            If CBool(c.MergeCells) Then
                If c.Row > c.MergeArea.Row OrElse c.Column > c.MergeArea.Column Then Exit Function
            End If
        End If

        ' From here any runtime error, including one raised while reading Validation properties,
        ' jumps to EXIT1 and leaves the function without adding anything to errMsg.
        On Error GoTo EXIT1

        '0无限制，1整数，2小数，3序列，4日期，5时间，6文本长度，7自定义
        If c.Validation.Type = 0 Then Exit Function
        ' oAllNode and oRangeNode are built now but only attached to dvsAllNode at the end, so the
        ' searches later in this call cannot find this cell's own nodes.
        oAllNode = moXML.CreateElement(StringTable.GetString(18832))
        r = c.Row : c1 = c.Column

        oRangeNode = moXML.CreateElement(StringTable.GetString(18842))
        oValidNode = moXML.CreateElement(StringTable.GetString(18852))
        oAllNode.AppendChild(oValidNode)
        oValidNode.SetAttribute(StringTable.GetString(18860), StringTable.GetString(18866))
        ' Type, Operator and the Boolean flags are passed without CStr and converted implicitly,
        ' so the flags are stored as True or False text.
        oValidNode.SetAttribute(StringTable.GetString(18872), c.Validation.Type)
        oValidNode.SetAttribute(StringTable.GetString(18878), c.Validation.Operator)

        ' Input title and message are written only when ShowInput is set, and the alert style,
        ' title and message only when ShowError is set.
        If c.Validation.ShowInput Then
            oValidNode.SetAttribute(StringTable.GetString(18886), c.Validation.InputTitle)
            oValidNode.SetAttribute(StringTable.GetString(18894), c.Validation.InputMessage)
        End If
        If c.Validation.ShowError Then
            oValidNode.SetAttribute(StringTable.GetString(18902), c.Validation.AlertStyle)
            oValidNode.SetAttribute(StringTable.GetString(18910), c.Validation.ErrorTitle)
            oValidNode.SetAttribute(StringTable.GetString(18918), c.Validation.ErrorMessage)
        End If

        'IgnoreBlank
        oValidNode.SetAttribute(StringTable.GetString(18926), c.Validation.IgnoreBlank)
        ' The ShowInput and ShowError flags themselves are written for every cell, whichever way
        ' they are set.
        oValidNode.SetAttribute(StringTable.GetString(18934), c.Validation.ShowInput)
        oValidNode.SetAttribute(StringTable.GetString(18942), c.Validation.ShowError)
        oValidNode.SetAttribute(StringTable.GetString(18950), c.Validation.IMEMode)

        ' The sheet id and the raw Formula1 text are spliced into the XPath query, so two cells
        ' share a formula node only when their text matches exactly.
        If c.Validation.Formula1 <> "" Then
            sFormula = c.Validation.Formula1
            oFmNode = dvsAllNode.SelectSingleNode(StringTable.GetString(18960) & CStr(sheetId) & _
                        StringTable.GetString(18994) & sFormula & StringTable.GetString(19042))
            ' No earlier match: the formula node is placed under this cell's validation node with
            ' the raw text, a ranges child holding a single-cell Range node, a spec child filled
            ' by fs_getSpec and the processed text.
            If oFmNode Is Nothing Then
                oFmNode = moXML.CreateElement(StringTable.GetString(19050))
                oValidNode.AppendChild(oFmNode)
                oFmNode.SetAttribute(StringTable.GetString(19058), 1)
                oFmNode.SetAttribute(StringTable.GetString(19064), CStr(sheetId))

                oFmNode2 = moXML.CreateElement(StringTable.GetString(19072))
                oFmNode.AppendChild(oFmNode2)
                oFmNode2.InnerText = sFormula

                oFmNode2 = moXML.CreateElement(StringTable.GetString(19082))
                oFmNode.AppendChild(oFmNode2)
                oFmNode3 = moXML.CreateElement(StringTable.GetString(19092))
                oFmNode2.AppendChild(oFmNode3)
                With oFmNode3
                    .SetAttribute(StringTable.GetString(19100), CStr(sheetId))
                    .SetAttribute(StringTable.GetString(19108), CStr(_rangeCounter))
                    ' _rangeCounter is module-level and only ever incremented here and in the
                    ' matching places. Each new Range node gets a distinct number across all cells
                    ' and both formulas.
                    _rangeCounter = _rangeCounter + 1
                    .SetAttribute(StringTable.GetString(19114), CStr(r))
                    .SetAttribute(StringTable.GetString(19122), CStr(c1))
                    .SetAttribute(StringTable.GetString(19130), CStr(r))
                    .SetAttribute(StringTable.GetString(19138), CStr(c1))
                End With
                oFmNode2 = moXML.CreateElement(StringTable.GetString(19146))
                oFmNode.AppendChild(oFmNode2)
                ' A single leading character equal to the table string is dropped before the text
                ' is wrapped and handed to fs_getSpec together with the new Range node and the
                ' cell's row and column.
                If sFormula <> "" Then
                    If Left(sFormula, 1) = StringTable.GetString(19156) Then
                        sFormula = Mid(sFormula, 2)
                    End If
                End If
                sFormula = StringTable.GetString(19162) & sFormula & StringTable.GetString(19168)
                fs_getSpec(sFormula, oFmNode2, oFmNode3, sheetId, r, c1, errMsg, 0, 0, True)
                ' sFormula is read again after fs_getSpec. The text stored below is whatever it holds at
                ' this point, minus the wrap characters.
                sFormula = Mid(sFormula, 2, Len(sFormula) - 2)

                oFmNode2 = moXML.CreateElement(StringTable.GetString(19174))
                oFmNode.AppendChild(oFmNode2)
                oFmNode2.InnerText = sFormula
            Else
                ' Reuse path: this cell's validation node gets no formula child, and the cell is
                ' recorded only through a Range node under the shared formula node.
                oFmNode2 = oFmNode.SelectSingleNode(StringTable.GetString(19186))
                '一个数据有效性，同时应用于几个范围，就有几个 Range 节点
                oRangeNodes = oFmNode2.SelectNodes(StringTable.GetString(19196) & _
                    CStr(sheetId) & StringTable.GetString(19216) & CStr(c1) & StringTable.GetString(19240))
                ' Only Range nodes with this sheet and column are selected, and the last one is
                ' the candidate fs_mergeRc is asked to extend with the current cell.
                If oRangeNodes.Count > 0 Then
                    oFmNode3 = oRangeNodes.Item(oRangeNodes.Count - 1)
                Else
                    oFmNode3 = Nothing
                End If

                ' When the cell cannot join that Range node, a new single-cell Range node with the
                ' next _rangeCounter value is added beside it.
                If Not fs_mergeRc(oFmNode3, c, StringTable.GetString(19246)) Then  '如果当前单元格不是与nodeRange 相连的一片
                    oFmNode3 = moXML.CreateElement(StringTable.GetString(19252)) '加一个Range节点
                    oFmNode2.AppendChild(oFmNode3)
                    With oFmNode3
                        .SetAttribute(StringTable.GetString(19260), CStr(sheetId))
                        .SetAttribute(StringTable.GetString(19268), CStr(_rangeCounter))
                        _rangeCounter = _rangeCounter + 1
                        .SetAttribute(StringTable.GetString(19274), CStr(r))
                        .SetAttribute(StringTable.GetString(19282), CStr(c1))
                        .SetAttribute(StringTable.GetString(19290), CStr(r))
                        .SetAttribute(StringTable.GetString(19298), CStr(c1))
                    End With
                    ' Another child of the shared formula node is re-selected here, so fs_insertPc
                    ' receives it together with the new Range node and the cell's row and column.
                    oFmNode2 = oFmNode.SelectSingleNode(StringTable.GetString(19306))
                    '规则变换
                    fs_insertPc(oFmNode2, oFmNode3, r, c1, errMsg)
                End If

            End If
        End If '===Formula1 

        ' Formula2 goes through the same steps, with 2 instead of 1 on a new formula node, and its
        ' lookup runs on its own, so a cell can create a Formula2 node while reusing a Formula1
        ' node.
        If c.Validation.Formula2 <> "" Then
            sFormula = c.Validation.Formula2
            oFmNode = dvsAllNode.SelectSingleNode(StringTable.GetString(19316) & CStr(sheetId) & _
                        StringTable.GetString(19350) & sFormula & StringTable.GetString(19398))
            If oFmNode Is Nothing Then
                oFmNode = moXML.CreateElement(StringTable.GetString(19406))
                oValidNode.AppendChild(oFmNode)
                oFmNode.SetAttribute(StringTable.GetString(19414), 2)
                oFmNode.SetAttribute(StringTable.GetString(19420), CStr(sheetId))

                oFmNode2 = moXML.CreateElement(StringTable.GetString(19428))
                oFmNode.AppendChild(oFmNode2)
                oFmNode2.InnerText = sFormula

                oFmNode2 = moXML.CreateElement(StringTable.GetString(19438))
                oFmNode.AppendChild(oFmNode2)
                oFmNode3 = moXML.CreateElement(StringTable.GetString(19448))
                oFmNode2.AppendChild(oFmNode3)
                With oFmNode3
                    .SetAttribute(StringTable.GetString(19456), CStr(sheetId))
                    .SetAttribute(StringTable.GetString(19464), CStr(_rangeCounter))
                    _rangeCounter = _rangeCounter + 1
                    .SetAttribute(StringTable.GetString(19470), CStr(r))
                    .SetAttribute(StringTable.GetString(19478), CStr(c1))
                    .SetAttribute(StringTable.GetString(19486), CStr(r))
                    .SetAttribute(StringTable.GetString(19494), CStr(c1))
                End With
                oFmNode2 = moXML.CreateElement(StringTable.GetString(19502))
                oFmNode.AppendChild(oFmNode2)
                If sFormula <> "" Then
                    If Left(sFormula, 1) = StringTable.GetString(19512) Then
                        sFormula = Mid(sFormula, 2)
                    End If
                End If
                sFormula = StringTable.GetString(19518) & sFormula & StringTable.GetString(19524)
                fs_getSpec(sFormula, oFmNode2, oFmNode3, sheetId, r, c1, errMsg, 0, 0, True)
                sFormula = Mid(sFormula, 2, Len(sFormula) - 2)

                oFmNode2 = moXML.CreateElement(StringTable.GetString(19530))
                oFmNode.AppendChild(oFmNode2)
                oFmNode2.InnerText = sFormula
            Else
                oFmNode2 = oFmNode.SelectSingleNode(StringTable.GetString(19542))
                '一个数据有效性，同时应用于几个范围，就有几个 Range 节点
                oRangeNodes = oFmNode2.SelectNodes(StringTable.GetString(19552) & _
                    CStr(sheetId) & StringTable.GetString(19572) & CStr(c1) & StringTable.GetString(19596))
                If oRangeNodes.Count > 0 Then
                    oFmNode3 = oRangeNodes.Item(oRangeNodes.Count - 1)
                Else
                    oFmNode3 = Nothing
                End If

                If Not fs_mergeRc(oFmNode3, c, StringTable.GetString(19602)) Then  '如果当前单元格不是与nodeRange 相连的一片
                    oFmNode3 = moXML.CreateElement(StringTable.GetString(19608)) '加一个Range节点
                    oFmNode2.AppendChild(oFmNode3)
                    With oFmNode3
                        .SetAttribute(StringTable.GetString(19616), CStr(sheetId))
                        .SetAttribute(StringTable.GetString(19624), CStr(_rangeCounter))
                        _rangeCounter = _rangeCounter + 1
                        .SetAttribute(StringTable.GetString(19630), CStr(r))
                        .SetAttribute(StringTable.GetString(19638), CStr(c1))
                        .SetAttribute(StringTable.GetString(19646), CStr(r))
                        .SetAttribute(StringTable.GetString(19654), CStr(c1))
                    End With
                    oFmNode2 = oFmNode.SelectSingleNode(StringTable.GetString(19662))
                    '规则变换
                    fs_insertPc(oFmNode2, oFmNode3, r, c1, errMsg)
                End If

            End If
        End If

        ' Reached only when no error occurred, so a cell that failed leaves no node of its own
        ' under dvsAllNode, though Range nodes already added to shared formula nodes stay.
        dvsAllNode.AppendChild(oAllNode)
        oAllNode.AppendChild(oRangeNode)
        oRangeNode.SetAttribute(StringTable.GetString(19672), CStr(sheetId))
        oRangeNode.SetAttribute(StringTable.GetString(19680), CStr(r))
        oRangeNode.SetAttribute(StringTable.GetString(19688), CStr(c1))
        oRangeNode.SetAttribute(StringTable.GetString(19696), CStr(r))
        oRangeNode.SetAttribute(StringTable.GetString(19704), CStr(c1))

EXIT0:
        Exit Function
' Resume clears the error state before leaving through EXIT0.
EXIT1:
        Resume EXIT0
    End Function

    ''' <summary>
    ''' The raw formula goes into one attribute and the text after fs_getSpec into another, both on
    ''' the same oFmNode.
    ''' </summary>
    Private Sub f_getFormula_dv(ByVal c As Excel.Range, ByVal oFmNode As Xml.XmlElement, ByVal sFormula As String, _
                    ByVal sheetId As Integer, ByVal r1 As Integer, ByVal c1 As Integer, _
                    ByVal displaceR As Integer, ByVal displaceC As Integer, ByRef errMsg As String)

        oFmNode.SetAttribute(StringTable.GetString(19712), sFormula)

        If sFormula <> "" Then
            If Left(sFormula, 1) = StringTable.GetString(19722) Then
                sFormula = Mid(sFormula, 2)
            End If
        End If
        sFormula = StringTable.GetString(19728) & sFormula & StringTable.GetString(19736)

        ' oFmNode serves as both target nodes of fs_getSpec, and the caller's displaceR and
        ' displaceC are passed on, where the validation path above passes 0 and 0.
        fs_getSpec(sFormula, oFmNode, oFmNode, sheetId, r1, c1, errMsg, displaceR, displaceC, True)
        sFormula = Mid(sFormula, 2, Len(sFormula) - 2)
        ' Unlike the validation path, the stored result is trimmed of surrounding spaces.
        oFmNode.SetAttribute(StringTable.GetString(19742), sFormula.Trim)

    End Sub

    ''' <summary>
    ''' Unlike f_getDataValidation, this function attaches its group to fcsAllNode first and then
    ''' fills it, and it reports failures through errMsg.
    ''' </summary>
    Private Function f_getFormatConditions(ByVal sheetId As Integer, ByVal c As Excel.Range, _
                    ByVal oldXlId As String, ByRef fcsAllNode As Xml.XmlElement, ByRef cssNode As Xml.XmlElement, _
                ByVal displaceR As Integer, ByVal displaceC As Integer, Optional ByRef errMsg As String = "") As Boolean

        Dim oFcsNode, oFcNode As Xml.XmlElement
        Dim xlFc As Excel.FormatCondition
        Dim i, r, c1 As Integer
        Dim sCss As String

        '合并范围的防错处理
        If c.MergeCells.Equals(True) Then
            ' Equals(True) is False when MergeCells is DBNull, so that case goes on as an unmerged
            ' cell.
            If c.Row > c.MergeArea.Row OrElse c.Column > c.MergeArea.Column Then Exit Function
        End If

        On Error GoTo EXIT1

        ' The group is attached before any condition is read, so nodes created before an error
        ' stay in fcsAllNode.
        oFcsNode = moXML.CreateElement(StringTable.GetString(19754))
        fcsAllNode.AppendChild(oFcsNode)

        ' For an unmerged cell MergeArea is the cell itself, so r and c1 equal its row and column.
        r = c.MergeArea.Row : c1 = c.MergeArea.Column
        oFcNode = moXML.CreateElement(StringTable.GetString(19764))
        oFcsNode.AppendChild(oFcNode)
        With oFcNode
            .SetAttribute(StringTable.GetString(19774), CStr(sheetId))
            .SetAttribute(StringTable.GetString(19782), CStr(r))
            .SetAttribute(StringTable.GetString(19790), CStr(c1))
            .SetAttribute(StringTable.GetString(19798), CStr(r))
            .SetAttribute(StringTable.GetString(19806), CStr(c1))
            .SetAttribute(StringTable.GetString(19814), oldXlId)
        End With
        ' With no FormatConditions the loop does not run, and the group holds only the header
        ' node.
        For i = 1 To c.FormatConditions.Count
            sCss = "" : xlFc = c.FormatConditions.Item(i)
            oFcNode = moXML.CreateElement(StringTable.GetString(19822)) '一个FormatCondition对应这一个范围的一个节点
            oFcsNode.AppendChild(oFcNode)
            ' The stored index is the 1-based position in FormatConditions, so the nodes keep
            ' Excel's order.
            oFcNode.SetAttribute(StringTable.GetString(19830), CStr(i))
            oFcNode.SetAttribute(StringTable.GetString(19836), CStr(xlFc.Type))

            If xlFc.Type = Excel.XlFormatConditionType.xlCellValue Then
                oFcNode.SetAttribute(StringTable.GetString(19848), CStr(xlFc.Operator))
            End If

            ' CSS comes from the merged area's first cell with this condition passed in, and the
            ' attribute is left out when f_getCellCss returns an empty string.
            f_getCellCss(c.MergeArea.Cells(1, 1), sCss, cssNode, errMsg, _
                                  0, 1, xlFc)
            If sCss <> "" Then oFcNode.SetAttribute(StringTable.GetString(19856), sCss)

            If xlFc.Formula1 <> "" Then
                Dim oFmNode As Xml.XmlElement = moXML.CreateElement(StringTable.GetString(19864))
                oFcNode.AppendChild(oFmNode)
                oFmNode.SetAttribute(StringTable.GetString(19872), "1")
                f_getFormula_fmt(c, oFmNode, xlFc.Formula1, _
                                            sheetId, r, c1, displaceR, displaceC, errMsg)
            End If

            If xlFc.Type = Excel.XlFormatConditionType.xlCellValue Then
                '只有“单元格数据”形式的类型，才有xlfc.operator <> 0
                If xlFc.Operator = Excel.XlFormatConditionOperator.xlBetween Or _
                    xlFc.Operator = Excel.XlFormatConditionOperator.xlNotBetween Then
                    ' A cell-value condition "between 1 and 10" produces two formula nodes, marked
                    ' 1 and 2. Other operators, and all other types, get only the Formula1 node.
                    If xlFc.Formula2 <> "" Then
                        Dim oFmNode As Xml.XmlElement = moXML.CreateElement(StringTable.GetString(19878))
                        oFcNode.AppendChild(oFmNode)
                        oFmNode.SetAttribute(StringTable.GetString(19886), "2")
                        f_getFormula_fmt(c, oFmNode, xlFc.Formula2, _
                                            sheetId, r, c1, displaceR, displaceC, errMsg)
                    End If
                End If
            End If

        Next
EXIT0:
        Exit Function
EXIT1:
        ' The message joins the cell address and Err.Description between table strings and is
        ' appended to any earlier text, so one errMsg can collect failures from many cells.
        errMsg = errMsg & StringTable.GetString(19892) & c.Address & StringTable.GetString(19928) & _
                    Err.Description & StringTable.GetString(19948)
        Resume EXIT0
    End Function

#End Region


End Module
