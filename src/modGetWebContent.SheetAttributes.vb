' Reads worksheet layout and formula content through Excel interop and records it as XML. One
' function checks whether the table parts listed under a node hold matching formulas at a row or
' column offset from a given cell, and returns False at the first mismatch or mixed-formula area.
' Another builds an attribute element for a sheet with standard sizes, font values and optional
' window flags, then calls the row-height and column-width builders. Those builders group
' non-standard sizes into runs of consecutive rows or columns, with one node per size. The
' builders append into the node they are given, so the document passed to them must be the one
' that owns that node. Option Strict Off lets late-bound calls such as indexing Sheets and
' FormulaR1C1(1, 1) compile.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Partial Module modGetWebContent

    '自动生成的css中的字号

    '表格拆分合并。2020.6.28
    '比较当前列与指定列之间的内容是否有不一致的地方
    Private Function fs_mergeRc_chkByPara(ByVal rcNode As Xml.XmlElement, ByVal c As Microsoft.Office.Interop.Excel.Range, ByVal flag As String) As Boolean

        Dim oPartNode As Xml.XmlElement
        Dim oObjNode As Xml.XmlElement
        Dim bPlainCell As Boolean
        Dim bPlainRange As Boolean
        Dim r2 As Integer
        Dim c1 As Integer
        Dim r1 As Integer
        Dim c2 As Integer
        Dim iRow As Integer
        Dim iCol As Integer
        Dim iSheetNo As Integer
        Dim rowDt As Integer
        Dim colDt As Integer
        Dim cell As String
        Dim sh As Excel.Worksheet
        Dim cRange As Excel.Range
        Dim ccell As String
        Dim sRange As String

        ' Starts False so that every Exit Function below reports a mismatch or a mixed area; only
        ' finishing every part reaches True.
        fs_mergeRc_chkByPara = False

        ' The node's own row1/col1 give the base, and the distance from it to c is the offset
        ' every part is compared across. Example: row1 = 5, c.Row = 8 and flag f_c give rowDt = 3,
        ' so row 5 is compared with row 8. Only the offset for the chosen direction is set; the
        ' other stays 0.
        r1 = CInt(rcNode.GetAttribute(VB6.XML_ATT.row1))
        c1 = CInt(rcNode.GetAttribute(VB6.XML_ATT.col1))
        If flag = VB6.XML_ATT.f_c Then
            rowDt = c.Row - r1
        Else
            colDt = c.Column - c1
        End If
        '检验是否因为页面设置而连接起来的,是则不拆分表格
        For Each oPartNode In rcNode.ChildNodes
            ' Each part overwrites r1..c2 with its own bounds and sheet number, replacing the base
            ' values read above.
            r1 = CInt(oPartNode.GetAttribute(VB6.XML_ATT.row1))
            r2 = CInt(oPartNode.GetAttribute(VB6.XML_ATT.row2))
            c1 = CInt(oPartNode.GetAttribute(VB6.XML_ATT.col1))
            c2 = CInt(oPartNode.GetAttribute(VB6.XML_ATT.col2))
            iSheetNo = CInt(oPartNode.GetAttribute(VB6.XML_ATT.iSheetNo))
            ' The sheet is taken by index from the application's active workbook, not from c's
            ' workbook.
            sh = c.Application.ActiveWorkbook.Sheets(iSheetNo)

            ' The view's object node is found two levels above rcNode by the part's viewid, and
            ' its attributes are read with the flag as a name prefix.
            oObjNode = rcNode.ParentNode.ParentNode.SelectSingleNode(VB6.XML_PATH.Sheet & oPartNode.GetAttribute(VB6.XML_ATT.viewid) & VB6.XML_PATH.Obj)
            ccell = oObjNode.GetAttribute(flag & VB6.XML_ATT.strCell)
            sRange = oObjNode.GetAttribute(flag & VB6.XML_ATT.range)

            bPlainCell = True
            bPlainRange = True

            ' bPlainCell and bPlainRange turn False when the cell or range attribute of the view's
            ' object starts with one of these marker characters or equals the given marker.
            If Left(ccell, 1) = VB6.XML_CHR.STR_AT Or Left(ccell, 1) = VB6.XML_CHR.STR_MS Or ccell = VB6.XML_CHR.STR_Rc Then bPlainCell = False
            If Left(sRange, 1) = VB6.XML_CHR.STR_MS Or Left(sRange, 1) = VB6.XML_CHR.STR_AT Or sRange = VB6.XML_CHR.STR_SupRg Then bPlainRange = False

            ' Unmarked parts are skipped; a single-row part (f_c) or single-column part (f_r) has
            ' its cells compared one by one with the offset cells.
            If bPlainCell = True And bPlainRange = True Then
                '非表格
            ElseIf (flag = VB6.XML_ATT.f_c And r1 = r2) Or (flag = VB6.XML_ATT.f_r And c1 = c2) Then
                For iRow = r1 To r2
                    For iCol = c1 To c2
                        cell = ""
                        sRange = ""
                        ' Using the merge area lets a merged block be read through its top-left
                        ' cell.
                        cRange = TryCast(sh.Cells(iRow, iCol), Excel.Range).MergeArea
                        ' HasFormula is DBNull when the area mixes formula and non-formula cells;
                        ' DBNull and True both lead to reading the formula, while cells without
                        ' formulas keep cell as "".
                        If IsDBNull(cRange.HasFormula) OrElse CBool(cRange.HasFormula) Then
                            If Not IsDBNull(cRange.MergeCells) Then
                                If Not CBool(cRange.MergeCells) Then
                                Else
                                    ' Cells inside a merge area but not at its top-left are
                                    ' skipped with cell left as "", so a merged block gives its
                                    ' formula only once.
                                    If iRow > cRange.Row OrElse iCol > cRange.Column Then

                                        GoTo t_Next
                                    End If
                                End If
                            End If
                            Try
                                '公式可能为数组
                                cell = CStr(cRange.FormulaR1C1)
                            Catch ex As Exception
                                ' When FormulaR1C1 returns an array, CStr fails and the first
                                ' element is used instead.
                                cell = cRange.FormulaR1C1(1, 1)
                            End Try
                        End If
' The offset cell follows the same rules, with sRange reused to hold its formula text.
t_Next:
                        If flag = VB6.XML_ATT.f_c Then
                            cRange = TryCast(sh.Cells(iRow + rowDt, iCol), Excel.Range).MergeArea
                            ' The formula is read only when the offset cell is unmerged or is the
                            ' top-left cell of its merge area; otherwise sRange stays "".
                            If (IsDBNull(cRange.HasFormula) OrElse CBool(cRange.HasFormula)) AndAlso
                              (Not cRange.MergeCells.Equals(True) OrElse (iRow + rowDt <= cRange.Row AndAlso iCol <= cRange.Column)) Then
                                Try
                                    '公式可能为数组
                                    sRange = CStr(cRange.FormulaR1C1)
                                Catch ex As Exception
                                    sRange = cRange.FormulaR1C1(1, 1)
                                End Try
                            End If
                        Else
                            cRange = TryCast(sh.Cells(iRow, iCol + colDt), Excel.Range).MergeArea
                            If IsDBNull(cRange.HasFormula) OrElse CBool(cRange.HasFormula) Then
                                If Not cRange.MergeCells.Equals(True) OrElse (iRow <= cRange.Row AndAlso iCol + colDt <= cRange.Column) Then
                                    Try
                                        '公式可能为数组
                                        sRange = CStr(cRange.FormulaR1C1)
                                    Catch ex As Exception
                                        sRange = cRange.FormulaR1C1(1, 1)
                                    End Try

                                End If
                            End If
                        End If
                        ' Any difference ends the check with False, including a formula on one
                        ' side and "" on the other.
                        If cell <> sRange Then Exit Function
                    Next
                Next
            Else
                ' Multi-row or multi-column parts are only scanned for mixed-formula areas, not
                ' compared as text. A marked cell attribute scans from the part's start to just
                ' before the offset: r1 = 5 and rowDt = 3 give rows 5 to 7.
                If bPlainCell = False Then
                    If flag = VB6.XML_ATT.f_c Then
                        r2 = r1 + rowDt - 1
                    Else
                        c2 = c1 + colDt - 1
                    End If
                    For iRow = r1 To r2
                        For iCol = c1 To c2
                            cRange = TryCast(sh.Cells(iRow, iCol), Excel.Range).MergeArea
                            ' A DBNull HasFormula anywhere in the scanned block returns False.
                            If IsDBNull(cRange.HasFormula) Then
                                Exit Function
                            End If
                        Next
                    Next
                ElseIf bPlainRange = False Then
                    ' A marked range attribute scans from the part's last row to that row plus the
                    ' offset: r2 = 10 and rowDt = 3 give rows 10 to 13. r1 takes the old r2 before
                    ' r2 grows.
                    If flag = VB6.XML_ATT.f_c Then
                        r1 = r2
                        r2 = r2 + rowDt
                    Else
                        c1 = c2
                        c2 = c2 + colDt
                    End If
                    For iRow = r1 To r2
                        For iCol = c1 To c2
                            cRange = TryCast(sh.Cells(iRow, iCol), Excel.Range).MergeArea
                            If IsDBNull(cRange.HasFormula) Then
                                Exit Function
                            End If
                        Next
                    Next
                End If
            End If
        Next
        ' Reached only when no part produced a mismatch or a mixed area.
        fs_mergeRc_chkByPara = True
    End Function

    ''' <summary>
    ''' The node is returned even after an error and then holds what was built so far; errMsg is
    ''' appended to, not replaced.
    ''' </summary>
    Private Function f_getSheetAttNode(ByVal sh As Excel.Worksheet, ByRef errMsg As String, Optional ByRef getActiveWindowAtt As Boolean = False) As Xml.XmlElement
        '获取sheet的一些属性:标准列宽和标准行高、每一行的行高和每一列的列宽,如果有隐藏的话，计为0
        '并将这些属性保存为css
        Dim oAttNode As Xml.XmlElement
        Dim lStandardHeight As Double
        Dim lStandardWidth As Double

        oAttNode = moXML.CreateElement(VB6.XML_PATH.Att)

        ' The handler is set after the Att element exists, so there is always a node to return.
        On Error GoTo ErrF

        Dim oChildNode As Xml.XmlElement
        oChildNode = moXML.CreateElement(VB6.XML_PATH.Sheet)

        oAttNode.AppendChild(oChildNode)
        lStandardHeight = sh.StandardHeight
        lStandardWidth = sh.Range("A1").Width
        ' The standard width is A1's width with StandardWidth × 5.625 as a floor: StandardWidth 8
        ' and A1 at 40 store 45. The builders omit sizes equal to these standards, so this value
        ' decides which columns are recorded.
        If lStandardWidth < sh.StandardWidth * 5.625 Then lStandardWidth = sh.StandardWidth * 5.625
        If lStandardHeight = 0 Then lStandardHeight = 1
        If lStandardWidth = 0 Then lStandardWidth = 1
        oChildNode.SetAttribute(VB6.XML_ATT.stdHeight, CStr(lStandardHeight))
        oChildNode.SetAttribute(VB6.XML_ATT.stdWidth, CStr(lStandardWidth))
        oChildNode.SetAttribute(VB6.XML_ATT.AttFont, msAttFont)
        oChildNode.SetAttribute(VB6.XML_ATT.fontSize, CStr(cstAttFontSize))
        ' The window flags come from the application's active window, which need not be showing
        ' sh, and are stored as 1 or 0.
        If getActiveWindowAtt Then
            oChildNode.SetAttribute(VB6.XML_ATT.displayZeros, CStr(IIf(sh.Application.ActiveWindow.DisplayZeros, 1, 0)))
            oChildNode.SetAttribute(VB6.XML_ATT.displayGridlines, CStr(IIf(sh.Application.ActiveWindow.DisplayGridlines, 1, 0)))
            oChildNode.SetAttribute(VB6.XML_ATT.displayHeadings, CStr(IIf(sh.Application.ActiveWindow.DisplayHeadings, 1, 0)))
        End If
        '获取每一行的行高，并计入oAttNode节点.
        GetCss_GetRowsHeight(oAttNode:=oAttNode, sh:=sh, lStandardHeight:=lStandardHeight, oXml:=moXML)
        '获取每一列的列宽，并计入oAttNode节点.
        GetCss_GetColsWidth(oAttNode:=oAttNode, sh:=sh, lStandardWidth:=lStandardWidth, oXml:=moXML)
Exit1:
        f_getSheetAttNode = oAttNode
        Exit Function
ErrF:
        ' Resume Exit1 clears the error and returns the partial node.
        errMsg = errMsg & "获取Sheet属性出错:" & Err.Description & VB6.vbCrLfL & "    " & "exit1..." & VB6.vbCrLfL
        Resume Exit1
    End Function

    '生成每行的行高
    Public Sub GetCss_GetRowsHeight(ByVal oAttNode As Xml.XmlElement, ByVal sh As Excel.Worksheet, ByVal lStandardHeight As Double, ByVal oXml As Xml.XmlDocument)
        ' An earlier rows group is removed first, so a repeated call replaces it instead of adding
        ' a second one.
        If oAttNode.SelectSingleNode(VB6.XML_PATH.RowsSh) IsNot Nothing Then oAttNode.RemoveChild(oAttNode.SelectSingleNode(VB6.XML_PATH.RowsSh))
        Dim ishowRowsAtt As Boolean
        Dim lRow As Integer
        Dim lRowHeight As Double
        Dim MaxRows As Integer 'UsedRange中的行数
        Dim lr As Integer 'UsedRange中的行
        Dim rg As Excel.Range
        Dim eAnchorNode As Xml.XmlElement
        Dim eRowNode As Xml.XmlElement
        Dim oChildNode As Xml.XmlElement
        rg = sh.UsedRange
        MaxRows = rg.Rows.Count
        ' An empty used range exits before the rows anchor is added, so no rows group exists in
        ' that case.
        If MaxRows = 0 Then Exit Sub
        ' The range is widened to start at row 1, so rows above the used range are measured too: a
        ' used range of B4:D9 gives rows 1 to 9.
        rg = sh.Range(sh.Rows.Item(1), sh.Rows.Item(TryCast(rg.Rows.Item(MaxRows), Excel.Range).EntireRow.Row))
        MaxRows = rg.Rows.Count
        eAnchorNode = oXml.CreateElement(VB6.XML_PATH.RowsSh)
        oAttNode.AppendChild(eAnchorNode)
        For lr = 1 To MaxRows
            ishowRowsAtt = False
            lRow = CType(rg.Rows.Item(lr), Excel.Range).EntireRow.Row
            ' Hidden rows count as height 0, which always passes the test below and lands in a
            ' 0-height group.
            If CBool(CType(rg.Rows.Item(lr), Excel.Range).EntireRow.Hidden) Then
                lRowHeight = 0
            Else
                lRowHeight = CType(rg.Rows.Item(lr), Excel.Range).Height
            End If
            '当行高不是标准行高或为0时才增加属性
            If lRowHeight <> lStandardHeight Or lRowHeight = 0 Then
                ' Rows are grouped by height, one node per distinct height, holding runs of
                ' consecutive rows. The lookup compares the height formatted with STR_GeneralNumber
                ' against the ht text written by CStr.
                oChildNode = eAnchorNode.SelectSingleNode(VB6.XML_PATH.RowsSh_Anchor & Format(lRowHeight, VB6.XML_CHR.STR_GeneralNumber) & VB6.XML_CHR.STR_R_BRAC2)
                ' The first row of a new height creates the group and a one-row run.
                If oChildNode Is Nothing Then
                    oChildNode = oXml.CreateElement(VB6.XML_PATH.RowSh)
                    eAnchorNode.AppendChild(oChildNode)
                    oChildNode.SetAttribute(VB6.XML_ATT.ht, CStr(lRowHeight))

                    eRowNode = oXml.CreateElement(VB6.XML_PATH.R)
                    oChildNode.AppendChild(eRowNode)
                    eRowNode.SetAttribute(VB6.XML_ATT.f_r, CStr(lRow))
                    eRowNode.SetAttribute(VB6.XML_ATT.t_r, CStr(lRow))
                    ishowRowsAtt = True
                End If
                '如果“行”节点已经存在，则看它的父节点所在的范围是不是还以继续往下延续
                If ishowRowsAtt = False Then
                    ' A run matched for row lRow − 1 gets its t_r moved to lRow, so row 7 extends
                    ' a run matched at 6; with no match, row 7 starts a new 7–7 run.
                    eRowNode = oChildNode.SelectSingleNode(VB6.XML_PATH.R_Anchor & CStr(lRow - 1) & VB6.XML_CHR.STR_R_BRAC2)
                    If eRowNode IsNot Nothing Then
                        eRowNode.SetAttribute(VB6.XML_ATT.t_r, CStr(lRow))
                    Else
                        eRowNode = oXml.CreateElement(VB6.XML_PATH.R)
                        oChildNode.AppendChild(eRowNode)
                        eRowNode.SetAttribute(VB6.XML_ATT.f_r, CStr(lRow))
                        eRowNode.SetAttribute(VB6.XML_ATT.t_r, CStr(lRow))
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors GetCss_GetRowsHeight for columns, grouping widths under ColsSh.
    ''' </summary>
    Public Sub GetCss_GetColsWidth(ByVal oAttNode As Xml.XmlElement, ByVal sh As Excel.Worksheet, ByVal lStandardWidth As Double, ByVal oXml As Xml.XmlDocument)
        '生成每列的列宽
        If oAttNode.SelectSingleNode(VB6.XML_PATH.ColsSh) IsNot Nothing Then oAttNode.RemoveChild(oAttNode.SelectSingleNode(VB6.XML_PATH.ColsSh))
        Dim ishowColsAtt As Boolean
        Dim lColNo As Integer
        Dim lColWidth As Double
        Dim MaxCols As Integer
        Dim rg As Excel.Range
        Dim eAnchorNode As Xml.XmlElement
        Dim eColNode As Xml.XmlElement
        Dim oChildNode As Xml.XmlElement

        Dim lc As Integer
        rg = sh.UsedRange
        MaxCols = rg.Columns.Count
        eAnchorNode = oXml.CreateElement(VB6.XML_PATH.ColsSh)
        oAttNode.AppendChild(eAnchorNode)
        ' Unlike the rows builder, the anchor is already appended here, so an empty used range
        ' still leaves an empty columns group.
        If MaxCols = 0 Then Exit Sub
        ' Widened to start at column 1, so columns left of the used range are measured too.
        rg = sh.Range(sh.Columns.Item(1),
        sh.Columns.Item(TryCast(rg.Columns.Item(MaxCols), Excel.Range).EntireColumn.Column))
        MaxCols = rg.Columns.Count

        For lc = 1 To MaxCols
            ishowColsAtt = False
            lColNo = CType(rg.Columns.Item(lc), Excel.Range).EntireColumn.Column
            ' Hidden columns count as width 0 and always get recorded.
            If CBool(CType(rg.Columns.Item(lc), Excel.Range).EntireColumn.Hidden) Then
                lColWidth = 0
            Else
                lColWidth = TryCast(rg.Columns.Item(lc), Excel.Range).EntireColumn.Width
            End If
            '当列宽不是标准列宽或为0时才增加属性
            If lColWidth <> lStandardWidth Or lColWidth = 0 Then
                ' Same lookup as for rows: the width formatted with STR_GeneralNumber is matched
                ' against Wd written by CStr.
                oChildNode = TryCast(eAnchorNode.SelectSingleNode(VB6.XML_PATH.ColsSh_Anchor & Format(lColWidth, VB6.XML_CHR.STR_GeneralNumber) & VB6.XML_CHR.STR_R_BRAC2), Xml.XmlElement)

                If oChildNode Is Nothing Then
                    oChildNode = oXml.CreateElement(VB6.XML_PATH.ColSh)
                    eAnchorNode.AppendChild(oChildNode)
                    oChildNode.SetAttribute(VB6.XML_ATT.Wd, CStr(lColWidth))

                    eColNode = oXml.CreateElement(VB6.XML_PATH.C)
                    oChildNode.AppendChild(eColNode)
                    eColNode.SetAttribute(VB6.XML_ATT.f_c, CStr(lColNo))
                    eColNode.SetAttribute(VB6.XML_ATT.t_c, CStr(lColNo))
                    ishowColsAtt = True
                End If
                '如果“列”节点已经存在，则看它的父节点所在的范围是不是还以继续往下延续
                If ishowColsAtt = False Then
                    ' A column next to a run of the same width extends that run through t_c;
                    ' otherwise a new one-column run is added.
                    eColNode = TryCast(oChildNode.SelectSingleNode(VB6.XML_PATH.C_Anchor & CStr(lColNo - 1) & VB6.XML_CHR.STR_R_BRAC2), Xml.XmlElement)
                    If eColNode IsNot Nothing Then
                        eColNode.SetAttribute(VB6.XML_ATT.t_c, CStr(lColNo))
                    Else
                        eColNode = oXml.CreateElement(VB6.XML_PATH.C)
                        oChildNode.AppendChild(eColNode)
                        eColNode.SetAttribute(VB6.XML_ATT.f_c, CStr(lColNo))
                        eColNode.SetAttribute(VB6.XML_ATT.t_c, CStr(lColNo))
                    End If
                End If
            End If
        Next
    End Sub
End Module
