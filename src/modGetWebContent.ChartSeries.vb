' Turns the series of an Excel chart into XML elements for web output, and also provides font and
' cell-address helpers. f_GetChart_Series2Xml drives the work. It gets the caption, category and
' values references from the series formula, or from the series' own Name, XValues and Values when
' no formula can be read. It then passes each piece to its writer. Range text is broken down by
' rngBound and CellInterpreter into row and column numbers. Most routines run under On Error
' Resume Next, so a failing COM property read skips that step and leaves earlier output in place.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module modGetWebContent
    ''' <summary>
    ''' Font size treated as the default; f_GetFont leaves the size empty when a font matches it.
    ''' </summary>
    Const cstAttFontSize As Int32 = 10

    ''' <summary>
    ''' Fills the ByRef outputs from an Excel font. Values equal to the default size or default
    ''' colour come back as empty strings, so only differences from the defaults get emitted.
    ''' sFontStyle is only appended to unless the font is bold, in which case it is replaced first.
    ''' Each property read is skipped on error.
    ''' </summary>
    Private Sub f_GetFont(ByVal oFont As Excel.Font, ByRef sFontName As String, ByRef sFontSize As String, ByRef sForeColor As String, _
        ByRef sFontStyle As String, ByRef lForeColor_RGB As Int32)
        On Error Resume Next
        Dim iFontSize As Integer

        If Not IsDBNull(oFont.Name) Then
            sFontName = oFont.Name.ToString
        End If
        If Not IsDBNull(oFont.Size) Then
            ' The size is stored as an Integer before being formatted, so the string holds a whole
            ' number and can be compared with the default text below.
            iFontSize = oFont.Size
            sFontSize = iFontSize & clsContent.cstcPt
        End If
        If sFontSize = cstAttFontSize & clsContent.cstcPt Then sFontSize = ""
        If Not IsDBNull(oFont.Color) Then
            sForeColor = getHTMLColor(oFont.Color)
            lForeColor_RGB = oFont.Color
        End If
        If sForeColor = clsContent.cstcDefaultForeColor Then sForeColor = ""

        If Not IsDBNull(oFont.Bold) Then
            If oFont.Bold Then
                sFontStyle = clsContent.cstcBold
            End If
        End If
        If Not IsDBNull(oFont.Italic) Then
            If oFont.Italic Then
                sFontStyle = sFontStyle & ";font-style:" & clsContent.cstcItalic
            End If
        End If
        If Not IsDBNull(oFont.Underline) Then
            ' Only single underline is carried over; double and other underline styles add
            ' nothing.
            If oFont.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle Then
                sFontStyle = sFontStyle & ";text-decoration:" & clsContent.cstcUnderLine
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one series under seriesNode. arr(0), arr(1) and arr(2) carry the caption, category
    ''' and values parts of the reference, in that order. A failed caption lookup stops the routine
    ''' before the category, values, data labels and border are written.
    ''' </summary>
    Private Sub f_GetChart_Series2Xml(ByVal thisSeries As Excel.Series, _
                    ByVal seriesNode As Xml.XmlElement, _
                    ByVal sBk As String, ByRef errMsg As String)
        Dim sFormula As String
        Dim arr() As String
        Err.Clear()
        Dim borderNode As Xml.XmlElement
        Dim captionNode As Xml.XmlElement
        Dim catagoryNode As Xml.XmlElement
        Dim valuesNode As Xml.XmlElement
        Dim thisBorder As Excel.Border
        Dim thisRange As Excel.Range

        On Error Resume Next
        f_GetChart_SeriesProp2Xml(thisSeries, seriesNode)
        Err.Clear()
        ' Reading Formula can raise; the error is checked right away to pick the fallback path.
        sFormula = thisSeries.Formula
        If Err.Number <> 0 Then
            Err.Clear()
            ReDim arr(2)
            sFormula = thisSeries.Name
            arr(0) = sFormula
            ' When XValues is not a range, this assignment fails silently and arr(1) stays empty.
            ' That sends f_GetChart_Catagory2Xml to its literal-array branch.
            thisRange = thisSeries.XValues
            arr(1) = thisRange.Address
            thisRange = thisSeries.Values
            arr(2) = thisRange.Address
        Else
            seriesNode.SetAttribute(clsContent.cstcAttChartSeriesFormula, sFormula)
            ' A plain =SERIES(name,cats,vals,order) splits into four parts, so UBound is 3. Only
            ' more than five parts, as with multi-area references, calls for the reparse.
            arr = Split(sFormula, ",")
            If UBound(arr) > 4 Then
                f_GetChart_ParseSeriesFormula(sFormula, arr)
            End If
        End If

        captionNode = moXml.CreateElement(clsContent.cstcSeriesCaption)
        seriesNode.AppendChild(captionNode)
        If Not f_GetChart_SeriesCaption2Xml(arr(0), captionNode, sBk, errMsg) Then
            GoTo lblExit
        End If

        catagoryNode = moXML.CreateElement(clsContent.cstcSeriesCategory)
        seriesNode.AppendChild(catagoryNode)
        f_GetChart_Catagory2Xml(thisSeries, arr(1), catagoryNode, sBk, errMsg)

        valuesNode = moXML.CreateElement(clsContent.cstcSeriesValues)
        seriesNode.AppendChild(valuesNode)
        f_GetChart_Values2Xml(arr(2), valuesNode, sBk, errMsg)

        f_GetChart_DataLabels2Xml(thisSeries, seriesNode)

        thisBorder = thisSeries.Border
        If Not thisBorder Is Nothing Then f_GetChart_Border2Xml(thisBorder, seriesNode)

lblExit:
        borderNode = Nothing
        catagoryNode = Nothing
        valuesNode = Nothing
        captionNode = Nothing
    End Sub
    ''' <summary>
    ''' Always writes the data-labels element with a 1/0 has-labels flag; the detail attributes come
    ''' only when labels exist. This method has no error handler, so a failing property read ends it
    ''' and leaves the later attributes unwritten.
    ''' </summary>
    Private Sub f_GetChart_DataLabels2Xml(ByVal thisSeries As Excel.Series, ByVal seriesNode As Xml.XmlElement)
        Dim thisDataLabels As Excel.DataLabels

        Dim DataLabelsNode As Xml.XmlElement
        DataLabelsNode = moXML.CreateElement(clsContent.cstcSeriesDataLabels)
        seriesNode.AppendChild(DataLabelsNode)
        DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsHas_Data_Labels, IIf(thisSeries.HasDataLabels, 1, 0))

        If Not thisSeries.HasDataLabels Then Exit Sub
        thisDataLabels = thisSeries.DataLabels
        With thisDataLabels
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsNumberFormat, .NumberFormat)
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsNumberFormatLinked, IIf(.NumberFormatLinked, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsNumberFormatLocal, .NumberFormatLocal)
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsOrientation, .Orientation)
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsPosition, .Position)
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsShow_Bubble_Sizes, IIf(.ShowBubbleSize, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsShow_Category_Name, IIf(.ShowCategoryName, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsShow_Legend_Key, IIf(.ShowLegendKey, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsShow_Percentage, IIf(.ShowPercentage, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsShow_Series_Name, IIf(.ShowSeriesName, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsShow_Value, IIf(.ShowValue, 1, 0))
            DataLabelsNode.SetAttribute(clsContent.cstcAttDataLabelsSeparator, .Separator)
        End With
        f_GetChart_TextAreaProp(thisDataLabels, DataLabelsNode)

    End Sub

    ''' <summary>
    ''' Keeps the plain comma split in arr, then reworks arr(1) and arr(2) from the text between the
    ''' first "(" and the last comma. For "=SERIES('Q'!A1,B2,C3,D4,E5,1)", sArgs is
    ''' "'Q'!A1,B2,C3,D4,E5". arr(1) becomes "Q" and arr(2) becomes "A1,B2,C3,D4,E5", and the values
    ''' writer later splits that on commas.
    ''' </summary>
    Private Sub f_GetChart_ParseSeriesFormula(ByVal formula As String, ByRef arr() As String)
        arr = Split(formula, ",")

        Dim lPos As Int32
        Dim sArgs As String
        lPos = InStr(formula, "(")
        Dim lPos1 As Int32
        lPos1 = InStrRev(formula, ",")
        sArgs = Mid(formula, lPos + 1, lPos1 - lPos - 1)

        If Left(sArgs, 1) = "'" Then
            lPos = InStr(sArgs, "'!")
            arr(1) = Mid(sArgs, 2, lPos - 2)
            ' Moves lPos from the closing quote onto the "!", so that both branches point at the
            ' separator.
            lPos = lPos + 1
        Else
            ' With no "!", lPos is 0 and the whole of sArgs is kept below.
            lPos = InStr(sArgs, "!")
        End If
        ' A "!" that sits just before the last character leaves nothing to take, so the values
        ' part is cleared.
        If lPos + 1 = Len(sArgs) Then
            arr(2) = ""
            GoTo lblExit
        End If
        sArgs = Mid(sArgs, lPos + 1)
        If Left(sArgs, 1) = "'" Then
            arr(2) = Mid(sArgs, 2, Len(sArgs) - 2)
        Else
            arr(2) = sArgs
        End If
lblExit:

    End Sub

    ''' <summary>
    ''' Returns False only when the named sheet cannot be resolved, and then adds a message to
    ''' errMsg. Text without a comma is stored as a literal caption (Hasquote=1), with one pair of
    ''' outer parentheses removed. For example, "(abc)" is stored as "abc". Text with a comma is
    ''' read as sheet,cell and stored as a cell reference (Hasquote=0).
    ''' </summary>
    Private Function f_GetChart_SeriesCaption2Xml( _
         ByVal captionInFormula As String, _
         ByVal captionNode As Xml.XmlElement, _
         ByVal bkXml As String, _
         ByRef errMsg As String) As Boolean
        Dim lPos As Int32
        Dim ret As Boolean = False
        Dim tStr As String = ""
        Dim sCaption As String = ""
        Dim r1 As Int32, c1 As Int32, r2 As Int32, c2 As Int32
        Dim shtName As String
        On Error Resume Next
        ' Drops everything up to the first "!"; when there is none, lPos is 0 and the whole string
        ' is kept.
        lPos = InStr(1, captionInFormula, "!")
        sCaption = Mid(captionInFormula, lPos + 1)

        lPos = InStr(1, sCaption, ",")
        If lPos = 0 Then
            captionNode.SetAttribute(clsContent.cstcAttSeriesCaptionHasquote, 1)
            If sCaption <> "" Then
                If Left(sCaption, 1) = "(" And Right(sCaption, 1) = ")" And Len(sCaption) > 2 Then
                    sCaption = Mid(sCaption, 2, Len(sCaption) - 2)
                End If
            End If
            captionNode.InnerText = sCaption
        Else
            Dim leftStr As String = Mid(sCaption, 1, lPos - 1)
            Dim rightStr As String = Mid(sCaption, lPos + 1)
            lPos = InStr(leftStr, "!")
            If lPos > 1 Then
                leftStr = Mid(leftStr, lPos + 1)
                ' Removes the last character, which is expected to be the closing quote of a
                ' quoted sheet name.
                leftStr = Left(leftStr, Len(leftStr) - 1)
            End If
            If leftStr.StartsWith("'") Then
                leftStr = leftStr.Substring(1, leftStr.Length - 2)
            End If
            ' The sheet is looked up in bkXml; an empty result means the sheet is unknown, and the
            ' caller then skips the rest of the series.
            shtName = f_currentSheet(leftStr, bkXml, "")
            If shtName = "" Then
                errMsg = errMsg & clsContent.cstcColon & Replace(ResourceExternal.LoadResString(MSG_CHART_SERIES_VALUES_SHEET_NOT_FOUND), clsConstant.cstrValue, leftStr) & clsContent.cstcEOL
                GoTo lblExit
            Else
                captionNode.SetAttribute(clsContent.cstcAttSeriesCaptionHasquote, 0)
                captionNode.SetAttribute(clsContent.cstcAttSeriesCaptionString, shtName)
            End If
            rightStr = Replace(rightStr, clsConstant.cstrcSpace, "")
            captionNode.SetAttribute(clsContent.cstcAttSeriesFirstRow, rightStr)

            ' Only the top-left corner is recorded. For "$B$1", r1 is 1 and c1 comes from the
            ' column letters.
            rngBound(rightStr, r1, c1, r2, c2, tStr) 'tStr must be ""
            captionNode.SetAttribute(clsContent.cstcAttSeriesCaptionXMinCell, r1)
            captionNode.SetAttribute(clsContent.cstcAttSeriesCaptionXMaxCell, c1)
        End If

        ret = True
lblExit:
        Return ret
    End Function

    'rng: Address(1,1)
    Private Function rngBound(ByVal rng As String, ByRef r1 As Int32, ByRef c1 As Int32, ByRef r2 As Int32, ByRef c2 As Int32, Optional ByRef errMsg As String = "") As Boolean
        On Error GoTo lblError
        Dim sCell2 As String
        Dim sCell1 As String
        Dim lPos As Int64
        Dim ret As Boolean = False
        lPos = InStr(rng, clsConstant.cstrcColon)
        If lPos = 0 Then
            sCell1 = rng
            sCell2 = sCell1
        Else
            sCell1 = Mid(rng, 1, lPos - 1)
            sCell2 = Mid(rng, lPos + 1)
        End If


        If Not CellInterpreter(sCell1, r1, c1, errMsg) Then
            GoTo lblExit
        End If
        If Not CellInterpreter(sCell2, r2, c2, errMsg) Then
            GoTo lblExit
        End If

        Dim lTem As Int64
        If r1 > r2 Then
            lTem = r1
            r1 = r2
            r2 = lTem
        End If
        If c1 > c2 Then
            lTem = c1
            c1 = c2
            c2 = lTem
        End If
        ret = True
lblExit:
        Return ret
lblError:
        errMsg = Err.Description
        ret = False
        GoTo lblExit
    End Function
    ''' <summary>
    ''' Strips "$", takes the characters before the first digit as the column name and the rest as
    ''' the row. For example, "$AB$12" gives colName "AB" and rn=12. "A1B" fails because "1B" is not
    ''' numeric. Each Err.Raise jumps to lblError, which replaces errMsg with the description and
    ''' returns False.
    ''' </summary>
    Public Function CellInterpreter(ByVal CellAddr As String, ByRef rn As Int32, ByRef cn As Int32, Optional ByRef errMsg As String = "") As Boolean
        On Error GoTo lblError

        Dim sChar As String
        Dim ret As Boolean = False
        Dim i, L As Int32
        Dim sAddr As String = Replace(CellAddr, clsConstant.cstrcDollar, "")
        L = Len(sAddr)
        If L = 0 Then
            errMsg = errMsg & Replace(ResourceExternal.LoadResString(MSG_INVALID_CELL_ADDRESS), clsConstant.cstrValue, CellAddr)
            GoTo lblExit
        End If
        Dim colName As String = ""
        Dim rowName As String = ""

        For i = 1 To L
            sChar = Mid(sAddr, i, 1)
            If IsNumeric(sChar) Then
                rowName = Mid(sAddr, i)
                Exit For
            Else
                colName = colName & sChar
            End If
        Next i
        ' rn is reset so that a rejected address never leaves an earlier row number behind.
        rn = 0
        If Trim(rowName) = "" Then
            ret = False
            Err.Raise(-1, , MSG_INVALID_ROW_NAME)
            GoTo lblExit
        End If
        If Not IsNumeric(rowName) Then
            ret = False
            Err.Raise(-1, , MSG_Row_Number_Not_in_0_1_8)
            GoTo lblExit
        End If
        If InStr(rowName, ":") <> 0 Then
            ret = False
            Err.Raise(-1, , MSG_Row_Number_Not_in_0_1_8)
            GoTo lblExit
        End If
        ' The upper bound is the row count of an entire worksheet column, so row numbers past the
        ' last sheet row are rejected.
        If CLng(rowName) < 1 OrElse CLng(rowName) > m_oXL.Cells(1, 1).EntireColumn.Rows.Count Then
            ret = False
            Err.Raise(-1, , Replace(MSG_Row_Number_Not_valid, _
                clsConstant.cstrValue, cstrAllows & m_oXL.Cells(1, 1).EntireColumn.Rows.Count))
            GoTo lblExit
        End If
        rn = CLng(rowName)

        cn = ColInterpreter(colName, errMsg)
        If cn <= 0 Then
            ret = False
            ' Raises only when ColInterpreter gave no reason of its own, so that its message is
            ' kept.
            If errMsg = "" Then
                Err.Raise(-1, , MSG_INVALID_COL_NAME)
            End If
        Else
            Return True
        End If

lblExit:

        Return ret
lblError:
        errMsg = Err.Description
        Return False
    End Function

    ''' <summary>
    ''' With a reference string, each comma-separated part is written as a range. With no reference
    ''' and XValues holding a literal array, the items are joined into one data attribute. If
    ''' neither applies, the node stays empty.
    ''' </summary>
    Private Sub f_GetChart_Catagory2Xml(ByVal thisSeries As Excel.Series, ByVal catagoryInFormula As String, ByVal catagoryNode As Xml.XmlElement, ByVal bkXml As String, ByRef errMsg As String)
        Dim myStr As String
        Dim tStr As String = ""
        Dim arrCat() As String

        On Error Resume Next
        Dim lc As Integer
        Dim i As Integer
        tStr = catagoryInFormula

        If tStr <> "" Then
            If InStr(tStr, ",") > 0 Then
                arrCat = Split(tStr, ",")
            Else
                ReDim arrCat(0)
                arrCat(0) = tStr
            End If
            lc = UBound(arrCat)
            For i = 0 To lc
                f_GetChart_rng2Xml(arrCat(i), catagoryNode, bkXml, errMsg)
            Next i

        ElseIf LCase(TypeName(thisSeries.XValues)) = "object()" Then
            myStr = ""
            lc = UBound(thisSeries.XValues)
            ' Starts at 1 because the array comes back from Excel with its lower bound at 1. While
            ' myStr is still empty, the next item is added with no separator, so leading empty
            ' items disappear.
            For i = 1 To lc
                If myStr.Length = 0 Then
                    myStr = thisSeries.XValues(i)
                Else
                    myStr = myStr & clsConstant.cstrcComma & thisSeries.XValues(i)
                End If
            Next i
            catagoryNode.SetAttribute(clsContent.cstcAttChartSeriesCategoryData, myStr)
        End If
    End Sub

    ''' <summary>
    ''' Same splitting as the category reference, but an empty reference writes nothing and
    ''' valuesNode stays empty.
    ''' </summary>
    Private Sub f_GetChart_Values2Xml(ByVal valuesInFormula As String, ByVal valuesNode As Xml.XmlElement, ByVal bkXml As String, ByRef errMsg As String)
        Dim tStr As String = ""
        Dim arrValue() As String

        On Error Resume Next
        Dim lc As Integer
        Dim i As Integer
        tStr = valuesInFormula
        If tStr = "" Then
            Exit Sub
        End If
        If InStr(tStr, ",") > 0 Then
            arrValue = Split(tStr, ",")
        Else
            ReDim arrValue(0)
            arrValue(0) = tStr
        End If
        lc = UBound(arrValue)
        For i = 0 To lc
            f_GetChart_rng2Xml(arrValue(i), valuesNode, bkXml, errMsg)
        Next i

    End Sub
End Module
