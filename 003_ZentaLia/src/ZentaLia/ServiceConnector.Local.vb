Imports System.Collections.ObjectModel

''' <summary>
''' The local console's end of the server's command protocol. The main window and the other
''' windows both consoles share queue their commands in SVC_Connector's stacks, as the remote
''' console does; here each command is run at once, in this process, by the server's own
''' dispatcher (ServiceBG.ProcessCommand2, and so its Service_/Waiter_ handlers), for a terminal
''' logged on as the administrator. The answers the handlers queue for that terminal are dropped:
''' the console already shares the server's state.
''' </summary>
Partial Friend Class ServiceConnector

    ''' <summary>
    ''' A stack whose every added command is run at once.
    ''' </summary>
    Friend Class CommandStack(Of T)
        Inherits Collection(Of T)
        Private ReadOnly Parent As ServiceConnector
        Friend Sub New(Parent As ServiceConnector)
            Me.Parent = Parent
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            Dim Info As Object = item
            Parent.Run(If(TypeOf Info Is CMD_Stack_info, CType(Info, CMD_Stack_info).CMD, CStr(Info)))
        End Sub
    End Class

    Friend ReadOnly CMD_Stack As New CommandStack(Of String)(Me)
    Friend ReadOnly CMD_Stack2 As New CommandStack(Of CMD_Stack_info)(Me)

    ''' <summary>
    ''' The terminal the commands come from: no socket, past the handshake and the logon, as the
    ''' administrator cashier.
    ''' </summary>
    Friend Terminal As Settings.ConnectedTerminalInfo = NewTerminal()

    Private Shared Function NewTerminal() As Settings.ConnectedTerminalInfo
        Return New Settings.ConnectedTerminalInfo(Nothing, 0) With {.HandShake = True, .GoodLogin = True, .ConnectTime = Now,
            .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE}
    End Function

    ''' <summary>
    ''' Runs one command (verb and fields joined by Chr(1)) through the server's dispatcher.
    ''' </summary>
    Friend Sub Run(Command As String)
        Try
            Dim Cashier As Settings.CashierInfo = MyCashier
            If IsNothing(Cashier) Then Exit Sub
            ' The terminal keeps the cashier it first found; a configuration read (a restore, an
            ' import) makes the cashiers anew, and the terminal is made anew for the current one.
            If Terminal.ParentCashier IsNot Cashier Then Terminal = NewTerminal()
            Terminal.ParentCashierGUID = Cashier.GUID
            Dim SBG As New ServiceBG With {.DSTterminal = Terminal}
            SBG.ProcessCommand2(Command.Split(ChrW(1)), Terminal)
            SyncLock Terminal.CMD_Stack
                Terminal.CMD_Stack.Clear()
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
