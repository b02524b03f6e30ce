Public Class LoadTests
    Inherits HostTest

    <Fact>
    Public Sub AddInLoadsGivesRibbonAndUnloads()
        Assert.True(Host.AddIn.Connected())
        Assert.Contains("Button_Click", CType(Host.AddIn, Microsoft.Office.Core.IRibbonExtensibility).GetCustomUI(""))
        Host.Unload()
        Assert.False(Host.AddIn.Connected())
    End Sub
End Class
