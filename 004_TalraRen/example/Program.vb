''' <summary>
''' Example of the API library: connects to a billing server, lists its clients and tariffs, adds
''' a client, pays to him, reads his balance back, removes him and closes.
''' Usage: Example.exe host:port login password
''' </summary>
Module Program

    Function Main(Args As String()) As Integer
        If Args.Length < 3 OrElse Not Args(0).Contains(":") Then
            Console.WriteLine("Usage: Example.exe host:port login password")
            Return 2
        End If
        ' The library logs its errors (a refused command among them) to the trace listeners.
        Trace.Listeners.Add(New ConsoleTraceListener)
        Dim Server = Args(0).Split(":"c)
        Dim Api As API
        Try
            Api = New API(Server(0), CInt(Server(1)), Args(1), Args(2))
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
        Try
            Console.WriteLine("Clients:")
            For Each C In Api.GetClients()
                Console.WriteLine($"  {C.GUID}  {C.Authorize.Name}  {C.Billing.Money}  {C.Billing.Tariff?.Name}")
            Next
            Console.WriteLine("Tariffs:")
            Dim Tariffs = Api.GetTariffs()
            For Each T In Tariffs
                Console.WriteLine($"  {T.GUID}  {T.Name}")
            Next

            Dim Login = "example" & Now.ToString("HHmmss")
            Dim NewClient = Api.AddClient("Example client " & Login, Login, "pass" & Now.ToString("ss"), "10.10.10." & (Now.Second + 10), "", Tariffs.FirstOrDefault)
            If IsNothing(NewClient) Then Console.WriteLine("The client was not added.") : Return 1
            Console.WriteLine($"Added: {NewClient.GUID}  {NewClient.Authorize.Name}  balance {NewClient.Billing.Money}")
            Console.WriteLine($"Payment of 150: {NewClient.Billing.AddCash(150, "Example payment")}")
            Console.WriteLine($"Balance read back: {Api.GetClients(NewClient.GUID).Billing.Money}")
            Console.WriteLine($"Removed: {NewClient.Remove()}")
            Return 0
        Finally
            Api.Close()
        End Try
    End Function

End Module
