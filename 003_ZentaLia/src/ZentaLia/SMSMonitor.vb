' Runs a background worker that sends balance and expiry notices to users by SMS, Telegram text
' and email, and drains a shared outgoing message queue. Go waits about 18.6 seconds, creates one
' reusable SMS sender, and then loops forever. It calls ProcessSMSstack about every 57 ms and
' CheckSMSSend once per 501 iterations. CheckSMSSend scans all users and sets per-user billing
' flags so that each notice goes out once. It collects its SMS in the instance list SMS_Stack and
' sends them at the end. ProcessSMSstack works on the separate shared queue MyParams.SMS_Stack,
' with delayed sends and retries.
Namespace ZentaLia
Class SMSMonitor
    ''' <summary>
    ''' One sender instance is shared by both CheckSMSSend and ProcessSMSstack. Each send overwrites
    ''' its recipient, text and reply properties first, so the two must not run at the same time on
    ''' this object.
    ''' </summary>
    Private SMSObj As SMS
    Private EM As Mail

    ''' <summary>
    ''' This list is rebuilt on each CheckSMSSend pass and emptied at its start. It is separate from
    ''' the shared MyParams.SMS_Stack queue that ProcessSMSstack drains.
    ''' </summary>
    Private SMS_Stack As New List(Of Settings.SMS_SEND_INFO)

    Friend Sub Go()
        ' Startup delay of 31 sleeps of 599 ms, about 18.6 seconds, before any sender is created
        ' or any message is sent.
        For i = 0 To 30
            Threading.Thread.Sleep(599)
        Next
        SMSObj = New SMS
        EM = New Mail("", "", Nothing)

        ' Set once here; it stays in force for every later send through this shared instance.
        SMSObj.NoShowWindow = True

        Try
            ' Never leaves by itself. An exception inside one batch is logged by the inner Catch,
            ' and the Do loop starts the next batch.
            Do
                Try
                    ' The loop runs 501 times. Only i = 500 satisfies i Mod 500 = 0 (501 Mod 500 =
                    ' 1), so each batch does one full user check after 500 queue passes. That is
                    ' at least 500 × 57 ms, about 28.5 seconds, plus processing time.
                    For i As Integer = 1 To 500 + 1
                        ProcessSMSstack()
                        If i Mod 500 = 0 Then CheckSMSSend()
                        Threading.Thread.Sleep(57)
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub

    ''' <summary>
    ''' Builds notices for every user in two stages. Money alarms compare the balance with MinBal
    ''' and MinBal2. Date alarms compare the days left (Days) with SMSSendPeriod and SMSSendPeriod2.
    ''' Once-only flags on usr.Billing stop each notice from repeating until they are reset. SMS
    ''' texts are queued locally and sent after the scan, while emails are sent right away inside
    ''' the scan.
    ''' </summary>
    Public Sub CheckSMSSend()
        Try
            ' Global guards: SMS disabled, outside the allowed sending hours, informer turned off,
            ' or first-day processing not yet done. In any of these cases nothing is scanned or
            ' sent.
            If NO_SMS Then Exit Sub
            If Not IsSMStime(Now) Then Exit Sub
            If Not MyParams.SMSInformer.UseSMSInformer Then Exit Sub
            If Not MyParams.FirstDaysProcessed Then Exit Sub

            Dim m_Template_Path As String
            Dim m_CloseDocument As Boolean = False

            ' Records the check time before any user is processed, so it is set even if the scan
            ' later fails.
            MyParams.PrevSMSCheckTime = Now

            SMS_Stack.Clear()
            Dim sendCount As Integer = 0

            ' Copies the global user collection into a local list, so the loop walks a fixed
            ' snapshot of users.
            Dim users As New List(Of User)
            users.AddRange(UsersArray)

            For i As Integer = users.Count - 1 To 0 Step -1
                Try
                    ' Exit Sub leaves the whole method, so the local SMS_Stack built so far is not
                    ' sent on shutdown.
                    If ExitInitialized Then Exit Sub
                    Dim usr As User = users(i)
                    Dim SMStext As String = ""
                    m_Template_Path = ""

                    If ((Now - usr.Billing.LastSMSSendAction).TotalMinutes < 0) Then usr.Billing.LastSMSSendAction = Today
                    ' A Date compared with Nothing checks for the default value, meaning no action
                    ' has ever been recorded. In that case all once-only notice flags are cleared
                    ' so the user can receive every notice again.
                    If usr.Billing.LastSMSSendAction = Nothing Then
                        usr.Billing.NoSendSMMore = False
                        usr.Billing.SMSFirstSend_ByDays = False
                        usr.Billing.SMSSecondSend_ByDays = False
                        usr.Billing.SMSFirstSend_ByMoney = False
                        usr.Billing.SMSSecondSend_ByMoney = False
                    End If
                    If (usr.Billing.LastSMSSendAction - Now).TotalSeconds > 0 Then usr.Billing.LastSMSSendAction = Now

                    ' Skips the user when there is no usable contact (mobile shorter than 7 and
                    ' mail shorter than 3 characters), when the tariff is archived, or when the
                    ' balance changed less than 60 seconds ago.
                    If (usr.PersonalInfo.MobileTel.Length < 7 And usr.PersonalInfo.Mail.Length < 3) Or usr.Billing.Tarif.Archive Or ((Now - usr.Billing.LastBallanceChanged).TotalSeconds < 60) Then
                        Continue For
                    End If

                    ' 9999 stays in place for inactive users. The money checks below read
                    ' DaysToStop3 directly and do not use Days.
                    Dim Days As Integer = 9999

                    If usr.Billing.StatusON Then
                        ' The stop date is recomputed when billing flags it as stale or when
                        ' DaysToStop2 is unset, so that DaysToStop3 is current before it is read.
                        If usr.Billing.NeedToUpdateRecomendations Or usr.ActiveState.DaysToStop2 = Nothing Then
                            ProcessStopDate(usr, Now)
                        End If

                        Days = usr.ActiveState.DaysToStop3
                    End If

                    If (MyParams.SMSInformer.UseMoneyAlarmCheck) Then
                        ' The current balance is stored on every pass while money alarms are on,
                        ' whether or not a notice is sent.
                        usr.Billing.MoneyPrevSMSsend = usr.Billing.Money
                        ' First money threshold: the balance is at or below MinBal but still above
                        ' MinBal2, fewer than 7 days are left, and a stop date exists. Example:
                        ' with MinBal 50 and MinBal2 10, a balance of 30 falls here, and a balance
                        ' of 10 falls to the second branch.
                        If usr.Billing.Money <= MyParams.SMSInformer.MinBal And usr.Billing.Money > MyParams.SMSInformer.MinBal2 And usr.ActiveState.DaysToStop3 < 7 And usr.ActiveState.DaysToStop2 <> Nothing Then
                            If Not usr.Billing.SMSFirstSend_ByMoney Then
                                usr.Billing.LastSMSSendAction = Now
                                ' Users reachable by Telegram (the feature is on, they have an ID,
                                ' and they are marked good and opted in) get the
                                ' SMSInformerTextCash2 text. Everyone else gets
                                ' SMSInformerTextCash. Both fill the same placeholders.
                                If MyParams.UseTelegramMessages And usr.Billing.TelegramUserID > -1 And usr.Billing.TelegramGoodUser And usr.Billing.SendToTelegram Then
                                    SMStext = MyParams.SMSInformer.SMSInformerTextCash2(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                        Replace("#USRPASS#", usr.Autorize.Pass). _
                                        Replace("#STOPDATE#", usr.ActiveState.DaysToStop2.ToString). _
                                        Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                        Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                        Replace("#DAYS#", Days). _
                                        Replace("#CASHNAME#", MyParams.CurrencyName). _
                                        Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)
                                Else
                                    SMStext = MyParams.SMSInformer.SMSInformerTextCash(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                        Replace("#USRPASS#", usr.Autorize.Pass). _
                                        Replace("#STOPDATE#", usr.ActiveState.DaysToStop2.ToString()). _
                                        Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                        Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                        Replace("#DAYS#", Days). _
                                        Replace("#CASHNAME#", MyParams.CurrencyName). _
                                        Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)
                                End If

                                Try
                                    ' SMSInformerTextCash3 holds a template ID for the language,
                                    ' where -1 means none. When the template is found, its file
                                    ' becomes the HTML body of the email. The path comes from the
                                    ' web folder or from ConfPath, depending on ConfigPathType. A
                                    ' failure here is logged and the email is sent with an empty
                                    ' template path.
                                    If MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage) > -1 Then
                                        Dim mFile As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage))
                                        If Not IsNothing(mFile) Then
                                            If MyParams.ConfigPathType = ZentaLia.Settings.ConfigPathTypeInfo.Direct Then
                                                m_Template_Path = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & mFile.FileName)
                                            Else
                                                m_Template_Path = PreparePath(ConfPath & "\templates\for_clients\" & mFile.FileName)
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                ' Marks the first money notice as done before any channel is used,
                                ' so it is not repeated even if neither UseSMS nor UseEmail is
                                ' set.
                                usr.Billing.SMSFirstSend_ByMoney = True
                                If usr.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext, usr, 1, usr.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                If usr.Billing.UseEmail Then
                                    Dim EM As New Mail(usr.PersonalInfo.Mail, SMStext, usr)
                                    EM.HTML_File = m_Template_Path
                                    EM.SendMail()
                                End If
                                ' After a money notice the date checks are skipped for this user
                                ' on this pass.
                                GoTo goon
                            End If
                        ElseIf usr.Billing.Money <= MyParams.SMSInformer.MinBal2 And usr.ActiveState.DaysToStop3 < 7 And usr.ActiveState.DaysToStop2 <> Nothing Then
                            ' Sent only when MinBal2 lies above the negative credit limit.
                            ' Example: MyCredit 100 and MinBal2 -50 gives -50 > -100, so it is
                            ' sent. With MinBal2 -150 it is never sent.
                            If Not usr.Billing.SMSSecondSend_ByMoney And MyParams.SMSInformer.MinBal2 > -usr.Billing.MyCredit Then
                                usr.Billing.LastSMSSendAction = Now
                                If MyParams.UseTelegramMessages And usr.Billing.TelegramUserID > -1 And usr.Billing.TelegramGoodUser And usr.Billing.SendToTelegram Then
                                    SMStext = MyParams.SMSInformer.SMSInformerTextCash2(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                        Replace("#USRPASS#", usr.Autorize.Pass). _
                                        Replace("#STOPDATE#", usr.ActiveState.DaysToStop2.ToString). _
                                        Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                        Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                        Replace("#DAYS#", Days). _
                                        Replace("#CASHNAME#", MyParams.CurrencyName). _
                                        Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)
                                Else
                                    SMStext = MyParams.SMSInformer.SMSInformerTextCash(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                         Replace("#USRPASS#", usr.Autorize.Pass). _
                                         Replace("#STOPDATE#", usr.ActiveState.DaysToStop2.ToString()). _
                                         Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                         Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                         Replace("#DAYS#", Days). _
                                         Replace("#CASHNAME#", MyParams.CurrencyName). _
                                         Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)
                                End If

                                ' Both money flags are set, so a user who drops straight below
                                ' MinBal2 never gets the first-threshold notice afterwards.
                                usr.Billing.SMSFirstSend_ByMoney = True
                                usr.Billing.SMSSecondSend_ByMoney = True

                                Try
                                    If MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage) > -1 Then
                                        Dim mFile As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage))
                                        If Not IsNothing(mFile) Then
                                            If MyParams.ConfigPathType = ZentaLia.Settings.ConfigPathTypeInfo.Direct Then
                                                m_Template_Path = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & mFile.FileName)
                                            Else
                                                m_Template_Path = PreparePath(ConfPath & "\templates\for_clients\" & mFile.FileName)
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                ' The fourth constructor argument is 2 here, where every other
                                ' notice queues with 1.
                                If usr.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext, usr, 2, usr.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                If usr.Billing.UseEmail Then
                                    Dim EM As New Mail(usr.PersonalInfo.Mail, SMStext, usr)
                                    EM.HTML_File = m_Template_Path
                                    EM.SendMail()
                                End If

                                GoTo goon
                            End If
                        End If
                    End If

                    ' Inactive users receive money notices only. The date checks below apply to
                    ' active users.
                    If Not usr.Billing.StatusON Then GoTo goon

                    If MyParams.SMSInformer.UseDateAlarmCheck Then
                        If Days < 0 Then GoTo goon

                        ' Date notices are considered only if the last action is more than a
                        ' minute old. The timestamp is then refreshed whether or not anything is
                        ' sent, which holds off date checks for another minute.
                        If ((Now - usr.Billing.LastSMSSendAction).TotalMinutes > 1) Then
                            usr.Billing.LastSMSSendAction = Now
                            ' A zero SMSSendPeriod2 disables the near-expiry notice. The empty
                            ' branch is intentional.
                            If MyParams.SMSInformer.SMSSendPeriod2 = 0 Then '1 SMS
                            ElseIf Days <= MyParams.SMSInformer.SMSSendPeriod2 And Days > 0 And usr.ActiveState.DaysToStop2 <> Nothing Then
                                If Not usr.Billing.SMSSecondSend_ByDays Then
                                    ' Requires at least one SMS card and a mobile longer than 5
                                    ' characters, even when the user would only be reached by
                                    ' email.
                                    If MyParams.SMSCards.Count > 0 And usr.PersonalInfo.MobileTel.Length > 5 Then
                                        SMStext = MyParams.SMSInformer.SMSInformerTextCash(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                            Replace("#USRPASS#", usr.Autorize.Pass). _
                                            Replace("#STOPDATE#", usr.ActiveState.DaysToStop2). _
                                            Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                            Replace("#DAYS#", Days). _
                                            Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                            Replace("#CASHNAME#", MyParams.CurrencyName). _
                                            Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)

                                        ' Both date flags are set, so the earlier-window notice
                                        ' below cannot fire after the near-expiry one.
                                        usr.Billing.SMSFirstSend_ByDays = True
                                        usr.Billing.SMSSecondSend_ByDays = True

                                        Try
                                            If MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage) > -1 Then
                                                Dim mFile As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage))
                                                If Not IsNothing(mFile) Then
                                                    If MyParams.ConfigPathType = ZentaLia.Settings.ConfigPathTypeInfo.Direct Then
                                                        m_Template_Path = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & mFile.FileName)
                                                    Else
                                                        m_Template_Path = PreparePath(ConfPath & "\templates\for_clients\" & mFile.FileName)
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try

                                        If usr.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext, usr, 1, usr.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                        If usr.Billing.UseEmail Then
                                            Dim EM As New Mail(usr.PersonalInfo.Mail, SMStext, usr)
                                            EM.HTML_File = m_Template_Path : EM.SendMail()
                                        End If
                                    End If
                                End If
                            End If

                            ' A zero SMSSendPeriod disables both the early-window and the zero-day
                            ' notices.
                            If MyParams.SMSInformer.SMSSendPeriod = 0 Then
                            ElseIf Days <= MyParams.SMSInformer.SMSSendPeriod And Days > MyParams.SMSInformer.SMSSendPeriod2 And Days > 0 And usr.ActiveState.DaysToStop2 <> Nothing Then
                                If Not usr.Billing.SMSFirstSend_ByDays Then
                                    If MyParams.SMSCards.Count > 0 And usr.PersonalInfo.MobileTel.Length > 5 Then
                                        ' The flag is set before the text is built, so an
                                        ' exception later in this block still counts the notice as
                                        ' sent.
                                        usr.Billing.SMSFirstSend_ByDays = True
                                        SMStext = MyParams.SMSInformer.SMSInformerTextCash(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                            Replace("#USRPASS#", usr.Autorize.Pass). _
                                            Replace("#STOPDATE#", usr.ActiveState.DaysToStop2). _
                                            Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                            Replace("#DAYS#", Days). _
                                            Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                            Replace("#CASHNAME#", MyParams.CurrencyName). _
                                            Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)


                                        Try
                                            If MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage) > -1 Then
                                                Dim mFile As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage))
                                                If Not IsNothing(mFile) Then
                                                    If MyParams.ConfigPathType = ZentaLia.Settings.ConfigPathTypeInfo.Direct Then
                                                        m_Template_Path = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & mFile.FileName)
                                                    Else
                                                        m_Template_Path = PreparePath(ConfPath & "\templates\for_clients\" & mFile.FileName)
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                        If usr.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext, usr, 1, usr.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                        If usr.Billing.UseEmail Then
                                            Dim EM As New Mail(usr.PersonalInfo.Mail, SMStext, usr)
                                            EM.HTML_File = m_Template_Path : EM.SendMail()
                                        End If
                                    End If
                                End If
                            ElseIf Days = 0 And Days < MyParams.SMSInformer.SMSSendPeriod Then
                                If Not usr.Billing.SMSFirstSend_ByDays Then
                                    If MyParams.SMSCards.Count > 0 And usr.PersonalInfo.MobileTel.Length > 5 Then
                                        usr.Billing.SMSFirstSend_ByDays = True
                                        SMStext = MyParams.SMSInformer.SMSInformerTextCash(usr.Billing.UserWEBlanguage).Replace("#USRLOGIN#", usr.Autorize.Login). _
                                            Replace("#USRPASS#", usr.Autorize.Pass). _
                                            Replace("#STOPDATE#", usr.ActiveState.DaysToStop2). _
                                            Replace("#NAME#", usr.PersonalInfo.FIO2). _
                                            Replace("#DAYS#", Days). _
                                            Replace("#CASH#", GetFormatedMoney(usr.Billing.Money)). _
                                            Replace("#CASHNAME#", MyParams.CurrencyName). _
                                            Replace("#CONTRACT#", usr.Billing.MyContractPreffix & usr.PersonalInfo.Contract)

                                        Try
                                            If MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage) > -1 Then
                                                Dim mFile As Settings.WEB_Template_Info = FindWEBTemplateByID(MyParams.SMSInformer.SMSInformerTextCash3(usr.Billing.UserWEBlanguage))
                                                If Not IsNothing(mFile) Then
                                                    If MyParams.ConfigPathType = ZentaLia.Settings.ConfigPathTypeInfo.Direct Then
                                                        m_Template_Path = PreparePath(MyParams.WEBFolder & "files\templates\for_clients\" & mFile.FileName)
                                                    Else
                                                        m_Template_Path = PreparePath(ConfPath & "\templates\for_clients\" & mFile.FileName)
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                        If usr.Billing.UseSMS Then SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext, usr, 1, usr.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                                        If usr.Billing.UseEmail Then
                                            Dim EM As New Mail(usr.PersonalInfo.Mail, SMStext, usr)
                                            EM.HTML_File = m_Template_Path : EM.SendMail()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
' Common exit point for every user that is skipped or already notified. It sits inside the
' per-user Try, so one user's exception does not stop the scan.
goon:
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Clears the local snapshot only; the global user collection is left unchanged.
            users.Clear() : users = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try


        ' Sends the queued notices one by one through the shared sender. A failed send is logged
        ' and the loop moves on, and nothing is retried.
        For Each item In SMS_Stack
            Try
                SMSObj.Usr = Nothing
                SMSObj.Usr = item.Usr
                SMSObj.SMSText = item.Text
                ' The recipient always comes from the user's current mobile number, not from the
                ' Tel stored in the queued item.
                SMSObj.ToAbonent = item.Usr.PersonalInfo.MobileTel
                SMSObj.SMSOnlyToMessangers = item.OnlyToMessangers
                SMSObj.ReplyToEmail = item.ReplyToEmail
                SMSObj.ReplyToAgent = item.ReplyToAgent
                SMSObj.SendSMS()
                CleanlUp()
                ' The pause between messages is SMS_Send_Interval × 999 ms. For example, 2 gives
                ' 1998 ms.
                If MyParams.SMS_Send_Interval > 0 Then Threading.Thread.Sleep(MyParams.SMS_Send_Interval * 999)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Drains the shared queue MyParams.SMS_Stack. It resolves a recipient and user for each due
    ''' entry, sends it, and then removes it. A failed entry is rescheduled ten minutes later.
    ''' </summary>
    Private Sub ProcessSMSstack()
        Try
            If NO_SMS Then Exit Sub

            For i As Integer = 0 To MyParams.SMS_Stack.Count - 1
                If ExitInitialized Then Exit Sub
                If i >= MyParams.SMS_Stack.Count Then Exit For
                Dim si As Settings.SMS_SEND_INFO = MyParams.SMS_Stack(i)
                Try
                    ' Entries with no text, or scheduled more than one day in the past, are
                    ' dropped without sending.
                    If String.IsNullOrEmpty(si.Text) Or ((Now - si.SendTime).TotalDays > 1) Then
                        MyParams.SMS_Stack.Remove(si)
                        Continue For
                    End If
                    ' Forced entries ignore the allowed sending hours. All other entries wait
                    ' while outside them.
                    If Not si.Forced Then
                        If Not IsSMStime(Now) Then Continue For
                    End If

                    Dim usr As User = Nothing

                    ' Only entries whose scheduled time has passed are sent. Future entries stay
                    ' queued untouched.
                    If (Now - si.SendTime).TotalSeconds > 0 Then
                        ' A delayed-pay entry stays queued for as long as IsPromisedPay reports
                        ' true for its user.
                        If si.AfterDelayedPay Then
                            If Not IsNothing(si.Usr) Then
                                If IsPromisedPay(si.Usr, 0, False, False) Then
                                    Continue For
                                End If
                            End If
                        End If

                        ' Clears the user left over from the previous send, so a stale user is
                        ' never attached to this message.
                        SMSObj.Usr = Nothing
                        SMSObj.SMSText = si.Text

                        ' For normal entries the user's mobile is used when the stored Tel is
                        ' shorter than 5 characters. Otherwise the stored Tel wins. Without a
                        ' user, any non-empty Tel is used.
                        If Not si.FreeSMS Then
                            If Not IsNothing(si.Usr) Then
                                Dim u = si.Usr
                                If Not IsNothing(u) Then
                                    usr = CType(u, User)
                                    SMSObj.Usr = usr

                                    If si.Tel.Length < 5 Then
                                        SMSObj.ToAbonent = usr.PersonalInfo.MobileTel
                                    Else
                                        SMSObj.ToAbonent = si.Tel
                                    End If
                                End If
                            End If
                            If IsNothing(usr) AndAlso Not IsNothing(si.Tel) Then
                                If si.Tel.Length > 0 Then SMSObj.ToAbonent = si.Tel
                            End If
                        Else
                            ' Free entries start from the stored Tel. They switch to the user's
                            ' mobile only when a user is attached and the Tel is shorter than 5
                            ' characters.
                            SMSObj.ToAbonent = si.Tel
                            Dim u = si.Usr
                            If Not IsNothing(u) Then
                                usr = CType(u, User)
                                SMSObj.Usr = usr
                                If si.Tel.Length < 5 Then SMSObj.ToAbonent = usr.PersonalInfo.MobileTel
                            End If

                        End If

                        ' Last resort: the user is looked up by telephone number so the send can
                        ' still be tied to an account.
                        If IsNothing(usr) Then
                            usr = FindUSRindexFromTel(si.Tel)
                            If Not IsNothing(usr) Then SMSObj.Usr = usr
                        End If

                        ' When a user is known, the sender is told not to email, and the message
                        ' goes only to the phone or messenger.
                        If Not IsNothing(usr) Then SMSObj.NoSendEmail = True
                        ' SUCCESS is preset to True, so a send counts as failed only if SendSMS
                        ' clears it.
                        SMSObj.SUCCESS = True
                        SMSObj.SMSOnlyToMessangers = si.OnlyToMessangers
                        SMSObj.ReplyToEmail = si.ReplyToEmail
                        SMSObj.ReplyToAgent = si.ReplyToAgent
                        SMSObj.SendSMS()

                        If MyParams.SMS_Send_Interval > 0 Then System.Threading.Thread.Sleep(MyParams.SMS_Send_Interval * 999)

                        If SMSObj.SUCCESS Then
                            MyParams.SMS_Stack.Remove(si)
                        Else
                            ' Retry rule: each failure moves SendTime ten minutes ahead and raises
                            ' ErrorCount by one. The entry is removed on a failure once ErrorCount
                            ' has reached 3. An entry that starts at 0 therefore gets four
                            ' attempts, ten minutes apart.
                            If si.ErrorCount >= 3 Then
                                MyParams.SMS_Stack.Remove(si)
                            Else
                                si.SendTime = Now.AddMinutes(10)
                                si.IsError = True
                                si.ErrorCount += 1
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

End Class
End Namespace
