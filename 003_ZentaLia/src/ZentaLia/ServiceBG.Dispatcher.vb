Imports System.IO
Imports System.Threading

Namespace ZentaLia
Partial Class ServiceBG

#Region "Dispatcher"
    ''' <summary>
    ''' Handles what Read returned from a terminal: one message per element (a read may hold
    ''' several, split on Chr(0)). Before the handshake a message is plain text; after it, base64
    ''' of the text encrypted with the terminal's key. Each message is the verb and its fields
    ''' joined by Chr(1).
    ''' </summary>
    Friend Sub ProcessCommand(Terminal As ConnectedTerminalInfo, Messages As String())
        If IsNothing(Terminal) Or IsNothing(Messages) Then Exit Sub
        For Each Msg In Messages
            Try
                If IsNothing(Msg) Then Continue For
                Msg = Msg.Trim(ChrW(0), ChrW(13), ChrW(10))
                If Msg.Length = 0 Then Continue For
                Dim Text As String = Msg
                If Terminal.HandShake Then
                    Using MS As New MemoryStream(Convert.FromBase64String(Msg))
                        Text = Terminal.Crp.DecryptBinary(MS)
                    End Using
                End If
                If Text.Length = 0 Then Continue For
                ProcessCommand2(Text.Split(StartParams), Terminal)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs one command of a terminal. MyCommand(0) is the verb. HELLO starts the handshake; until
    ''' the handshake nothing else is taken, and until the logon only LOGON and PING. The list
    ''' requests are answered by this class; any other verb goes to ServiceBG_Core.Service_VERB on
    ''' this thread, or, when only a Waiter_VERB handler exists, to a Waiter_BG on its own thread.
    ''' An API client gets WAITER_BAD for a verb nothing handles.
    ''' </summary>
    Friend Sub ProcessCommand2(MyCommand As String(), Terminal As ConnectedTerminalInfo)
        Try
            If IsNothing(Terminal) OrElse IsNothing(MyCommand) OrElse MyCommand.Length = 0 Then Exit Sub
            Dim Verb As String = MyCommand(0).Trim(ChrW(0), " "c).ToUpper
            If Verb.Length = 0 Then Exit Sub
            MyCommand(0) = Verb
            Terminal.LastPingTime = Now
            If Not Terminal.HandShake Then
                If Verb = "HELLO" Then ProcessHandShake(MyCommand, Terminal)
                Exit Sub
            End If
            If Verb = "HELLO" Then Exit Sub
            If Not Terminal.GoodLogin And Verb <> "LOGON" And Verb <> "PING" Then Exit Sub
            Dim CIND As CashierInfo = If(Terminal.GoodLogin, Terminal.ParentCashier, Nothing)
            If Terminal.GoodLogin And IsNothing(CIND) Then Exit Sub

            Select Case Verb
                Case "GET_USERS"
                    GetUsersDiff(Terminal, MyCommand)
                Case "GET_GROUPS"
                    GetGroups(Terminal, MyCommand)
                Case "GET_TARIFS"
                    GetTarifs(Terminal, MyCommand)
                Case "GET_SCRIPTS"
                    GetScripts(Terminal, MyCommand)
                Case "GET_TELNET"
                    SendTelnet(Terminal, MyCommand)
                Case "GET_CASHIERS"
                    SendCashiers(Terminal, MyCommand)
                Case "GET_MIKROTIKS"
                    GetMikrotiks(Terminal, MyCommand)
                Case Else
                    If Waiter_BG.RunHandler(GetType(ServiceBG_Core), "Service_" & Verb, Terminal, Nothing, Me, MyCommand) Then Exit Select
                    If Not IsNothing(GetType(ServiceBG_Core).GetMethod("Waiter_" & Verb, Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.IgnoreCase)) Then
                        Dim WBG As New Waiter_BG(Terminal, MyCommand, Nothing) With {.Parent = Me}
                        Dim T As New Thread(AddressOf WBG.Go)
                        T.Start()
                        Exit Select
                    End If
                    If Terminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine And MyCommand.Length > 1 Then
                        Send(Terminal, "WAITER_BAD", {MyCommand(1), "Unknown command: " & Verb}, False)
                    End If
                    WriteToLog("[dbg] Unknown command " & Verb, False)
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If Not IsNothing(Terminal) AndAlso Terminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso MyCommand.Length > 1 Then
                Send(Terminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub
#End Region

End Class
End Namespace
