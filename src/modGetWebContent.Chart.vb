' Builds a lookup table from Excel chart types to the numeric chart codes used by the web output,
' and writes one embedded Excel chart into XML elements. f_GetChart is the entry point. It records
' the chart object's size, position, border and fill colours on the given node, then appends child
' nodes for series, axes and options, then chart-group data, each filled by a helper. Every
' element is created from the shared moXML document, and white colours are left out of the XML.
' webChartType rebuilds the table through initChartType on each call before scanning it, so
' nothing has to initialise the table beforehand.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports ESCore.modGeneral
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports stdole
Partial Module modGetWebContent

    ''' <summary>
    ''' Fills maChartType one column per Excel chart type. Row 0 holds the Excel XlChartType value,
    ''' row 1 the web chart code, and rows 2 and 3 two resource strings. The last entry
    ''' (xlStockVOHLC) lands at column 51, so the array's second dimension must reach index 51. Many
    ''' variants, such as the 3D twins, reuse another entry's code and set no strings.
    ''' </summary>
    Public Sub initChartType()
        Dim i As Integer

        For i = 0 To UBound(maChartType, 1)
            maChartType(1, i) = -1
        Next i

        ' Starting at -1 lets every block below follow the same pattern of incrementing first and
        ' then writing, so the first entry lands at column 0.
        i = -1

        i = i + 1
        maChartType(0, i) = XlChartType.xlColumnClustered
        maChartType(1, i) = 0
        ' The first entry of each web code carries the two resource strings. Its 3D twin below
        ' reuses code 0 and loads none.
        maChartType(2, i) = ResourceExternal.LoadResString(27106)
        maChartType(3, i) = ResourceExternal.LoadResString(27118)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DColumnClustered
        maChartType(1, i) = 0

        i = i + 1
        maChartType(0, i) = XlChartType.xlColumnStacked
        maChartType(1, i) = 1
        maChartType(2, i) = ResourceExternal.LoadResString(27130)
        maChartType(3, i) = ResourceExternal.LoadResString(27142)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DColumnStacked
        maChartType(1, i) = 1

        i = i + 1
        maChartType(0, i) = XlChartType.xlColumnStacked100
        maChartType(1, i) = 2
        maChartType(2, i) = ResourceExternal.LoadResString(27154)
        maChartType(3, i) = ResourceExternal.LoadResString(27166)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DColumnStacked100
        maChartType(1, i) = 2

        i = i + 1
        ' xl3DColumn has no 2D twin here and maps to 0, the clustered-column code.
        maChartType(0, i) = XlChartType.xl3DColumn
        maChartType(1, i) = 0

        i = i + 1
        maChartType(0, i) = XlChartType.xlBarClustered
        maChartType(1, i) = 3
        maChartType(2, i) = ResourceExternal.LoadResString(27178)
        maChartType(3, i) = ResourceExternal.LoadResString(27190)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DBarClustered
        maChartType(1, i) = 3

        i = i + 1
        maChartType(0, i) = XlChartType.xlBarStacked
        maChartType(1, i) = 4
        maChartType(2, i) = ResourceExternal.LoadResString(27202)
        maChartType(3, i) = ResourceExternal.LoadResString(27214)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DBarStacked
        maChartType(1, i) = 4

        i = i + 1
        maChartType(0, i) = XlChartType.xlBarStacked100
        maChartType(1, i) = 5
        maChartType(2, i) = ResourceExternal.LoadResString(27226)
        maChartType(3, i) = ResourceExternal.LoadResString(27238)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DBarStacked100
        maChartType(1, i) = 5

        i = i + 1
        maChartType(0, i) = XlChartType.xlLine
        maChartType(1, i) = 6
        maChartType(2, i) = ResourceExternal.LoadResString(27250)
        maChartType(3, i) = ResourceExternal.LoadResString(27262)

        i = i + 1
        maChartType(0, i) = XlChartType.xlLineMarkers
        maChartType(1, i) = 7
        maChartType(2, i) = ResourceExternal.LoadResString(27274)
        maChartType(3, i) = ResourceExternal.LoadResString(27286)

        i = i + 1
        maChartType(0, i) = XlChartType.xlLineStacked
        maChartType(1, i) = 8
        maChartType(2, i) = ResourceExternal.LoadResString(27298)
        maChartType(3, i) = ResourceExternal.LoadResString(27310)

        i = i + 1
        maChartType(0, i) = XlChartType.xlLineMarkersStacked
        maChartType(1, i) = 9
        maChartType(2, i) = ResourceExternal.LoadResString(27322)
        maChartType(3, i) = ResourceExternal.LoadResString(27334)

        i = i + 1
        maChartType(0, i) = XlChartType.xlLineStacked100
        maChartType(1, i) = 10
        maChartType(2, i) = ResourceExternal.LoadResString(27346)
        maChartType(3, i) = ResourceExternal.LoadResString(27358)

        i = i + 1
        maChartType(0, i) = XlChartType.xlLineMarkersStacked100
        maChartType(1, i) = 11
        maChartType(2, i) = ResourceExternal.LoadResString(27370)
        maChartType(3, i) = ResourceExternal.LoadResString(27382)

        i = i + 1
        ' xl3DLine reuses the line code 6. The four surface types below also map to 6, which is
        ' the same value webChartType falls back to for unknown types.
        maChartType(0, i) = XlChartType.xl3DLine
        maChartType(1, i) = 6

        i = i + 1
        maChartType(0, i) = XlChartType.xlPie
        maChartType(1, i) = 18
        maChartType(2, i) = ResourceExternal.LoadResString(27394)
        maChartType(3, i) = ResourceExternal.LoadResString(27406)

        i = i + 1
        maChartType(0, i) = XlChartType.xlPieExploded
        maChartType(1, i) = 19
        maChartType(2, i) = ResourceExternal.LoadResString(27418)
        maChartType(3, i) = ResourceExternal.LoadResString(27430)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DPie
        maChartType(1, i) = 18

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DPieExploded
        maChartType(1, i) = 19

        i = i + 1
        ' Pie-of-pie and bar-of-pie are both written as a plain pie (18).
        maChartType(0, i) = XlChartType.xlPieOfPie
        maChartType(1, i) = 18

        i = i + 1
        maChartType(0, i) = XlChartType.xlBarOfPie
        maChartType(1, i) = 18

        i = i + 1
        maChartType(0, i) = XlChartType.xlXYScatter
        maChartType(1, i) = 21
        maChartType(2, i) = ResourceExternal.LoadResString(27442)
        maChartType(3, i) = ResourceExternal.LoadResString(27454)

        i = i + 1
        maChartType(0, i) = XlChartType.xlXYScatterSmooth
        maChartType(1, i) = 22
        maChartType(2, i) = ResourceExternal.LoadResString(27466)
        maChartType(3, i) = ResourceExternal.LoadResString(27478)

        i = i + 1
        maChartType(0, i) = XlChartType.xlXYScatterSmoothNoMarkers
        maChartType(1, i) = 23
        maChartType(2, i) = ResourceExternal.LoadResString(27490)
        maChartType(3, i) = ResourceExternal.LoadResString(27502)

        i = i + 1
        maChartType(0, i) = XlChartType.xlXYScatterLines
        maChartType(1, i) = 24
        maChartType(2, i) = ResourceExternal.LoadResString(27514)
        maChartType(3, i) = ResourceExternal.LoadResString(27526)

        i = i + 1
        maChartType(0, i) = XlChartType.xlXYScatterLinesNoMarkers
        maChartType(1, i) = 25
        maChartType(2, i) = ResourceExternal.LoadResString(27538)
        maChartType(3, i) = ResourceExternal.LoadResString(27550)

        i = i + 1
        maChartType(0, i) = XlChartType.xlBubble
        maChartType(1, i) = 27
        maChartType(2, i) = ResourceExternal.LoadResString(27562)
        maChartType(3, i) = ResourceExternal.LoadResString(27574)

        i = i + 1
        maChartType(0, i) = XlChartType.xlBubble3DEffect
        maChartType(1, i) = 27

        i = i + 1
        maChartType(0, i) = XlChartType.xlArea
        maChartType(1, i) = 29
        maChartType(2, i) = ResourceExternal.LoadResString(27586)
        maChartType(3, i) = ResourceExternal.LoadResString(27598)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DArea
        maChartType(1, i) = 29

        i = i + 1
        maChartType(0, i) = XlChartType.xlAreaStacked
        maChartType(1, i) = 30
        maChartType(2, i) = ResourceExternal.LoadResString(27610)
        maChartType(3, i) = ResourceExternal.LoadResString(27622)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DAreaStacked
        maChartType(1, i) = 30

        i = i + 1
        maChartType(0, i) = XlChartType.xlAreaStacked100
        maChartType(1, i) = 31
        maChartType(2, i) = ResourceExternal.LoadResString(27634)
        maChartType(3, i) = ResourceExternal.LoadResString(27646)

        i = i + 1
        maChartType(0, i) = XlChartType.xl3DAreaStacked100
        maChartType(1, i) = 31

        i = i + 1
        maChartType(0, i) = XlChartType.xlDoughnut
        maChartType(1, i) = 32
        maChartType(2, i) = ResourceExternal.LoadResString(27658)
        maChartType(3, i) = ResourceExternal.LoadResString(27670)

        i = i + 1
        maChartType(0, i) = XlChartType.xlDoughnutExploded
        maChartType(1, i) = 33
        maChartType(2, i) = ResourceExternal.LoadResString(27682)
        maChartType(3, i) = ResourceExternal.LoadResString(27694)

        i = i + 1
        maChartType(0, i) = XlChartType.xlRadar
        maChartType(1, i) = 34
        maChartType(2, i) = ResourceExternal.LoadResString(27706)
        maChartType(3, i) = ResourceExternal.LoadResString(27718)

        i = i + 1
        maChartType(0, i) = XlChartType.xlRadarMarkers
        maChartType(1, i) = 35
        maChartType(2, i) = ResourceExternal.LoadResString(27730)
        maChartType(3, i) = ResourceExternal.LoadResString(27742)

        i = i + 1
        ' Filled radar shares code 35 with radar-with-markers but still loads its own strings. It
        ' is the only shared-code entry in the table that does.
        maChartType(0, i) = XlChartType.xlRadarFilled
        maChartType(1, i) = 35
        maChartType(2, i) = ResourceExternal.LoadResString(27754)
        maChartType(3, i) = ResourceExternal.LoadResString(27766)

        i = i + 1
        maChartType(0, i) = XlChartType.xlSurface
        maChartType(1, i) = 6

        i = i + 1
        maChartType(0, i) = XlChartType.xlSurfaceTopView
        maChartType(1, i) = 6

        i = i + 1
        maChartType(0, i) = XlChartType.xlSurfaceWireframe
        maChartType(1, i) = 6

        i = i + 1
        maChartType(0, i) = XlChartType.xlSurfaceTopViewWireframe
        maChartType(1, i) = 6

        i = i + 1
        maChartType(0, i) = XlChartType.xlStockHLC
        maChartType(1, i) = 39
        maChartType(2, i) = ResourceExternal.LoadResString(27778)
        maChartType(3, i) = ResourceExternal.LoadResString(27790)

        i = i + 1
        ' Volume stock types share the code of their non-volume form: VHLC uses the HLC code (39),
        ' and VOHLC below uses the OHLC code (40).
        maChartType(0, i) = XlChartType.xlStockVHLC
        maChartType(1, i) = 39

        i = i + 1
        maChartType(0, i) = XlChartType.xlStockOHLC
        maChartType(1, i) = 40
        maChartType(2, i) = ResourceExternal.LoadResString(27802)
        maChartType(3, i) = ResourceExternal.LoadResString(27814)

        i = i + 1
        maChartType(0, i) = XlChartType.xlStockVOHLC
        maChartType(1, i) = 40
    End Sub

    ''' <summary>
    ''' Maps an Excel chart type number to the web chart code. It scans row 0 of maChartType and
    ''' returns row 1 of the first match. For example, xlBarOfPie is found at column 25 and yields
    ''' 18. The table is rebuilt on each call, so every lookup also reloads all the resource
    ''' strings.
    ''' </summary>
    Private Function webChartType(ByVal xlType As Integer) As Integer
        Dim i As Integer
        Dim iChartType As Integer

        initChartType()
        For i = 0 To UBound(maChartType, 2)
            If CInt(maChartType(0, i)) = xlType Then
                iChartType = maChartType(1, i)
                Exit For
            End If
        Next i

        ' Exit For leaves i on the matching column. Only a scan that finds nothing ends with i one
        ' past the upper bound, and that case selects the fallback code 6.
        If i > UBound(maChartType, 2) Then
            iChartType = 6
        End If
        webChartType = iChartType
    End Function


    ''' <summary>
    ''' Writes one border as a child element of ParentNode. Absent, style-none and automatic borders
    ''' are skipped, so only explicitly styled borders appear in the XML.
    ''' </summary>
    Private Sub f_GetChart_Border2Xml(ByVal thisBorder As Border, ByVal ParentNode As XmlElement)
        Dim oNode As XmlElement
        Dim sHtmlColor As String

        If thisBorder Is Nothing Then Exit Sub
        'no border
        If CInt(thisBorder.LineStyle) = XlLineStyle.xlLineStyleNone Then Exit Sub
        If CInt(thisBorder.LineStyle) = Excel.Constants.xlAutomatic Then Exit Sub

        ' The element is appended before any attribute is set. If a property read fails later, the
        ' node stays in the tree with whichever attributes could be read.
        oNode = moXML.CreateElement(_modeESFullDocument)
        ParentNode.AppendChild(oNode)

        ' Errors raised before this point, such as reading LineStyle, are not handled by this sub.
        ' From here on, a failing property read skips only its own statement.
        On Error Resume Next

        With thisBorder
            oNode.SetAttribute(_linestyle, CInt(.LineStyle).ToString())
            oNode.SetAttribute(_weight, .Weight.ToString())
            sHtmlColor = getHTMLColor(.Color)
            ' White is left out. For any other colour, both the HTML form and the raw Excel colour
            ' value are stored.
            If sHtmlColor <> "#ffffff" Then
                oNode.SetAttribute(_color, sHtmlColor)
                oNode.SetAttribute(_oldcolor, CStr(.Color))
            End If
        End With
    End Sub
    ''' <summary>
    ''' Fills chartNode for one embedded chart. Geometry and frame come first, then the series,
    ''' axes, option and chart-group data in that order. On Error Resume Next covers the whole body,
    ''' so a failing step is skipped and the remaining steps still run. sBk and errMsg are handed on
    ''' to the per-series writer.
    ''' </summary>
    Private Function f_GetChart(ByVal chartObj As ChartObject, ByRef chartNode As XmlElement, _
                                ByVal sBk As String, ByRef errMsg As String) As Boolean
        Dim sHtmlColor As String
        Dim oThisChart As Chart
        Dim oSeriesColl As XmlElement
        Dim oSeries As Series
        Dim iSeriesCount As Integer
        Dim oSeriesNode As XmlElement
        Dim oAxesNode As XmlElement
        Dim oOptionNode As XmlElement
        Dim i As Integer, tmpMaxDataLabelHeight As Integer
        Dim dataLabel As XmlElement
        Dim tmpHeight As Integer

        On Error Resume Next

        oThisChart = chartObj.Chart()
        With chartNode
            .SetAttribute(_width, CStr(chartObj.Width))
            .SetAttribute(_height, CStr(chartObj.Height))
            .SetAttribute(_top, CStr(chartObj.Top))
            .SetAttribute(_left, CStr(chartObj.Left))
            Call f_getChart_Chart2Xml(oThisChart, chartNode)
            Call f_GetChart_Border2Xml(chartObj.Border, chartNode)
            ' Rounded corners are recorded as 1; square corners write no attribute.
            If chartObj.RoundedCorners Then .SetAttribute(_roundCorner, CStr(1))

            ' The fill ForeColor of the chart area and of the plot area is read through the Format
            ' object. A white background writes no attribute.
            sHtmlColor = getHTMLColor(chartObj.Chart.ChartArea.Format.Fill.ForeColor.RGB)
            If sHtmlColor <> "#ffffff" Then .SetAttribute(_areabackcolor, sHtmlColor)
            sHtmlColor = getHTMLColor(chartObj.Chart.PlotArea.Format.Fill.ForeColor.RGB)
            If sHtmlColor <> "#ffffff" Then .SetAttribute(_plotareabackcolor, sHtmlColor)
            '------------------Get Series Info-----------------------
            oSeriesColl = moXML.CreateElement(_series)
            .AppendChild(oSeriesColl)
            iSeriesCount = oThisChart.SeriesCollection.Count
            ' SeriesCollection is 1-based, so the loop runs from 1 to Count. A chart with no
            ' series leaves an empty series node.
            For i = 1 To iSeriesCount
                oSeries = oThisChart.SeriesCollection(i)
                oSeriesNode = moXML.CreateElement(_oneseries)
                oSeriesColl.AppendChild(oSeriesNode)
                f_GetChart_Series2Xml(oSeries, oSeriesNode, sBk, errMsg)

                ')Get the Biggest [datelabel] height
                dataLabel = oSeriesNode.SelectSingleNode(_datalabels)
                If Not dataLabel Is Nothing Then
                    ' Each series' data-label node gives two extents, left minus right and top
                    ' minus bottom, and the largest value across all series is kept. For example,
                    ' left 30, right 12, top 40 and bottom 25 give 18 and 15, so 18 is kept. The
                    ' Double result is rounded into the Integer tmpHeight. A missing or
                    ' non-numeric attribute makes the assignment fail and be skipped, which leaves
                    ' tmpHeight at its previous value.
                    tmpHeight = CDbl(dataLabel.GetAttribute(_left)) - CDbl(dataLabel.GetAttribute(_right))
                    If tmpHeight > tmpMaxDataLabelHeight Then tmpMaxDataLabelHeight = tmpHeight
                    tmpHeight = CDbl(dataLabel.GetAttribute(_top)) - CDbl(dataLabel.GetAttribute(_bottom))
                    If tmpHeight > tmpMaxDataLabelHeight Then tmpMaxDataLabelHeight = tmpHeight
                End If
            Next i
            ' The maximum starts at 0, so charts with no data labels, or with only zero or
            ' negative extents, write no attribute.
            If tmpMaxDataLabelHeight > 0 Then chartNode.SetAttribute(_datalabelheight, CStr(tmpMaxDataLabelHeight))
            '------------------Get Axes Info-------------------------
            oAxesNode = moXML.CreateElement(_axes)
            .AppendChild(oAxesNode)
            ' Only the primary axis group is passed to the axes writer.
            Call f_GetChart_Axes2Xml(oThisChart.Axes(, Excel.XlAxisGroup.xlPrimary), oAxesNode)
            '------------------Get Option Info-----------------------
            oOptionNode = moXML.CreateElement(_Option)
            .AppendChild(oOptionNode)
            Call f_GetChart_GetOption(oThisChart, oOptionNode)

            '------------------Get Chartgroups Info------------------
            Call f_GetChart_ChartGroups2Xml(oThisChart, chartNode)
        End With
    End Function
    ''' <summary>
    ''' Adds a title element only when the chart has a title; otherwise ParentNode is left
    ''' unchanged. The caption goes on the element first, then f_GetChart_TextAreaProp adds the
    ''' text-area properties to the same element.
    ''' </summary>
    Private Sub f_GetChart_Title2Xml(ByVal thisChart As Chart, ByVal ParentNode As XmlElement)
        Dim oTextNode As XmlElement

        If thisChart.HasTitle = False Then Exit Sub

        oTextNode = moXML.CreateElement(_title)
        ParentNode.AppendChild(oTextNode)
        oTextNode.SetAttribute(_caption, thisChart.ChartTitle.Caption)
        Call f_GetChart_TextAreaProp(thisChart.ChartTitle, oTextNode)
    End Sub
End Module
