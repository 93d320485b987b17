' Stands in for the billing programs that 001's watchdog looks for (EldaTor_core.exe, EldaTor.exe): notes its start in the file named by STUBS_LOG and runs until it is killed.
Module BillingProcess

    Sub Main()
        Dim args As String() = Environment.GetCommandLineArgs()
        Dim line As String = IO.Path.GetFileName(args(0))
        For i As Integer = 1 To args.Length - 1
            line &= " " & args(i)
        Next
        Dim log As String = Environment.GetEnvironmentVariable("STUBS_LOG")
        If Not String.IsNullOrEmpty(log) Then IO.File.AppendAllText(log, line & vbLf)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
