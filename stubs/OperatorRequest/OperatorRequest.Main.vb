' The operator's SOAP service stand-in as a program: OperatorRequest.exe [port [domain=ip ...]]
' (default port 8791); each argument is a register entry. Runs until it is killed.
Module OperatorRequestMain
    Sub Main(Args As String())
        Dim Service As New OperatorRequestService
        For Each A In Args.Skip(1)
            Dim P As String() = A.Split("="c)
            Service.Entries.Add(New KeyValuePair(Of String, String)(P(0), If(P.Length > 1, P(1), "")))
        Next
        Console.WriteLine(Service.Start(If(Args.Length > 0, CInt(Args(0)), 8791)))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
