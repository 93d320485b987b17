' Polls a POP3 mailbox in the background for payment notification emails and credits the balance
' of the matching user. Go wakes about once a second and calls ReadMail when more than
' EmailPaymentReadInterval minutes have passed since LastEmailRead. ReadMail connects, collects
' every header, sorts the headers newest first and hands them to CheckMails. CheckMails skips
' message IDs it has already seen and senders that are not trusted, picks a text body and passes
' it to ProcessMail when the body contains the keyword. ProcessMail builds tag descriptors from
' the EmailPaymentParams templates, extracts a user identifier and a sum, then credits the user or
' raises an alert, and writes the outcome to emailpay_log. MyParams.LastPaymentMailHashs holds the
' processed message IDs from one read to the next.
Imports OpenPop.Pop3
Imports OpenPop
Imports OpenPop.Mime

Namespace ZentaLia
Class Mail_BG

    ''' <summary>
    ''' Starts one full interval in the past, so the first comparison in Go already treats a mailbox
    ''' check as due. CheckMails also refreshes this value once per message, which pushes back the
    ''' next poll while a long batch is still being read.
    ''' </summary>
    Friend LastEmailRead As Date = Now.AddMinutes(-MyParams.EmailPaymentReadInterval)    'Время последней проверки почты
    Sub New()
        'Any Initialization Stuff

    End Sub
    ''' <summary>
    ''' Runs forever and is meant for a dedicated thread. Any exception is logged and the loop
    ''' continues, so one failed check never stops the polling.
    ''' </summary>
    Friend Sub Go()

        ' Keeps LastEmailRead at Now for 445 sleeps of 5 ms, about 2.2 seconds, so no check
        ' becomes due during startup.
        For i = 0 To 444
            LastEmailRead = Now
            Threading.Thread.Sleep(5)
        Next

        ' Moves LastEmailRead back one full interval, so the first check runs on the first or
        ' second pass of the loop below.
        LastEmailRead = Now.AddMinutes(-MyParams.EmailPaymentReadInterval)

        Do While True
            Try
                If MyParams.UseEmailPayment Then
                    Dim TSec = (Now - LastEmailRead).TotalSeconds
                    ' If the clock has moved backwards, LastEmailRead would be in the future.
                    ' Resetting it restarts the wait from now and avoids a negative elapsed time
                    ' that could hold the next check back for a long time.
                    If TSec < 0 Then LastEmailRead = Now
                    Dim EmT = CSng((Now - LastEmailRead).TotalMinutes)


                    ' Example: with an interval of 5 and a last read 5.02 minutes ago, EmT is
                    ' 5.02, so the check runs. The timestamp is set before ReadMail starts, so the
                    ' next wait is measured from the start of this read.
                    If EmT > MyParams.EmailPaymentReadInterval Then
                        LastEmailRead = Now
                        ReadMail()
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Threading.Thread.Sleep(999)
        Loop
    End Sub
    ''' <summary>
    ''' Reads one batch: it normalises the settings, opens the connection, sorts the headers and
    ''' delegates to CheckMails. The connection is always closed in the Finally block, and every
    ''' error is logged rather than thrown.
    ''' </summary>
    Public Sub ReadMail()
        Try
            ' A trusted-sender list that holds only one blank entry is emptied. CheckMails treats
            ' an empty list as "accept every sender".
            If MyParams.EmailPaymentTrustedSenders.Count = 1 Then If MyParams.EmailPaymentTrustedSenders.Item(0).Trim.Length = 0 Then MyParams.EmailPaymentTrustedSenders.Clear()
            ' Caps a batch at 100 messages. Because of this cap, MaxLastEmailHashD below always
            ' comes out as 100000.
            If MyParams.EmailPaymentLimit > 100 Then MyParams.EmailPaymentLimit = 100
            ' A server name shorter than 3 characters counts as not configured, and the read is
            ' skipped silently.
            If MyParams.EmailPaymentPOP3_Srv.Length < 3 Then Exit Sub
            Dim MyMail As New Pop3Client
            Try

                MyMail.Connect(MyParams.EmailPaymentPOP3_Srv, MyParams.EmailPaymentPOP3_Port, MyParams.EmailPaymentPOP3_SSL)
                MyMail.Authenticate(MyParams.EmailPaymentPOP3_Login, MyParams.EmailPaymentPOP3_Pass)
                If MyMail.Connected Then
                    Dim TM As Integer = MyParams.EmailPaymentLimit
                    Dim FCount = MyMail.GetMessageCount   'Все письма
                    Dim P% = 0
                    Dim CC% = 0
                    Dim NoFirst As Boolean = False

                    WriteToLog("Reading email pay for " & MyParams.EmailPaymentPOP3_Srv & ". Mails count: " & FCount, False)
                    If FCount > 999 Then WriteToLog("[Warning!] A lot of emails in the mailbox! Reading will take considerable time!", False)

                    Dim ToSort As New List(Of MailsAndDates)

                    ' Asks for headers from number 0 through FCount. The catch below logs failures
                    ' only for numbers strictly between 0 and FCount, so a failure at either end
                    ' is dropped without a log entry.
                    For i = 0 To FCount  'Цикл по письмам
                        Try
                            Dim H As Header.MessageHeader = MyMail.GetMessageHeaders(i)
                            ToSort.Add(New MailsAndDates(i, H.DateSent, H))
                        Catch ex As Exception
                            If i < FCount And i > 0 Then ErrorToLog(ex, "", True, False, False)
                        End Try
                    Next

                    'Сортируем все письма, от более "свежих" к более старым
                    Dim MaD = ToSort.ToArray
                    ' The dates are sorted ascending and then the array is reversed, which gives
                    ' newest first. CheckMails takes only the first EmailPaymentLimit entries, so
                    ' the most recent mails are the ones examined.
                    Array.Sort(Of MailsAndDates)(MaD, Function(a, b) DateTime.Compare(a.SentDate, b.SentDate))
                    Array.Reverse(MaD)

                    Dim ts = Now

                    CheckMails(MaD, MyMail)

                    ' The processed-ID list is capped at max(limit*3, 100000). When the list is
                    ' longer than that, the 111 oldest IDs are dropped on each read. A mail whose
                    ' ID has been dropped would no longer be recognised as already seen.
                    Dim MaxLastEmailHashD% = MyParams.EmailPaymentLimit * 3
                    If MaxLastEmailHashD < 100000 Then MaxLastEmailHashD = 100000
                    If MyParams.LastPaymentMailHashs.Count > MaxLastEmailHashD Then
                        MyParams.LastPaymentMailHashs.RemoveRange(0, 111)
                    End If

                Else
                    WriteToLog("Can`t connect to mail server: " & MyParams.EmailPaymentPOP3_Srv, False)
                End If
            Catch ex As Exception
                ' A connection or login failure lands here and is logged. The Finally block still
                ' disconnects and disposes the client.
                ErrorToLog(ex, "Connect to mail server:", False, False, False)
            Finally
                If MyMail.Connected Then MyMail.Disconnect()
                MyMail.Dispose()
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the POP3 message number together with the sent date and the headers. After sorting by
    ''' date, the right message can still be fetched and deleted by its number.
    ''' </summary>
    Friend Class MailsAndDates
        Friend MailNumber% = 0
        Friend SentDate As DateTime
        Friend Headers As Header.MessageHeader
        Public Sub New(MailNumber_%, SentDate_ As DateTime, Headers_ As Header.MessageHeader)
            MailNumber = MailNumber_
            SentDate = SentDate_
            Headers = Headers_
        End Sub
    End Class

    ''' <summary>
    ''' Walks the sorted headers and stops after EmailPaymentLimit entries or at the end of the
    ''' array, whichever comes first. An error on one message is logged and the next message is
    ''' tried.
    ''' </summary>
    Friend Sub CheckMails(MaD() As MailsAndDates, MyMail As Pop3Client)
        Try

            For i = 0 To MyParams.EmailPaymentLimit - 1
                Try
                    ' Pauses before each message. It also refreshes LastEmailRead so that Go
                    ' counts the interval from the last message handled, not from the start of the
                    ' batch.
                    SomeDelay()
                    LastEmailRead = Now

                    If i >= MaD.Length Then Exit For

                    Dim H As Header.MessageHeader = MaD(i).Headers
                    ' The Message-ID is the key for duplicates. A mail already recorded is never
                    ' fetched again.
                    If MyParams.LastPaymentMailHashs.IndexOf(H.MessageId) >= 0 Then Continue For


                    ' The mail is skipped only when a trusted list exists and the From address is
                    ' not in it. The address must match an entry exactly, because IndexOf is used.
                    If MyParams.EmailPaymentTrustedSenders.IndexOf(H.From.Address) <= -1 And MyParams.EmailPaymentTrustedSenders.Count > 0 Then Continue For

                    Dim M_ = ""

                    Dim T As OpenPop.Mime.Message = MyMail.GetMessage(MaD(i).MailNumber, Nothing)

                    Dim L2 As OpenPop.Mime.MessagePart = T.FindFirstPlainTextVersion

                    Dim L4 = T.FindAllTextVersions()


                    Dim nSB As New Text.StringBuilder
                    Dim BodyD As New List(Of String)
                    For Each M As MessagePart In L4

                        Dim MB = M.GetBodyAsText

                        ' When decoding produced runs of "???", the raw body bytes are decoded as
                        ' UTF-8 as well. The GetNumOf results for "?" on both texts are compared,
                        ' and the version with the lower result is kept.
                        If MB.Contains("???") Then
                            Dim G1 = GetNumOf(MB, "?", 0, Nothing)
                            Dim G2 = System.Text.Encoding.UTF8.GetString(M.Body)
                            Dim G3 = GetNumOf(G2, "?", 0, Nothing)
                            If G3 < G1 Then MB = G2
                        End If

                        If BodyD.IndexOf(MB) < 0 Then nSB.AppendLine(MB)
                    Next

                    Dim AllText As String = nSB.ToString

                    ' The first plain-text part is preferred. When a message has none, the first
                    ' HTML part is used. Both go through the same "???" fallback as above.
                    If Not IsNothing(L2) Then
                        M_ = L2.GetBodyAsText
                        If M_.Contains("???") Then
                            Dim G1 = GetNumOf(M_, "?", 0, Nothing)
                            Dim G2 = System.Text.Encoding.UTF8.GetString(L2.Body)
                            Dim G3 = GetNumOf(G2, "?", 0, Nothing)
                            If G3 < G1 Then M_ = G2
                        End If
                    Else
                        Dim L3 As OpenPop.Mime.MessagePart = T.FindFirstHtmlVersion
                        If Not IsNothing(L3) Then
                            M_ = L3.GetBodyAsText
                            If M_.Contains("???") Then
                                Dim G1 = GetNumOf(M_, "?", 0, Nothing)
                                Dim G2 = System.Text.Encoding.UTF8.GetString(L3.Body)
                                Dim G3 = GetNumOf(G2, "?", 0, Nothing)
                                If G3 < G1 Then M_ = G2
                            End If
                        End If
                    End If

                    ' The ID is recorded before the keyword check and before ProcessMail. So a
                    ' mail is considered at most once, even when it has no keyword or processing
                    ' fails.
                    MyParams.LastPaymentMailHashs.Add(H.MessageId)
                    ' Only bodies longer than 2 characters that contain EmailPaymentKeyWord are
                    ' processed. Deletion needs both a successful ProcessMail and the delete
                    ' setting.
                    If M_.Length > 2 And M_.Contains(MyParams.EmailPaymentKeyWord) Then

                        If ProcessMail(M_) Then
                            If MyParams.EmailPaymentDeleteMailAfterRead Then
                                MyMail.DeleteMessage(MaD(i).MailNumber)
                            End If
                        End If

                    End If

                    M_ = ""
                    T = Nothing

                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            Next


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub

    ''' <summary>
    ''' Returns True when a payment was credited, or when it was held back by the daily limit. It
    ''' returns False when no user and sum could be found, or when an exception reached the outer
    ''' catch. A non-default ID updates an existing log row instead of inserting a new one.
    ''' </summary>
    Friend Function ProcessMail(OutMsg$, Optional ID% = -1) As Boolean
        Dim CashAdded As Boolean
        Try

            Dim isOk As Boolean = False
            Dim ProcessedMsg$ = OutMsg
            Dim MailP As New List(Of MailParamsData)
            Dim AddTagToLog As New List(Of String)

            Dim CI = 0

            ' Each template is cut into descriptors, one per #TAG#. CI selects the matching
            ' entries in EmailPaymentRemovedChars and EmailPaymentReplacedChars, so both lists
            ' need at least as many items as there are templates. A missing item throws to the
            ' outer catch, and the function returns False.
            For Each MP In MyParams.EmailPaymentParams


                Do While True
                    Dim ai% = InStr(1, MP, "#")
                    Dim bi% = 0
                    Dim LlikeParam$ = ""
                    Dim BehindParam$ = ""


                    Dim NextParam = ""
                    Dim AtFirstCharacter As Boolean = False
                    If ai > 0 Then
                        bi = InStr(ai + 1, MP, "#")
                        If bi > 0 And bi > ai Then

                            ' Example: for "Login: #USRLOGIN# Sum: #PAYSIZE# rub", ai is 8 and bi
                            ' is 17, so the tag becomes "#USRLOGIN#". NextParam is " Sum: ", the
                            ' text up to the next '#', and BehindParam is "Login: ".
                            LlikeParam = Mid(MP, ai, bi - ai + 1).ToUpper
                            Try
                                If InStr(bi + 1, MP, "#") Then
                                    Dim di = InStr(bi + 1, MP, "#")
                                    If di > 0 Then NextParam = Mid(MP, bi + 1, di - bi - 1)
                                    BehindParam = MP.Remove(ai - 1)

                                    ' When the tag opens the template and has no leading text, the
                                    ' following text serves as the anchor instead.
                                    ' AtFirstCharacter then tells the matcher to take the value
                                    ' from before the anchor.
                                    If BehindParam.Length = 0 Then
                                        BehindParam = NextParam
                                        AtFirstCharacter = True
                                    End If

                                    ' Cuts the template down to the text after this tag, so the
                                    ' next pass of the loop finds the next tag. In the example the
                                    ' template becomes " Sum: #PAYSIZE# rub".
                                    MP = MP.Remove(0, ai - 1 + LlikeParam.Length)
                                Else
                                    ' This is the last tag, so everything after it becomes the end
                                    ' delimiter. Only the tag itself is removed, which leaves no
                                    ' '#' and ends the loop on the next pass. In the example
                                    ' NextParam is " rub".
                                    NextParam = Mid(MP, bi + 1)
                                    BehindParam = MP.Remove(ai - 1)
                                    MP = MP.Remove(ai - 1, bi - ai + 1)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try

                            MailP.Add(New MailParamsData(BehindParam, LlikeParam, MyParams.EmailPaymentRemovedChars.Item(CI), MyParams.EmailPaymentReplacedChars.Item(CI), NextParam, AtFirstCharacter))
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

                CI += 1
            Next



            Dim UsrP As New List(Of User)
            UsrP.AddRange(UsersArray)

            Dim _User As User = Nothing

            Dim PayCash! = 0

            Dim ii% = 0

            Dim FindedParams As Boolean = False

            ' Runs up to three passes over the text. The first pass reads it line by line. The
            ' second joins all lines into one line. The third decodes quoted-printable. Each pass
            ' keeps any user or sum already found.
            Do While True

                Dim OutMsgSpl As String() = OutMsg.Split(CChar(vbLf))

                For Each OutMsg2 In OutMsgSpl

                    Try
                        OutMsg2 = OutMsg2.Trim(CChar(vbCr))
                        Dim i As Integer = 0

                        For Each _MailParamsData In MailP

                            Dim OutMsg3 = OutMsg2.ToUpper

                            ' The second pattern finds the marker anywhere in the line,
                            ' case-insensitively, so the first pattern adds no extra matches.
                            If OutMsg3 Like _MailParamsData.LikeParams.ToUpper & "*" Or OutMsg3 Like "*" & _MailParamsData.LikeParams.ToUpper & "*" Then     'Ищем первое совпадение веем выбранным закладкам
                                Dim Sh As String = ""
                                Dim StartSubstring As Integer = InStr(OutMsg3, _MailParamsData.LikeParams.ToUpper)
                                Dim EndSubstring As Integer

                                If StartSubstring > 0 Then    'И копируем все, что за этим совпадением
                                    ' The value is the text after the marker. For a leading tag it
                                    ' is the text before the marker. It is then cut at the first
                                    ' case-insensitive occurrence of ParamNext, if that text is
                                    ' present.
                                    If Not _MailParamsData.AtFirstCharacterParam Then
                                        Sh = Mid(OutMsg2, StartSubstring + _MailParamsData.LikeParams.Length)
                                    Else
                                        Sh = Mid(OutMsg2, 1, StartSubstring - 1)
                                    End If
                                    If _MailParamsData.ParamNext.Length > 0 Then
                                        EndSubstring = InStr(Sh.ToUpper, _MailParamsData.ParamNext.ToUpper)
                                        If EndSubstring > 0 Then
                                            Sh = Mid(Sh, 1, EndSubstring - 1)
                                        End If
                                    End If


                                End If

                                ' Every non-empty removal string is deleted from the value. Every
                                ' two-character replacement entry then swaps its first character
                                ' for its second: for example, ",." turns "12,50" into "12.50".
                                For Each S In _MailParamsData.EmailPaymentRemovedChars
                                    If S.Length > 0 Then
                                        Sh = Sh.Replace(S, "")
                                    End If
                                Next

                                For Each S In _MailParamsData.EmailPaymentReplacedChars
                                    If S.Length = 2 Then
                                        If S.Chars(0).ToString.Length > 0 Then
                                            Sh = Sh.Replace(S.Chars(0), S.Chars(1))
                                        End If
                                    End If
                                Next

                                'Находим Аккаунт
                                Select Case _MailParamsData.TagName
                                    Case "#USRLOGIN#"

                                        ' Once any tag has resolved a user, later identifier tags
                                        ' are ignored. The first identifier that matches decides
                                        ' which account is credited.
                                        If IsNothing(_User) Then
                                            _User = FindUSRindex2(Sh, Nothing, True)
                                            Dim NT = "#USRLOGIN# = " & EscapeString(Sh)
                                            If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                        End If
                                    Case "#CONTRACT#"
                                        If IsNothing(_User) Then
                                            _User = FindUSRIndexFromContract(Sh)
                                            Dim NT = "#CONTRACT# = " & EscapeString(Sh)
                                            If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                        End If
                                    Case "#PAYSIZE#"
                                        If Not FindedParams Then
                                            Try
                                                ' Example: "1 234,50" becomes "1234,50". If
                                                ' BadDecimalSeparator is ",", it then becomes
                                                ' "1234.50", which is parsed and rounded to 2 places
                                                ' away from zero. A parse failure is ignored and
                                                ' leaves FindedParams False, so a later pass can try
                                                ' again.
                                                Sh = Sh.Replace(" ", "").Replace("&nbsp", "")

                                                Dim NT = "#PAYSIZE# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)

                                                PayCash = CSng(Math.Round(CSng(Sh.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero))
                                                FindedParams = True
                                            Catch
                                            End Try
                                        End If


                                    Case "#COMMENT#"
                                        If IsNothing(_User) Then
                                            If Sh.Length > 0 Then
                                                Sh = Sh.ToLower
                                                ' The compare is exact after lower-casing. The scan
                                                ' runs from the last user to the first, so with
                                                ' duplicate comments the user later in the array
                                                ' wins.
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    If UsrP(i).PersonalInfo.Comments.ToLower = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next
                                                Dim NT = "#COMMENT# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If

                                    Case "#COMMENT2#"
                                        If IsNothing(_User) Then
                                            If Sh.Length > 0 Then
                                                Sh = Sh.ToLower
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    If UsrP(i).PersonalInfo.Comments2.ToLower = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next
                                                Dim NT = "#COMMENT2# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If
                                    Case "#COMMENT3#"
                                        If IsNothing(_User) Then
                                            If Sh.Length > 0 Then
                                                Sh = Sh.ToLower
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    If UsrP(i).PersonalInfo.Comments3.ToLower = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next
                                                Dim NT = "#COMMENT3# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If

                                    Case "#COMMENT4#"
                                        If IsNothing(_User) Then
                                            If Sh.Length > 0 Then
                                                Sh = Sh.ToLower
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    If UsrP(i).PersonalInfo.Comments4.ToLower = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next
                                                Dim NT = "#COMMENT4# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If

                                    Case "#FIO#"
                                        If IsNothing(_User) Then
                                            If Sh.Length > 0 Then
                                                Sh = Sh.ToLower
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    ' Only the stored name is trimmed. The extracted
                                                    ' value keeps any surrounding spaces after cutting
                                                    ' and lower-casing.
                                                    If UsrP(i).PersonalInfo.FIO2.Trim.ToLower = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next

                                                Dim NT = "#FIO# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If

                                    Case "#MOBILETEL#"
                                        If IsNothing(_User) Then
                                            ' Phone values need more than 4 characters, and they
                                            ' are compared case-sensitively with no normalisation.
                                            If Sh.Length > 4 Then
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    If UsrP(i).PersonalInfo.MobileTel = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next
                                                Dim NT = "#MOBILETEL# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If

                                    Case "#TEL#"
                                        If IsNothing(_User) Then
                                            If Sh.Length > 4 Then
                                                For i = UsrP.Count - 1 To 0 Step -1
                                                    If UsrP(i).PersonalInfo.HomeTel = Sh Then
                                                        _User = UsrP(i)
                                                        Exit For
                                                    End If
                                                Next
                                                Dim NT = "#TEL# = " & EscapeString(Sh)
                                                If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                            End If
                                        End If

                                    Case "#MAC#"
                                        If IsNothing(_User) Then
                                            ' The returned index is used on UsrP, which relies on
                                            ' UsrP holding UsersArray in the same order.
                                            Dim Ind = FindUSRindexFromMAC_old(Sh, Nothing)
                                            If Ind > -1 Then _User = UsrP(Ind)
                                            Dim NT = "#MAC# = " & EscapeString(Sh)
                                            If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                        End If

                                    Case "#IP#"
                                        If IsNothing(_User) Then
                                            Try
                                                Dim IP_int = ConvertIPtoINT(Sh)
                                                ' A zero result from ConvertIPtoINT means no usable
                                                ' address, and the lookup is skipped. This tag is
                                                ' logged even when a user was already found.
                                                If IP_int Then
                                                    _User = FindUserFromIP2(ConvertIPtoINT(Sh), 0, Nothing, False, -1, Nothing, False)
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        End If
                                        Dim NT = "#IP# = " & EscapeString(Sh)
                                        If AddTagToLog.IndexOf(NT) < 0 Then AddTagToLog.Add(NT)
                                End Select
                            End If
                            i += 1
                        Next

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next


                ' Another pass is needed while either the user or the sum is still missing. After
                ' the quoted-printable pass the function gives up, and isOk stays False.
                If Not FindedParams Or IsNothing(_User) Then
                    If ii = 0 Then
                        ii = 1
                        ' Turns the whole message into one line, so a marker and its value that
                        ' sit on different lines can now match.
                        OutMsg = OutMsg.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
                    ElseIf ii = 1 Then
                        ii = 2
                        OutMsg = DecodeQuotedPrintableString(OutMsg)
                    Else
                        GoTo Exit_payment
                    End If
                Else
                    Exit Do
                End If
            Loop


            ' A non-zero commission percentage is taken off the sum: with 3, a payment of 100
            ' becomes 97.
            If MyParams.OnlinePayComm_Email Then PayCash = (100 - MyParams.OnlinePayComm_Email) / 100 * PayCash

            If Not MyParams.Activation.NoProblemPayEngine Then
                ' The counter resets on the first payment of each new day. It is incremented
                ' before the check, so payments one to three each day are credited and the fourth
                ' and later ones are not.
                If (Today - LastPayDay.Date).TotalSeconds = 0 Then
                Else
                    LastPayDay = Today
                    TodayPayCount = 0
                End If
                TodayPayCount += 1
                If TodayPayCount > 3 Then
                    Dim klName = _User.Autorize.Client
                    Dim HFP = CSng(Math.Round(PayCash, 2, MidpointRounding.AwayFromZero))
                    WriteToLog("Online payment module not activated! Payment of " & HFP & " " & MyParams.CurrencyName & " for client '" & _User.Autorize.Client & "' can not be automatic processed!", False)
                    Try
                        If Not IsNothing(SVCc) Then
                            ' Alerts every connected terminal whose cashier has Administration or
                            ' ChangeBallance permission and is linked to the user's tariff or
                            ' group. Such a terminal gets an ALERT_PAY command with fields
                            ' separated by Chr(1): the date, the client and the rounded amount.
                            For i = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                                Dim CashInfo As Settings.CashierInfo = FindCashierIndexFromGUID(SVCc.ConnectedTerminals.Item(i).ParentCashierGUID)
                                If Not IsNothing(CashInfo) Then
                                    If CashInfo.CheckPermission(CashierPermission.Administration) Or CashInfo.CheckPermission(CashierPermission.ChangeBallance) Then
                                        If CashInfo.LinkedObjects.IndexOf(_User.Billing.Tarif.GUID) >= 0 Or CashInfo.LinkedObjects.IndexOf(_User.Billing.Group.GUID) >= 0 Then
                                            Dim Cmd = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_PAY" & Chr(1) & DateToBinary(Now) & Chr(1) & _User.Autorize.Client & Chr(1) & HFP, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                                            If Not IsNothing(Cmd) Then SVCc.ConnectedTerminals.Item(i).CMD_Stack.Add(Cmd)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    If MyParams.ServiceMode Then
                        WriteToLog(Strings(824) & " " & _User.Autorize.Client & " " & Math.Round(PayCash, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName, False)
                        WriteToLog(Strings(1017), False)
                    End If
                    ' Skips AddCash but still reports success, so the mail counts as handled and
                    ' may be deleted.
                    GoTo Payment_processed
                End If
            End If

            AddCash(_User, PayCash, False, False, MyParams.EmailPaymentComment, CashAdded, Nothing, False, 15, True)

Payment_processed:
            isOk = True


' Both the give-up path and the success path arrive here. The tags collected so far are joined
' with "; " for the log row.
Exit_payment:
            Dim EmailTagThis$ = ""

            If AddTagToLog.Count > 0 Then
                EmailTagThis = Join(AddTagToLog.ToArray, "; ")
            End If

            Try
                If ID = -1 Then
                    ' The original text is stored, not the text rewritten by later passes. The
                    ' result column reflects whether both a user and a sum were found.
                    If isOk Or ii > 0 Then AddToSQLStack(String.Format("INSERT INTO `emailpay_log` (`actiondate`, `email_text`, `finded_tags`, `result`) VALUES ({0}, '{1}', '{2}', {3})", DateToUNIXtime(Now), EscapeString(ProcessedMsg), EmailTagThis, Int(Not IsNothing(_User) And FindedParams)), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                Else
                    ' Re-processing a logged mail refreshes only the tags and the result of its
                    ' existing row.
                    AddToSQLStack(String.Format("UPDATE `emailpay_log` SET `finded_tags` = '{0}', `result` = {1} WHERE `id` = {2}", EmailTagThis, Int(Not IsNothing(_User) And FindedParams), ID), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Try
                UsrP.Clear()
                UsrP = Nothing
            Catch
            End Try

            Return isOk
        Catch ex As Exception
            ' An exception anywhere above skips the log write and the cleanup, and the function
            ' returns False.
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

End Class
End Namespace
