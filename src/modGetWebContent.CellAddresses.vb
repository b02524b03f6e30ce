' Turns cell references typed into formulas into row and column numbers, plus text that records
' each part either as an absolute number or as an offset from a base cell. CellParse handles the
' "@row.col" form through getRCNo, and CellParseRng handles letter-digit addresses through
' ColInterpreter. Both check their results against the size of the Excel sheet reached through
' m_oXl. The XML helpers write placeholder nodes and read sheet attributes through the shared
' moXML document, so their calls share and replace that document's content.
Imports System.Xml
Imports ESCore3
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module modGetWebContent
    ''' <summary>
    ''' Result of a parse: r and c are the resolved 1-based row and column, while rtext and ctext
    ''' hold either an absolute number or a relative offset such as "[0]", "+2" or "-1" from the
    ''' base cell.
    ''' </summary>
    Private Structure tArea
        Dim r As Integer
        Dim c As Integer
        Dim rtext As String
        Dim ctext As String
    End Structure

    Private Function CellParse(ByVal s As String, ByVal r As Integer, ByVal c As Integer, ByRef Area As tArea, Optional ByRef errMsg As String = "") As Boolean
        On Error GoTo Err

        CellParse = False

        s = Trim(s)
        If s = "" Then Exit Function

        Dim i As Integer
        Dim s1 As String = ""
        Dim s2 As String = ""
        If UCase$(Left$(s, 1)) <> "@" Then Exit Function

        'search for the character .
        i = InStr(s, ".")
        If i = 0 Then Exit Function

        s1 = Left(s, i - 1)
        ' s2 keeps the dot, which the Mid$ call below drops, just as it drops the leading "@" from
        ' s1.
        s2 = Mid(s, i)

        Dim sRowPart, sColPart As String
        sRowPart = Mid$(s1, 2)
        sColPart = Mid$(s2, 2)

        ' The sheet's row and column counts come from the first cell's full column and full row,
        ' and they bound the absolute parts.
        If Not getRCNo(sRowPart, r, TryCast(m_oXl.Cells(1, 1), Excel.Range).EntireColumn.Rows.Count) Then Exit Function
        If Not getRCNo(sColPart, c, TryCast(m_oXl.Cells(1, 1), Excel.Range).EntireRow.Columns.Count) Then Exit Function
        Area.rtext = sRowPart
        Area.ctext = sColPart

        Area.r = r
        Area.c = c

        CellParse = True
        Exit Function

Err:
        CellParse = False
        errMsg = Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' Resolves one part into rc and rewrites s in place for the caller's text form. An empty part
    ''' sets s to "0" and leaves rc unchanged. "[n]" adds n to rc with no range check and prefixes a
    ''' positive n with "+". A bare part must be a whole number from 1 to maxNum, and it replaces
    ''' rc.
    ''' </summary>
    Private Function getRCNo(ByRef s As String, ByRef rc As Integer, ByVal maxNum As Integer) As Boolean
        getRCNo = False
        If Trim(s) = "" Then
            s = 0
        ElseIf Left(s, 1) = "[" And Right(s, 1) = "]" Then
            s = Mid(s, 2, Len(s) - 2)
            If Not IsNumeric(s) Then Exit Function
            rc = CInt(CDbl(s) + rc)
            If CDbl(s) > 0 Then s = "+" & s
        Else
            If Not IsNumeric(s) Then Exit Function
            If InStr(s, ".") <> 0 Then Exit Function

            If CLng(s) < 1 Or CLng(s) > maxNum Then Exit Function

            rc = s
        End If

        getRCNo = True
    End Function

    ''' <summary>
    ''' Reads an address like "B5": the letters before the first digit are the column, and the rest
    ''' is the row. A leading "#" makes the column absolute, and a "$" anywhere makes the row
    ''' absolute. Displacements shift only relative parts and are ignored when the result would not
    ''' stay positive. Relative text is measured from the base cell, so "B5" with r=3 and c=4 gives
    ''' rtext "+2" and ctext "-2".
    ''' </summary>
    Private Function CellParseRng(ByVal CellAddr As String, ByVal r As Integer, ByVal c As Integer, ByRef Area As tArea, Optional ByRef errMsg As String = "", Optional ByVal displaceR As Integer = 0, Optional ByVal displaceC As Integer = 0) As Boolean
        On Error GoTo Err

        Dim s As String = CellAddr
        Dim i As Integer
        Dim Len_s As Integer
        Dim s1 As String
        Dim IsAbsR As Boolean = False
        Dim IsAbsC As Boolean = False

        'resolve the cell Address
        If Left$(s, 1) = "#" Then
            IsAbsC = True
            s = Mid$(s, 2)
        End If
        If InStr(s, "$") > 0 Then
            IsAbsR = True
            s = Replace(s, "$", "")
        End If
        Len_s = Len(s)
        If Len_s = 0 Then Exit Function

        Dim strCol As String = ""
        Dim strRow As String = ""
        ' Stops at the first digit. If there is none, strRow stays empty and the check below
        ' rejects the address.
        For i = 1 To Len_s
            s1 = Mid$(s, i, 1)
            If IsNumeric(s1) Then
                strRow = Mid$(s, i)
                Exit For
            End If
            strCol = strCol & s1
        Next

        'resolve the area of rows
        Dim area_r As Integer = 0
        If Trim(strRow) = "" Then Exit Function
        If Not IsNumeric(strRow) Then Exit Function
        If InStr(strRow, ".") <> 0 Then Exit Function
        If CLng(strRow) < 1 Or CLng(strRow) > TryCast(m_oXl.Cells(1, 1), Excel.Range).EntireColumn.Rows.Count Then Exit Function
        area_r = CLng(strRow)
        If area_r > TryCast(m_oXl.Cells(1, 1), Excel.Range).EntireColumn.Rows.Count Then Exit Function

        'resolve the area of columns
        Dim area_c As Integer = ColInterpreter(strCol, errMsg)
        If area_c <= 0 Or area_c > TryCast(m_oXl.Cells(1, 1), Excel.Range).EntireRow.Columns.Count Then Exit Function

        If Not IsAbsC And (displaceC <> 0) And (area_c + displaceC) > 0 Then area_c = area_c + displaceC
        If Not IsAbsR And (displaceR <> 0) And (area_r + displaceR) > 0 Then area_r = area_r + displaceR

        If IsAbsR Then
            Area.rtext = area_r
        Else
            If area_r = r Then
                Area.rtext = "[0]"
            ElseIf area_r < r Then
                Area.rtext = "-" & CStr(r - area_r)
            ElseIf area_r > r Then
                Area.rtext = "+" & CStr(area_r - r)
            End If
        End If

        If IsAbsC Then
            Area.ctext = area_c
        Else
            If area_c = c Then
                Area.ctext = "[0]"
            ElseIf area_c < c Then
                Area.ctext = "-" & CStr(c - area_c)
            ElseIf area_c > c Then
                Area.ctext = "+" & CStr(area_c - c)
            End If
        End If

        Area.r = area_r
        Area.c = area_c

        CellParseRng = True
        Exit Function

Err:
        CellParseRng = False
        errMsg = Err.Description
        Exit Function
    End Function

    ''' <summary>
    ''' Converts column letters to a number in base 26 where A=1, so "AB" gives 1*26+2=28. A blank
    ''' input gives 0, a numeric string is returned as its number, and an error gives -1.
    ''' </summary>
    Private Function ColInterpreter(ByVal ColA As String, Optional ByRef errMsg As String = "") As Integer
        On Error GoTo Err

        Dim s1 As String
        Dim i As Integer
        Dim ColAbs = UCase(Replace(ColA, "$", "")) 'delete the symbol $ ,tranlate to letter Case
        If Trim(ColAbs) = "" Then
            ColInterpreter = 0
            Exit Function
        ElseIf IsNumeric(ColAbs) Then
            'when the formula is in column mode,the user can input list bound integer
            ColInterpreter = CLng(ColAbs)
            Exit Function
        End If

        Dim Len_ColAbs As Integer = Len(ColAbs)
        ' On a 256-column sheet, names longer than two letters are rejected with -1, and a
        ' resource message naming the column is appended to errMsg.
        If Len_ColAbs > 2 And TryCast(m_oXl.Cells(1, 1), Excel.Range).EntireRow.Columns.Count = 256 Then
            ColInterpreter = -1
            errMsg = errMsg & Replace(ResourceExternal.LoadResString("790588"), "{0}", ColAbs)
            Exit Function
        End If

        Dim result As Long = 0
        For i = 1 To Len_ColAbs
            s1 = Mid(ColAbs, i, 1)
            result = result * 26 + (Asc(s1) - Asc("A") + 1)
        Next

        ColInterpreter = result

        Exit Function

Err:
        errMsg = Err.Description
        ColInterpreter = -1
    End Function

    ''' <summary>
    ''' Adds one placeholder element under rcNode for each child of PasNode whose address areaBound
    ''' accepts. The range starts at Area, and each end coordinate is the larger of Area and myArea
    ''' on that axis. Children that areaBound rejects are skipped silently.
    ''' </summary>
    Private Sub fs_insertPc(ByVal PasNode As XmlElement, ByVal rcNode As XmlElement, ByVal r As Integer, ByVal c As Integer, ByRef errMsg As String)
        Dim Area As New tArea
        Dim myArea As New tArea

        On Error GoTo errProc
        ' XmlDocument refuses to append a node created by another document, so moXML is set to
        ' PasNode's document before any elements are created.
        moXML = PasNode.OwnerDocument

        Dim bg_r As Integer
        Dim ed_r As Integer
        Dim bg_c As Integer
        Dim ed_c As Integer

        Dim tpNode As XmlElement
        Dim lvNode As XmlElement
        Dim Pcode As Integer
        Dim ObjAddr_s As String
        Dim PAddr As String
        For Each lvNode In PasNode.ChildNodes
            Pcode = lvNode.GetAttribute(TN_PCOD)
            ObjAddr_s = lvNode.InnerText
            ' Drops the first and last characters of the text. Text shorter than two characters
            ' raises an error, which ends the loop through errProc.
            ObjAddr_s = Mid$(ObjAddr_s, 2, Len(ObjAddr_s) - 2)
            PAddr = lvNode.GetAttribute(TN_PADR)

            If areaBound(ObjAddr_s, r, c, Area, myArea, errMsg, 0, 0) Then
                bg_r = Area.r
                ed_r = IIf(Area.r < myArea.r, myArea.r, Area.r)
                bg_c = Area.c
                ed_c = IIf(Area.c < myArea.c, myArea.c, Area.c)
                tpNode = moXML.CreateElement(TN_PLACEHOLDER1)
                rcNode.AppendChild(tpNode)
                With tpNode
                    .SetAttribute(TN_PLACECODE, CStr(Pcode))
                    .SetAttribute(TN_PLACEBGR, CStr(bg_r))
                    .SetAttribute(TN_PLACEBGC, CStr(bg_c))
                    .SetAttribute(TN_PLACEEDR, CStr(ed_r))
                    .SetAttribute(TN_PLACEEDC, CStr(ed_c))
                    .SetAttribute(TN_PLACEADR, PAddr)
                End With
            End If
        Next

TheEnd:
        tpNode = Nothing
        lvNode = Nothing
        Exit Sub
errProc:
        ' Elements appended before the error stay in rcNode.
        errMsg = errMsg & "insert pc code error:" & Err.Description & ",XML"
        Resume TheEnd
    End Sub

    ''' <summary>
    ''' Replaces moXML's content with the XML string s and returns the "current" attribute of the
    ''' Sheet whose name matches sheetName passed through fs_xPathText. The result is "" when no
    ''' sheet matches, when the attribute is absent, or when loading fails.
    ''' </summary>
    Public Function f_currentSheet(ByVal sheetName As String, ByVal s As String, Optional ByRef errMsg As String = "") As String
        Dim oNode As XmlElement
        f_currentSheet = ""
        On Error GoTo errProc
        moXML.LoadXml(s)

        Dim oRoot As XmlElement = moXML.DocumentElement
        oNode = oRoot.SelectSingleNode("/Workbook/Sheet[@name=" & fs_xPathText(sheetName) & "]")
        If oNode Is Nothing Then GoTo TheEnd

        f_currentSheet = oNode.GetAttribute("current")

TheEnd:
        oNode = Nothing
        oRoot = Nothing
        Exit Function

errProc:
        errMsg = errMsg & vbCrLf & "moxml.loadxml(" & Err.Description & "):"
        Resume TheEnd
    End Function

    ''' <summary>
    ''' Returns True with fldId 0 when oTs is Nothing or no field covers the cell. Otherwise it
    ''' looks in the sheet with that id, at the row element whose i equals r1, for a fld whose
    ''' Sc..Ec range contains c1. It takes fldId from "fi" and tStyle from the row's "tsty".
    ''' </summary>
    Private Function CellInFld(ByVal sheetId As Integer, ByVal r1 As Integer, ByVal c1 As Integer, ByRef fldId As Integer, Optional ByRef tStyle As Integer = 0, Optional ByRef oTs As XmlElement = Nothing, Optional ByRef errNum As Integer = 0, Optional ByRef errMsg As String = "") As Boolean
        Dim tpNode As XmlElement

        CellInFld = True
        fldId = 0
        On Error GoTo errProc
        If oTs Is Nothing Then
        Else
            tpNode = oTs.SelectSingleNode("/Workbook/Sheet[@id=" & sheetId & "]/r[@i=" & r1 & "]/fld[@Sc<=" & c1 & " and @Ec>=" & c1 & "]")
            If tpNode Is Nothing Then GoTo TheEnd
            fldId = CInt(tpNode.GetAttribute("fi"))
            ' If the row has no "tsty" attribute, GetNamedItem yields Nothing and the error path
            ' returns False, even though fldId is already set.
            tStyle = CInt(tpNode.ParentNode.Attributes.GetNamedItem("tsty").Value)
        End If

TheEnd:
        tpNode = Nothing
        Exit Function
errProc:
        CellInFld = False
        errNum = Err.Number
        errMsg = Err.Description
        Resume TheEnd
    End Function

    ''' <summary>
    ''' The low byte of lngColor becomes the red pair and the high byte the blue pair. For example,
    ''' 255 pads to "0000FF" and returns "#FF0000".
    ''' </summary>
    Public Function getHTMLColor(ByVal lngColor As Integer) As String
        'red=ff green=ff blue=ff
        Dim s As String = Hex(lngColor)
        If Len(s) < 6 Then s = New String("0"c, 6 - Len(s)) & s
        getHTMLColor = "#" & Right(s, 2) & Mid(s, 3, 2) & Left(s, 2)
    End Function

    Private Enum Enum_ChartGroupType
        ETCGT_AreaGroups = 1
        ETCGT_BarGroups = 2
        ETCGT_ColumnGroups = 3
        ETCGT_DoughnutGroups = 4
        ETCGT_LineGroups = 5
        ETCGT_PieGroups = 6
    End Enum

End Module
