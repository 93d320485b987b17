' Handles terminal WAITER commands that test remote logins and fetch TV package and channel lists
' from external services. Each method reads its arguments from the MyCommand array and echoes
' index 1 back as the request identifier. Replies go to the same ConnectedTerminal through
' WBG.Send as a "WAITER" frame whose fields are separated by ChrW(1). The channel methods send
' "WAITER_BAD" with the identifier when they fail, and the connection tests report a numeric
' status code. The channel methods flatten JSON, parsed by Newtonsoft.Json, into "||"-separated
' lists, and errors are logged through ErrorToLog.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Tests a remote login over Telnet or SSH and replies with status 1 on success or 0 otherwise,
    ''' plus any error text. MyCommand(2) is the host, (3) the port, (4) and (5) the user and
    ''' password. MyCommand(6) both selects the protocol and is passed to the Telnet connection. If
    ''' the port is not numeric or the host is empty, no connection is tried and status 0 with an
    ''' empty message is sent.
    ''' </summary>
    Friend Sub Waiter_TELNET_TEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            Dim status As Integer = 0
            Dim r_message As String = ""

            If IsNumeric(MyCommand(3)) And MyCommand(2).Length > 0 Then
                ' VB converts MyCommand(6) to Boolean by its string rules. A numeric string such
                ' as "5" is True and selects Telnet, and "0" is False and selects SSH. Text that
                ' is neither a number nor True/False throws, and the outer Catch only logs it, so
                ' no reply is sent.
                If MyCommand(6) Then
                    Dim st As Date = Now
                    Dim TelConn As New TelnetConnections(MyCommand(2), CInt(MyCommand(3)), CInt(MyCommand(6)))

                    ' Success is judged by ErrMessage staying empty after Login, and that same
                    ' text becomes the reply message.
                    TelConn.Login(MyCommand(4), MyCommand(5), 100)

                    Dim el_time1 As Single = (Now - st).TotalSeconds

                    r_message = TelConn.ErrMessage

                    If TelConn.ErrMessage.Length = 0 Then
                        status = 1
                    End If
                Else
                    'SSH
                    Try
                        ' Only a Connect that leaves IsConnected True gives status 1. Any
                        ' connection or authentication exception is logged and its message becomes
                        ' the reply text. The Using block disposes the client once the check ends.
                        Using client As New Renci.SshNet.SshClient(MyCommand(2), CInt(MyCommand(3)), MyCommand(4), MyCommand(5))
                            client.Connect()
                            If client.IsConnected Then
                                status = 1
                            End If
                        End Using
                    Catch ex As Exception
                        ErrorToLog(ex)
                        r_message = ex.Message
                    End Try

                End If
            End If

            Dim sb_Result As New System.Text.StringBuilder
            AddArgsToString(sb_Result, MyCommand(1), status, r_message)
            ' TrimEnd strips trailing ChrW(1) characters from the built arguments, so the frame
            ' ends at its last field.
            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) + sb_Result.ToString.TrimEnd(ChrW(1)), False)
            sb_Result.Length = 0
            sb_Result = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tests a login through MT_Conn and replies with a status code and ErrText. Status 0 means no
    ''' connection, invalid input, or a refused login with an unrecognised ErrText. Status 1 means
    ''' the login was accepted but ErrText is set, and 2 means bad credentials. Status 3 means the
    ''' login was accepted with no error text, 4 a refused login with ErrText under three
    ''' characters, and 5 that BadPriv is set. The argument layout matches Waiter_TELNET_TEST,
    ''' except that MyCommand(6) is not read.
    ''' </summary>
    Friend Sub Waiter_MIKROTIK_TEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            Dim status As Integer = 0
            Dim MT_Conn As New MikroTik(0)
            MT_Conn.OnlyTestConnect = True

            If IsNumeric(MyCommand(3)) And MyCommand(2).Length > 0 Then
                ' Only the part of MyCommand(2) before the first ';' is used as the host, so "a;b"
                ' connects to "a". A value without ';' is used whole.
                MT_Conn.ConnectToMikroTik(MyCommand(2).Split(";"c)(0), CInt(MyCommand(3)))
                If MT_Conn.Connected Then
                    ' The bad-login and BadPriv checks after this If run whatever Login returned,
                    ' so they override the status set here. For example, Login returns False with
                    ' ErrText "cannot log in" (13 characters): that skips status 4, leaves 0, and
                    ' the check then sets 2.
                    If Not MT_Conn.Login(MyCommand(4), MyCommand(5), False, False) Then
                        If MT_Conn.ErrText.Length < 3 Then
                            'Timeout or host not response
                            status = 4
                        End If
                    Else
                        ' Login returned True. An empty ErrText counts as a full success (3), and
                        ' any leftover text gives 1.
                        If MT_Conn.ErrText.Length = 0 Then
                            status = 3
                            Try

                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                            MT_Conn.Close()
                        Else
                            status = 1
                        End If
                    End If
                    'Bad login
                    If MT_Conn.ErrText = "cannot log in" Or MT_Conn.ErrText = "invalid user name or password (6)" Then
                        status = 2
                    ElseIf MT_Conn.BadPriv Then
                        status = 5
                    End If
                Else
                    'no response
                    status = 0
                End If
            End If

            Dim sb_Result As New System.Text.StringBuilder
            AddArgsToString(sb_Result, MyCommand(1), status, MT_Conn.ErrText)
            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) + sb_Result.ToString.TrimEnd(ChrW(1)), False)
            sb_Result.Length = 0
            sb_Result = Nothing
            MT_Conn = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , False)
        End Try
    End Sub
    Friend Sub Waiter_GET_PROSTO_BUNDLES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Dim res As String = ""
        ' surl is declared outside the Try so the Catch can report which URL was being requested.
        Dim surl As String = ""

        Try
            Dim Login As String = MyCommand(2)
            Dim Password As String = MyCommand(3)
            Dim parser_result As String = ""
            Dim ADD_HEADERS = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}

            surl = "https://api.prosto.tv/v1/search/bundles"

            res = POSTWebRequest(surl, "", ADD_HEADERS, Core_Base.WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
            ' A response that is not a JSON object, or one without a "bundles" key, throws here or
            ' in the loop and ends in the WAITER_BAD path.
            Dim c_data As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(res)
            'GET
            Dim sb_Result As New System.Text.StringBuilder
            ' The name field is name_uk when GetCurrLanguage returns "ua" and name_ru for any
            ' other value.
            Dim name_key As String = If(GetCurrLanguage() = "ua", "name_uk", "name_ru")
            For Each bundle In c_data("bundles")
                ' Each bundle is written as service_id||name followed by "/\". Two bundles give
                ' "1||A/\2||B/\", and the last separator is kept.
                sb_Result.Append(bundle("service_id") & "||" & bundle(name_key) & "/\")
            Next

            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb_Result.ToString, True)
            sb_Result.Clear()
            sb_Result = Nothing
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message, True)
            ErrorToLog(ex)
            SendToActionHub("prosto_tv", "GET_PROSTO_BUNDLES", "URL: " & surl & NewLineConst & "Ret: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the given login and password through GetProstoTVtoken. It replies "OK" when that
    ''' returns True, and otherwise sends WAITER_BAD with parser_result as the reason. No channel
    ''' data is sent.
    ''' </summary>
    Friend Sub Waiter_GET_PROSTO_CNANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            Dim Login As String = MyCommand(2)
            Dim Password As String = MyCommand(3)
            Dim parser_result As String = ""

            If GetProstoTVtoken({Login, Password}, True, parser_result) Then
                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & "OK", True)
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & parser_result, True)
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message, True)
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches packets with their channels, using the lowercased MyCommand(2) as the token. The
    ''' reply carries the text that ProcessTV24hChannels writes for each distinct packet id.
    ''' </summary>
    Friend Sub Waiter_GET_TV24H_CNANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            Dim TV24H = New MyWebClient
            Dim Login As String = MyCommand(2).ToLower

            TV24H.Encoding = New System.Text.UTF8Encoding

            Try
                ' Enables TLS 1.0, 1.1 and 1.2 for the whole process through ServicePointManager.
                ' A failure to set them is ignored, and the request goes ahead with the current
                ' settings.
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
            Catch ex As Exception

            End Try

            Dim res As String = ""

            ' The response is wrapped as the value of a "result" key, so a top-level JSON array
            ' still deserializes into a Dictionary.
            res = "{""result"": " & TV24H.DownloadMyString("https://api.24h.tv/v2/packets?includes=availables,includes,channels&token=" & Login & "&format=json", 10000) & "}"

            Dim c_data As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(res)
            Dim c_data_ch = c_data.Item("result")

            If c_data_ch.ToString.Length > 0 Then
                Dim sb_result As New System.Text.StringBuilder
                Dim bouquets As New List(Of Long)

                For Each group_bouquet In c_data_ch
                    Dim ch_id As Long = group_bouquet("id")

                    ' bouquets holds every id already emitted, across top-level packets and their
                    ' "available" entries, so each id is processed once. If packet 5 lists 7 as
                    ' available and 7 also appears later at top level, the later one is skipped.
                    ' IndexOf is a linear scan, so the cost grows with the square of the packet
                    ' count.
                    If bouquets.IndexOf(ch_id) < 0 Then
                        bouquets.Add(ch_id)
                        ProcessTV24hChannels(group_bouquet, sb_result)

                        'Доступные после выполнения условий (если невыполненны, то недоступные)
                        For Each group_bouquet_a In group_bouquet("available")
                            ch_id = group_bouquet_a("id")

                            If bouquets.IndexOf(ch_id) < 0 Then
                                bouquets.Add(ch_id)
                                ProcessTV24hChannels(group_bouquet_a, sb_result)
                            End If
                        Next
                    End If
                Next

                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb_result.ToString, True)
                sb_result.Length = 0
                sb_result = Nothing
            Else
                ' Sent without an error text when the string form of the result value is empty.
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1), True)
            End If
            TV24H.Dispose()
            TV24H = Nothing
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message, True)
            ErrorToLog(ex, , False)
        End Try
    End Sub
    ''' <summary>
    ''' Lists base tariffs and then bundles. For each distinct tariff_id it sends one field with the
    ''' tariff name and one with its channels as "name|| ||" pairs; channels A and B give "A|| ||B||
    ''' ||".
    ''' </summary>
    Friend Sub Waiter_GET_OMEGA_CNANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Dim surl As String = ""
        Dim res As String = ""

        Try
            Dim OmegaTVtime As String = CStr(DateToUNIXtime(Now))
            'GET ACTIVE TARIFFS----------------------------------------------------

            surl = MyParams.OmegaTV_API_URL & "/tariff/base/list"

            ' Both requests carry the same headers: API_ID from the public key, API_TIME as the
            ' Unix time taken once above, and API_HASH from GenerateSHA256String over
            ' BuildOmegaTVMessage with the private key.
            res = POSTWebRequest(surl, "", {"API_ID", MyParams.OmegaTV_PublicKey, "API_TIME", OmegaTVtime, "API_HASH", GenerateSHA256String(BuildOmegaTVMessage(OmegaTVtime), MyParams.OmegaTV_PrivateKey)}, Core_Base.WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
            Dim c_data As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(res)
            Dim sb_Result As New System.Text.StringBuilder
            Dim ch_sell_id_List As New List(Of Integer)
            Dim c_data_ch = c_data.Item("result")

            For Each tariff In c_data_ch
                Dim TariffName As String = tariff("tariff_name")
                Dim TariffID As String = tariff("tariff_id")

                ' ch_sell_id_List holds Integers, so the string tariff_id is converted for IndexOf
                ' and Add, and a non-numeric id throws. The same list is reused for bundles, so a
                ' tariff already listed as a base tariff is not repeated.
                If ch_sell_id_List.IndexOf(TariffID) < 0 Then
                    ch_sell_id_List.Add(TariffID)
                    AddArgsToString(sb_Result, TariffName)
                    Dim TariffChannels As New System.Text.StringBuilder
                    For Each ch In tariff("hls_channels")
                        Dim ch_id As String = ch("id")
                        Dim ch_name As String = ch("name")
                        ' The second slot of each pair is a single space, so the terminal receives
                        ' an empty description for every channel.
                        Dim ch_txt As String = " "

                        TariffChannels.Append(ch_name & "||" & ch_txt & "||")
                    Next
                    AddArgsToString(sb_Result, TariffChannels.ToString)
                    TariffChannels.Length = 0
                    TariffChannels = Nothing
                End If
            Next

            'BUNDLE -----------------------------------------
            surl = MyParams.OmegaTV_API_URL & "/tariff/bundle/list"

            res = POSTWebRequest(surl, "", {"API_ID", MyParams.OmegaTV_PublicKey, "API_TIME", OmegaTVtime, "API_HASH", GenerateSHA256String(BuildOmegaTVMessage(OmegaTVtime), MyParams.OmegaTV_PrivateKey)}, Core_Base.WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            c_data = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(res)
            c_data_ch = c_data.Item("result")

            ' Bundle parsing has its own Try. If it fails, the error is only logged, and the reply
            ' still carries the base tariffs plus any bundles added before the failure. A failed
            ' request or unreadable bundle response throws before this block and leads to
            ' WAITER_BAD instead.
            Try
                For Each tariff In c_data_ch
                    Dim TariffName As String = tariff("tariff_name")
                    Dim TariffID As String = tariff("tariff_id")

                    If ch_sell_id_List.IndexOf(TariffID) < 0 Then
                        ch_sell_id_List.Add(TariffID)
                        AddArgsToString(sb_Result, TariffName)
                        Dim TariffChannels As New System.Text.StringBuilder
                        For Each ch In tariff("hls_channels")
                            Dim ch_id As String = ch("id")
                            Dim ch_name As String = ch("name")
                            Dim ch_txt As String = " "

                            TariffChannels.Append(ch_name & "||" & ch_txt & "||")
                        Next
                        AddArgsToString(sb_Result, TariffChannels.ToString)
                        TariffChannels.Length = 0
                        TariffChannels = Nothing
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, , False)
            End Try

            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb_Result.ToString, True)
            sb_Result.Length = 0
            sb_Result = Nothing
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message, True)
            ErrorToLog(ex)
            SendToActionHub("omegatv", "GET_OMEGA_CNANNELS", "URL: " & surl & NewLineConst & "Ret: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists subscriptions from the service host built from MyCommand(2). For each subscription
    ''' with an id and a channels list, the reply holds a title field and a channels field of
    ''' "name|| ||" pairs. Channels that carry a "regions" list are kept only when one of those
    ''' regions equals MyCommand(3).
    ''' </summary>
    Friend Sub Waiter_GET_SMOTRESHKA_CNANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            Dim smotreshka As New MyWebClient

            Try
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
            Catch ex As Exception

            End Try

            Dim surl As String
            Dim res As String

            surl = "https://" & MyCommand(2).ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/subscriptions"
            ' Wrapped the same way as in Waiter_GET_TV24H_CNANNELS, so an array response fits the
            ' Dictionary.
            res = "{""result"": " & smotreshka.DownloadMyString(surl, 10000) & "}"

            Dim c_data As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(res)
            Dim c_data_ch = c_data.Item("result")

            If res.Length > 0 Then
                Dim sb_result As New System.Text.StringBuilder

                For Each group_bouquet In c_data_ch
                    Dim ch_id As String = group_bouquet("id")
                    Dim ch_title As String = group_bouquet("name")
                    ' An empty name is replaced by a single space, so the title field is never
                    ' sent empty.
                    If ch_title.Length = 0 Then ch_title = " "
                    Dim ch_val = group_bouquet("channels")

                    ' Subscriptions with a missing id or channels value, or an empty id, are
                    ' skipped and add no fields.
                    If Not IsNothing(ch_id) And Not IsNothing(ch_val) Then
                        If ch_id.Length > 0 Then
                            AddArgsToString(sb_result, ch_title)
                            If ch_val.Count > 0 Then
                                Dim ch_list As New System.Text.StringBuilder

                                For Each ch_channels_a In ch_val
                                    'переносимые бу
                                    If ch_channels_a.ContainsKey("regions") Then
                                        ' The GoTo leaves the region loop at the first match and
                                        ' jumps to the shared append code. If no region matches,
                                        ' Continue For drops the channel. Channels without a
                                        ' "regions" key fall straight through to TakeChannel.
                                        For Each reg In ch_channels_a("regions")
                                            If reg = MyCommand(3) Then GoTo TakeChannel
                                        Next
                                        Continue For
                                    End If
TakeChannel:
                                    'непереносимые б
                                    Dim ch_id_a As String = ch_channels_a("name")
                                    Dim ch_txt_a As String = " "
                                    ch_list.Append(ch_id_a & "||" & ch_txt_a & "||")
                                Next
                                AddArgsToString(sb_result, ch_list.ToString)
                                ch_list.Length = 0
                                ch_list = Nothing
                            Else
                                ' An empty channels list still sends a placeholder field, so every
                                ' title keeps its paired channels field.
                                AddArgsToString(sb_result, "|| || ||")
                            End If
                        End If
                    End If
                Next

                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb_result.ToString, True)
                sb_result.Length = 0
                sb_result = Nothing
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1), True)
            End If
            smotreshka.Dispose()
            smotreshka = Nothing
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message, False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

End Module
End Namespace
