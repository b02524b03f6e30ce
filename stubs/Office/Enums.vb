' Stand-in for Excel/Office: no interop package is available, so this small in-memory model takes
' the host's place. It is not the real product. Enum values are Excel's own.
Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Each enumeration carries only a subset of Excel's members, so code naming a member that is
    ''' absent here will not compile against this model.
    ''' </summary>
    Public Enum Constants
        xlAutomatic = -4105
        xlBottom = -4107
        xlCenter = -4108
        xlLeft = -4131
        xlNone = -4142
        xlRight = -4152
        xlTop = -4160
        xlSolid = 1
    End Enum

    Public Enum XlApplicationInternational
        xlDecimalSeparator = 3
        xlThousandsSeparator = 4
        xlListSeparator = 5
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
        xlSecondary = 2
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
        xlSeriesAxis = 3
    End Enum

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlChartType
        xlArea = 1
        xlLine = 4
        xlPie = 5
        xlBubble = 15
        xlColumnClustered = 51
        xlColumnStacked = 52
        xlColumnStacked100 = 53
        xl3DColumnClustered = 54
        xl3DColumnStacked = 55
        xl3DColumnStacked100 = 56
        xlBarClustered = 57
        xlBarStacked = 58
        xlBarStacked100 = 59
        xl3DBarClustered = 60
        xl3DBarStacked = 61
        xl3DBarStacked100 = 62
        xlLineStacked = 63
        xlLineStacked100 = 64
        xlLineMarkers = 65
        xlLineMarkersStacked = 66
        xlLineMarkersStacked100 = 67
        xlPieOfPie = 68
        xlPieExploded = 69
        xl3DPieExploded = 70
        xlBarOfPie = 71
        xlXYScatterSmooth = 72
        xlXYScatterSmoothNoMarkers = 73
        xlXYScatterLines = 74
        xlXYScatterLinesNoMarkers = 75
        xlAreaStacked = 76
        xlAreaStacked100 = 77
        xl3DAreaStacked = 78
        xl3DAreaStacked100 = 79
        xlDoughnutExploded = 80
        xlRadarMarkers = 81
        xlRadarFilled = 82
        xlSurface = 83
        xlSurfaceWireframe = 84
        xlSurfaceTopView = 85
        xlSurfaceTopViewWireframe = 86
        xlBubble3DEffect = 87
        xlStockHLC = 88
        xlStockOHLC = 89
        xlStockVHLC = 90
        xlStockVOHLC = 91
        xl3DArea = -4098
        xl3DColumn = -4100
        xl3DLine = -4101
        xl3DPie = -4102
        xlDoughnut = -4120
        xlRadar = -4151
        xlXYScatter = -4169
    End Enum

    Public Enum XlDirection
        xlDown = -4121
        xlToLeft = -4159
        xlToRight = -4161
        xlUp = -4162
    End Enum

    Public Enum XlFormatConditionOperator
        xlBetween = 1
        xlNotBetween = 2
        xlEqual = 3
        xlNotEqual = 4
        xlGreater = 5
        xlLess = 6
        xlGreaterEqual = 7
        xlLessEqual = 8
    End Enum

    Public Enum XlFormatConditionType
        xlCellValue = 1
        xlExpression = 2
        xlColorScale = 3
        xlDatabar = 4
        xlTop10 = 5
        xlIconSets = 6
        xlUniqueValues = 8
        xlTextString = 9
        xlBlanksCondition = 10
        xlTimePeriod = 11
        xlAboveAverageCondition = 12
        xlNoBlanksCondition = 13
        xlErrorsCondition = 16
        xlNoErrorsCondition = 17
    End Enum

    Public Enum XlLegendPosition
        xlLegendPositionBottom = -4107
        xlLegendPositionCorner = 2
        xlLegendPositionCustom = -4161
        xlLegendPositionLeft = -4131
        xlLegendPositionRight = -4152
        xlLegendPositionTop = -4160
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlDashDot = 4
        xlDashDotDot = 5
        xlSlantDashDot = 13
        xlDash = -4115
        xlDot = -4118
        xlDouble = -4119
        xlLineStyleNone = -4142
    End Enum

    Public Enum XlOrientation
        xlDownward = -4170
        xlHorizontal = -4128
        xlUpward = -4171
        xlVertical = -4166
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
        xlR1C1 = -4150
    End Enum

    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum

    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
        xlUnderlineStyleSingle = 2
        xlUnderlineStyleDouble = -4119
        xlUnderlineStyleSingleAccounting = 4
        xlUnderlineStyleDoubleAccounting = 5
    End Enum

    Public Enum XlWindowType
        xlWorkbook = 1
        xlClipboard = 3
        xlChartInPlace = 4
        xlChartAsWindow = 5
        xlInfo = -4129
    End Enum

End Namespace
