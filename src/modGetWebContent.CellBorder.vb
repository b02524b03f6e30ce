' Maps an Excel cell border to the ID of a border element in an XML borders collection. A new
' element is added the first time a combination of line style, weight and color appears, so
' identical borders share one ID.
Imports System.Xml

Imports Microsoft.Office.Interop.Excel

Imports ESCore10.Utility

Partial Module modGetWebContent


    ''' <summary>
    ''' A border with no line style returns the unknown-border value. On error, the description is
    ''' appended to errMsg and no ID is set.
    ''' </summary>
    Private Function f_getCellBorder(ByVal line As Border, ByRef oBordersNode As XmlElement, Optional ByRef errMsg As String = "") As String
        Dim sKey As String
        Dim Wt As CESBorderWeight
        Dim LS As CESLineStyle
        Dim sborder, sColor As String
        Dim oLineStyle As Object
        Dim lWeight As Integer
        Dim lColor As Integer
        Dim lineNode As XmlElement

        sKey = ""
        Wt = CESBorderWeight.CESThin
        LS = CESLineStyle.CESContinuous

        On Error GoTo L0
        sborder = CStr(CESBorderDefs.CESBorderUnknown)
        If CInt(line.LineStyle) <> XlLineStyle.xlLineStyleNone Then
            With line
                oLineStyle = .LineStyle
                lWeight = CInt(.Weight)
                sColor = getHTMLColor(CInt(line.Color))
                lColor = CInt(line.Color)
                ' The default color is blanked, so the key ends with an empty field and the new
                ' element gets no color attributes.
                If sColor = DEFAULT_CELL_COLOR Then sColor = ""
            End With

            ' The key joins style, weight and color with trailing commas; for example, style 1,
            ' weight 2 and color C give "1,2,C,".
            sKey = sKey & CStr(oLineStyle) & ","
            sKey = sKey & CStr(lWeight) & ","
            sKey = sKey & sColor & ","

            If sKey <> New String("_"c, 3) Then
                lineNode = oBordersNode.SelectSingleNode(CES_PATH_BORDER & sKey & "']")
                If lineNode Is Nothing Then
                    ' With three child nodes already present, the new element's ID is "4".
                    sborder = CStr(oBordersNode.ChildNodes.Count + 1)
                    lineNode = moXML.CreateElement(CES_NODE_BORDER)
                    oBordersNode.AppendChild(lineNode)
                    With lineNode
                        .SetAttribute(CES_ATTRIBUTE_ID, sborder)
                        .SetAttribute(CES_ATTRIBUTE_LINE_STYLE, CStr(oLineStyle))
                        .SetAttribute(CES_ATTRIBUTE_WEIGHT, CStr(lWeight))
                        If sColor <> "" Then
                            .SetAttribute(CES_ATTRIBUTE_COLOR, sColor)
                            .SetAttribute(CES_ATTRIBUTE_COLOR_i, CStr(lColor))
                        End If
                        .SetAttribute(CES_ATTRIBUTE_DEFINE, sKey)
                    End With
                Else
                    ' A border whose key is already stored reuses that element's ID.
                    sborder = lineNode.GetAttribute(CES_ATTRIBUTE_ID)
                End If
            End If
        End If
        f_getCellBorder = sborder
        lineNode = Nothing
        Exit Function

L0:
        errMsg = errMsg & Err.Description
    End Function


End Module
