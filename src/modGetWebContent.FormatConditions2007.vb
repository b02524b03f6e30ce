' Serializes the conditional-format rules of one worksheet cell into XML for a sheet export.
' f_getFormatConditions2007 walks the cell's FormatConditions and writes one fc element per rule
' under a new fcs element. For each rule it asks f_getCellCss for the rule's style and registers
' field styles in ifstsNode through CellInFld and f_getCellFormat. It hands Formula1 and Formula2
' to f_getFormula_fmt, which converts them through fs_getSpec. Nodes are created from the
' module-level moXML document, and only the top-left cell of a merged range is processed.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Microsoft.VisualBasic.FileIO
Imports ESCore
Imports ESClientEvent
Imports Microsoft.Office.Interop
Imports Newtonsoft.Json
Imports System.Reflection
Imports ESClientEvent.LocalizationExtension

Partial Module modGetWebContent

    '取得所有条件格式
    Private Function f_getFormatConditions2007(ByVal sheetId As Integer, ByVal c As Excel.Range, ByVal oldXlId As String, ByRef fcsAllNode As XmlElement, ByRef cssNode As XmlElement, ByRef ifstsNode As XmlElement,
                                               ByRef oTsNode As XmlElement, ByVal displaceR As Integer, ByVal displaceC As Integer,
                                               Optional ByRef errMsg As String = "") As Boolean
        ' Returns True once the loop finishes; the merged-cell early exit and the L3 handler both
        ' leave the default False.
        Dim oArea As Excel.Range

        ' Both are filled by CellInFld, but only iFldId is read afterwards.
        Dim iFldId As Integer
        Dim iTStyle As Integer

        ' A merged cell other than the merge area's top-left exits here, so each merged block
        ' yields at most one fcs entry.
        If c.MergeCells.Equals(True) Then
            If c.Row > c.MergeArea.Row OrElse c.Column > c.MergeArea.Column Then Exit Function
        End If

        On Error GoTo L3

        Dim oFormatCondition As Object
        Dim oR1 As Integer
        Dim oC1 As Integer

        Dim oRo As Integer
        Dim oCo As Integer
        Dim sAddress As String
        Dim b As XmlDocument
        Dim i As Integer
        Dim j As Integer

        Dim oFcNode As XmlElement
        Dim oFmNode As XmlElement

        Dim oFcsNode As XmlElement = moXML.CreateElement("fcs")

        ' oR1/oC1 anchor every rule to the merge area's top-left cell, which is the address
        ' recorded in osts and passed to formula conversion.
        oR1 = c.MergeArea.Row
        oC1 = c.MergeArea.Column
        Dim oType As Object
        Dim oFtNode As XmlElement

        Dim oStsNode As XmlElement = moXML.CreateElement("osts")

        On Error Resume Next

        For i = 1 To c.FormatConditions.Count

            Dim sCss As String

            sCss = ""

            oFormatCondition = c.FormatConditions.Item(i)
            ' If the rule cannot be fetched, it is skipped entirely and no fc node is written for
            ' it.
            If Err.Number <> 0 Then
                Err.Clear()
                GoTo L1
            End If
            ' The displacement values passed in by the caller are overwritten for each rule, so
            ' only the values computed here reach f_getFormula_fmt.
            displaceR = 0
            displaceC = 0
            oRo = 0
            oCo = 0
            ' Finds the smallest row and the smallest column over all areas the rule applies to,
            ' possibly taken from different areas; the zero test lets the first area seed them.
            ' Example: areas B2:D5 and F1:G3 give oRo=1 and oCo=2, so for cell C4, displaceR=3 and
            ' displaceC=1.
            If oFormatCondition.AppliesTo.Areas.Count > 0 Then
                For j = 1 To oFormatCondition.AppliesTo.Areas.Count
                    sAddress = oFormatCondition.AppliesTo.Areas.Item(j).Address
                    oArea = c.Worksheet.Range(sAddress)
                    If oRo = 0 Or oRo > oArea.Row Then oRo = oArea.Row
                    If oCo = 0 Or oCo > oArea.Column Then oCo = oArea.Column
                Next
                displaceR = oR1 - oRo
                displaceC = oC1 - oCo
            End If

            oFcNode = moXML.CreateElement("fc")
            oFcsNode.AppendChild(oFcNode)
            ' fcid is the rule's 1-based position in FormatConditions, fcs is its numeric type,
            ' and fco is the operator for cell-value rules only.
            oFcNode.SetAttribute("fcid", i)
            oFcNode.SetAttribute("fcs", CInt(oFormatCondition.Type).ToString())
            If oFormatCondition.Type = CESFormatConditionType.CESCellValue Then oFcNode.SetAttribute("fco", CInt(oFormatCondition.Operator).ToString())
            Call f_getCellCss(c.MergeArea.Cells(1, 1), sCss, cssNode, errMsg, 0, 1, oFormatCondition)
            If sCss <> "" Then oFcNode.SetAttribute("osl", sCss)
            If Not IsNothing(oFormatCondition.Interior) Then
                ' The style is added to ifstsNode only for a cell inside a field (iFldId > 0). It is
                ' also skipped if an entry with id iFldId and an ft for this rule type already exist.
                If CellInFld(sheetId, c.Row, c.Column, iFldId, iTStyle, oTsNode, 0, errMsg) = True Then
                    If iFldId > 0 Then
                        ' The ft lookup searches direct children of ifstsNode, not children of the
                        ' matching t entry.
                        oFtNode = ifstsNode.SelectSingleNode("ft[@name=" & oFormatCondition.Type & "]")
                        b = ifstsNode.OwnerDocument
                        oType = ifstsNode.SelectSingleNode("t[@id=" & CStr(iFldId) & "]")
                        If oType Is Nothing Then
                            f_getCellFormat(c, ifstsNode, iFldId, oFormatCondition)     '将此条件格式加入原所选存编号表
                        ElseIf oFtNode Is Nothing Then
                            f_getCellFormat(c, ifstsNode, iFldId, oFormatCondition)
                        End If
                    End If
                End If
            End If

            ' Only cell-value, expression and text-string rules get an fm element for Formula1;
            ' every other type jumps straight to the Formula2 check.
            If oFormatCondition.Type <> CESFormatConditionType.CESCellValue Then
                If oFormatCondition.Type = CESFormatConditionType.CESExpression Then
                ElseIf oFormatCondition.Type = CESFormatConditionType.CESTextString Then
                Else
                    GoTo CheckFormula2
                End If
            End If

            If oFormatCondition.Formula1 <> "" Then
                oFmNode = moXML.CreateElement("fm")
                oFcNode.AppendChild(oFmNode)
                oFmNode.SetAttribute("fmid", 1)
                If oFormatCondition.Type = CESFormatConditionType.CESExpression Then
                    Call f_getFormula_fmt(c, oFmNode, oFormatCondition.Formula1, sheetId, oR1, oC1, displaceR, displaceC, errMsg)
                ElseIf oFormatCondition.Type = CESFormatConditionType.CESTextString Then
                    ' Text-string rules convert Formula1 with zero displacement, while expression
                    ' and cell-value rules use the offset computed above.
                    Call f_getFormula_fmt(c, oFmNode, oFormatCondition.Formula1, sheetId, oR1, oC1, 0, 0, errMsg)
                Else
                    Call f_getFormula_fmt(c, oFmNode, oFormatCondition.Formula1, sheetId, oR1, oC1, displaceR, displaceC, errMsg)
                End If

            End If
CheckFormula2:

            If oFormatCondition.Type = CESFormatConditionType.CESCellValue Then
                ' A second fm element with fmid 2 is written only for between and not-between
                ' cell-value rules, which carry a lower and an upper bound.
                If oFormatCondition.Operator = Excel.XlFormatConditionOperator.xlBetween OrElse oFormatCondition.Operator = Excel.XlFormatConditionOperator.xlNotBetween Then
                    If oFormatCondition.Formula2 <> "" Then
                        oFmNode = moXML.CreateElement("fm")
                        oFcNode.AppendChild(oFmNode)
                        oFmNode.SetAttribute("fmid", 2)
                        Call f_getFormula_fmt(c, oFmNode, oFormatCondition.Formula2, sheetId, oR1, oC1, displaceR, displaceC, errMsg)
                    End If
                End If
            End If

            ' The types listed here need no further attributes. Text-string rules also record the
            ' text operator (ot) and operand type (bt), and the time-period, top-10 and
            ' unique-value branches add nothing.
            If oFormatCondition.Type = CESFormatConditionType.CESCellValue Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESExpression Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESDatabar Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESColorScale Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESIconSets Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESAboveAverageCondition Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESBlanksCondition Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESNoBlanksCondition Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESNoErrorsCondition Then GoTo L1
            If oFormatCondition.Type = CESFormatConditionType.CESErrorsCondition Then GoTo L1


            If oFormatCondition.Type = CESFormatConditionType.CESTextString Then
                If oFormatCondition.TextOperator <> "" Then oFcNode.SetAttribute("ot", oFormatCondition.TextOperator)
                If oFormatCondition.TextOperandType >= 0 Then oFcNode.SetAttribute("bt", oFormatCondition.TextOperandType)
                GoTo L1
            End If

            If oFormatCondition.Type = CESFormatConditionType.CESTimePeriod Then

                GoTo L1
            End If

            If oFormatCondition.Type = CESFormatConditionType.CESTop10 Then

                GoTo L1
            End If

            If oFormatCondition.Type = CESFormatConditionType.CESUniqueValues Then

                GoTo L1
            End If

L1:
        Next i

        ' The count is taken before osts is appended, so a cell with no rules adds nothing to
        ' fcsAllNode. Otherwise osts goes last inside fcs and records the sheet and the single
        ' anchor cell, with r2/c2 equal to r1/c1.
        If oFcsNode.ChildNodes.Count > 0 Then
            fcsAllNode.AppendChild(oFcsNode)
            oFcsNode.AppendChild(oStsNode)
            '记录id
            oStsNode.SetAttribute("sheetid", sheetId)
            oStsNode.SetAttribute("r1", oR1)
            oStsNode.SetAttribute("c1", oC1)
            oStsNode.SetAttribute("r2", oR1)
            oStsNode.SetAttribute("c2", oC1)
            oStsNode.SetAttribute("xlid", oldXlId)
        End If
        f_getFormatConditions2007 = True

L2:
        Exit Function
L3:
        ' Appends the cell address and error description to errMsg, then Resume L2 exits with the
        ' return value still False.
        errMsg = errMsg & vbCrLf & "选中（" & c.Address & "）时发生错误，错误信息：" & Err.Description & "。"
        Resume L2

    End Function

    '单元格格式化表达式
    Private Sub f_getFormula_fmt(ByVal c As Excel.Range, ByVal oFmNode As XmlElement, ByVal sFormula As String, ByVal sheetId As Integer, ByVal r1 As Integer, ByVal c1 As Integer,
                            ByVal displaceR As Integer, ByVal displaceC As Integer, ByRef errMsg As String)
        ' fms keeps the formula exactly as Excel returned it, before any conversion.
        oFmNode.SetAttribute("fms", sFormula)
        ' A leading "=" is removed and the text is wrapped as "{=...}" for fs_getSpec. For
        ' example, "=A1>5" becomes "{=A1>5}", and an empty formula becomes "{=}".
        If sFormula = "" Then
        ElseIf Left(sFormula, 1) = "=" Then
            sFormula = Mid(sFormula, 2)
        End If
        sFormula = "{=" & sFormula & "}"
        Call fs_getSpec(sFormula, oFmNode, oFmNode, sheetId, r1, c1, errMsg, displaceR, displaceC, False)
        ' Drops the first and last characters of whatever sFormula holds after fs_getSpec, which
        ' removes the braces added above, and stores the result as sfms.
        sFormula = Mid(sFormula, 2, Len(sFormula) - 2)
        oFmNode.SetAttribute("sfms", sFormula)


    End Sub

End Module
