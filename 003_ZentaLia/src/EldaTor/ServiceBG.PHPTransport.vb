' Carries JSON requests and answers between the service and its connected PHP terminals, and keeps
' the list of console terminals alive. GoTCPTransport loops forever. On each pass it prunes stale
' recently-edited rows, polls PHP terminals through ProcessPHP, and sweeps ConnectedTerminals,
' removing dead or expired ones. GoTCPTransport2 runs the read-and-dispatch loop for the single
' terminal held in DSTterminal. Each PHP message is parsed by ProcessPHPinternal and routed either
' to ProcessPHPcommand or, for nested objects, through ProcessPacketQuery. Answers built by
' MakePHPanswer are queued per terminal by SendToPHP and leave as one encrypted frame when
' ProcessPHPinternal makes its closing flush call. FullStack is a shared field written by both
' transport loops.
Imports System.Data.Common
Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports MySqlConnector
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Renci.SshNet

Namespace ZentaLia
Partial Friend Class ServiceBG



    ''' <summary>
    ''' Each element of KeysArr gives the expected type of the parameter at the same position and is
    ''' replaced by the converted value. A DateTime element expects a web date, a Boolean element a
    ''' boolean, and any other non-string element a number. Any exception here is logged and the
    ''' keys count as rejected.
    ''' </summary>
    Function CheckPHPkeys(PHPterminl As Settings.ConnectedPHPTerminalInfo, Count As Integer, ByRef KeysArr() As Object, dict As Dictionary(Of String, Object)) As Object
        ' The result is always the Boolean True or False. A False result means an answer
        ' explaining the rejection has already been queued for this terminal.
        Try
            Dim ii As Integer = 0
            ' Only a JSON array under "value" fills parameters. A scalar or missing value leaves
            ' ii at 0, so any Count above zero is rejected.
            If dict.ContainsKey("value") Then
                Dim val = dict("value")
                If TypeOf val Is JArray Then
                    For ip = 0 To KeysArr.Length - 1
                        ' Slots are filled in order until the array runs out; array elements
                        ' beyond KeysArr.Length are ignored. When ii equals ip here, the reported
                        ' number ii + 1 is the 1-based position; for example, a bad third element
                        ' is reported as #3.
                        If dict("value").Count > ip Then
                            Dim val2 = dict("value")(ip)
                            If TypeOf KeysArr(ip) Is DateTime Then
                                If Not GetDateFromWEBformat(CStr(dict("value")(ip)), val2) Then
                                    SendToPHP(PHPterminl, MakePHPanswer("Bad date at parametr #" & (ii + 1), "", PHP_State.Invalid_data))
                                    Return False
                                End If
                            ElseIf TypeOf KeysArr(ip) Is Boolean Then
                                ' A Boolean slot accepts only text that passes IsBoolean, and
                                ' CBool then turns it into a real Boolean.
                                If Not CStr(val2).IsBoolean Then
                                    val2 = 0
                                    SendToPHP(PHPterminl, MakePHPanswer("Bad boolean at parametr #" & (ii + 1), "", PHP_State.Invalid_data))
                                    Return False
                                End If
                                Dim dblres As Boolean = CBool(val2)
                                val2 = dblres
                            ElseIf Not TypeOf KeysArr(ip) Is String Then
                                ' For numeric slots, BadDecimalSeparator is replaced with
                                ' GoodDecimalSeparator before IsNumeric runs. The normalised
                                ' string, not a converted number, is what ends up in KeysArr.
                                val2 = val2.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                If Not IsNumeric(val2) Then
                                    val2 = 0
                                    SendToPHP(PHPterminl, MakePHPanswer("Bad number at parametr #" & (ii + 1), "", PHP_State.Invalid_data))
                                    Return False
                                End If
                            End If
                            ' A String slot receives the array element exactly as taken from the
                            ' JArray, with no conversion.
                            KeysArr(ip) = val2
                            ii = ip + 1
                        Else
                            Exit For
                        End If
                    Next
                End If
            End If
            ' ii holds the number of filled parameters. It stays 0 when no values came, so
            ' any required parameter is reported as missing.
            If ii < Count Then
                ' Example: with Count 3 and a two-element array, ii ends at 2, so the answer names
                ' parameter #3.
                SendToPHP(PHPterminl, MakePHPanswer("Required parameter #" & (ii + 1) & " was not found!", "", PHP_State.Invalid_data))
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SendToPHP(PHPterminl, MakePHPanswer("Unknown error: " & ex.Message, "", PHP_State.Other))
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds the answer text {"return":…,"code":…} by concatenation. When Path is non-empty it
    ''' also adds "path" with the "API." prefix that ProcessPHPinternal strips from incoming paths.
    ''' Any exception yields an empty string.
    ''' </summary>
    Function MakePHPanswer(MSG As Object, Path As String, Optional IsError As PHP_State = PHP_State.GoodAction) As String
        Try
            Dim quotes = ""
            If TypeOf MSG Is String Then
                ' A string is quoted only if it neither starts nor ends with "[". Text that starts
                ' with "[" is therefore inserted raw as a JSON array. String content is inserted
                ' without escaping.
                If Not MSG.ToString.StartsWith("[") And Not MSG.ToString.EndsWith("[") Then
                    quotes = ControlChars.Quote
                End If
            ElseIf TypeOf MSG Is Boolean Then
                ' A Boolean is written unquoted, as the integer Int gives for it.
                MSG = Int(MSG)
            ElseIf TypeOf MSG Is Date Then
                MSG = CDate(MSG).ToString("yyyy-MM-dd HH:mm:ss")
                quotes = ControlChars.Quote
            Else
                ' Other values are written unquoted. A comma becomes a dot, so a culture-formatted
                ' 3,5 goes out as 3.5, and backslashes are doubled.
                MSG = MSG.ToString.Replace(",", ".").Replace("\", "\\")
            End If
            If Path.Length > 0 Then
                ' code carries the PHP_State value as an integer, and the path is escaped by
                ' EscapeString2.
                Return "{" & ControlChars.Quote & "return" & ControlChars.Quote & ":" & quotes & MSG & quotes & ", " & ControlChars.Quote & "code" & ControlChars.Quote & ":" & CInt(IsError) & ", " & ControlChars.Quote & "path" & ControlChars.Quote & ":" & ControlChars.Quote & "API." & EscapeString2(Path) & ControlChars.Quote & "}"
            Else
                Return "{" & ControlChars.Quote & "return" & ControlChars.Quote & ":" & quotes & MSG & quotes & ", " & ControlChars.Quote & "code" & ControlChars.Quote & ":" & CInt(IsError) & "}"
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Answers are batched per terminal. Each ordinary call appends CMD plus a trailing comma and
    ''' increments OutCounter. Nothing reaches the socket until a flush call with SendToPort True or
    ''' an empty CMD.
    ''' </summary>
    Sub SendToPHP(PHPterminl As Settings.ConnectedPHPTerminalInfo, CMD As String, Optional SendToPort As Boolean = False)
        Try
            PHPterminl.OutBuffer.Append(CMD)
            PHPterminl.OutCounter += 1
            If SendToPort Or CMD.Length = 0 Then
                ' The flush call itself also counts, so a counter above 2 means two or more real
                ' answers, which are wrapped as a JSON array. Example: answers A and B then the
                ' empty flush give counter 3 and buffer "A,B,", which becomes "[A,B]". A single
                ' answer A gives counter 2, and its buffer "A," is trimmed to "A".
                If PHPterminl.OutCounter > 2 Then
                    PHPterminl.OutBuffer.Insert(0, "[")
                    If CStr(PHPterminl.OutBuffer.Chars(PHPterminl.OutBuffer.Length - 1)) = "," Then PHPterminl.OutBuffer.Remove(PHPterminl.OutBuffer.Length - 1, 1)
                    PHPterminl.OutBuffer.Append("]")
                Else
                    If PHPterminl.OutBuffer.Length > 0 Then
                        If CStr(PHPterminl.OutBuffer.Chars(PHPterminl.OutBuffer.Length - 1)) = "," Then PHPterminl.OutBuffer.Remove(PHPterminl.OutBuffer.Length - 1, 1)
                    End If
                End If
                If Not IsNothing(PHPterminl.Tclient) Then
                    If PHPterminl.Tclient.Connected Then
                        Dim ns As New BinaryWriter(PHPterminl.Tclient.GetStream)
                        ' Frame layout: a 4-byte length from BitConverter, in machine byte order,
                        ' followed by the bytes EncryptBinary4 produces with zero padding.
                        Dim sendBytes = CrpPHP.EncryptBinary4(PHPterminl.OutBuffer.ToString, PaddingMode.Zeros)
                        Dim len As UInteger = sendBytes.Length
                        Dim byteCount As Byte() = BitConverter.GetBytes(len)
                        ns.Write(byteCount)
                        ns.Write(sendBytes)
                        ns.Flush()
                    End If
                End If
                ' The buffer is cleared whenever a TcpClient object exists, even a disconnected
                ' one, so that terminal's queued answers are dropped. A terminal without a client
                ' keeps accumulating answers and the counter.
                If Not IsNothing(PHPterminl.Tclient) Then
                    PHPterminl.OutBuffer.Clear()
                    PHPterminl.OutCounter = 0
                End If
            Else
                PHPterminl.OutBuffer.Append(",")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Trims trailing padding in place. Walking back from the last byte, it cuts every 0 or 1 byte
    ''' until another value appears; {65,66,0,1} becomes {65,66}. Index 0 is never examined, so an
    ''' all-zero array shrinks to one byte, and an empty array is left as it is.
    ''' </summary>
    Sub TrimZeros(ByRef b() As Byte)
        Try
            For i = b.Length - 1 To 1 Step -1
                If b(i) = 0 Or b(i) = 1 Then
                    ReDim Preserve b(i - 1)
                Else
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Makes one polling pass over the PHP terminals. A non-empty message is handled at once. A
    ''' socket-backed terminal that has been silent for more than 100 seconds is removed and closed.
    ''' </summary>
    Friend Sub ProcessPHP()
        Try
            ' Iterating backwards lets Remove run inside the loop without shifting the indexes
            ' still to be visited.
            For index = ConnectedPHPTerminals.Count - 1 To 0 Step -1
                Try
                    Dim RemotePHPTerminal = ConnectedPHPTerminals(index)
                    Dim cmd = ""
                    cmd = ReadPHPanswer(RemotePHPTerminal)
                    If cmd.Length > 0 Then
                        ProcessPHPinternal(RemotePHPTerminal, cmd)
                    ElseIf Not IsNothing(RemotePHPTerminal.Tclient) Then
                        ' ProcessPHPinternal refreshes LastPingTime after each handled request,
                        ' including requests that fail to parse.
                        If (Now - RemotePHPTerminal.LastPingTime).TotalSeconds > 100 Then
                            Try
                                ConnectedPHPTerminals.Remove(RemotePHPTerminal)
                                RemotePHPTerminal.Tclient.Close()
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                            ' ClearAfterUS makes CleanlUp run once, on the first timeout removal
                            ' after the flag was set.
                            If ClearAfterUS Then
                                ClearAfterUS = False
                                CleanlUp()
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                    Try
                        ' Failures while queuing the error answer are swallowed, so one terminal
                        ' cannot end the pass for the others.
                        SendToPHP(ConnectedPHPTerminals(index), MakePHPanswer("Unknown error: " & ex.Message, "", PHP_State.Other))
                    Catch ex3 As Exception

                    End Try
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Обрабатывает JSON запросы от клиентов
    ''' </summary>
    ''' <param name="CMD">Строка пришедшая от клиента</param>
    Friend Sub ProcessPHPinternal(RemotePHPTerminal As Settings.ConnectedPHPTerminalInfo, CMD As String)
        Try
            Dim RawJSON As Dictionary(Of Object, Object) 'Коллекция от парсера JSON
            Dim JSON As Dictionary(Of String, Object) 'Преобразованная в текст коллекция
            Dim dictval As Object 'Значение "value" из JSON
            Dim arr2 As List(Of String) 'Разобранный на регионы путь из JSON
            Try
                RawJSON = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(CMD) 'Парсим JSON
            Catch ex As Exception
                SendToPHP(RemotePHPTerminal, MakePHPanswer("JSON parse error!", "", PHP_State.JSON_parse_error))
                RemotePHPTerminal.LastPingTime = Now
                Exit Sub
            End Try
            JSON = New Dictionary(Of String, Object) 'Преобразовываем объекты в строки (нужно!)
            dictval = Nothing
            arr2 = New List(Of String)
            ' A JSON object under "value" becomes a dictionary and takes the packet route. Any
            ' other non-null value is passed to ProcessPHPcommand under "value". An explicit null
            ' sets JSON to Nothing instead of an empty dictionary.
            If RawJSON.ContainsKey("value") Then
                If TypeOf (RawJSON("value")) Is JObject Then
                    dictval = RawJSON("value")
                    dictval = ToDictionary(CType(dictval, JObject))
                ElseIf Not IsNothing(RawJSON("value")) Then
                    JSON.Add("value", RawJSON("value"))
                Else
                    JSON = Nothing
                End If
            End If
            If RawJSON.ContainsKey("path") Then
                If Not IsNothing(RawJSON("path")) Then
                    ' Example: "API.users.list" becomes ["users","list"]. The first segment is
                    ' dropped only when it reads API in any letter case. A missing or null path
                    ' leaves the list empty.
                    arr2.AddRange(RawJSON("path").ToString.Split("."c))
                    If arr2(0).ToUpper = "API" Then
                        arr2.RemoveAt(0)
                    End If
                End If
            End If
            If IsNothing(dictval) Then
                ProcessPHPcommand(RemotePHPTerminal, arr2, JSON, False)
            Else
                ProcessPacketQuery(RemotePHPTerminal, arr2, dictval)
            End If
            ' All answers queued by the handlers for this request leave together in one frame.
            If Not IsNothing(RemotePHPTerminal.Tclient) Then SendToPHP(RemotePHPTerminal, "", True)
            RemotePHPTerminal.LastPingTime = Now
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expands a nested request object into separate commands. Each entry's key is appended to the
    ''' base path. Scalar values become "value", nested values recurse with the longer path, and
    ''' entries without a value run as parameterless commands.
    ''' </summary>
    Sub ProcessPacketQuery(RemotePHPTerminal As Settings.ConnectedPHPTerminalInfo, Path As List(Of String), Value2 As Object)
        Try
            Dim json As New Dictionary(Of String, Object)
            Dim path2 As New List(Of String)
            path2.AddRange(Path)
            Dim c = 0
            For Each ObjV In Value2
                Try
                    Dim Cmd As String = ""
                    Dim val2 As Object = Nothing
                    ' When the collection yields plain strings, each string is itself the command
                    ' and has no value.
                    If TypeOf ObjV Is String Then
                        val2 = ObjV
                        Cmd = CStr(val2)
                        val2 = Nothing
                    Else
                        Cmd = ObjV.Key
                        val2 = ObjV.Value
                        ' A numeric key equal to the entry's position is read as a list index, so
                        ' its value becomes the command name. Example: key "0" at position 0 with
                        ' value "status" runs base path + status with no value. Key "5" at
                        ' position 0 stays "5" as the command segment.
                        If IsNumeric(Cmd) Then
                            If CDbl(Cmd) = c Then
                                Cmd = CStr(val2)
                                val2 = Nothing
                            End If
                        End If
                    End If
                    ' Path is the caller's own list, reset from the saved copy path2 before each
                    ' entry. After the loop it holds the last entry's full path.
                    Path.Clear()
                    Path.AddRange(path2)
                    Path.AddRange(Cmd.Split("."c))
                    ' Values that are neither strings nor numeric either run as a parameterless
                    ' command when null or recurse with this entry's value.
                    If TypeOf val2 IsNot String And Not IsNumeric(val2) Then
                        If IsNothing(val2) Then
                            ProcessPHPcommand(RemotePHPTerminal, Path, Nothing, False)
                        Else
                            ProcessPacketQuery(RemotePHPTerminal, Path, ObjV.Value)
                        End If
                    Else
                        ' One dictionary is reused for every scalar entry. It always receives
                        ' ObjV.Value, even when the key was an index.
                        json.Clear()
                        json.Add("value", ObjV.Value)
                        ProcessPHPcommand(RemotePHPTerminal, Path, json, False)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' c advances for every entry, including failed ones, so positional keys stay
                ' aligned.
                c += 1
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Searches from the end of the list and returns the first terminal with that GUID. Returns
    ''' Nothing when there is no match or when an error occurs.
    ''' </summary>
    Friend Function FindTerminalByGUID(GUID As Long) As Settings.ConnectedTerminalInfo
        Try
            For i = ConnectedTerminals.Count - 1 To 0 Step -1
                Dim terminal = ConnectedTerminals(i)
                If terminal.TerminalGUID = GUID Then Return terminal
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Serves the single terminal held in DSTterminal until its client is Nothing, it disconnects,
    ''' or the initialisation wait below times out. On each pass it drains the command stack, sends
    ''' keep-alives, and reads and dispatches input.
    ''' </summary>
    Friend Sub GoTCPTransport2()
        Do While True
            Try
                Try
                    ' Re-reading DSTterminal on every pass makes the loop follow a replaced
                    ' connection.
                    Dim Terminal = DSTterminal
                    If IsNothing(Terminal.Tclient) Then
                        Exit Sub
                    End If
                    If Not Terminal.Tclient.Connected Then
                        Exit Do
                    End If
Again:
                    FullStack = False
                    ' The stack count is read once when the loop starts, so commands added
                    ' meanwhile wait for the next pass.
                    For ii = 0 To Terminal.CMD_Stack.Count - 1
                        FullStack = True
                        ProcessStack(Terminal)
                    Next
                    If Not FullStack Then
                        If Terminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' PING goes only to API engine connections, only when no stack item
                            ' was processed on this pass, and at most once every 3 seconds.
                            If (Now - Terminal.LastPingTime2).TotalSeconds > 3 Then
                                Terminal.LastPingTime2 = Now
                                Send(Terminal, "PING", Nothing)
                            End If
                        End If
                    End If
                    Dim Cmd As String = ""
                    Dim TooLong As Boolean = False
                    Cmd = Read(Terminal, TooLong)
                    If Cmd.Length > 0 Then
                        If Terminal.NewMode Then
                            ProcessCommand(Terminal, {Cmd})
                        Else
                            ' In the older mode, one read may hold several commands separated by
                            ' NUL characters. NewMode treats the whole read as one command.
                            ProcessCommand(Terminal, Cmd.Split(vbNullChar))
                        End If
                    End If
                    ' Read sets TooLong when it left data behind, so the loop repeats at once
                    ' without the initialisation check or the sleep.
                    If TooLong Then
                        GoTo Again
                    End If
                    If Not MyParams.Initialized Then
                        ' Before MyParams is initialised, the loop gives up 20 seconds after
                        ' connecting. This applies only while ConnectDBerrorOnReadUsers is empty,
                        ' so a pending database error keeps the connection waiting.
                        If (Now - Terminal.ConnectTime).TotalSeconds > 20 And ConnectDBerrorOnReadUsers.Length = 0 Then
                            Exit Sub
                        End If
                    End If
                    If Not IsNothing(Terminal.Tclient) Then
                        ' Sleeping only when no data is waiting lets busy connections read without
                        ' delay.
                        If Not Terminal.Tclient.GetStream.DataAvailable Then
                            Thread.Sleep(1)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        Loop
    End Sub
    Friend Sub GoTCPTransport()
        Do While True
            Try

                If NO_AGENT Then
                    Exit Do
                End If

                ' The flag is cleared as the loop exits, so a later run of this Sub does not stop
                ' at once.
                If NeedToRestart2 Then
                    NeedToRestart2 = False
                    Exit Do
                End If

                ' Once a minute, rows whose numeric SessionID matches no connected terminal GUID
                ' are dropped from memory and queued for deletion from recently_edited.
                ' Non-numeric session IDs are kept.
                If (Now - LastCheckRecentlyUsers).TotalMinutes > 1 Then
                    LastCheckRecentlyUsers = Now
                    For i = RecentlyEditedUsers.Count - 1 To 0 Step -1
                        Dim usr = RecentlyEditedUsers(i)
                        If IsNumeric(usr.SessionID) Then
                            Dim term = FindTerminalByGUID(CLng(usr.SessionID))
                            If IsNothing(term) Then
                                RecentlyEditedUsers.Remove(usr)
                                AddToSQLStack("DELETE FROM `recently_edited` WHERE `shortguid` = " & usr.GUID & " AND `sessionid` = '" & EscapeString(usr.SessionID) & "';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        End If
                    Next
                End If

                ' PHP terminals are polled only when the PHP API or the new user side is enabled.
                If MyParams.UsePHPapi Or (MyParams.UseUserSide And MyParams.NewUserSide) Then
                    If ConnectedPHPTerminals.Count > 0 Then
                        ProcessPHP()
                    End If
                End If

                FullStack = False
                Dim NoWork = False
                For I1 = ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Dim Terminal = ConnectedTerminals(I1)
                        If Not IsNothing(Terminal) Then
                            With Terminal
                                ' A terminal is removed if it has no client, its MarkedToRemove
                                ' time has passed, its socket is disconnected, it has no good
                                ' login within 45 seconds, or it has sent no ping for 999 seconds.
                                If IsNothing(.Tclient) Then
                                    GoTo RemoveTerminal
                                End If
                                If .MarkedToRemove < Now Then
                                    GoTo RemoveTerminal
                                End If
                                ' While the user list cannot be read from the database,
                                ' ConnectTime keeps being reset, which holds off the 45-second
                                ' login check and the 20-second schedule check.
                                If ConnectDBerrorOnReadUsers.Length > 0 Then
                                    .ConnectTime = Now
                                End If
                                If Not .Tclient.Connected Or ((Now - .ConnectTime).TotalSeconds > 45 And Not .GoodLogin) Then
                                    GoTo RemoveTerminal
                                End If
                                If Not .Tclient.Connected Then
                                    GoTo RemoveTerminal
                                End If
                                If (Now - .LastPingTime).TotalSeconds > 999 Then
                                    GoTo RemoveTerminal
                                End If
                                ' After 20 seconds, a terminal without a ParentCashier is removed.
                                If (Now - .ConnectTime).TotalSeconds > 20 Then
                                    Dim usr = .ParentCashier
                                    If Not IsNothing(usr) Then
                                        ' Now.DayOfWeek is 0 on Sunday, so Monday maps to 0 and
                                        ' Sunday to 6. This day index and the hour select the slot
                                        ' that Access checks.
                                        Dim DayOfWeek As Integer = Now.DayOfWeek - 1
                                        If DayOfWeek < 0 Then DayOfWeek = 6
                                        If Not usr.Access(DayOfWeek, Now.Hour) Then 'Проверяем расписание
                                            ' KICK is sent only while MarkedToRemove is more than
                                            ' 15 seconds away. Moving it to now plus 15 seconds
                                            ' stops repeats, and the MarkedToRemove check above
                                            ' removes the terminal once that time passes.
                                            If .MarkedToRemove > Now.AddSeconds(15) Then
                                                Send(Terminal, "KICK", {"", "#STRINGS_1794#"})
                                                .MarkedToRemove = Now.AddSeconds(15)
                                            End If
                                        End If
                                    Else
                                        GoTo RemoveTerminal
                                    End If
                                End If
                                ' Direct messages are resent to each terminal at most every 20
                                ' minutes.
                                If (Now - .LastSendedDirectMessages).TotalMinutes > 20 Then
                                    .LastSendedDirectMessages = Now
                                    SendDirectMessages(Terminal, Terminal.ParentCashier)
                                End If
                                Try
                                    ' A socket the console has closed has no stream to ask.
                                    If Not IsNothing(ConnectedTerminals(I1).Tclient) AndAlso ConnectedTerminals(I1).Tclient.Connected Then
                                        If ConnectedTerminals(I1).Tclient.GetStream.DataAvailable Or
                           ConnectedTerminals(I1).CMD_Stack.Count > 0 Then
                                            ' Set when any terminal has unread data or queued
                                            ' commands. It skips the 1 ms sleep after the sweep.
                                            NoWork = True
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                Continue For
RemoveTerminal:
                                ' The stream and the client are closed in separate Try blocks, so
                                ' a failure in one does not prevent the other. Queued commands are
                                ' then discarded and the terminal leaves the list.
                                If Not IsNothing(.Tclient) Then
                                    Try
                                        .Tclient.GetStream.Close()
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        If Not IsNothing(.Tclient) Then
                                            .Tclient.Close()
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                                Terminal.CMD_Stack.Clear()
                                ConnectedTerminals.Remove(Terminal)
                            End With
                        Else
                            ConnectedTerminals.Remove(Terminal)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                CheckResend()
                ' The loop sleeps 1 ms only when no terminal had pending input or queued commands.
                If Not NoWork Then
                    Thread.Sleep(1)
                End If
                CheckInterfaces()
                If NEXT_STEP And IsNothing(MyParams.VirtDev) And DevEngine.LicenseChecked Then
                    If Not VR Then
                        If VirtualMachineDetected And DevEngine.AcceptNext AndAlso Not DevEngine.NextAdded AndAlso Not MyParams.Activation.NoProblem Then
                            'Wait or break
                            If (Now - StartTime).TotalSeconds > 11 Then
                                VR = True
                                If Not IsNothing(DevEngine) Then DevEngine.CV()
                            End If
                        Else
                            VR = True
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        Loop
    End Sub

End Class

End Namespace
