' ExcelHost [script] [version]: loads the add-in as Excel does, runs the script (standard input
' when none is given) and unloads it. Like in Excel, the add-in runs where no managed program is
' the entry assembly: in an application domain of its own.
Module Program
    Sub Main(ByVal args As String())
        Dim excel As AppDomain = AppDomain.CreateDomain("Excel", Nothing, AppDomain.CurrentDomain.SetupInformation)
        excel.SetData("args", args)
        excel.DoCallBack(AddressOf RunExcel)
    End Sub

    Private Sub RunExcel()
        Dim args() As String = AppDomain.CurrentDomain.GetData("args")
        Dim host As New Host
        host.Load(If(args.Length > 1, args(1), "16.0"))
        Console.WriteLine("loaded: Excel " & host.Xl.Version & " Connected=" & host.AddIn.Connected())
        If args.Length > 0 Then
            Using r As New IO.StreamReader(args(0))
                host.Run(r)
            End Using
        Else
            host.Run(Console.In)
        End If
        host.Unload()
    End Sub
End Module
