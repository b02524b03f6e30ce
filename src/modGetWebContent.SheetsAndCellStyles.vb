' Reads formatting from the active Excel workbook and records it in the module's shared XML
' document moXML. f_getSheetsAtt loads an XML string and records the active sheet's index. It then
' attaches a fresh SheetAttribute node to each matching Sheet node and switches back to the
' starting sheet at the end. f_getCellCss turns one cell's fill, borders, font, wrapping,
' alignment and indent into a separator-joined style key, getting the border and font parts from
' f_getCellBorders and f_getCellFonts. Each distinct style or font is stored once, as a CellCSS or
' CellFont node, and failures are appended to the caller's errMsg rather than raised.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Partial Module modGetWebContent
    'for xml need



    '---------------------------------------------------------
    '   Levels for Excel application
    '---------------------------------------------------------
    Private Sub f_getSheetsAtt(ByRef bkNode As Xml.XmlElement, ByVal s As String, ByRef errMsg As String)
        '---------------------------------------------------------
        'Declare variables
        '---------------------------------------------------------
        Dim sheetNm As String
        Dim bkSheetNode As Xml.XmlElement
        Dim workSheet As Excel.Worksheet
        Dim i As Integer
        Dim iSeq As Integer
        Dim shCount As Integer

        'Exit sub for no selection
        If s = "" Then Exit Sub

        ' From here an error anywhere, including in LoadXml before the loop, goes to ErrHandler
        ' and then to ContinueFor; at that point i is still 0, so the loop simply starts at sheet
        ' 1.
        On Error GoTo ErrHandler
        'Open xml document
        moXML.LoadXml(s)

        'Set root node
        bkNode = moXML.DocumentElement

        ' Only Worksheets are counted and indexed, so chart sheets in the Sheets collection are
        ' not visited by the loop.
        shCount = m_oXl.ActiveWorkbook.Worksheets.Count

        'Writing the sheet attributes may change the active sheet
        'Then need to active the start sheet
        iSeq = TryCast(m_oXl.ActiveSheet, Excel.Worksheet).Index
        ' The starting index is stored on the root so the saved workbook remembers which tab was
        ' active, and it is kept in iSeq to restore the tab afterwards.
        bkNode.SetAttribute(E007_SHEET_SEQU, CStr(iSeq))
        ' An error on sheet i resumes here, so the loop goes on with sheet i + 1; i starts at 0.
ContinueFor:
        On Error GoTo ErrHandler
        For i = i + 1 To shCount
            'Get sheet name
            workSheet = m_oXl.ActiveWorkbook.Worksheets(i)
            sheetNm = workSheet.Name
            ' A worksheet whose lowercased name equals E_CHART_SHEET is skipped entirely and gets
            ' no SheetAttribute.
            If LCase(sheetNm) = E_CHART_SHEET Then
                Continue For
            End If

            'Add sheet attribute
            bkSheetNode = bkNode.SelectSingleNode("//Sheet[@name=" & fs_xPathText(sheetNm) & "]")
            If Not bkSheetNode Is Nothing Then
                ' Hidden sheets are only flagged, never activated; visible sheets other than the
                ' starting one are activated before their attributes are read.
                If workSheet.Visible <> Excel.XlSheetVisibility.xlSheetVisible Then
                    'Compress file size when sheet hidden
                    bkSheetNode.SetAttribute(E010_SHEET_HIDDEN, CStr(1))
                Else : If workSheet.Index <> iSeq Then workSheet.Activate()
                End If
                'Add sheet attribute node
                Dim shAttNode As Xml.XmlElement
                Dim lastShAttNode As Xml.XmlElement
                shAttNode = f_getSheetAttNode(workSheet, errMsg, True)
                ' Replacing any existing SheetAttribute child keeps exactly one per sheet when the
                ' same document is processed again.
                lastShAttNode = bkSheetNode.SelectSingleNode("SheetAttribute")
                If lastShAttNode Is Nothing Then
                    bkSheetNode.AppendChild(shAttNode)
                Else
                    bkSheetNode.ReplaceChild(shAttNode, lastShAttNode)
                End If


            End If
        Next

        ' Restoring the tab is best effort; a failure here is ignored so it cannot re-enter the
        ' handler and resume the loop.
        On Error Resume Next
        '20070615, change sheet tab back if changed
        If TryCast(m_oXl.ActiveSheet, Excel.Worksheet).Index <> iSeq Then TryCast(m_oXl.ActiveWorkbook.Sheets(iSeq), Excel.Worksheet).Activate()

        Exit Sub
ErrHandler:
        ' Resume Next inside the handler keeps a failure while building the message, for example
        ' when workSheet is Nothing, from raising out of the handler.
        On Error Resume Next
        errMsg = errMsg & E_EXCEPTION_SET_SHEET_ATT & workSheet.Name & "!. " & Err.Description & "."

        Resume ContinueFor
    End Sub

    ''' <summary>
    ''' Produces the CSS id of cell c in cssXlId (left unchanged when the cell has no style) and
    ''' registers the style under cssNode. With useBy = 1 the fill, borders and font of fmtCondition
    ''' are laid over the cell's own. A non-zero fldId is recorded on the style node.
    ''' </summary>
    Private Sub f_getCellCss(ByRef c As Excel.Range, ByRef cssXlId As String, ByRef cssNode As Xml.XmlElement, ByRef errMsg As String, Optional ByVal fldId As Integer = 0, Optional ByRef useBy As Integer = 0, Optional ByRef fmtCondition As Excel.FormatCondition = Nothing)
        Dim borderStyle As String, horizontalAlignment, verticalAlignment, textWrap As String
        Dim backColorCode As String, fontColorCode As String
        Dim cssAttNode As Xml.XmlElement
        Dim cssFontAttNode As Xml.XmlElement
        Dim cssSubNode As Xml.XmlElement
        Dim style As String
        Dim indentLevel As Integer

        Dim lBackColor As Integer

        backColorCode = ""
        borderStyle = ""
        fontColorCode = ""
        textWrap = ""
        indentLevel = 0
        style = ""

        On Error GoTo ErrHandler

        'Set first font
        cssFontAttNode = cssNode.SelectSingleNode("CellFonts")

        ' The CellFonts and CellCSS containers are created on first use, so later calls find and
        ' reuse them.
        If cssFontAttNode Is Nothing Then
            cssFontAttNode = moXML.CreateElement("CellFonts")
            cssNode.AppendChild(cssFontAttNode)
        End If

        'Set first CSS
        cssAttNode = cssNode.SelectSingleNode("CellCSS")
        If cssAttNode Is Nothing Then
            cssAttNode = moXML.CreateElement("CellCSS")
            cssNode.AppendChild(cssAttNode)
        End If

        'Get color code for interior
        'Test this row member
        If c.EntireRow.Hidden.Equals(True) = False AndAlso c.EntireColumn.Hidden.Equals(True) = False Then

            ' A pattern of -4142 means no fill. lBackColor keeps the raw Interior.Color alongside
            ' the HTML code.
            If CInt(c.Interior.Pattern) <> Excel.Constants.xlNone Then
                'Get color code for not none fill pattern
                backColorCode = getHTMLColor(CInt(c.Interior.Color))
                lBackColor = c.Interior.Color
            End If


            ' With a format condition, a DBNull pattern means the condition does not set one; its
            ' ColorIndex then decides, and a DBNull ColorIndex clears the background.
            If useBy = 1 Then
                'Get color code
                If Not IsDBNull(fmtCondition.Interior.Pattern) Then
                    If CInt(fmtCondition.Interior.Pattern) = Excel.Constants.xlNone Then
                        backColorCode = ""
                    Else
                        backColorCode = getHTMLColor(CInt(fmtCondition.Interior.Color))
                        lBackColor = fmtCondition.Interior.Color
                    End If
                Else : If IsDBNull(fmtCondition.Interior.ColorIndex) Then
                        backColorCode = ""
                    Else
                        backColorCode = getHTMLColor(CInt(fmtCondition.Interior.Color))
                        lBackColor = fmtCondition.Interior.Color
                    End If
                End If
            End If

        End If

        'Get border css attribute for this cell
        If c.EntireRow.Hidden.Equals(True) = False AndAlso c.EntireColumn.Hidden.Equals(True) = False Then

            If useBy = 0 Then
                ' MergeArea makes a merged cell report the outer borders of the whole merged
                ' block; for an unmerged cell it is the cell itself.
                borderStyle = f_getCellBorders(c.MergeArea.Borders, cssAttNode, errMsg)
            Else : If useBy = 1 Then
                    borderStyle = f_getCellBorders(c.MergeArea.Borders, cssAttNode, errMsg, useBy, fmtCondition.Borders)
                End If
            End If

        End If


        'Get font css attribute for this cell
        If useBy = 0 Then
            ' This Resume Next stays in effect for the rest of the method, so in this branch later
            ' errors skip statements instead of being logged by ErrHandler.
            On Error Resume Next 'ignore error like Mar-12-2011

            Dim ifont As Integer
            Dim cFont As Excel.Font
            cFont = Nothing
            ' Font.Size is DBNull when the cell mixes sizes; the middle character's font is then
            ' used. For 7 characters, 7 \ 2 = 3 picks character 3; for 1 character, 1 \ 2 = 0 is
            ' raised to 1.
            If IsDBNull(c.Font.Size) Then
                If c.Characters.Count > 0 Then
                    'Changed since this one is more accurate at times of same font size in a cell
                    ifont = c.Characters.Count \ 2
                    If ifont < 1 Then ifont = 1
                    cFont = c.Characters(ifont, 1).Font
                End If
            End If

            If cFont Is Nothing Then cFont = c.Font

            ' The result is a font id from the CellFonts pool, not a colour, and it becomes the
            ' third part of the style key.
            fontColorCode = f_getCellFonts(cFont, cssFontAttNode, errMsg, , , c)
        Else
            If useBy = 1 Then
                fontColorCode = f_getCellFonts(c.Font, cssFontAttNode, errMsg, useBy, fmtCondition.Font, c)
            End If
        End If


        'Get the horizontal alignment
        Select Case CInt(c.HorizontalAlignment)
            Case Excel.Constants.xlLeft
                horizontalAlignment = M410_ALIG_LEFT
            Case Excel.Constants.xlCenter
                horizontalAlignment = M410_ALIG_CENTER
            Case Excel.Constants.xlRight
                horizontalAlignment = M410_ALIG_RIGHT
            Case Else
                horizontalAlignment = M410_ALIG_DEFAULT
        End Select

        If horizontalAlignment = M410_ALIG_DEFAULT Then horizontalAlignment = ""

        If horizontalAlignment = "" Then
            ' The sign of the indent records the alignment: IndentLevel 2 gives -2 under General
            ' alignment and 2 under left alignment; centre and right keep 0.
            indentLevel = CInt(c.IndentLevel) * -1
        ElseIf horizontalAlignment = M410_ALIG_LEFT Then
            indentLevel = CInt(c.IndentLevel)
        End If

        'Get the vertical alignment
        Select Case CInt(c.VerticalAlignment)
            Case Excel.Constants.xlTop
                verticalAlignment = M410_ALIG_TOP
            Case Excel.Constants.xlCenter
                verticalAlignment = M410_ALIG_CENTER
            Case Excel.Constants.xlBottom
                verticalAlignment = M410_ALIG_BOTTOM
            Case Else
                verticalAlignment = M410_ALIG_DEFAULT
        End Select

        If verticalAlignment = M410_ALIG_DEFAULT Then verticalAlignment = ""

        'Merge two alignment
        horizontalAlignment = horizontalAlignment & E_SEPERATOR1 & verticalAlignment

        'Vertical
        horizontalAlignment = horizontalAlignment & E_SEPERATOR1

        ' The alignment part has four sections: horizontal, vertical, the vertical-text marker and
        ' the numeric orientation.
        If CInt(c.Orientation) = Excel.XlOrientation.xlVertical Then
            horizontalAlignment = horizontalAlignment & E_CELL_VERTICAL
        End If

        horizontalAlignment = horizontalAlignment & E_SEPERATOR1

        ' Any orientation other than horizontal is appended as its numeric value, for example 45
        ' for text angled at 45 degrees. A vertical orientation therefore adds both
        ' E_CELL_VERTICAL and its own code.
        If IsNumeric(c.Orientation) Then
            If CInt(c.Orientation) <> Excel.XlOrientation.xlHorizontal Then
                horizontalAlignment = horizontalAlignment & CInt(c.Orientation).ToString
            End If

        End If

        ' Three underscores are what four empty sections leave behind, so an unaligned cell stores
        ' no alignment at all.
        If horizontalAlignment = "___" Then horizontalAlignment = ""

        If CBool(c.WrapText) Then
            textWrap = E_CELL_TEXTWRAP
        End If


        'Set css style for this cell
        style = style & backColorCode & E_SEPERATOR1
        style = style & borderStyle & E_SEPERATOR1
        style = style & fontColorCode & E_SEPERATOR1
        style = style & textWrap & E_SEPERATOR1
        style = style & horizontalAlignment & E_SEPERATOR1
        style = style & CStr(indentLevel) & E_SEPERATOR1

        'No value, no style return
        If style = New String("_"c, 5) & "0_" Then
            Exit Sub
        End If

        'Get CSS for cell

        cssSubNode = cssNode.SelectSingleNode("//CellCSS[@ATTID2N8455='" & style & "']")

        If cssSubNode Is Nothing Then
            ' The id is "css" plus cssNode's child count taken before appending. That count
            ' includes the CellFonts and CellCSS containers, so each new node gets a higher number
            ' than the ones before it.
            cssXlId = "css" & CStr(cssNode.ChildNodes.Count - 1 + 1)
            cssSubNode = moXML.CreateElement("CellCSS")
            cssNode.AppendChild(cssSubNode)

            With cssSubNode
                .SetAttribute("ATTID1N8455", cssXlId)
                .SetAttribute("ATTID2N8455", style)
                If backColorCode <> "" Then
                    .SetAttribute("ATTID3N8455", backColorCode)
                    ' The raw Interior.Color is stored next to the HTML code only when a
                    ' background was found.
                    .SetAttribute("ATTID4N8455", CStr(lBackColor))
                End If
                If borderStyle <> "" Then .SetAttribute("ATTID5N8455", borderStyle)
                If fontColorCode <> "" Then .SetAttribute("ATTID6N8455", fontColorCode)
                If textWrap <> "" Then .SetAttribute("ATTID7N8455", textWrap)
                If horizontalAlignment <> "" Then .SetAttribute("ATTID8N8455", horizontalAlignment)
                If indentLevel <> 0 Then .SetAttribute("ATTID9N8455", CStr(indentLevel))
            End With
        Else
            ' For a reused style, the id is read back through E090_XLID instead of being generated
            ' again.
            cssXlId = cssSubNode.GetAttribute(E090_XLID)
        End If


        'Set field id into definition css node
        Dim fldIds As String
        fldIds = ""

        ' Field ids accumulate on the shared style node: an existing list "3" and fldId 7 become
        ' "3", E_SEPERATOR1, "7".
        If fldId <> 0 Then
            If Not cssSubNode.Attributes.GetNamedItem(E011_IDS) Is Nothing Then
                fldIds = cssSubNode.GetAttribute(E011_IDS) & E_SEPERATOR1
            End If

            cssSubNode.SetAttribute(E011_IDS, fldIds & CStr(fldId))
        End If

NEXT_STEP1:
        Exit Sub
ErrHandler:
        ' The cell address is appended to the message and the method exits; cssXlId keeps whatever
        ' value it had.
        errMsg = errMsg & E_EXCEPTION_SET_CSS_ATTR & c.Address() & "!. " & Err.Description & "."
        Resume NEXT_STEP1


    End Sub
    ''' <summary>
    ''' Returns the id of a pooled CellFont node describing oFont, or "" when the font has no
    ''' family, size, colour or style. With useBy = 1, oFmtFont's colour, bold, italic and underline
    ''' override the values from f_GetFont.
    ''' </summary>
    Private Function f_getCellFonts(ByVal oFont As Excel.Font, ByRef oFontsNode As Xml.XmlElement, Optional ByRef errMsg As String = "", Optional ByVal useBy As Integer = 0, Optional ByVal oFmtFont As Excel.Font = Nothing, Optional ByVal c As Excel.Range = Nothing) As String

        Dim cFontFamily As String
        Dim cFontSize As String
        Dim cFontStyle As String
        Dim cFont As String
        Dim cFontColor As String
        Dim oFontNode As Xml.XmlElement
        Dim fontId As String

        'Added for font color support
        Dim colorIndex As Integer

        'ErrorHandler
        On Error GoTo ErrHandler
        'Initial variables
        cFontFamily = ""
        cFontSize = ""
        cFontStyle = ""
        cFont = ""
        cFontColor = ""
        fontId = ""
        colorIndex = 0

        'Get font color

        f_GetFont(oFont, cFontFamily, cFontSize, cFontColor, cFontStyle, colorIndex)

        If Not c Is Nothing Then
            If c.EntireRow.Hidden.Equals(True) OrElse c.EntireColumn.Hidden.Equals(True) Then
                ' Hidden rows and columns always get a 10pt size, so their font does not depend on
                ' the size they were hidden with.
                cFontSize = "10pt"
            End If
        End If

        If useBy = 1 Then
            'Get color code
            If Not IsDBNull(oFmtFont.Color) Then
                cFontColor = getHTMLColor(CInt(oFmtFont.Color))
            End If

            ' A condition colour equal to E_CSS_DEFAULT_COLOR is dropped so the default colour
            ' adds no attribute.
            If cFontColor = E_CSS_DEFAULT_COLOR Then cFontColor = ""

            If Not IsDBNull(oFmtFont.Bold) Then
                If CBool(oFmtFont.Bold) = True Then
                    ' Bold replaces any style f_GetFont returned, while italic and underline are
                    ' appended after it.
                    cFontStyle = E_CELL_FONTBOLD1
                End If
            End If

            If Not IsDBNull(oFmtFont.Italic) Then
                If CBool(oFmtFont.Italic) = True Then
                    cFontStyle = cFontStyle & E_CELL_FONTBOLD2
                End If
            End If

            If Not IsDBNull(oFmtFont.Underline) Then
                If CInt(oFmtFont.Underline) <> Excel.XlUnderlineStyle.xlUnderlineStyleNone Then
                    cFontStyle = cFontStyle & E_CELL_FONTBOLD3
                End If
            End If
        End If

        'Merge css attribute
        cFont = cFont & cFontFamily & E_SEPERATOR1
        cFont = cFont & cFontSize & E_SEPERATOR1
        cFont = cFont & cFontColor & E_SEPERATOR1
        cFont = cFont & cFontStyle & E_SEPERATOR1

        ' Four empty parts joined by underscores give this value, and then no node is created and
        ' "" is returned.
        If cFont <> New String("_"c, 4) Then
            'Output css node for font
            oFontNode = oFontsNode.SelectSingleNode("//CellFont[@ATTID6N8455='" & cFont & "']")
            If oFontNode Is Nothing Then
                'Add css node to fonts node
                'set font node number as id
                fontId = CStr(oFontsNode.ChildNodes.Count + 1)
                oFontNode = moXML.CreateElement("CellFont")
                oFontsNode.AppendChild(oFontNode)

                With oFontNode
                    .SetAttribute("ATTID1N8455", fontId)
                    If cFontFamily <> "" Then .SetAttribute("ATTID2N8455", cFontFamily)
                    If cFontSize <> "" Then .SetAttribute("ATTID3N8455", cFontSize)
                    If cFontColor <> "" Then
                        .SetAttribute("ATTID4N8455", cFontColor)
                        .SetAttribute("ATTID10N8455", CStr(colorIndex))
                    End If
                    If cFontStyle <> "" Then .SetAttribute("ATTID5N8455", cFontStyle)
                    .SetAttribute("ATTID6N8455", cFont)
                End With

            Else
                ' A reused font returns the id read through E012_ID.
                fontId = oFontNode.GetAttribute(E012_ID)
            End If
        End If

        f_getCellFonts = fontId
        oFontNode = Nothing

        Exit Function

ErrHandler:
        ' On error the message is appended and the function returns without a font id, which
        ' leaves the style key's font part empty.
        errMsg = errMsg & E_EXCEPTION_GET_CELL_FONT

        Exit Function

    End Function

    ''' <summary>
    ''' Returns the four edge descriptions from f_getCellBorder joined by E_CELL_BORDER_SEPERATOR in
    ''' the order top, bottom, left, right, or "" when no edge has a line.
    ''' </summary>
    Private Function f_getCellBorders(ByVal oBorders As Excel.Borders, ByRef oBordersNode As Xml.XmlElement, Optional ByRef errMsg As String = "", Optional ByVal useBy As Integer = 0, Optional ByVal oFmtBorders As Excel.Borders = Nothing) As String
        Dim borderStyle As String
        On Error GoTo ErrHandler

        Dim oBorderTop As Excel.Border
        Dim oBorderBottom As Excel.Border
        Dim oBorderLeft As Excel.Border
        Dim oBorderRight As Excel.Border
        borderStyle = ""

        'Avoid if no border at all for a range
        If useBy <> 0 Then GoTo Cont
        If CInt(oBorders(Excel.XlBordersIndex.xlEdgeTop).LineStyle) _
        = Excel.XlLineStyle.xlLineStyleNone _
        AndAlso CInt(oBorders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle) _
        = Excel.XlLineStyle.xlLineStyleNone _
        AndAlso CInt(oBorders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle) _
        = Excel.XlLineStyle.xlLineStyleNone _
        AndAlso CInt(oBorders(Excel.XlBordersIndex.xlEdgeRight).LineStyle) _
        = Excel.XlLineStyle.xlLineStyleNone _
        Then
            GoTo ReturnResult
        End If

Cont:
        oBorderTop = oBorders(Excel.XlBordersIndex.xlEdgeTop)
        If (useBy = 1) Then
            ' For each edge, a condition border that has a line style replaces the cell's own
            ' border; otherwise the cell's edge is kept.
            If CInt(oFmtBorders.Item(CType(Excel.Constants.xlTop, Excel.XlBordersIndex)).LineStyle) <> Excel.XlLineStyle.xlLineStyleNone Then
                oBorderTop = oFmtBorders.Item(CType(Excel.Constants.xlTop, Excel.XlBordersIndex))
            End If
        End If


        oBorderBottom = oBorders(Excel.XlBordersIndex.xlEdgeBottom)
        If (useBy = 1) Then
            If CInt(oFmtBorders.Item(CType(Excel.Constants.xlBottom, Excel.XlBordersIndex)).LineStyle) <> Excel.XlLineStyle.xlLineStyleNone Then
                oBorderBottom = oFmtBorders.Item(CType(Excel.Constants.xlBottom, Excel.XlBordersIndex))
            End If
        End If


        oBorderLeft = oBorders(Excel.XlBordersIndex.xlEdgeLeft)
        If (useBy = 1) Then
            If CInt(oFmtBorders.Item(CType(Excel.Constants.xlLeft, Excel.XlBordersIndex)).LineStyle) <> Excel.XlLineStyle.xlLineStyleNone Then
                oBorderLeft = oFmtBorders.Item(CType(Excel.Constants.xlLeft, Excel.XlBordersIndex))
            End If
        End If

        oBorderRight = oBorders(Excel.XlBordersIndex.xlEdgeRight)
        If (useBy = 1) Then
            If CInt(oFmtBorders.Item(CType(Excel.Constants.xlRight, Excel.XlBordersIndex)).LineStyle) <> Excel.XlLineStyle.xlLineStyleNone Then
                oBorderRight = oFmtBorders.Item(CType(Excel.Constants.xlRight, Excel.XlBordersIndex))
            End If
        End If


        ' All four parts are always joined, so an edge without a line still takes its place
        ' between separators.
        borderStyle = borderStyle & f_getCellBorder(oBorderTop, oBordersNode, errMsg) & E_CELL_BORDER_SEPERATOR
        borderStyle = borderStyle & f_getCellBorder(oBorderBottom, oBordersNode, errMsg) & E_CELL_BORDER_SEPERATOR
        borderStyle = borderStyle & f_getCellBorder(oBorderLeft, oBordersNode, errMsg) & E_CELL_BORDER_SEPERATOR
        borderStyle = borderStyle & f_getCellBorder(oBorderRight, oBordersNode, errMsg)

ReturnResult:
        'Set css style for this cell
        f_getCellBorders = borderStyle
        Exit Function

ErrHandler:
        ' On error the function returns without a value, which callers concatenate as an empty
        ' border part.
        errMsg = errMsg & E_EXCEPTION_GET_CELL_BORDER
    End Function
End Module
