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
    ''' <summary>
    ''' Every handler in this module follows the same pattern. A cashier with the Administration
    ''' right gets a SET_... reply with the stored settings, then a WAITER reply carrying
    ''' MyCommand(1) so the client can release the matching wait. When CIND is Nothing or the right
    ''' is missing, nothing is sent at all, neither WAITER nor WAITER_BAD. MyCommand must hold at
    ''' least two elements.
    ''' </summary>
    Friend Sub Service_GET_BUSINESS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        ' The array order is the field order of the reply, and the terminal reads
                        ' the same positions. Inserting or reordering fields shifts every later
                        ' value on the client side.
                        AddArgsToString(Args, {Int(.UseBusinessRU), Int(.BusinessLogs)})
                    End With
                    ' Settings are sent before the confirmation, so by the time the client's wait
                    ' ends the values have already arrived.
                    SBG.Send(ConnectedTerminal, "SET_BUSINESS_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            ' This is reached if building the reply or either send throws. If only the WAITER send
            ' failed, the client may already hold the settings and still be told the request
            ' failed.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_INITPRO_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        ' The SMS text goes out as stored, while the flags before it pass through
                        ' Int.
                        AddArgsToString(Args, {Int(.UseInitPRO), Int(.InitPROLogs), Int(.InitPRO_SMSafterPay), .InitPRO_SMSafterPayText})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_INITPRO_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_KITONLINE_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        AddArgsToString(Args, {Int(.UseKITonline), Int(.KITonlineLogs), Int(.KITonline_SMSafterPay), .KITonline_SMSafterPayText})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_KITONLINE_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_PRODAMUS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim ProdamusIPList As String = .ProdamusAllowedIP.ToArray.MyJoin(";")
                        ' Replacing a Nothing result of MyJoin with an empty string keeps the IP
                        ' field in its position instead of breaking the reply.
                        If IsNothing(ProdamusIPList) Then ProdamusIPList = ""
                        Dim ProdamusGUIDList As New StringBuilder
                        ' Each GUID is followed by ';' and the trailing separators are cut off
                        ' below. Two GUIDs A and B give "A;B;" and then "A;B", and an empty list
                        ' gives "".
                        For Each k In MyParams.Prodamus_LinkedGUIDs
                            ProdamusGUIDList.Append(k & ";")
                        Next
                        ' TrimEnd here strips only trailing semicolons from the IP list. The
                        ' Onpay, Click2 and Privat24 handlers use Trim, which strips them at both
                        ' ends.
                        AddArgsToString(Args, {Int(.UseProdamus), .OnlinePayComm_Prodamus, Int(.UseProdamusIPFilter), ProdamusIPList.TrimEnd(";"), ProdamusGUIDList.ToString.TrimEnd(";"), Int(.UseProdamusStdTitle), .ProdamusTitle, .OnlinePayComm_Prodamus2})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PRODAMUS_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_ONPAY_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim OnpayIPList As String = .OnpayAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(OnpayIPList) Then OnpayIPList = ""
                        Dim OnpayGUIDList As New StringBuilder
                        For Each k In MyParams.Onpay_LinkedGUIDs
                            OnpayGUIDList.Append(k & ";")
                        Next
                        ' The reply has fourteen fields, with the IP list eleventh and the GUID
                        ' list twelfth. Trim removes semicolons at both ends of the IP list, and
                        ' TrimEnd removes only trailing ones from the GUID list.
                        AddArgsToString(Args, {.UseOnpay, .Onpay_Login, .Onpay_SecretCode, .Onpay_VerifyAddress, .Onpay_Email, .OnlinePayComm_Onpay, .OnlinePayComm_Onpay2, .Onpay_ProviderComission, .Onpay_MinPlat,
                                                .UseOnpayIPFilter, OnpayIPList.Trim(";"), OnpayGUIDList.ToString.TrimEnd(";"), Int(.UseOnpayStdTitle), .OnpayTitle})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_ONPAY_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_CLICK2_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim Click2IPList As String = .Click2AllowedIP.ToArray.MyJoin(";")
                        If IsNothing(Click2IPList) Then Click2IPList = ""
                        ' The first eight positions mirror the Privat24 reply: flag, commission,
                        ' IP filter flag, ident options, IP list, company ID, service ID, service
                        ' name.
                        AddArgsToString(Args, {.UseClick2, .OnlinePayComm_2Click, .UseClick2IPFilter, .Click2IdentOptions, Click2IPList.Trim(";"), .Click2CompanyID, .Click2ServiceID, .Click2ServiceName})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CLICK2_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_PRIVAT24_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim PrivatIPList As String = .Privat24AllowedIP.ToArray.MyJoin(";")
                        If IsNothing(PrivatIPList) Then PrivatIPList = ""
                        ' There are thirteen fields, with the ident options fourth, ahead of the
                        ' IP list. The web flag, token, title flag, title and minimum payment
                        ' follow the service name.
                        AddArgsToString(Args, {Int(.UsePrivat24), .OnlinePayComm_Privat24, Int(.UsePrivat24IPFilter), .PrivatIdentOptions, PrivatIPList.Trim(";"), .Privat24CompanyID, .Privat24ServiceID, .Privat24ServiceName,
                                               Int(.Privat24InWEB), .Privat24_Token, Int(.UsePrivat24StdTitle), .Privat24Title, .Privat24_MinPlat})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PRIVAT24_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_KASPI_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim KaspiIPList As String = .KASPIAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(KaspiIPList) Then KaspiIPList = ""
                        ' Unlike the Onpay, Click2 and Privat24 handlers, this one sends the IP
                        ' list untrimmed.
                        AddArgsToString(Args, {.UseKASPI, .OnlinePayComm_KASPI, .UseKASPIIPFilter, KaspiIPList})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_KASPI_PARAMS", Args.ToString)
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
                        Dim RNKBIPList As String = .RNKBAllowedIP.ToArray.MyJoin(";")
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
    Friend Sub Service_GET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        ' SBRF has its own list, OSMPAllowedIP_SBRF, separate from the plain OSMP
                        ' and Qiwi lists.
                        Dim SBRFIPList As String = .OSMPAllowedIP_SBRF.ToArray.MyJoin(";")
                        If IsNothing(SBRFIPList) Then SBRFIPList = ""
                        AddArgsToString(Args, {Int(.UseOSMP_SBRF), .OnlinePayComm_OSMP_SBRF, Int(.UseOSMPIPFilter_SBRF), SBRFIPList})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_OSMP2_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        ' The OSMP2 command reads the unsuffixed OSMP settings.
                        Dim OSMP2IPList As String = .OSMPAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(OSMP2IPList) Then OSMP2IPList = ""
                        AddArgsToString(Args, {.UseOSMP, .OnlinePayComm_OSMP, .UseOSMPIPFilter, OSMP2IPList})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_OSMP2_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_OSMP_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim OSMPIPList As String = .OSMPAllowedIP_Qiwi.ToArray.MyJoin(";")
                        If IsNothing(OSMPIPList) Then OSMPIPList = ""
                        ' Despite the OSMP name, this command sends the Qiwi settings, with the
                        ' provider ID as a fifth field. The unsuffixed OSMP settings go out under
                        ' SET_ONLINE_PAYMENT_OSMP2_PARAMS.
                        AddArgsToString(Args, {.UseQiwi, .OnlinePayComm_OSMP_Qiwi, .UseOSMPIPFilter_Qiwi, OSMPIPList, .OSMP_Qiwi_ProviderID})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_OSMP_PARAMS", Args.ToString)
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
                        AddArgsToString(Args, {.UseiDRAM, .OnlinePayComm_iDRAM, .UseiDRAMIPFilter, iDRAMIPList})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_IDRAM_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_SMS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Args As New System.Text.StringBuilder
                    With MyParams
                        Dim SMSPaymentParams As String = .SmsPaymentParams.ToArray.MyJoin("-*/")
                        If IsNothing(SMSPaymentParams) Then SMSPaymentParams = ""
                        Dim SMSPaymentReplacedChars As String = .SmsPaymentReplacedChars.ToArray.MyJoin("-*/")
                        If IsNothing(SMSPaymentReplacedChars) Then SMSPaymentReplacedChars = ""
                        Dim SMSPaymentRemovedChars As String = .SmsPaymentRemovedChars.ToArray.MyJoin("-*/")
                        If IsNothing(SMSPaymentRemovedChars) Then SMSPaymentRemovedChars = ""

                        Dim SMSPaymentTrustedSenders As String = .SmsPaymentTrustedSenders.ToArray.MyJoin("-*/")
                        If IsNothing(SMSPaymentTrustedSenders) Then SMSPaymentTrustedSenders = ""

                        ' There are thirteen fields. The joined trusted senders are eighth,
                        ' followed by the parameter list, the replaced characters and the removed
                        ' characters, then the port and the comment.
                        AddArgsToString(Args, {.UseSMSPayment, .OnlinePayComm_SMS, .SmsPaymentReadInterval, .SmsPaymentKeyWord, .SmsPaymentDeleteSmsAfterRead,
                                               .SmsPaymentLimit, .SMSPaymentPIN, SMSPaymentTrustedSenders, SMSPaymentParams, SMSPaymentReplacedChars, SMSPaymentRemovedChars, .SmsPayment_Port, .SMSPaymentComment})
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_SMS_PARAMS", Args.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
