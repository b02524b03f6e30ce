<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Loads the add-in through the host example, as Excel does, and captures what is printed.
''' </summary>
Public MustInherit Class HostTest
    Implements IDisposable

    Protected ReadOnly Host As New ExcelHost.Host
    Private ReadOnly m_oOut As New IO.StringWriter
    Private ReadOnly m_oOldOut As IO.TextWriter = Console.Out

    Protected Sub New(Optional ByVal version As String = "16.0")
        Console.SetOut(m_oOut)
        Host.Load(version)
    End Sub

    ''' <summary>
    ''' Runs script lines and returns what they printed.
    ''' </summary>
    Protected Function Run(ByVal ParamArray lines() As String) As String
        Dim start As Integer = m_oOut.GetStringBuilder.Length
        For Each l As String In lines
            Host.Exec(l)
        Next
        Return m_oOut.ToString.Substring(start)
    End Function

    Protected Const ConnState As String = "../../../../examples/ExcelHost/connstate.json"

    ''' <summary>
    ''' A field of one of the add-in's own modules, such as modAddin.g_bIsWps.
    ''' </summary>
    Protected Shared Function AddInField(ByVal typeName As String, ByVal name As String) As Reflection.FieldInfo
        Return GetType(ESClient10.Connect).Assembly.GetType("ESClient10." & typeName).GetField(name, Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
    End Function

    ''' <summary>
    ''' Logs in with the sample connection state, where /tmp/escase/case1.xlsx is a case book, and
    ''' makes that book active.
    ''' </summary>
    Protected Function LoginOnCaseBook(Optional ByVal json As String = ConnState) As String
        Return Run("login " & json, "newbook", "saveas /tmp/escase/case1.xlsx", "newbook", "book case1.xlsx")
    End Function

    Protected ReadOnly Property Output As String
        Get
            Return m_oOut.ToString
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Host.Unload()
        Finally
            Console.SetOut(m_oOldOut)
        End Try
    End Sub
End Class
