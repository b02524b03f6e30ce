' Stand-in for Excel (Microsoft.Office.Interop.Excel): no interop package is available, so this
' small in-memory model takes the host's place. It is not the real product.
' Embedded charts: plain stored settings with Excel's defaults; series read their cells.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Public Class ChartObjects
        Inherits ReadOnlyCollection(Of ChartObject)
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            MyBase.New(sheet.ShapeList.OfType(Of ChartObject).ToList())
            Me.sheet = sheet
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As ChartObject
            Get
                Return Pick(Me, Index, Function(c) c.Name)
            End Get
        End Property

        ''' <summary>An empty chart; it is one of the sheet's Shapes too (type msoChart).</summary>
        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Dim co As New ChartObject(sheet) With {.Left = CSng(Left), .Top = CSng(Top), .Width = CSng(Width), .Height = CSng(Height)}
            Return DirectCast(sheet.AddShape(co, "Chart"), ChartObject)
        End Function
    End Class

    Public Class ChartObject
        Inherits Shape
        Public ReadOnly Property Chart As Chart
        Public ReadOnly Property Border As New Border(New PropBag())
        Public Property RoundedCorners As Boolean

        Friend Sub New(sheet As Worksheet)
            MyBase.New(sheet, MsoShapeType.msoChart)
            Chart = New Chart(sheet)
            Border.LineStyle = XlLineStyle.xlContinuous
            Border.Color = &HD9D9D9
        End Sub
    End Class

    Public Class ChartFormat
        Public ReadOnly Property Fill As New FillFormat
    End Class

    Public Class ChartArea
        Public ReadOnly Property Format As New ChartFormat
    End Class

    Public Class PlotArea
        Public ReadOnly Property Format As New ChartFormat
    End Class

    ''' <summary>A chart element with text: its Font, Interior and Border.</summary>
    Public Class ChartText
        Public ReadOnly Property Font As New Font(New PropBag())
        Public ReadOnly Property Interior As New Interior(New PropBag())
        Public ReadOnly Property Border As New Border(New PropBag())

        Friend Sub New(fontSize As Double)
            Font.DefSize = fontSize
        End Sub
    End Class

    Public Class ChartTitle
        Inherits ChartText
        Public Property Caption As String = "Chart Title"

        Friend Sub New()
            MyBase.New(14)
        End Sub
    End Class

    Public Class Legend
        Inherits ChartText
        Public Property Position As XlLegendPosition = XlLegendPosition.xlLegendPositionBottom

        Friend Sub New()
            MyBase.New(9)
        End Sub
    End Class

    Public Class DataLabels
        Inherits ChartText
        Public Property NumberFormat As String = "General"
        Public Property NumberFormatLinked As Boolean = True
        Public Property NumberFormatLocal As String = "General"
        Public Property Orientation As Object = XlOrientation.xlHorizontal
        Public Property Position As Integer = 2
        Public Property Separator As Object = ","
        Public Property ShowBubbleSize As Boolean
        Public Property ShowCategoryName As Boolean
        Public Property ShowLegendKey As Boolean
        Public Property ShowPercentage As Boolean
        Public Property ShowSeriesName As Boolean
        Public Property ShowValue As Boolean = True

        Friend Sub New()
            MyBase.New(9)
        End Sub

        ' Value, Category and Series are the same settings as ShowValue, ShowCategoryName and ShowSeriesName.
        Public Property Value As Boolean
            Get
                Return ShowValue
            End Get
            Set(value As Boolean)
                ShowValue = value
            End Set
        End Property

        Public Property Category As Boolean
            Get
                Return ShowCategoryName
            End Get
            Set(value As Boolean)
                ShowCategoryName = value
            End Set
        End Property

        Public Property Series As Boolean
            Get
                Return ShowSeriesName
            End Get
            Set(value As Boolean)
                ShowSeriesName = value
            End Set
        End Property
    End Class

    Public Class Chart
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly SeriesList As New List(Of Series)
        Private ReadOnly axisTable As New Dictionary(Of Integer, Axis)
        Private ReadOnly groupTable As New Dictionary(Of String, ChartGroup)
        Private _type As XlChartType = XlChartType.xlColumnClustered

        Public Property HasTitle As Boolean
        Public ReadOnly Property ChartTitle As New ChartTitle
        Public Property HasLegend As Boolean = True
        Public ReadOnly Property Legend As New Legend
        Public Property HasDataTable As Boolean
        Public Property DepthPercent As Integer = 100
        Public Property DisplayBlanksAs As Integer = 1
        Public Property Elevation As Integer = 15
        Public Property GapDepth As Integer = 150
        Public Property Rotation As Integer = 20
        Public ReadOnly Property ChartArea As New ChartArea
        Public ReadOnly Property PlotArea As New PlotArea

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        ''' <summary>Setting it sets every series' type too.</summary>
        Public Property ChartType As XlChartType
            Get
                Return _type
            End Get
            Set(value As XlChartType)
                _type = value
                SeriesList.ForEach(Sub(s) s.OwnType = Nothing)
            End Set
        End Property

        ''' <summary>The collection, or with Index one series.</summary>
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
            Dim all As New SeriesCollection(Me)
            Return If(Given(Index), all.Item(Index), all)
        End Function

        ''' <summary>
        ''' One series per column (or per row with PlotBy xlRows; by default rows when there are more columns
        ''' than rows). A first row holding text gives the names, a first column holding text the categories.
        ''' </summary>
        Public Sub SetSourceData(Source As Range, Optional PlotBy As Object = Nothing)
            SeriesList.Clear()
            Dim rg = Source.Cells
            Dim byRows = If(Given(PlotBy), CInt(PlotBy) = XlRowCol.xlRows, rg.NC > rg.NR)
            Dim lines = If(byRows, rg.NR, rg.NC), points = If(byRows, rg.NC, rg.NR)
            Dim span = Function(line As Integer, p1 As Integer, p2 As Integer) If(byRows, New Range(rg.Sheet, rg.R + line - 1, rg.C + p1 - 1, 1, p2 - p1 + 1),
                                                                                          New Range(rg.Sheet, rg.R + p1 - 1, rg.C + line - 1, p2 - p1 + 1, 1))
            Dim isText = Function(line As Integer, p As Integer) TypeOf span(line, p, p).Value Is String
            Dim names = points > 1 AndAlso Enumerable.Range(If(lines > 1, 2, 1), If(lines > 1, lines - 1, 1)).Any(Function(l) isText(l, 1))
            Dim first = If(names, 2, 1)
            Dim cats = lines > 1 AndAlso (Enumerable.Range(first, points - first + 1).Any(Function(p) isText(1, p)) OrElse (names AndAlso span(1, 1, 1).Value Is Nothing))
            For line = If(cats, 2, 1) To lines
                Dim s As New Series(Me) With {.ValRef = span(line, first, points)}
                If names Then s.NameRef = span(line, 1, 1)
                If cats Then s.XRef = span(1, first, points)
                SeriesList.Add(s)
            Next
        End Sub

        ''' <summary>The axes, or with Type one axis (an error when the chart has no such axis).</summary>
        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Object
            Dim all As New Axes(Me)
            Return If(Given(Type), all.Item(CType(CInt(Type), XlAxisType), AxisGroup), all)
        End Function

        ''' <summary>Pie and doughnut charts have no axes; only 3-D charts with depth a series axis; a secondary value axis once a series uses it.</summary>
        Friend Function GetAxis(type As XlAxisType, group As XlAxisGroup) As Axis
            Dim fam = Family(_type)
            If fam = "Pie" OrElse fam = "Pie3D" OrElse fam = "Doughnut" Then Return Nothing
            If group = XlAxisGroup.xlSecondary AndAlso (type <> XlAxisType.xlValue OrElse Not SeriesList.Exists(Function(s) s.AxisGroup = XlAxisGroup.xlSecondary)) Then Return Nothing
            If type = XlAxisType.xlSeriesAxis AndAlso Not {XlChartType.xl3DColumn, XlChartType.xl3DLine, XlChartType.xl3DArea, XlChartType.xlSurface,
                    XlChartType.xlSurfaceWireframe, XlChartType.xlSurfaceTopView, XlChartType.xlSurfaceTopViewWireframe}.Contains(_type) Then Return Nothing
            Dim key = type * 10 + group
            If Not axisTable.ContainsKey(key) Then axisTable(key) = New Axis(type, group)
            Return axisTable(key)
        End Function

        Friend Shared Function Family(t As XlChartType) As String
            Select Case t
                Case XlChartType.xlArea, XlChartType.xlAreaStacked, XlChartType.xlAreaStacked100 : Return "Area"
                Case XlChartType.xlBarClustered, XlChartType.xlBarStacked, XlChartType.xlBarStacked100 : Return "Bar"
                Case XlChartType.xlColumnClustered, XlChartType.xlColumnStacked, XlChartType.xlColumnStacked100 : Return "Column"
                Case XlChartType.xlDoughnut, XlChartType.xlDoughnutExploded : Return "Doughnut"
                Case XlChartType.xlLine, XlChartType.xlLineMarkers, XlChartType.xlLineStacked, XlChartType.xlLineStacked100,
                     XlChartType.xlLineMarkersStacked, XlChartType.xlLineMarkersStacked100 : Return "Line"
                Case XlChartType.xlPie, XlChartType.xlPieExploded, XlChartType.xlPieOfPie, XlChartType.xlBarOfPie : Return "Pie"
                Case XlChartType.xl3DPie, XlChartType.xl3DPieExploded : Return "Pie3D"
            End Select
            Return t.ToString()
        End Function

        ''' <summary>One group per kind of chart type and axis group that the series use.</summary>
        Private Function Groups(fam As String, index As Object) As Object
            Dim list As New List(Of ChartGroup)
            For Each s In SeriesList
                Dim f = Family(s.ChartType), key = f & CInt(s.AxisGroup)
                If fam IsNot Nothing AndAlso f <> fam Then Continue For
                If Not groupTable.ContainsKey(key) Then groupTable(key) = New ChartGroup With {.VaryByCategories = (f = "Pie" OrElse f = "Pie3D" OrElse f = "Doughnut")}
                If Not list.Contains(groupTable(key)) Then list.Add(groupTable(key))
            Next
            Dim all As New ChartGroups(list)
            Return If(Given(index), all.Item(CInt(index)), all)
        End Function

        Public Function ChartGroups(Optional Index As Object = Nothing) As Object
            Return Groups(Nothing, Index)
        End Function

        Public Function AreaGroups(Optional Index As Object = Nothing) As Object
            Return Groups("Area", Index)
        End Function

        Public Function BarGroups(Optional Index As Object = Nothing) As Object
            Return Groups("Bar", Index)
        End Function

        Public Function ColumnGroups(Optional Index As Object = Nothing) As Object
            Return Groups("Column", Index)
        End Function

        Public Function DoughnutGroups(Optional Index As Object = Nothing) As Object
            Return Groups("Doughnut", Index)
        End Function

        Public Function LineGroups(Optional Index As Object = Nothing) As Object
            Return Groups("Line", Index)
        End Function

        Public Function PieGroups(Optional Index As Object = Nothing) As Object
            Return Groups("Pie", Index)
        End Function

        ''' <summary>An error unless the chart is a 3-D pie.</summary>
        Public ReadOnly Property Pie3DGroup As ChartGroup
            Get
                Return Groups("Pie3D", 1)
            End Get
        End Property
    End Class

    Public Class SeriesCollection
        Inherits ReadOnlyCollection(Of Series)
        Private ReadOnly chart As Chart

        Friend Sub New(chart As Chart)
            MyBase.New(chart.SeriesList)
            Me.chart = chart
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As Series
            Get
                Return Pick(Me, Index, Function(x) x.Name)
            End Get
        End Property

        Public Function NewSeries() As Series
            Dim s As New Series(chart)
            Items.Add(s)
            Return s
        End Function
    End Class

    Public Class Series
        Private ReadOnly chart As Chart
        Friend NameRef As Range, XRef As Range, ValRef As Range, OwnType As XlChartType?
        Private nameText As String, xData As Object, valData As Object, labels As DataLabels

        Public Property AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary
        Public Property BarShape As Integer
        Public ReadOnly Property Border As New Border(New PropBag())
        Public Property Explosion As Integer
        Public Property HasDataLabels As Boolean
        Public Property HasErrorBars As Boolean
        Public Property HasLeaderLines As Boolean
        Public Property MarkerSize As Integer = 5
        Public Property MarkerStyle As Integer = Constants.xlAutomatic
        Public ReadOnly Property Format As New ChartFormat

        Friend Sub New(chart As Chart)
            Me.chart = chart
        End Sub

        Public Property ChartType As XlChartType
            Get
                Return OwnType.GetValueOrDefault(chart.ChartType)
            End Get
            Set(value As XlChartType)
                OwnType = value
            End Set
        End Property

        Public Function DataLabels(Optional Index As Object = Nothing) As Object
            ' Index is ignored in this stub and the whole DataLabels object is returned, whereas
            ' in Excel an index gives the single DataLabel of that point.
            If labels Is Nothing Then labels = New DataLabels()
            Return labels
        End Function

        Private ReadOnly Property PlotOrder As Integer
            Get
                Return chart.SeriesList.IndexOf(Me) + 1
            End Get
        End Property

        Public Property Name As String
            Get
                If NameRef IsNot Nothing Then Return CStr(NameRef.Text)
                Return If(nameText, "Series" & PlotOrder)
            End Get
            Set(value As String)
                ' A value such as "=Sheet1!$A$1" is kept as plain text in this stub, while Excel
                ' takes it as a reference to the cell that holds the name.
                nameText = value
                NameRef = Nothing
            End Set
        End Property

        ''' <summary>A 1-based array read from the cells (or what was set).</summary>
        Public Property Values As Object
            Get
                Return If(ValRef IsNot Nothing, Read(ValRef), If(valData, OneBased(New List(Of Object))))
            End Get
            Set(value As Object)
                ValRef = TryCast(value, Range)
                ' Only a Range links the values to cells in this stub, so a reference string such
                ' as "=Sheet1!$B$2:$B$5" is stored as data, whereas Excel resolves it to those
                ' cells.
                valData = If(ValRef Is Nothing, value, Nothing)
            End Set
        End Property

        ''' <summary>The categories: from the cells, what was set, or 1, 2, 3... as in Excel.</summary>
        Public Property XValues As Object
            Get
                If XRef IsNot Nothing Then Return Read(XRef)
                If xData IsNot Nothing Then Return xData
                Return OneBased(Enumerable.Range(1, CType(Values, Array).Length).Select(Function(i) CObj(CDbl(i))).ToList())
            End Get
            Set(value As Object)
                XRef = TryCast(value, Range)
                ' As with Values, only a Range links the categories to cells in this stub, whereas
                ' Excel also resolves a reference string.
                xData = If(XRef Is Nothing, value, Nothing)
            End Set
        End Property

        Private Shared Function Read(rg As Range) As Object
            Dim list As New List(Of Object)
            For Each cell As Range In rg
                list.Add(cell.Value)
            Next
            Return OneBased(list)
        End Function

        Private Shared Function OneBased(list As List(Of Object)) As Object
            Dim a = Array.CreateInstance(GetType(Object), {list.Count}, {1})
            For i = 0 To list.Count - 1
                a.SetValue(list(i), i + 1)
            Next
            Return a
        End Function

        ''' <summary>=SERIES(name, categories, values, plot order), references written Sheet1!$B$1.</summary>
        Public ReadOnly Property Formula As String
            Get
                ' Formula can only be read in this stub; in Excel it can also be set to re-point
                ' the series' name, categories and values.
                Dim namePart = If(NameRef IsNot Nothing, Ref(NameRef), If(nameText Is Nothing, "", """" & nameText & """"))
                Dim xPart = If(XRef IsNot Nothing, Ref(XRef), If(xData Is Nothing, "", Literal(xData)))
                Dim valPart = If(ValRef IsNot Nothing, Ref(ValRef), Literal(Values))
                Return "=SERIES(" & namePart & "," & xPart & "," & valPart & "," & PlotOrder & ")"
            End Get
        End Property

        Private Shared Function Ref(rg As Range) As String
            Return XlRef.SheetRef(rg.Sheet.Name) & "!" & rg.Address
        End Function

        Private Shared Function Literal(data As Object) As String
            Dim items As New List(Of String)
            For Each v In CType(data, IEnumerable)
                items.Add(If(TypeOf v Is String, """" & CStr(v) & """", Convert.ToString(v, CultureInfo.InvariantCulture)))
            Next
            Return "{" & String.Join(",", items) & "}"
        End Function
    End Class

    Public Class Axes
        Inherits ReadOnlyCollection(Of Axis)
        Private ReadOnly chart As Chart

        Friend Sub New(chart As Chart)
            MyBase.New((From g In {XlAxisGroup.xlPrimary, XlAxisGroup.xlSecondary}
                        From t In {XlAxisType.xlCategory, XlAxisType.xlValue, XlAxisType.xlSeriesAxis}
                        Select chart.GetAxis(t, g)).Where(Function(a) a IsNot Nothing).ToList())
            Me.chart = chart
        End Sub

        ''' <summary>An error when the chart has no such axis, as in Excel.</summary>
        Default Public Shadows ReadOnly Property Item(Type As XlAxisType, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Axis
            Get
                Dim a = chart.GetAxis(Type, AxisGroup)
                If a Is Nothing Then Throw XlError("Method 'Axes' of object '_Chart' failed")
                Return a
            End Get
        End Property
    End Class

    Public Class AxisTitle
        Public Property Caption As String = "Axis Title"
    End Class

    Public Class DisplayUnitLabel
        Public Property Caption As String = ""
    End Class

    Public Class TickLabels
        Public ReadOnly Property Font As New Font(New PropBag()) With {.DefSize = 9}
        Public Property NumberFormat As String = "General"
        Public Property NumberFormatLinked As Boolean = True
        Public Property NumberFormatLocal As String = "General"
    End Class

    ''' <summary>Scale numbers are stored settings (0 until set), not worked out from the data.</summary>
    Public Class Axis
        Public ReadOnly Property Type As XlAxisType
        Public ReadOnly Property AxisGroup As XlAxisGroup
        Public Property AxisBetweenCategories As Boolean = True
        Public Property BaseUnit As Integer
        Public Property BaseUnitIsAuto As Boolean = True
        Public Property CategoryType As Integer = Constants.xlAutomatic
        Public Property Crosses As Integer = Constants.xlAutomatic
        Public Property CrossesAt As Double
        Public Property DisplayUnit As Integer = Constants.xlNone
        Public Property DisplayUnitCustom As Double = 1
        Public ReadOnly Property DisplayUnitLabel As New DisplayUnitLabel
        Public Property HasDisplayUnitLabel As Boolean
        Public Property HasMajorGridlines As Boolean
        Public Property HasMinorGridlines As Boolean
        Public Property HasTitle As Boolean
        Public ReadOnly Property AxisTitle As New AxisTitle
        Public Property MajorTickMark As Integer = 3
        Public Property MajorUnit As Double
        Public Property MajorUnitIsAuto As Boolean = True
        Public Property MajorUnitScale As Integer
        Public Property MaximumScale As Double
        Public Property MaximumScaleIsAuto As Boolean = True
        Public Property MinimumScale As Double
        Public Property MinimumScaleIsAuto As Boolean = True
        Public Property MinorTickMark As Integer = Constants.xlNone
        Public Property MinorUnit As Double
        Public Property MinorUnitIsAuto As Boolean = True
        Public Property MinorUnitScale As Integer
        Public Property ReversePlotOrder As Boolean
        Public Property ScaleType As Integer = -4132
        Public Property TickLabelPosition As Integer = 4
        Public ReadOnly Property TickLabels As New TickLabels
        Public Property TickLabelSpacing As Integer = 1
        Public Property TickMarkSpacing As Integer = 1

        Friend Sub New(type As XlAxisType, group As XlAxisGroup)
            Me.Type = type
            AxisGroup = group
            HasMajorGridlines = (type = XlAxisType.xlValue)
        End Sub
    End Class

    Public Class ChartGroup
        Public Property BubbleScale As Integer = 100
        Public Property DoughnutHoleSize As Integer = 50
        Public Property FirstSliceAngle As Integer
        Public Property GapWidth As Integer = 150
        Public Property Has3DShading As Boolean
        Public Property HasDropLines As Boolean
        Public Property HasHiLoLines As Boolean
        Public Property HasRadarAxisLabels As Boolean = True
        Public Property HasSeriesLines As Boolean
        Public Property HasUpDownBars As Boolean
        Public Property Overlap As Integer
        Public Property SecondPlotSize As Integer = 75
        Public Property ShowNegativeBubbles As Boolean
        Public Property SizeRepresents As Integer = 1
        Public Property SplitType As Integer = 1
        Public Property SplitValue As Double
        Public Property VaryByCategories As Boolean
    End Class

    Public Class ChartGroups
        Inherits ReadOnlyCollection(Of ChartGroup)

        Friend Sub New(list As List(Of ChartGroup))
            MyBase.New(list)
        End Sub

        Default Public Shadows ReadOnly Property Item(Index As Object) As ChartGroup
            Get
                Return Pick(Me, Index, Nothing)
            End Get
        End Property
    End Class

End Namespace
