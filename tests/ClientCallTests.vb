''' <summary>
''' Runs scripted host commands and checks which add-in calls reach the client, read from the
''' "client: …" lines in the captured output. Most tests first log in on a case book through the
''' shared base helpers, then issue "call" commands and assert on the client method, its arguments
''' and the defaults it fills in. The remaining tests check three things: that calls are held back
''' before login or on a non-case book, that position arguments are taken from the active cell, and
''' how field addresses and the case-book check answer under different sheets and sessions.
''' </summary>
Public Class ClientCallTests
    Inherits HostTest

    <Fact>
    Public Sub ClientCallsReachTheClientOnACaseBook()
        LoginOnCaseBook()
        Dim out As String = Run("call SaveCase", "call ExecQuery ""q""", "call PopTree ""t""", "call NewWordReportByNo ""7""",
                                "call NewReportById ""9"" True", "call InsertColumn 1 2 3", "call DeleteRow 1 2 3", "call ExecUpdate ""u""",
                                "call NFS_createRemoteFolder ""/r""", "call NFS_listRemoteDir True True", "call PrintReport", "call ReturnWi")
        ' Several calls reach a client method with another name and extra defaults. For example,
        ' NewWordReportByNo "7" arrives as NewWordReport(7, 3), and InsertColumn 1 2 3 arrives as
        ' InsertRow(3, 1, 2, 3).
        For Each expected As String In {"SaveCase(False, False, True, False, False)", "ExecQuery(q)", "PopTree(t)", "NewWordReport(7, 3)",
                                        "NewReport(9, True, 3)", "InsertRow(3, 1, 2, 3)", "DeleteRC(2, 1, 2, 3)", "ExecUpdate(u)",
                                        "NFS_listRemoteDir(True, True)", "PrintReport(False)", "ReturnWi_VBA()"}
            Assert.Contains("client: " & expected, out)
        Next
        ' NFS_createRemoteFolder is not in the list above; it is checked only through its printed
        ' result, "/r".
        Assert.Contains("=> ""/r""", out)
    End Sub

    <Fact>
    Public Sub CallsAreHeldBackWithoutLoginOrOnOtherBooks()
        Run("newbook")
        Assert.DoesNotContain("client:", Run("call SaveCase", "call ExecQuery ""q""", "call NFS_listRemoteDir True True", "call NewReport ""r"""))
        ' Calls made before any login leave the add-in's state 0 reading False.
        Assert.False(Host.AddIn.GetState(0, False))
        ' Logs in, saves a new book as tmp1.xlsx, then opens another book and switches back, so
        ' the active book is a saved book that is not a case book.
        Run("login " & ConnState, "newbook", "saveas /tmp/escase/tmp1.xlsx", "newbook", "book tmp1.xlsx")
        Dim out As String = Run("call SaveCase", "call ExecProc ""p"" """"", "call ExecQuery "" """)
        Assert.DoesNotContain("client: SaveCase", out)
        ' On that non-case book ExecProc still reaches the client with an empty argument list,
        ' while SaveCase and ExecQuery with blank text do not.
        Assert.Contains("client: ExecProcedure(p, 0, [])", out)
        Assert.DoesNotContain("client: ExecQuery", out)
    End Sub

    <Fact>
    Public Sub ProcedureArgumentsAreCutAtTheFirstNothing()
        LoginOnCaseBook()
        ' The argument list stops at the first nothing, so "a" and 5 are sent and "x" is dropped.
        ' The empty second argument shows as 0 for ExecProc, and ExecQryProc shows 1 in that slot.
        Assert.Contains("client: ExecProcedure(p, 0, [a, 5])", Run("call ExecProc ""p"" """" ""a"" 5 nothing ""x"""))
        Assert.Contains("client: ExecProcedure(q, 1, [])", Run("call ExecQryProc ""q"" nothing """" nothing 5"))
        Dim out As String = Run("call GetByDBFunction ""f"" nothing """" 1 2")
        Assert.Contains("client: GetByDBFunction(f, [1, 2])", out)
        Assert.Contains("Rs = [1, 2]", out)
    End Sub

    <Fact>
    Public Sub MissingPositionsComeFromTheActiveCell()
        LoginOnCaseBook()
        Run("sheet Data", "select C4")
        ' With C4 active, the expected row 4 and column 3 match the active cell rather than the
        ' typed 0 and 5.
        Assert.Contains("client: AddLink(p, 1, 4, 3)", Run("call AddLink ""p"" 2 0 5"))
        ' When every position is given, the values pass through unchanged.
        Assert.Contains("client: AddPicture(p, 2, 3, 4)", Run("call AddPicture ""p"" 2 3 4"))
    End Sub

    <Fact>
    Public Sub FieldAddressNeedsASheetAndNamesAnotherSheet()
        LoginOnCaseBook()
        Dim address As String = ""
        ' A field lookup before a sheet is chosen fails and leaves address untouched.
        Assert.False(Host.AddIn.GetFieldAddress("Amount", address))
        Assert.False(Host.AddIn.checkUserLogin("localhost", 8080, "CaseDb", "alice"))
        LoginOnCaseBook()
        Run("sheet Data")
        Assert.True(Host.AddIn.GetFieldAddress("Amount", address))
        ' From the Data sheet the field resolves to an address qualified with its own sheet,
        ' Sheet1; from Sheet1 itself the expected address is the bare $B$3.
        Assert.Equal("Sheet1!$B$3", address)
        Run("sheet Sheet1")
        Assert.True(Host.AddIn.GetFieldAddress("Amount", address))
        Assert.Equal("$B$3", address)
        ' Copies the connection state with sid set to 0, so after logging in again the same field
        ' lookup fails.
        IO.File.WriteAllText(IO.Path.Combine(IO.Path.GetTempPath, "sid0.json"), IO.File.ReadAllText(ConnState).Replace("""sid"": 2", """sid"": 0"))
        Run("op logout", "login " & IO.Path.Combine(IO.Path.GetTempPath, "sid0.json"), "book case1.xlsx")
        Assert.False(Host.AddIn.GetFieldAddress("Amount", address))
        Assert.False(Host.AddIn.GetFieldAddress("Unknown", address))
    End Sub

    <Fact>
    Public Sub IsNotCaseBookAnswersFromTheRibbonWithoutAName()
        ' Before login the case-book path counts as not a case book. After login, the active book
        ' answers False without a path, and tmp1.xlsx still counts as not a case book.
        Assert.True(Host.AddIn.IsNotCaseBook("/tmp/escase/case1.xlsx"))
        LoginOnCaseBook()
        Assert.False(Host.AddIn.IsNotCaseBook())
        Assert.False(Host.AddIn.IsNotCaseBook("/tmp/escase/case1.xlsx"))
        Assert.True(Host.AddIn.IsNotCaseBook("/tmp/escase/tmp1.xlsx"))
    End Sub
End Class
