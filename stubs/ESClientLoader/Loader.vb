' Stand-in for ESClientLoader.exe, the client program that login starts. The real one logs in and
' calls back Connect.outerLogin; this one prints the arguments it was given and ends.
Module Loader
    Sub Main(ByVal args As String())
        Console.WriteLine("ESClientLoader: " & args.Length & " argument(s)")
        For i As Integer = 0 To args.Length - 1
            Console.WriteLine("  [" & i & "] " & args(i))
        Next
    End Sub
End Module
