Namespace ZentaLia
Class SMSMonitor
    Dim SMSObj As SMS
    Dim EM As Mail


    Dim SMS_Stack As List(Of Settings.SMS_SEND_INFO)

    Public Sub New()
        SMS_Stack = New List(Of Settings.SMS_SEND_INFO)
    End Sub

    Friend Sub Go()
        For I As Integer = 0 To 30
            Threading.Thread.Sleep(599)
        Next
        SMSObj = New SMS
        EM = New Mail("", "", Nothing)
        SMSObj.NoShowWindow = True

        Try
            Do While True
                Try
                    For I As Integer = 1 To 501
                        ProcessSMSstack()
                        If I Mod 500 = 0 Then CheckSMSSend()
                        Threading.Thread.Sleep(57)
                    Next

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Loop
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    Sub CheckSMSSend()

        Try
            If NO_SMS Then Exit Sub
            If Not IsSMStime(Now) Then Exit Sub
            If Not MyParams.SMSInformer.UseSMSInformer Then Exit Sub
            If Not MyParams.FirstDaysProcessed Then Exit Sub

            Dim IsSend As Boolean = False
            MyParams.PrevSMSCheckTime = Now
            SMS_Stack.Clear()
            Dim SendCount = 0
            Dim us As New List(Of User)
            us.AddRange(UsersArray)

            For I As Integer = us.Count - 1 To 0 Step -1
                Try
                    If ExitInitialized Then Exit Sub

                    Dim us1 = us(I)
                    Dim SMSText As String = ""

                    Dim TemplateHTMLfilePath As String = ""
                    If (Now - us1.Billing.LastSMSSendAction).TotalMinutes < 0 Then us1.Billing.LastSMSSendAction = Today
                    If us1.Billing.LastSMSSendAction = Nothing Then
                        us1.Billing.NoSendSMMore = False
                        us1.Billing.SMSFirstSend_ByDays = False
                        us1.Billing.SMSSecondSend_ByDays = False
                        us1.Billing.SMSFirstSend_ByMoney = False
                        us1.Billing.SMSSecondSend_ByMoney = False
                    End If

                    If (us1.Billing.LastSMSSendAction - Now).TotalSeconds > 0 Then us1.Billing.LastSMSSendAction = Now

                    If (us1.PersonalInfo.MobileTel.Length < 7 And us1.PersonalInfo.Mail.Length < 3) Or us1.Billing.Tarif.Archive Or (Now - us1.Billing.LastBallanceChanged).TotalSeconds < 60 Then Continue For
                    Dim DAYSLeft As Integer = 9999

                    If us1.Billing.StatusON Then
                        If us1.Billing.NeedToUpdateRecomendations Or us1.ActiveState.DaysToStop2 = Nothing Then ProcessStopDate(us1, Now)
                        DAYSLeft = us1.ActiveState.DaysToStop3

                    End If

                    If MyParams.SMSInformer.UseMoneyAlarmCheck Then
                        us1.Billing.MoneyPrevSMSsend = us1.Billing.Money
                        If ((us1.Billing.Money) <= MyParams.SMSInformer.MinBal) And (us1.Billing.Money > MyParams.SMSInformer.MinBal2) And (us1.ActiveState.DaysToStop3 < 7) And us1.ActiveState.DaysToStop2 <> Nothing Then
                            If Not us1.Billing.SMSFirstSend_ByMoney And (Now - us1.Billing.LastSendSMSByMoney).TotalMinutes > 60 Then
                                us1.Billing.LastSMSSendAction = Now
                                If MyParams.UseTelegramMessages And us1.Billing.TelegramUserID > -1 And us1.Billing.TelegramGoodUser And us1.Billing.SendToTelegram Then SMSText = MyParams.SMSInformer.SMSInformerTextCash2(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2.ToString).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#DAYS#", DAYSLeft).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract) Else SMSText = MyParams.SMSInformer.SMSInformerTextCash(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2.ToString).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#DAYS#", DAYSLeft).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract)
                                Try
                                    If MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage) > -1 Then
                                        Dim wtempl As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage))
                                        If Not IsNothing(wtempl) Then If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then TemplateHTMLfilePath = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & wtempl.FileName) Else TemplateHTMLfilePath = PreparePath(ConfPath & "\templates\for_clients\" & wtempl.FileName)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                us1.Billing.SMSFirstSend_ByMoney = True
                                If us1.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMSText, us1, 1, us1.PersonalInfo.MobileTel, False, Now, False, -1, MyParams.SMSOnlyToMessangers, False, False))

                                If us1.Billing.UseEmail Then
                                    Dim EM As New Mail(us1.PersonalInfo.Mail, SMSText, us1)
                                    EM.HTML_File = TemplateHTMLfilePath
                                    EM.SendMail()
                                End If

                                Continue For
                            End If
                        ElseIf (us1.Billing.Money <= MyParams.SMSInformer.MinBal2) And (us1.ActiveState.DaysToStop3 < 7) And us1.ActiveState.DaysToStop2 <> Nothing Then
                            If (Not us1.Billing.SMSSecondSend_ByMoney) And ((-us1.Billing.MyCredit) < MyParams.SMSInformer.MinBal2) And (Now - us1.Billing.LastSendSMSByMoney).TotalMinutes > 60 Then
                                us1.Billing.LastSMSSendAction = Now
                                If MyParams.UseTelegramMessages And us1.Billing.TelegramUserID > -1 And us1.Billing.TelegramGoodUser And us1.Billing.SendToTelegram Then SMSText = MyParams.SMSInformer.SMSInformerTextCash2(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2.ToString).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#DAYS#", DAYSLeft).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract) Else SMSText = MyParams.SMSInformer.SMSInformerTextCash(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2.ToString).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#DAYS#", DAYSLeft).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract)


                                us1.Billing.SMSFirstSend_ByMoney = True
                                us1.Billing.SMSSecondSend_ByMoney = True
                                Try
                                    If MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage) > -1 Then
                                        Dim wtempl As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage))
                                        If Not IsNothing(wtempl) Then If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then TemplateHTMLfilePath = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & wtempl.FileName) Else TemplateHTMLfilePath = PreparePath(ConfPath & "\templates\for_clients\" & wtempl.FileName)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                If us1.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMSText, us1, 2, us1.PersonalInfo.MobileTel, False, Now, False, -1, MyParams.SMSOnlyToMessangers, False, False))

                                If us1.Billing.UseEmail Then
                                    Dim EM As New Mail(us1.PersonalInfo.Mail, SMSText, us1)
                                    EM.HTML_File = TemplateHTMLfilePath
                                    EM.SendMail()
                                End If

                                Continue For
                            End If
                        End If

                    End If

                    If Not us1.Billing.StatusON Then Continue For
                    If Not MyParams.SMSInformer.UseDateAlarmCheck Then Continue For

                    If DAYSLeft < 0 Then Continue For


                    If (Now - us1.Billing.LastSMSSendAction).TotalMinutes > 1 Then
                        us1.Billing.LastSMSSendAction = Now
                        If MyParams.SMSInformer.SMSSendPeriod2 = 0 Then
                        ElseIf DAYSLeft <= MyParams.SMSInformer.SMSSendPeriod2 And DAYSLeft > 0 And us1.ActiveState.DaysToStop2 <> Nothing Then
                            If Not us1.Billing.SMSSecondSend_ByDays And (Now - us1.Billing.LastSendSMSByMoney).TotalMinutes > 60 Then
                                If MyParams.SMSCards.Count > 0 And us1.PersonalInfo.MobileTel.Length > 5 Then
                                    SMSText = MyParams.SMSInformer.SMSInformerTextCash(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#DAYS#", DAYSLeft).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract)

                                    us1.Billing.SMSFirstSend_ByDays = True
                                    us1.Billing.SMSSecondSend_ByDays = True
                                    Try
                                        If MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage) > -1 Then
                                            Dim wtempl As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage))
                                            If Not IsNothing(wtempl) Then If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then TemplateHTMLfilePath = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & wtempl.FileName) Else TemplateHTMLfilePath = PreparePath(ConfPath & "\templates\for_clients\" & wtempl.FileName)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try

                                    If us1.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMSText, us1, 1, us1.PersonalInfo.MobileTel, False, Now, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                    If us1.Billing.UseEmail Then
                                        Dim EM As New Mail(us1.PersonalInfo.Mail, SMSText, us1)
                                        EM.HTML_File = TemplateHTMLfilePath
                                        EM.SendMail()
                                    End If
                                    Continue For
                                End If
                            End If
                        End If
                        If MyParams.SMSInformer.SMSSendPeriod = 0 Then Continue For
                        If DAYSLeft <= MyParams.SMSInformer.SMSSendPeriod And DAYSLeft > MyParams.SMSInformer.SMSSendPeriod2 And DAYSLeft > 0 And us1.ActiveState.DaysToStop2 <> Nothing Then
                            If Not us1.Billing.SMSFirstSend_ByDays Then
                                If MyParams.SMSCards.Count > 0 And us1.PersonalInfo.MobileTel.Length > 5 And (Now - us1.Billing.LastSendSMSByMoney).TotalMinutes > 60 Then
                                    us1.Billing.SMSFirstSend_ByDays = True
                                    SMSText = MyParams.SMSInformer.SMSInformerTextCash(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#DAYS#", DAYSLeft).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract)
                                    Try
                                        If MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage) > -1 Then
                                            Dim wtempl As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage))
                                            If Not IsNothing(wtempl) Then If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then TemplateHTMLfilePath = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & wtempl.FileName) Else TemplateHTMLfilePath = PreparePath(ConfPath & "\templates\for_clients\" & wtempl.FileName)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try

                                    If us1.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMSText, us1, 1, us1.PersonalInfo.MobileTel, False, Now, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                    If us1.Billing.UseEmail Then
                                        Dim EM As New Mail(us1.PersonalInfo.Mail, SMSText, us1)
                                        EM.HTML_File = TemplateHTMLfilePath
                                        EM.SendMail()
                                    End If
                                End If
                            End If

                        ElseIf ((DAYSLeft = 0) And (DAYSLeft < MyParams.SMSInformer.SMSSendPeriod) And (Not us1.Billing.SMSFirstSend_ByDays)) Then
                            If MyParams.SMSCards.Count > 0 And us1.PersonalInfo.MobileTel.Length > 5 And (Now - us1.Billing.LastSendSMSByMoney).TotalMinutes > 60 Then
                                us1.Billing.SMSFirstSend_ByDays = True
                                SMSText = MyParams.SMSInformer.SMSInformerTextCash(us1.Billing.UserWEBlanguage).Replace("#USRLOGIN#", us1.Autorize.Login).Replace("#USRPASS#", us1.Autorize.Pass).Replace("#STOPDATE#", us1.ActiveState.DaysToStop2).Replace("#NAME#", us1.PersonalInfo.FIO2).Replace("#DAYS#", DAYSLeft).Replace("#CASH#", GetFormatedMoney(us1.Billing.Money)).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", us1.Billing.MyContractPreffix & us1.PersonalInfo.Contract)
                                Try
                                    If MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage) > -1 Then
                                        Dim wtempl As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(us1.Billing.UserWEBlanguage))
                                        If Not IsNothing(wtempl) Then If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then TemplateHTMLfilePath = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & wtempl.FileName) Else TemplateHTMLfilePath = PreparePath(ConfPath & "\templates\for_clients\" & wtempl.FileName)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                If us1.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMSText, us1, 1, us1.PersonalInfo.MobileTel, False, Now, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                If us1.Billing.UseEmail Then
                                    Dim EM As New Mail(us1.PersonalInfo.Mail, SMSText, us1)
                                    EM.HTML_File = TemplateHTMLfilePath
                                    EM.SendMail()
                                End If
                            End If
                        End If

                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            us.Clear()
            us = Nothing

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        For Each V In SMS_Stack
            Try
                SMSObj.Usr = Nothing
                SMSObj.Usr = V.Usr
                SMSObj.SMSText = V.Text
                SMSObj.ToAbonent = V.Usr.PersonalInfo.MobileTel
                SMSObj.SMSOnlyToMessangers = V.OnlyToMessangers
                SMSObj.ReplyToEmail = V.ReplyToEmail
                SMSObj.ReplyToAgent = V.ReplyToAgent
                SMSObj.SendSMS()
                CleanlUp()
                If MyParams.SMS_Send_Interval > 0 Then Threading.Thread.Sleep(MyParams.SMS_Send_Interval * 999)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try


        Next


    End Sub

    Private Sub ProcessSMSstack()
        Try
            If NO_SMS Then Exit Sub
            For I As Integer = 0 To MyParams.SMS_Stack.Count - 1
                If ExitInitialized Then Exit Sub
                If I >= MyParams.SMS_Stack.Count Then Exit For
                Dim v = MyParams.SMS_Stack(I)
                Try
                    If String.IsNullOrEmpty(v.Text) Or (Now - v.SendTime).TotalDays > 1 Then

                        SyncLock MyParams.SMS_Stack
                            MyParams.SMS_Stack.Remove(v)
                        End SyncLock

                        Continue For
                    End If
                    If Not v.Forced Then If Not IsSMStime(Now) Then Continue For

                    Dim usr As User = Nothing
                    If (Now - v.SendTime).TotalSeconds > 0 Then
                        If v.AfterDelayedPay Then If Not IsNothing(v.Usr) Then If IsPromisedPay(v.Usr, 0, False, False) Then Continue For
                        SMSObj.SMSText = v.Text
                        If Not v.FreeSMS Then
                            If IsNothing(v.Usr) Then
                            Else
                                Dim u3 As User = v.Usr
                                If Not IsNothing(u3) Then
                                    usr = u3
                                    SMSObj.Usr = usr
                                    If v.Tel.Length < 5 Then
                                        SMSObj.ToAbonent = usr.PersonalInfo.MobileTel
                                    End If
                                    GoTo CONT123
                                End If
                            End If

                            If Not IsNothing(v.Tel) Then
                                If v.Tel.Length > 0 Then SMSObj.ToAbonent = v.Tel
                            End If
                        Else
                            SMSObj.ToAbonent = v.Tel
                            Dim u3 As User = v.Usr
                            If Not IsNothing(u3) Then
                                usr = u3
                                SMSObj.Usr = usr
                                If v.Tel.Length < 5 Then
                                    SMSObj.ToAbonent = usr.PersonalInfo.MobileTel
                                End If
                            End If
                        End If
CONT123:
                        If IsNothing(usr) Then
                            usr = FindUSRindexFromTel(v.Tel)
                            If Not IsNothing(usr) Then SMSObj.Usr = usr
                        End If
                        If Not IsNothing(usr) Then SMSObj.NoSendEmail = True
                        SMSObj.SUCCESS = True
                        SMSObj.SMSOnlyToMessangers = v.OnlyToMessangers
                        SMSObj.ReplyToEmail = v.ReplyToEmail
                        SMSObj.ReplyToAgent = v.ReplyToAgent
                        SMSObj.SendSMS()
                        If MyParams.SMS_Send_Interval > 0 Then Threading.Thread.Sleep(MyParams.SMS_Send_Interval * 999)
                        If SMSObj.SUCCESS Then
                            SyncLock MyParams.SMS_Stack
                                MyParams.SMS_Stack.Remove(v)
                            End SyncLock
                        Else
                            If v.ErrorCount >= MyParams.SmsErrorThreshold Then
                                SyncLock MyParams.SMS_Stack
                                    MyParams.SMS_Stack.Remove(v)
                                End SyncLock
                            Else
                                v.SendTime = Now.AddMinutes(10)
                                v.IsError = True
                                v.ErrorCount += 1
                            End If

                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

End Class

End Namespace
