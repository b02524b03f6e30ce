Imports Microsoft.Win32

Public Class LoadTests
    Inherits HostTest

    <Fact>
    Public Sub AddInLoadsGivesRibbonAndUnloads()
        ' Loading through the host connects the add-in, serves ribbon XML with a Login label,
        ' reports the assembly folder as the install path and adds two tagged controls to the Cell
        ' menu.
        Assert.True(Host.AddIn.Connected())
        Assert.Contains("label=""Login""", CType(Host.AddIn, Microsoft.Office.Core.IRibbonExtensibility).GetCustomUI(""))
        Assert.Equal(IO.Path.GetDirectoryName(GetType(ESClient10.Connect).Assembly.Location), Host.AddIn.GetInstallPath())
        Assert.Equal(2, Host.Xl.CommandBars("Cell").Controls.Cast(Of Object).Count(Function(c) c.Tag = "CellSave" OrElse c.Tag = "CellHelp"))
        Assert.Equal(3, Host.Xl.CommandBars("Cell").Controls.Cast(Of Object).First(Function(c) c.Tag = "CellSave").FaceId)
        ' Unloading disconnects the add-in and removes the tagged Cell menu controls again.
        Host.Unload()
        Assert.False(Host.AddIn.Connected())
        Assert.Equal(0, Host.Xl.CommandBars("Cell").Controls.Cast(Of Object).Count(Function(c) c.Tag = "CellSave"))
    End Sub

    <Fact>
    Public Sub ConnectingRemovesTheAddInsRegistryValues()
        Dim addin As String = IO.Path.GetDirectoryName(GetType(ESClient10.Connect).Assembly.Location) & "\ES10Client.xll"
        Using mgr As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\16.0\Excel\Add-in Manager"),
              opts As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\16.0\Excel\Options")
            ' Seeds the entries Excel keeps for the XLL: a value named by its path under Add-in
            ' Manager, an OPEN value quoting that path, and an unrelated OPEN1 that must survive
            ' the connection.
            mgr.SetValue(addin, "")
            opts.SetValue("OPEN", """" & addin & """")
            opts.SetValue("OPEN1", "other.xla")
        End Using
        Dim h As New ExcelHost.Host
        h.Load()
        Using mgr As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\16.0\Excel\Add-in Manager"),
              opts As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\16.0\Excel\Options")
            Assert.Null(mgr.GetValue(addin))
            Assert.Null(opts.GetValue("OPEN"))
            Assert.Equal("other.xla", opts.GetValue("OPEN1"))
        End Using
        h.Unload()
    End Sub

    <Fact>
    Public Sub StartupAddsABlankBookOnlyForAHiddenExcelWithTheCompanionAddIn()
        ' A blank book is expected only in the first case, where Excel is hidden and a connected
        ' add-in carries the companion description; a visible Excel or another description adds
        ' none.
        For Each c In {New With {.visible = False, .desc = "Bridetro-client", .added = 1},
                       New With {.visible = True, .desc = "Bridetro-client", .added = 0},
                       New With {.visible = False, .desc = "other", .added = 0}}
            Dim xl As New Microsoft.Office.Interop.Excel.Application With {.Visible = c.visible}
            Dim self As New Microsoft.Office.Core.COMAddIn With {.Description = "ESClient10"}
            xl.COMAddIns.Add(New Microsoft.Office.Core.COMAddIn With {.Description = c.desc, .Connect = True})
            xl.COMAddIns.Add(self)
            Dim connect As Extensibility.IDTExtensibility2 = CreateObject("ESClient10.EsExcelAddIn")
            connect.OnConnection(xl, Extensibility.ext_ConnectMode.ext_cm_Startup, self, Nothing)
            connect.OnStartupComplete(Nothing)
            Assert.Equal(c.added, xl.Workbooks.Count)
            ' outerLogin with the sample state is expected to close that blank book again, leaving
            ' zero books in every case.
            CObj(connect).outerLogin(New ExcelHost.Host.Loader With {.ConnState = IO.File.ReadAllText(ConnState)})
            Assert.Equal(0, xl.Workbooks.Count)
            ' Logs out before the shutdown calls, so that each loop pass ends its add-in instance
            ' before the next one starts on a fresh Application.
            CObj(connect).GetXlOperator().logout()
            connect.OnBeginShutdown(Nothing)
            connect.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Next
    End Sub
End Class
