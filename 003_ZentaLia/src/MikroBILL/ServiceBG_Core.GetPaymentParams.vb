' Handles administrative settings commands for TV services and online payment providers. Each
' handler receives the connected terminal, the ServiceBG sender, the split command array and the
' cashier record. Every handler first requires a non-null cashier with the Administration
' permission; otherwise it returns without sending anything. The GET handlers read the shared
' MyParams object and pack its values by position into one string with AddArgsToString. They send
' that string back under the matching SET_ command name, then send WAITER with the request token
' from MyCommand(1), and on an exception they send WAITER_BAD with the same token and log it. The
' Smotreshka SET and REFRESH handlers instead write into MyParams and send no reply.
Imports System.Data.Common
Imports MySqlConnector
Imports Newtonsoft.Json
Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "IPTVPORTAL"
    ''' <summary>
    ''' Replies with the IPTVPORTAL settings. Nothing labels the fields, so the receiver must read
    ''' them in exactly the order they are passed to AddArgsToString below.
    ''' </summary>
    Friend Sub Service_GET_TV_IPTVPORTAL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' A missing cashier, or one without Administration, falls through silently: no SET_
            ' message and no WAITER are sent, so the terminal gets no answer for this request.
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim sB_out As New Text.StringBuilder()
                        ' Each base entry becomes "Name~ID^", so entries A with ID 1 and B with ID
                        ' 2 give "A~1^B~2^". The trailing caret is kept, and an empty base list
                        ' yields an empty field.
                        For iii = 0 To .IPTVPORTAL_Base.Count - 1
                            With .IPTVPORTAL_Base(iii)
                                sB_out.Append(.Name & "~" & .ID & "^")
                            End With
                        Next
                        ' The packed base list is passed as a single argument, sixth in order,
                        ' between the logging flag and the login.
                        AddArgsToString(SB_SEND, Int(.UseIPTVPORTAL),
                                                    .IPTVPORTAL_Host,
                                                    Int(.IPTVPORTAL_By_Client),
                                                    Int(.IPTVPORTAL_NeedFIO),
                                                    Int(.IPTVPORTAL_Logs),
sB_out.ToString,
.IPTVPORTAL_Login,
.IPTVPORTAL_Password)
                        ' The settings go out first and WAITER second; WAITER carries the caller's
                        ' token from MyCommand(1) with True so the reply can be matched to its
                        ' request.
                        SBG.Send(ConnectedTerminal, "SET_TV_IPTVPORTAL_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            ' An exception anywhere above, including inside either Send, leads here. The SET_
            ' message may already have gone out when WAITER_BAD with False is sent for the same
            ' token.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region
#Region "WINK ST"
    ''' <summary>
    ''' Same pattern as the IPTVPORTAL reply, for Wink: the base list is packed as "Name~ID^"
    ''' entries and placed sixth, followed by user, password, partner region and partner ID.
    ''' </summary>
    Friend Sub Service_GET_TV_WINK_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim sB_out As New Text.StringBuilder()
                        For iii = 0 To .Wink_Base.Count - 1
                            With .Wink_Base(iii)
                                sB_out.Append(.Name & "~" & .ID & "^")
                            End With
                        Next
                        AddArgsToString(SB_SEND, Int(.UseWink),
                                                    .Wink_URL,
                                                     Int(.Wink_By_Client),
                                                    Int(.Wink_NeedFIO),
                                                    Int(.Wink_Logs),
sB_out.ToString,
.Wink_User,
.Wink_Pass,
.Wink_PartnerRegionId,
.Wink_PartnerID)
                        SBG.Send(ConnectedTerminal, "SET_TV_WINK_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region
#Region "Smotreshka"
    ''' <summary>
    ''' Applies Smotreshka settings sent by the client, reading MyCommand(1) through MyCommand(9) in
    ''' the same order the GET handler below emits them, then persists them with
    ''' WriteWEBConfig(True). Unlike the GET handlers, it sends no WAITER reply, not even on
    ''' success.
    ''' </summary>
    Friend Sub Service_SET_TV_SMOTRESHKA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams

                        If MyParams.SmotreshkaURL.Trim.ToLower <> MyCommand(1).Trim.ToLower Then
                            ' The inner Try logs a failure while clearing users and lets the
                            ' settings update continue.
                            Try
                                ' Walks the array from the last index down to zero; an empty
                                ' UsersArray runs no iterations.
                                For i = UsersArray.Count - 1 To 0 Step -1
                                    With UsersArray(i)
                                        .Billing.SmotreshkaLogin = ""
                                        .Billing.SmotreshkaUserID = ""
                                    End With
                                Next
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If

                        ' Fields are assigned one by one. If a CBool or CInt conversion below
                        ' throws on malformed input, the fields already set stay changed in
                        ' MyParams, the later ones keep their old values, and WriteWEBConfig is
                        ' not reached.
                        .SmotreshkaURL = MyCommand(1)
                        .SmotreshkaPreffix = MyCommand(2)
                        .Smotreshka_By_Client = CBool(MyCommand(3))
                        .SmotreshkaNeedFIO = CBool(MyCommand(4))
                        .SmotreshkaLoginOption = CInt(MyCommand(5))
                        ' The refresh flag is computed before UseSmotreshka is overwritten, and it
                        ' becomes True only when the enable state flips, e.g. stored False and
                        ' incoming "True". An unchanged state sets it to False, which overwrites
                        ' any True left by an earlier REFRESH command.
                        MyParams.Refresh_Smotreshka_Services = Not (.UseSmotreshka = CBool(MyCommand(6)))
                        .UseSmotreshka = CBool(MyCommand(6))
                        .SmotreshkaRootServices = MyCommand(7)
                        .SmotreshkaRegion = MyCommand(8)
                        .Smotreshka_Logs = CBool(MyCommand(9))
                        ' Resets the stored channel and subscription hashes and the last-refresh
                        ' reference, so nothing computed under the previous settings is kept.
                        .SmotreshkaChannelsMD5 = ""
                        .SmotreshkaSubscriptionsMD5 = ""
                        .LastSmotreshkaRef = Nothing
                        ' The configuration is written only after every field above has been
                        ' assigned.
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The field order here matches the positions the SET handler reads, URL first and logging flag
    ''' ninth, so this reply lines up with MyCommand(1) to MyCommand(9) of SET_TV_SMOTRESHKA_PARAMS.
    ''' </summary>
    Friend Sub Service_GET_TV_SMOTRESHKA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        ' SmotreshkaLoginOption is passed as stored, while the boolean flags go
                        ' through Int.
                        AddArgsToString(SB_SEND, .SmotreshkaURL, .SmotreshkaPreffix,
                                                    Int(.Smotreshka_By_Client),
                                                    Int(.SmotreshkaNeedFIO),
                                                    .SmotreshkaLoginOption,
                                                    Int(.UseSmotreshka),
                                                    .SmotreshkaRootServices,
                                                    .SmotreshkaRegion,
                                                    Int(.Smotreshka_Logs))
                        SBG.Send(ConnectedTerminal, "SET_TV_SMOTRESHKA_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Requests a channel refresh by setting the refresh flag and clearing LastSmotreshkaRef. The
    ''' refresh itself is not performed here, and no reply is sent.
    ''' </summary>
    Friend Sub Service_REFRESH_TV_SMOTRESHKA_CHANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.Refresh_Smotreshka_Services = True
                    MyParams.LastSmotreshkaRef = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region

#Region "PAYS"
    ''' <summary>
    ''' Replies with the LiqPay settings in this order: enable flag, minimum payment, two commission
    ''' values, IP filter flag, allowed IPs, provider commission, linked GUIDs, standard-title flag
    ''' and title.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_LIQPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        ' A Nothing result from MyJoin is replaced by an empty string, so the Trim
                        ' in the argument list always has a string to work on.
                        Dim TMP As String = .LiqPayAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(TMP) Then TMP = ""

                        Dim sb_TMP As New Text.StringBuilder
                        ' Each GUID gets a trailing semicolon, which the Trim in the argument list
                        ' removes: GUIDs a and b give "a;b;" and then "a;b", and no GUIDs give an
                        ' empty field.
                        For Each iii In MyParams.LiqPay_LinkedGUIDs
                            sb_TMP.Append(iii & ";")
                        Next
                        AddArgsToString(SB_SEND, .EnablePayCreditCards,
   .LiqpayMinPlat,
    .OnlinePayComm_LiqPay,
    .OnlinePayComm_LiqPay2,
     .UseLiqPayIPFilter,
      TMP.Trim(";"c),
     Int(.LiqPay_ProviderComission),
     sb_TMP.ToString.Trim(";"c),
     Int(.UseLiqPayStdTitle),
    .LiqpayTitle)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_LIQPAY_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Robokassa reply, with the login and two passwords right after the enable flag. The allowed
    ''' IPs and GUIDs are trimmed only at the end, so a leading semicolon would survive.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_ROBOKASSA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim TMP As String = .ROBOKASSA_AllowedIP.ToArray.MyJoin(";")
                        If IsNothing(TMP) Then TMP = ""

                        Dim sb_TMP As New Text.StringBuilder
                        For Each iii In MyParams.ROBOKASSA_LinkedGUIDs
                            sb_TMP.Append(iii & ";")
                        Next
                        AddArgsToString(SB_SEND, .Use_ROBOKASSA,
.ROBOKASSA_Login,
.ROBOKASSA_Password,
.ROBOKASSA_Password2,
.OnlinePayComm_ROBOKASSA,
.Use_ROBOKASSA_IPFilter,
.ROBOKASSA_ProviderComission,
.OnlinePayComm_ROBOKASSA2,
TMP.TrimEnd(";"c),
sb_TMP.ToString.TrimEnd(";"c),
Int(.UseROBOKASSAStdTitle),
.ROBOKASSA_Title)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_ROBOKASSA_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' iPay reply. The second commission value comes last here, after the title, rather than next
    ''' to the first one as in LiqPay.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_IPAYUA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim TMP As String = .iPayAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(TMP) Then TMP = ""

                        Dim sb_TMP As New Text.StringBuilder
                        For Each iii In MyParams.iPay_LinkedGUIDs
                            sb_TMP.Append(iii & ";")
                        Next
                        AddArgsToString(SB_SEND,
                                        Int(.UseiPay),
                                        .OnlinePayComm_iPay,
                                        .UseiPayIPFilter,
                                        TMP.Trim(";"c),
                                        .iPay_MinPlat,
                                        sb_TMP.ToString.TrimEnd(";"c),
                                        Int(.UseiPayStdTitle),
                                        .iPayTitle, .OnlinePayComm_iPay2)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_IPAYUA_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Click reply with the same nine-field order as iPay: enable flag, commission, IP filter flag,
    ''' allowed IPs, minimum payment, GUIDs, title flag, title and second commission.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_CLICK_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim TMP As String = .ClickAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(TMP) Then TMP = ""

                        Dim sb_TMP As New Text.StringBuilder
                        For Each iii In MyParams.Click_LinkedGUIDs
                            sb_TMP.Append(iii & ";")
                        Next
                        AddArgsToString(SB_SEND,
                                        Int(.UseClick),
                                        .OnlinePayComm_Click,
                                        .UseClickIPFilter,
                                        TMP.Trim(";"c),
                                        .Click_MinPlat,
                                        sb_TMP.ToString.TrimEnd(";"c),
                                        Int(.UseClickStdTitle),
                                        .ClickTitle, .OnlinePayComm_Click2)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CLICK_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' PayMe reply with the same nine-field layout as iPay and Click.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_PAYME_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim TMP As String = .PayMeAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(TMP) Then TMP = ""

                        Dim sb_TMP As New Text.StringBuilder
                        For Each iii In MyParams.PayMe_LinkedGUIDs
                            sb_TMP.Append(iii & ";")
                        Next
                        AddArgsToString(SB_SEND,
                                        Int(.UsePayMe),
                                        .OnlinePayComm_PayMe,
                                        .UsePayMeIPFilter,
                                        TMP.Trim(";"c),
                                        .PayMe_MinPlat,
                                        sb_TMP.ToString.TrimEnd(";"c),
                                        Int(.UsePayMeStdTitle),
                                        .PayMeTitle, .OnlinePayComm_PayMe2)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PAYME_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sberbank reply: the iPay layout plus username, password and test flag inserted after the
    ''' allowed IPs, with the minimum payment following the password, twelve fields in all.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_SBERBANK_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SB_SEND As New Text.StringBuilder()
                    With MyParams
                        Dim TMP As String = .SberbankAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(TMP) Then TMP = ""

                        Dim sb_TMP As New Text.StringBuilder
                        For Each iii In MyParams.Sberbank_LinkedGUIDs
                            sb_TMP.Append(iii & ";")
                        Next
                        AddArgsToString(SB_SEND,
                                        Int(.UseSberbank),
                                        .OnlinePayComm_Sberbank,
                                        .UseSberbankIPFilter,
                                        TMP.Trim(";"c),
                                        .SberbankUsername, .SberbankPassword, .Sberbank_MinPlat, Int(.Sberbank_IsTest),
                                        sb_TMP.ToString.TrimEnd(";"c),
                                        Int(.UseSberbankStdTitle),
                                        .SberbankTitle, .OnlinePayComm_Sberbank2)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_SBERBANK_PARAMS", New String() {SB_SEND.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Boolean.TrueString})
                    End With
                End If
            End If

        Catch ex As Exception
            ' As in every GET handler, the failure reply reuses MyCommand(1), so WAITER_BAD
            ' carries the same token a successful WAITER would have.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Boolean.FalseString})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region
End Module
End Namespace
