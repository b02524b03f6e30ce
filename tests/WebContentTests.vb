Imports System.Reflection
Imports System.Xml
Imports Excel = Microsoft.Office.Interop.Excel

Public Class WebContentTests
    Inherits HostTest

    ''' <summary>
    ''' Book argument naming both sheets, with Calc as current 1 and Sheet1 as current 2; these are
    ''' the sheet indices 1 and 2 that the XPath queries below refer to.
    ''' </summary>
    Private Const Book As String = "<Workbook><Sheet name='Calc' current='1'/><Sheet name='Sheet1' current='2'/></Workbook>"
    ''' <summary>
    ''' The module holding the web-content helpers, reached by reflection for the helper and parser
    ''' tests.
    ''' </summary>
    Private Shared ReadOnly s_oModule As Type = GetType(ESClient10.Connect).Assembly.GetType("ESClient10.modGetWebContent")

    ''' <summary>
    ''' The client's call: the active workbook as web-content XML.
    ''' </summary>
    Private Function WebContent(Optional ByVal tabs As String = "", Optional ByVal bk As String = Book) As XmlDocument
        Dim xml As String = "", errMsg As String = ""
        ' GetWebContent fills xml and errMsg through its reference parameters, and the call must
        ' succeed before the text is parsed, so a failure shows up here rather than as an XML
        ' error.
        Assert.True(Host.AddIn.GetXlOperator().GetWebContent(xml, bk, tabs, "", errMsg))
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc
    End Function

    ''' <summary>
    ''' A new book whose second sheet is Sheet1; Calc is first and active.
    ''' </summary>
    Private Function NewBook() As Excel.Worksheet
        Run("newbook", "sheet Calc")
        Return Host.Xl.ActiveWorkbook.Worksheets("Sheet1")
    End Function

    Private Shared Sub Edges(ByVal rg As Excel.Range, ByVal weight As Integer)
        ' Sets line style 1 and the given weight on the four outer edges and on both inner
        ' directions, so that a block gets one uniform border.
        For Each i As Excel.XlBordersIndex In {Excel.XlBordersIndex.xlEdgeLeft, Excel.XlBordersIndex.xlEdgeTop, Excel.XlBordersIndex.xlEdgeBottom, Excel.XlBordersIndex.xlEdgeRight, Excel.XlBordersIndex.xlInsideVertical, Excel.XlBordersIndex.xlInsideHorizontal}
            rg.Borders(i).LineStyle = 1
            rg.Borders(i).Weight = weight
        Next
    End Sub

    Private Shared Function Count(ByVal doc As XmlDocument, ByVal xpath As String) As Integer
        Return doc.SelectNodes(xpath).Count
    End Function

    Private Shared Function Helper(ByVal name As String, ByVal args() As Object) As Object
        ' Looks the method up by name among static members of any visibility; if the name is
        ' missing, GetMethod gives Nothing and the Invoke throws.
        Return s_oModule.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>
    ''' A cell-address parser's area as "r rtext c ctext", or "False".
    ''' </summary>
    Private Shared Function Parse(ByVal name As String, ByVal s As String, ByVal r As Integer, ByVal c As Integer, Optional ByVal dr As Integer = 0, Optional ByVal dc As Integer = 0) As String
        Dim tArea As Type = s_oModule.GetNestedType("tArea", BindingFlags.NonPublic)
        ' CellParse takes the text, row, column, a fresh tArea and a text argument, while
        ' CellParseRng also takes the row and column shifts.
        Dim args() As Object = If(name = "CellParse", {s, r, c, Activator.CreateInstance(tArea), ""}, {s, r, c, Activator.CreateInstance(tArea), "", dr, dc})
        If Not CBool(Helper(name, args)) Then Return "False"
        ' Reflection copies reference arguments back into the array, so args(3) holds the tArea
        ' the parser filled; its r, rtext, c and ctext fields are joined in that order.
        Return String.Join(" ", {"r", "rtext", "c", "ctext"}.Select(Function(f) tArea.GetField(f).GetValue(args(3))))
    End Function

    <Fact>
    Public Sub WorkbookBecomesWebContent()
        Dim ws As Excel.Worksheet = NewBook()
        Run("type A1 ""Doubled""", "type B1 =Sheet1!B5*2", "sheet Sheet1", "type A1 ""Item""", "type B1 ""Amount""", "prop A1:B1 Interior.Color 65535",
            "type A2 ""Pens""", "type B2 120", "type A3 ""Ink""", "type B3 1234.5", "prop B2:B3 NumberFormat ""#,##0.00""", "type B5 =SUM(B2:B3)",
            "type A7 ""Merged""", "merge A7:C8", "chart A1:B3", "picture F2 /tmp/webcontent.png", "sheet Calc")
        Edges(ws.Range("A1:B5"), 2)
        ws.Range("B2:B3").FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "=100").Interior.Color = 255
        Dim doc As XmlDocument = WebContent()
        For Each sh As String In {"Calc", "Sheet1"}
            ' Every listed sheet is expected to get exactly one SheetAttribute/Sheet node.
            Assert.Equal(1, Count(doc, "/WebContent/Workbook/Sheet[@name='" & sh & "']/SheetAttribute/Sheet"))
        Next
        Assert.Equal("Doubled", doc.SelectSingleNode("//Book/Sheet[@index='1']/Pc[@r='1' and @c1='1']/V/@ns").Value)
        Dim v As XmlElement = doc.SelectSingleNode("//Book/Sheet[@index='2']/Pc[@r='3' and @c1='2']/V")
        ' ns carries the raw value 1234.5, and the inner text carries the form displayed under
        ' #,##0.00.
        Assert.Equal({"1234.5", "1,234.50"}, {v.GetAttribute("ns"), v.InnerText})
        Dim css As String = doc.SelectSingleNode("//Book/Sheet[@index='2']/Pc[@r='1' and @c1='2']/@xlId").Value
        ' Interior color 65535 has red and green bytes FF and a blue byte of 0, so the header's
        ' style entry is #FFFF00.
        Assert.Equal("#FFFF00", doc.SelectSingleNode("//CellCSS[@ATTID1N8455='" & css & "']/@ATTID3N8455").Value)
        Assert.Equal(1, Count(doc, "//Book/Sheet[@index='2']/Pc[@r='7' and @c1='1' and @r2='8' and @c2='3']"))
        ' SUM(B2:B3) in B5 is stored relative in R1C1: rows 2 and 3 seen from row 5 give R[-3]C
        ' and R[-2]C.
        Assert.Equal(1, Count(doc, "//Formulas/Formula[@sheet='2' and Pcs='=SUM(R[-3]C:R[-2]C)']/Pc/FmlF[@r1='5' and @c1='2']"))
        Dim series As XmlNode = doc.SelectSingleNode("//Charts/chart[@sheetIndex='1']/series/oneseries")
        ' The chart's categories come from A2:A3 of the second sheet, and its values come from
        ' column 2.
        Assert.Equal("$A$2:$A$3", series.SelectSingleNode("category/item[@resultsheetindex='2' and @row1='2' and @row2='3']/@spec").Value)
        Assert.Equal("$B$2:$B$3", series.SelectSingleNode("values/item[@col1='2' and @col2='2']/@spec").Value)
        Assert.Equal(2, Count(doc, "//Charts/chart[@sheetIndex='1']/axes/Axis[@VisibleIfGraphHasDate='1']"))
        ' A picture at F2 is placed by cell, with top row 2 and left column 6.
        Assert.Equal(1, Count(doc, "//Pictures/picture[@sheetIndex='2' and @cell_top='2' and @cell_left='6']"))
        Dim fc As XmlElement = doc.SelectSingleNode("//FormatConditions/fcs[osts/@r1='3']/fc[@fco='5']")
        ' The condition's osl attribute points at a style entry where color 255 appears as
        ' #FF0000.
        Assert.Equal("#FF0000", doc.SelectSingleNode("//CellCSS[@ATTID1N8455='" & fc.GetAttribute("osl") & "']/@ATTID3N8455").Value)
        Assert.Equal("<fm fmid=""1"" fms=""=100"" sfms=""=100"" />", fc.InnerXml)
        ' A tabs description putting field 7 on row 2, column 1 makes that cell carry fld 7, and
        ' the CellFormats list is expected to hold #,##0.00 together with its n0.00 form.
        doc = WebContent("<Workbook><Sheet id='2' index='2' sheet='1'><r i='2' tsty='1' rindex='2' cindex='2' copytype='0' srcrindex='5' srccindex='2'><fld Sc='1' Ec='1' fi='7'/></r></Sheet></Workbook>")
        Assert.Equal(1, Count(doc, "//CellFormats/format[@pic='n0.00' and @picLocal='#,##0.00' and @fmt='1']"))
        Assert.Equal(1, Count(doc, "//Book/Sheet[@index='2']/Pc[@r='2' and @c1='1' and @fld='7']/V[@ns='Pens']"))
    End Sub

    <Fact>
    Public Sub ChartOnAQuotedSheetNameKeepsItsRanges()
        Run("newbook", "prop A1 Worksheet.Name ""Bob's Data""", "type A2 ""Pens""", "type B1 ""Sum""", "chart A1:B3")
        ' An apostrophe in the sheet name, which Excel quotes in addresses, must not break range
        ' parsing or bring up an error dialog.
        Dim series As XmlNode = WebContent(bk:="<Workbook><Sheet name=""Bob's Data"" current='1'/></Workbook>").SelectSingleNode("//Charts/chart/series/oneseries")
        Assert.DoesNotContain("dialog:", Output)
        Assert.Equal("$A$2:$A$3", series.SelectSingleNode("category/item/@spec").Value)
        Assert.Equal("$B$2:$B$3", series.SelectSingleNode("values/item/@spec").Value)
    End Sub

    <Fact>
    Public Sub ShapeAttributesListThePicturesOfEverySheet()
        Dim out As String = Run("newbook", "picture B2 /tmp/webcontent.png", "sheet Other", "picture C3 /tmp/webcontent.png", "op GetShapeAttribute True")
        ' There is one picture on each of two sheets, and splitting on the shape tag gives one
        ' more piece than there are shapes.
        Assert.Equal(2, out.Split({"<shape "}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub UsedRangeIsWidenedToA1()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("C3:D4").Value = "x"
        ' Data starts at C3, yet the condition on A1 and the hidden rows 1 to 2 must still be
        ' reported, so the scanned range has to start from A1.
        ws.Range("A1").FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "=0")
        ws.Range("A1:A2").EntireRow.Hidden = True
        Dim doc As XmlDocument = WebContent()
        Assert.Equal(1, Count(doc, "//FormatConditions/fcs/osts[@sheetid='2' and @r1='1' and @c1='1']"))
        Assert.Equal(1, Count(doc, "//Sheet[@name='Sheet1']/SheetAttribute/Rows/Row[@ht='0']/R[@fr='1' and @tr='2']"))
    End Sub

    <Fact>
    Public Sub HiddenSheetCarriesOnlyFormulasMergedBlocksAndValues()
        Dim ws As Excel.Worksheet = NewBook()
        For Each sh As Excel.Worksheet In {ws, Host.Xl.ActiveSheet}
            sh.Range("A1").Value = "x"
            sh.Range("B1").Interior.Color = 255
            sh.Range("C1").Value = "VL"
            sh.Range("D1").Formula = "=A1"
            sh.Range("A3:B4").Merge()
            sh.Range("E1").FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "=0")
        Next
        ' Only Sheet1 is hidden, while the active Calc keeps its full description for comparison.
        ws.Visible = Excel.XlSheetVisibility.xlSheetHidden
        Dim doc As XmlDocument = WebContent()
        Assert.Equal("1", doc.SelectSingleNode("//Workbook/Sheet[@name='Sheet1']/@hidden").Value)
        Dim cells = Function(i As Integer) doc.SelectNodes("//Book/Sheet[@index='" & i & "']/Pc").Cast(Of XmlElement).Select(Function(e) e.GetAttribute("r") & "," & e.GetAttribute("c1")).ToArray
        ' The hidden sheet keeps just A1 and the merged block at A3, and the visible one also
        ' lists B1 and C1. Neither lists D1, whose formula appears for both sheets as =RC[-3],
        ' because column 4 minus 3 is column 1.
        Assert.Equal({"1,1", "3,1"}, cells(2))
        Assert.Equal({"1,1", "1,2", "1,3", "3,1"}, cells(1))
        Assert.Equal(1, Count(doc, "//Book/Sheet[@index='2']/Pc[@r='3' and @c1='1' and @r2='4' and @c2='2']"))
        Assert.Equal(2, Count(doc, "//Formulas/Formula[Pcs='=RC[-3]']"))
        ' No format condition is sent for the hidden sheet.
        Assert.Equal(0, Count(doc, "//FormatConditions/fcs/osts[@sheetid='2']"))
    End Sub

    <Fact>
    Public Sub MergedBlockIsDescribedOnce()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("B2").Formula = "=1+1"
        ws.Range("B2:D3").Merge()
        Edges(ws.Range("B2:D3"), 2)
        ws.Range("B2:D3").FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "=0")
        Dim doc As XmlDocument = WebContent()
        ' Whatever the merged block carries, it is expected to yield a single Pc covering B2:D3
        ' with hf set to 1, one formula and one condition set.
        Assert.Equal(1, Count(doc, "//Book/Sheet[@index='2']/Pc[@r>=2 and @r<=3 and @c1>=2 and @c1<=4]"))
        Assert.Equal(1, Count(doc, "//Book/Sheet[@index='2']/Pc[@r='2' and @c1='2' and @r2='3' and @c2='4' and @hf='1']"))
        Assert.Equal(1, Count(doc, "//Formulas/Formula"))
        Assert.Equal(1, Count(doc, "//FormatConditions/fcs/osts[@r1='2' and @c1='2']"))
        Assert.Equal(1, Count(doc, "//FormatConditions/fcs"))
    End Sub

    <Fact>
    Public Sub BordersAndFontsAreDefinedOnce()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("A1:B2").Value = "x"
        Edges(ws.Range("A1:B2"), 2)
        Edges(ws.Range("D1"), 4)
        ws.Range("A1:B1").Font.Bold = True
        ws.Range("A2").Font.Italic = True
        Dim doc As XmlDocument = WebContent()
        ' There are two border definitions, one per weight: 1,2 for the A1:B2 block and 1,4 for
        ' D1, each shared by the cells that use it.
        Assert.Equal({"1,2,,", "1,4,,"}, doc.SelectNodes("//CellCSS/Border/@define").Cast(Of XmlNode).Select(Function(a) a.Value).ToArray)
        Assert.Equal(1, Count(doc, "//CellFont[@ATTID5N8455='font-weight:bold']"))
        Assert.Equal(1, Count(doc, "//CellFont[@ATTID5N8455=';font-style:italic']"))
        ' A1 and B1 share bold and border and so share one style id, while A2 is italic and gets
        ' another.
        Dim ids = {"1", "2"}.Select(Function(c) doc.SelectSingleNode("//Book/Sheet[@index='2']/Pc[@r='1' and @c1='" & c & "']/@xlId").Value).ToArray
        Assert.Equal(ids(0), ids(1))
        Assert.NotEqual(ids(0), doc.SelectSingleNode("//Book/Sheet[@index='2']/Pc[@r='2' and @c1='1']/@xlId").Value)
        Assert.Equal(1, Count(doc, "//CellCSS[@ATTID1N8455='" & ids(0) & "']"))
    End Sub

    <Fact>
    Public Sub FormulaDepthOfAChainAndACycle()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("B5").Value = 3
        ws.Range("C2").Formula = "=B5*2"
        ws.Range("C3").Formula = "=C2+1"
        ws.Range("C4").Formula = "=C3+1"
        ws.Range("D2").Formula = "=D3+1"
        ws.Range("D3").Formula = "=D2+1"
        Host.Xl.Names.Add("Total", ws.Range("B5"))
        ws.Range("E4").Formula = "=IF(C4>0,Total,0)"
        Dim doc As XmlDocument = WebContent()
        ' Each item is written row.column: C2 to C4 in the chain, D2 and D3 in the cycle, and E4.
        ' Each is expected in exactly one formula position.
        For Each cell As String In {"2.3", "3.3", "4.3", "2.4", "3.4", "4.5"}
            Dim rc() As String = cell.Split("."c)
            Assert.Equal(1, Count(doc, "//Formulas/Formula/Pc/*[@r1='" & rc(0) & "' and @c1='" & rc(1) & "']"))
        Next
        Dim dep As XmlNodeList = doc.SelectNodes("//Formulas//rc")
        ' Only one rc dependency is expected across all formulas, and it points at row 5, column
        ' 2, which is B5.
        Assert.Equal(1, dep.Count)
        Assert.Equal({"5", "2", "1"}, {"row1", "col1", "srelc"}.Select(Function(a) CType(dep(0), XmlElement).GetAttribute(a)).ToArray)
    End Sub

    <Fact>
    Public Sub CopiedFormulasShareOneEntry()
        Dim ws As Excel.Worksheet = NewBook()
        Host.Xl.Names.Add("Total", ws.Range("B5"))
        ws.Range("B2:B3").Formula = "=IF(1,Total,0)"
        ws.Range("C2:C3").Formula = "=IF($A$1=""x"",""it's"",0)"
        ' The positions of each entry whose child holds the text, as r1-r2; entries apart by ";".
        Dim at = Function(doc As XmlDocument, child As String, text As String, path As String) String.Join(";", doc.SelectNodes("//Formulas/Formula[" & child & "]").Cast(Of XmlElement).Where(Function(e) e(child).InnerText = text).Select(
            Function(e) String.Join(",", e.SelectNodes(path).Cast(Of XmlElement).Select(Function(p) p.GetAttribute("r1") & "-" & p.GetAttribute("r2")))))
        Dim cells As XmlDocument = WebContent()
        ' Both copies of the formula using Total land in one entry with positions 2-2 and 3-3,
        ' found through their rc dependency on row 5.
        Assert.Equal("2-2,3-3", at(cells, "Pcs", "=IF(1,Total,0)", "Pc/*[rc/@row1='5']"))
        ' $A$1 is written as R1C1, the quoted text with its apostrophe is kept, and both rows
        ' again share one entry.
        Assert.Equal("2-2,3-3", at(cells, "Pcs", "=IF(R1C1=""x"",""it's"",0)", "Pc/*"))
        ' A measure field over C2:C3 yields an expression entry whose single range spans rows 2 to
        ' 3.
        Dim fld As XmlDocument = WebContent("<Workbook><Sheet id='2' index='2' sheet='2'><r i='2' tsty='1' rindex='2' cindex='3' copytype='0' r1='2' r2='3' c1='3' c2='3' measure='1'/></Sheet></Workbook>")
        Assert.Equal("2-3", at(fld, "expression", "=IF(R1C1=""x"",""it's"",0)", "ranges/r"))
    End Sub

    <Fact>
    Public Sub GetHTMLColorSwapsRedAndBlue()
        ' Excel colors keep red in the low byte: &H123456 has red 56, green 34 and blue 12, which
        ' gives #563412.
        For Each c In {({255, "#FF0000"}), ({&HFF0000, "#0000FF"}), ({&H123456, "#563412"}), ({0, "#000000"}), ({65535, "#FFFF00"})}
            Assert.Equal(c(1), Helper("getHTMLColor", {c(0)}))
        Next
    End Sub

    <Fact>
    Public Sub CellAddressesAreParsedRelativeToTheCell()
        Run("newbook")
        ' Brackets mark a relative offset, so [1] from row 10 gives 11 with text +1, while 5 is an
        ' absolute column; surrounding spaces are ignored.
        Assert.Equal("11 +1 5 5", Parse("CellParse", "@[1].5", 10, 3))
        Assert.Equal("7 7 2 -1", Parse("CellParse", " @7.[-1] ", 10, 3))
        For Each bad As String In {"R1C1", "@[x].5", "@0.5", "@3"}
            ' Rejected inputs are an R1C1 address, a non-numeric offset, an absolute zero and a
            ' missing column part.
            Assert.Equal("False", Parse("CellParse", bad, 10, 3))
        Next
        ' A plain address is taken relative to the cell: B12 from row 10, column 5 gives offsets
        ' +2 and -3, and zero offsets show as [0].
        Assert.Equal("12 +2 2 -3", Parse("CellParseRng", "B12", 10, 5))
        Assert.Equal("10 [0] 5 [0]", Parse("CellParseRng", "E10", 10, 5))
        ' # with $ marks absolute parts, which are reported as plain numbers.
        Assert.Equal("12 12 2 2", Parse("CellParseRng", "#B$12", 10, 5))
        ' The extra shifts move relative parts only: C9 shifted by 2 rows and 1 column becomes row
        ' 11, column 4, which is +1 and -1 from row 10, column 5. #C$9 stays at 9 and 3.
        Assert.Equal("11 +1 4 -1", Parse("CellParseRng", "C9", 10, 5, 2, 1))
        Assert.Equal("9 9 3 3", Parse("CellParseRng", "#C$9", 10, 5, 2, 1))
        For Each bad As String In {"B", "B0", "12"}
            Assert.Equal("False", Parse("CellParseRng", bad, 10, 5))
        Next
        ' Letters give bijective base-26 column numbers, so AB is 26+2=28, and case and $ are
        ' ignored, so XFD is 16384. Empty text gives 0, and digits are read as the number.
        For Each c In {({"AB", 28}), ({"$xfd", 16384}), ({"", 0}), ({"12", 12})}
            Assert.Equal(c(1), Helper("ColInterpreter", {c(0), ""}))
        Next
    End Sub

    <Fact>
    Public Sub ActiveSheetSelectionAndReferenceStyleAreRestored()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("A1").FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "=0")
        ws.Range("E3").Validation.Add(3, , , "=$A$1:$A$2")
        Run("select B3")
        Dim activated As New List(Of String)
        ' Records every sheet switch the export makes.
        AddHandler Host.Xl.SheetActivate, Sub(sh) activated.Add(sh.Name)
        Dim tabs As String = "<Workbook><Sheet id='2' index='2' sheet='1'><r i='3' tsty='1' rindex='1' cindex='1' copytype='0' srcrindex='1' srccindex='1'><fld Sc='5' Ec='5' fi='8'/></r></Sheet></Workbook>"
        ' Runs under both reference styles, and the export must put back the style, the active
        ' sheet and the B3 selection each time.
        For Each style As Excel.XlReferenceStyle In {Excel.XlReferenceStyle.xlA1, Excel.XlReferenceStyle.xlR1C1}
            Host.Xl.ReferenceStyle = style
            WebContent(tabs)
            Assert.Equal(style, Host.Xl.ReferenceStyle)
            Assert.Equal("Calc", Host.Xl.ActiveSheet.Name)
            Assert.Equal("$B$3", Host.Xl.Selection.Address)
        Next
        ' Four Sheet1/Calc pairs over two calls means each export is expected to visit Sheet1 and
        ' return to Calc twice.
        Assert.Equal(Enumerable.Repeat({"Sheet1", "Calc"}, 4).SelectMany(Function(x) x), activated)
    End Sub

    <Fact>
    Public Sub SheetWithAnApostropheAndTheSheetsAfterItGetTheirAttributes()
        NewBook()
        Host.Xl.ActiveSheet.Name = "Bob's"
        Dim doc As XmlDocument = WebContent(bk:="<Workbook><Sheet name=""Bob's"" current='1'/><Sheet name='Sheet1' current='2'/></Workbook>")
        For Each sh As String In {"Bob's", "Sheet1"}
            ' The XPath uses double quotes so that the apostrophe in Bob's needs no escaping; the
            ' sheet after it must get its attributes too.
            Assert.Equal(1, Count(doc, "/WebContent/Workbook/Sheet[@name=""" & sh & """]/SheetAttribute/Sheet"))
        Next
    End Sub

    <Fact>
    Public Sub ErrorValuesAreNotSentAsValues()
        Dim ws As Excel.Worksheet = NewBook()
        Run("type A1 #DIV/0!", "sheet Sheet1", "type A1 #N/A", "sheet Calc")
        ws.Visible = Excel.XlSheetVisibility.xlSheetHidden
        Dim doc As XmlDocument = WebContent()
        ' The error value on Calc gives a Pc without a V, and the #N/A on the hidden sheet gives
        ' no Pc at all.
        Assert.Equal(1, Count(doc, "//Book/Sheet[@index='1']/Pc[@r='1' and @c1='1']"))
        Assert.Equal(0, Count(doc, "//Book/Sheet[@index='1']/Pc/V"))
        Assert.Equal(0, Count(doc, "//Book/Sheet[@index='2']/Pc"))
    End Sub

    <Fact>
    Public Sub NumberFormatsListEveryFieldAndKeepApostrophes()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("B2:B3").Value = 1
        ' The apostrophe inside the format checks that the format text is carried through
        ' unchanged.
        ws.Range("B2:B3").NumberFormat = "#'##0"
        For Each a As String In {"B2", "B3"}
            ws.Range(a).FormatConditions.Add(Excel.XlFormatConditionType.xlCellValue, Excel.XlFormatConditionOperator.xlGreater, "=0").NumberFormat = "0.00"
        Next
        Dim r = Function(i As Integer, fi As Integer) "<r i='" & i & "' tsty='1' rindex='" & i & "' cindex='2' copytype='0' srcrindex='" & i & "' srccindex='2'><fld Sc='2' Ec='2' fi='" & fi & "'/></r>"
        Dim doc As XmlDocument = WebContent("<Workbook><Sheet id='2' index='2' sheet='1'>" & r(2, 7) & r(3, 8) & "</Sheet></Workbook>")
        ' Fields 7 and 8 share the condition format 0.00, so a single Links entry lists both,
        ' joined by |.
        Assert.Equal("7|8", doc.SelectSingleNode("//Links/format[@pic='0.00']/@fld").Value)
        Assert.Equal(1, Count(doc, "//CellFormats/format[@picLocal=""#'##0""]"))
    End Sub
End Class
