' Handles a remote command that registers a router connection. After cashier, permission and
' terminal-type checks, it adds an entry to MyParams.ConnectParams only if none matches the IP and
' port, then replies; failed checks send no reply.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports MikroTikHostSpot
Imports MySqlConnector
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "Declaration"


    Friend Sub Service_ADD_ROUTER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If MyCommand.Length > 1 Then
                            ' Command fields are positional: 1 is the request id echoed back, 2
                            ' the name, 3 the IP and 4 the port. A negative index means no match.
                            Dim A = FindIndexCore.FindTikIndex(MyCommand(3), CInt(MyCommand(4)), False)
                            If A < 0 Then
                                Dim Conn As New Settings.Connection(0) With {.GUID = 0}
                                Conn.ConnectionName = MyCommand(2)
                                Conn.IP = MyCommand(3)
                                Conn.Port = CInt(MyCommand(4))
                                MyParams.ConnectParams.Add(Conn)
                                WriteActionLog(InitiatorAction.MikroTikAdd, InitiatorType.CashierAPI, CIND.GUID, Conn.GUID, Nothing, "", "", "")
                            End If
                            ' Success is reported even when a matching entry already existed.
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                            ' This is set whether or not an entry was added.
                            NeedToResend_MikroTiks = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' Any exception, such as a port CInt cannot convert, is answered with the request
                ' id, message and stack trace.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


#End Region

End Module
End Namespace
