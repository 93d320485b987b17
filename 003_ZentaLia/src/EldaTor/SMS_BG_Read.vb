' Polls a serial GSM modem in the background for stored text messages, decodes them from PDU form,
' and turns payment notices into balance credits for matching users. Go runs forever. While SMS
' payments are enabled, it calls ReadSMS every SmsPaymentReadInterval minutes. ReadSMS opens the
' port and lists all messages. It decodes each PDU with the hex, 7-bit and UCS2 helpers, drops
' messages already seen or from untrusted senders, and joins the parts of multipart messages. Each
' resulting message goes to ProcessSms, which extracts tagged values using the configured
' templates, finds the user and the amount, credits the account and writes a log row; messages
' reported as done can then be deleted from the modem. MSG and LastSMSRead carry state between
' ReadSMS and Go, and the seen-message hashes live in MyParams.
Imports System.IO
Imports System.IO.Ports
Namespace ZentaLia
Friend Class SMS_BG_Read
    ''' <summary>
    ''' Start time of the last poll; Go compares the clock against it to space ReadSMS calls by the
    ''' configured interval.
    ''' </summary>
    Friend LastSMSRead As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Error text that ReadSMS clears at its start and sets when the port cannot be opened; Go logs
    ''' it after each poll when it is non-empty.
    ''' </summary>
    Friend MSG As String = ""

    ''' <summary>
    ''' Worker loop that never returns, so it must run on its own thread. Exceptions from a poll are
    ''' logged and the loop carries on with the next tick.
    ''' </summary>
    Friend Sub Go()
        ' Startup pause of 445 × 5 ms, about 2.2 seconds, before the first poll.
        For a As Integer = 0 To 444
            Threading.Thread.Sleep(5)
            LastSMSRead = Now
        Next

        ' Back-dating by one full interval makes the first check below see an elapsed time just
        ' over the interval, so the first poll happens at once instead of one interval later.
        LastSMSRead = Now.AddMinutes(-MyParams.SmsPaymentReadInterval)

        Do
            Try
                If MyParams.UseSMSPayment Then
                    ' If the system clock moved backwards the elapsed time is negative; resetting
                    ' here restarts the wait from now instead of stalling until the clock catches
                    ' up.
                    If (Now - LastSMSRead).TotalSeconds < 0 Then LastSMSRead = Now
                    If (Now - LastSMSRead).TotalMinutes > MyParams.SmsPaymentReadInterval Then
                        ' The timestamp is taken before reading, so the interval runs from the
                        ' start of one poll to the start of the next and the time ReadSMS spends
                        ' counts toward it.
                        LastSMSRead = Now
                        ReadSMS()
                        If MSG.Length > 0 Then WriteToLog("Can`t read SMS: " & MSG, False)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' About one second between checks, so a poll can start up to a second after the
            ' interval has passed.
            Threading.Thread.Sleep(999)
        Loop
    End Sub

#Region "SMS Payments"
    ''' <summary>
    ''' One decoded message, or, after ReadSMS merges parts, a whole multipart message. SMS_Number
    ''' is the part's sequence number and SMS_Ref the multipart reference, which is empty for
    ''' messages without a header. SMS_GlobalNumber is the modem storage index, and
    ''' AdditionalSMSNumbers lists the storage indexes of every part that makes up this message, for
    ''' deletion.
    ''' </summary>
    Friend Class SMS_INFO
        Friend Text As String = ""
        ''' <summary>
        ''' Defaults to construction time; the constructor always overwrites it.
        ''' </summary>
        Friend SmsTime As DateTime = Now
        Friend SMS_Number As Integer
        Friend Sender As String = ""
        Friend SMS_Ref As String = ""
        Friend SMS_GlobalNumber As Integer
        Friend AdditionalSMSNumbers As New List(Of Integer)
        Sub New(ByVal Text_ As String, ByVal SmsTime_ As DateTime, ByVal SMS_Number_ As Integer, ByVal Sender_ As String, ByVal SMS_Ref_ As String, ByVal SMS_GlobalNumber_ As Integer)
            Text = Text_
            SmsTime = SmsTime_
            SMS_Number = SMS_Number_
            Sender = Sender_
            SMS_Ref = SMS_Ref_
            SMS_GlobalNumber = SMS_GlobalNumber_
        End Sub
    End Class

    ''' <summary>
    ''' Parses one message against the configured templates to find a user and an amount, credits
    ''' the user and records the outcome in smspay_log. Returns True when both a user and an amount
    ''' were found, even if the daily limit held back the credit. Returns False otherwise or on
    ''' error. With ID = -1 a new log row is inserted; any other ID updates that existing row
    ''' through SQLObj, which must then be supplied.
    ''' </summary>
    Friend Function ProcessSms(ByVal SMS_Obj As SMS_INFO, Optional ByVal ID As Integer = -1, Optional ByVal SQLObj As SQL = Nothing) As Boolean
        Try
            ' Keeps the original text because the second pass rewrites SMS_Obj.Text; the log row
            ' stores this unmodified copy.
            Dim TextSMS As String = SMS_Obj.Text
            Dim MailsParams As New List(Of MailParamsData)
            ' Collects "TAG = value" entries that end up in the finded_tags column.
            Dim FindedDataTags As New List(Of String)

            ' Index of the current template. It selects that template's removed- and
            ' replaced-character lists, so those lists need at least as many entries as
            ' SmsPaymentParams.
            Dim ParamCount As Integer = 0
            For Each CommandData As String In MyParams.SmsPaymentParams
                ' Peels tags off the template one at a time. With "Login: #USRLOGIN# sum #PAYSIZE#
                ' rub", the first pass gives tag #USRLOGIN#, preceding text "Login: " and
                ' following text " sum ", leaving " sum #PAYSIZE# rub". The second pass gives
                ' #PAYSIZE#, preceding " sum " and following " rub", leaving " sum  rub". That has
                ' no '#', so the loop ends.
                Do
                    Dim PosStart As Integer = InStr(1, CommandData, "#")
                    Dim PosEnd As Integer = 0
                    Dim TagName As String = ""
                    Dim ParamValue As String = ""
                    Dim ParamNext As String = ""
                    Dim AtFirstCharacterParam As Boolean = False
                    If PosStart > 0 Then
                        PosEnd = InStr(PosStart + 1, CommandData, "#")
                        If PosEnd > 0 And PosEnd > PosStart Then
                            ' The tag name keeps both '#' characters and is upper-cased so it
                            ' matches the Case labels below.
                            TagName = Mid$(CommandData, PosStart, PosEnd - PosStart + 1).ToUpper

                            Try
                                ' Another '#' means a further tag follows, so the text after this
                                ' tag runs only up to that next '#'.
                                If InStr(PosEnd + 1, CommandData, "#") Then
                                    Dim PosEnd2 As Integer = InStr(PosEnd + 1, CommandData, "#")
                                    If PosEnd2 > 0 Then ParamNext = Mid(CommandData, PosEnd + 1, PosEnd2 - PosEnd - 1)
                                    ParamValue = CommandData.Remove(PosStart - 1)
                                    ' When the tag opens the template there is no preceding text,
                                    ' so the following text becomes the anchor and the value is
                                    ' later taken from before it.
                                    If ParamValue.Length = 0 Then
                                        ParamValue = ParamNext
                                        AtFirstCharacterParam = True
                                    End If
                                    ' Drops the prefix and the tag, so the next iteration starts
                                    ' at the following text.
                                    CommandData = CommandData.Remove(0, PosStart - 1 + TagName.Length)
                                Else
                                    ' Last tag in the template: everything after it becomes its
                                    ' terminator.
                                    ParamNext = Mid(CommandData, PosEnd + 1)
                                    ParamValue = CommandData.Remove(PosStart - 1)
                                    ' Removes only the tag; with no '#' left, the next iteration
                                    ' exits.
                                    CommandData = CommandData.Remove(PosStart - 1, PosEnd - PosStart + 1)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try

                            ' One entry per tag; every tag of the same template gets that
                            ' template's character lists.
                            MailsParams.Add(New MailParamsData(ParamValue, TagName, MyParams.SmsPaymentRemovedChars(ParamCount), MyParams.SmsPaymentReplacedChars(ParamCount), ParamNext, AtFirstCharacterParam))
                        Else
                            Exit Do
                        End If
                    Else
                        ' No '#' left in the template, so move on to the next template.
                        Exit Do
                    End If
                Loop
                ParamCount += 1
            Next

            Dim myUser As User = Nothing
            ' MailSum and HaveAmount hold the first amount that parsed, and myUser the first user
            ' found; later matches do not replace them.
            Dim MailSum As Single = 0
            Dim PaymentCommentStep As Integer = 0
            Dim HaveAmount As Boolean = False
            Dim UsersArray As New List(Of User)
            ' Lookups iterate a copy of the shared user list so it stays stable while scanning;
            ' the list is copied, not the user objects.
            UsersArray.AddRange(Core_Base.UsersArray)
            Dim IsPaymentDone As Boolean
            ' At most two passes. The first matches line by line. The second runs only if the
            ' first lacked a user or an amount, and treats the whole message as one line.
            Do
                ' Splitting on LF and trimming CR below handles both LF and CRLF line endings.
                Dim Lines As String() = Split(SMS_Obj.Text, vbLf)
                For Each li As String In Lines
                    Dim Line As String = li
                    Try
                        Line = Line.Trim(vbCr)
                        Dim i As Integer = 0
                        For Each MailPar As MailParamsData In MailsParams
                            'Search!!!
                            Dim CurLnUCase As String = Line.ToUpper
                            ' The second pattern covers the first, so a line matches when the
                            ' anchor appears anywhere in it, compared in upper case.
                            If CurLnUCase Like (MailPar.LikeParams.ToUpper & "*") Or CurLnUCase Like ("*" & MailPar.LikeParams.ToUpper & "*") Then
                                Dim UsrParam As String = ""
                                ' InStr is 1-based; 0 means not found and leaves the value empty.
                                Dim emsni As Integer = InStr(CurLnUCase, MailPar.LikeParams.ToUpper)
                                If emsni > 0 Then
                                    ' Normal tags take the text after the anchor, and tags that
                                    ' opened their template take the text before it. With anchor
                                    ' "Sum: " and line "Sum: 150 rub." the value is "150 rub.".
                                    If MailPar.AtFirstCharacterParam = False Then UsrParam = Mid$(Line, emsni + MailPar.LikeParams.Length) Else UsrParam = Mid$(Line, 1, emsni - 1)
                                    If MailPar.ParamNext.Length > 0 Then
                                        Dim pni As Integer = InStr(UsrParam.ToUpper, MailPar.ParamNext.ToUpper)
                                        ' The terminator cuts the value at its first occurrence,
                                        ' found case-insensitively: "150 rub." with terminator "
                                        ' rub" becomes "150".
                                        If pni > 0 Then UsrParam = Mid$(UsrParam, 1, pni - 1)
                                    End If
                                End If
                                'Replace
                                For Each RemoveChar As String In MailPar.EmailPaymentRemovedChars
                                    ' Each non-empty configured string is deleted from the value
                                    ' wherever it occurs.
                                    If RemoveChar.Length > 0 Then UsrParam = UsrParam.Replace(RemoveChar, "")
                                Next
                                For Each ReplaceChar As String In MailPar.EmailPaymentReplacedChars
                                    ' Only two-character entries count: each occurrence of the
                                    ' first character becomes the second, so ",." turns commas
                                    ' into dots.
                                    If ReplaceChar.Length = 2 Then If ReplaceChar(0).ToString.Length > 0 Then UsrParam = UsrParam.Replace(ReplaceChar(0), ReplaceChar(1))
                                Next

                                ' Every user-lookup case is skipped once a user is found, so the
                                ' earliest matching line and tag decide the user.
                                Select Case MailPar.TagName
                                    Case "#USRLOGIN#"
                                        If IsNothing(myUser) Then
                                            myUser = FindIndexCore.FindUSRindex2(UsrParam, Nothing, True, -1L, False)
                                            If FindedDataTags.IndexOf("#USRLOGIN#") < 0 Then FindedDataTags.Add("#USRLOGIN# = " & EscapeString(UsrParam))
                                        End If
                                    Case "#CONTRACT#"
                                        If IsNothing(myUser) Then
                                            myUser = FindIndexCore.FindUSRIndexFromContract(UsrParam)
                                            If FindedDataTags.IndexOf("#CONTRACT#") < 0 Then FindedDataTags.Add("#CONTRACT# = " & EscapeString(UsrParam))
                                        End If
                                    Case "#PAYSIZE#"
                                        If Not HaveAmount Then
                                            Try
                                                If FindedDataTags.IndexOf("#PAYSIZE#") < 0 Then FindedDataTags.Add("#PAYSIZE# = " & EscapeString(UsrParam))
                                                ' The decimal separator is normalised before CSng
                                                ' and the amount is rounded to two places, so 10.456
                                                ' becomes 10.46. A value that fails to parse leaves
                                                ' HaveAmount False, so a later line can still supply
                                                ' the amount.
                                                MailSum = Math.Round(CSng(UsrParam.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                                                HaveAmount = True
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    Case "#COMMENT#"
                                        ' Compares the whole comment field with the value,
                                        ' ignoring case. Users are scanned from the end of the
                                        ' list, so with duplicates the user at the highest index
                                        ' wins.
                                        If IsNothing(myUser) Then
                                            If UsrParam.Length > 0 Then
                                                UsrParam = UsrParam.ToLower
                                                For ui As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    If UsersArray(ui).PersonalInfo.Comments.ToLower = UsrParam Then
                                                        myUser = UsersArray(ui)
                                                        If FindedDataTags.IndexOf("#COMMENT#") < 0 Then FindedDataTags.Add("#COMMENT# = " & EscapeString(UsrParam))

                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    ' Same rule as the comment lookup, applied to the second
                                    ' comment field.
                                    Case "#COMMENT2#"
                                        If IsNothing(myUser) Then
                                            If UsrParam.Length > 0 Then
                                                UsrParam = UsrParam.ToLower
                                                For ui As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    If UsersArray(ui).PersonalInfo.Comments2.ToLower = UsrParam Then
                                                        myUser = UsersArray(ui)
                                                        If FindedDataTags.IndexOf("#COMMENT2#") < 0 Then FindedDataTags.Add("#COMMENT2# = " & EscapeString(UsrParam))
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    ' Same rule, applied to the third comment field.
                                    Case "#COMMENT3#"
                                        If IsNothing(myUser) Then
                                            If UsrParam.Length > 0 Then
                                                UsrParam = UsrParam.ToLower
                                                For ui As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    If UsersArray(ui).PersonalInfo.Comments3.ToLower = UsrParam Then
                                                        myUser = UsersArray(ui)
                                                        If FindedDataTags.IndexOf("#COMMENT3#") < 0 Then FindedDataTags.Add("#COMMENT3# = " & EscapeString(UsrParam))
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    ' Same rule, applied to the fourth comment field.
                                    Case "#COMMENT4#"
                                        If IsNothing(myUser) Then
                                            If UsrParam.Length > 0 Then
                                                UsrParam = UsrParam.ToLower
                                                For ui As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    If UsersArray(ui).PersonalInfo.Comments4.ToLower = UsrParam Then
                                                        myUser = UsersArray(ui)
                                                        If FindedDataTags.IndexOf("#COMMENT4#") < 0 Then FindedDataTags.Add("#COMMENT4# = " & EscapeString(UsrParam))
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    ' The stored name is trimmed and lower-cased before comparing;
                                    ' the value is only lower-cased.
                                    Case "#FIO#"
                                        If IsNothing(myUser) Then
                                            If UsrParam.Length > 0 Then
                                                UsrParam = UsrParam.ToLower
                                                For ui As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    If UsersArray(ui).PersonalInfo.FIO2.Trim.ToLower = UsrParam Then
                                                        myUser = UsersArray(ui)
                                                        If FindedDataTags.IndexOf("#FIO#") < 0 Then FindedDataTags.Add("#FIO# = " & EscapeString(UsrParam))
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Case "#MOBILETEL#"
                                        If IsNothing(myUser) Then
                                            ' Values of four characters or fewer are ignored; the
                                            ' comparison is exact, with no case folding.
                                            If UsrParam.Length > 4 Then
                                                For gi As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    If UsersArray(gi).PersonalInfo.MobileTel = UsrParam Then
                                                        myUser = UsersArray(gi)
                                                        If FindedDataTags.IndexOf("#MOBILETEL#") < 0 Then FindedDataTags.Add("#MOBILETEL# = " & EscapeString(UsrParam))
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Case "#TEL#"
                                        If IsNothing(myUser) Then
                                            If UsrParam.Length > 4 Then
                                                ' This case scans the live Core_Base.UsersArray by
                                                ' index rather than the snapshot.
                                                For gi As Integer = Core_Base.UsersArray.Count - 1 To 0 Step -1
                                                    If Core_Base.UsersArray(gi).PersonalInfo.HomeTel = UsrParam Then
                                                        myUser = Core_Base.UsersArray(gi)
                                                        If FindedDataTags.IndexOf("#TEL#") < 0 Then FindedDataTags.Add("#TEL# = " & EscapeString(UsrParam))
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Case "#MAC#"
                                        If IsNothing(myUser) Then
                                            Dim MacInfo As Settings.IP_MAC_Info = Nothing
                                            ' The helper returns an index that is then read from
                                            ' the snapshot; -1 means no match.
                                            Dim ui As Integer = FindIndexCore.FindUSRindexFromMAC_old(UsrParam, MacInfo)
                                            If ui > -1 Then
                                                myUser = UsersArray(ui)
                                                If FindedDataTags.IndexOf("#MAC#") < 0 Then FindedDataTags.Add("#MAC# = " & EscapeString(UsrParam))
                                            End If
                                        End If
                                    Case "#IP#"
                                        If IsNothing(myUser) Then
                                            Try
                                                Dim mip As Integer = 0
                                                mip = ConvertIPtoINT(UsrParam)
                                                ' A converted value of 0 is treated as no address.
                                                ' Conversion errors are swallowed, so the tag just
                                                ' finds no user.
                                                If Not (mip = 0) Then
                                                    Dim iptoint As Integer = ConvertIPtoINT(UsrParam)
                                                    myUser = FindIndexCore.FindUserFromIP2(iptoint, 0, Nothing, False, -1, Nothing, False, -1L, False)
                                                End If
                                            Catch ex As Exception
                                            End Try
                                            If Not IsNothing(myUser) Then
                                                If FindedDataTags.IndexOf("#IP#") < 0 Then FindedDataTags.Add("#IP# = " & EscapeString(UsrParam))
                                            End If
                                        End If
                                End Select
                            End If
                            i += 1
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Reset for each pass, so only the outcome of the final pass counts.
                IsPaymentDone = False
                ' Both a user and an amount are required; otherwise the loop goes on to the second
                ' pass or exits.
                If Not (HaveAmount = False Or IsNothing(myUser)) Then
                    'Parse OK!
                    Dim IsPayTimeOK As Boolean = True
                    ' Without this activation flag, payments are counted per day and only the
                    ' first three are credited.
                    If MyParams.Activation.NoProblemPayEngine = False Then
                        ' A new day resets the counter. LastPayDay and TodayPayCount are shared
                        ' state kept across calls.
                        If (Today - LastPayDay.Date).TotalSeconds <> 0 Then
                            LastPayDay = Today
                            TodayPayCount = 0
                        End If
                        TodayPayCount += 1
                        ' From the fourth payment of the day on, the credit is withheld and
                        ' operators are alerted instead.
                        If TodayPayCount > 3 Then
                            Dim ClientLogin As String = myUser.Autorize.Client
                            Dim MailSumv2 As Single = Math.Round(MailSum, 2, MidpointRounding.AwayFromZero)
                            WriteToLog("Online payment module not activated! Payment of " & MailSumv2 & " " & MyParams.CurrencyName & " for client '" & myUser.Autorize.Client & "' can not be automatic processed!", False)

                            ' Alerts are sent only when the service core exists. They go to each
                            ' connected terminal whose cashier has administration or
                            ' balance-change permission and is linked to the user's tariff or
                            ' group.
                            If Not IsNothing(ServiceBG_Core.SVCc) Then
                                For si As Integer = ServiceBG_Core.ConnectedTerminals.Count - 1 To 0 Step -1
                                    Dim CashInf As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(ServiceBG_Core.ConnectedTerminals(si).ParentCashierGUID)
                                    If Not IsNothing(CashInf) Then
                                        If CashInf.CheckPermission(CashierPermission.Administration) Or CashInf.CheckPermission(CashierPermission.ChangeBallance) Then
                                            If CashInf.LinkedObjects.IndexOf(myUser.Billing.Tarif.GUID) >= 0 Or CashInf.LinkedObjects.IndexOf(myUser.Billing.Group.GUID) >= 0 Then
                                                ' The alert is one string whose fields are separated
                                                ' by Chr(1): the command word, the current time, the
                                                ' client login and the rounded sum.
                                                Dim CC As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_PAY" & Chr(1) & DateToBinary(Now) & Chr(1) & myUser.Autorize.Client & Chr(1) & MailSumv2, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                                                If Not IsNothing(CC) Then ServiceBG_Core.ConnectedTerminals(si).CMD_Stack.Add(CC)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' In service mode two more log lines record the withheld payment.
                            If MyParams.ServiceMode Then
                                WriteToLog(Strings(824) & " " & myUser.Autorize.Client & " " & Math.Round(MailSum, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName, False)
                                WriteToLog(Strings(1017), False)
                            End If
                            IsPayTimeOK = False
                        End If
                    End If

                    If IsPayTimeOK Then
                        ' Credits the balance as a payment with the configured SMS payment
                        ' comment.
                        AddCash(myUser, MailSum, False, False, MyParams.SMSPaymentComment, Nothing, Nothing, False, AddCashType.Pay, True, Settings.FiscalizeStateInfo.Def, Nothing)
                    End If
                    ' Set even when the daily limit blocked the credit, so the caller treats the
                    ' message as handled and may delete it.
                    IsPaymentDone = True
                    Exit Do
                End If

                ' The second pass has already run, so stop whatever its result.
                If PaymentCommentStep <> 0 Then Exit Do
                PaymentCommentStep = 1
                ' Joins all lines into one by turning every line break into a space, so an anchor
                ' and a value split across lines can still match. This changes the caller's
                ' object.
                SMS_Obj.Text = SMS_Obj.Text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
            Loop

            ' Releases the snapshot once matching is over.
            If Not IsNothing(UsersArray) Then
                UsersArray.Clear()
                UsersArray = Nothing
            End If

            Dim FindedDataTagsStr As String = ""
            If FindedDataTags.Count > 0 Then FindedDataTagsStr = Join(FindedDataTags.ToArray, "; ")
            If ID = -1 Then
                ' Every call that gets here meets this condition: either the first pass succeeded
                ' or the second pass ran. So each new message gets a log row.
                If IsPaymentDone Or PaymentCommentStep = 1 Then
                    ' Text and sender are escaped here, and the values inside finded_tags were
                    ' escaped when collected. The result column is non-zero only when both a user
                    ' and an amount were found.
                    AddToSQLStack("INSERT INTO `smspay_log` (`actiondate`, `sms_text`, `finded_tags`, `result`, `sender`) VALUES (" & DateToUNIXtime(SMS_Obj.SmsTime) & ", '" & EscapeString(TextSMS) & "', '" & FindedDataTagsStr & "', " & Int(Not IsNothing(myUser) And HaveAmount) & ", '" & EscapeString(SMS_Obj.Sender) & "')", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
            Else
                ' Re-processing an existing log row rewrites only its tags and result.
                SQLObj.ExecuteSQL("UPDATE `smspay_log` SET `finded_tags` = '" & FindedDataTagsStr & "', `result` = " & Int(Not IsNothing(myUser) And HaveAmount) & " WHERE `id` = " & ID, False)
            End If

            ProcessSms = IsPaymentDone
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ProcessSms = False
        End Try
    End Function

    ''' <summary>
    ''' Converts hex UCS2 text, four hex digits per character, through ConvertStr: "00410042" gives
    ''' "AB". The character count is Length/4 rounded by CInt to the nearest even number, so 6
    ''' digits give 2 chunks, the last one two digits short. Errors are logged and the text decoded
    ''' so far is returned.
    ''' </summary>
    Public Function UCSToAnsi(ByVal AStr As String) As String
        Dim L As Integer
        Dim AnsiStr As New Text.StringBuilder
        Try
            L = CInt(AStr.Length / 4)
            For i As Integer = 0 To L - 1
                AnsiStr.Append(ConvertStr(Mid(AStr, i * 4 + 1, 4)))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return AnsiStr.ToString
    End Function

    Function ConvertStr(ByVal ACnvStr As String) As String
        Try
            Dim i As Integer
            ' Parses the group as hex. Any failure returns an empty string, which drops that
            ' character from the result.
            i = Integer.Parse(ACnvStr, Globalization.NumberStyles.AllowHexSpecifier)
            ' Code points from &H410 to &H44F move down by 848 into &HC0–&HFF, and &H451 becomes
            ' 184, so Chr yields the character at that position in the system ANSI code page.
            ' Other values go to Chr unchanged.
            If i >= &H410 And i <= &H44F Then i -= 848 Else If i = &H451 Then i = 184
            ConvertStr = Chr(i)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Turns a hex string into bytes two digits at a time: "0A1F" gives {10, 31}. An odd length or
    ''' a non-hex pair returns an empty array, the former with an optional trace line.
    ''' </summary>
    Public Function ConvertHexStringToByteArray(ByVal hexString As String) As Byte()
        Try
            If hexString.Length Mod 2 Then
                If MODEM_LOG Then File.AppendAllText("Modem_Dbg.txt", Now & " [dbg] Modem #20 _ ")
                Return New Byte(-1) {}
            End If

            ' Integer division; the length is already known to be even here.
            Dim returnBytes As Byte() = New Byte(hexString.Length \ 2 - 1) {}
            For i As Integer = 0 To returnBytes.Length - 1
                returnBytes(i) = Byte.Parse(hexString.Substring(i * 2, 2), Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture)
            Next
            Return returnBytes
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return New Byte(-1) {}
    End Function

    Friend _encodeMask As Byte() = {1, 3, 7, 15, 31, 63, 127}
    ''' <summary>
    ''' Masks that keep the top 1 to 7 bits of a byte, indexed by a packed byte's position within
    ''' its group of seven.
    ''' </summary>
    Friend _decodeMask As Byte() = {&H80, &HC0, &HE0, &HF0, &HF8, &HFC, &HFE}

    ' Unpacks 7-bit packed bytes into one byte per character.
    Public Function UnpackBytes(packedBytes As Byte()) As Byte()
        Try
            ' One slot per character: Length × 8 / 7, rounded to the nearest integer by the
            ' array-bound conversion, so 7 packed bytes give 8 slots and 2 give 2. Empty input
            ' fails at the trailing-zero check below and ends in the catch with an empty array.
            Dim unpackedBytes = New Byte(packedBytes.Length * 8 / 7 - 1) {}
            Dim overflow As Integer = 0
            Dim i As Integer = 0
            ' First pass: each packed byte, shifted left by its position in the group and masked
            ' to 7 bits, gives the low bits of one character. After seven bytes a zero slot is
            ' inserted for the eighth character, whose bits all come from carries.
            For Each [byte] As Integer In packedBytes
                If overflow = 7 Then
                    unpackedBytes(i) = 0
                    overflow = 0
                    i += 1
                End If
                unpackedBytes(i) = CByte((([byte] << (overflow And 7))) And &H7FI)
                overflow += 1
                i += 1
            Next
            ' Second pass: ORs into each character the high bits carried from the previous packed
            ' byte, shifted down by 7 minus its position. Packed {&H41, &H21} first yields {&H41,
            ' &H42}. The carry from &H41 is (&H41 And &H80) = 0, so the output stays {&H41, &H42},
            ' "AB".
            Dim mask As Integer = 0
            Dim packedIndex As Integer = 0
            Dim n As Integer = 1
            Dim UnPackedForOutput As Byte() = New Byte((unpackedBytes.Length) - 1) {}
            ' The first character never has a carry, so it is copied as is.
            If unpackedBytes.Length > 0 Then UnPackedForOutput(n - 1) = unpackedBytes(n - 1)
            For Each [byte] As Integer In packedBytes
                If n <> unpackedBytes.Length Then
                    ' At a group boundary the inserted slot is copied unchanged and the position
                    ' restarts at 0.
                    If mask = 7 Then
                        mask = 0
                        n = n + 1
                        UnPackedForOutput(n - 1) = unpackedBytes(n - 1)
                    End If
                    If n <> unpackedBytes.Length Then
                        Dim Mixed As Integer = packedBytes(packedIndex) And _decodeMask(mask)
                        Mixed = Mixed >> (7 - mask)
                        Mixed = Mixed Or unpackedBytes(n)
                        UnPackedForOutput(n) = CByte(Mixed)
                        mask = mask + 1
                        n = n + 1
                        packedIndex = packedIndex + 1
                    End If
                End If
            Next
            ' A final zero comes from the unused top bits of the last byte (7 characters packed
            ' into 7 bytes unpack into 8 slots) and is dropped.
            If UnPackedForOutput(UnPackedForOutput.Length - 1) = 0 Then
                Dim ntr(UnPackedForOutput.Length - 2) As Byte
                Array.Copy(UnPackedForOutput, 0, ntr, 0, ntr.Length)
                Return ntr
            Else
                Return UnPackedForOutput
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Return New Byte(-1) {}
    End Function

    ''' <summary>
    ''' Decodes semi-octet digits by swapping each pair and dropping a trailing F filler: "2143F5"
    ''' gives "12345". A lone final character in an odd-length input is ignored.
    ''' </summary>
    Public Function GetCleanTel(ByVal Tel As String) As String
        Dim CleanTel As String = ""
        Try
            For i As Integer = 0 To Tel.Length - 2
                If i Mod 2 = 0 Then CleanTel &= Tel(i + 1) & Tel(i)
            Next
            If CleanTel.EndsWith("F") Then CleanTel = Mid(CleanTel, 1, CleanTel.Length - 1)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return CleanTel
    End Function

    ''' <summary>
    ''' Opens the modem port, lists every stored message, decodes the messages and hands each to
    ''' ProcessSms, then deletes the processed ones when configured. Failure to open sets MSG. The
    ''' port is flushed, closed and disposed at the end whenever one was created.
    ''' </summary>
    Friend Sub ReadSMS()
        Dim SMSManagerPort As SerialPort = Nothing
        MSG = ""
        Try
            Dim RetryModem As Integer = 0
' Retry target, reached from the not-open branch, which starts again with a new port object.
Retry:
            SMSManagerPort = New SerialPort
            With SMSManagerPort
                .PortName = MyParams.SmsPayment_Port
                ' Fixed line settings: 9600 baud, 8 data bits, no parity, one stop bit, RTS/CTS
                ' handshaking.
                .BaudRate = 9600
                .Parity = Parity.None
                .StopBits = StopBits.One
                .DataBits = 8
                .Handshake = Handshake.RequestToSend
                .DtrEnable = True
                .RtsEnable = True
                .NewLine = Environment.NewLine
                .Open()
            End With

            If SMSManagerPort.IsOpen Then
                With SMSManagerPort
                    Dim dbg As String = PreparePath(ConfPath & "\Modem_Dbg.txt")
                    ' Write timeout in milliseconds; the read timeout gives the single read below
                    ' up to five seconds.
                    .WriteTimeout = 2
                    .ReadTimeout = 5000

                    ' Replies to this and the later commands stay unread until the one read at the
                    ' end, where only "+CMGL:" blocks are picked out.
                    .Write("AT" & vbCr & vbLf)
                    Threading.Thread.Sleep(999)

                    'PIN CODE
                    If MyParams.SMSPaymentPIN.Length = 4 Then
                        ' The PIN is sent only when it is exactly four characters long.
                        .Write("AT+CPIN=" & Chr(34) & MyParams.SMSPaymentPIN & Chr(34) & Environment.NewLine)
                        Threading.Thread.Sleep(999)
                    End If

                    ' Mode 0 selects PDU mode, so messages come back as hex PDUs, which the code
                    ' below decodes.
                    .Write("AT+CMGF=0" & Environment.NewLine)
                    Threading.Thread.Sleep(999)

                    ' In PDU mode, status 4 lists all stored messages, read or unread, each as a
                    ' "+CMGL:" header line followed by a PDU line. The pause gives the modem time
                    ' to send the list before the single read.
                    .Write("AT+CMGL=4" & Environment.NewLine)
                    .BaseStream.Flush()
                    Threading.Thread.Sleep(999)

                    .BaseStream.Flush()
                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #1")
                    If .BaseStream.CanRead Then
                        Dim RecBuff(65536) As Byte
                        .BaseStream.Flush()

                        ' Only one read of up to 65,536 bytes is made, so whatever has arrived by
                        ' then is all that gets parsed; the buffer is then trimmed to the count
                        ' read.
                        Dim ReadedBytes As Integer = .BaseStream.Read(RecBuff, 0, RecBuff.Length - 1)
                        ReDim Preserve RecBuff(ReadedBytes - 1)

                        If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #2")
                        ' The leading spaces and line break let the search, which starts at
                        ' position 2, still find a header at the very start of the reply.
                        Dim Buff As String = "  " & NewLineConst & GetStringFromByteArray(RecBuff, True)

                        ' LoCor3 gathers accepted decoded parts and SMS_Refs their hashes; the
                        ' hashes join the seen list only after every message is decoded.
                        Dim LoCor3 As New List(Of SMS_INFO)
                        Dim SMS_Refs As New List(Of String)

                        Dim SearchPos As Integer = 1
                        Dim LoopStep As Integer = 0
                        Do While SearchPos > 0
                            Try
                                If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #3 _ " & LoopStep)
                                ' Searches after the previous header; 0 means no more headers and
                                ' ends the loop.
                                SearchPos = InStr(SearchPos + 1, Buff, "+CMGL:")
                                If SearchPos > 0 Then
                                    Dim slavC As String = ""
                                    ' The second line break after the header ends the PDU line, so
                                    ' a header is used only when its PDU line is complete.
                                    Dim mPos As Integer = InStr(SearchPos, Buff, NewLineConst)
                                    If mPos > 0 Then
                                        mPos = InStr(mPos + 1, Buff, NewLineConst)
                                        If mPos > 0 Then
                                            If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #4 _ " & LoopStep)
                                            ' Takes the text from after "+CMGL: " up to that line
                                            ' break; splitting it gives the header fields in
                                            ' Dims(0) and the PDU hex in Dims(1).
                                            slavC = Mid(Buff, SearchPos + 7, mPos - SearchPos - 6)
                                            Dim DoData As String

                                            Dim Dims() As String = Split(slavC, NewLineConst)
                                            If Dims.Length > 1 Then
                                                ' The first header field is the modem storage index,
                                                ' which AT+CMGD later uses.
                                                Dim NumSMS As Integer = Split(Dims(0), ",")(0)
                                                '+CMGL: 6,1,  ,20,"<sender>",145,"13/12/06,15:31:16+16"
                                                '7 digits sender
                                                '5 digits UDHI 05 00 03 c8 02
                                                '5 digits UDL/UD "par1 / days of validity"
                                                '7 digits Send Date "13/12/06,15:31:16+16"

                                                Dim PDUType As String = Mid(Dims(1), 17, 2)
                                                ' The first PDU octet is read at hex positions
                                                ' 17–18, so the part before it must fill exactly 16
                                                ' hex characters. It becomes an 8-bit binary string,
                                                ' reversed so character k holds bit k−1. Characters
                                                ' 1–2 are the message-type bits, 3 the more-messages
                                                ' bit and 7 the user-data-header bit.
                                                PDUType = Convert.ToString(Convert.ToInt32(PDUType, 16), 2)
                                                If PDUType.Length < 8 Then PDUType = New String("0"c, 8 - PDUType.Length) & PDUType
                                                PDUType = StrReverse(PDUType)

                                                Dim TP_MTI As String = Mid(PDUType, 1, 2)
                                                Dim TP_MMS As String = Mid(PDUType, 3, 1)
                                                Dim TP_UDHI As String = Mid(PDUType, 7, 1)
                                                If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #5 _ " & LoopStep)

                                                ' The four hex digits after the first octet: the
                                                ' sender length in digits, then the address type
                                                ' byte.
                                                Dim SenderLen As String = Mid(Dims(1), 19, 4)

                                                Dim Sender As String = ""
                                                Dim SenderLenNumber As Integer = Convert.ToInt32(Mid(SenderLen, 1, 2), 16)
                                                ' The type byte is reversed the same way. Its first
                                                ' four characters are the numbering-plan bits, and
                                                ' characters 5–7 the type-of-number bits.
                                                Dim SenderLenType As String = Convert.ToString(Convert.ToInt32(Mid(SenderLen, 3, 2), 16), 2)
                                                If SenderLenType.Length < 8 Then SenderLenType = New String("0"c, 8 - SenderLenType.Length) & SenderLenType
                                                SenderLenType = StrReverse(SenderLenType)
                                                Dim NumInt As String = Mid(SenderLenType, 1, 4)
                                                SenderLenType = Mid(SenderLenType, 5, 3)
                                                If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #6 _ " & LoopStep)

                                                ' A zero numbering plan is taken as an alphanumeric
                                                ' sender packed in 7-bit characters, anything else
                                                ' as semi-octet digits.
                                                If NumInt = "0000" Then
                                                    ' An odd length is rounded up because the address
                                                    ' fills whole bytes: 11 digits take 12 hex
                                                    ' characters, the last pair holding the F filler.
                                                    If SenderLenNumber Mod 2 Then SenderLenNumber += 1
                                                    Sender = Mid(Dims(1), 23, SenderLenNumber)

                                                    Dim ArrBuff As Byte()

                                                    Try
                                                        ArrBuff = UnpackBytes(ConvertHexStringToByteArray(Sender))
                                                        Sender = GetStringFromByteArray(ArrBuff, False)
                                                    Catch ex As Exception
                                                        WriteToLog("Bad SMS: " & Dims(1), False)
                                                    End Try

                                                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #7 _ " & LoopStep)
                                                Else
                                                    If SenderLenNumber Mod 2 Then SenderLenNumber += 1
                                                    Try
                                                        Sender = GetCleanTel(Mid(Dims(1), 23, SenderLenNumber))
                                                    Catch ex As Exception
                                                        WriteToLog("Bad SMS: " & Dims(1), False)
                                                    End Try
                                                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #8 _ " & LoopStep)
                                                End If
                                                ' pos now points just past the sender, at the
                                                ' protocol identifier.
                                                Dim pos As Integer = 23 + SenderLenNumber

                                                Dim PrStif As String = Mid(Dims(1), pos, 2)
                                                pos += 2

                                                Dim TypeOfUserData As String = Mid(Dims(1), pos, 2)
                                                ' Any non-zero coding byte is treated as UCS2 text,
                                                ' and "00" as 7-bit packed text.
                                                Dim LenPosition As Boolean = If(TypeOfUserData <> "00", True, False)
                                                Dim SMS_Class As String = ""
                                                If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #9 _ " & LoopStep)

                                                pos += 2
                                                ' Takes 14 hex digits: year, month, day, hour,
                                                ' minute and second, each pair with its digits
                                                ' swapped, then one more pair that is not read. "31"
                                                ' becomes "13", then year 2013. An invalid value
                                                ' makes the DateTime constructor throw, and the
                                                ' catch moves on to the next header.
                                                Dim DateTime14 As String = Mid(Dims(1), pos, 14)

                                                Dim YYv As String = StrReverse(Mid(DateTime14, 1, 2))
                                                If YYv.Length = 2 Then YYv = "20" & YYv
                                                Dim MMv As String = StrReverse(Mid(DateTime14, 3, 2))
                                                Dim DDv As String = StrReverse(Mid(DateTime14, 5, 2))
                                                Dim hhv As String = StrReverse(Mid(DateTime14, 7, 2))
                                                Dim MinutesV As String = StrReverse(Mid(DateTime14, 9, 2))
                                                Dim ssv As String = StrReverse(Mid(DateTime14, 11, 2))
                                                Dim DatSend As New DateTime(CInt(YYv), CInt(MMv), CInt(DDv), CInt(hhv), CInt(MinutesV), CInt(ssv))
                                                If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #10 _ " & LoopStep)

                                                ' Skips all seven timestamp octets to reach the
                                                ' user-data length.
                                                pos += 14

                                                Dim len_hex As String = Mid(Dims(1), pos, 2)
                                                Dim len As Integer = Integer.Parse(len_hex, System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowTrailingWhite Or System.Globalization.NumberStyles.HexNumber)

                                                ' Moves past the user-data length byte to the user
                                                ' data or its header.
                                                pos += 2

                                                Dim par1 As String = "0"
                                                Dim par2 As String = "0"
                                                Dim FinalText As String = ""
                                                ' For messages with a user-data header the
                                                ' concatenation element is read. pos first skips the
                                                ' header length. An element identifier of "00" then
                                                ' means a two-digit reference, and any other value a
                                                ' four-digit one.
                                                If TP_UDHI = "1" Then
                                                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #11 _ " & LoopStep)
                                                    ' 05 00 03 c8 02
                                                    pos += 2 '05
                                                    Dim SecondPrefix As String = Mid(Dims(1), pos, 2)
                                                    Dim ValidityPeriodPosEnd As Integer = If(SecondPrefix = "00", 2, 4)
                                                    ' The reference digits, stored as SMS_Ref so the
                                                    ' parts can be grouped.
                                                    FinalText = Mid(Dims(1), pos + 4, ValidityPeriodPosEnd)


                                                    ' The whole element spans 8 plus the reference
                                                    ' width: identifier, length, reference, part count
                                                    ' and sequence number. par1 is the part count and
                                                    ' par2 this part's sequence number, and pos moves
                                                    ' past the element to the text.
                                                    Dim UDLAndUD As String = Mid(Dims(1), pos, 8 + ValidityPeriodPosEnd)


                                                    par1 = Mid(UDLAndUD, UDLAndUD.Length - 3, 2)
                                                    par2 = Mid(UDLAndUD, UDLAndUD.Length - 1, 2)
                                                    pos += 8 + ValidityPeriodPosEnd
                                                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #12 _ " & LoopStep)
                                                End If

                                                Dim SMSResTxt As String = ""
                                                ' UCS2 text is decoded from hex by UCSToAnsi; 7-bit
                                                ' text goes from hex to bytes and is then unpacked.
                                                If LenPosition Then
                                                    SMSResTxt = Mid(Dims(1).Trim(vbCr).Trim(vbLf).Trim(vbCr), pos)
                                                    Try
                                                        SMSResTxt = UCSToAnsi(SMSResTxt)
                                                    Catch ex As Exception
                                                        WriteToLog("Bad SMS: " & SMSResTxt, False)
                                                    End Try
                                                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #13 _ " & LoopStep)
                                                Else
                                                    SMSResTxt = Mid(Dims(1).Trim(vbCr).Trim(vbLf).Trim(vbCr), pos)
                                                    Dim ArrBuff As Byte()
                                                    Try
                                                        ArrBuff = UnpackBytes(ConvertHexStringToByteArray(SMSResTxt))

                                                        SMSResTxt = GetStringFromByteArray(ArrBuff, False)
                                                    Catch ex As Exception
                                                        WriteToLog("Bad SMS: " & SMSResTxt, False)
                                                    End Try
                                                    If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #14 _ " & LoopStep)
                                                End If

                                                ' A message is identified by the MD5 of its text,
                                                ' send time and sender. A hash already in
                                                ' LastPaymentSmsHashs skips the message, so one left
                                                ' on the modem is not paid again.
                                                Dim SMSRef As String = GenerateMD5(SMSResTxt & DateToBinary(DatSend) & Sender)
                                                If MyParams.LastPaymentSmsHashs.IndexOf(SMSRef) > -1 Then
                                                    GoTo _FindNextSMS
                                                End If

                                                Dim AllowSendLogic As Boolean = True
                                                ' A trusted-senders list holding a single blank
                                                ' entry allows any sender; otherwise the decoded
                                                ' sender must match a list entry exactly. Rejected
                                                ' messages are never hashed, so they are checked
                                                ' again on every poll.
                                                If Not (MyParams.SmsPaymentTrustedSenders.Count = 1 AndAlso MyParams.SmsPaymentTrustedSenders(0).Trim.Length = 0) Then
                                                    AllowSendLogic = False
                                                    If MyParams.SmsPaymentTrustedSenders.IndexOf(Sender) >= 0 Then
                                                        AllowSendLogic = True
                                                    End If
                                                End If
                                                If Not AllowSendLogic Then GoTo _NextSMS


                                                'For UDH SMS
                                                'hex SMSResTxt = 030403687402323635320A050003C802
                                                'hex DateTime14 = 22805221256365F

                                                'Normal SMS
                                                'hex SMSResTxt = 0A02186474011101D41B14320802AD1427
                                                'hex DateTime14 = 22804182359598F

                                                LoCor3.Add(New SMS_INFO(SMSResTxt, DatSend, CInt(par2), Sender, FinalText, NumSMS))
                                                SMS_Refs.Add(SMSRef)
_NextSMS:
                                                DoData = ""
                                            End If
                                        End If
                                    End If
                                End If
_FindNextSMS:
                                If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #15 _ " & LoopStep)

                                LoopStep += 1
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Loop

                        ' Groups the parts of multipart messages: same non-empty reference, same
                        ' sender and send times at most one second apart. Each group is a List(Of
                        ' SMS_INFO) stored as Object, and a message with an empty reference always
                        ' forms its own group.
                        Dim LoCor As New List(Of Object)
                        For ui As Integer = LoCor3.Count - 1 To 0 Step -1
                            Dim ni As Integer = LoCor.Count - 1
                            Dim isf As Boolean = False
                            For i = ni To 0 Step -1
                                Dim l_1 As SMS_INFO = LoCor(i)(0)
                                If l_1.SMS_Ref = LoCor3(ui).SMS_Ref AndAlso l_1.SMS_Ref.Length > 0 AndAlso l_1.Sender = LoCor3(ui).Sender Then
                                    Dim tss As Double = Math.Abs((l_1.SmsTime - LoCor3(ui).SmsTime).TotalSeconds)
                                    If tss <= 1 Then
                                        CType(LoCor(i), List(Of SMS_INFO)).Add(LoCor3(ui))
                                        isf = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not isf Then
                                Dim nSMS As New List(Of SMS_INFO)
                                nSMS.Add(LoCor3(ui))
                                LoCor.Add(nSMS)
                            End If
                        Next

                        If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #16")
                        LoCor3.Clear()
                        ' Each group becomes one message. A multipart group is sorted by sequence
                        ' number and its texts are joined in that order, so parts 2 "World" and 1
                        ' "Hello " give "Hello World". Time, sender and storage index come from
                        ' the group's first item, and every part's storage index goes into
                        ' AdditionalSMSNumbers.
                        For li As Integer = LoCor.Count - 1 To 0 Step -1
                            Dim SSorted() As SortArr = New SortArr(CType(LoCor(li), List(Of SMS_INFO)).Count - 1) {}
                            If SSorted.Length > 1 Then
                                For i = CType(LoCor(li), List(Of SMS_INFO)).Count - 1 To 0 Step -1
                                    SSorted(i) = New SortArr()
                                    SSorted(i).id = i
                                    SSorted(i).val_int = CType(LoCor(li), List(Of SMS_INFO))(i).SMS_Number
                                Next
                                Array.Sort(Of SortArr)(SSorted, Function(a, b) a.val_int.CompareTo(b.val_int))
                                Dim BuffSMS As String = ""
                                Dim AddSMS As New List(Of Integer)
                                For i = 0 To SSorted.Length - 1
                                    BuffSMS &= CType(LoCor(li), List(Of SMS_INFO))(SSorted(i).id).Text
                                    AddSMS.Add(CType(LoCor(li), List(Of SMS_INFO))(SSorted(i).id).SMS_GlobalNumber)
                                Next
                                Dim newSMSInfo As New SMS_INFO(BuffSMS, CType(LoCor(li), List(Of SMS_INFO))(0).SmsTime, 0, CType(LoCor(li), List(Of SMS_INFO))(0).Sender, "", CType(LoCor(li), List(Of SMS_INFO))(0).SMS_GlobalNumber)
                                newSMSInfo.AdditionalSMSNumbers = AddSMS
                                LoCor3.Add(newSMSInfo)
                            Else
                                ' A group with one item keeps that object, with its own storage
                                ' index as the only deletion entry.
                                Dim AddSMS As New List(Of Integer)
                                AddSMS.Add(CType(LoCor(li), List(Of SMS_INFO))(0).SMS_GlobalNumber)
                                Dim newSMSInfo = CType(LoCor(li), List(Of SMS_INFO))(0)
                                newSMSInfo.AdditionalSMSNumbers = AddSMS
                                LoCor3.Add(newSMSInfo)
                            End If
                        Next

                        If MODEM_LOG Then File.AppendAllText(dbg, Now & " [dbg] Modem #17")
                        ' Hashes of accepted messages are recorded before processing, whatever
                        ' ProcessSms later reports.
                        MyParams.LastPaymentSmsHashs.AddRange(SMS_Refs)
                        ' When the list passes 1000 entries, the oldest are removed from the front
                        ' until 900 remain; 1005 entries lose 105.
                        If MyParams.LastPaymentSmsHashs.Count > 1000 Then
                            For i As Integer = MyParams.LastPaymentSmsHashs.Count - 1 To 900 Step -1
                                MyParams.LastPaymentSmsHashs.RemoveAt(0)
                            Next
                        End If

                        ' Storage indexes are collected only for messages that ProcessSms reports
                        ' as done, and only when deletion after reading is on; errors are logged
                        ' per message.
                        Dim DeleteSMSs As New List(Of Integer)
                        For li As Integer = LoCor3.Count - 1 To 0 Step -1
                            Try
                                If ProcessSms(LoCor3(li)) Then
                                    If MyParams.SmsPaymentDeleteSmsAfterRead Then
                                        For ai As Integer = LoCor3(li).AdditionalSMSNumbers.Count - 1 To 0 Step -1
                                            DeleteSMSs.Add(LoCor3(li).AdditionalSMSNumbers(ai))
                                        Next
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next

                        ' Indexes are sorted ascending and deleted from highest to lowest, one
                        ' AT+CMGD command per second.
                        Dim SortArr(DeleteSMSs.Count - 1) As SortArr
                        For i As Integer = DeleteSMSs.Count - 1 To 0 Step -1
                            SortArr(i) = New SortArr()
                            SortArr(i).id = i
                            SortArr(i).val_int = DeleteSMSs(i)
                        Next
                        Array.Sort(Of SortArr)(SortArr, Function(a, b) a.val_int.CompareTo(b.val_int))

                        For i As Integer = SortArr.Length - 1 To 0 Step -1
                            .Write("AT+CMGD=" & SortArr(i).val_int & Environment.NewLine)

                            .BaseStream.Flush()
                            Threading.Thread.Sleep(999)
                            .BaseStream.Flush()
                        Next
                    End If
                End With
            Else
                ' Up to three retries. Each waits about 0.6 s (11 × 55 ms), then flushes, closes
                ' and disposes the old port, ignoring errors at each step. After the third failure
                ' MSG reports it.
                If RetryModem < 3 Then
                    For i As Integer = 0 To 10
                        Threading.Thread.Sleep(55)
                    Next
                    RetryModem += 1
                    Try
                        SMSManagerPort.BaseStream.Flush()
                        Threading.Thread.Sleep(999)
                    Catch ex As Exception

                    End Try
                    Try
                        SMSManagerPort.Close()
                    Catch ex As Exception

                    End Try
                    Try
                        SMSManagerPort.Dispose()
                    Catch ex As Exception

                    End Try
                    Try
                        SMSManagerPort = Nothing
                    Catch ex As Exception

                    End Try
                    GoTo Retry
                End If
                MSG = "Can`t open port! "
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Final cleanup runs whether or not reading succeeded: flush, a one-second wait, close and
        ' dispose, each step ignoring its own errors.
        If Not IsNothing(SMSManagerPort) Then
            Try
                SMSManagerPort.BaseStream.Flush()
                Threading.Thread.Sleep(999)
            Catch ex As Exception

            End Try
            Try
                SMSManagerPort.Close()
            Catch ex As Exception

            End Try
            Try
                SMSManagerPort.Dispose()
            Catch ex As Exception

            End Try
            Try
                SMSManagerPort = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region
End Class
End Namespace
