' Stands in for the Windows service commands net and sc: notes the command line it was given in the file named by STUBS_LOG and exits 0.
Module ServiceCommands

    Function Main() As Integer
        Dim args As String() = Environment.GetCommandLineArgs()
        Dim line As String = IO.Path.GetFileName(args(0))
        For i As Integer = 1 To args.Length - 1
            line &= " " & args(i)
        Next
        Dim log As String = Environment.GetEnvironmentVariable("STUBS_LOG")
        If Not String.IsNullOrEmpty(log) Then IO.File.AppendAllText(log, line & vbLf)
        Return 0
    End Function

End Module
