' Copies the pictures and charts of the workbook active in the Excel instance m_oXl into XML
' elements created by moXML, so both must be set before any of these functions runs. f_GetPics
' walks every sheet's shapes and writes one picture element per embedded or linked picture, giving
' its size, position and anchoring cells. f_GetCharts walks sheets by index and hands each chart
' object, with its new chart element, to f_GetChart. f_GetCharts_getSeries turns one chart series
' into a serie element by parsing the series formula into name, category and value parts. Option
' Strict Off permits the late-bound calls used here, such as XValues(i), and passing numbers to
' SetAttribute.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic
Imports System.math
Imports System.Xml
Partial Module modGetWebContent
	
	''' <summary>
	''' Appends a picture element to picsNode for each msoPicture or msoLinkedPicture shape on every
	''' worksheet, and skips other shape types; positions and sizes are in Excel points.
	''' </summary>
	Private Function f_GetPics(ByRef picsNode As XmlElement, ByVal sBk As String, ByVal sPath As String, ByRef errMsg As String) As Boolean
		
        Dim oPic As XmlElement
        Dim oShape As Microsoft.Office.Interop.Excel.Shape
        Dim oWS As Microsoft.Office.Interop.Excel.Worksheet
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        oWB = m_oXl.ActiveWorkbook
        For Each oWS In oWB.Worksheets
            If oWS.Shapes.Count > 0 Then
                For Each oShape In oWS.Shapes
                    Select Case oShape.Type
                        Case MsoShapeType.msoPicture, MsoShapeType.msoLinkedPicture
                            oPic = moXML.CreateElement("picture")
                            picsNode.AppendChild(oPic)
                            With oShape
                                oPic.SetAttribute("shapeName", .Name)
                                oPic.SetAttribute("locateType", "绝对")
                                oPic.SetAttribute("sheetIndex", oWS.Index)
                                '此为图片名 使用时附加路径，并在.item之前获取，名称会和old一个类型，不想处理。。
                                oPic.SetAttribute("name", .Name)
                                ' SetAttribute replaces an existing value, so locateType ends as
                                ' AbsoluteSize, not the text set three lines above.
                                oPic.SetAttribute("locateType", "AbsoluteSize")
                                oPic.SetAttribute("refCellAdress", "Absolute")
                                oPic.SetAttribute("mapName", oShape.Name & ".jpg")
                                oPic.SetAttribute("height", CStr(.Height))
                                oPic.SetAttribute("width", CStr(.Width))
                                oPic.SetAttribute("posY", CStr(.Top))
                                ' Offset of the picture inside its top-left cell: a Top of 30 with
                                ' the cell starting at 15 gives 15. posX_rel is worked out the
                                ' same way horizontally.
                                oPic.SetAttribute("posY_rel", CStr(.Top - CDbl(.TopLeftCell.Top)))
                                oPic.SetAttribute("posX", CStr(.Left))
                                oPic.SetAttribute("posX_rel", CStr(.Left - CDbl(.TopLeftCell.Left)))
                                ' The anchor is stored as the top-left cell's row and column plus
                                ' the bottom-right cell's row only.
                                oPic.SetAttribute("cell_top", CStr(.TopLeftCell.Row))
                                oPic.SetAttribute("cell_left", CStr(.TopLeftCell.Column))
                                oPic.SetAttribute("cell_bottom", CStr(.BottomRightCell.Row))
                                oPic.SetAttribute("align", "0")
                            End With
                    End Select
                Next
            End If
        Next
        On Error GoTo endF
        f_GetPics = True

        Exit Function
endF:
        f_GetPics = False
    End Function
	
	''' <summary>
	''' Each chart element is appended to chartsNode before f_GetChart fills it, so it stays in the
	''' tree even if filling stops early. On Error Resume Next lets the loop carry on past a failing
	''' sheet or chart, and the function then returns True.
	''' </summary>
	Private Function f_GetCharts(ByRef chartsNode As XmlElement, ByVal sBk As String, ByRef errMsg As String) As Boolean
		
        '得到标签中所有图表
        Dim oChart As Microsoft.Office.Interop.Excel.ChartObject
        Dim oChartNode As XmlElement
        Dim i As Integer
        Dim oWS As Microsoft.Office.Interop.Excel.Worksheet

        Dim lsCount As Integer
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        On Error Resume Next
        lsCount = m_oXl.ActiveWorkbook.Worksheets.Count
        oWB = m_oXl.ActiveWorkbook
        For i = 1 To lsCount
            oWS = oWB.Worksheets.Item(i)
            If oWS.ChartObjects().Count() = 0 Then
            Else
                For Each oChart In oWS.ChartObjects
                    oChartNode = moXML.CreateElement("chart")
                    ' This index is 0-based, while pictures write the 1-based oWS.Index.
                    oChartNode.SetAttribute("sheetIndex", CStr(i - 1))
                    chartsNode.AppendChild(oChartNode)
                    f_GetChart(oChart, oChartNode, sBk, errMsg)
                Next
            End If
        Next
        f_GetCharts = True
    End Function

 
	
	''' <summary>
	''' Adds a serie element to oDS with children sXval (series name), sYval (categories), sZval
	''' (values) and seriesTypeExtend (data-label flags), filled in that order.
	''' </summary>
	Private Sub f_GetCharts_getSeries(ByVal oSeries As Microsoft.Office.Interop.Excel.Series, ByRef oDS As XmlElement, ByVal sBk As String, ByRef errMsg As String)
        Dim i, iUpper As Integer, sParts() As String
        Dim cx As String, cs As String
        Dim oX As XmlElement, oY As XmlElement, oSerie As XmlElement, oS As XmlElement
        On Error GoTo endSE
        oSerie = moXML.CreateElement("serie")
        oDS.AppendChild(oSerie)
        oX = moXML.CreateElement("sXval")
        oSerie.AppendChild(oX)

        Err.Clear()
        ' If reading Formula raises, the three parts are rebuilt from the series name and the
        ' plain addresses of XValues and Values, which carry no sheet prefix.
        On Error Resume Next
        cx = oSeries.Formula
        If Err.Number <> 0 Then
            Err.Clear()
            ReDim sParts(2)
            cx = oSeries.Name
            sParts(0) = cx
            sParts(1) = CType(oSeries.XValues, Excel.Range).Address()
            sParts(2) = CType(oSeries.Values, Excel.Range).Address()
        Else
            ' A series formula reads like =SERIES(name,categories,values,order), so after
            ' splitting on commas sParts(0) holds the name part, sParts(1) the category range and
            ' sParts(2) the value range.
            sParts = Split(cx, ",")
        End If
        ' From here on, any error jumps to getSE, and the serie keeps only the children appended
        ' so far.
        On Error GoTo getSE
        i = InStr(1, sParts(0), "!")
        cx = Mid(sParts(0), i + 1)
        i = InStr(1, cx, "$")
        ' A name part with no "$" is literal text, not a cell reference, and is stored as text
        ' with dataType 1.
        If i = 0 Then
            oX.SetAttribute("dataType", 1)
            oX.InnerText = cx
        Else
            ' For =SERIES(Sheet1!$B$1, cs becomes Sheet1 and cx becomes B$1 once its first "$" is
            ' dropped. Range accepts that mixed reference, and the stored address becomes B1 with
            ' row 1 and column 2.
            cs = Mid(sParts(0), 1, InStr(1, sParts(0), "!") - 1)
            cs = Mid(cs, InStr(cs, "(") + 1)
            cx = Mid(cx, i + 1)
            ' A quote after other text keeps only what follows the quote and drops the closing
            ' quote.
            i = InStr(cs, "'")
            If i > 1 Then
                cs = Mid(cs, i + 1)
                cs = Left(cs, Len(cs) - 1)
            End If
            ' A quoted sheet name such as 'My Sheet' loses both quotes.
            If cs.StartsWith("'") Then cs = cs.Substring(1, cs.Length - 2)
            Dim sSheetIndex As String = f_currentSheet(cs, sBk, "")
            ' An unresolved sheet adds a resource message, with #1# replaced by the quoted sheet
            ' name, to errMsg and skips the rest of the series.
            If sSheetIndex = "" Then
                errMsg &= vbCrLf & Replace(ResourceExternal.LoadResString("19009"), "#1#", "'" & cs & "'")
                GoTo getSE
            End If
            oX.SetAttribute("dataType", 0)
            oX.SetAttribute("sheet", sSheetIndex)
            ' sSheetIndex is read as a worksheet index here, so f_currentSheet must return a number.
            Dim oWS As Microsoft.Office.Interop.Excel.Worksheet = m_oXl.ActiveWorkbook.Worksheets.Item(CInt(sSheetIndex))
            Dim oRng As Microsoft.Office.Interop.Excel.Range

            oRng = oWS.Range(cx)
            cx = Replace(cx, "$", "")
            oX.SetAttribute("refRngAddress", cx)
            oX.SetAttribute("refCellRow", oRng.Row.ToString)
            oX.SetAttribute("refCellCol", oRng.Column.ToString)

        End If
        oY = moXML.CreateElement("sYval")
        oSerie.AppendChild(oY)


        cx = sParts(1)
        cs = ""
        ' A category part with no sheet, such as an empty one in =SERIES(,,Sheet1!$B$2:$B$5,1),
        ' falls back to the values held in the series.
        If InStr(1, cx, "!") > 0 Then
            i = InStr(1, cx, "!")
            cs = Mid(cx, 1, i - 1)
            cx = Mid(cx, i + 1)
            i = InStr(cs, "'")
            If i > 1 Then
                cs = Mid(cs, i + 1)
                cs = Left(cs, Len(cs) - 1)
            End If
            If cs.StartsWith("'") Then cs = cs.Substring(1, cs.Length - 2)
            f_GetChart_appendItem(oY, cs, cx, sBk, errMsg)
        ElseIf LCase(TypeName(oSeries.XValues)) = "variant()" Then
            ' Excel returns XValues as a 1-based array, so the loop runs from 1 to UBound.
            ' Categories Q1, Q2 and Q3 are stored as "Q1,Q2,Q3".
            iUpper = UBound(oSeries.XValues) ' 得到值 以数组形式存在
            For i = 1 To iUpper
                If cs.Length = 0 Then
                    cs = oSeries.XValues(i)
                Else
                    cs &= "," & oSeries.XValues(i)
                End If
            Next
            oY.SetAttribute("arrayData", cs)
        End If
        Dim oDSets As XmlElement
        oDSets = moXML.CreateElement("sZval")
        oSerie.AppendChild(oDSets)
        ' Up to two "!" prefixes are cut from cx, and cs is the text before cx minus the
        ' separating "!". Sheet1!$B$2:$B$5 gives cs Sheet1 and cx $B$2:$B$5. The third InStr then
        ' finds no "!", so Mid leaves cx whole.
        cx = sParts(2)
        i = InStr(1, cx, "!")
        If i > 0 Then cx = Mid(cx, i + 1)
        i = InStr(1, cx, "!")
        If i > 0 Then cx = Mid(cx, i + 1)
        i = InStr(1, cx, "!")
        cs = Left(sParts(2), Len(sParts(2)) - Len(cx) - 1)
        cx = Mid(cx, i + 1)
        i = InStr(cs, "'")
        If i > 1 Then
            cs = Mid(cs, i + 1)
            cs = Left(cs, Len(cs) - 1)
        End If
        If cs.StartsWith("'") Then cs = cs.Substring(1, cs.Length - 2)
        f_GetChart_appendItem(oDSets, cs, cx, sBk, errMsg)

        oS = moXML.CreateElement("seriesTypeExtend")
        oSerie.AppendChild(oS)
        ' Data-label flags are written as 1 or 0, and the detailed flags are written only when the
        ' series has labels.
        oS.SetAttribute("dataLabelVisible", IIf(oSeries.HasDataLabels, 1, 0))
        If oSeries.HasDataLabels Then
            oS.SetAttribute("dataLabelValueVisible", IIf(oSeries.DataLabels().Value, 1, 0))
            oS.SetAttribute("dataLabelCategoryVisible", IIf(oSeries.DataLabels().Category, 1, 0))
            oS.SetAttribute("dataLabelSeriesVisible", IIf(oSeries.DataLabels().Series, 1, 0))
            oS.SetAttribute("dataLabelShowPercentVisible", IIf(oSeries.DataLabels().ShowPercentage, 1, 0))
        End If
' The normal end and the error exit both drop the element references here; whatever was appended
' to oDS stays in the tree.
getSE:
        oSerie = Nothing
        oY = Nothing
        oDSets = Nothing
        oX = Nothing
        Exit Sub
' Errors raised while creating the serie or sXval elements end the sub here, without the cleanup
' above.
endSE:
	End Sub
End Module
