' The Smotreshka TV operator's subscriptions API stand-in as a program:
' TVProvider.exe [port [id=name=channel,channel …]] (default port 8793); each argument is a package
' with its channels. Prints each address it is asked; runs until it is killed.
Module TVProviderMain
    Sub Main(Args As String())
        Dim Proxy As New TVProviderProxy
        For Each A In Args.Skip(1)
            Dim P As String() = A.Split("="c)
            Proxy.Packages.Add(Tuple.Create(P(0), If(P.Length > 1, P(1), P(0)), If(P.Length > 2, P(2).Split(","c), New String() {})))
        Next
        Console.WriteLine("TV operator stand-in (HTTP proxy) on " & Proxy.Start(If(Args.Length > 0, CInt(Args(0)), 8793)))
        LoopbackServer.PrintForever(Proxy.Asked)
    End Sub
End Module
