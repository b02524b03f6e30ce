' Turns chart data references and formula specification strings into XML nodes that describe
' worksheet ranges in Excel's active workbook. For charts, a "sheet, delimiter, range" address is
' split and its sheet name cleaned, then written as an "item" element with row and column bounds;
' series and chart properties are copied as attributes. For specifications, fs_getSpec walks the
' string token by token through fs_getToken, and fs_setSpec parses each token with areaBound,
' records matching "rg" and "rc" nodes and rewrites the token inside the string. moXML is shared
' module state: fs_setSpec sets it from PasNode's document, and f_GetChart_appendItem builds its
' element from it. Failures are appended to errMsg rather than thrown.
Option Strict Off
Option Explicit On
Imports ESCore10

Partial Module modGetWebContent

    Private Sub f_GetChart_rng2Xml(ByVal rngAddress As String, ByVal parantNode As System.Xml.XmlElement, ByVal bkXml As String, ByRef errMsg As String)

        Dim p As Integer
        Dim sheetName As String
        Dim rng As String

        ' The split is at the first delimiter, so the sheet name cannot contain it while the range
        ' text may.
        p = InStr(1, rngAddress, ESCore.chStringDelimited)
        sheetName = Mid(rngAddress, 1, p - 1)
        rng = Mid(rngAddress, p + 1)

        ' Example: 'Q1 ''A''' becomes Q1 'A' after dropping the first quote, dropping the final
        ' character and collapsing the doubled quotes.
        p = InStr(sheetName, Chr(39))
        ' A quoted sheet name drops everything up to the first quote and the final character, and
        ' its doubled quotes become single ones.
        If p > 0 Then
            sheetName = Mid(sheetName, p + 1)
            sheetName = Left(sheetName, Len(sheetName) - 1)
            sheetName = Replace(sheetName, "''", "'")
        End If

        ' A bracketed name such as "[Data]" loses its first and last characters and becomes
        ' "Data".
        If sheetName.StartsWith("[") Then
            sheetName = sheetName.Substring(1, sheetName.Length - 2)
        End If

        f_GetChart_appendItem(parantNode, sheetName, rng, bkXml, errMsg)

    End Sub

    Private Sub f_GetChart_SeriesProp2Xml(ByVal thisSeries As Microsoft.Office.Interop.Excel.Series, ByVal seriesNode As System.Xml.XmlElement)

        With thisSeries
            seriesNode.SetAttribute("charttype", thisSeries.ChartType)
            seriesNode.SetAttribute("axisgroup", thisSeries.AxisGroup)
            seriesNode.SetAttribute("barshape", thisSeries.BarShape)

            ' Explosion is written only when it is numeric and greater than zero; otherwise the
            ' attribute is absent.
            If Not IsNumeric(thisSeries.Explosion) Then
            ElseIf thisSeries.Explosion <= 0 Then
            Else
                seriesNode.SetAttribute("explosion", thisSeries.Explosion)
            End If

            ' Error bars and leader lines are written as "1" only when present, so a reader must
            ' treat a missing attribute as false.
            If Not thisSeries.HasErrorBars Then
            Else
                seriesNode.SetAttribute("haserrorbars", 1)
            End If

            If Not thisSeries.HasLeaderLines Then
            Else
                seriesNode.SetAttribute("hasleaderlines", 1)
            End If
            seriesNode.SetAttribute("markerstyle", thisSeries.MarkerStyle)
            seriesNode.SetAttribute("markersize", thisSeries.MarkerSize)

        End With

    End Sub

    Private Sub f_getChart_Chart2Xml(ByVal chartCtl As Microsoft.Office.Interop.Excel.Chart, ByVal chartNode As System.Xml.XmlElement)
        ' With Resume Next, a property read that raises an error leaves out only that attribute,
        ' and the remaining attributes are still written.
        On Error Resume Next

        With chartNode
            .SetAttribute("charttype", chartCtl.ChartType)
            .SetAttribute("depthpercent", chartCtl.DepthPercent)
            .SetAttribute("displayblanksas", chartCtl.DisplayBlanksAs)
            .SetAttribute("elevation", chartCtl.Elevation)
            .SetAttribute("gapdepth", chartCtl.GapDepth)
            .SetAttribute("rotation", chartCtl.Rotation)
        End With
    End Sub

    ''' <summary>
    ''' Returns True only after the item element has been appended. An unknown sheet shows a message
    ''' and returns False, and an Excel or XML error appends to errMsg and returns False.
    ''' </summary>
    Private Function f_GetChart_appendItem(ByRef rootNode As System.Xml.XmlElement, ByRef sheetName As String, ByVal rng As String, ByVal sBk As String, ByRef errMsg As String) As Boolean
        On Error GoTo ErrHand

        Dim rngRange As Microsoft.Office.Interop.Excel.Range, idxRange As Microsoft.Office.Interop.Excel.Range
        Dim resultNode As System.Xml.XmlElement
        Dim sheetIndex As String
        Dim WorkSht As Microsoft.Office.Interop.Excel.Worksheet

        ' The returned text is used as a numeric position into the active workbook's Worksheets,
        ' so it must convert with CInt.
        sheetIndex = f_currentSheet(sheetName, sBk, "")
        If sheetIndex = "" Then
            MsgBox(Replace(ResourceExternal.LoadResString(10138), "@@name", SMP_CTSTQL + sheetName + SMP_CTSTQR), MsgBoxStyle.Exclamation, ResourceExternal.LoadResString(""))
            GoTo ExitHand
        End If

        ' The element is created from moXML, so moXML must be the document that owns rootNode or
        ' AppendChild will fail.
        resultNode = moXML.CreateElement("item")
        resultNode.SetAttribute("anchor", 0)
        resultNode.SetAttribute("resultsheetindex", sheetIndex)
        WorkSht = m_oXl.ActiveWorkbook.Worksheets(CInt(sheetIndex))

        rngRange = WorkSht.Range(rng)

        resultNode.SetAttribute("row1", rngRange.Row.ToString)
        resultNode.SetAttribute("col1", rngRange.Column.ToString)
        ' Inclusive bounds: "B3:D7" gives row1 3, col1 2, row2 3 + 5 - 1 = 7 and col2 2 + 3 - 1 =
        ' 4.
        resultNode.SetAttribute("row2", rngRange.Row + rngRange.Rows.Count - 1)
        resultNode.SetAttribute("col2", rngRange.Column + rngRange.Columns.Count - 1)
        resultNode.SetAttribute("spec", rng)

        rootNode.AppendChild(resultNode)

        f_GetChart_appendItem = True

ExitHand:
        resultNode = Nothing
        rngRange = Nothing
        idxRange = Nothing

        Exit Function
ErrHand:
        f_GetChart_appendItem = False
        errMsg = errMsg + vbCrLf + Err.Description + ""
        Resume ExitHand

    End Function

    ''' <summary>
    ''' Returns False only when building the name set or the token loop raises an error. Per-token
    ''' failures are caught inside fs_setSpec, which appends to errMsg and lets the loop continue.
    ''' spec is rewritten in place.
    ''' </summary>
    Private Function fs_getSpec(ByRef spec As String, ByVal PasNode As System.Xml.XmlElement, ByVal rcNode As System.Xml.XmlElement, ByVal iSheetIndex As Integer, ByVal r As Integer, ByVal c As Integer, ByRef errMsg As String, Optional ByVal displaceR As Integer = 0, Optional ByVal displaceC As Integer = 0, Optional ByVal isValidate As Boolean = False) As Boolean
        'Test the specification. iSheetIndex: presumed sheet index for the current token of expresision; If the token in the specificatiion is only cell(address) not rng(address), what the sheet index will be look like.
        Dim dNames As Hashtable

        Dim mise1, mise2 As String
        Dim sToken As String
        Dim j, k As Integer

        Dim iNameCount As Integer
        Dim name1 As String
        dNames = New Hashtable
        On Error GoTo ErrHand

        iNameCount = m_oXl.Names.Count
        For j = 1 To iNameCount
            'dNames is to save the names of the PBVs configured in the range names.
            name1 = Mid(m_oXl.Names(j).Name, InStr(m_oXl.Names(j).Name, ESCore.chStringDelimited) + 1)
            If Not dNames.ContainsKey(name1) Then
                dNames.Add(name1, 1)
            End If
        Next

        mise1 = "" : mise2 = ""

        '---------------------------------------------------------------------------------------------------
        ' "mise1" is the char string before the first token in "spec", "mise2" is crrent char string if following current token, they will
        'be parsed to area("A1:B5") or to nothing.
        '---------------------------------------------------------------------------------------------------

        k = 1

        ' k is the scan position. fs_getToken moves it past the delimiter it stops at, and
        ' fs_setSpec shifts it by any length change caused by rewriting spec. Example: "A1,B2"
        ' yields "A1" with mise2 "," and k 4; if "A1" is rewritten and gains two delimiter
        ' characters, k becomes 6, the start of "B2".
        Do While k < Len(spec)
            sToken = fs_getToken(spec, k, mise2)
            fs_setSpec(dNames, spec, mise1, mise2, sToken, PasNode, rcNode, iSheetIndex, r, c, k, errMsg, displaceR, displaceC, isValidate)
            mise1 = mise2
        Loop
        fs_getSpec = True

ExitHand:
        Exit Function
ErrHand:
        fs_getSpec = False
        errMsg = errMsg + vbCrLf + Err.Description + ""
        Resume ExitHand

    End Function
    ''' <summary>
    ''' s as an XPath string value, apostrophes and quotes included.
    ''' </summary>
    Private Function fs_xPathText(ByVal s As String) As String
        ' Example: it's gives concat('it',"'",'s',''). Text without apostrophes gives
        ' concat('ab',''); the trailing empty argument keeps concat at two or more arguments, as
        ' XPath requires.
        Return "concat('" & Replace(s, "'", "',""'"",'") & "','')"
    End Function

    ''' <summary>
    ''' Returns the text from iNewP up to the next "," or ":". sMise2 receives that delimiter, or ""
    ''' at the end of s, and iNewP moves to the character after it. Example: "A1,B2" from 1 returns
    ''' "A1", with sMise2 "," and iNewP 4.
    ''' </summary>
    Private Function fs_getToken(ByVal s As String, ByRef iNewP As Integer, ByRef sMise2 As String) As String

        Dim j As Integer
        Dim bFound As Boolean
        Dim ct As String
        Dim ctPrev As String
        Dim lp As Integer
        Dim ret As String

        ' From a string get a long token delimited with "," or ":"
        On Error GoTo ErrHand

        ' For an empty string, iNewP is left unchanged.
        If s = "" Then fs_getToken = "" : Exit Function
        lp = iNewP
        j = Len(s)
        bFound = False : ct = "" : ctPrev = ""

        Do While Not bFound And lp <= j
            ctPrev = ct
            ct = Mid(s, lp, 1)
            lp = lp + 1
            If InStr(",:", ct) > 0 Then
                ' A comma directly after "R" does not end the token and stays inside it. A colon
                ' always ends the token, so tokens never contain ":".
                If ct = "," And ctPrev = "R" Then
                Else
                    bFound = True
                End If
            End If
        Loop

        ' Length counts the scanned characters minus the delimiter, when one was found.
        ret = Mid(s, iNewP, lp - iNewP - IIf(bFound, 1, 0))
        If Not bFound Then
            sMise2 = ""
        Else
            sMise2 = Mid(s, lp - 1, 1)
        End If
        iNewP = lp
        fs_getToken = ret

ExitHand:
        Exit Function
ErrHand:
        Resume ExitHand
    End Function
    ''' <summary>
    ''' For one token, adds an rg node under PasNode and a paired rc node under rcNode, linked by
    ''' the same rngid, when no rg node already matches the XPath lookup. It then wraps the token's
    ''' cell text in delimiters inside spec. Tokens that are not areas are checked for the END
    ''' marker instead.
    ''' </summary>
    Private Sub fs_setSpec(ByVal dNames As Hashtable, ByRef spec As String, ByVal mise1 As String, ByVal mise2 As String, ByVal sToken As String, ByVal PasNode As System.Xml.XmlElement, ByVal rcNode As System.Xml.XmlElement, ByVal SheetIndex As Integer, ByVal r As Integer, ByVal c As Integer, ByRef iNewP As Integer, ByRef errMsg As String, Optional ByVal displaceR As Integer = 0, Optional ByVal displaceC As Integer = 0, Optional ByVal isValidate As Boolean = False)
        Dim ar1, ar2 As tArea
        Dim bIsRng As Boolean
        Dim colCnt1, colCnt2, rowCnt1, rowCnt2 As Integer
        Dim rngItm, rcCnfItm As System.Xml.XmlElement
        Dim rngID, areaSpec, s1, sOldToken, bookName, cellSpec As String
        Dim i As Integer
        Dim rng As Microsoft.Office.Interop.Excel.Range
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        ar1 = New tArea : ar2 = New tArea
        On Error GoTo ErrHand
        ' The old text keeps the surrounding delimiters, so the replacement below matches the
        ' token together with its neighbours.
        sOldToken = mise1 & sToken & mise2
        sToken = Trim(sToken)
        If sToken = "" Then GoTo ExitHand

        If Left(sToken, 1) = "{" And Right(sToken, 1) = "}" Then GoTo ExitHand         'when a Sum() formula is parsed as a token, no need to parse.  2/24/2015
        If Left(sToken, 1) = "[" And Not Right(sToken, 1) = "]" Then GoTo ExitHand     'Cell in another workbook is configured.
        moXML = PasNode.OwnerDocument
        'When and only when the token is a cell just a rng should be added in the PBVs.
        If InStr(sToken, "]") > 0 Then
            ' The text before the first "]" is looked up as a worksheet name in the active
            ' workbook, and its index replaces SheetIndex for this token.
            bookName = Left(sToken, InStr(sToken, "]") - 1)
            sheet = m_oXl.ActiveWorkbook.Worksheets(bookName)
            i = sheet.Index
        Else
            i = SheetIndex
            sheet = m_oXl.ActiveWorkbook.Worksheets(i)
        End If

        'The token, including the comma or colon previous, in case of a rng name is configured.  To reserve a workbook name.

        cellSpec = Mid(sToken, InStr(sToken, "!") + 1)
        ' cellSpec is the text after the first "!", or the whole token when there is none. A
        ' multi-cell name resolved below is the only way it can contain ":".
        bIsRng = False
        'Continutity of range name. If and only if the range name is only cellAddress.(Special condition! Not in common sense)
        If dNames.ContainsKey(cellSpec) Then
            rng = sheet.Range(cellSpec)
            If rng Is Nothing Then
                'Should never occur. 2/16/2013
                Err.Raise(-2147221404, , r & "-" & c & ":" & spec & "中的数据项:" & cellSpec & "不可识别！")
            Else
                'Only when the range name represents a cell should report the range Address.
                cellSpec = sheet.Range(cellSpec).Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)
            End If
        End If

        If areaBound(cellSpec, r, c, ar1, ar2, errMsg, displaceR, displaceC) Then
            bIsRng = True
            rowCnt1 = ar1.r
            ' With no second corner, ar2 stays at 0, so the area collapses to a single cell: "B3"
            ' gives rows 3 to 3 and columns 2 to 2.
            rowCnt2 = IIf(ar1.r < ar2.r, ar2.r, ar1.r)
            colCnt1 = ar1.c
            colCnt2 = IIf(ar1.c < ar2.c, ar2.c, ar1.c)
            s1 = chStringDelimited & cellSpec & chStringDelimited
            ' "//" searches the whole owning document, not just PasNode's children.
            rngItm = PasNode.SelectSingleNode("//rg[@sheet='" & i & "' and @cellactivec1='" & s1 & "']")

            If rngItm Is Nothing Then
                ' The id is taken before appending, so it runs 1, 2, 3 for as long as PasNode
                ' holds only rg children.
                rngID = CStr(PasNode.ChildNodes.Count + 1)
                rngItm = moXML.CreateElement("rg")
                PasNode.AppendChild(rngItm)
                With rngItm
                    .SetAttribute("sheet", i)
                    .SetAttribute("cellactivec1", ar1.rtext)
                    .SetAttribute("cellactivec2", ar1.ctext)
                    .SetAttribute("cellbottomc1", ar2.rtext)
                    .SetAttribute("cellbottomc2", ar2.ctext)
                    .SetAttribute("rngid", rngID)
                    .InnerText = s1
                End With

                rcCnfItm = moXML.CreateElement("rc")
                rcNode.AppendChild(rcCnfItm)
                With rcCnfItm
                    .SetAttribute("sheet", i)
                    .SetAttribute("row1", rowCnt1)
                    .SetAttribute("col1", colCnt1)
                    .SetAttribute("row2", rowCnt2)
                    .SetAttribute("col2", colCnt2)
                    .SetAttribute("rngid", rngID)
                End With
            End If

            areaSpec = mise1 & s1 & mise2
            'alter the token in the specificatiion.
            s1 = spec
            ' Replace rewrites every occurrence of the old text in spec, not just the current one.
            spec = Replace(spec, sOldToken, areaSpec)
            'If rng name is a global name, it will not be replaced inside the specification, but an area address may be replaced.
            iNewP = iNewP + Len(areaSpec) - Len(sOldToken)
        End If

        If Not bIsRng Then
            ' The match is case-insensitive and holds whenever the trimmed text occurs within
            ' "END", for example "end", "E" or "nd".
            If InStr("END", UCase(Trim(cellSpec))) > 0 Then
                If isValidate Then
                Else
                    ' The marker goes on PasNode's parent and is skipped in validation mode.
                    rngItm = PasNode.ParentNode
                    rngItm.SetAttribute("oldend", 1)
                End If

            End If
        End If

ExitHand:
        rngItm = Nothing
        rcCnfItm = Nothing
        sheet = Nothing
        Exit Sub
ErrHand:
        ' spec may already hold earlier rewrites at this point.
        errMsg = errMsg & vbCrLf & "配置项：" & SheetIndex & "的行" & r & "， 列：" & c & vbCrLf & "标识式：" & spec & Err.Description & "---"
        Resume ExitHand
    End Sub

    ''' <summary>
    ''' Returns True once both corners parse. A parse failure returns False with the corners reset,
    ''' and an error replaces errMsg rather than appending to it.
    ''' </summary>
    Private Function areaBound(ByVal spec As String, ByVal r As Integer, ByVal c As Integer, ByRef area1 As tArea, _
                                                            ByRef area2 As tArea, Optional ByRef errMsg As String = "", _
                                                            Optional ByVal displaceR As Integer = 0, Optional ByVal displaceC As Integer = 0) As Boolean
        Dim sp1, sp2 As String
        Dim atTemp As tArea
        Dim loc As Integer

        On Error GoTo ErrHand
        areaBound = False
        area1.rtext = ""
        area1.ctext = ""
        area1.r = 0
        area1.c = 0
        area2 = area1

        ' Only the first ":" splits the text. Parts beginning with "R" go to CellParse, and other
        ' parts go to CellParseRng.
        loc = InStr(spec, ":")
        If loc = 0 Then sp1 = spec : sp2 = "" _
        Else sp1 = Mid(spec, 1, loc - 1) : sp2 = Mid(spec, loc + 1)
        If sp1 <> "" Then
            If Left(sp1, 1) = "R" Then
                If Not CellParse(sp1, r, c, area1, errMsg) Then Exit Function
            ElseIf Not CellParseRng(sp1, r, c, area1, errMsg, displaceR, displaceC) Then
                Exit Function
            End If
        End If

        If sp2 <> "" Then
            If Left(sp2, 1) = "R" Then
                If Not CellParse(sp2, r, c, area2, errMsg) Then Exit Function
            ElseIf Not CellParseRng(sp2, r, c, area2, errMsg, 0, 0) Then
                Exit Function
            End If
        End If


        ' And binds tighter than Or, so the corners swap when the second has a positive row above
        ' the first or a positive column left of it. For example, "D5:B2" becomes area1 (2,2) and
        ' area2 (5,4).
        If area2.r < area1.r And area2.r > 0 Or area2.c < area1.c And area2.c > 0 Then
            atTemp = area1
            area1 = area2
            area2 = atTemp
        End If
        areaBound = True
        Exit Function
ErrHand:
        errMsg = Err.Description
    End Function

End Module
