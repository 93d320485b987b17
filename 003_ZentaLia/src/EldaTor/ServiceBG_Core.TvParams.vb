' Handlers that let an administrator's terminal read and change the online-payment and TV-service
' settings held in the shared MyParams object. Each handler gets the terminal, the ServiceBG
' sender, the split command array and the cashier, and does nothing when the cashier is Nothing or
' lacks the needed permission; no reply is sent in that case. GET handlers pack fields with
' AddArgsToString into one string, send it under a SET_ command name, and then send WAITER with
' MyCommand(1) and True; on an exception they send WAITER_BAD and log. SET handlers overwrite
' MyParams from positional command parts and persist with WriteWEBConfig(True), while UPDATE and
' REFRESH handlers only raise flags or start a worker thread.
Imports MySqlConnector
Imports System.Runtime.CompilerServices
Imports System.IO.Compression
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports EldaTor.Settings
Imports EldaTor.User
Imports EldaTor.User.BillingInfo.ScheduledPayingInfo
Imports EldaTor.User.CashBoxInfo.RefillsInfo
Imports EldaTor.MySQL_Core
Imports EldaTor.FuncWithReturn
Imports EldaTor.Core_Base
Imports Newtonsoft.Json
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports OpenPop.Common.Logging
Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "WAITERS"

#Region "ADMINISTRATION"

    ''' <summary>
    ''' Replies with the e-mail payment settings; it needs Administration permission and reads
    ''' MyParams only.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim retstr As New System.Text.StringBuilder
                    With MyParams
                        Dim txt1 As String = JsonConversionExtensions.MyJoin(.EmailPaymentParams.ToArray, "-*/")
                        If IsNothing(txt1) Then txt1 = ""
                        Dim txt2 As String = JsonConversionExtensions.MyJoin(.EmailPaymentReplacedChars.ToArray, "-*/")
                        If IsNothing(txt2) Then txt2 = ""
                        Dim txt3 As String = JsonConversionExtensions.MyJoin(.EmailPaymentRemovedChars.ToArray, "-*/")
                        If IsNothing(txt3) Then txt3 = ""
                        Dim txt4 As String = JsonConversionExtensions.MyJoin(.EmailPaymentTrustedSenders.ToArray, "-*/")
                        If IsNothing(txt4) Then txt4 = ""


                        AddArgsToString(retstr, {.UseEmailPayment, .OnlinePayComm_Email, .EmailPaymentPOP3_Login,
                                                 .EmailPaymentPOP3_Pass, .EmailPaymentPOP3_Port,
                                                 .EmailPaymentPOP3_Srv,
                                                 .EmailPaymentPOP3_SSL, .EmailPaymentReadInterval,
                                                 JsonConversionExtensions.MyJoin(.EmailPaymentTrustedSenders.ToArray, ", "),
                                                 .EmailPaymentKeyWord,
                                                 .EmailPaymentDeleteMailAfterRead, .EmailPaymentLimit,
                                                 txt1, txt2, txt3, txt4,
                                                 .EmailPaymentComment, .EmailPaymentMinPayment})

                        ' The data message is sent before WAITER, so the terminal has the
                        ' parameters by the time the request identified by MyCommand(1) is
                        ' reported finished.
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_EMAIL_PARAMS", {retstr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ' Failure is reported with the same MyCommand(1) identifier and False, then logged.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the QIWI box settings in the same GET pattern: data message first, then WAITER.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_QIWIBOX_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim retstr As New System.Text.StringBuilder

                    With MyParams
                        Dim s1 As New System.Text.StringBuilder
                        ' Builds a ";"-terminated list of linked GUIDs. For example, GUIDs 5 and 7
                        ' give "5;7;", and TrimEnd below turns that into "5;7". An empty
                        ' collection gives "".
                        For Each item In MyParams.QiwiBox_LinkedGUIDs
                            s1.Append(item & ";")
                        Next
                        ' The standard-title flag goes through Int rather than as a Boolean,
                        ' unlike UseQiwiBox at the front of the list.
                        AddArgsToString(retstr, {.UseQiwiBox, .OnlinePayComm_QIWI, .QiwiPurse, .QiwiBox_ID,
                                                 s1.ToString.TrimEnd(";"c),
                                                 Int(.UseQiwiBoxStdTitle), .QiwiBoxTitle})
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_QIWIBOX_PARAMS", {retstr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the PayPlug settings, including the IP filter list and linked GUIDs.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_PAYPLUG_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim retstr As New System.Text.StringBuilder

                    With MyParams
                        ' Allowed IPs are joined with ";", and a Nothing result becomes "".
                        ' Trim(";"c) below removes separators at both ends, whereas the GUID list
                        ' only loses its trailing one.
                        Dim txt1 As String = JsonConversionExtensions.MyJoin(.PayPlugAllowedIP.ToArray, ";")
                        If IsNothing(txt1) Then txt1 = ""
                        Dim s3 As New System.Text.StringBuilder
                        For Each item In MyParams.PayPlug_LinkedGUIDs
                            s3.Append(item & ";")
                        Next
                        ' Field order is key, shop, two comment values, minimum payment, iframe
                        ' flag, filter flag, IP list, GUID list, title flag as Int, then title.
                        AddArgsToString(retstr, {.UsePayplug, .PayPlug_KEY, .PayPlug_Shop, .OnlinePayComm_PayPlug,
                                                 .OnlinePayComm_PayPlug2, .PayplugMinPlat, .PayPlug_PayInIframe,
                                                 .UsePayPlugIPFilter, txt1.Trim(";"c), s3.ToString.TrimEnd(";"c),
                                                Int(.UsePayPlugStdTitle), .PayPlugTitle})

                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PAYPLUG_PARAMS", {retstr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the Payeer settings. The structure matches the PayPlug handler, but the field
    ''' order differs: shop ID, key and the iframe flag come before the minimum payment and
    ''' comments.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_PAYEER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim retstr As New System.Text.StringBuilder

                    With MyParams
                        ' Same IP-list handling as for PayPlug: joined with ";", Nothing replaced
                        ' by "", and later trimmed at both ends.
                        Dim txt1 As String = JsonConversionExtensions.MyJoin(.PayeerAllowedIP.ToArray, ";")
                        If IsNothing(txt1) Then txt1 = ""
                        Dim s1 As New System.Text.StringBuilder
                        For Each item In MyParams.Payeer_LinkedGUIDs
                            s1.Append(item & ";")
                        Next
                        AddArgsToString(retstr, {.EnablePayWithPayeer, .PayeerShopID, .PayeerShopKey, .PayInIframe,
                                                 .PayeerMinPlat, .OnlinePayComm_Payeer, .OnlinePayComm_Payeer2,
                                                 .UsePayeerIPFilter, txt1.Trim(";"c), s1.ToString.TrimEnd(";"c),
                                                Int(.UsePayeerStdTitle), .PayeerTitle})

                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PAYEER_PARAMS", {retstr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only sets NeedToUpdate_Yandexes, and only when SVCc exists. No reply is sent, so whatever
    ''' reads the flag does the actual work.
    ''' </summary>
    Friend Sub Service_UPDATE_YANDEXES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If Not IsNothing(SVCc) Then NeedToUpdate_Yandexes = True
                End If
            End If
        Catch ex As Exception
            ' Unlike the GET handlers, the catch sends no WAITER_BAD. The caller gets no answer
            ' either way.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same flag-only pattern as the Yandex handler, for NeedToUpdate_LiqPays; SVCc must be
    ''' non-Nothing.
    ''' </summary>
    Friend Sub Service_UPDATE_LIQPAYS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If Not IsNothing(SVCc) Then NeedToUpdate_LiqPays = True
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged; nothing is sent back.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

#Region "OmegaTV"

    ''' <summary>
    ''' Needs EditClient rather than Administration. The work runs in Waiter_BG.Go on a new thread,
    ''' so this handler returns at once and sends nothing itself on success.
    ''' </summary>
    Friend Sub Service_REFRESH_OMEGA_TV_CODE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    Dim WT As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim WThread As New Thread(AddressOf WT.Go)
                    WThread.Start()
                End If
            End If
        Catch ex As Exception
            ' WAITER_BAD here covers only failures while creating or starting the thread, not
            ' failures inside the thread.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the Omega TV settings from MyCommand(1) to MyCommand(7) in that order and persists
    ''' them. No WAITER reply is sent.
    ''' </summary>
    Friend Sub Service_SET_TV_OMEGA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim retstr As New System.Text.StringBuilder
                    With MyParams
                        ' This must run before the next line overwrites UseOmegaTV. Not has lower
                        ' precedence than =, so this is Not (old = new). For example, old False
                        ' and command "True" give True, which requests a service refresh. Sending
                        ' the same value again gives False.
                        MyParams.Refresh_OmegaTV_Services = Not .UseOmegaTV = CBool(MyCommand(1))
                        .UseOmegaTV = CBool(MyCommand(1))
                        .OmegaTV_PrivateKey = MyCommand(2)
                        .OmegaTV_PublicKey = MyCommand(3)
                        .OmegaTV_By_Client = CBool(MyCommand(4))
                        .OmegaTVNeedFIO = CBool(MyCommand(5))
                        .Omega_Logs = CBool(MyCommand(6))
                        ' Surrounding spaces and any trailing "/" are removed, so a URL entered as
                        ' " base/ " is stored as "base".
                        .OmegaTV_API_URL = MyCommand(7).Trim.TrimEnd("/"c)
                        ' The stored channel and subscription MD5 values and LastOmegaTVRef are
                        ' reset together with every settings change, whether or not the keys
                        ' changed.
                        .OmegaTVChannelsMD5 = ""
                        .OmegaTVSubscriptionsMD5 = ""
                        .LastOmegaTVRef = Nothing
                        ' Runs only after all fields are assigned. A failing CBool or a short
                        ' command array throws earlier, so nothing is written to the config.
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the Omega TV settings. The seven fields follow the same order that the SET
    ''' handler reads from MyCommand(1) to MyCommand(7), with Booleans sent through Int.
    ''' </summary>
    Friend Sub Service_GET_TV_OMEGA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim retstr As New System.Text.StringBuilder
                    With MyParams
                        AddArgsToString(retstr, {Int(.UseOmegaTV), .OmegaTV_PrivateKey, .OmegaTV_PublicKey,
                                             Int(.OmegaTV_By_Client), Int(.OmegaTVNeedFIO), Int(.Omega_Logs),
                                             .OmegaTV_API_URL})
                        SBG.Send(ConnectedTerminal, "SET_TV_OMEGA_PARAMS", {retstr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Requests a channel refresh by setting the flag and clearing LastOmegaTVRef. It neither
    ''' persists the config nor replies.
    ''' </summary>
    Friend Sub Service_REFRESH_TV_OMEGA_CHANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.Refresh_OmegaTV_Services = True
                    MyParams.LastOmegaTVRef = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region

#Region "SweetTV"
    ''' <summary>
    ''' Stores the Sweet TV settings. It rebuilds SweetYBase from MyCommand(6) and renumbers
    ''' services from MyCommand(7), rewriting every user reference to a renumbered service. No
    ''' WAITER reply is sent.
    ''' </summary>
    Friend Sub Service_SET_TV_SWEET_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim retstr As New System.Text.StringBuilder
                    With MyParams
                        .UseSweetTV = CBool(MyCommand(1))
                        .Sweet_By_Client = CBool(MyCommand(2))
                        .SweetTVNeedFIO = CBool(MyCommand(3))
                        .Sweet_Salt = MyCommand(4)
                        .Sweet_PartnerID = MyCommand(5)
                        ' The list is cleared before parsing, so MyCommand(6) replaces it
                        ' wholesale rather than merging. An empty MyCommand(6) leaves it empty.
                        MyParams.SweetYBase.Clear()

                        'пробигаем по базе
                        Dim s1() As String = MyCommand(6).Split("^"c)
                        ' Entries have the form "name~id". Entries without "~", or with a
                        ' non-numeric id, are skipped. For example, "A~10^B~x^" adds only A: "B~x"
                        ' fails IsNumeric, and the empty piece after the last "^" has no "~". The
                        ' TrinitYBaseInfo type is used for Sweet entries as well.
                        For Each st1 As String In s1
                            Dim s2() As String = st1.Split("~"c)
                            If s2.Length > 1 Then
                                If IsNumeric(s2(1)) Then
                                    Dim myYinfo As New TrinitYBaseInfo(s2(0), s2(1))
                                    If Not IsNothing(myYinfo) Then MyParams.SweetYBase.Add(myYinfo)
                                End If
                            End If
                        Next

                        ' MyCommand(7) holds "old~new" pairs, both numeric. Each number gets the
                        ' "128506" prefix to form a full GUID. For example, "3~4" looks up service
                        ' 1285063 and renumbers it to 1285064.
                        Dim s2_() As String = MyCommand(7).Split("^"c)
                        For Each st1_ As String In s2_
                            Dim s21() As String = st1_.Split("~"c)
                            If s21.Length > 1 Then
                                ' And evaluates both IsNumeric calls. A value that passes
                                ' IsNumeric but cannot be converted after the prefix is joined
                                ' makes CLng throw, which ends the handler in the catch and skips
                                ' WriteWEBConfig.
                                If IsNumeric(s21(0)) And IsNumeric(s21(1)) Then
                                    Dim IndexInfo As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng("128506" & s21(0)))
                                    ' Pairs whose old GUID matches no service are ignored, and no
                                    ' user data is touched for them.
                                    If Not IsNothing(IndexInfo) Then
                                        Dim PrevGUID As Long = IndexInfo.GUID
                                        Dim NewSweetGUID As Long = CLng("128506" & s21(1))
                                        ' Every user's current services and scheduled payments
                                        ' that point at the old GUID are retargeted to the new one
                                        ' before the service itself is renamed.
                                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                            With UsersArray(i)
                                                For j = .Billing.CurServices.Count - 1 To 0 Step -1
                                                    With .Billing.CurServices(j)
                                                        If .DstGUID = PrevGUID Then .DstGUID = NewSweetGUID
                                                    End With
                                                Next
                                                For j = .Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                    Dim SP As User.BillingInfo.ScheduledPayingInfo = .Billing.ScheduledPaying(j)
                                                    If Not IsNothing(SP) Then
                                                        If SP.DstGUID = PrevGUID Then SP.DstGUID = NewSweetGUID
                                                    End If
                                                Next
                                            End With
                                        Next
                                        ' The service GUID changes only after all users are
                                        ' updated. The loops compare against PrevGUID, which was
                                        ' captured before the change.
                                        IndexInfo.GUID = NewSweetGUID
                                    End If

                                End If
                            End If
                        Next
                        ' The last Sweet TV refresh time is reset, then the config is persisted
                        ' once after all pairs are processed.
                        .LastSweetTVRef = Nothing
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Replies with the Sweet TV settings. The base is serialized as "Name~ID^" per entry, the same
    ''' format the SET handler parses; the trailing "^" yields an empty piece there that is skipped.
    ''' </summary>
    Friend Sub Service_GET_TV_SWEET_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim retstr As New System.Text.StringBuilder
                    With MyParams
                        Dim tmpSweetBase As New System.Text.StringBuilder
                        For i = 0 To .SweetYBase.Count - 1
                            With .SweetYBase(i)
                                tmpSweetBase.Append(.Name & "~" & .ID & "^")
                            End With
                        Next
                        ' Sweet_Logs is sent last. The SET handler does not assign it, and the
                        ' rename pairs read from MyCommand(7) are not returned.
                        AddArgsToString(retstr, {Int(.UseSweetTV),
                                             Int(.Sweet_By_Client), Int(.SweetTVNeedFIO), .Sweet_Salt, .Sweet_PartnerID, tmpSweetBase.ToString, Int(.Sweet_Logs)})
                        SBG.Send(ConnectedTerminal, "SET_TV_SWEET_PARAMS", {retstr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region
#Region "TrinitTV"
    ''' <summary>
    ''' Same flow as the Sweet TV SET handler, applied to the TrinitY fields and TrinitYBase. The
    ''' GUID prefix here is "128503", so the pair "3~4" renames 1285033 to 1285034.
    ''' </summary>
    Friend Sub Service_SET_TV_TRINITY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim retstr As New System.Text.StringBuilder
                    With MyParams
                        .UseTrinityTV = CBool(MyCommand(1))
                        .TrinitY_By_Client = CBool(MyCommand(2))
                        .TrinityTVNeedFIO = CBool(MyCommand(3))
                        .TrinitY_Salt = MyCommand(4)
                        .TrinitY_PartnerID = MyCommand(5)
                        MyParams.TrinitYBase.Clear()

                        'пробигаем по базе
                        Dim s1() As String = MyCommand(6).Split("^"c)
                        ' Same "name~id^" parsing as for Sweet. Entries without "~" or with a
                        ' non-numeric id are dropped.
                        For Each st1 As String In s1
                            Dim s2() As String = st1.Split("~"c)
                            If s2.Length > 1 Then
                                If IsNumeric(s2(1)) Then
                                    Dim myYinfo As New TrinitYBaseInfo(s2(0), s2(1))
                                    If Not IsNothing(myYinfo) Then MyParams.TrinitYBase.Add(myYinfo)
                                End If
                            End If
                        Next

                        Dim s2_() As String = MyCommand(7).Split("^"c)
                        For Each st1_ As String In s2_
                            Dim s21() As String = st1_.Split("~"c)
                            If s21.Length > 1 Then
                                If IsNumeric(s21(0)) And IsNumeric(s21(1)) Then
                                    ' Only an existing service with the prefixed old GUID is
                                    ' renumbered; unmatched pairs are ignored.
                                    Dim IndexInfo As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng("128503" & s21(0)))
                                    If Not IsNothing(IndexInfo) Then
                                        Dim PrevGUID As Long = IndexInfo.GUID
                                        Dim NewTrinitGUID As Long = CLng("128503" & s21(1))
                                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                            With UsersArray(i)
                                                For j = .Billing.CurServices.Count - 1 To 0 Step -1
                                                    Dim CS As CurServiceInfo = .Billing.CurServices(j)
                                                    ' Entries that are Nothing are skipped in both the
                                                    ' current-services and scheduled-payment lists
                                                    ' before their DstGUID is compared.
                                                    If Not IsNothing(CS) Then
                                                        If CS.DstGUID = PrevGUID Then CS.DstGUID = NewTrinitGUID
                                                    End If
                                                Next
                                                For j = .Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                    Dim SP As User.BillingInfo.ScheduledPayingInfo = .Billing.ScheduledPaying(j)
                                                    If Not IsNothing(SP) Then
                                                        If SP.DstGUID = PrevGUID Then SP.DstGUID = NewTrinitGUID
                                                    End If
                                                Next
                                            End With
                                        Next
                                        ' The GUID is renamed after all user references are moved,
                                        ' as in the Sweet handler.
                                        IndexInfo.GUID = NewTrinitGUID
                                    End If

                                End If
                            End If
                        Next
                        ' The last TrinitY refresh time is reset, then everything is persisted in
                        ' one WriteWEBConfig call.
                        .LastTrinityTVRef = Nothing
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

#End Region
#End Region

#End Region

End Module
End Namespace
