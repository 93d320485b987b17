' Handles administrator terminal commands that read or change the client-related settings held in
' the shared MyParams object. Each SET handler parses positional string fields of MyCommand,
' starting at index 1, into MyParams. Most SET handlers then call WriteWEBConfig(True) and raise
' NeedToSync_Config_Abon_And_Logs. Each GET handler packs the matching values with
' AddArgsToString, sends them under the corresponding SET_ command name, and sends WAITER echoing
' MyCommand(1), or WAITER_BAD if an exception occurs. Every handler acts only when CIND is present
' and holds the Administration permission, and every handler logs its exceptions through
' ErrorToLog.
Imports System.Net.Mail
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Module ServiceBG_Core

    'GET AND SET PARAMS
    Friend Sub Service_SET_SELECT_TICKETS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    With MyParams
                        .SelectOldTickets = CBool(MyCommand(1))
                        .DefMasterGUID = CLng(MyCommand(2))
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Sends the extra client parameters as a single argument string. When NoWaiter is True, the
    ''' WAITER acknowledgement is left out, but a failure still sends WAITER_BAD. If CIND is missing
    ''' or lacks permission, the terminal receives nothing at all.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_EXTRA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo, Optional NoWaiter As Boolean = False)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim tStr As New Text.StringBuilder
                    With MyParams
                        ' Flattens NoInternetWithoutOfertaObjects into a string in which every ID
                        ' is followed by a semicolon. For example, IDs 5 and 9 give "5;9;" with a
                        ' trailing separator, and an empty collection gives an empty string. The
                        ' result is sent as the last argument.
                        Dim s As New Text.StringBuilder
                        For Each tID In MyParams.NoInternetWithoutOfertaObjects
                            s.Append(tID & ";")
                        Next
                        ' The Boolean settings are passed through Int so that they go out as
                        ' numbers. The string and interval settings are passed as they are, so the
                        ' argument order here is the contract with the terminal.
                        AddArgsToString(tStr, Int(.AllowAutoCredit), Int(.UserCanStartAt1st), Int(.TicketsToEmail), .EmailsToTickets, Int(.ClientCanReadTickets), Int(.ArchiveWEBLogin), Int(.UsePhpTime), .HTTP_Back, Int(.SelectOldTickets), .OldTicketsRemontTime, .OldTicketsConnectTime, .OldTicketsOtherTime, Int(.NoAccessWithoutPassport), .Language, Int(.NoInternetWithoutOferta), Int(.BookmarkMessage), s.ToString)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_EXTRA_PARAMS", tStr.ToString)
                    ' WAITER goes out only after the data message, so the terminal receives the
                    ' values before the acknowledgement that carries the echoed MyCommand(1).
                    If NoWaiter = False Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Updates the client log switches from fields 1 to 7 and the retention periods, in months,
    ''' from fields 8 to 13. When a retention period changes, it queues a purge of the matching
    ''' table and records the change in the action log. Fields are assigned one by one, so an
    ''' exception on a bad field leaves the earlier fields updated and the sync flag unset.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_LOGS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    With MyParams
                        .SaveSpeeds = CBool(MyCommand(1))
                        .SaveChangeOnOfflineStatus = CBool(MyCommand(2))
                        .SavePPP_IPs = CBool(MyCommand(3))
                        .SaveTrafOfDay = CBool(MyCommand(4))
                        .ActionsLog = CBool(MyCommand(5))
                        .UseCallerIDlogin = CBool(MyCommand(6))
                        ' Field 7 is parsed as an integer and cast to CallerIDlogType.
                        ' GET_CLIENTS_LOGS_PARAMS sends this value back as CInt.
                        .CallerIDlogFrom = CType(CInt(MyCommand(7)), Settings.CallerIDlogType)
                        ' The comparison reads the old stored interval, which is why the new
                        ' intervals are assigned only further down. Assigning them first would
                        ' make every comparison equal, so no purge would ever be queued.
                        If .SaveSpeedsInterval <> CDbl(MyCommand(8)) Then
                            ' The Drop...Interval timestamp is set to Now each time the matching
                            ' interval differs from the stored value.
                            .DropSaveSpeedsInterval = Now
                            ' The cutoff is Today shifted back by the new number of months. For
                            ' example, field 8 of "3" gives CInt(-3.0) = -3 and deletes trafstat
                            ' rows older than three months ago at midnight. Here the cutoff is
                            ' written as a 'yyyy-MM-dd HH:mm:ss' literal, whereas the other tables
                            ' below compare against DateToUNIXtime values.
                            AddToSQLStack("DELETE FROM `trafstat` WHERE `traftime` < '" & Today.AddMonths(CInt(-CDbl(MyCommand(8)))).ToString("yyyy-MM-dd HH:mm:ss") & "';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                        If .SaveChangeOnOfflineStatusInterval <> CDbl(MyCommand(9)) Then
                            .DropSaveChangeOnOfflineStatusInterval = Now
                            ' This block follows the same pattern for logons: a change in field 9
                            ' queues a delete of rows whose actiondate is earlier than the cutoff
                            ' expressed as Unix time.
                            AddToSQLStack("DELETE FROM `logons` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(9))))) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                        If .SavePPP_IPsInterval <> CDbl(MyCommand(10)) Then
                            .DropSavePPP_IPsInterval = Now
                            AddToSQLStack("DELETE FROM `users_ip` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(10))))) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                        If .SaveTrafOfDayInterval <> CDbl(MyCommand(11)) Then
                            .DropSaveTrafOfDayInterval = Now
                            AddToSQLStack("DELETE FROM `trafofday` WHERE `day` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(11))))) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                        If .ActionsLogInterval <> CDbl(MyCommand(12)) Then
                            .DropActionsLogInterval = Now
                            AddToSQLStack("DELETE FROM `actionslog2` WHERE `timeval` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(12))))) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                        If .UseCallerIDloginInterval <> CDbl(MyCommand(13)) Then
                            .DropUseCallerIDloginInterval = Now
                            AddToSQLStack("DELETE FROM `users_caller_id` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(13))))) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                        ' Intervals are compared as Double but stored through CInt, which rounds
                        ' to the nearest even number. For example, "2.5" is stored as 2, and the
                        ' purge above also used -2, because CInt(-2.5) is -2.
                        .SaveSpeedsInterval = CInt(MyCommand(8))
                        .SaveChangeOnOfflineStatusInterval = CInt(MyCommand(9))
                        .SavePPP_IPsInterval = CInt(MyCommand(10))
                        .SaveTrafOfDayInterval = CInt(MyCommand(11))
                        .ActionsLogInterval = CInt(MyCommand(12))
                        .UseCallerIDloginInterval = CInt(MyCommand(13))
                        ' The change is logged once per call, attributed to the cashier's GUID,
                        ' even when none of the intervals changed and no purge was queued.
                        WriteActionLog(Core_Base.InitiatorAction.ClientsLogPrefsChanged, Core_Base.InitiatorType.Cashier, CIND.GUID, 0L, 0L, "", "", "")
                        .NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' The first five switches are sent as raw Booleans, while UseCallerIDlogin goes through Int.
    ''' CBool on the SET side accepts both the True/False text and the numeric forms.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_LOGS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim tStr As New Text.StringBuilder
                    With MyParams
                        ' The field order mirrors the indexes 1 to 13 read by
                        ' Service_SET_CLIENTS_LOGS_PARAMS, so a terminal can send this payload
                        ' back unchanged.
                        AddArgsToString(tStr, .SaveSpeeds, .SaveChangeOnOfflineStatus, .SavePPP_IPs, .SaveTrafOfDay, .ActionsLog, Int(.UseCallerIDlogin), CInt(.CallerIDlogFrom), .SaveSpeedsInterval, .SaveChangeOnOfflineStatusInterval, .SavePPP_IPsInterval, .SaveTrafOfDayInterval, .ActionsLogInterval, .UseCallerIDloginInterval)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_LOGS_PARAMS", tStr.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    With MyParams
                        ' FillIntegerArr loads RestorePassEmailText3 from field 1. The GET
                        ' counterpart returns it through ArrToStr.
                        .SMSInformer.RestorePassEmailText3.FillIntegerArr(MyCommand(1))
                        .SMSInformer.AllLanguagesOneText = CBool(MyCommand(2))
                        ' The web configuration is rewritten before the sync flag is raised, so
                        ' the flag is set only after WriteWEBConfig(True) has returned without an
                        ' exception.
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim tStr As New Text.StringBuilder
                    With MyParams
                        AddArgsToString(tStr, .SMSInformer.RestorePassEmailText3.ArrToStr)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS", tStr.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_CLIENTS_RESTORE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    With MyParams
                        ' The SMS text is split into an array on the three-character separator
                        ' /|\. An empty field 1 gives a one-element array holding an empty string.
                        .SMSInformer.RestorePassSMSText = Split(MyCommand(1), "/|\")
                        .SMSInformer.AllLanguagesOneText = CBool(MyCommand(2))
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_CLIENTS_RESTORE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim tStr As New Text.StringBuilder
                    With MyParams
                        ' Only the restore SMS texts are returned. AllLanguagesOneText, which the
                        ' matching setter writes, is not part of this reply.
                        AddArgsToString(tStr, .SMSInformer.RestorePassSMSText.ArrToStr)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_RESTORE_WITH_SMS_PARAMS", tStr.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads twelve fields for self-registration by email: tariff, group, PPP value,
    ''' login-equals-email flag, email texts split on /|\, MAC flag, IP mode, direct-link flag,
    ''' full-data flag, Oferta flag, integer-array texts, and the single-text flag.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    With MyParams
                        ' CLng, CInt and CBool throw on text they cannot convert. Any fields
                        ' assigned before the failing one keep their new values, and the
                        ' configuration is not written.
                        .Email_Registr_Tarif = CLng(MyCommand(1))
                        .Email_Registr_Group = CLng(MyCommand(2))
                        .Email_Registr_PPP = MyCommand(3)
                        .Email_Registr_LoginEqMail = CBool(MyCommand(4))
                        .SMSInformer.CreateClientEmailText = Split(MyCommand(5), "/|\")
                        .GetClientsMAC3 = CBool(MyCommand(6))
                        .EmailRegistrClientsIP = CInt(MyCommand(7))
                        .Email_RegistrOnlyDirectLink = CBool(MyCommand(8))
                        .Email_RegistrFullData = CBool(MyCommand(9))
                        .Email_RegistrShowOferta = CBool(MyCommand(10))
                        .SMSInformer.CreateClientEmailText3.FillIntegerArr(MyCommand(11))
                        .SMSInformer.AllLanguagesOneText = CBool(MyCommand(12))
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_CLIENTS_CREATE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim tStr As New Text.StringBuilder
                    With MyParams
                        ' The reply lists fields 1 to 11 in the same order the setter reads them.
                        ' AllLanguagesOneText, field 12 of the setter, is not sent back.
                        AddArgsToString(tStr, .Email_Registr_Tarif, .Email_Registr_Group, .Email_Registr_PPP, Int(.Email_Registr_LoginEqMail), .SMSInformer.CreateClientEmailText.ArrToStr, Int(.GetClientsMAC3), .EmailRegistrClientsIP, Int(.Email_RegistrOnlyDirectLink), Int(.Email_RegistrFullData), Int(.Email_RegistrShowOferta), .SMSInformer.CreateClientEmailText3.ArrToStr)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_CREATE_WITH_EMAIL_PARAMS", tStr.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' This mirrors the email registration setter for SMS. AllLanguagesOneText is taken from field
    ''' 12, the same position the email variant uses, and no field 11 is read here.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    With MyParams
                        .SMS_Registr_Tarif = CLng(MyCommand(1))
                        .SMS_Registr_Group = CLng(MyCommand(2))
                        .SMS_Registr_PPP = MyCommand(3)
                        .SMS_Registr_LoginEqTel = CBool(MyCommand(4))
                        ' CreateClientSMSText is split on the same /|\ separator as the other text
                        ' arrays in this module.
                        .SMSInformer.CreateClientSMSText = Split(MyCommand(5), "/|\")
                        .GetClientsMAC2 = CBool(MyCommand(6))
                        .SmsRegistrClientsIP = CInt(MyCommand(7))
                        .SMS_RegistrOnlyDirectLink = CBool(MyCommand(8))
                        .SMS_RegistrFullData = CBool(MyCommand(9))
                        .SMS_RegistrShowOferta = CBool(MyCommand(10))
                        .SMSInformer.AllLanguagesOneText = CBool(MyCommand(12))
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_CLIENTS_CREATE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim tStr As New Text.StringBuilder
                    With MyParams
                        ' The reply carries ten values, in the order the setter reads fields 1 to
                        ' 10.
                        AddArgsToString(tStr, .SMS_Registr_Tarif, .SMS_Registr_Group, .SMS_Registr_PPP, Int(.SMS_Registr_LoginEqTel), .SMSInformer.CreateClientSMSText.ArrToStr, Int(.GetClientsMAC2), .SmsRegistrClientsIP, Int(.SMS_RegistrOnlyDirectLink), Int(.SMS_RegistrFullData), Int(.SMS_RegistrShowOferta))
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_CREATE_WITH_SMS_PARAMS", tStr.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            ' WAITER_BAD echoes MyCommand(1) before logging the error. If MyCommand has no index
            ' 1, this Send itself throws inside the Catch block.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
End Namespace
