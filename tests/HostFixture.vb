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
