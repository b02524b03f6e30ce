' Converts worksheet cells into XML nodes for the sheet's output. f_createCellNode appends a Pc
' element under csNode holding the cell's span, value, field id and style reference.
' f_getFormula_cell groups cells by identical R1C1 formula text under shared Formula definitions,
' each with a list of position ranges. Both functions handle only the top-left cell of a merged
' area and return False when they skip a cell. New nodes are created from the module-level moXML,
' so csNode and fsNode must belong to that document, or AppendChild throws.
Imports office = Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml
Imports ESCore3_x64
Imports ESClientEvent_x64
Imports System.Runtime.InteropServices
Imports ESClient10_x64


Partial Module modGetWebContent


#Region "处理Sheet"
    ''' <summary>
    ''' Returns False without adding anything for covered merge cells or when CellInFld fails. inFld
    ''' is only ever set to True, never reset, so the caller must initialise it.
    ''' </summary>
    Private Function f_createCellNode(ByVal sheetId As Integer, ByVal c As Excel.Range, ByRef csNode As XmlElement, ByRef cssNode As XmlElement,
                                      Optional ByRef inFld As Boolean = False, Optional oTs As XmlElement = Nothing, Optional ByRef errMsg As String = "",
                                      Optional ByRef cssXlId As String = "") As Boolean
        '生成单元格及其样式

        Dim xDoc As XmlDocument
        Dim r, r2, c1, c2 As Integer
        Dim xePc, xe As XmlElement
        Dim xlsR As Excel.Range
        Dim cssvXlId As String = ""

        ' Only the merge area's top-left cell emits a node; the other cells of the area are
        ' covered by its r2/c2 span.
        If c.MergeCells.Equals(True) Then
            If c.Row > c.MergeArea.Row OrElse c.Column > c.MergeArea.Column Then
                GoTo Li_Exit
            End If
        End If

        Dim fAddCell As Boolean
        fAddCell = False

        Dim xlsC As Excel.Range
        xlsC = c.Cells(1, 1)
        Dim iCellFldId As Integer
        Dim iCellTsC As Integer
        ' CellInFld fills iCellFldId, which is 0 when the cell is outside any field, plus the
        ' iCellTsC flag used below.
        If Not CellInFld(sheetId, c.Row, c.Column, iCellFldId, iCellTsC, oTs, 0, errMsg) Then
            GoTo Li_Exit
        End If
        ' A non-blank value always qualifies. A whitespace-only value qualifies only inside a
        ' field.
        If xlsC.Value IsNot Nothing Then
            fAddCell = True
            If Trim(xlsC.Value.ToString) = "" Then
                If iCellFldId = 0 Then
                    fAddCell = False
                End If
            End If
        End If

        ' An empty cell is still emitted when it carries visible formatting: a border on the merge
        ' area, data validation, a merge, or an interior fill pattern.
        If fAddCell = False Then
            Dim bdrs As Excel.Borders = c.MergeArea.Borders
            If bdrs.Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                AndAlso bdrs.Item(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                AndAlso bdrs.Item(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                AndAlso bdrs.Item(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone Then
                If CBool(c.Cells(1, 1).HasDataValidation()) = False _
                    AndAlso Not ((Not IsDBNull(c.MergeCells)) AndAlso CBool(c.MergeCells) = True) Then
                    fAddCell = (c.Interior.Pattern <> Excel.Constants.xlNone)
                Else
                    fAddCell = True
                End If
            Else
                fAddCell = True
            End If

            If fAddCell = True Then
                If CellInFld(sheetId, c.Row, c.Column, iCellFldId, iCellTsC, oTs, 0, errMsg) = False Then
                    GoTo Li_Exit
                End If
                ' Field cells reached here are dropped unless they are merged and iCellTsC is not
                ' 1. Non-field cells (iCellFldId = 0) always stay.
                If iCellFldId <> 0 AndAlso (IsDBNull(c.MergeCells) OrElse CBool(c.MergeCells) = False OrElse iCellFldId = 0 OrElse iCellTsC = 1) Then
                    fAddCell = False
                Else
                    fAddCell = True
                End If
            End If

            bdrs = Nothing
        End If

        ' Span of the merge area. For B3:D4 this gives r=3, c1=2, r2=4, c2=4. An unmerged cell
        ' gets r2=r and c2=c1.
        r = c.MergeArea.Row
        c1 = c.MergeArea.Column
        r2 = c.MergeArea.Row + c.MergeArea.Rows.Count - 1
        c2 = c.MergeArea.Column + c.MergeArea.Columns.Count - 1
        xDoc = cssNode.OwnerDocument

        Dim fGetCss As Boolean = True
        ' In a field that already has a Css entry, an empty unmerged cell whose style id equals
        ' that entry's xl attribute is redundant, so both the node and the style are skipped. A
        ' differing style forces the cell out. Without a Css entry, cssvXlId stays empty and no
        ' xlId is written.
        If iCellFldId > 0 Then
            Dim xeCss As XmlElement = cssNode.SelectSingleNode("Css[@fld='" & iCellFldId & "']")
            If xeCss IsNot Nothing Then
                Dim tc As Excel.Range = c.MergeArea.Cells(1, 1)
                f_getCellCss(tc, cssvXlId, cssNode, errMsg, 0, 0, Nothing)
                If CType(c.Cells(1, 1), Excel.Range).Value Is Nothing _
                        OrElse CType(c.Cells(1, 1), Excel.Range).Value.ToString = "" Then
                    If Not c.MergeCells.Equals(True) Then
                        If cssvXlId = xeCss.GetAttribute("xl") Then
                            fGetCss = False
                            fAddCell = False
                        Else
                            fGetCss = True
                            fAddCell = True
                        End If
                    End If
                End If
            End If
        End If
        If fAddCell Then
            xePc = moXML.CreateElement("Pc")
            csNode.AppendChild(xePc)
            With xePc
                .SetAttribute("r", r)
                .SetAttribute("c1", c1)
                If r2 <> r Then .SetAttribute("r2", r2)
                If c2 <> c1 Then .SetAttribute("c2", c2)

                If iCellFldId > 0 Then .SetAttribute("fld", iCellFldId)

                If CType(c.Cells(1, 1), Excel.Range).HasFormula Then
                    .SetAttribute("hf", 1)
                End If
                ' Skips errors and Integer-typed values, which is how Excel interop reports cell
                ' error codes, as well as empty values.
                If IsError(CType(c.Cells(1, 1), Excel.Range).Value) = False _
                        AndAlso Not TypeOf CType(c.Cells(1, 1), Excel.Range).Value Is Integer _
                        AndAlso CType(c.Cells(1, 1), Excel.Range).Value IsNot Nothing _
                        AndAlso CType(c.Cells(1, 1), Excel.Range).Value.ToString <> "" Then
                    xe = moXML.CreateElement("V")
                    xePc.AppendChild(xe)
                    xlsR = CType(c.Cells(1, 1), Excel.Range)
                    ' A date-looking display whose Value2 is a serial number is written as dt.
                    ' Everything else keeps the raw Value2 as ns.
                    If ModPubFunc.MyIsDate(xlsR.Text) Then
                        If IsNumeric(xlsR.Text) = False AndAlso IsNumeric(xlsR.Value2) Then
                            xe.SetAttribute("dt", F_NumToDate(xlsR.Value2, 0, CESEnum_TimeFmt.DateOrTime))
                        Else
                            xe.SetAttribute("ns", xlsR.Value2.ToString)
                        End If
                    Else
                        xe.SetAttribute("ns", xlsR.Value2.ToString)
                    End If
                    ' The displayed text is kept only when it differs from Value2, e.g. Value2 0.5
                    ' formatted and shown as 50%.
                    If CStr(xlsR.Text) <> xlsR.Value2.ToString Then
                        xe.InnerText = xlsR.Text
                    End If
                    xlsR = Nothing
                End If

                ' Non-field cells fetch their style here. Field cells only got one in the Css
                ' branch above.
                If iCellFldId = 0 Then
                    xlsR = c.MergeArea.Cells(1, 1)
                    f_getCellCss(xlsR, cssvXlId, cssNode, errMsg, 0, 0, Nothing)
                End If

                If fGetCss AndAlso cssvXlId <> "" Then
                    .SetAttribute("xlId", cssvXlId)
                End If
            End With
        End If

        ' cssXlId is returned in both branches so the caller can reuse the style id. inFld
        ' additionally marks field membership.
        If iCellFldId > 0 Then
            inFld = True
            cssXlId = cssvXlId
        Else
            cssXlId = cssvXlId
        End If
        f_createCellNode = True

' Reached directly on a skip, leaving the function's default result False.
Li_Exit:
        xePc = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Builds one Formula definition per distinct formula text and sheet, then records every cell
    ''' using it as FmlF or FmlR position elements.
    ''' </summary>
    Private Function f_getFormula_cell(ByVal sheetId As Integer, ByVal c As Excel.Range,
                                       ByRef fsNode As XmlElement, Optional ByRef errMsg As String = "") As Boolean
        '处理单元格公式
        Dim r, c1 As Integer
        Dim xeF, xePc, xe As XmlElement
        Dim xlsC As Excel.Range
        Dim rs As XmlNodeList

        If Not IsDBNull(c.MergeCells) AndAlso CBool(c.MergeCells) = True Then
            If (c.Row > c.MergeArea.Row OrElse c.Column > c.MergeArea.Column) Then
                GoTo LI_Exit
            End If
        End If

        '公式定义
        Dim sf As String
        ' Any runtime error, for example from the helpers or an Excel call, exits with False.
        On Error GoTo EndLine
        xlsC = c.Cells(1, 1)
        ' R1C1 notation makes copied relative formulas textually identical, so cells filled down a
        ' column share one Formula entry.
        sf = xlsC.FormulaR1C1
        r = c.Row
        c1 = c.Column
        ' fs_xPathText turns the formula into an XPath literal so quotes inside it don't break the
        ' query.
        xeF = fsNode.SelectSingleNode("Formula[@sheet='" & sheetId & "' and Pcs=" & fs_xPathText(sf) & "]")
        If xeF Is Nothing Then
            '新构建公式定义及位置信息
            xeF = moXML.CreateElement("Formula")
            fsNode.AppendChild(xeF)
            xeF.SetAttribute("cnt", 0)
            xeF.SetAttribute("sheet", sheetId)
            xePc = moXML.CreateElement("Pcs")
            xeF.AppendChild(xePc)
            xePc.InnerText = sf
            xePc = moXML.CreateElement("Pc")
            xeF.AppendChild(xePc)
            xe = moXML.CreateElement("FmlF")
            xePc.AppendChild(xe)

            With xe
                .SetAttribute("sheet", sheetId)
                ' _nodeCounter is shared module state. Each FmlF/FmlR takes the next value, so ids
                ' stay distinct across all formulas.
                .SetAttribute("id", _nodeCounter)
                _nodeCounter = _nodeCounter + 1
                .SetAttribute("r1", r)
                .SetAttribute("c1", c1)
                .SetAttribute("r2", r)
                .SetAttribute("c2", c1)
            End With

            '函数优化
            '1>函数名优化:用合并符号代替;
            '2>函数名、分隔符、()不要加密,其他字符型转码
            xePc = moXML.CreateElement("FmlS")
            xeF.AppendChild(xePc)
            ' The first character is replaced by = and a trailing comma is appended before
            ' fs_getSpec processes the formula.
            sf = "=" & Mid(sf, 2) & ","
            fs_getSpec(sf, xePc, xe, sheetId, r, c1, errMsg, 0, 0, False)

            ' Drops the first and last characters. For sf = "=R[-1]C+1," the result is R[-1]C+1.
            sf = Mid(sf, 2, Len(sf) - 2)
            xePc = moXML.CreateElement("FmlS0")
            xeF.AppendChild(xePc)
            xePc.InnerText = sf
        Else
            xePc = xeF.SelectSingleNode("Pc")
            ' Only the last range recorded for this sheet and start column is a candidate for
            ' extension. It is Nothing when none exists.
            rs = xePc.selectNodes("FmlR[@sheet='" & sheetId & "' and @c1='" & c1 & "']")
            If rs.Count > 0 Then
                xe = rs.Item(rs.Count - 1)
            Else
                xe = Nothing
            End If
            ' When fs_mergeRc cannot grow that range to include this cell, a new single-cell FmlR
            ' range is started.
            If fs_mergeRc(xe, c, "mergeR2C2") = False Then
                xe = moXML.CreateElement("FmlR")
                xePc.AppendChild(xe)
                With xe
                    .SetAttribute("sheet", sheetId)
                    .SetAttribute("id", _nodeCounter)
                    _nodeCounter = _nodeCounter + 1
                    .SetAttribute("r1", r)
                    .SetAttribute("c1", c1)
                    .SetAttribute("r2", r)
                    .SetAttribute("c2", c1)
                End With
                xePc = xeF.SelectSingleNode("FmlS")
                ' The new position is also registered in the FmlS node built when the formula was
                ' first seen.
                fs_insertPc(xePc, xe, r, c1, errMsg)
            End If
        End If
        f_getFormula_cell = True

LI_Exit:
        xeF = Nothing
        xePc = Nothing
        xe = Nothing
        rs = Nothing
        Exit Function

EndLine:
        GoTo LI_Exit
    End Function

#End Region

End Module
