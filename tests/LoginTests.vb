''' <summary>
''' Exercises the login life cycle: the login callback, loading a connection state through the
''' script host, the ribbon and Excel settings that login changes, and logout restoring them. It
''' also checks how checkUserLogin compares host, port, database and user according to the state's
''' IsLocalHost flag. A last test expects login to fail with a dialog when the loader program is
''' absent.
''' </summary>
Public Class LoginTests
    Inherits HostTest

    <Fact>
    Public Sub LoginCallbackSetsUpTheClientAndLogoutUndoesIt()
        Assert.True(Host.AddIn.login("srv", 8080, "CaseDb", "alice", "pw"))
        Dim out As String = Run("login " & ConnState, "ribbon")
        Assert.Contains("client: SetExcelOpt(xlOperator)", out)
        Assert.Contains("id=""Case_C02""", out)
        Assert.Contains("ShtCut1 label=T01 visible=True", out)
        Assert.Contains("RuleCut1 label=Check totals visible=True", out)
        Assert.Contains("MenuDesign2007 label=Design visible=True", out)
        Assert.Equal(0, Host.Xl.Workbooks.Count)
        ' While logged in, Enter moves right and the formula bar is hidden; logout restores the
        ' downward move and the formula bar.
        Assert.Equal(Microsoft.Office.Interop.Excel.XlDirection.xlToRight, Host.Xl.MoveAfterReturnDirection)
        Assert.False(Host.Xl.DisplayFormulaBar)
        ' A second login while already logged in is refused.
        Assert.False(Host.AddIn.login("srv", 8080, "CaseDb", "alice", "pw"))

        out = Run("op logout", "ribbon")
        Assert.DoesNotContain("Case_C02", out)
        Assert.Contains("ShtCut1 label=Shortcut visible=False", out)
        Assert.Contains("RuleCut1 label=Rule cut visible=False", out)
        Assert.Contains("MenuDesign2007 label=Design visible=False", out)
        Assert.Equal(Microsoft.Office.Interop.Excel.XlDirection.xlDown, Host.Xl.MoveAfterReturnDirection)
        Assert.True(Host.Xl.DisplayFormulaBar)
        Assert.False(Host.AddIn.checkUserLogin("localhost", 8080, "CaseDb", "alice"))
    End Sub

    <Fact>
    Public Sub LogoutGivesExcelBackItsMenusAndKeys()
        ' Copied before login so that the key map after logout can be compared with the original.
        Dim keys As New Dictionary(Of String, String)(Host.Xl.KeyMap)
        LoginOnCaseBook()
        Assert.True(Host.Xl.CommandBars.DisableCustomize)
        Run("op logout")
        Assert.False(Host.Xl.CommandBars.DisableCustomize)
        Assert.Equal(keys, Host.Xl.KeyMap)
    End Sub

    <Fact>
    Public Sub CheckUserLoginSkipsTheServerOnlyForLocalHost()
        Assert.False(Host.AddIn.checkUserLogin("localhost", 8080, "CaseDb", "alice"))
        Run("login " & ConnState)
        ' With IsLocalHost true the host name is not matched, but a different port or user still
        ' fails.
        Assert.True(Host.AddIn.checkUserLogin("elsewhere", 8080, "casedb", "ALICE"))
        Assert.False(Host.AddIn.checkUserLogin("elsewhere", 8081, "casedb", "ALICE"))
        Assert.False(Host.AddIn.checkUserLogin("elsewhere", 8080, "casedb", "bob"))

        Dim remote As String = IO.Path.Combine(IO.Path.GetTempPath, "remote.json")
        IO.File.WriteAllText(remote, IO.File.ReadAllText(ConnState).Replace("""IsLocalHost"": true", """IsLocalHost"": false"))
        Run("op logout", "login " & remote)
        ' With IsLocalHost false the host has to be localhost, which is matched here in upper
        ' case.
        Assert.False(Host.AddIn.checkUserLogin("elsewhere", 8080, "casedb", "ALICE"))
        Assert.True(Host.AddIn.checkUserLogin("LOCALHOST", 8080, "casedb", "ALICE"))
        ' Unloading while still logged in tells the client to close Excel.
        Host.Unload()
        Assert.Contains("client: CloseExcel()", Output)
    End Sub

    <Fact>
    Public Sub LoginKeepsTheOpenBookAndShowsErrorWhenLoaderIsMissing()
        Run("newbook")
        Assert.True(Host.AddIn.login("srv", 8080, "CaseDb", "alice", "pw"))
        Run("login " & ConnState)
        Assert.Equal(1, Host.Xl.Workbooks.Count)
        Run("op logout")

        ' Hides the loader beside the tests; the Finally puts it back so that later tests can log
        ' in.
        IO.File.Move("ESClientLoader.exe", "ESClientLoader.bak")
        Try
            Assert.False(Host.AddIn.login("srv", 8080, "CaseDb", "alice", "pw"))
            Assert.Contains("dialog:", Output)
        Finally
            IO.File.Move("ESClientLoader.bak", "ESClientLoader.exe")
        End Try
    End Sub
End Class

Public Class LoginTests2003
    Inherits HostTest

    Public Sub New()
        MyBase.New("11.0")
    End Sub

    <Fact>
    Public Sub LoginAndLogoutRunWithoutRibbon()
        ' Clears the static ribbon reference so that the 11.0 run has no ribbon UI to refresh
        ' during login and logout.
        AddInField("RibbonXControl", "myRibbonUI").SetValue(Nothing, Nothing)
        Run("login " & ConnState)
        Assert.True(Host.AddIn.checkUserLogin("any", 8080, "casedb", "ALICE"))
        Run("op logout")
        Assert.False(Host.AddIn.checkUserLogin("any", 8080, "casedb", "ALICE"))
        Assert.DoesNotContain("error:", Output)
    End Sub
End Class
