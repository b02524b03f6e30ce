''' <summary>
''' Logs in on the sample case book, drives Excel through script lines and checks the "client:"
''' lines the add-in forwards, each giving the sheet index, the row and column bounds and flags. The
''' tests cover selection, change, double-click and hyperlink events, and the widening of changes to
''' whole merged blocks. They also cover closing, printing and saving case books, and they expect
''' plain books and external links to reach the client not at all.
''' </summary>
Public Class EventTests
    Inherits HostTest

    <Fact>
    Public Sub ExcelEventsReachTheClientOnACaseBook()
        LoginOnCaseBook()
        ' The arguments are sheet, first row, first column, last row and last column, so B2:C3
        ' becomes SelectionChange(1, 2, 2, 3, 3, ...).
        Dim out As String = Run("sheet Data", "type B2 ""5""", "select B2:C3", "dblclick B2", "link E1 """" ""Data!A1""", "follow E1")
        For Each expected As String In {"OnSheetActivate(1)", "SelectionChange(1, 1, 1, 1, 1, True, True)", "SheetChange(1, 2, 2, 2, 2, True)",
                                        "SelectionChange(1, 2, 2, 3, 3, True, False)", "SheetBeforeDoubleClick(1, 2, 2, 2, 2)",
                                        "SheetFollowHyperlink(1, 2, 2, False)"}
            Assert.Contains("client: " & expected, out)
        Next
        Assert.True(Host.Xl.DisplayAlerts)
        Assert.DoesNotContain("SheetFollowHyperlink", Run("link F1 ""http://example.invalid""", "follow F1"))
        Run("newbook")
        Assert.DoesNotContain("client:", Run("type B2 ""6""", "select B2", "dblclick B2"))
    End Sub

    <Fact>
    Public Sub ChangesAreWidenedToWholeMergedBlocks()
        LoginOnCaseBook()
        Run("merge B2:D3", "merge F5:G6")
        Assert.Contains("client: SheetChange(1, 2, 2, 3, 4, True)", Run("type C3 ""x"""))
        ' C3:F5 touches both B2:D3 and F5:G6, so the change is widened to rows 2 to 6 and columns
        ' 2 to 7, with a last flag that differs from the typed change.
        Host.Xl.ActiveSheet.Range("C3:F5").Value = "y"
        Assert.Contains("client: SheetChange(1, 2, 2, 6, 7, False)", Output)
    End Sub

    <Fact>
    Public Sub ClientBooksAreClosedByTheClient()
        LoginOnCaseBook()
        Dim out As String = Run("type A1 ""dirty""", "close")
        Assert.Contains("client: OnClose(/tmp/escase/case1.xlsx)", out)
        ' A dirty case book is handed to the client with OnClose and stays open, and only after
        ' saving does close go through with AfterClose.
        Assert.Equal(2, Host.Xl.Workbooks.Count)
        out = Run("save", "close")
        Assert.Contains("client: AfterClose(/tmp/escase/case1.xlsx)", out)
        Assert.Equal(1, Host.Xl.Workbooks.Count)
        Assert.DoesNotContain("Close(", Run("close"))
        Assert.Equal(0, Host.Xl.Workbooks.Count)
    End Sub

    <Fact>
    Public Sub ACaseBookClosedFromBehindIsTheOneClosed()
        LoginOnCaseBook()
        Assert.Contains("client: AfterClose(/tmp/escase/case1.xlsx)", Run("book Book2", "type A1 ""plain""", "close case1.xlsx"))
        Assert.Equal(1, Host.Xl.Workbooks.Count)
        Assert.Equal("Book2", Host.Xl.ActiveWorkbook.Name)
    End Sub

    <Fact>
    Public Sub PrintOfACaseBookNeedsThePrintItem()
        LoginOnCaseBook()
        Assert.Contains("client: AfterPrint()", Run("print"))
        Dim node As Xml.XmlElement = GetType(ESClient10.Connect).Assembly.GetType("ESClient10.CustomUIState").GetMethod("getNode", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, {"Menu_13"})
        node.SetAttribute("visible", "0")
        Dim out As String = Run("print")
        Assert.DoesNotContain("AfterPrint", out)
        Assert.Contains("dialog:", out)
        ' With the print item hidden, the print is refused with a dialog instead of reaching the
        ' client, so the count stays 1; setting IsPassEvent lets the next print through.
        Assert.Equal(1, Host.Xl.ActiveWorkbook.PrintCount)
        Host.AddIn.GetXlOperator().IsPassEvent = True
        Run("print")
        Assert.Equal(2, Host.Xl.ActiveWorkbook.PrintCount)
    End Sub

    <Fact>
    Public Sub SavesOfCaseBooksFollowTheVersion()
        LoginOnCaseBook()
        ' Saving under another path raises no OnSave, while a save in place raises it with the
        ' flag False and leaves the book marked saved.
        Assert.DoesNotContain("OnSave", Run("saveas /tmp/escase/other.xlsx"))
        Assert.Contains("client: OnSave(/tmp/escase/case1.xlsx, False)", Run("type A1 ""x""", "save"))
        Assert.True(Host.Xl.ActiveWorkbook.Saved)
    End Sub
End Class

''' <summary>
''' Repeats the save case under version 12.0, where the save is reported with the flag True and the
''' book stays unsaved.
''' </summary>
Public Class EventTests2007
    Inherits HostTest

    Public Sub New()
        MyBase.New("12.0")
    End Sub

    <Fact>
    Public Sub CaseBookSavesAreCancelledBeforeTheClientBefore2013()
        LoginOnCaseBook()
        Dim out As String = Run("type A1 ""x""", "save", "sheet Data")
        Assert.Contains("client: OnSave(/tmp/escase/case1.xlsx, True)", out)
        Assert.False(Host.Xl.ActiveWorkbook.Saved)
        Assert.DoesNotContain("OnSheetActivate", out)
    End Sub
End Class
