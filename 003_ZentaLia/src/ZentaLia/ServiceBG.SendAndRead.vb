' Builds and sends framed commands to connected terminals, reads their incoming messages over TCP,
' and pushes the full set of settings to a client terminal after it connects or logs in. Send2
' frames a command one of two ways, depending on whether the terminal has completed its handshake.
' ReadPHPanswer reads one length-prefixed, encrypted message, while Read collects text chunk by
' chunk until GetStringFromBytes reports the end. SendInit calls the individual Send* helpers in a
' fixed order; most of them skip API_Engine connections and some also require an administrator
' cashier. Every failure path in the three I/O methods closes the TcpClient and sets it to
' Nothing.
Imports System.IO
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Namespace ZentaLia
Partial Class ServiceBG

#Region "PHP Send"

    ''' <summary>
    ''' Returns True only when the whole frame was written. If the client is not connected, or
    ''' building the frame throws (for example because Tclient is Nothing), it returns False without
    ''' touching the connection.
    ''' </summary>
    Friend Function Send2(ConnectedAgent As Settings.ConnectedTerminalInfo, ByVal Cmd As String, Optional Params As String() = Nothing, Optional SendEndChar As Boolean = True) As Boolean
        ' A missing Params array is treated as empty, so Params.Length can be tested below without
        ' a null check.
        If IsNothing(Params) Then Params = New String() {}
        Dim NS As NetworkStream = Nothing
        Dim btMsg As Byte() = New Byte() {}
        Try
            If ConnectedAgent.Tclient.Connected Then
                NS = ConnectedAgent.Tclient.GetStream()
                If ConnectedAgent.HandShake Then
                    ' After the handshake the payload is Cmd plus Chr(1)-joined params; Cmd "PING"
                    ' with {"a","b"} becomes "PING" Chr(1) "a" Chr(1) "b". That payload is
                    ' encrypted with PKCS7 padding and encoded, and the frame then ends with
                    ' Chr(0), or with Chr(1) when SendEndChar is False.
                    btMsg = GetByteMessage(GenerateBASE64_2byte(ConnectedAgent.Crp.EncryptBinary4(Cmd & If(Params.Length > 0, Chr(1) & Join(Params, Chr(1)), ""), PaddingMode.PKCS7)) & If(SendEndChar, Chr(0), Chr(1)), True)
                Else
                    ' Before the handshake the text goes in plain form, with StartParams between
                    ' Cmd and the params, and always ends with Chr(0), so SendEndChar has no
                    ' effect here.
                    btMsg = GetByteMessage(Cmd & If(Params.Length > 0, StartParams & Join(Params, Chr(1)), "") & Chr(0), True)
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
        Try
            If Not IsNothing(NS) Then
                ' SomeDelay runs before every write, so each successful send pays that pause.
                SomeDelay()
                NS.Write(btMsg, 0, btMsg.Length)
                NS.Flush()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' A failed write tears down the stream and the client and nulls Tclient. Later calls
            ' then fail early: Send2 returns False and Read returns "" at its Nothing check.
            Try
                ConnectedAgent.Tclient.GetStream.Close()
                ConnectedAgent.Tclient.GetStream.Dispose()
            Catch ex2 As Exception
            End Try
            Try
                ConnectedAgent.Tclient.Close()
                ConnectedAgent.Tclient.Dispose()
                ConnectedAgent.Tclient = Nothing
            Catch ex3 As Exception
            End Try
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Входящо съобщение от PHP терминал.
    ''' </summary>
    Public Function ReadPHPanswer(ConnectedPHPTerminal As Settings.ConnectedPHPTerminalInfo) As String
        ' Returns "" when no data is waiting, and also after any error, in which case the terminal
        ' has already been disconnected and removed from ConnectedPHPTerminals.
        Dim NS As NetworkStream = Nothing
        Dim Msg As String = ""
        Try
            NS = ConnectedPHPTerminal.Tclient.GetStream()
            ' The check makes the read non-blocking on an idle connection; the length prefix and
            ' the body are then read with blocking calls.
            If NS.DataAvailable And NS.CanRead Then
                Dim br As New BinaryReader(NS)
                ' BinaryReader reads the 4-byte prefix little-endian, so bytes 10 00 00 00
                ' announce a 16-byte body.
                Dim Len = br.ReadUInt32()
                ' Caps the allocation at 100,000,000 bytes, so a corrupt prefix cannot request a
                ' huge buffer.
                If Len > 100000000 Then Throw New InvalidDataException("Message length out of range.")
                Dim btReceived(Len - 1) As Byte
                btReceived = br.ReadBytes(CInt(Len))
                ' ReadBytes returns fewer bytes than requested only when the stream ends early,
                ' and that case is turned into an error so the connection is dropped.
                If btReceived.Length < Len Then Throw New EndOfStreamException()
                ' Decryption uses PaddingMode.None; the TrimZeros call that follows runs on the
                ' decrypted bytes before they are decoded with Enc.
                btReceived = CrpPHP.DecryptBinary2(btReceived, PaddingMode.None)
                TrimZeros(btReceived)
                Msg = Enc.GetString(btReceived)
            End If
        Catch ex As Exception
            Try
                ConnectedPHPTerminal.Tclient.GetStream.Close()
                ConnectedPHPTerminal.Tclient.GetStream.Dispose()
            Catch
            End Try
            Try
                ConnectedPHPTerminal.Tclient.Close()
                ConnectedPHPTerminal.Tclient.Dispose()
                ConnectedPHPTerminal.Tclient = Nothing
            Catch
            End Try
            Try
                ' Removing the entry keeps a dead PHP terminal from being polled again.
                ConnectedPHPTerminals.Remove(ConnectedPHPTerminal)
            Catch
            End Try
        End Try
        Return Msg
    End Function

#End Region

    ''' <summary>
    ''' Входящо съобщение от клиентски терминал.
    ''' </summary>
    Public Function Read(ConnectedTerminal As Settings.ConnectedTerminalInfo) As String
        ' Returns "" when Tclient is Nothing, when no data is waiting, or after an error has
        ' closed the connection.
        Dim NS As NetworkStream = Nothing
        Dim sm As String = ""
        Try
            If IsNothing(ConnectedTerminal.Tclient) Then Return ""
            NS = ConnectedTerminal.Tclient.GetStream()
            If NS.DataAvailable And NS.CanRead Then
                Dim btRec(8192) As Byte
                NS.Flush()
                ' The buffer has 8193 slots, but at most 8192 bytes are requested.
                Dim i = NS.Read(btRec, 0, btRec.Length - 1)
                ' Trims the buffer to the bytes actually received; a count of 0 leaves an empty
                ' array.
                ReDim Preserve btRec(i - 1)
                Dim Aborted As Boolean = False
                Dim ResultBuilder As New StringBuilder
                ResultBuilder.Append(GetStringFromBytes(btRec, Aborted))
                ' Until the handshake, only this first chunk is read. If the text before the first
                ' Chr(0) is over 175 characters, the socket is closed, but the received text is
                ' still returned through exit0.
                If Not ConnectedTerminal.HandShake Then
                    Dim incmd = Split(ResultBuilder.ToString, Chr(0))(0)
                    If incmd.Length > 175 Then
                        WriteToLog("MikroREMOTE [dbg] Droped long hello!", False)
                        ConnectedTerminal.Tclient.GetStream.Close()
                        ConnectedTerminal.Tclient.Close()
                        GoTo exit0
                    End If
                End If
                ' After the handshake, reading continues until GetStringFromBytes sets Aborted;
                ' each NS.Read blocks until at least one byte arrives.
                While Not Aborted And ConnectedTerminal.HandShake
                    btRec = New Byte(35000) {}
                    NS.Flush()
                    Dim l2 = NS.Read(btRec, 0, btRec.Length - 1)
                    ' Zero bytes from Read means the peer closed the connection, and the resulting
                    ' exception takes the cleanup path below.
                    If l2 = 0 Then Throw New EndOfStreamException()
                    ReDim Preserve btRec(l2 - 1)
                    i += l2
                    ResultBuilder.Append(GetStringFromBytes(btRec, Aborted))
                    ' i holds the running byte total, and the loop stops once it passes
                    ' 100,000,000 even if Aborted was never set.
                    If Aborted Or i > 100000000 Then Exit While
                    Thread.Sleep(1)
                End While
exit0:
                sm = ResultBuilder.ToString
                ResultBuilder.Clear()
                ResultBuilder = Nothing
            End If
        Catch ex As Exception
            Try
                ConnectedTerminal.Tclient.GetStream.Close()
                ConnectedTerminal.Tclient.GetStream.Dispose()
            Catch
            End Try
            Try
                ConnectedTerminal.Tclient.Close()
                ConnectedTerminal.Tclient.Dispose()
                ConnectedTerminal.Tclient = Nothing
            Catch
            End Try
        End Try
        Return sm
    End Function

    ''' <summary>
    ''' Изпраща настройки и разрешения на клиент.
    ''' </summary>
    Public Sub SendInit(ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional WithGoodLogin As Boolean = False, Optional CIND As Settings.CashierInfo = Nothing)
        ' Any exception stops the remaining steps and is only logged, so the terminal may receive
        ' only part of the settings.
        Try
            SendPermissions(ConnectedTerminal)
            SendParams(ConnectedTerminal)
            ' GOOD_LOGIN goes out after permissions and params but before fields, and GoodLogin is
            ' set regardless of whether the send succeeded.
            If WithGoodLogin Then
                [Send](ConnectedTerminal, "GOOD_LOGIN", Nothing, False)
                ConnectedTerminal.GoodLogin = True
            End If
            SendFields(ConnectedTerminal)
            SendMoneyAccounts(ConnectedTerminal)
            ' API_Engine connections receive only permissions, params, the optional GOOD_LOGIN,
            ' fields and money accounts.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then GoTo exit0
            SendStocksTypes(ConnectedTerminal)
            [Send](ConnectedTerminal, "REFRESH_TEMPLATES", New String() {GetFilesStr(MyParams.Templates)}, False)
            Send_WEB_Templates(ConnectedTerminal)
            SendShortcuts(ConnectedTerminal)
            SendPlugins(ConnectedTerminal)
            SendTelnet(ConnectedTerminal, Nothing, "")
            SendTriggers(ConnectedTerminal, Nothing, "")
            SendPools(ConnectedTerminal, New String() {}, "")
            GetMikrotiks(ConnectedTerminal, New String() {}, "")
            SendDBParams(ConnectedTerminal)
            GetTarifs(ConnectedTerminal, New String() {})
            GetGroups(ConnectedTerminal, New String() {})
            GetServices(ConnectedTerminal, "")
            SendTurbos(ConnectedTerminal, "")
            SendReserv(ConnectedTerminal, "")
            SendDelayedFee(ConnectedTerminal, "")
            GetScripts(ConnectedTerminal, New String() {}, "")
            SendCashiers(ConnectedTerminal, New String() {})
            GetLans2(ConnectedTerminal, Nothing)
            GetDeny(ConnectedTerminal)
            SendStatuses(ConnectedTerminal)
            SendDiscounts(ConnectedTerminal)
            SendBonuses(ConnectedTerminal)
            SendMasters(ConnectedTerminal)
            SendNetActivityMasters(ConnectedTerminal)
            SendSMSParams(ConnectedTerminal)
            SendCreateUsersParams(ConnectedTerminal)
            SendAgentParams(ConnectedTerminal)
            SendRenameParams(ConnectedTerminal)
            SendRecentlyUsers(ConnectedTerminal)
            Service_GET_CLIENTS_EXTRA_PARAMS(ConnectedTerminal, SVCc, New String() {"", ""}, CIND, True)
            ' SendParams is sent a second time, after all the other lists.
            SendParams(ConnectedTerminal)
            If Not IsNothing(CIND) Then
                ' Walks the list from the end toward the start; only messages whose Loaded flag is
                ' set are considered.
                For i = DirectMessages.Count - 1 To 0 Step -1
                    Dim DMSG = DirectMessages(i)
                    If DMSG.Loaded Then
                        With DMSG
                            ' The cashier's GUID is recorded before the admin check, so an
                            ' admin-only message is marked as handled for a non-admin cashier and
                            ' never offered to that cashier again.
                            If .ShownFor.IndexOf(CIND.GUID) < 0 Then
                                .ShownFor.Add(CIND.GUID)
                                ' A message goes out when it is not admin-only, or when it is
                                ' admin-only and the cashier has Administration permission.
                                If (.OnlyForAdmins And CIND.CheckPermission(CashierPermission.Administration)) Or Not .OnlyForAdmins Then
                                    Send(ConnectedTerminal, "DIRECT_MESSAGE", New String() {.ID, .Title, .Message, .OK_URL, .Cancel_URL, Int(.AddPersonalID), .OK_Text, .Cancel_Text}, False)
                                End If
                            End If
                        End With
                    End If
                Next
            End If
exit0:
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Public Sub SendAgentParams(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            ' Sent only to non-API connections whose ParentCashier exists and has Administration
            ' permission; otherwise the method returns without sending anything.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim cInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(cInfo) Then
                If Not cInfo.CheckPermission(CashierPermission.Administration) Then Exit Sub
            Else
                Exit Sub
            End If
            With MyParams
                ' Seven flags are converted with Int and sent in a fixed order.
                [Send](ConnectedTerminal, "SET_AGENT_PARAMS", New String() {Int(.AgentNoChangeIP), Int(.UseAgent), Int(.BlockWithoutAgent), Int(.AgentDateBallance), Int(.BlockedAgentCanConnectPPP), Int(.AgentWithoutCrendentials), Int(.AgentCreatePPP)}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub SendRenameParams(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim cInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(cInfo) Then
                If Not cInfo.CheckPermission(CashierPermission.Administration) Then Exit Sub
            Else
                Exit Sub
            End If
            With MyParams
                Dim sb As New System.Text.StringBuilder
                ' Iterates RenameData from last to first, so entries A→B then C→D produce
                ' "C||D||A||B||", with a trailing separator.
                For i = MyParams.RenameData.Count - 1 To 0 Step -1
                    sb.Append(MyParams.RenameData(i).ObjName & "||" & MyParams.RenameData(i).NewName & "||")
                Next
                ' The payload is appended to the command string after Chr(1) rather than passed as
                ' Params, so Send receives no parameter array.
                [Send](ConnectedTerminal, "SET_RENAME_PARAMS" & Chr(1) & sb.ToString, Nothing, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub Send_WEB_Templates(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim cInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(cInfo) Then
                If Not cInfo.CheckPermission(CashierPermission.Administration) Then Exit Sub
            Else
                Exit Sub
            End If
            With MyParams
                Dim sb As New System.Text.StringBuilder
                ' Each template adds "id~file;", so templates 3/a.htm and 7/b.htm give
                ' "3~a.htm;7~b.htm;"; an empty list sends an empty string.
                For i = 0 To MyParams.WEB_Templates.Count - 1
                    Dim wt = MyParams.WEB_Templates(i)
                    sb.Append(wt.DB_ID & "~" & wt.FileName & ";")
                Next
                [Send](ConnectedTerminal, "SET_WEB_TEMPLATES", New String() {sb.ToString}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub SendCreateUsersParams(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim cInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(cInfo) Then
                If Not cInfo.CheckPermission(CashierPermission.Administration) Then Exit Sub
            Else
                Exit Sub
            End If
            With MyParams
                ' CharsToLogin is joined with no separator, so each element becomes part of one
                ' character string.
                [Send](ConnectedTerminal, "SET_CREATE_USERS_PARAMS", New String() {Int(.BillParams.GenCrendals), Int(.BillParams.GenCrendalsIP), Join(.CharsToLogin, ""), .LoginLenght, .PassLenght, Int(.RandomLogin), Int(.LoginEqContract), Int(.UniqueAndArchive), Int(.ClientContractLen), Int(.LoginWithPrefix)}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the admin-gated senders, this one only skips API_Engine connections and has no
    ''' cashier check.
    ''' </summary>
    Public Sub SendSMSParams(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            With MyParams
                ' The 30 values are positional, with an empty string at position 24; adding or
                ' removing an element shifts every later position.
                [Send](ConnectedTerminal, "SMS_PARAMS", New String() {Int(.SMSInformer.UseSMSInformer), Int(.SMSInformer.UseDateAlarmCheck), Int(.SMSInformer.UseMoneyAlarmCheck), Int(.SMSInformer.UseSMSInformerWithAddCash), .SMSInformer.SMSSenderName, .SMSInformer.SMSSendPeriod, .SMSInformer.SMSSendPeriod2, ArrToStr(.SMSInformer.SMSInformerTextCash), ArrToStr(.SMSInformer.SMSInformerAddCashText), Int(.SMSInformer.UseDelayedFeeSMS), Int(.SMSInformer.UseDelayedFeeEndSMS), ArrToStr(.SMSInformer.DelayedFeeSMSText), ArrToStr(.SMSInformer.DelayedFeeEndSMSText), .SMSInformer.SendStartHour, .SMSInformer.SendStopHour, .SMSInformer.MinBal, .SMSInformer.MinBal2, Int(.SMSInformer.SendInSleepTime), Int(.SMSInformer.NoSMSifAgent), Int(.UseEmail), Int(.SMS_ToArchive), Int(.AutoSMSservice), Int(.AllSMSTranslit), "", Int(.SMSInformer.DelayedFeeEndSMSifNoMoney), Int(.AutoEmailService), ArrToStr(.SMSInformer.Signature), .SMS_Tel_RemovePrefix, .SMS_Tel_AddPrefix, .SMS_Send_Interval}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub SendMasters(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim sb As New StringBuilder
            ' An empty TicketsMasters list still sends the wrapper
            ' "<TicketMasters></TicketMasters>".
            sb.Append("<TicketMasters>")
            For Each m In MyParams.TicketsMasters
                sb.Append(SLC3.GetTicketMasterXMLstring(m))
            Next
            sb.Append("</TicketMasters>")
            Send(ConnectedTerminal, "MASTERS_LIST", New String() {sb.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub SendNetActivityMasters(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim sb As New StringBuilder
            sb.Append("<NetActivityMasters>")
            For Each m In MyParams.NetActivityMasters
                ' Each entry is serialized by SLC3.GetNetActivityMasterXMLstring and concatenated
                ' inside the single wrapper element.
                sb.Append(SLC3.GetNetActivityMasterXMLstring(m))
            Next
            sb.Append("</NetActivityMasters>")
            Send(ConnectedTerminal, "NET_ACTIVITY_MASTERS_LIST", New String() {sb.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Has no API_Engine check, so a direct call also reaches API connections; within SendInit it
    ''' runs only for non-API connections.
    ''' </summary>
    Public Sub SendShortcuts(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim sb As New System.Text.StringBuilder
            sb.Append("<Shortcuts>")
            For i = 0 To MyParams.Shortcuts.Count - 1
                sb.Append(SLC3.GetShortcutXMLstring(MyParams.Shortcuts(i)))
            Next
            sb.Append("</Shortcuts>")
            [Send](ConnectedTerminal, "SHORTCUTS_LIST", New String() {sb.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub SendStocksTypes(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            ' Sends the command with an empty parameter array.
            [Send](ConnectedTerminal, "REFRESH_STOCK_TYPES", New String() {}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Has no API_Engine check, and SendInit calls it before the API_Engine exit, so API
    ''' connections receive the fields list too.
    ''' </summary>
    Public Sub SendFields(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim sb As New System.Text.StringBuilder
            sb.Append("<Fields>")
            For i = 0 To MyParams.FieldsList.Count - 1
                sb.Append(SLC3.GetFieldXMLstring(MyParams.FieldsList(i)))
            Next
            sb.Append("</Fields>")
            [Send](ConnectedTerminal, "FIELDS_LIST", New String() {sb.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub SendStatuses(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            ' API_Engine connections are skipped; any other terminal gets the full statuses list,
            ' with no permission check.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim sb As New System.Text.StringBuilder
            sb.Append("<Statuses>")
            For i = 0 To MyParams.UsersStatuses.Count - 1
                sb.Append(SLC3.GetStatusXMLstring(MyParams.UsersStatuses(i)))
            Next
            sb.Append("</Statuses>")
            [Send](ConnectedTerminal, "STATUSES_LIST", New String() {sb.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class


End Namespace
