' Converts an Excel chart's legend, data-table flag, chart groups, axes and fonts into XML
' elements created from the shared document moXML and appended under caller-supplied nodes.
' f_GetChart_GetOption handles the title, legend and data table. f_GetChart_ChartGroups2Xml walks
' each group kind and writes one element per group through f_GetChart_ChartGroup2Xml.
' f_GetChart_Axes2Xml picks the primary axes and the secondary value axis and writes each through
' f_GetChart_Axis2Xml. Fonts, fills and borders go through small helpers, and flags are stored as
' 1 or 0. Most routines run under On Error Resume Next, so a property Excel refuses to read is
' left out and writing carries on.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports office = Microsoft.Office.Core
Imports ESCore3_x64.clsTools
Imports ESCore3_x64.clsTools.Enum_HorizontalAlign
Imports ESCore3_x64.clsTools.Enum_ShapeType
Imports ESClientEvent_x64.ExcelApplicationEvents

Partial Module modGetWebContent

    ''' <summary>
    ''' Writes the title first, then the legend, then the data-table flag. Under On Error Resume
    ''' Next, a failing read only drops the attribute it would have set.
    ''' </summary>
    Private Sub f_GetChart_GetOption(ByVal thisChart As Excel.Chart, ByVal ParentNode As Xml.XmlElement)
        On Error Resume Next

        '获取图形标题
        f_GetChart_Title2Xml(thisChart, ParentNode)

        '获取图例信息
        Dim legendNode As XmlElement
        ' The legend element is created and appended before HasLegend is checked, so the parent
        ' gets a legend child whether or not the legend is shown.
        legendNode = moXML.CreateElement(ET_Chart_Legend)
        ParentNode.AppendChild(legendNode)
        With thisChart

            If .HasLegend = True Then ' 判定是否显示图例
                legendNode.SetAttribute(AN_Visible, CStr(1))
                legendNode.SetAttribute(AN_Overlay, CStr(0))

                ' Only four positions are mapped, to 1 to 4. Any other position, for example
                ' xlLegendPositionTop, leaves the legend without an AN_Location attribute.
                Select Case .Legend.Position
                    Case Excel.XlLegendPosition.xlLegendPositionCorner     '   位于图形一角的图例
                        legendNode.SetAttribute(AN_Location, 1)
                    Case Excel.XlLegendPosition.xlLegendPositionBottom   '   指定图例位于图表的底部
                        legendNode.SetAttribute(AN_Location, 2)
                    Case Excel.XlLegendPosition.xlLegendPositionLeft   '   图例位于图表的左部
                        legendNode.SetAttribute(AN_Location, 3)
                    Case Excel.XlLegendPosition.xlLegendPositionRight   '   图例位于图表的右部
                        legendNode.SetAttribute(AN_Location, 4)
                End Select
            Else
                ' A hidden legend still reaches the text-property call below; any error raised
                ' while reading it there is skipped by On Error Resume Next.
                legendNode.SetAttribute(AN_Visible, 0)
            End If

            '设置图例的文字属性
            f_GetChart_TextAreaProp(.Legend, legendNode)
        End With

        '数据表是否显示
        If thisChart.HasDataTable = True Then
            ' The flag goes on the parent node, not the legend, and is written only when true, so
            ' a missing attribute means no data table.
            ParentNode.SetAttribute(AN_ShowDataTable, 1)
        End If
    End Sub

    ''' <summary>
    ''' Writes a fill colour onto Node in two forms: the HTML colour string and the raw Excel colour
    ''' number.
    ''' </summary>
    Private Sub f_GetChart_BgColor2Xml(ByVal thisInterior As Excel.Interior, ByVal Node As XmlElement)
        Dim strColor As String
        On Error Resume Next

        If thisInterior Is Nothing Then Exit Sub
        '背景色
        With thisInterior
            ' A fill whose pattern is xlNone counts as no background, so Node gets no colour
            ' attributes at all.
            If CInt(.Pattern) = Excel.Constants.xlNone Then Exit Sub '为 XlPattern 类型。

            strColor = getHTMLColor(.Color)
            ' An empty result from getHTMLColor skips both attributes, so AN_Color and
            ' AN_Color_ExcelID are either written together or not at all.
            If (strColor) <> "" Then
                Node.SetAttribute(AN_Color, strColor) '背景色
                Node.SetAttribute(AN_Color_ExcelID, CStr(.Color))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Takes Object and uses late binding, so any chart element exposing Font, Interior and Border
    ''' can be passed; the legend is passed here. Fill and border attributes land on objNode itself,
    ''' while the font becomes a child element.
    ''' </summary>
    Private Sub f_GetChart_TextAreaProp(ByVal obj As Object, ByVal objNode As Xml.XmlElement)
        Dim theBorder As Excel.Border
        Dim theIntersior As Excel.Interior

        On Error Resume Next
        'FontName
        'FontSize
        If Not obj.Font Is Nothing Then
            f_GetChart_Font2Xml(obj.Font, objNode)
        End If

        '背景色和边框
        theIntersior = obj.Interior
        If Not theIntersior Is Nothing Then
            f_GetChart_BgColor2Xml(theIntersior, objNode)
        End If

        theBorder = obj.Border
        If Not theBorder Is Nothing Then
            f_GetChart_Border2Xml(theBorder, objNode)
        End If
    End Sub
 
    ''' <summary>
    ''' Appends one element per chart group, tagged with the numeric group type. Every property is
    ''' read whatever the group kind, so a property Excel rejects for this kind of group is simply
    ''' absent and the attribute set varies by type.
    ''' </summary>
    Private Sub f_GetChart_ChartGroup2Xml(ByVal thisChartGroup As Excel.ChartGroup, ByVal groupsRoot As Xml.XmlElement, ByVal groupType As Enum_ChartGroupType)
        On Error Resume Next
        Dim ChartGroupNode As XmlElement
        ChartGroupNode = moXML.CreateElement(ET_ChartGroup)
        groupsRoot.AppendChild(ChartGroupNode)
        ChartGroupNode.SetAttribute(AN_ChartGroupType, CInt(groupType))

        With thisChartGroup
            '气泡大小
            ChartGroupNode.SetAttribute(AN_BubbleScale, .BubbleScale)
            '环中洞的大小
            ChartGroupNode.SetAttribute(AN_DoughnutHoleSize, .DoughnutHoleSize)
            '柱形间距
            ChartGroupNode.SetAttribute(AN_GapWidth, .GapWidth)
            '图表的第一扇形的角度。可设置为0 到 360 之间的任意值。
            ChartGroupNode.SetAttribute(AN_FirstSliceAngle, .FirstSliceAngle)
            '图形是否有3D效果
            ChartGroupNode.SetAttribute(AN_Has3DShading, IIf(.Has3DShading = True, 1, 0))
            '垂线是否可见，（仅折线图、面积图可见）
            ChartGroupNode.SetAttribute(AN_HasDropLines, IIf(.HasDropLines = True, 1, 0))
            '最高-最低连接线是否可见
            ChartGroupNode.SetAttribute(AN_HasHiLoLines, IIf(.HasHiLoLines = True, 1, 0))
            '指定雷达图中的数据系列是否带有分类标志
            ChartGroupNode.SetAttribute(AN_HasRadarAxisLabels, IIf(.HasRadarAxisLabels = True, 1, 0))
            '连接线是否可见
            ChartGroupNode.SetAttribute(AN_HasSeriesLines, IIf(.HasSeriesLines = True, 1, 0))
            '涨-跌柱线是否可见
            ChartGroupNode.SetAttribute(AN_HasUpDownBars, IIf(.HasUpDownBars = True, 1, 0))
            '第二绘图区的大小
            ChartGroupNode.SetAttribute(AN_SecondPlotSize, .SecondPlotSize)
            '是否有气泡图是否有负数区域，否则只有正数区域
            ChartGroupNode.SetAttribute(AN_ShowNegativeBubbles, IIf(.ShowNegativeBubbles = True, 1, 0))
            '设置条形图中两个条形之间的重叠程度的大小(仅条形图适用），范围是从 - 100 到100 (重叠面积％)
            ChartGroupNode.SetAttribute(AN_Overlap, .Overlap)
            '指定气泡图中的数据值用于控制气泡的大小
            ChartGroupNode.SetAttribute(AN_SizeRepresents, CInt(.SizeRepresents))
            '指定主绘图区和第二绘图区之间数据的分配方式
            ChartGroupNode.SetAttribute(AN_SplitType, CInt(.SplitType))
            '指定主绘图区和第二绘图区之间分隔数据点的分界值
            ChartGroupNode.SetAttribute(AN_SplitValue, .SplitValue)
            ChartGroupNode.SetAttribute(AN_VaryByCategories, IIf(.VaryByCategories = True, 1, 0))
        End With
    End Sub

    ''' <summary>
    ''' Returns before creating the container when the chart has no groups, so ET_ChartGroups
    ''' appears only when there is at least one group.
    ''' </summary>
    Private Sub f_GetChart_ChartGroups2Xml(ByVal chartCtl As Excel.Chart, ByVal chartNode As Xml.XmlElement)
        On Error Resume Next
        '获取图表组
        If CType(chartCtl.ChartGroups, Excel.ChartGroups).Count = 0 Then Exit Sub 'Chart.ChartGroups ，返回 ChartGroups
        Dim i, j, cntItemInGroups As Integer
        Dim myGroups As Excel.ChartGroups
        Dim myGroup As Excel.ChartGroup
        Dim GroupNode As XmlElement

        '新建图表组根节点
        GroupNode = moXML.CreateElement(ET_ChartGroups)
        chartNode.AppendChild(GroupNode)

        ' The loop runs over every enum value from ETCGT_AreaGroups to ETCGT_PieGroups. A value in
        ' that range not listed in the Select leaves both variables Nothing and writes nothing.
        For i = Enum_ChartGroupType.ETCGT_AreaGroups To Enum_ChartGroupType.ETCGT_PieGroups
            ' Both are cleared on each pass; otherwise a failed call under Resume Next would leave
            ' the previous type's groups to be written again under this type.
            myGroups = Nothing
            myGroup = Nothing

            Select Case i
                Case Enum_ChartGroupType.ETCGT_AreaGroups
                    '面积图
                    myGroups = chartCtl.AreaGroups()
                Case Enum_ChartGroupType.ETCGT_BarGroups
                    '条形图
                    myGroups = chartCtl.BarGroups()
                Case Enum_ChartGroupType.ETCGT_ColumnGroups
                    '柱形图
                    myGroups = chartCtl.ColumnGroups()
                Case Enum_ChartGroupType.ETCGT_DoughnutGroups
                    '圆环图
                    myGroups = chartCtl.DoughnutGroups()
                Case Enum_ChartGroupType.ETCGT_LineGroups
                    '折线图
                    myGroups = chartCtl.LineGroups()
                Case Enum_ChartGroupType.ETCGT_PieGroups
                    '饼图
                    myGroups = chartCtl.PieGroups()
                    ' The 3D pie group is written as an extra element with the pie type, in
                    ' addition to the members of PieGroups.
                    myGroup = chartCtl.Pie3DGroup
            End Select

            If Not myGroups Is Nothing Then
                ' Zeroing first means a failing Count makes the loop run no times, instead of
                ' reusing the previous type's count.
                cntItemInGroups = 0
                cntItemInGroups = myGroups.Count
                For j = 1 To cntItemInGroups
                    f_GetChart_ChartGroup2Xml(myGroups.Item(j), GroupNode, CType(i, Enum_ChartGroupType))
                Next
            End If

            If Not myGroup Is Nothing Then
                f_GetChart_ChartGroup2Xml(myGroup, GroupNode, CType(i, Enum_ChartGroupType))
            End If

        Next
    End Sub

    ''' <summary>
    ''' The Count check runs before On Error Resume Next, so an error there reaches the caller.
    ''' After it, i from 1 to 3 lines up with XlAxisType xlCategory=1, xlValue=2 and xlSeriesAxis=3.
    ''' </summary>
    Private Sub f_GetChart_Axes2Xml(ByVal axesObj As Excel.Axes, ByVal axesRoot As Xml.XmlElement)
        If axesObj.Count = 0 Then Exit Sub
        Dim cnt, i As Integer
        Dim axisType As String
        Dim objAxis As Excel.Axis

        axisType = ""

        cnt = 3 '3 个坐标轴
        On Error Resume Next
        For i = 1 To cnt
            ' Cleared each pass so that, when Item fails, the Nothing test below skips this axis
            ' type instead of writing the previous axis again.
            objAxis = Nothing

            objAxis = axesObj.Item(CType(i, Excel.XlAxisType), Excel.XlAxisGroup.xlPrimary)
            If objAxis Is Nothing Then
                GoTo LabCountinue
            End If

            Select Case i
                Case Excel.XlAxisType.xlCategory
                    axisType = ET_Chart_axisX
                Case Excel.XlAxisType.xlValue
                    axisType = ET_Chart_axisY
                Case Excel.XlAxisType.xlSeriesAxis
                    axisType = ET_Chart_axisZ
            End Select

            f_GetChart_Axis2Xml(axisType, axesObj.Item(CType(i, Excel.XlAxisType), Excel.XlAxisGroup.xlPrimary), axesRoot)

            ' Only the value axis is also looked up in the secondary group. It is written with the
            ' same Y type string, so the two value axes differ only by AN_AxisGroup.
            If i = Excel.XlAxisType.xlValue Then
                'x 值坐标轴的方称 可用 y 轴替代
                objAxis = Nothing
                objAxis = axesObj.Item(CType(i, Excel.XlAxisType), Excel.XlAxisGroup.xlSecondary)
                If objAxis Is Nothing Then
                    GoTo LabCountinue
                End If

                f_GetChart_Axis2Xml(axisType, objAxis, axesRoot) 'AxisGroup = xlSecondary
            End If

' Acts as the continue target for the loop; jumping here moves on to the next axis type.
LabCountinue:
        Next
    End Sub

    ''' <summary>
    ''' The axis element is appended before any attribute is read, so an axis whose reads all fail
    ''' still leaves an element holding only what succeeded. Enum properties are stored as their
    ''' numbers and flags as 1 or 0.
    ''' </summary>
    Private Sub f_GetChart_Axis2Xml(ByVal axisType As String, ByVal axisObj As Excel.Axis, ByVal axesRoot As Xml.XmlElement)
        On Error Resume Next
        Dim axisNode As XmlElement
        axisNode = moXML.CreateElement(ET_Chart_AxisNode)
        axesRoot.AppendChild(axisNode)                  '添加到坐标节点下

        Dim tl As Excel.TickLabels
        Dim axTitleNode As XmlElement


        Dim Ax As Excel.Axis = axisObj

        axisNode.SetAttribute(AN_AxisType, axisType) '坐标轴类型
        axisNode.SetAttribute(AN_AxisGroup, Ax.AxisGroup) 'x 值坐标轴的方称 axlPrimary axlSecondary 可用 y 轴替代
        axisNode.SetAttribute(AN_AxisBetweenCategories, CInt(IIf(Ax.AxisBetweenCategories = True, 1, 0))) '指定在图表中分类是将显示在刻度线之间还是直接显示在刻度线上
        axisNode.SetAttribute(AN_BaseUnit, Ax.BaseUnit)
        axisNode.SetAttribute(AN_BaseUnitIsAuto, CInt(IIf(Ax.BaseUnitIsAuto = True, 1, 0)))
        axisNode.SetAttribute(AN_CategoryType, Ax.CategoryType) '类型
        axisNode.SetAttribute(AN_Crosses, Ax.Crosses) '指定此坐标轴在哪个点上与另一坐标轴交叉
        ' CrossesAt is written only for custom crossing; the other crossing modes leave
        ' AN_CrossesAt absent.
        If Ax.Crosses = -4114 Then  'xlAxisCrossesCustom
            axisNode.SetAttribute(AN_CrossesAt, Ax.CrossesAt)
        End If

        axisNode.SetAttribute(AN_HasMajorGridlines, CInt(IIf(Ax.HasMajorGridlines = True, 1, 0))) '指定是否显示主要网格线
        axisNode.SetAttribute(AN_HasMinorGridlines, CInt(IIf(Ax.HasMinorGridlines = True, 1, 0))) '指定是否显示副网格线
        axisNode.SetAttribute(AN_MajorUnitIsAuto, CInt(IIf(Ax.MajorUnitIsAuto = True, 1, 0))) '指定主间隔为系统自动分配
        axisNode.SetAttribute(AN_MajorUnit, Ax.MajorUnit) '主间隔单位
        axisNode.SetAttribute(AN_MajorTickMark, Ax.MajorTickMark) '指定主刻度线标记的类型
        axisNode.SetAttribute(AN_MajorUnitScale, Ax.MajorUnitScale) '图形中主刻度线标记之间的距离

        axisNode.SetAttribute(AN_MinorUnitIsAuto, CInt(IIf(Ax.MinorUnitIsAuto = True, 1, 0)))
        axisNode.SetAttribute(AN_MinorUnit, Ax.MinorUnit)
        axisNode.SetAttribute(AN_MinorTickMark, Ax.MinorTickMark) '指定次刻度线标记的类型
        axisNode.SetAttribute(AN_MinorUnitScale, Ax.MinorUnitScale) '图形中次刻度线标记之间的距离

        axisNode.SetAttribute(AN_MaximumScale, Ax.MaximumScale) '坐标轴的最大刻度值
        axisNode.SetAttribute(AN_MaximumScaleIsAuto, CInt(IIf(Ax.MaximumScaleIsAuto = True, 1, 0))) '指定坐标轴的最大刻度值为系统自动分配

        axisNode.SetAttribute(AN_MinimumScale, Ax.MinimumScale) '坐标轴的最小刻度值
        axisNode.SetAttribute(AN_MinimumScaleIsAuto, CInt(IIf(Ax.MinimumScaleIsAuto = True, 1, 0))) '指定坐标轴的最小刻度值是自动分配的

        axisNode.SetAttribute(AN_ScaleType, Ax.ScaleType) '坐标轴的刻度是线性还是对数刻度
        axisNode.SetAttribute(AN_TickLabelPosition, Ax.TickLabelPosition) '指定坐标轴上标签的位置

        axisNode.SetAttribute(AN_TickLabelSpacing, Ax.TickLabelSpacing) '坐标轴上标签间的距离
        axisNode.SetAttribute(AN_TickMarkSpacing, Ax.TickMarkSpacing) '坐标轴上刻度线间的距离
        axisNode.SetAttribute(AN_ReversePlotOrder, CInt(IIf(Ax.ReversePlotOrder = True, 1, 0))) '指定此坐标轴上的数值的显示顺序

        ' Axes fails for an axis the chart does not show, so every axis that gets here is shown.
        axisNode.SetAttribute(AN_VisibleIfGraphHasDate, 1) '坐标轴是否显示

        '坐标轴的展示单位
        If Ax.HasDisplayUnitLabel = True Then
            axisNode.SetAttribute(AN_HasDisplayUnitLabel, 1)
            axisNode.SetAttribute(AN_DisplayUnit, CInt(Ax.DisplayUnit))
            ' -4114 is xlCustom here; only then is the custom divisor written alongside the
            ' DisplayUnit number.
            If CInt(Ax.DisplayUnit) = -4114 Then 'xlCustom
                axisNode.SetAttribute(AN_DisplayUnitCustom, Ax.DisplayUnitCustom)
            End If

            ' axTitleNode is reused for three different children: the display-unit label, the
            ' title and the tick labels.
            axTitleNode = moXML.CreateElement(ET_Axis_DisplayUnit)
            axisNode.AppendChild(axTitleNode)
            axTitleNode.SetAttribute(AN_Caption, Ax.DisplayUnitLabel.Caption)
        End If

        If Ax.HasTitle = True Then
            axTitleNode = moXML.CreateElement(ET_Axis_Title)
            axisNode.AppendChild(axTitleNode)
            axTitleNode.SetAttribute(AN_Caption, Ax.AxisTitle.Caption) 'Text
        End If
        ' Releasing Ax does not affect the tick-label reads below, because they go through
        ' axisObj, which still refers to the same axis.
        Ax = Nothing

        ' The tick-label element is appended unconditionally, so each axis element gets one even
        ' when its number-format reads fail.
        axTitleNode = moXML.CreateElement(ET_Axis_TickLabels)
        axisNode.AppendChild(axTitleNode)

        tl = axisObj.TickLabels
        '坐标轴上刻度标签的数字格式
        axTitleNode.SetAttribute(AN_NumberFormat, tl.NumberFormat)
        '指定此坐标轴上刻度标签的格式是链接至源数据，（仅对图表上的坐标轴刻度标签而言）。如果为 True，标签具有与单元格中相同的数字格式；如果为 False，则会分配一个数字格式并且不再链接到单元格的数字格式上。
        axTitleNode.SetAttribute(AN_NumberFormatLinked, CInt(IIf(tl.NumberFormatLinked = True, 1, 0)))
        axTitleNode.SetAttribute(AN_NumberFormatLocal, tl.NumberFormatLocal)   '以 Unicode 字符串形式返回或设置指定单元格或图表中坐标轴刻度标签的格式代码

        ' The font becomes a child of the tick-label element, not of the axis element.
        f_GetChart_Font2Xml(tl.Font, axTitleNode)

        tl = Nothing
    End Sub

    ''' <summary>
    ''' Has no error handler of its own. An error here goes back to the caller, whose On Error
    ''' Resume Next continues after the call, so the font element is then never appended.
    ''' </summary>
    Private Sub f_GetChart_Font2Xml(ByVal fnt As Excel.Font, ByVal ParentNode As Xml.XmlElement)
        Dim xmlFont As Xml.XmlElement
        Dim sName, sSize, sSize_excel, sColor As String
        Dim bBold As Integer

        '指定坐标轴标签的字体

        If fnt Is Nothing Then Exit Sub
        xmlFont = moXML.CreateElement(ET_Chart_Font)

        ' The strings start empty, so any value f_GetFont does not fill stays empty and its
        ' attribute is skipped below.
        sName = ""
        sSize = ""
        sSize_excel = ""
        sColor = ""
        f_GetFont(fnt, sName, sSize, sSize_excel, sColor, bBold)

        With xmlFont
            If sName <> "" Then
                .SetAttribute(AN_Name, sName)
            End If

            If sSize <> "" Then
                .SetAttribute(AN_Size, sSize)
            End If

            If sSize_excel <> "" Then
                .SetAttribute(AN_Size_ExcelID, sSize_excel)
                ' Bold is written only when the Excel size is present, so a font with no Excel
                ' size carries no bold attribute even when it is bold.
                .SetAttribute(AN_Bold, bBold) '粗体
            End If

            If sColor <> "" Then
                .SetAttribute(AN_Color, sColor) '字体颜色
            End If
        End With

        ' A font element that ended up with no attributes is dropped instead of appended, so the
        ' parent gets a font child only when there is something to record.
        If xmlFont.Attributes.Count = 0 Then Exit Sub
        ParentNode.AppendChild(xmlFont)

    End Sub

End Module
