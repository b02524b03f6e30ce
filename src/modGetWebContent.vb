' Serializes the active Excel workbook into one XML string: cell nodes, styles, formats, formulas,
' conditional formats, validations, charts, pictures and per-window display options, each grouped
' under its own child of a single root element. tmp_createWebContent drives the whole pass, and
' all XML nodes come from the shared moXML document. It first fills the cells listed in the
' optional tabs XML, then walks every worksheet cell by cell, and finally adds charts, pictures
' and formula depth. Along the way it may change the active sheet, the selection and the reference
' style, and it restores all three before returning, on success or error.
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports ESCore3_x64
Imports ESCore3_x64.Conversion
Imports ESCore3_x64.strFunctions
Imports ESCore3_x64.DateTimeFunctions

Partial Module modGetWebContent
    ''' <summary>
    ''' Shared document that creates every node; LoadXml in tmp_createWebContent replaces its
    ''' content with the tabs XML, but the root element built beforehand is not attached to it and
    ''' so survives.
    ''' </summary>
    Private moXML As Xml.XmlDocument = New XmlDocument()
    Private maChartType(3, 73) As Object
    Private _nodeCounter As Integer
    Private _rangeCounter As Integer
    ''' <summary>
    ''' Pipe-bounded list: each entry has a "|" on both sides.
    ''' </summary>
    Const msFunc = "|ESF_NEWID|ESF_GETFLDVALUE|"
    Private msAttFont As String
    Private xlVersion As String
    Const Mise = "|(|)|,|+|-|/|\|*|=|>|<|&|%|^|>=|<=|<>| |*=|=*|"
#Region "Function chinh"
    ''' <summary>
    ''' Returns True and sets xml to the root's OuterXml on success; on any error returns False,
    ''' empties xml and puts the failing cell address and error text in errMsg.
    ''' </summary>
    Public Function tmp_createWebContent(ByRef xml As String, ByVal sBk As String, ByVal tabs As String, Optional ByVal sPath As String = "", Optional ByRef errMsg As String = "") As Boolean
        Dim ws As Excel.Worksheet
        Dim oCell As Excel.Range
        Dim lOldSheet As Integer
        Dim lCurrentSheet As Integer
        Dim lTStyle As Integer
        Dim lSheetsTotal As Integer
        Dim lWsIndex As Integer
        Dim lTabSheet As Integer
        Dim i As Integer
        Dim bHasValue As Boolean
        Dim bInFld As Boolean
        Dim tabsx As Xml.XmlElement = Nothing
        Dim oSheets As Xml.XmlElement = Nothing
        Dim oBook As Xml.XmlElement
        Dim oSheet As Xml.XmlElement
        Dim oFormulas As Xml.XmlElement
        Dim oLinks As Xml.XmlElement
        Dim oCellStyles As Xml.XmlElement
        Dim oCellFormats As Xml.XmlElement
        Dim oValidations As Xml.XmlElement
        Dim oFCs As Xml.XmlElement
        Dim oCharts As Xml.XmlElement
        Dim oPics As Xml.XmlElement
        Dim oOPts As Xml.XmlElement
        Dim wc As Xml.XmlElement
        Dim sErr As String
        Dim bRefStyleChanged As Boolean
        Dim sCellCss As String = ""
        Dim lcRow As Integer
        Dim lcCol As Integer
        Dim lRow As Integer
        Dim lCol As Integer
        On Error GoTo ErrHand
        ' Module-level fields are refreshed on every call because they persist between calls.
        xlVersion = m_oXl.Version
        wc = moXML.CreateElement(gc_ELM_ROOT)
        lOldSheet = TryCast(m_oXl.ActiveSheet, Excel.Worksheet).Index   'save active sheet
        lCurrentSheet = lOldSheet

        ' Luu vùng chên
        If Not TypeOf m_oXl.Selection Is Excel.Range Then
            ' When something other than cells is selected, B2 is selected so that rSel is always a
            ' Range for the offsets and the final restore.
            TryCast(m_oXl.ActiveSheet, Excel.Worksheet).Range("B2").Select()
        End If
        Dim rSel As Excel.Range = m_oXl.Selection
        lcRow = rSel.Row
        lcCol = rSel.Column
        wc.SetAttribute(gc_ATT_VERSION, 1)
        msAttFont = m_oXl.Application.StandardFont
        f_getSheetsAtt(oSheets, sBk, errMsg)
        wc.AppendChild(oSheets)
        oBook = moXML.CreateElement(gc_ELM_BOOK)   ' for book node 
        wc.AppendChild(oBook)
        oFormulas = moXML.CreateElement(gc_EFL_FOLAS)   ' create node for formula
        wc.AppendChild(oFormulas)
        oCellFormats = moXML.CreateElement(gc_ELM_CFMT)
        wc.AppendChild(oCellFormats)
        oCharts = moXML.CreateElement(gc_ELM_CHARTS)
        wc.AppendChild(oCharts)
        oCellStyles = moXML.CreateElement(gc_EFL_CSTY)
        wc.AppendChild(oCellStyles)
        oFCs = moXML.CreateElement(gc_ELM_FTCD)
        wc.AppendChild(oFCs)
        oPics = moXML.CreateElement(gc_ELM_PICS)
        wc.AppendChild(oPics)
        oLinks = moXML.CreateElement(gc_EFL_LINK)
        wc.AppendChild(oLinks)
        oValidations = moXML.CreateElement(gc_EFL_VALD)
        wc.AppendChild(oValidations)
        oOPts = moXML.CreateElement(gc_ELM_OPTIONS)
        wc.AppendChild(oOPts)
        ' Both counters restart at 1 for each call.
        _nodeCounter = 1
        _rangeCounter = 1
        ' get Option Dislay Zero cho cac sheet
        f_GetOptions(oOPts)
        If Not String.IsNullOrEmpty(tabs) Then
            ' Each child of the tabs root is one sheet entry with an index and a style, and its
            ' children are cells carrying row, column and copy-type attributes.
            moXML.LoadXml(tabs)
            tabsx = moXML.DocumentElement
            For Each n As Xml.XmlElement In tabsx.ChildNodes
                ' The worksheet lookup runs under Resume Next, so an entry whose index matches no
                ' worksheet is skipped instead of aborting the export.
                On Error Resume Next
                lTabSheet = n.GetAttribute(gc_ATT_INDEX)   ' get Index
                ws = m_oXl.ActiveWorkbook.Worksheets(lTabSheet)
                If Err.Number <> 0 Then ' khong xay ra truong hop nay
                    Err.Clear()
                    On Error GoTo ErrHand
                Else
                    On Error GoTo ErrHand
                    lTStyle = n.GetAttribute(gc_ATT_SHEET)
                    For Each nr As Xml.XmlElement In n.ChildNodes
                        lRow = CType(nr.GetAttribute(gc_ATT_RINDEX), Integer)
                        lCol = CType(nr.GetAttribute(gc_ATT_CINDEX), Integer)
                        ' gan css rieng cho tung cell trong vung
                        oCell = TryCast(ws.Cells(lRow, lCol), Excel.Range)
                        Dim lCopy_type = CType(nr.GetAttribute(gc_ATT_COPY_TYPE), Integer)
                        ' The css string produced here is written back onto the tabs cell node, so
                        ' tabsx carries it into the later per-cell calls.
                        f_getCellCss(oCell, sCellCss, oCellStyles, errMsg, lCopy_type)
                        ' Ghi lai thuoc tinh css
                        nr.SetAttribute(gc_ATT_CSS, sCellCss)
                        ' get Format
                        f_getCellFormat(oCell, oCellFormats, lCopy_type)
                        ' tim ham
                        If lTStyle = 1 Then
                            ' With style 1 the formula is read from the source row/column
                            ' attributes, and only the top-left cell of that cell's merge area is
                            ' tested for a formula.
                            oCell = TryCast(ws.Cells(CType(nr.GetAttribute(gc_ATT_SOURCE_RINDEX), Integer), CType(nr.GetAttribute(gc_ATT_SOURCE_CINDEX), Integer)), Excel.Range)
                            If TryCast(oCell.MergeArea.Cells(1, 1), Excel.Range).HasFormula Then
                                f_getFormula_cell(lTabSheet, oCell, oFormulas)
                            End If
                        Else
                            f_getFormula_fld(ws, nr, lTStyle, oFormulas, errMsg)
                        End If
                    Next
                End If
            Next
        End If
        On Error GoTo ErrHand
        bRefStyleChanged = False
        lSheetsTotal = m_oXl.ActiveWorkbook.Worksheets.Count
        For i = 1 To lSheetsTotal
            ws = m_oXl.ActiveWorkbook.Worksheets(i)
            ' This sheet name is excluded from the book output entirely.
            If ws.Name = "TIEU_CHI_DA_TRON" Then Continue For
            ' Tim o du lieu cua sheet
            lWsIndex = ws.Index
            ' tao sheet do lay thuoc tinh
            oSheet = moXML.CreateElement(gc_ELM_SHEET)
            oBook.AppendChild(oSheet)
            oSheet.SetAttribute(gc_ATT_INDEX, i)
            Dim oUsed As Excel.Range
            oUsed = ws.UsedRange
            ' The range is widened to start at A1. For example, a used range of C3:E10 gives row
            ' 3+8-1=10 and column 3+3-1=5, so A1:E10 is walked and leading blank rows and columns
            ' get nodes too.
            oUsed = ws.Range(ws.Cells(1, 1), ws.Cells(oUsed.Row + oUsed.Rows.Count - 1, oUsed.Column + oUsed.Columns.Count - 1))
            For Each oCell In oUsed
                bInFld = False
                bHasValue = False
                ' A cell counts as having a value only if its value is not an error, not
                ' Integer-typed, not Nothing or DBNull, and its trimmed Value2 is neither empty
                ' nor "VL".
                If Not IsError(TryCast(oCell.Cells(1, 1), Excel.Range).Value) AndAlso Not TypeOf TryCast(oCell.Cells(1, 1), Excel.Range).Value Is Integer AndAlso TryCast(oCell.Cells(1, 1), Excel.Range).Value IsNot Nothing AndAlso Not IsDBNull(TryCast(oCell.Cells(1, 1), Excel.Range).Value) Then
                    If Trim(TryCast(oCell.Cells(1, 1), Excel.Range).Value2) <> "" AndAlso Trim(TryCast(oCell.Cells(1, 1), Excel.Range).Value2) <> "VL" Then
                        bHasValue = True
                    End If
                End If
                ' KHi show (Visible = True) truyen nguyen du lieu
                ' Khi hide (Visible = False) chi truyen vung du lieu phip an cua ham, rong, merge
                If Not ws.Visible.Equals(XlSheetVisibility.xlSheetVisible) Then
                    ' On a hidden sheet, merged cells and formula cells are always emitted, while
                    ' other cells are emitted only when they have a value; the empty If branches
                    ' mean "keep".
                    If oCell.MergeCells.Equals(True) Then
                    ElseIf TryCast(oCell.Cells(1, 1), Excel.Range).HasFormula.Equals(True) Then
                    ElseIf Not bHasValue Then
                        GoTo SkipCellNode
                    End If
                End If
                f_createCellNode(i, oCell, oSheet, oCellStyles, _
                                 bInFld, tabsx, errMsg, sCellCss)
SkipCellNode:
                ' bInFld is reset for every cell and can change only through f_createCellNode.
                ' If it is still False, the formula is recorded here.
                If TryCast(oCell.Cells(1, 1), Excel.Range).HasFormula.Equals(True) AndAlso Not bInFld Then
                    f_getFormula_cell(i, oCell, oFormulas, errMsg)
                End If
                ' Conditional formats are read only on visible sheets, and for a merged cell only
                ' from its top-left cell.
                If ws.Visible = XlSheetVisibility.xlSheetVisible Then
                    If TryCast(oCell.Cells(1, 1), Excel.Range).FormatConditions.Count > 0 Then
                        If Not oCell.MergeCells.Equals(True) OrElse (oCell.Row <= oCell.MergeArea.Row AndAlso oCell.Column <= oCell.MergeArea.Column) Then
                            If lWsIndex <> lCurrentSheet Then 'ActiveSheet khac Sheet seln mac dinh thi bat dau chon
                                ' Activating the sheet changes which selection is current, so
                                ' lcRow and lcCol are re-read and the offsets are measured from
                                ' that sheet's selection. For example, with B2 selected and cell
                                ' D5, the offsets are 3 and 3.
                                ws.Activate()
                                lCurrentSheet = ws.Index
                                ' Luu vùng chên
                                rSel = m_oXl.Selection
                                lcRow = rSel.Row
                                lcCol = rSel.Column
                            End If
                            ' Version is a string such as "16.0" converted to Double; values below
                            ' 12 take the older conditional-format routine.
                            If CType(m_oXl.Version, Double) < 12 Then
                                f_getFormatConditions(i, oCell, sCellCss, oFCs, oCellStyles, oCell.Row - lcRow, oCell.Column - lcCol, errMsg)
                            Else
                                f_getFormatConditions2007(i, oCell, sCellCss, oFCs, oCellStyles, oLinks, tabsx, oCell.Row - lcRow, oCell.Column - lcCol, errMsg)
                            End If
                        End If
                    End If
                End If
                ' Validations are collected only for cells that f_createCellNode flagged through
                ' bInFld.
                If bInFld Then
                    If f_CellHasValidation(oCell) Then ' reduce size 
                        ' The switch to R1C1 happens at most once per call, and the flag makes the
                        ' cleanup switch back to A1 only when this call made the change.
                        If Not bRefStyleChanged AndAlso m_oXl.ReferenceStyle = XlReferenceStyle.xlA1 Then
                            m_oXl.ReferenceStyle = XlReferenceStyle.xlR1C1
                            bRefStyleChanged = True
                        End If
                        f_getDataValidation(i, oCell, oValidations)
                    End If
                End If
            Next
        Next
        ' Clearing oCell here means errors raised while reading charts or pictures report no cell
        ' address.
        oCell = Nothing
        f_GetCharts(oCharts, sBk, errMsg)
        f_GetPics(oPics, sBk, sPath, errMsg)
        If oFormulas.HasChildNodes Then
            ' Formula depth is calculated only after every formula node has been collected, and is
            ' skipped when none exist.
            f_calculateFsDeepth(oFormulas, errMsg)
        End If
        xml = wc.OuterXml
        tmp_createWebContent = True
L0:
        ' Both the success path and ErrHand (through Resume L0) run this cleanup, and Resume Next
        ' keeps a failing restore step from skipping the rest.
        On Error Resume Next
        If TryCast(m_oXl.ActiveSheet, Excel.Worksheet).Index <> lOldSheet Then
            TryCast(m_oXl.ActiveWorkbook.Sheets(lOldSheet), Excel.Worksheet).Activate()
        End If
        ' Khoi phuc vung chon
        If rSel.Address <> TryCast(m_oXl.Selection, Excel.Range).Address Then rSel.Select()

        If oCell IsNot Nothing Then
            oCell = Nothing
        End If
        ws = Nothing
        tabsx = Nothing
        oCellFormats = Nothing
        oBook = Nothing
        oFormulas = Nothing
        oCharts = Nothing
        If bRefStyleChanged Then
            If m_oXl.ReferenceStyle <> XlReferenceStyle.xlA1 Then
                m_oXl.ReferenceStyle = XlReferenceStyle.xlA1
            End If
        End If
        Exit Function
ErrHand:
        tmp_createWebContent = False
        xml = ""
        sErr = "Error : "
        ' oCell holds the cell being processed when the error occurred, so its A1 address tells
        ' which cell failed.
        If oCell IsNot Nothing Then
            sErr = sErr & oCell.Address(ReferenceStyle:=XlReferenceStyle.xlA1)
        End If
        errMsg = sErr & Err.Description
        Resume L0
    End Function

    ''' <summary>
    ''' Adds one WINDOW element with a DISPLAYZEROS child per workbook-type window of the active
    ''' workbook. It returns True only when the application has at least one window and no error
    ''' occurs, and False otherwise.
    ''' </summary>
    Private Function f_GetOptions(ByRef options As Xml.XmlElement) As Boolean
        On Error GoTo ErrHand
        If m_oXl.Windows.Count > 0 Then
            Dim oOpt As Xml.XmlElement
            Dim oOptElem As Xml.XmlElement
            Dim wn As Excel.Window
            For Each wn In m_oXl.ActiveWorkbook.Windows
                If wn.Type = XlWindowType.xlWorkbook Then
                    oOpt = moXML.CreateElement("WINDOW")
                    options.AppendChild(oOpt)
                    oOptElem = moXML.CreateElement("DISPLAYZEROS")
                    oOpt.AppendChild(oOptElem)
                    oOptElem.SetAttribute("v", wn.DisplayZeros)
                End If
            Next
            f_GetOptions = True
        End If
L0:
        Exit Function
ErrHand:
        f_GetOptions = False
        Resume L0
    End Function

    Private Function f_CellHasValidation(ByVal Target As Excel.Range) As Boolean
        Try
            ' Reading Validation.Type can throw for a cell with no validation, so any exception is
            ' treated as no validation.
            f_CellHasValidation = Target.Cells(1, 1).Validation.Type <> 0
        Catch ex As Exception
            f_CellHasValidation = False
        End Try
    End Function
#End Region
End Module
