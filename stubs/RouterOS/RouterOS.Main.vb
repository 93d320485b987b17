' The RouterOS API stand-in as a program: RouterOS.exe [port [user [password]]] (defaults 8728,
' admin, empty password). Prints each command it gets; runs until it is killed.
Module RouterOSMain
    Sub Main(Args As String())
        Dim Api As New RouterOSApi(If(Args.Length > 1, Args(1), "admin"), If(Args.Length > 2, Args(2), ""))
        Dim Port As Integer = Api.Start(If(Args.Length > 0, CInt(Args(0)), 8728))
        Console.WriteLine("RouterOS API stand-in on 127.0.0.1:" & Port)
        Dim Shown As Integer = 0
        Do
            Threading.Thread.Sleep(500)
            SyncLock Api.Sentences
                For i = Shown To Api.Sentences.Count - 1
                    Console.WriteLine(Api.Sentences(i))
                Next
                Shown = Api.Sentences.Count
            End SyncLock
        Loop
    End Sub
End Module
