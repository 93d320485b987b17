' Creates support tickets and waits on background SQL reads for the UI. CreateTicket inserts one
' row into the tickets table and uses the new row ID to queue a CREATE_TICKET command on
' SVC_Connector.CMD_Stack. It also uses that ID to send notification mails and an optional e-mail
' and SMS to the assigned master, each mail on its own thread. The three WaitBGsql routines start
' a reader method of an SQL_BG worker on a new thread and poll its ReadDone flag every 3 ms,
' pumping UI messages with Application.DoEvents and leaving early when the late-bound
' BackLink.NowClosing turns true. Ticket-type reads write counts into BaseTicketTypeCount and
' MyParams.TicketsTypes, while stock and money reads hand back the worker's list, or Nothing when
' it is empty.
Partial Module Core

#Region "Files"
    ''' <summary>
    ''' Returns the new ticket ID as text, or "-1" when the insert cannot reach the database or
    ''' anything throws. The Creator argument is not used as passed: it is overwritten with
    ''' MyCashier.GUID before the insert. NowClosing is passed by reference straight into
    ''' GetNewSQLConnection.
    ''' </summary>
    Friend Function CreateTicket(ClientName As String, Prichina As String, TicketTheme As String, Master As Settings.MasterInfo, Creator As String, Address As String, NewUsr As User, Prichina2 As String, ByRef NowClosing As Boolean, AlertTime As DateTime, use_alert_time As Boolean, fromUsr As User, Visible As Boolean) As String
        Try
            Dim BaseUsr As User
            ' An explicit fromUsr wins; otherwise the client is looked up by name, and BaseUsr may
            ' stay Nothing, in which case every later step takes its client-less branch.
            If IsNothing(fromUsr) Then
                BaseUsr = FindIndexCore.FindUSRindex(ClientName, False, -1, False)
            Else
                BaseUsr = fromUsr
            End If


            Dim SMS_TXT As String = ""
            Dim BaseUsrLogin As String = If(Not IsNothing(BaseUsr), BaseUsr.Autorize.Login, "")
            ' Without a client the user_name column gets 0 and user_login an empty string.
            Dim CreatorUsr As String = If(Not IsNothing(BaseUsr), BaseUsr.Autorize.ShortGUID, "0")

            Dim TicketThemes As New List(Of String)
            ' The three built-in themes take type indexes 0, 1 and 2 by their position in this
            ' list.
            TicketThemes.AddRange(New String() {Strings(812), Strings(1057), Strings(1058)})

            BaseUsrLogin = EscapeString(BaseUsrLogin)
            Dim TicketTypeIndex As Integer = -1
            Dim ttindex As Integer = TicketThemes.IndexOf(TicketTheme)
            If ttindex > -1 Then
                TicketTypeIndex = ttindex
            Else
                Dim ttype As Settings.TicketsTypeInfo = FindIndexCore.FindTicketTypeByName(TicketTheme, False)
                ' Configured types are stored as their ID plus 2, e.g. a type with ID 5 is written
                ' as 7; a theme matching nothing leaves -1.
                If Not IsNothing(ttype) Then TicketTypeIndex = ttype.ID + 2
            End If
            Creator = MyCashier.GUID
            Address = EscapeString(Address)


            '-----------------------
            Dim SQL As SQL = GetNewSQLConnection(False, Nothing, NowClosing, True)
            ' A blank User lets the file-list lookup inside the INSERT run when no new user is
            ' passed.
            If IsNothing(NewUsr) Then NewUsr = New User

            ' Master fallback order: the passed master, then the client's group default master,
            ' then MyParams.DefMasterGUID; if all are missing the row gets master 0 and the e-mail
            ' and SMS to the master are skipped.
            If IsNothing(Master) Then If Not IsNothing(BaseUsr) Then Master = FindIndexCore.FindMasterFromGUID(BaseUsr.Billing.Group.DefaultMaster)
            If IsNothing(Master) Then Master = FindIndexCore.FindMasterFromGUID(MyParams.DefMasterGUID)

            Dim MasterGUID As Long = 0
            If Not IsNothing(Master) Then MasterGUID = Master.GUID

            ' An unset AlertTime (the DateTime default) is stored as 2000-01-01; the SMS step
            ' later ignores any alert time whose year is not after 2000.
            If AlertTime = Nothing Then AlertTime = New DateTime(2000, 1, 1)

            ' Text fields pass through EscapeString before concatenation; ticketstatus and
            ' ticketreaded start at 0, ticketcomment is empty and closedate gets the 2000-1-1
            ' placeholder.
            Dim Sqltext As String = "INSERT INTO `tickets` (`user_name`,`tickettime`,`tickettext`,`ticketstatus`,`tickettype`,`ticketcomment`,`ticketmaster`,`ticketreaded`,`user_login`,`ticketcreator`,`ticketcomment2`,`closedate`,`working_address`,`filename`,`alerttime`,`use_alert_time`,`visible`) VALUES (" & CreatorUsr & ",'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & EscapeString(Prichina) & "',0,'" & TicketTypeIndex & "',''," & MasterGUID & ",0,'" & BaseUsrLogin & "','" & Creator & "','" & EscapeString(Prichina2) & "','2000-1-1','" & Address & "','" & GenerateBASE64_2(GetFilesStr(NewUsr.PersonalInfo.UserFiles)) & "','" & AlertTime.ToString("yyyy-MM-dd HH:mm:ss") & "', " & Int(use_alert_time) & "," & Int(Visible) & ");"
            SQL.ExecuteSQL(Sqltext)

            ' On a lost connection the statement is handed to AddToSQLStack and the function
            ' returns "-1" before any notification, because no ticket ID exists yet.
            If Not SQL.isConnected Then
                AddToSQLStack(Sqltext, True)
                Return -1
            End If
            ' LastInsertID is read right after the insert on the same connection; this number is
            ' used in the service command, mail subjects and SMS.
            Dim TicketID As Long = SQL.LastInsertID

            '--------------
            If Address.Trim.Length = 0 Then If Not IsNothing(BaseUsr) Then Address = GetAddressFromComponents(BaseUsr, False, False, MyParams.TicketAddressSize, True)


            Dim SendedTo As New List(Of String)
            Dim TicketSent As Boolean = False

            ' Each comma-separated entry longer than two characters counts as a recipient; SMS_TXT
            ' is rebuilt for each one, so after the loop it holds the text of the last accepted
            ' entry.
            For Each R As String In Split(MyParams.EmailsToTickets, ",")
                If R.Length > 2 Then
                    SMS_TXT = ""
                    Dim MAil_TO_SEND As Mail = Nothing
                    Dim MailBoxIndex As Long = 0
                    If Not IsNothing(BaseUsr) Then
                        Dim UsrAddress As String = Address
                        'create mail by user
                        If TicketTheme.Length > 0 Then SMS_TXT &= Strings(856) & " " & TicketTheme & vbNewLine
                        If Not IsNothing(Master) Then If Master.FIO2.Length > 0 Then SMS_TXT &= Strings(857) & " " & Master.FIO2 & vbNewLine

                        If BaseUsr.PersonalInfo.MobileTel.Length > 0 Then SMS_TXT &= Strings(270) & " " & BaseUsr.PersonalInfo.MobileTel & vbNewLine
                        If BaseUsr.PersonalInfo.Mail.Length > 0 Then SMS_TXT &= Strings(813) & " " & BaseUsr.PersonalInfo.Mail & vbNewLine
                        If BaseUsr.PersonalInfo.Telegram.Length > 0 Then SMS_TXT &= Strings(814) & " " & BaseUsr.PersonalInfo.Telegram & vbNewLine

                        If UsrAddress.Length > 0 Then SMS_TXT &= Strings(815) & " " & UsrAddress & vbNewLine

                        If Prichina.Length > 0 Then SMS_TXT &= Prichina


                        'mailbox
                        MAil_TO_SEND = New Mail(R, Strings(855) & " " & BaseUsr.Autorize.Client & vbNewLine & SMS_TXT, BaseUsr)
                    Else
                        If TicketTheme.Length > 0 Then SMS_TXT &= Strings(856) & " " & TicketTheme & vbNewLine
                        If Not IsNothing(Master) Then If Master.FIO2.Length > 0 Then SMS_TXT &= Strings(857) & " " & Master.FIO2 & vbNewLine
                        If Address.Length > 0 Then SMS_TXT &= Strings(815) & " " & Address & vbNewLine
                        If Prichina.Length > 0 Then SMS_TXT &= Prichina

                        MAil_TO_SEND = New Mail(R, SMS_TXT)
                    End If
                    If Not IsNothing(BaseUsr) Then MailBoxIndex = BaseUsr.Autorize.ShortGUID
                    ' CREATE_TICKET is queued once, on the first accepted entry, as mailbox index,
                    ' text and ticket ID separated by Chr(1); if EmailsToTickets has no entry
                    ' longer than two characters it is never queued.
                    If Not TicketSent Then
                        TicketSent = True
                        SVC_Connector.CMD_Stack.Add("CREATE_TICKET" & Chr(1) & CStr(MailBoxIndex) & Chr(1) & SMS_TXT & Chr(1) & CStr(TicketID))
                    End If
                    ' Mail goes out only when ticket mailing is on, a server account is set and
                    ' the entry contains "@"; entries without "@" still trigger the command above,
                    ' and SendedTo stops a repeated entry from getting two mails.
                    If MyParams.TicketsToEmail = True And MyParams.MailInfo.SrvAcc.Length > 3 And R.Contains("@") Then
                        If Not IsNothing(MAil_TO_SEND) Then
                            If SendedTo.IndexOf(R) < 0 Then
                                SendedTo.Add(R)
                                MAil_TO_SEND.Subject = "MikroBILL. " & Strings(816) & " " & CStr(TicketID)
                                MAil_TO_SEND.Yell = False
                                ' Each mail is sent on its own thread, so the ticket ID is
                                ' returned without waiting for delivery.
                                Dim MailTh As New Threading.Thread(AddressOf MAil_TO_SEND.SendMail)
                                MailTh.Start()
                            End If
                        End If
                    End If
                End If
            Next


            '-----------------------------------------------EMAIL
            If Not IsNothing(Master) Then
                If MyParams.AutoEmailToMaster = True Then
                    If Master.Email.Length > 3 Then
                        If Not IsNothing(BaseUsr) Then

                            ' SMS_TXT is not reset here, so the master's mail starts with the text
                            ' left over from the loop above and then adds login and password per
                            ' the MyParams flags, followed by the client's details.
                            If MyParams.SMS_To_Master_UsrLogin = True Then SMS_TXT &= Strings(271) & " " & BaseUsr.Autorize.Login & vbNewLine
                            If MyParams.SMS_To_Master_UsrPass = True Then SMS_TXT &= Strings(268) & " " & BaseUsr.Autorize.Pass & vbNewLine
                            ' Falls back to the client's stored address when the ticket address is
                            ' blank.
                            Dim AddressTEXT As String = If(Address.Trim.Length > 0, Address, BaseUsr.PersonalInfo.Address)

                            If TicketTheme.Length > 0 Then SMS_TXT &= Strings(856) & TicketTheme & vbNewLine
                            If BaseUsr.PersonalInfo.FIO2.Length > 0 Then SMS_TXT &= Strings(709) & ": " & BaseUsr.PersonalInfo.FIO2 & vbNewLine
                            If BaseUsr.PersonalInfo.MobileTel.Length > 0 Then SMS_TXT &= Strings(270) & " " & BaseUsr.PersonalInfo.MobileTel & vbNewLine
                            If BaseUsr.PersonalInfo.Mail.Length > 0 Then SMS_TXT &= Strings(813) & " " & BaseUsr.PersonalInfo.Mail & vbNewLine
                            If BaseUsr.PersonalInfo.Telegram.Length > 0 Then SMS_TXT &= Strings(814) & " " & BaseUsr.PersonalInfo.Telegram & vbNewLine
                            If AddressTEXT.Length > 0 Then SMS_TXT &= Strings(815) & " " & AddressTEXT & vbNewLine
                            If Prichina.Length > 0 Then SMS_TXT &= Prichina & vbNewLine
                            If Prichina2.Length > 0 Then SMS_TXT &= Prichina2
                            '----------------------------

                            If SendedTo.IndexOf(Master.Email) < 0 Then
                                SendedTo.Add(Master.Email)
                                Dim EmailToMaster As New Mail(Master.Email, Strings(855) & " " & BaseUsr.Autorize.Client & vbNewLine & SMS_TXT)
                                EmailToMaster.Subject = "MikroBILL. " & Strings(816) & " " & CStr(TicketID)
                                EmailToMaster.Yell = False
                                Dim MasterMailTh As New Threading.Thread(AddressOf EmailToMaster.SendMail)
                                MasterMailTh.Start()
                            End If
                        Else
                            If TicketTheme.Length > 0 Then SMS_TXT &= Strings(856) & " " & TicketTheme & vbNewLine
                            If Address.Length > 0 Then SMS_TXT &= Strings(815) & " " & Address & vbNewLine
                            If Prichina.Length > 0 Then SMS_TXT &= Prichina & vbNewLine
                            If Prichina2.Length > 0 Then SMS_TXT &= Prichina2

                            If SendedTo.IndexOf(Master.Email) < 0 Then
                                SendedTo.Add(Master.Email)
                                Dim EmailToMaster As New Mail(Master.Email, SMS_TXT)
                                EmailToMaster.Subject = "MikroBILL. " & Strings(816) & " " & CStr(TicketID)
                                EmailToMaster.Yell = False
                                Dim MasterMailTh As New Threading.Thread(AddressOf EmailToMaster.SendMail)
                                MasterMailTh.Start()
                            End If
                        End If
                    End If
                End If
            End If
            '-----------------------------SMS
            If Not IsNothing(Master) Then
                If MyParams.AutoSMSToMaster = True Then
                    If Master.Tel.Length > 6 Then
                        ' IP and MAC lists are gathered separately; a failure while reading them
                        ' is logged and the SMS still goes out with whatever was appended so far.
                        Dim IPs As New Text.StringBuilder
                        Dim MACs As New Text.StringBuilder

                        Try
                            If Not IsNothing(BaseUsr) Then
                                For ipi As Integer = 0 To BaseUsr.Autorize.IP_MAC.Count - 1
                                    Dim R As Settings.IP_MAC_Info = BaseUsr.Autorize.IP_MAC(ipi)
                                    If R.IP.Trim.Length > 0 Then IPs.Append(R.IP & ", ")
                                    If R.MAC_.Trim.Length > 0 Then MACs.Append(R.MAC_ & ", ")
                                Next
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Dim SMS_TXT_MASTER As String = ""
                        Dim SMS_TXT_MS As String = ""
                        If Not IsNothing(BaseUsr) Then
                            If MyParams.SMS_To_Master_TicketN = True Then SMS_TXT_MASTER &= TicketID & vbNewLine
                            If MyParams.SMS_To_Master_UsrLogin = True Then SMS_TXT_MASTER &= BaseUsr.Autorize.Login & vbNewLine
                            If MyParams.SMS_To_Master_UsrPass = True Then SMS_TXT_MASTER &= BaseUsr.Autorize.Pass & vbNewLine
                            If MyParams.SMS_To_Master_FIO = True And BaseUsr.PersonalInfo.FIO2.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.FIO2 & vbNewLine
                            If MyParams.SMS_To_Master_Contract = True And BaseUsr.PersonalInfo.Contract.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.Contract & vbNewLine
                            If MyParams.SMS_To_Master_Address = True And BaseUsr.PersonalInfo.Address.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.Address & vbNewLine
                            If MyParams.SMS_To_Master_Address2 = True And BaseUsr.PersonalInfo.Address2.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.Address2 & vbNewLine
                            If MyParams.SMS_To_Master_MobTel = True And BaseUsr.PersonalInfo.MobileTel.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.MobileTel & vbNewLine
                            If MyParams.SMS_To_Master_HomeTel = True And BaseUsr.PersonalInfo.HomeTel.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.HomeTel & vbNewLine
                            If MyParams.SMS_To_Master_Email = True And BaseUsr.PersonalInfo.Mail.Length > 0 Then SMS_TXT_MASTER &= BaseUsr.PersonalInfo.Mail & vbNewLine
                            If MyParams.SMS_To_Master_IP = True And IPs.Length > 0 Then SMS_TXT_MASTER &= IPs.ToString.TrimEnd.TrimEnd(",") & vbNewLine
                            If MyParams.SMS_To_Master_MAC = True And MACs.Length > 0 Then SMS_TXT_MASTER &= MACs.ToString.TrimEnd.TrimEnd(",") & vbNewLine
                            ' The year check drops the 2000-01-01 placeholder; a midnight time
                            ' part is stripped in both the zero-padded and the unpadded hour
                            ' forms, so a date-only alert shows just the date.
                            If MyParams.SMS_To_Master_AlertTime = True And AlertTime.Year > 2000 Then SMS_TXT_MASTER &= AlertTime.ToString.Replace(" 00:00:00", "").Replace(" 0:00:00", "")
                            SMS_TXT_MASTER &= vbNewLine

                            ' The client name leads the SMS only when a client was found; without
                            ' one the SMS holds just the theme and reason lines.
                            SMS_TXT_MS &= ClientName & vbNewLine
                        End If

                        If TicketTheme.Length > 0 Then SMS_TXT_MS &= TicketTheme & vbNewLine
                        If Prichina.Length > 0 Then SMS_TXT_MS &= Prichina & vbNewLine
                        If Prichina2.Length > 0 Then SMS_TXT_MS &= Prichina2 & vbNewLine

                        '----------------------------
                        If SMS_TXT_MASTER.Length > 0 Then SMS_TXT_MS &= SMS_TXT_MASTER & vbNewLine

                        ' Transliteration is applied to the whole finished text, just before
                        ' SendSMSToMaster.
                        If MyParams.MastersSMStranslit Then SMS_TXT_MS = Translit(SMS_TXT_MS)
                        SendSMSToMaster(Master, SMS_TXT_MS)
                    End If
                End If
            End If
            '-------------------------------------------

            Try
                ' Close errors are swallowed so an already inserted ticket is still returned.
                If Not IsNothing(SQL) Then
                    SQL.ConnectionClose()
                    SQL = Nothing
                End If
            Catch
            End Try

            Return TicketID
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
#End Region

    ''' <summary>
    ''' Runs the worker's ReadSQL on a new thread and blocks the caller in a DoEvents loop until
    ''' ReadDone, keeping the UI responsive. It returns without touching any counts when
    ''' BackLink.NowClosing becomes true; BackLink is late-bound and must expose NowClosing.
    ''' </summary>
    Friend Sub WaitBGsql_TicketTypes(SQL_BGwrk As SQL_BG, BackLink As Object)
        Try
            Dim SQLbgthrd As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL)
            SQLbgthrd.Start()

            Dim StatLastTime As DateTime = Now

            Do
                Threading.Thread.Sleep(3)
                If (Now - StatLastTime).TotalSeconds > 1 Then
                    StatLastTime = Now
                End If
                If BackLink.NowClosing Then Return
                Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone

            If Not IsNothing(SQL_BGwrk.ReadedData) Then
                If SQL_BGwrk.ReadedData.Count > 0 Then
                    ' Only the first row of the first result set is used: columns 0 to 2 fill
                    ' BaseTicketTypeCount, and each column k from 3 on fills
                    ' MyParams.TicketsTypes(k - 3). For example, with 4 configured types and 9
                    ' columns, columns 3 to 6 are used and 7 to 8 are ignored; null columns keep
                    ' the previous count.
                    For k As Integer = 0 To SQL_BGwrk.ReadedData(0)(0).Length - 1
                        If Not IsNothing(SQL_BGwrk.ReadedData(0)(0)(k)) Then
                            If k >= 3 Then
                                If (k - 3) < MyParams.TicketsTypes.Count Then
                                    MyParams.TicketsTypes(k - 3).Count = SQL_BGwrk.ReadedData(0)(0)(k)
                                Else
                                    Continue For
                                End If
                            Else
                                BaseTicketTypeCount(k) = SQL_BGwrk.ReadedData(0)(0)(k)
                            End If
                        End If
                    Next
                End If
            End If

            SQL_BGwrk = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same wait pattern using ReadSQL_Stock, with Yell passed to the worker; StatOut is late-bound
    ''' and must have a Text property. Returns the stock list, or Nothing when it is empty or
    ''' missing, when closing, or on error.
    ''' </summary>
    Friend Function WaitBGsql_Stock(SQL_BGwrk As SQL_BG, Yell As Boolean, BackLink As Object, StatOut As Object) As List(Of Settings.Stock_DB)
        Dim BackVar As List(Of Settings.Stock_DB) = Nothing
        Try
            SQL_BGwrk.Yell = Yell
            Dim SQLbgthrd As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL_Stock)
            SQLbgthrd.Start()

            Dim StatLastTime As DateTime = Now

            ' The status text grows by one dot per second of waiting, e.g. three dots after about
            ' three seconds.
            StatOut.Text = Strings(206) & " "

            Do
                Threading.Thread.Sleep(3)
                If (Now - StatLastTime).TotalSeconds > 1 Then
                    StatOut.Text &= "."
                    StatLastTime = Now
                End If
                ' Returning here gives Nothing while the started worker thread is left running.
                If BackLink.NowClosing Then Return Nothing
                Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone

            If Not IsNothing(SQL_BGwrk.ReadedData_Stock) Then
                If SQL_BGwrk.ReadedData_Stock.Count > 0 Then
                    BackVar = SQL_BGwrk.ReadedData_Stock
                End If
            End If

            If SQL_BGwrk.SQLobj.SQL_Status.Length > 5 Then
                If Not IsNothing(StatOut) Then StatOut = SQL_BGwrk.SQLobj.SQL_Status
            End If
            SQL_BGwrk = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return BackVar
    End Function

    ''' <summary>
    ''' Money counterpart of WaitBGsql_Stock; it also hands BackLink to the worker before starting
    ''' ReadSQL_Money, and its status text has no space before the dots.
    ''' </summary>
    Friend Function WaitBGsql_Money(SQL_BGwrk As SQL_BG, Yell As Boolean, BackLink As Object, StatOut As Object) As List(Of Settings.Money_DB)
        Dim BackVar As List(Of Settings.Money_DB) = Nothing
        Try
            SQL_BGwrk.Yell = Yell
            SQL_BGwrk.BackLink = BackLink
            Dim SQLbgthrd As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL_Money)
            SQLbgthrd.Start()

            Dim StatLastTime As DateTime = Now

            StatOut.Text = Strings(206)

            Do
                Threading.Thread.Sleep(3)
                If (Now - StatLastTime).TotalSeconds > 1 Then
                    StatOut.Text &= "."
                    StatLastTime = Now
                End If
                If BackLink.NowClosing Then Return Nothing
                Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone

            If Not IsNothing(SQL_BGwrk.ReadedData_Money) Then
                ' An empty list is treated like no data, so callers get Nothing rather than an
                ' empty list.
                If SQL_BGwrk.ReadedData_Money.Count > 0 Then
                    BackVar = SQL_BGwrk.ReadedData_Money
                End If
            End If

            If SQL_BGwrk.SQLobj.SQL_Status.Length > 5 Then
                If Not IsNothing(StatOut) Then StatOut = SQL_BGwrk.SQLobj.SQL_Status
            End If
            SQL_BGwrk = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return BackVar
    End Function

End Module
