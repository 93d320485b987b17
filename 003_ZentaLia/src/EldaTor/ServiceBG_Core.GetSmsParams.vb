' Answers a client terminal's request for the SMS and messaging settings. It first checks that the
' command has a second element and that the cashier has administration rights. It then packs the
' settings from Core_Base.MyParams into one SET_SMS_PARAMS message and sends a WAITER
' acknowledgement tagged with that second element. If sending fails, only API_Engine connections
' get a WAITER_BAD reply. Once the permission check passes, every entry in ConnectedTerminals is
' flagged with SMSConfigChanged, whether or not the send succeeded, and any other error goes to
' the log instead of reaching the caller.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Shared list of connected terminals, which the handler below walks in full to set
    ''' SMSConfigChanged on each entry.
    ''' </summary>
    Public ConnectedTerminals As List(Of Settings.ConnectedTerminalInfo)
#Region "Коммуникация с клиентами"

    ''' <summary>
    ''' Обработка запроса SMS настроек
    ''' </summary>
    Friend Sub Service_GET_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' MyCommand(1) is the token that WAITER and WAITER_BAD echo back, so a request with
            ' only the command name is dropped with no reply at all.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    ' With no cashier, or a cashier without Administration permission, nothing is
                    ' sent and no terminal is flagged.
                    If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                        With Core_Base.MyParams
                            'Отправляем настройки
                            Try
                                ' The reply is positional: fields are joined with SOH characters,
                                ' so the receiver must read them in exactly this order, and
                                ' adding, removing or moving one field shifts the index of every
                                ' later field. Int turns each Boolean flag into a number (True
                                ' becomes -1, False becomes 0). ArrToStr flattens each text array
                                ' into a single field. The two empty fields, one after
                                ' NoSMSifAgent and one after AllSMSTranslit, still occupy their
                                ' slots and keep the later indices fixed.
                                SBG.Send(ConnectedTerminal, "SET_SMS_PARAMS" & ControlChars.Soh & Int(.SMSInformer.UseSMSInformer) & ControlChars.Soh &
                                         Int(.SMSInformer.UseDateAlarmCheck) & ControlChars.Soh & Int(.SMSInformer.UseMoneyAlarmCheck) & ControlChars.Soh &
                                         Int(.SMSInformer.UseSMSInformerWithAddCash) & ControlChars.Soh & .SMSInformer.SMSSenderName & ControlChars.Soh &
                                         .SMSInformer.SMSSendPeriod & ControlChars.Soh & .SMSInformer.SMSSendPeriod2 & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.SMSInformerTextCash) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.SMSInformerAddCashText) & ControlChars.Soh & Int(.SMSInformer.UseDelayedFeeSMS) & ControlChars.Soh &
                                         Int(.SMSInformer.UseDelayedFeeEndSMS) & ControlChars.Soh & ArrToStr(.SMSInformer.DelayedFeeSMSText) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.DelayedFeeEndSMSText) & ControlChars.Soh & .SMSInformer.SendStartHour & ControlChars.Soh &
                                         .SMSInformer.SendStopHour & ControlChars.Soh & .SMSInformer.MinBal & ControlChars.Soh & .SMSInformer.MinBal2 & ControlChars.Soh &
                                         .SMSInformer.SendInSleepTime & ControlChars.Soh & .SMSInformer.NoSMSifAgent & ControlChars.Soh & ControlChars.Soh &
                                         Int(.SMS_ToArchive) & ControlChars.Soh & Int(.AutoSMSservice) & ControlChars.Soh & Int(.AllSMSTranslit) & ControlChars.Soh &
                                         "" & ControlChars.Soh & Int(.SMSInformer.DelayedFeeEndSMSifNoMoney) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.ChangeTelText) & ControlChars.Soh & Int(.AutoEmailService) & ControlChars.Soh & ArrToStr(.SMSInformer.Signature) & ControlChars.Soh &
                                         .SMS_Tel_RemovePrefix & ControlChars.Soh & .SMS_Tel_AddPrefix & ControlChars.Soh & .SMS_Send_Interval & ControlChars.Soh &
                                         .SMSInformer.MinSMSsumm & ControlChars.Soh & Int(.AutoRecheckUsersMobTel) & ControlChars.Soh & .AutoRecheckUsersMobTelInterval & ControlChars.Soh &
                                         Int(.UseTelegramMessages) & ControlChars.Soh & .TelegramHelloMessage & ControlChars.Soh & Int(.UseMaskedTel) & ControlChars.Soh &
                                         .TelPattern & ControlChars.Soh & .TelPlaceholder & ControlChars.Soh & .TelInputSlot & ControlChars.Soh & Int(.SMSOnlyToMessangers) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.SMSInformerTextCash2) & ControlChars.Soh & ArrToStr(.SMSInformer.SMSInformerAddCashText2) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.DelayedFeeSMSText2) & ControlChars.Soh & ArrToStr(.SMSInformer.DelayedFeeEndSMSText2) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.Signature2) & ControlChars.Soh & ArrToStr(.SMSInformer.SMS_ToArchiveText2) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.SMS_FromArchiveText2) & ControlChars.Soh & ArrToStr(.SMSInformer.RestorePassSMSText) & ControlChars.Soh & ArrToStr(.SMSInformer.RestorePassSMSText2) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.SMSInformerTextCash3) & ControlChars.Soh & ArrToStr(.SMSInformer.SMSInformerAddCashText3) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.SMS_ToArchiveText3) & ControlChars.Soh & ArrToStr(.SMSInformer.SMS_FromArchiveText3) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.DelayedFeeSMSText3) & ControlChars.Soh & ArrToStr(.SMSInformer.DelayedFeeEndSMSText3) & ControlChars.Soh &
                                         ArrToStr(.SMSInformer.RestorePassEmailText3) & ControlChars.Soh & ArrToStr(.SMSInformer.CreateClientEmailText3) & ControlChars.Soh & .SmsErrorThreshold & ControlChars.Soh &
                                         Int(.SMSInformer.UseStartClientSMS) & ControlChars.Soh & ArrToStr(.SMSInformer.StartClientSMSText) & ControlChars.Soh & ArrToStr(.SMSInformer.StartClientSMSText2) & ControlChars.Soh & ArrToStr(.SMSInformer.StartClientSMSText3) & ControlChars.Soh &
                                         Int(.SMSInformer.UseStopClientSMS) & ControlChars.Soh & ArrToStr(.SMSInformer.StopClientSMSText) & ControlChars.Soh & ArrToStr(.SMSInformer.StopClientSMSText2) & ControlChars.Soh & ArrToStr(.SMSInformer.StopClientSMSText3) & ControlChars.Soh & Int(.SMSInformer.AllLanguagesOneText) & ControlChars.Soh &
                                         Int(.AlwaysSMS), Nothing)
                                ' Reached only if SET_SMS_PARAMS went out without an exception,
                                ' telling the client that the request carrying token MyCommand(1)
                                ' is finished.
                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            Catch ex As Exception
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ' The error message and stack trace, joined by
                                    ' Core_Base.NewLineConst, go back under the same token; other
                                    ' connection types get no reply when sending fails.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message + Core_Base.NewLineConst + ex.StackTrace)
                                End If
                            End Try
                        End With
                        'Обновляем запись в каждом Провайдере
                        For i = ConnectedTerminals.Count - 1 To 0 Step -1
                            ' Runs after the send block even when sending failed, because the
                            ' inner Catch swallows that exception; the loop walks from the last
                            ' index down to zero and marks each terminal.
                            ConnectedTerminals(i).SMSConfigChanged = True
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors raised outside the send block, for example in the flagging loop, end here;
            ' they are only logged and the method returns normally, so a WAITER reply may already
            ' have gone out.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Module
End Namespace
