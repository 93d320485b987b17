' The RouterOS API stand-in as a program: RouterOS.exe [port [user [password]]] (defaults 8728,
' admin, empty password). Prints each command it gets; runs until it is killed.
Module RouterOSMain
    Sub Main(Args As String())
        Dim Api As New RouterOSApi(If(Args.Length > 1, Args(1), "admin"), If(Args.Length > 2, Args(2), ""))
        Dim Port As Integer = Api.Start(If(Args.Length > 0, CInt(Args(0)), 8728))
        Console.WriteLine("RouterOS API stand-in on 127.0.0.1:" & Port)
        LoopbackServer.PrintForever(Api.Sentences)
    End Sub
End Module
