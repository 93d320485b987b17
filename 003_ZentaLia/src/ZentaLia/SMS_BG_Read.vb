' Polls a GSM modem on a serial port for stored SMS messages, decodes each PDU hex line into
' sender, timestamp and text, and credits user balances from the payment notices it finds. Go
' loops forever and calls ReadSMS once per configured interval. ReadSMS opens the port and lists
' every stored message. It decodes each message with the helper functions at the bottom: hex to
' bytes, 7-bit unpacking, UCS-2 to single-byte characters and swapped-digit numbers. It then drops
' messages whose MD5 is already in MyParams.LastPaymentSmsHashs, joins multipart messages and
' hands each result to ProcessSms. ProcessSms matches the text against #TAG# templates to find a
' user and a sum, calls AddCash or raises alerts, and writes the outcome to smspay_log; the
' messages it accepts can be deleted from the modem. LastSMSRead and MSG are shared between Go and
' ReadSMS.
Imports System.IO.Ports
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Globalization


Namespace ZentaLia
    Friend Class SMS_BG_Read

        ''' <summary>
        ''' Time of the last poll, written by Go. Go compares it with Now to decide when the next
        ''' ReadSMS is due.
        ''' </summary>
        Friend LastSMSRead As Date = Date.MinValue
        ''' <summary>
        ''' Error text left by ReadSMS when the port cannot be opened. ReadSMS clears it at the
        ''' start of each call, and Go logs it when it is not empty.
        ''' </summary>
        Friend MSG As String = ""

        ''' <summary>
        ''' One decoded SMS, or several joined parts of one message. ReadSMS builds these and
        ''' ProcessSms consumes them.
        ''' </summary>
        Friend Class SMS_INFO

            Friend Text As String = ""
            ''' <summary>
            ''' Defaults to the creation time. The constructor always overwrites it with the time
            ''' decoded from the PDU.
            ''' </summary>
            Friend SmsTime As Date = Now
            ''' <summary>
            ''' Order of this part within a multipart message, taken from the header parsed in
            ''' ReadSMS. It is 0 for single messages and for joined results.
            ''' </summary>
            Friend SMS_Number As Integer
            Friend Sender As String = ""
            ''' <summary>
            ''' Hex reference taken from the message header. Parts with the same non-empty value,
            ''' the same Sender and times within one second are joined into one message.
            ''' </summary>
            Friend SMS_Ref As String = ""
            ''' <summary>
            ''' The message's storage index on the modem: the first comma field after "+CMGL:".
            ''' AT+CMGD uses it to delete the message.
            ''' </summary>
            Friend SMS_GlobalNumber As Integer
            ''' <summary>
            ''' Storage indexes of every part that makes up this message. All of them are deleted
            ''' from the modem when the message is accepted.
            ''' </summary>
            Friend AdditionalSMSNumbers As New List(Of Integer)

            Sub New(Text_ As String, SmsTime_ As Date, SMS_Number_ As Integer, Sender_ As String, SMS_Ref_ As String, SMS_GlobalNumber_ As Integer)
                Text = Text_
                SmsTime = SmsTime_
                SMS_Number = SMS_Number_
                Sender = Sender_
                SMS_Ref = SMS_Ref_
                SMS_GlobalNumber = SMS_GlobalNumber_
            End Sub

        End Class

        ''' <summary>
        ''' Endless polling loop meant for a background thread; it never returns. Each pass sleeps
        ''' about one second, and any exception is logged without ending the loop.
        ''' </summary>
        Friend Sub Go()
            ' Warm-up of 445 sleeps of 5 ms (about 2.2 s). LastSMSRead is kept at Now throughout,
            ' so no read happens during this time.
            For i = 0 To 444
                Threading.Thread.Sleep(5)
                LastSMSRead = Now
            Next
            ' Moves the last-read time back by one full interval. The first real read then happens
            ' on the first pass after the interval is strictly exceeded, about one second later,
            ' instead of a whole interval later.
            LastSMSRead = Now.AddMinutes(-MyParams.SmsPaymentReadInterval)
            Do
                Try
                    If MyParams.UseSMSPayment Then
                        ' If the clock has moved backwards, LastSMSRead is in the future and the
                        ' elapsed time is negative. Resetting it to Now means the read waits one
                        ' interval from the current time rather than until the old time comes
                        ' round again.
                        If ((Now - LastSMSRead).TotalSeconds < 0) Then LastSMSRead = Now
                        ' Reads only once more than SmsPaymentReadInterval minutes have passed.
                        ' With an interval of 5, a read happens on the first one-second tick after
                        ' 5 minutes have elapsed.
                        If (Now - LastSMSRead).TotalMinutes > MyParams.SmsPaymentReadInterval Then
                            ' The time is stamped before reading, so a slow or failing read still
                            ' waits a full interval before the next try.
                            LastSMSRead = Now
                            ReadSMS()
                            If MSG.Length > 0 Then WriteToLog("Can`t read SMS: " & MSG, False)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Threading.Thread.Sleep(999)
            Loop

        End Sub

        ''' <summary>
        ''' Opens the modem port, switches it to PDU mode and lists every stored message. Each
        ''' message is decoded into an SMS_INFO, and messages already seen (by MD5) or from senders
        ''' that are not allowed are dropped. Multipart messages are joined, and each result goes to
        ''' ProcessSms; the ones it accepts are deleted from the modem when configured. Opening is
        ''' retried up to three more times, and the port is always flushed, closed and disposed at
        ''' the end.
        ''' </summary>
        Friend Sub ReadSMS()
            Dim ComPort As SerialPort = Nothing
            MSG = ""
            Try
                ' Counts how many times opening has been retried. After the fourth failed open,
                ' MSG is set and the loop ends.
                Dim TryCount As Integer = 0
                While True
                    ComPort = New SerialPort
                    ' Fixed line settings of 9600 baud, 8 data bits, no parity, 1 stop bit,
                    ' RTS/CTS handshake, with DTR and RTS raised. If Open throws, the outer Catch
                    ' logs it and the cleanup at the end still runs.
                    With ComPort
                        .PortName = MyParams.SmsPayment_Port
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
                    If ComPort.IsOpen Then
                        With ComPort
                            Dim dbgFile As String = PreparePath(ConfPath & "\Modem_Dbg.txt")
                            .WriteTimeout = 2
                            .ReadTimeout = 5000
                            ' Sends the commands in order with a pause of about one second after
                            ' each one, so the modem can answer before the next command. The PIN
                            ' is sent first when set, then AT+CMGF=0 (PDU mode), then AT+CMGL=4
                            ' (list all messages). The replies build up in the input buffer and
                            ' are read together after the last pause.
                            .Write("AT" & vbCrLf)
                            Thread.Sleep(999)
                            ' The PIN is sent only when it is exactly 4 characters long. Any other
                            ' length, including empty, skips the command.
                            If MyParams.SMSPaymentPIN.Length = 4 Then .Write("AT+CPIN=""" & MyParams.SMSPaymentPIN & """" & Environment.NewLine) : Thread.Sleep(999)
                            .Write("AT+CMGF=0" & Environment.NewLine)
                            Thread.Sleep(999)
                            .Write("AT+CMGL=4" & Environment.NewLine)
                            .BaseStream.Flush()
                            Thread.Sleep(999)
                            .BaseStream.Flush()
                            ' Numbered debug markers go to Modem_Dbg.txt when MODEM_LOG is on. The
                            ' last number written shows how far parsing got before a failure.
                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #1")
                            If .BaseStream.CanRead Then
                                ' Buffer of 65537 bytes. One Read takes whatever bytes are there
                                ' (it blocks up to ReadTimeout of 5000 ms for the first byte), and
                                ' the array is then cut down to the count actually read.
                                Dim S_ As Byte() = New Byte(65536) {}
                                .BaseStream.Flush()
                                Dim count As Integer = .BaseStream.Read(S_, 0, S_.Length - 1)
                                ReDim Preserve S_(count - 1)
                                If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #2")
                                ' The two spaces and a newline placed before the text keep any
                                ' "+CMGL:" away from position 1. The first search below starts at
                                ' position 2, so it would skip a match at position 1.
                                Dim S As String = "  " & NewLineConst & GetStringFromByteArray(S_, True)
                                Dim SMS_Info As New List(Of SMS_INFO)
                                Dim SMS_Hashs As New List(Of String)
                                ' InStr position of the current "+CMGL:" header, starting at 1.
                                ' The loop ends once no further header is found.
                                Dim start As Integer = 1
                                ' Counter of messages seen, used only in debug markers.
                                Dim ccc As Integer = 0
                                While start > 0
                                    ' Each message is parsed inside its own Try. A malformed PDU
                                    ' is logged and skipped, and start has already moved past it,
                                    ' so the next message is still parsed.
                                    Try
                                        If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #3 _ " & ccc)
                                        start = InStr(start + 1, S, "+CMGL:", CompareMethod.Binary)
                                        If start > 0 Then
                                            Dim SmsHash As String = ""
                                            ' The message block runs from "+CMGL:" to the second
                                            ' newline after it: first the header line, then the
                                            ' PDU hex line.
                                            Dim ends As Integer = InStr(start, S, NewLineConst, CompareMethod.Binary)
                                            If ends > 0 Then
                                                ends = InStr(ends + 1, S, NewLineConst, CompareMethod.Binary)
                                                If ends > 0 Then
                                                    If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #4 _ " & ccc)
                                                    ' Skips the 7 characters of "+CMGL: ". The result
                                                    ' holds the header fields, a newline and the PDU
                                                    ' line.
                                                    SmsHash = Mid(S, start + 7, ends - start - 6)
                                                    Dim SMS_spl() As String = Split(SmsHash, NewLineConst, , CompareMethod.Binary)
                                                    If SMS_spl.Length > 1 Then
                                                        ' The first comma field of the header line is the
                                                        ' storage index, later used for deletion.
                                                        Dim SMS_GlobalNumber As Integer = CInt(Split(SMS_spl(0), ",", , CompareMethod.Binary)(0))
                                                        ' Reads the octet at 1-based characters 17–18 of the
                                                        ' PDU line. It is turned into 8 binary digits and
                                                        ' reversed, so character k of the string is bit k-1.
                                                        ' For example hex "44" becomes "01000100", reversed
                                                        ' to "00100010", so bit 6 gives SRI = "1".
                                                        Dim SMS_Ref As String = Mid(SMS_spl(1), 17, 2)
                                                        SMS_Ref = Convert.ToString(Convert.ToInt32(SMS_Ref, 16), 2)
                                                        If SMS_Ref.Length < 8 Then SMS_Ref = New String("0"c, 8 - SMS_Ref.Length) & SMS_Ref
                                                        SMS_Ref = StrReverse(SMS_Ref)
                                                        Dim UDHI As String = Mid(SMS_Ref, 1, 2)
                                                        Dim RPI As String = Mid(SMS_Ref, 3, 1)
                                                        ' SRI is bit 6 (value 64) of that octet. When it is
                                                        ' "1", a header with part numbering is parsed
                                                        ' further down.
                                                        Dim SRI As String = Mid(SMS_Ref, 7, 1)
                                                        If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #5 _ " & ccc)

                                                        ' Characters 19–22 hold two octets: the sender
                                                        ' address length in digits, then the address type.
                                                        ' The type is expanded to bits and reversed in the
                                                        ' same way as the flags above.
                                                        Dim Sender As String = Mid(SMS_spl(1), 19, 4)
                                                        Dim Sender_str As String = ""
                                                        Dim Sender_len As Integer = Convert.ToInt32(Mid(Sender, 1, 2), 16)
                                                        Dim Sender_type As String = Convert.ToString(Convert.ToInt32(Mid(Sender, 3, 2), 16), 2)
                                                        If Sender_type.Length < 8 Then Sender_type = New String("0"c, 8 - Sender_type.Length) & Sender_type
                                                        Sender_type = StrReverse(Sender_type)
                                                        Dim Sender_b_type As String = Mid(Sender_type, 1, 4)
                                                        Dim Sender_b_numbtype As String = Mid(Sender_type, 5, 3)
                                                        If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #6 _ " & ccc)
                                                        ' When the first four reversed bits are all zero,
                                                        ' the address is treated as 7-bit packed text and
                                                        ' decoded like a message body. Otherwise it is read
                                                        ' as swapped-digit numbers by GetCleanTel.
                                                        If Sender_b_type = "0000" Then
                                                            ' An odd digit count is rounded up to an even
                                                            ' number, because each octet takes two hex
                                                            ' characters with a filler nibble. For example, 11
                                                            ' digits gives 12 characters to read from position
                                                            ' 23.
                                                            If Sender_len Mod 2 <> 0 Then Sender_len += 1
                                                            Sender_str = Mid(SMS_spl(1), 23, Sender_len)
                                                            Try
                                                                ' If decoding fails, the sender stays as the raw hex
                                                                ' slice, and "Bad SMS" is logged with the whole PDU
                                                                ' line.
                                                                Dim unpackedBytes As Byte() = UnpackBytes(ConvertHexStringToByteArray(Sender_str))
                                                                Sender_str = GetStringFromByteArray(unpackedBytes, False)
                                                            Catch
                                                                WriteToLog("Bad SMS: " & SMS_spl(1), False)
                                                            End Try
                                                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #7 _ " & ccc)
                                                        Else
                                                            If Sender_len Mod 2 <> 0 Then Sender_len += 1
                                                            Try
                                                                Sender_str = GetCleanTel(Mid(SMS_spl(1), 23, Sender_len))
                                                            Catch
                                                                WriteToLog("Bad SMS: " & SMS_spl(1), False)
                                                            End Try
                                                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #8 _ " & ccc)
                                                        End If

                                                        ' The fields after the address are found by moving a
                                                        ' running offset: two characters, then two more that
                                                        ' give Notation, then 14 for the timestamp, then 2
                                                        ' for the length.
                                                        Dim Coding_start As Integer = 23 + Sender_len
                                                        Dim Coding As String = Mid(SMS_spl(1), Coding_start, 2)
                                                        Coding_start += 2
                                                        Dim Notation As String = Mid(SMS_spl(1), Coding_start, 2)
                                                        Dim AdditionalData As String = ""
                                                        ' Any Notation other than "00" selects UCS-2
                                                        ' decoding through UCSToAnsi. "00" selects 7-bit
                                                        ' unpacking. The Coding octet read just before it is
                                                        ' not used to choose.
                                                        Dim Utf16 As Boolean = Notation <> "00"
                                                        If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #9 _ " & ccc)

                                                        Coding_start += 2
                                                        ' The timestamp holds seven semi-octet pairs. Each
                                                        ' pair has its digits reversed, so "21" becomes
                                                        ' "12". The century "20" is added in front of the
                                                        ' year, and the seventh pair is not read.
                                                        Dim datest As String = Mid(SMS_spl(1), (Coding_start), 14)
                                                        Dim year As String = StrReverse(Mid(datest, 1, 2))
                                                        If year.Length = 2 Then year = "20" & year
                                                        Dim m As String = StrReverse(Mid(datest, 3, 2))
                                                        Dim d As String = StrReverse(Mid(datest, 5, 2))
                                                        Dim t1 As String = StrReverse(Mid(datest, 7, 2))
                                                        Dim t2 As String = StrReverse(Mid(datest, 9, 2))
                                                        Dim t3 As String = StrReverse(Mid(datest, 11, 2))

                                                        ' A field that is not a valid date (for example
                                                        ' month 13) throws here. The per-message Catch then
                                                        ' skips the whole message.
                                                        Dim Date_Time As Date = New Date(CInt(year), CInt(m), CInt(d), CInt(t1), CInt(t2), CInt(t3))
                                                        If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #10 _ " & ccc)

                                                        Coding_start += 14
                                                        Dim Len_buff As String = Mid(SMS_spl(1), Coding_start, 2)
                                                        ' The length octet is parsed as hex but not used
                                                        ' further. The body is read from the current offset
                                                        ' to the end of the line.
                                                        Dim MSG_len As Integer = Integer.Parse(Len_buff, Globalization.NumberStyles.HexNumber)
                                                        Coding_start += 2
                                                        Dim MSG_IDELEMENTID As String = "0"
                                                        Dim MSG_LENGTH As String = "0"
                                                        Dim MSG_DATA As String = ""
                                                        ' Parses the part header. Two characters are
                                                        ' skipped, then a length octet of "00" means a
                                                        ' 2-character reference and any other value a
                                                        ' 4-character one. MSG_DATA takes the reference from
                                                        ' 4 characters further on. The last 4 characters of
                                                        ' the 8+reference span give an ID and a part number.
                                                        ' The offset then moves past the whole span so that
                                                        ' the body starts after the header.
                                                        If SRI = "1" Then
                                                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #11 _ " & ccc)
                                                            Coding_start += 2
                                                            Dim Len_buff2 As String = Mid(SMS_spl(1), Coding_start, 2)
                                                            Dim Len_ofRemedData As Integer = If(Len_buff2 = "00", 2, 4)
                                                            MSG_DATA = Mid(SMS_spl(1), Coding_start + 4, Len_ofRemedData)

                                                            Dim allRemedData As String = Mid(SMS_spl(1), Coding_start, 8 + Len_ofRemedData)
                                                            MSG_IDELEMENTID = Mid(allRemedData, allRemedData.Length - 3, 2)
                                                            ' The last two characters of the header span become
                                                            ' the part number. Later CInt reads them as decimal
                                                            ' text, and a failure is caught by the per-message
                                                            ' handler.
                                                            MSG_LENGTH = Mid(allRemedData, allRemedData.Length - 1, 2)
                                                            Coding_start += 8 + Len_ofRemedData
                                                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #12 _ " & ccc)
                                                        End If

                                                        Dim UserDataHeader As String = ""

                                                        If Utf16 Then
                                                            ' The PDU line is trimmed of CR and LF first, so
                                                            ' line endings do not end up inside the hex body.
                                                            UserDataHeader = Mid(SMS_spl(1).Trim(vbCr).Trim(vbLf).Trim(vbCr), Coding_start)

                                                            Try
                                                                ' If conversion fails, the raw hex body is kept as
                                                                ' the text and "Bad SMS" is logged.
                                                                UserDataHeader = UCSToAnsi(UserDataHeader)
                                                            Catch
                                                                WriteToLog("Bad SMS: " & UserDataHeader, False)
                                                            End Try
                                                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #13 _ " & ccc)
                                                        Else
                                                            UserDataHeader = Mid(SMS_spl(1).Trim(vbCr).Trim(vbLf).Trim(vbCr), Coding_start)
                                                            Try
                                                                Dim unpackedBytes As Byte() = UnpackBytes(ConvertHexStringToByteArray(UserDataHeader))
                                                                UserDataHeader = GetStringFromByteArray(unpackedBytes, False)
                                                            Catch
                                                                WriteToLog("Bad SMS: " & UserDataHeader, False)
                                                            End Try
                                                            If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #14 _ " & ccc)
                                                        End If

                                                        ' Identity of a message across polls: MD5 over the
                                                        ' decoded text, the binary timestamp and the sender.
                                                        ' A hash that is already stored sends the loop
                                                        ' straight to the next message.
                                                        Dim SmsMD5 As String = GenerateMD5(UserDataHeader & CStr(DateToBinary(Date_Time)) & Sender_str)
                                                        If MyParams.LastPaymentSmsHashs.IndexOf(SmsMD5) > -1 Then GoTo NextSMS
                                                        ' A sender list made of exactly one blank entry
                                                        ' accepts every sender. Otherwise the decoded sender
                                                        ' must match an entry exactly.
                                                        If (MyParams.SmsPaymentTrustedSenders.Count = 1 AndAlso MyParams.SmsPaymentTrustedSenders(0).Trim.Length = 0) OrElse MyParams.SmsPaymentTrustedSenders.IndexOf(Sender_str) >= 0 Then

                                                            SMS_Info.Add(New SMS_INFO(UserDataHeader, Date_Time, CInt(MSG_LENGTH), Sender_str, MSG_DATA, SMS_GlobalNumber))
                                                            ' The hash is recorded for every accepted message,
                                                            ' whatever ProcessSms later returns. A message seen
                                                            ' once is therefore never processed again while its
                                                            ' hash remains in the stored list.
                                                            SMS_Hashs.Add(SmsMD5)
                                                        End If

                                                        Dim t = ""
                                                    End If
                                                End If
                                            End If
                                        End If
' Label for the next message. It is reached either after normal parsing or by GoTo when the
' message is a duplicate.
NextSMS:
                                        If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #15 _ " & ccc)
                                        ccc += 1
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                End While
                                ' Groups parts into a list of lists. Each outer element is a
                                ' List(Of SMS_INFO), indexed late-bound through Object. Walking
                                ' backwards, a message joins the first group whose head has the
                                ' same non-empty reference and sender and a time no more than one
                                ' second away; otherwise it starts a new group. For example, three
                                ' parts with ref "1A", one sender and equal times form one group
                                ' of 3.
                                Dim SMS_Info_ As New List(Of Object)
                                For i = SMS_Info.Count - 1 To 0 Step -1
                                    For j = SMS_Info_.Count - 1 To 0 Step -1
                                        If CType(SMS_Info_(j)(0), SMS_INFO).SMS_Ref = SMS_Info(i).SMS_Ref AndAlso SMS_Info(i).SMS_Ref.Length > 0 AndAlso CType(SMS_Info_(j)(0), SMS_INFO).Sender = SMS_Info(i).Sender Then
                                            If Math.Abs((CType(SMS_Info_(j)(0), SMS_INFO).SmsTime - SMS_Info(i).SmsTime).TotalSeconds) <= 1 Then
                                                CType(SMS_Info_(j), List(Of SMS_INFO)).Add(SMS_Info(i))
                                                GoTo NextP
                                            End If
                                        End If
                                    Next
                                    Dim SMS_L As New List(Of SMS_INFO) From {SMS_Info(i)}
                                    SMS_Info_.Add(SMS_L)
NextP:
                                Next
                                If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #16")
                                SMS_Info.Clear()

                                ' Groups with more than one part are sorted by SMS_Number and
                                ' their texts joined in that order. The joined message takes its
                                ' time, sender and global number from the group's head and gets
                                ' SMS_Number 0 and an empty reference. Single messages pass
                                ' through unchanged.
                                For i = SMS_Info_.Count - 1 To 0 Step -1
                                    ' The array is sized to the group's part count. One-part
                                    ' groups take the Else branch, so the sort is not needed for
                                    ' them.
                                    Dim SortList(CType(SMS_Info_(i), List(Of SMS_INFO)).Count - 1) As SortArr
                                    If SortList.Length > 1 Then
                                        For j = CType(SMS_Info_(i), List(Of SMS_INFO)).Count - 1 To 0 Step -1
                                            SortList(j) = New SortArr
                                            SortList(j).id = j
                                            SortList(j).val_int = CType(SMS_Info_(i)(j), SMS_INFO).SMS_Number
                                        Next
                                        ' Ascending by part number. Parts numbered 2 and 1 are put
                                        ' back as part 1 followed by part 2.
                                        Array.Sort(SortList, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int, b.val_int))

                                        Dim SMS_Text_ As String = ""
                                        Dim SMS_GLs As New List(Of Integer)
                                        For j = 0 To SortList.Length - 1
                                            SMS_Text_ &= CType(SMS_Info_(i), List(Of SMS_INFO))(SortList(j).id).Text
                                            SMS_GLs.Add(CType(SMS_Info_(i), List(Of SMS_INFO))(SortList(j).id).SMS_GlobalNumber)
                                        Next
                                        Dim tt As New SMS_INFO(SMS_Text_, CType(SMS_Info_(i), List(Of SMS_INFO))(0).SmsTime, 0, CType(SMS_Info_(i), List(Of SMS_INFO))(0).Sender, "", CType(SMS_Info_(i), List(Of SMS_INFO))(0).SMS_GlobalNumber)
                                        ' The storage indexes of every part, in sorted order, so
                                        ' all of them can be deleted together.
                                        tt.AdditionalSMSNumbers = SMS_GLs
                                        SMS_Info.Add(tt)
                                    Else
                                        ' A single message lists only its own storage index for
                                        ' deletion.
                                        CType(SMS_Info_(i), List(Of SMS_INFO))(0).AdditionalSMSNumbers = New List(Of Integer) From {CType(SMS_Info_(i), List(Of SMS_INFO))(0).SMS_GlobalNumber}
                                        SMS_Info.Add(CType(SMS_Info_(i), List(Of SMS_INFO))(0))
                                    End If

                                Next

                                If MODEM_LOG Then IO.File.AppendAllText(dbgFile, Now & " [dbg] Modem #17")
                                ' Adds this poll's hashes to the stored list. When the list passes
                                ' 1000 entries, the oldest are removed from the front until 900
                                ' remain. The loop bound is fixed at the start, so 1005 entries
                                ' leads to 105 removals.
                                MyParams.LastPaymentSmsHashs.AddRange(SMS_Hashs)
                                If MyParams.LastPaymentSmsHashs.Count > 1000 Then
                                    For i = MyParams.LastPaymentSmsHashs.Count - 1 To 900 Step -1
                                        MyParams.LastPaymentSmsHashs.RemoveAt(0)
                                    Next
                                End If
                                Dim DeleteSmsList As New List(Of Integer)
                                ' Each message is processed on its own; an exception is logged and
                                ' the remaining messages are still handled. Only messages for
                                ' which ProcessSms returns True are queued for deletion, and only
                                ' when SmsPaymentDeleteSmsAfterRead is set.
                                For i = SMS_Info.Count - 1 To 0 Step -1
                                    Try
                                        If ProcessSms(SMS_Info(i)) Then
                                            If MyParams.SmsPaymentDeleteSmsAfterRead Then
                                                For j = SMS_Info(i).AdditionalSMSNumbers.Count - 1 To 0 Step -1
                                                    DeleteSmsList.Add(SMS_Info(i).AdditionalSMSNumbers(j))
                                                Next
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                Next
                                ' The storage indexes are sorted ascending and then deleted from
                                ' the largest down, with a one-second pause after each AT+CMGD. An
                                ' empty list gives a zero-length array and no commands.
                                Dim SortList_(DeleteSmsList.Count - 1) As SortArr
                                For i = DeleteSmsList.Count - 1 To 0 Step -1
                                    SortList_(i) = New SortArr
                                    SortList_(i).id = i
                                    SortList_(i).val_int = DeleteSmsList(i)
                                Next
                                Array.Sort(SortList_, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int, b.val_int))
                                For i = SortList_.Length - 1 To 0 Step -1
                                    .Write("AT+CMGD=" & SortList_(i).val_int & Environment.NewLine) : Thread.Sleep(999)
                                Next
                            End If
                        End With
                        ' Leaves the retry loop after a successful open, whether or not reading
                        ' gave any data.
                        Exit While
                    Else
                        ' Retries only when the port object reports that it is not open. After
                        ' three retries MSG is set for Go to log.
                        If TryCount >= 3 Then
                            MSG = "Can`t open port! "
                            Exit While
                        Else
                            ' About 0.6 s of back-off, then the failed port is flushed, closed and
                            ' disposed, each step in its own swallowed Try. A fresh SerialPort is
                            ' created on the next pass.
                            For i = 0 To 10
                                Thread.Sleep(55)
                            Next
                            TryCount += 1
                            Try
                                ComPort.BaseStream.Flush()
                                Threading.Thread.Sleep(999)
                            Catch ex As Exception
                            End Try
                            Try
                                ComPort.Close()
                            Catch ex As Exception
                            End Try
                            Try
                                ComPort.Dispose()
                            Catch ex As Exception
                            End Try
                            Try
                                ComPort = Nothing
                            Catch ex As Exception
                            End Try
                            Continue While
                        End If
                    End If
                End While
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' The final cleanup runs both after success and after a caught exception, so the port
            ' is not left open. The same steps as the retry path are each wrapped so that one
            ' failing step does not stop the rest.
            If Not IsNothing(ComPort) Then
                Try
                    ComPort.BaseStream.Flush()
                    Threading.Thread.Sleep(999)
                Catch ex As Exception
                End Try
                Try
                    ComPort.Close()
                Catch ex As Exception
                End Try
                Try
                    ComPort.Dispose()
                Catch ex As Exception
                End Try
                Try
                    ComPort = Nothing
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Scans SMS text with the configured #TAG# templates to find a user and a payment sum,
        ''' credits the user when both are found, and logs the outcome. With ID = -1 a new
        ''' smspay_log row is inserted when needed. Any other ID updates that existing row through
        ''' SQLObj, so SQLObj must then be set. Returns True when both a user and a sum were found
        ''' and the payment path was taken, including when the daily limit only raised alerts.
        ''' Returns False otherwise or on error.
        ''' </summary>
        Friend Function ProcessSms(SMS_Obj As SMS_INFO, Optional ID As Integer = -1, Optional SQLObj As SQL = Nothing) As Boolean
            Dim AddCashFlag As Boolean
            Try
                Dim FullSMS As String = SMS_Obj.Text
                Dim RoubPars As New List(Of MailParamsData)
                Dim ParamsListValue As New List(Of String)
                Dim str_index As Integer = 0
                ' Each configuration string can hold several #TAG# markers, and each one becomes a
                ' MailParamsData entry. The entry carries the text around the tag, the tag name in
                ' upper case, and that configuration index's lists of removed and replaced
                ' characters. The string is shortened after each tag, and the Do loop repeats
                ' until no tag is left.
                For Each SMSPaymentParams_ItemConfig In MyParams.SmsPaymentParams
                    Do
                        Dim start As Integer = InStr(1, SMSPaymentParams_ItemConfig, "#", CompareMethod.Binary)
                        Dim ends As Integer = 0
                        Dim Param_key As String = ""
                        Dim Param_value1 As String = ""
                        Dim Param_value2 As String = ""
                        Dim SearchFirstOnly As Boolean = False
                        If start > 0 Then
                            ends = InStr(start + 1, SMSPaymentParams_ItemConfig, "#", CompareMethod.Binary)
                            If ends > 0 And ends > start Then
                                Param_key = Mid(SMSPaymentParams_ItemConfig, start, ends - start + 1).ToUpper
                                Try
                                    ' When no third "#" follows, this is the last tag. The text
                                    ' before it and the text after it are both kept, and only the
                                    ' tag is cut from the string, so the next pass finds no "#"
                                    ' and ends. For example, "Sum #PAYSIZE# RUB" gives "Sum " and
                                    ' " RUB".
                                    If InStr(ends + 1, SMSPaymentParams_ItemConfig, "#", CompareMethod.Binary) = 0 Then
                                        Param_value2 = Mid(SMSPaymentParams_ItemConfig, ends + 1)
                                        Param_value1 = SMSPaymentParams_ItemConfig.Remove(start - 1)
                                        SMSPaymentParams_ItemConfig = SMSPaymentParams_ItemConfig.Remove(start - 1, ends - start + 1)
                                    Else
                                        ' When more tags follow, the text up to the next "#" ends
                                        ' this tag's value. If nothing comes before the tag, that
                                        ' following text is used as the anchor and SearchFirstOnly
                                        ' is set. The string is then cut to start right after this
                                        ' tag.
                                        Dim ends2 As Integer = InStr(ends + 1, SMSPaymentParams_ItemConfig, "#", CompareMethod.Binary)
                                        If ends2 > 0 Then Param_value2 = Mid(SMSPaymentParams_ItemConfig, ends + 1, ends2 - ends - 1)
                                        Param_value1 = SMSPaymentParams_ItemConfig.Remove(start - 1)
                                        If Param_value1.Length = 0 Then
                                            Param_value1 = Param_value2
                                            SearchFirstOnly = True
                                        End If
                                        SMSPaymentParams_ItemConfig = SMSPaymentParams_ItemConfig.Remove(0, start - 1 + Param_key.Length)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                RoubPars.Add(New MailParamsData(Param_value1, Param_key, MyParams.SmsPaymentRemovedChars(str_index), MyParams.SmsPaymentReplacedChars(str_index), Param_value2, SearchFirstOnly))
                                Continue Do
                            End If
                        End If
                        Exit Do
                    Loop
                    str_index += 1
                Next

                Dim Finded_User As User = Nothing
                Dim Finded_Sum As Single = 0
                Dim String_replace_count As Integer = 0
                Dim PAYSIZEFinded As Boolean = False
                ' Copy of the user list taken before matching. The tag lookups below search this
                ' copy, except #TEL#, which searches UsersArray directly and takes its result from
                ' there.
                Dim CopyUsersArr As New List(Of User) : CopyUsersArr.AddRange(UsersArray)
                Dim Add_sms_errou As Boolean
                ' At most two passes. The first scans the text line by line. If the user or the
                ' sum is still missing, every line break is turned into a space and the text is
                ' scanned again as a single line.
                While True
                    For Each S_Item In Split(SMS_Obj.Text, vbLf)
                        Try
                            S_Item = S_Item.Trim(vbCr)
                            Dim paramsListDesc As Integer = 0
                            For Each RoubPars_Item In RoubPars
                                Dim S_Item_upper As String = S_Item.ToUpper
                                ' A line matches when its upper-cased text contains the template's
                                ' LikeParams. The value is the text after the anchor, or the text
                                ' before it when AtFirstCharacterParam is set. It is then cut at
                                ' ParamNext when that is present. For example, "Paid 150,5 RUB"
                                ' with anchor "PAID " and ParamNext " RUB" gives "150,5".
                                If S_Item_upper Like RoubPars_Item.LikeParams.ToUpper & "*" Or S_Item_upper Like "*" & RoubPars_Item.LikeParams.ToUpper & "*" Then
                                    Dim result As String = ""
                                    Dim result_start As Integer = InStr(S_Item_upper, RoubPars_Item.LikeParams.ToUpper, CompareMethod.Binary)
                                    If result_start > 0 Then
                                        If Not RoubPars_Item.AtFirstCharacterParam Then
                                            result = Mid(S_Item, result_start + RoubPars_Item.LikeParams.Length)
                                        Else
                                            result = Mid(S_Item, 1, result_start - 1)
                                        End If
                                        If RoubPars_Item.ParamNext.Length > 0 Then
                                            Dim result_start2 As Integer = InStr(result.ToUpper, RoubPars_Item.ParamNext.ToUpper, CompareMethod.Binary)
                                            If result_start2 > 0 Then
                                                result = Mid(result, 1, result_start2 - 1)
                                            End If
                                        End If
                                    End If
                                    For Each RemovedChar In RoubPars_Item.EmailPaymentRemovedChars
                                        If RemovedChar.Length > 0 Then result = result.Replace(RemovedChar, "")
                                    Next
                                    For Each ReplaceChar In RoubPars_Item.EmailPaymentReplacedChars
                                        ' Only two-character entries are used: the first character
                                        ' is replaced by the second. Entries of any other length
                                        ' are ignored.
                                        If ReplaceChar.Length = 2 Then
                                            If ReplaceChar.Chars(0).ToString.Length > 0 Then result = result.Replace(ReplaceChar.Chars(0), ReplaceChar.Chars(1))
                                        End If
                                    Next
                                    Select Case RoubPars_Item.TagName
                                        Case "#USRLOGIN#"
                                            ' The first tag that finds a user wins. Every user tag
                                            ' is skipped once Finded_User is set, so template
                                            ' order and line order decide which identifier is
                                            ' used.
                                            If IsNothing(Finded_User) Then Finded_User = FindUSRindex2(result, Nothing, True) : If ParamsListValue.IndexOf("#USRLOGIN#") < 0 Then ParamsListValue.Add("#USRLOGIN# = " & EscapeString(result))
                                        Case "#CONTRACT#"
                                            If IsNothing(Finded_User) Then Finded_User = FindUSRIndexFromContract(result) : If ParamsListValue.IndexOf("#CONTRACT#") < 0 Then ParamsListValue.Add("#CONTRACT# = " & EscapeString(result))
                                        Case "#PAYSIZE#"
                                            ' The first value that parses as a number becomes the
                                            ' sum, rounded to 2 places away from zero. A value
                                            ' that fails to parse is ignored, so a later matching
                                            ' line can still supply the sum.
                                            If Not PAYSIZEFinded Then
                                                Try
                                                    If ParamsListValue.IndexOf("#PAYSIZE#") < 0 Then ParamsListValue.Add("#PAYSIZE# = " & EscapeString(result))
                                                    ' The configured decimal separator is replaced
                                                    ' first, so "150,5" can parse as 150.5.
                                                    Finded_Sum = Math.Round(CSng(result.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                                                    PAYSIZEFinded = True
                                                Catch : End Try
                                            End If
                                        Case "#COMMENT#"
                                            If IsNothing(Finded_User) Then
                                                If result.Length > 0 Then
                                                    ' Comment-based matching is a case-insensitive exact
                                                    ' match on the whole field, with the value
                                                    ' lower-cased before comparing. Users are searched
                                                    ' from the end, so the last matching user in the
                                                    ' list is picked.
                                                    result = result.ToLower
                                                    For paramsListDesc = CopyUsersArr.Count - 1 To 0 Step -1
                                                        If CopyUsersArr(paramsListDesc).PersonalInfo.Comments.ToLower = result Then
                                                            Finded_User = CopyUsersArr(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#COMMENT#") < 0 Then ParamsListValue.Add("#COMMENT# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#COMMENT2#"
                                            If IsNothing(Finded_User) Then
                                                If result.Length > 0 Then
                                                    result = result.ToLower
                                                    For paramsListDesc = CopyUsersArr.Count - 1 To 0 Step -1
                                                        If CopyUsersArr(paramsListDesc).PersonalInfo.Comments2.ToLower = result Then
                                                            Finded_User = CopyUsersArr(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#COMMENT2#") < 0 Then ParamsListValue.Add("#COMMENT2# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#COMMENT3#"
                                            If IsNothing(Finded_User) Then
                                                If result.Length > 0 Then
                                                    result = result.ToLower
                                                    For paramsListDesc = CopyUsersArr.Count - 1 To 0 Step -1
                                                        If CopyUsersArr(paramsListDesc).PersonalInfo.Comments3.ToLower = result Then
                                                            Finded_User = CopyUsersArr(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#COMMENT3#") < 0 Then ParamsListValue.Add("#COMMENT3# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#COMMENT4#"
                                            If IsNothing(Finded_User) Then
                                                If result.Length > 0 Then
                                                    result = result.ToLower
                                                    For paramsListDesc = CopyUsersArr.Count - 1 To 0 Step -1
                                                        If CopyUsersArr(paramsListDesc).PersonalInfo.Comments4.ToLower = result Then
                                                            Finded_User = CopyUsersArr(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#COMMENT4#") < 0 Then ParamsListValue.Add("#COMMENT4# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#FIO#"
                                            If IsNothing(Finded_User) Then
                                                If result.Length > 0 Then
                                                    result = result.ToLower
                                                    For paramsListDesc = CopyUsersArr.Count - 1 To 0 Step -1
                                                        If CopyUsersArr(paramsListDesc).PersonalInfo.FIO2.Trim.ToLower = result Then
                                                            Finded_User = CopyUsersArr(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#FIO#") < 0 Then ParamsListValue.Add("#FIO# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#MOBILETEL#"
                                            If IsNothing(Finded_User) Then
                                                ' Phone values of 4 characters or fewer are ignored.
                                                ' MobileTel is compared exactly, with no case or
                                                ' format handling.
                                                If result.Length > 4 Then
                                                    For paramsListDesc = CopyUsersArr.Count - 1 To 0 Step -1
                                                        If CopyUsersArr(paramsListDesc).PersonalInfo.MobileTel = result Then
                                                            Finded_User = CopyUsersArr(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#MOBILETEL#") < 0 Then ParamsListValue.Add("#MOBILETEL# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#TEL#"
                                            If IsNothing(Finded_User) Then
                                                If result.Length > 4 Then
                                                    For paramsListDesc = UsersArray.Count - 1 To 0 Step -1
                                                        If UsersArray(paramsListDesc).PersonalInfo.HomeTel = result Then
                                                            Finded_User = UsersArray(paramsListDesc)
                                                            If ParamsListValue.IndexOf("#TEL#") < 0 Then ParamsListValue.Add("#TEL# = " & EscapeString(result))
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case "#MAC#"
                                            If IsNothing(Finded_User) Then
                                                ' The returned index is used on CopyUsersArr, so it
                                                ' is taken to be a position in the user list order
                                                ' at the time of copying.
                                                Dim FindMACIndex As Integer = FindUSRindexFromMAC_old(result, Nothing)
                                                If FindMACIndex > -1 Then
                                                    Finded_User = CopyUsersArr(FindMACIndex)
                                                    If ParamsListValue.IndexOf("#MAC#") < 0 Then ParamsListValue.Add("#MAC# = " & EscapeString(result))
                                                End If
                                            End If
                                        Case "#IP#"
                                            If IsNothing(Finded_User) Then
                                                Try
                                                    Dim ip As Integer = 0
                                                    ' An IP that converts to 0 is treated as no match. A
                                                    ' conversion failure is swallowed and leaves the
                                                    ' user unset.
                                                    ip = ConvertIPtoINT(result)
                                                    If ip <> 0 Then Finded_User = FindUserFromIP2(ConvertIPtoINT(result), 0, Nothing, False, -1, Nothing, False)
                                                Catch ex As Exception
                                                End Try
                                                If Not IsNothing(Finded_User) Then
                                                    If ParamsListValue.IndexOf("#IP#") < 0 Then ParamsListValue.Add("#IP# = " & EscapeString(result))
                                                End If
                                            End If
                                    End Select

                                End If
                                paramsListDesc += 1
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next

                    Add_sms_errou = False
                    If (PAYSIZEFinded) And Not IsNothing(Finded_User) Then
                        Exit While
                    Else
                        If String_replace_count = 0 Then
                            String_replace_count = 1
                            ' The flag set here makes the message logged even if the second pass
                            ' also fails to match.
                            SMS_Obj.Text = SMS_Obj.Text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
                            Continue While
                        End If
                    End If
                    Exit While
                End While
                ' The copy is cleared and released once matching ends.
                If Not IsNothing(CopyUsersArr) Then
                    CopyUsersArr.Clear()
                    CopyUsersArr = Nothing
                End If

                ' Payment needs both a user and a sum. A sum of 0 still counts as found if it
                ' parsed.
                If Not IsNothing(Finded_User) AndAlso PAYSIZEFinded Then
                    ' Without NoProblemPayEngine, payments are counted per day in the shared
                    ' LastPayDay and TodayPayCount. The counter resets when the date changes. The
                    ' first three payments of a day are credited; from the fourth one on, the
                    ' payment is only logged and alerted.
                    If Not MyParams.Activation.NoProblemPayEngine Then
                        If (Today - LastPayDay.Date).TotalSeconds <> 0 Then
                            LastPayDay = Today
                            TodayPayCount = 0
                        End If
                        TodayPayCount += 1
                        If TodayPayCount > 3 Then
                            Dim RoundedSum As Single = Math.Round(Finded_Sum, 2, MidpointRounding.AwayFromZero)
                            WriteToLog("Online payment module not activated! Payment of " & RoundedSum & " " & MyParams.CurrencyName & " for client '" & Finded_User.Autorize.Client & "' can not be automatic processed!", False)
                            If Not IsNothing(SVCc) Then
                                ' The alert goes to every connected terminal whose cashier has
                                ' Administration or ChangeBallance permission and is linked to the
                                ' user's tariff or group. The command fields are joined with
                                ' Chr(1): the tag, the time, the client and the sum.
                                For i_ = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                                    Dim FindedCashier As Settings.CashierInfo = FindCashierIndexFromGUID(SVCc.ConnectedTerminals(i_).ParentCashierGUID)
                                    If Not IsNothing(FindedCashier) Then
                                        If FindedCashier.CheckPermission(CashierPermission.Administration) Or FindedCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                                            If FindedCashier.LinkedObjects.IndexOf(Finded_User.Billing.Tarif.GUID) >= 0 Or FindedCashier.LinkedObjects.IndexOf(Finded_User.Billing.Group.GUID) >= 0 Then
                                                Dim tmpCommand As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_PAY" & Chr(1) & DateToBinary(Now) & Chr(1) & Finded_User.Autorize.Client & Chr(1) & RoundedSum, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                                                If Not IsNothing(tmpCommand) Then
                                                    SVCc.ConnectedTerminals(i_).CMD_Stack.Add(tmpCommand)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            If MyParams.ServiceMode Then WriteToLog(Core_Base.Strings(824) & " " & Finded_User.Autorize.Client & " " & Math.Round(Finded_Sum, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName, False) : WriteToLog(Core_Base.Strings(1017), False)
                        Else

                            ' 17 and the flags are passed to AddCash as given. AddCashFlag
                            ' receives whatever AddCash sets in it, and ProcessSms does not read
                            ' it afterwards.
                            AddCash(Finded_User, Finded_Sum, False, False, MyParams.SMSPaymentComment, AddCashFlag, Nothing, False, 17, True)
                        End If
                    Else

                        AddCash(Finded_User, Finded_Sum, False, False, MyParams.SMSPaymentComment, AddCashFlag, Nothing, False, 17, True)
                    End If
                    ' Set after both branches, so a payment held back by the daily limit still
                    ' returns True, and ReadSMS may then delete it from the modem.
                    Add_sms_errou = True

                End If
                Dim ParamsList As String = ""
                ' Joined as "#TAG# = value" entries separated by "; ". Each value is escaped when
                ' its entry is built.
                If ParamsListValue.Count > 0 Then ParamsList = Join(ParamsListValue.ToArray, "; ")
                If ID = -1 Then
                    ' New messages are logged only when the payment path was taken or a second
                    ' pass was needed. A message that matched nothing on either pass still reaches
                    ' the log through the second-pass flag.
                    If Add_sms_errou Or String_replace_count = 1 Then
                        AddToSQLStack(String.Format("INSERT INTO `smspay_log` (`actiondate`, `sms_text`, `finded_tags`, `result`, `sender`) VALUES ({0}, '{1}', '{2}', {3}, '{4}')", DateToUNIXtime(SMS_Obj.SmsTime), EscapeString(FullSMS), ParamsList, Int(Not IsNothing(Finded_User) And PAYSIZEFinded), EscapeString(SMS_Obj.Sender)), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                    End If
                Else
                    SQLObj.ExecuteSQL(String.Format("UPDATE `smspay_log` SET `finded_tags` = '{0}', `result` = {1} WHERE `id` = {2}", ParamsList, Int(Not IsNothing(Finded_User) And PAYSIZEFinded), ID), False)
                End If
                Return Add_sms_errou
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Converts UCS-2 hex text, four hex digits per character, into a string using ConvertStr
        ''' for each character. For example "04100411" gives the characters of 1040 and 1041 shifted
        ''' down to 192 and 193. An error is logged, and the characters converted so far are
        ''' returned.
        ''' </summary>
        Public Function UCSToAnsi(ByVal AStr As String) As String
            Dim ResStr As New System.Text.StringBuilder
            Dim ChrCount As Integer
            Try
                ' CInt rounds the quotient, so a length that is not a multiple of 4 can give one
                ' more group than there are full groups. Mid then returns a shorter slice for the
                ' last one.
                ChrCount = CInt(AStr.Length / 4)
                For i As Integer = 0 To ChrCount - 1
                    ResStr.Append(ConvertStr(Mid(AStr, ((i * 4) + 1), 4)))
                Next i
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ResStr.ToString
        End Function

        ''' <summary>
        ''' Parses one four-digit hex group into a code point. The range 1040–1103 is moved down by
        ''' 848 to 192–255, and 1105 becomes 184. Chr then maps the value through the current ANSI
        ''' code page. For example "0430" = 1072 gives 224. A parse failure is logged and returns an
        ''' empty string.
        ''' </summary>
        Public Function ConvertStr(ByVal ACnvStr As String) As String
            Dim TmpInt As Integer
            Try
                TmpInt = Integer.Parse(ACnvStr, System.Globalization.NumberStyles.AllowHexSpecifier)
                If ((TmpInt >= 1040) And (TmpInt <= 1103)) Then                ' Пространство : от ПРОПИСНОЙ А до строчной Я'
                    TmpInt = TmpInt - 848
                ElseIf (TmpInt = 1105) Then                                    ' Буква ё'
                    TmpInt = 184
                End If
                Return Chr(TmpInt)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Turns pairs of hex digits into bytes, so "4F2A" gives {&amp;H4F, &amp;H2A}. Input of odd
        ''' length returns an empty array without parsing. A non-hex pair throws, is logged, and
        ''' also gives an empty array.
        ''' </summary>
        Public Function ConvertHexStringToByteArray(hexString As String) As Byte()
            Try
                If Not hexString.Length Mod 2 = 0 Then
                    If MODEM_LOG Then IO.File.AppendAllText("Modem_Dbg.txt", Now & " [dbg] Modem #20 _ ")
                    Return New Byte(-1) {}
                End If

                ' The length is already known to be even here, so the division is exact. For
                ' example 6 characters give upper bound 2, which is 3 bytes.
                Dim [returnBytes] As Byte() = New Byte(CInt(hexString.Length / 2 - 1)) {}
                For i As Integer = 0 To [returnBytes].Length - 1
                    Dim byteValue As String = hexString.Substring(i * 2, 2)
                    [returnBytes](i) = Byte.Parse(
                        byteValue,
                        NumberStyles.HexNumber,
                        CultureInfo.InvariantCulture
                    )
                Next i
                Return [returnBytes]
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return New Byte(-1) {}
        End Function

        ''' <summary>
        ''' Expands 7-bit packed bytes into one byte per septet. n packed bytes give n*8\7 outputs,
        ''' so 7 bytes give 8 characters. The first pass keeps each byte's low bits shifted up by
        ''' its position, and the second ORs in the high bits carried over from the previous byte. A
        ''' trailing zero byte is dropped, and an error returns an empty array.
        ''' </summary>
        Public Function UnpackBytes(packedBytes As Byte()) As Byte()
            Try
                Dim sevensSeptets As Byte() = New Byte((packedBytes.Length * 8 \ 7) - 1) {}
                '-Convert to sevens
                Dim bit As Integer = 0
                Dim sevenID As Integer = 0

                For Each b As Byte In packedBytes
                    ' After seven bytes, one output slot is left empty to hold the septet made
                    ' only of carried bits, and the bit position starts again at 0.
                    If bit = 7 Then
                        sevensSeptets(sevenID) = 0
                        bit = 0
                        sevenID += 1
                    End If

                    ' Shifting left by the bit position and masking with 127 keeps the low 7-bit
                    ' bits of this byte in place. For example, at bit 1 the byte &H85 gives (&H85
                    ' << 1) And 127 = &H0A.
                    sevensSeptets(sevenID) = CByte((CInt(Fix(b)) << bit) And 127)
                    bit += 1
                    sevenID += 1
                Next

                Dim shift As Integer = 0
                Dim unpackedBytes As Integer = 0
                Dim i As Integer = 1
                Dim unpackedText As Byte() = New Byte(sevensSeptets.Length - 1) {}
                If sevensSeptets.Length > 0 Then unpackedText(i - 1) = sevensSeptets(i - 1)
                For Each septet As Byte In packedBytes
                    If i = sevensSeptets.Length Then Continue For
                    ' Every seventh step fills the extra slot from the first pass without taking
                    ' carried bits, so the output index stays aligned with the packed input.
                    If shift = 7 Then
                        '-Dont loose a byte here
                        shift = 0
                        i += 1
                        unpackedText(i - 1) = sevensSeptets(i - 1)
                    End If

                    If i = sevensSeptets.Length Then Continue For
                    ' _decodeMask(shift) keeps the top shift+1 bits of the current packed byte.
                    ' They are shifted right by 7-shift to become the low bits of the next septet.
                    ' At shift 0, mask 128 takes bit 7 down to bit 0.
                    Dim b As Integer = CInt(Fix(packedBytes(unpackedBytes) And _decodeMask(shift)))
                    b = b >> 7 - shift
                    Dim c As Integer = CInt(Fix((b Or sevensSeptets(i))))
                    unpackedText(i) = CByte(c)
                    shift += 1
                    i += 1
                    unpackedBytes += 1
                Next

                ' A zero in the last position comes from unused filler bits at the end of the
                ' packing, so it is cut off.
                If unpackedText(unpackedText.Length - 1) = &H0S Then
                    Dim unpacketBytes_ As Byte() = New Byte(unpackedText.Length - 2) {}
                    Array.Copy(unpackedText, 0, unpacketBytes_, 0, unpacketBytes_.Length)
                    Return unpacketBytes_
                Else
                    Return unpackedText
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return New Byte(-1) {}
        End Function

        ''' <summary>
        ''' Swaps each pair of characters to read semi-octet digits in order, and removes one
        ''' trailing "F" filler. For example "9712F3" becomes "79213F" and then "79213". An odd last
        ''' character is never reached by the pair loop and is dropped.
        ''' </summary>
        Public Function GetCleanTel(Tel As String) As String
            Dim ST_ As String = ""
            Try
                For i_ = 0 To Tel.Length - 2
                    If i_ Mod 2 = 0 Then
                        ST_ &= Tel(i_ + 1) & Tel(i_)
                    End If
                Next
                If ST_.EndsWith("F") Then
                    ST_ = Mid(ST_, 1, ST_.Length - 1)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ST_
        End Function

        ''' <summary>
        ''' Masks for the low 1 to 7 bits of a byte.
        ''' </summary>
        Friend _encodeMask As [Byte]() = {1, 3, 7, 15, 31, 63, 127}
        ''' <summary>
        ''' Masks for the high 1 to 7 bits of a byte, indexed by the shift in UnpackBytes.
        ''' </summary>
        Friend _decodeMask As [Byte]() = {128, 192, 224, 240, 248, 252, 254}

    End Class
End Namespace
