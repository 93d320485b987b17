' Answers three terminal requests for online-service settings by reading the shared MyParams and
' sending the values back to the requesting terminal. Each handler runs only for a non-null
' cashier holding Administration permission; otherwise it returns without sending any reply. An
' allowed request gets a SET_ command carrying values packed by AddArgsToString, followed by a
' WAITER acknowledgement with MyCommand(1) and True. Any exception instead sends WAITER_BAD with
' MyCommand(1) and False, and logs the error.
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports System.IO.Ports
Imports System.Text
Imports System.Data.SqlClient
Imports System.Web
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports MySqlConnector
Imports EldaTor.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_GET_KITONLINE_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        ' The three KIT online flags pass through Int before packing, while the
                        ' SMS text is appended last unchanged; the payment handlers below pack
                        ' their flags without Int.
                        AddArgsToString(Args, {Int(.UseKITonline), Int(.KITonlineLogs), Int(.KITonline_SMSafterPay), .KITonline_SMSafterPayText})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_KITONLINE_PARAMS", Args.ToString)
                    ' The acknowledgement is sent after the SET_ message, so the terminal receives
                    ' the values before being told the request completed.
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_RNKB_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        ' The allowed addresses are joined with semicolons so the whole list fits
                        ' into one packed argument.
                        Dim RNKBIPList As String = .RNKBAllowedIP.ToArray.MyJoin(";")
                        ' The code treats MyJoin as able to return Nothing; substituting an empty
                        ' string keeps a fourth argument present.
                        If IsNothing(RNKBIPList) Then RNKBIPList = ""
                        AddArgsToString(Args, {.UseRNKB, .OnlinePayComm_RNKB, .UseRNKBIPFilter, RNKBIPList})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_RNKB_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_IDRAM_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim iDRAMIPList As String = .iDRAMAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(iDRAMIPList) Then iDRAMIPList = ""
                        ' Same four-field layout as the RNKB handler: use flag, the
                        ' OnlinePayComm_iDRAM value, the filter switch, then the joined address
                        ' list.
                        AddArgsToString(Args, {.UseiDRAM, .OnlinePayComm_iDRAM, .UseiDRAMIPFilter, iDRAMIPList})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_IDRAM_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            ' The failure reply carries the same MyCommand(1) value as a success would, with False
            ' instead of True.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
