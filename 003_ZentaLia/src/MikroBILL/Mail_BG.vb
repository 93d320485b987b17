' Polls a POP3 mailbox for payment notification emails and credits the matching subscriber
' accounts. Go runs an endless once-per-second loop and calls ReadMail whenever
' EmailPaymentReadInterval minutes have passed since LastEmailRead. ReadMail connects, loads every
' message header, orders them newest first and passes them to CheckMails. CheckMails filters by
' already-seen MessageId and by trusted sender, picks a text body and hands it to ProcessMail when
' it contains EmailPaymentKeyWord. ProcessMail turns the EmailPaymentParams templates into tag
' rules, finds a user and an amount in the body, applies commission and the daily cap, calls
' AddCash and queues an emailpay_log row.
Imports System.Threading
Imports OpenPop.Mime
Imports OpenPop.Mime.Header
Imports OpenPop.Pop3

Namespace ZentaLia
''' <summary>
''' Holds the polling timer state; Go loops forever, so it has to be started on its own thread, and
''' ReadMail, CheckMails and ProcessMail are all reached from that loop.
''' </summary>
Class Mail_BG
    ''' <summary>
    ''' Starting one full interval in the past means a read is due as soon as the loop begins;
    ''' CheckMails also refreshes this value per message, so the interval is counted from the last
    ''' message handled.
    ''' </summary>
    Friend LastEmailRead As Date = Now.AddMinutes(-MyParams.EmailPaymentReadInterval)

    Friend Sub Go()

        ' Startup pause of 445 sleeps of at least 5 ms each (about 2.2 s or more), keeping
        ' LastEmailRead current throughout.
        For I = 0 To 444
            LastEmailRead = Now
            Thread.Sleep(5)
        Next
        ' Pushes the timer back one interval again after the pause, so the first pass of the loop
        ' finds a read already due instead of waiting a full interval.
        LastEmailRead = Now.AddMinutes(-MyParams.EmailPaymentReadInterval)

        While True

            Try
                If MyParams.UseEmailPayment Then
                    ' If the system clock moved backwards the difference is negative; resetting
                    ' here restarts the wait instead of leaving it stuck until the clock catches
                    ' up.
                    If (Now - LastEmailRead).TotalSeconds < 0 Then LastEmailRead = Now
                    Dim LeftTime As Single = (Now - LastEmailRead).TotalMinutes
                    If LeftTime > MyParams.EmailPaymentReadInterval Then
                        ' Stamped before reading, so a read that throws still waits a full
                        ' interval before the next try rather than retrying every second.
                        LastEmailRead = Now

                        ReadMail()
                    End If
                End If
            Catch ex As Exception
                ' Any failure is logged and the loop continues; a single bad pass never stops
                ' polling.
                ErrorToLog(ex, , True)
            End Try
            Thread.Sleep(999) 'Wait until next check
        End While
    End Sub

    Public Sub ReadMail()
        Try
            ' A list holding one blank entry is emptied, because CheckMails treats an empty list
            ' as "accept any sender"; a blank entry would otherwise match no real address.
            If MyParams.EmailPaymentTrustedSenders.Count = 1 Then 'Удаляем пустые 
                If MyParams.EmailPaymentTrustedSenders(0).Trim.Length = 0 Then
                    MyParams.EmailPaymentTrustedSenders.Clear()
                End If
            End If
            ' Caps messages handled per pass at 100 and writes the cap back into MyParams, so it
            ' persists for later passes.
            If MyParams.EmailPaymentLimit > 100 Then MyParams.EmailPaymentLimit = 100
            ' A server name shorter than 3 characters is treated as not configured, and no
            ' connection is attempted.
            If MyParams.EmailPaymentPOP3_Srv.Length < 3 Then
                Exit Sub
            End If
            Dim MyMail As New Pop3Client
            Try

                MyMail.Connect(MyParams.EmailPaymentPOP3_Srv, MyParams.EmailPaymentPOP3_Port, MyParams.EmailPaymentPOP3_SSL)
                MyMail.Authenticate(MyParams.EmailPaymentPOP3_Login, MyParams.EmailPaymentPOP3_Pass)

                If MyMail.Connected Then

                    ' PayMailLimit, FinallyMessagesCount, LastMessagesCount and AllMailReaded are
                    ' declared here, but no later line of this method reads them.
                    Dim PayMailLimit As Integer = MyParams.EmailPaymentLimit
                    Dim CountMails As Integer = MyMail.GetMessageCount()
                    Dim FinallyMessagesCount As Integer = 0
                    Dim LastMessagesCount As Integer = 0
                    Dim AllMailReaded As Boolean = False
                    WriteToLog("Reading email pay for " & MyParams.EmailPaymentPOP3_Srv & ". Mails count: " & CountMails)
                    If CountMails > 999 Then WriteToLog($"[Warning!] A lot of emails in the mailbox! Reading will take considerable time!")

                    Dim MailDate As New List(Of MailsAndDates)
                    ' Fetches the headers of every message so they can be sorted by date. A
                    ' failure at index 0 or at CountMails is not logged; a failure at any other
                    ' index is logged, and that message is left out of the list.
                    For I = 0 To CountMails
                        Try

                            Dim Headers = MyMail.GetMessageHeaders(I)
                            MailDate.Add(New MailsAndDates(I, Headers.DateSent, Headers))
                        Catch ex As Exception
                            If I < CountMails And I > 0 Then ErrorToLog(ex, , True)
                        End Try
                    Next
                    ' Sorting ascending by DateSent and then reversing leaves the newest message
                    ' first, so the per-pass limit in CheckMails applies to the most recent mails.
                    Dim MaDs = MailDate.ToArray
                    Array.Sort(MaDs, Function(a, b) Date.Compare(a.SentDate, b.SentDate)) 'Сортируем по дате
                    Array.Reverse(MaDs)

                    Dim T = Now
                    CheckMails(MaDs, MyMail)
                    ' After the cap above, EmailPaymentLimit is at most 100, so times 3 is at most
                    ' 300 and maxcount always ends up 100000.
                    Dim maxcount As Integer = MyParams.EmailPaymentLimit * 3
                    If maxcount < 100000 Then maxcount = 100000
                    ' Keeps the seen-ID list bounded: once it passes 100000 entries, the oldest
                    ' 111 are dropped. This happens once per pass, so a list that grew far beyond
                    ' the bound shrinks only gradually.
                    If MyParams.LastPaymentMailHashs.Count > maxcount Then 'Удаляем первые 111 записей, если список превысил maxcount
                        MyParams.LastPaymentMailHashs.RemoveRange(0, 111)
                    End If

                Else
                    WriteToLog("Can`t connect to mail server: " & MyParams.EmailPaymentPOP3_Srv)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "Connect to mail server:")
            Finally
                ' In POP3, messages marked with DeleteMessage are removed only when the session is
                ' closed with QUIT. Disconnecting here, even after an error, is what commits the
                ' deletions made in CheckMails.
                If MyMail.Connected Then MyMail.Disconnect() 'Close
                MyMail.Dispose()
            End Try
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps each message's server number with its date and already-fetched headers, so sorting and
    ''' the later checks need no second header request.
    ''' </summary>
    Friend Class MailsAndDates
        Friend MailNumber As Integer = 0
        Friend SentDate As Date
        Friend Headers As MessageHeader

        Public Sub New(MailNumber_ As Integer, SentDate_ As Date, Headers_ As MessageHeader)
            MailNumber = MailNumber_
            SentDate = SentDate_
            Headers = Headers_
        End Sub
    End Class

    ''' <summary>
    ''' Walks the newest-first array up to EmailPaymentLimit entries and works with the open
    ''' connection owned by ReadMail. It must be called while MyMail is still connected.
    ''' </summary>
    Friend Sub CheckMails(ByVal MaD() As MailsAndDates, MyMail As Pop3Client)
        Try
            For I = 0 To MyParams.EmailPaymentLimit - 1
                Try
                    ' LastEmailRead is refreshed per message, so a long batch also delays the next
                    ' scheduled read in Go.
                    SomeDelay()
                    LastEmailRead = Now
                    ' Fewer messages than the limit simply ends the loop early.
                    If I >= MaD.Length Then Exit For
                    Dim Msg = MaD(I).Headers
                    ' A MessageId already in LastPaymentMailHashs was handled on an earlier pass
                    ' and is skipped without downloading the body.
                    If MyParams.LastPaymentMailHashs.IndexOf(Msg.MessageId) >= 0 Then Continue For
                    ' With an empty trusted list every sender passes. Otherwise the From address
                    ' must match a list entry exactly, because IndexOf compares whole strings with
                    ' case.
                    If MyParams.EmailPaymentTrustedSenders.IndexOf(Msg.From.Address) > -1 Or MyParams.EmailPaymentTrustedSenders.Count = 0 Then 'Verification sender

                        Dim OutMsg As String = ""
                        Dim TheMail As OpenPop.Mime.Message = MyMail.GetMessage(MaD(I).MailNumber)
                        Dim PlainMsg As MessagePart = TheMail.FindFirstPlainTextVersion()
                        Dim ALLBodyes As List(Of MessagePart) = TheMail.FindAllTextVersions()
                        Dim SB As New Text.StringBuilder
                        Dim BW As New List(Of String)
                        For Each BD In ALLBodyes
                            Dim str As String = BD.GetBodyAsText
                            ' A body containing "???" may have been decoded with the wrong
                            ' charset. The raw bytes are decoded again as UTF-8, and GetNumOf is
                            ' applied for "?" to both texts. For example, if it gives 12 for the
                            ' decoded text and 2 for the UTF-8 text, the UTF-8 text is kept.
                            If str.Contains("???") Then
                                Dim Num1 As Integer = GetNumOf(str, "?")
                                Dim str2 As String = Text.Encoding.UTF8.GetString(BD.Body)
                                Dim Num2 As Integer = GetNumOf(str2, "?")
                                If Num2 < Num1 Then
                                    str = str2
                                End If
                            End If
                            If BW.IndexOf(str) < 0 Then
                                SB.AppendLine(str)
                            End If
                        Next
                        Dim AllTexts As String = SB.ToString


                        ' Prefers the first plain-text part, falls back to the first HTML part and
                        ' uses the same "???" check on either. With neither part, OutMsg stays
                        ' empty and the length test below skips the mail.
                        If Not IsNothing(PlainMsg) Then
                            OutMsg = PlainMsg.GetBodyAsText
                            If OutMsg.Contains("???") Then
                                Dim Num1 As Integer = GetNumOf(OutMsg, "?")
                                Dim str2 As String = Text.Encoding.UTF8.GetString(PlainMsg.Body)
                                Dim Num2 As Integer = GetNumOf(str2, "?")
                                If Num2 < Num1 Then
                                    OutMsg = str2
                                End If
                            End If
                        Else
                            Dim HTMLMsg As MessagePart = TheMail.FindFirstHtmlVersion()
                            If Not IsNothing(HTMLMsg) Then
                                OutMsg = HTMLMsg.GetBodyAsText
                                If OutMsg.Contains("???") Then
                                    Dim Num1 As Integer = GetNumOf(OutMsg, "?")
                                    Dim str2 As String = Text.Encoding.UTF8.GetString(HTMLMsg.Body)
                                    Dim Num2 As Integer = GetNumOf(str2, "?")
                                    If Num2 < Num1 Then
                                        OutMsg = str2
                                    End If
                                End If
                            End If
                        End If
                        ' The ID is recorded whether or not the keyword is found or ProcessMail
                        ' succeeds, so each mail from a trusted sender is examined only once.
                        ' Mails from untrusted senders are not recorded and are rechecked by
                        ' header each pass.
                        MyParams.LastPaymentMailHashs.Add(Msg.MessageId)
                        If OutMsg.Length > 2 And OutMsg.Contains(MyParams.EmailPaymentKeyWord) Then
                            If ProcessMail(OutMsg) Then
                                ' Deletion happens only when ProcessMail returns True, and only
                                ' takes effect when ReadMail disconnects.
                                If MyParams.EmailPaymentDeleteMailAfterRead Then MyMail.DeleteMessage(MaD(I).MailNumber)
                            End If
                        End If
                        OutMsg = ""
                        TheMail = Nothing
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a payment was credited or diverted by the daily cap, and False when no
    ''' user plus amount was found or an exception occurred. ID of -1 means a mail just read, so a
    ''' new log row is inserted; any other ID updates that existing emailpay_log row.
    ''' </summary>
    Friend Function ProcessMail(ByVal OutMsg As String, Optional ID As Integer = -1) As Boolean

        Try
            Dim AnyPaymentProcessedFromEmail As Boolean = False
            Dim RawTextMAIL As String = OutMsg

            Dim MailParamsData As New List(Of MailParamsData)
            Dim Log_MailTAGS As New List(Of String)
            ' PPI tracks which template is being parsed; it indexes the parallel
            ' EmailPaymentRemovedChars and EmailPaymentReplacedChars arrays, so those arrays need
            ' at least as many entries as EmailPaymentParams.
            Dim PPI As Integer = 0
            For Each Str In MyParams.EmailPaymentParams
                ' Each pass cuts one #TAG# out of the template until no pair of '#' remains.
                ' Worked case "Sum: #PAYSIZE# RUB": the tag spans positions 6 to 14, so MailParam
                ' is "#PAYSIZE#", the text before it is "Sum: ", the text after it is " RUB", and
                ' Str becomes "Sum:  RUB", which has no '#' and ends the loop.
                Do While True
                    Dim PosOF_Param As Integer = InStr(1, Str, "#", 0)
                    Dim PosOFParamsPart_End As Integer = 0
                    Dim MailParam$ = ""
                    Dim RemoveAtFirstChar$ = ""
                    Dim ParamNext$ = ""
                    Dim AtFirstCharacterParam As Boolean = False
                    If PosOF_Param > 0 Then
                        PosOFParamsPart_End = InStr(PosOF_Param + 1, Str, "#", 0)
                        If PosOFParamsPart_End > 0 And PosOFParamsPart_End > PosOF_Param Then
                            MailParam = Mid(Str, PosOF_Param, PosOFParamsPart_End - PosOF_Param + 1).ToUpper

                            Try
                                ' A third '#' means another tag follows. In that case only the
                                ' text between the two tags becomes ParamNext, and everything up
                                ' to the end of the current tag is dropped. For "Login #USRLOGIN#
                                ' Sum #PAYSIZE#", ParamNext is " Sum " and Str becomes " Sum
                                ' #PAYSIZE#" for the next pass.
                                If InStr(PosOFParamsPart_End + 1, Str, "#", 0) Then 'Если содержит больше ДВУХ символов МЫ ИЩЕМ СТРОГИЕ ПАРАМЕТРЫ "<>"
                                    '#COMMENT2# #COMMENT3# = <?>
                                    Dim NextParName As Integer = InStr(PosOFParamsPart_End + 1, Str, "#", 0)
                                    If NextParName > 0 Then
                                        ParamNext = Mid(Str, PosOFParamsPart_End + 1, NextParName - PosOFParamsPart_End - 1)
                                    End If
                                    RemoveAtFirstChar = Str.Remove(PosOF_Param - 1)
                                    ' When the tag opens the template, there is no leading text to
                                    ' anchor on. The following text is used instead and flagged
                                    ' with AtFirstCharacterParam, so the value is later read from
                                    ' before that text rather than after it.
                                    If RemoveAtFirstChar.Length = 0 Then
                                        RemoveAtFirstChar = ParamNext
                                        AtFirstCharacterParam = True
                                    End If
                                    ' Removing up to the end of this tag leaves the next tag as
                                    ' the first '#' pair for the following iteration.
                                    Str = Str.Remove(0, PosOF_Param - 1 + MailParam.Length)
                                Else
                                    ParamNext = Mid(Str, PosOFParamsPart_End + 1) 'Значение параметра
                                    RemoveAtFirstChar = Str.Remove(PosOF_Param - 1) 'Символы вырезаемые вначале имени параметра
                                    Str = Str.Remove(PosOF_Param - 1, PosOFParamsPart_End - PosOF_Param + 1)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try

                            '#a1# #a2<#5#> #6#=<#a4#>
                            '#a6# = < ? >
                            '#0#=0:0:0

                            MailParamsData.Add(New MailParamsData(RemoveAtFirstChar, MailParam, MyParams.EmailPaymentRemovedChars(PPI), MyParams.EmailPaymentReplacedChars(PPI), ParamNext, AtFirstCharacterParam))
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
                PPI += 1
            Next

            ' The user lookups below search this copy, and the #MAC# case indexes into it with the
            ' position returned by FindUSRindexFromMAC_old.
            Dim UsersArrayCopy As New List(Of User)
            UsersArrayCopy.AddRange(UsersArray)

            Dim UserFromTagDATA As User = Nothing

            Dim Findedsumm As Single = 0

            Dim TryCount As Integer = 0

            Dim SummReaded As Boolean = False

            ReadFrom:
            ' ReadFrom is re-entered up to twice by the retries below. Found values are not reset
            ' between passes, so a user found in one pass and an amount found in a later pass
            ' still combine.
            Dim ALLMailLines$() = OutMsg.Split(vbLf)
            For Each line In ALLMailLines$
                Try
                    line = line.Trim(vbCr)
                    Dim PI As Integer = 0
                    For Each MailParam In MailParamsData
                        Dim str As String = line.ToUpper
                        ' Template text is used as a Like pattern, so "?", "*", "#" and "[" inside
                        ' it act as wildcards. The second pattern already covers the first, so any
                        ' line containing the pattern matches.
                        If str Like MailParam.LikeParams.ToUpper & "*" Or str Like "*" & MailParam.LikeParams.ToUpper & "*" Then 'Эта строка содержит что-то из параметров
                            Dim dataLine$ = ""
                            ' InStr searches for the text literally. If the line matched only
                            ' through a wildcard, ParamPos is 0, and dataLine stays empty apart
                            ' from the substitutions below.
                            Dim ParamPos As Integer = InStr(str, MailParam.LikeParams.ToUpper)
                            Dim PosParamData As Integer
                            If ParamPos > 0 Then 'Нашли начало нашего текста параметра
                                If Not MailParam.AtFirstCharacterParam Then
                                    ' The value is cut from the original-case line, starting right
                                    ' after the anchor text, or ending just before it when the tag
                                    ' opened the template. It is then trimmed at the first
                                    ' case-insensitive occurrence of ParamNext.
                                    dataLine = Mid(line, ParamPos + MailParam.LikeParams.Length)
                                Else
                                    dataLine = Mid(line, 1, ParamPos - 1)
                                End If

                                If MailParam.ParamNext.Length > 0 Then
                                    PosParamData = InStr(dataLine.ToUpper, MailParam.ParamNext.ToUpper)
                                    If PosParamData > 0 Then
                                        dataLine = Mid(dataLine, 1, PosParamData - 1) 'Нашли
                                    End If
                                End If
                            End If
                            ' Removal strings apply first, then two-character rules replace their
                            ' first character with the second; for example, a rule ",." turns
                            ' "1,50" into "1.50". Rules of any other length are ignored.
                            For Each RemoveS In MailParam.EmailPaymentRemovedChars
                                If RemoveS.Length > 0 Then
                                    dataLine = dataLine.Replace(RemoveS, "")
                                End If
                            Next
                            For Each ReplaseS In MailParam.EmailPaymentReplacedChars
                                If ReplaseS.Length = 2 Then
                                    If ReplaseS.Chars(0).ToString.Length > 0 Then
                                        dataLine = dataLine.Replace(ReplaseS.Chars(0), ReplaseS.Chars(1))
                                    End If
                                End If
                            Next

                            ' Every identifying tag is guarded by IsNothing, so the first tag to
                            ' resolve a user wins and later tags only add nothing. The found value
                            ' of each tag goes into Log_MailTAGS once.
                            Select Case MailParam.TagName
                                Case "#USRLOGIN#"
                                    If IsNothing(UserFromTagDATA) Then
                                        UserFromTagDATA = FindUSRindex2(dataLine, Nothing, True)
                                        Dim neLog As String = "#USRLOGIN# = " & EscapeString(dataLine)
                                        If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                    End If
                                Case "#CONTRACT#"
                                    If IsNothing(UserFromTagDATA) Then
                                        UserFromTagDATA = FindUSRIndexFromContract(dataLine)
                                        Dim neLog As String = "#CONTRACT# = " & EscapeString(dataLine)
                                        If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                    End If
                                Case "#PAYSIZE#"
                                    ' Spaces and "&nbsp" are stripped, the decimal separator is
                                    ' normalised and the value is rounded to 2 places away from
                                    ' zero; for example, a parsed 12.345 becomes 12.35. A value
                                    ' below EmailPaymentMinPayment is reset to 0 so a later line
                                    ' can still supply the sum. A parse failure is ignored.
                                    If Not SummReaded Then
                                        Try
                                            dataLine = dataLine.Replace(" ", "").Replace("&nbsp", "")
                                            Dim neLog As String = "#PAYSIZE# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                            Findedsumm = Math.Round(CSng(dataLine.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                                            If Findedsumm >= MyParams.EmailPaymentMinPayment Then
                                                SummReaded = True
                                            Else
                                                Findedsumm = 0
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    End If
                                Case "#COMMENT#"
                                    If IsNothing(UserFromTagDATA) Then
                                        If dataLine.Length > 0 Then
                                            dataLine = dataLine.ToLower
                                            ' Searches from the end of the list, so when several
                                            ' users share the same lower-cased comment, the one
                                            ' nearest the end wins.
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                If UsersArrayCopy(PI).PersonalInfo.Comments.ToLower = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#COMMENT# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#COMMENT2#"
                                    If IsNothing(UserFromTagDATA) Then
                                        If dataLine.Length > 0 Then
                                            dataLine = dataLine.ToLower
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                If UsersArrayCopy(PI).PersonalInfo.Comments2.ToLower = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#COMMENT2# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#COMMENT3#"
                                    If IsNothing(UserFromTagDATA) Then
                                        If dataLine.Length > 0 Then
                                            dataLine = dataLine.ToLower
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                If UsersArrayCopy(PI).PersonalInfo.Comments3.ToLower = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#COMMENT3# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#COMMENT4#"
                                    If IsNothing(UserFromTagDATA) Then
                                        If dataLine.Length > 0 Then
                                            dataLine = dataLine.ToLower
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                If UsersArrayCopy(PI).PersonalInfo.Comments4.ToLower = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#COMMENT4# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#FIO#"
                                    If IsNothing(UserFromTagDATA) Then
                                        If dataLine.Length > 0 Then
                                            dataLine = dataLine.ToLower
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                ' Only the stored FIO2 is trimmed here; dataLine is
                                                ' compared as cut, so surrounding spaces in the mail
                                                ' text prevent a match.
                                                If UsersArrayCopy(PI).PersonalInfo.FIO2.Trim.ToLower = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#FIO# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#MOBILETEL#"
                                    If IsNothing(UserFromTagDATA) Then
                                        ' Phone values of 4 characters or fewer are ignored.
                                        ' Longer ones must equal the stored number exactly,
                                        ' including any formatting.
                                        If dataLine.Length > 4 Then
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                If UsersArrayCopy(PI).PersonalInfo.MobileTel = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#MOBILETEL# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#TEL#"
                                    If IsNothing(UserFromTagDATA) Then
                                        If dataLine.Length > 4 Then
                                            For PI = UsersArrayCopy.Count - 1 To 0 Step -1
                                                If UsersArrayCopy(PI).PersonalInfo.HomeTel = dataLine Then
                                                    UserFromTagDATA = UsersArrayCopy(PI)
                                                    Exit For
                                                End If
                                            Next
                                            Dim neLog As String = "#TEL# = " & EscapeString(dataLine)
                                            If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                        End If
                                    End If
                                Case "#MAC#"
                                    If IsNothing(UserFromTagDATA) Then
                                        Dim IPPos As Integer = FindUSRindexFromMAC_old(dataLine)
                                        If IPPos > -1 Then UserFromTagDATA = UsersArrayCopy(IPPos)
                                        Dim neLog As String = "#MAC# = " & EscapeString(dataLine)
                                        If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                    End If
                                Case "#IP#"
                                    If IsNothing(UserFromTagDATA) Then
                                        Try
                                            Dim IPAsInt As Integer = 0
                                            IPAsInt = ConvertIPtoINT(dataLine)
                                            ' A dotted address is converted to an integer and
                                            ' looked up only when the conversion is nonzero.
                                            ' Conversion errors are swallowed, and unlike the
                                            ' other tags the value is logged even when a user was
                                            ' already found.
                                            If IPAsInt Then UserFromTagDATA = FindUserFromIP2(ConvertIPtoINT(dataLine))
                                        Catch ex As Exception

                                        End Try
                                    End If
                                    Dim neLog As String = "#IP# = " & EscapeString(dataLine)
                                    If Log_MailTAGS.IndexOf(neLog) < 0 Then Log_MailTAGS.Add(neLog)
                                Case Else

                            End Select
                        End If
                        PI += 1
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

            ''Объект найден. Обрабатываем платеж и выходим
            If SummReaded And Not IsNothing(UserFromTagDATA) Then GoTo Yes
            ' Two fallback passes when the first scan did not yield both a user and a sum. The
            ' first joins all lines into one, so values split across line breaks can match; the
            ' second decodes quoted-printable text. After that, control goes to the logging step.
            If TryCount = 0 Then
                TryCount = 1 'Это обход ошибок кодировки 1
                OutMsg = OutMsg.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
                GoTo ReadFrom
            ElseIf TryCount = 1 Then
                TryCount = 2 'Это обход ошибок кодировки 2
                OutMsg = DecodeQuotedPrintableString(OutMsg)
                GoTo ReadFrom
            End If
            GoTo No
Yes:
            'Обычный платеж
            If MyParams.OnlinePayComm_Email <> 0 Then
                ' The commission is a percentage taken off the credited amount; for example, with
                ' a setting of 5, a found 1000 becomes 1000 × 95 / 100 = 950.
                Findedsumm *= (100 - MyParams.OnlinePayComm_Email) / 100
            End If

            If Not MyParams.Activation.NoProblemPayEngine Then
                ' A zero difference means LastPayDay is today, so the per-day counter continues.
                ' On a new day, the branch below resets the date and count and jumps back here, so
                ' the first payment of the day counts as 1.
                If (Today - LastPayDay.Date).TotalSeconds = 0 Then
CountTodayPay:
                    'Ограничение суточных платежей за день
                    TodayPayCount += 1
                    ' From the fourth payment of a day, the amount is not credited. Instead an
                    ' alert is pushed to each connected terminal whose cashier has Administration
                    ' or ChangeBallance permission and is linked to the user's tariff or group
                    ' GUID.
                    If TodayPayCount > 3 Then
                        Dim ClientIS = UserFromTagDATA.Autorize.Client
                        Dim paysize = CSng(Math.Round(Findedsumm, 2, MidpointRounding.AwayFromZero))
#Region "Message"
                        WriteToLog("Online payment module not activated! Payment of " & paysize & " " & MyParams.CurrencyName & " for client '" & UserFromTagDATA.Autorize.Client & "' can not be automatic processed!")
#End Region
                        Try
                            If Not IsNothing(SVCc) Then
                                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                                    Dim CSHR = FindCashierIndexFromGUID(ConnectedTerminals(i).ParentCashierGUID)
                                    If Not IsNothing(CSHR) Then
                                        If CSHR.CheckPermission(CashierPermission.Administration) Or CSHR.CheckPermission(CashierPermission.ChangeBallance) Then
                                            If CSHR.LinkedObjects.IndexOf(UserFromTagDATA.Billing.Tarif.GUID) >= 0 Or
                                                CSHR.LinkedObjects.IndexOf(UserFromTagDATA.Billing.Group.GUID) >= 0 Then
                                                ' Alert fields are joined with ChrW(1): the tag
                                                ' ALERT_PAY, the current time, the client, and the
                                                ' rounded amount.
                                                Dim atmp = New Settings.ConnectedTerminalInfo.ActionCommand(
                                                    "ALERT_PAY" & ChrW(1) &
                                                    DateToBinary(Now) & ChrW(1) & ClientIS & ChrW(1) & paysize, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert)
                                                If Not IsNothing(atmp) Then ConnectedTerminals(i).CMD_Stack.Add(atmp)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try


                        If MyParams.ServiceMode Then
#Region "Message"
                            WriteToLog(Strings(824) & " " & UserFromTagDATA.Autorize.Client & " " & Math.Round(Findedsumm, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName) 'Платеж
#End Region
                            WriteToLog(Strings(1017))
                        End If
                        ' Skips AddCash but still counts the mail as processed, so CheckMails may
                        ' delete it and the log row records it.
                        GoTo Passed
                    End If
                Else
                    LastPayDay = Today
                    TodayPayCount = 0
                    GoTo CountTodayPay
                End If
            End If
            Dim a As Boolean = False
            ' Only reached when the daily cap did not divert the payment; the amount already
            ' includes the commission deduction.
            AddCash(UserFromTagDATA, Findedsumm,,, MyParams.EmailPaymentComment, a)
Passed:
            AnyPaymentProcessedFromEmail = True

' Logging step reached by every path that does not throw.
No:
            Dim Data As String = ""
            If Log_MailTAGS.Count > 0 Then Data = Join(Log_MailTAGS.ToArray, "; ")
            Try
                If ID = -1 Then
                    ' Reaching here means either a payment was handled or both retries ran, so
                    ' every mail with ID -1 that gets this far adds a log row. The result column
                    ' is set from whether both a user and a sum were found.
                    If AnyPaymentProcessedFromEmail Or TryCount > 0 Then 'Are new instanse
                        AddToSQLStack(String.Format("INSERT INTO `emailpay_log` (`actiondate`, `email_text`, `finded_tags`, `result`) VALUES ({0}, '{1}', '{2}', {3})",
                                        DateToUNIXtime(Now), EscapeString(RawTextMAIL), Data, Int(Not IsNothing(UserFromTagDATA) And SummReaded)))
                        'Что-то расчитано, добавляем
                    End If
                Else
                    AddToSQLStack(String.Format("UPDATE `emailpay_log` SET `finded_tags` = '{0}', `result` = {1} WHERE `id` = {2}",
                                Data, Int(Not IsNothing(UserFromTagDATA) And SummReaded), ID))
                    'Что-то расчитано, выполняем редактирование записи
                End If
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try

            Try
                UsersArrayCopy.Clear()
                UsersArrayCopy = Nothing
            Catch
            End Try

            Return AnyPaymentProcessedFromEmail
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        ' Reached only after an exception inside the body; Nothing converts to False for a
        ' Boolean, so CheckMails does not delete the mail.
        Return Nothing
    End Function

End Class
End Namespace
