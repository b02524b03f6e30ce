' ExcelHost [script] [version]: loads the add-in as Excel does, runs the script (standard input
' when none is given) and unloads it.
Module Program
    Sub Main(ByVal args As String())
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
