Imports System.Security.Cryptography.X509Certificates
Imports System.Collections.Concurrent
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ServiceModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports System.Xml.Serialization
Imports MikroBILL.Settings
Imports System.Globalization.CultureInfo
Imports System.Net.Security
Imports MySqlConnector
Imports OpenPop.Mime
Imports OpenPop.Pop3
Imports OpenPop.Common
Imports Connection

Namespace ZentaLia
Partial Module ApiCore

#Region "Scripts"
    Friend Function API_GetGroup(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                ' Inside a remove-user trigger the client is no longer in the active list, so the
                ' removed list is searched instead. The limit getters below follow the same rule.
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.Group.Name & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.Group.Name & """"
                End If
            End If
        End If
        ' When the client or the parameter is missing, the result is an empty quoted string.
        Return """"""
    End Function

    Friend Function API_Sleep(Params() As String) As String
        'Подает задержку движку.
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If IsNumeric(Params(0)) Then
                    Dim Timer As Long = Params(0)
                    Dim time2 = Now
                    ' Zero or negative delays are raised to 1 ms. Non-numeric input returns at
                    ' once without waiting.
                    If Timer <= 0 Then Timer = 1
                    Dim CurTime As Single = (Now - time2).TotalMilliseconds
                    ' The wall clock is used. If it moves backwards, the elapsed time turns
                    ' negative and the loop stops early. For example, "250" waits about 250 ms.
                    Do While CurTime >= 0 And CurTime < Timer
                        Threading.Thread.Sleep(1)
                        CurTime = (Now - time2).TotalMilliseconds
                    Loop
                End If
            End If
        End If
        Return """"""
    End Function

    Friend Function API_QuckCommandStart(Params() As String, ByVal SE As ScriptEngine) As Boolean
        'Запускаем быструю команду (0 - Имя ТП, 1 - Имя команды).
        If Not IsNothing(Params) Then
            If Params.Length >= 2 Then
                Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(Client) Then
                    Dim ShortCut = FindShortcuts2(Params(1).Trim(" "c).Trim(""""c))
                    If Not IsNothing(ShortCut) Then
                        StartShortcut(Client, ShortCut, InitiatorType.Script, SE.GUID, Nothing)
                    End If
                End If
            End If
        End If
        ' False is returned whether or not the command was started, so a script cannot tell from
        ' the result.
        Return False
    End Function
    Friend Function API_SSHSend(Params() As String) As Boolean
        'Отправляем данные профилю подключения SSH (0 - Имя соединения, 1-x команда).
        If Not IsNothing(Params) Then
            If Params.Length >= 2 Then
                Dim TelnetGUID = FindTelnetIndex(Params(0).Trim(" "c).Trim(""""c))
                If TelnetGUID > -1 Then
                    'Отсылаем команду.
                    For I = 1 To Params.Length - 1
                        ' Parameters of 1 character or shorter, counted before trimming, are
                        ' skipped. The commands are only queued for the background connection.
                        If Params(I).Length > 1 Then MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.ActionStack.Add(Params(I).Trim(" "c).Trim(""""c))
                    Next
                    ' This reports whether the connection was up when the commands were queued,
                    ' not whether they were delivered.
                    Return MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.MyTelnet.IsConnected
                End If
            End If
        End If
        Return False
    End Function

    Friend Function API_TelnetSend(Params() As String, ByVal SE As ScriptEngine) As Boolean
        'Отправляем данные профилю подключения TELNET (0 - Имя соединения, 1-x команда).
        If Not IsNothing(Params) Then
            If Params.Length >= 2 Then
                Dim TelnetGUID = FindTelnetIndex(Params(0).Trim(" "c).Trim(""""c))
                If TelnetGUID > -1 Then
                    'Ищем пользователя для телнет тегов.
                    Dim Var = SE.FindVariable("ClientExt")
                    Dim Usr As User = Nothing
                    ' Telnet tags are replaced only when the script has a ClientExt variable that
                    ' matches a user. Otherwise the text is sent as given.
                    If Not IsNothing(Var) Then Usr = FindUSRindex2I2(Var.Value, UsersArray, False, 0, -1, -1)
                    'Отсылаем команду.
                    For I = 1 To Params.Length - 1
                        If Not IsNothing(Usr) Then Params(I) = ProcessTelnetTags(Usr, Params(I), Nothing, Nothing, Nothing, Nothing, Nothing)
                        ' Unlike the SSH version, any non-empty parameter is queued here.
                        If Params(I).Length > 0 Then MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.ActionStack.Add(Params(I).Trim(" "c).Trim(""""c))
                    Next
                    Return MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.MyTelnet.IsConnected
                End If
            End If
        End If
        Return False
    End Function

    Friend Function API_SSHSendSync(Params() As String, ByVal SE As ScriptEngine) As String
        'Отправляем данные профилю подключения SSH с ожиданием ответа.
        Try
            If Not IsNothing(Params) Then
                If Params.Length >= 2 Then
                    'Находим индекс клиента.
                    Params(0) = Params(0).Trim(" "c).Trim(""""c)
                    ' The first parameter must name an object created by this script engine, and
                    ' that object must be of SSH type. Profiles from the settings are not searched
                    ' here.
                    Dim SSHGUID = SE.FindObjIndex(Params(0))
                    If SSHGUID > -1 Then
                        If SE.CreatedObjects(SSHGUID).PtrType = ScriptEngine.PtrType.SSH Then
                            Dim IClient = SE.CreatedObjects(SSHGUID).Obj
                            Dim Client As SshClient = IClient
                            If Client.IsConnected Then
                                Dim AnswerData As String = ""
                                ' The random 7-digit suffix gives each call its own shell name.
                                ' The buffer size is 65536 * 4 = 262144.
                                Dim ShellStream = Client.CreateShellStream("test_" & GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"),
                                                                           512, 512, 800, 600, 65536 * 4)
                                If Params.Length > 3 Then
                                    If CBool(Params(3)) Then
                                        AnswerData = SendToSSH(Client, ShellStream, Params(1).Trim(" "c).Trim(""""c))
                                    Else
                                        AnswerData = SendToSSH(Client, ShellStream, Params(1).Trim(" "c).Trim(""""c))
                                    End If
                                Else
                                    AnswerData = SendToSSH(Client, ShellStream, Params(1).Trim(" "c).Trim(""""c))
                                End If
                                ' The optional third parameter names a script variable. When that
                                ' variable already holds an array, every reply line is stored in
                                ' it, and the caller gets the text form of True instead of a
                                ' quoted line.
                                If Params.Length > 2 Then
                                    Dim RVar = GetVariable(Params(2).Trim(" "c), SE)
                                    If Not IsNothing(RVar) Then
                                        If Not IsNothing(RVar.Value) Then
                                            If TypeOf (RVar.Value) Is Array Then
                                                RVar.Value = Split(AnswerData, NewLineConst)
                                                Return True
                                            End If
                                        End If
                                    End If
                                End If
                                ' Without an array variable, only the first line of the reply is
                                ' returned, wrapped in quotes.
                                Return """" & Split(AnswerData, NewLineConst)(0) & """"
                            Else
                                Return """"
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    Friend Function API_TelnetSendSync(Params() As String, ByVal SE As ScriptEngine) As String
        'Отправляем данные профилю подключения TELNET с ожиданием ответа.
        Try
            If Not IsNothing(Params) Then
                If Params.Length >= 2 Then
                    'Находим индекс клиента.
                    Params(0) = Params(0).Trim(" "c).Trim(""""c)
                    ' A numeric first parameter refers to an object the script created, looked up
                    ' by index. Any other value is taken as the name of a Telnet connection
                    ' profile, and the command goes through that profile's background queue.
                    If IsNumeric(Params(0)) Then
                        Dim Usr As User = Nothing
                        Dim Var = SE.FindVariable("ClientExt")
                        If Not IsNothing(Var) Then
                            Usr = FindUSRindex2I2(Var.Value, UsersArray, False, 0, -1, -1)
                            If Not IsNothing(Usr) Then Params(1) = ProcessTelnetTags(Usr, Params(1), Nothing, Nothing, Nothing, Nothing, Nothing)
                        End If
                        Dim TelnetGUID = SE.FindObjIndex(Params(0))
                        If TelnetGUID > -1 Then
                            If SE.CreatedObjects(TelnetGUID).PtrType = ScriptEngine.PtrType.Telnet Then
                                Dim IClient = SE.CreatedObjects(TelnetGUID).Obj
                                Dim Client As TelnetConnections = IClient
                                If Client.IsConnected Then
                                    If Params.Length > 3 Then
                                        ' When the fourth parameter is true, the text is sent
                                        ' without a line ending. Otherwise WriteLine adds one.
                                        If CBool(Params(3)) Then
                                            Client.Write(Params(1).Trim(" "c).Trim(""""c))
                                        Else

                                            Client.WriteLine(Params(1).Trim(" "c).Trim(""""c))
                                        End If
                                    Else
                                        Client.WriteLine(Params(1).Trim(" "c).Trim(""""c))
                                    End If
                                    ' Called with 25 as its second argument. Whatever has arrived
                                    ' by then is treated as the whole reply.
                                    Dim AnswerData = Client.Read(False, 25)
                                    Dim BufSplit() = Split(AnswerData, NewLineConst)
                                    ' Picks the second-to-last line of the reply. With 4 lines
                                    ' this is index 2. With 2 lines it would be 0, so it is raised
                                    ' to 1. With a single line, index 1 fails the length check and
                                    ' the whole reply is kept.
                                    Dim SplitEndLine As Integer = BufSplit.Length - 2 'Бывает так, что ответ из роутера не приходит.
                                    If SplitEndLine <= 0 Then SplitEndLine = 1
                                    If BufSplit.Length > SplitEndLine Then
                                        AnswerData = BufSplit(SplitEndLine).Trim(""""c)
                                    End If

                                    If Params.Length > 2 Then
                                        Dim RVar = GetVariable(Params(2).Trim(" "c), SE)
                                        If Not IsNothing(RVar) Then
                                            If Not IsNothing(RVar.Value) Then
                                                If TypeOf (RVar.Value) Is Array Then
                                                    RVar.Value = BufSplit
                                                    Return True
                                                End If
                                            End If
                                        End If
                                    End If
                                    Return """" & AnswerData & """"
                                Else
                                    Return """"
                                End If
                            End If
                        End If
                    Else
                        Dim TelnetGUID = FindTelnetIndex(Params(0))
                        If TelnetGUID > -1 Then
                            Dim AnswersIndex As Integer
                            If Params(1).Length > 1 Then
                                MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.ActionStack.Add(Params(1).Trim(" "c).Trim(""""c))
                                ' This is the position this command's answer should take, counting
                                ' on each queued action adding one answer in order. For example,
                                ' with 3 answers stored and 2 queued actions (this one included),
                                ' the index is 3 + 2 - 1 = 4. When the command is 1 character or
                                ' shorter, nothing is queued and the index stays 0.
                                AnswersIndex = MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.TelnetAnswers.Count +
                                               MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.ActionStack.Count - 1
                            End If
                            If MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.MyTelnet.IsConnected Then
                                ' Polls every millisecond until the answer list reaches the
                                ' computed index. There is no time limit, so the script stays here
                                ' until that answer is stored.
                                Do While MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.TelnetAnswers.Count <= AnswersIndex
                                    Thread.Sleep(1)
                                Loop
                                Dim AnswerData As String = MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.TelnetAnswers(AnswersIndex)
                                Dim AnsverArr = Split(AnswerData, NewLineConst)
                                ' Only the last line of the stored answer is returned as the
                                ' value. The full split reply is still available through the array
                                ' variable below.
                                If AnsverArr.Length > 0 Then AnswerData = AnsverArr(AnsverArr.Length - 1).Trim(""""c) 'Должно быть последней строкой.

                                If Params.Length > 2 Then
                                    Dim RVar = GetVariable(Params(2).Trim(" "c), SE)
                                    If Not IsNothing(RVar) Then
                                        If Not IsNothing(RVar.Value) Then
                                            If TypeOf (RVar.Value) Is Array Then
                                                RVar.Value = AnsverArr
                                                Return True
                                            End If
                                        End If
                                    End If
                                End If
                                Return """" & AnswerData & """"
                            Else
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    Friend Function API_MoveToArchive(Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim res As Boolean
                ' Returns True if at least one of the names matched a client.
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        MoveToArchive(Client, InitiatorType.Script, SE.GUID)
                        res = True
                    End If
                Next
                Return res
            End If
        End If
        Return False
    End Function

    Friend Function API_RemoveFromArchive(Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim res As Boolean
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        ' Only clients whose tariff is marked as archive are restored. Other
                        ' matches do not count towards the result.
                        If Client.Billing.Tarif.Archive Then

                            RemoveFromArchive(Client, False, InitiatorType.Script, SE.GUID)
                            res = True
                        End If
                    End If
                Next
                Return res
            End If
        End If
        Return False
    End Function


    Friend Function API_RemoveFromBlockTarif(Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim res As Boolean
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        ' This is applied to every client found, whatever its current tariff.
                        RemoveFromBlockTarif(Client, InitiatorType.Script, SE.GUID)
                        res = True
                    End If
                Next
                Return res
            End If
        End If
        Return False
    End Function

    Friend Function API_RemoveClients(Params() As String, ByVal SE As ScriptEngine) As Boolean
        'Удаляем клиентов.
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        ' The current time is stored before the client is taken out of the lists.
                        NoProcessDHCPLease30seconds = Now
                        ' The client is detached from its tariff's user list, the active list and
                        ' the search data. Its ShortGUID is then queued in NeedToRemove_Users.
                        Client.Billing.Tarif.UsersFromTarif.Remove(Client)
                        WriteActionLog(InitiatorAction.ClientRemove, InitiatorType.Script, SE.GUID,
                                       Client.Autorize.ShortGUID, 0, Client.Autorize.Client, "", "")
                        ' The Removed trigger is queued before the client is added to
                        ' RemovedUsers. Scripts run from that trigger look clients up with
                        ' FindRemovedUSRindex2, which the getters in this region use when
                        ' FromRemoveUserTrigger is set.
                        MyParams.TriggerActions.Add(New TriggerActionInfo(Client, TriggerAction.Removed, {False, False, False}))
                        Core_Base.RemovedUsers.Add(Client)
                        UsersArray.Remove(Client)
                        Client.DeInitDeletedSearchUser
                        NeedToRemove_Users.Add(Client.Autorize.ShortGUID)
                    End If
                Next
                ' Returns True whenever names were given, even if none matched a client.
                Return True
            End If
        End If
        Return False
    End Function

    Friend Function API_StopClients(Params() As String, ByVal SE As ScriptEngine) As Boolean
        'Выключаем клиентов.
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        ' The log value 0 marks a disable, and 1 marks an enable in the start
                        ' function. The log entry is written even when the client is already in
                        ' that state.
                        WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Script, SE.GUID,
                                       Client.Autorize.ShortGUID, 0, Client.Autorize.Client, "", "")
                        Client.Autorize.Enabled = False

                    End If
                Next
                ' Returns True whenever names were given, whether or not any client was found.
                Return True
            End If
        End If
        Return False
    End Function

    Friend Function API_StartReserving(Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        ' A zero ReservingParentGUID means the client is not reserving. Clients
                        ' already reserving are skipped, so they are not charged twice.
                        If Client.Billing.ReservingParentGUID = 0 Then
                            Dim ReserveTarifInfo = Client.Billing.Tarif.Reserving
                            ' The tariff must have a named reserving entry and have reserving
                            ' enabled. Otherwise nothing is logged or charged.
                            If ReserveTarifInfo.Name.Length > 0 And Client.Billing.Tarif.ReservingEnabled Then
                                WriteActionLog(InitiatorAction.ReservationStart, InitiatorType.Script, SE.GUID,
                                               Client.Autorize.ShortGUID, 0, Client.Autorize.Client, "", "")
                                Client.Billing.ReservingParentGUID = Client.Billing.Tarif.LinkedReservation
                                Client.Billing.ReservationStart = Date.MaxValue
                                WriteToLog(String.Format(Strings(171), Client.Autorize.Client), False)
                                ' The daily money is sent before the balance is reduced by the
                                ' reserving cost.
                                SendMoneyOfDay(Client)
                                Client.Billing.LastChangeMoneyComment = Strings(172)
                                ' The result is rounded to 2 places, away from zero. For example,
                                ' 100.00 - 12.345 = 87.655 becomes 87.66.
                                Client.Billing.Money = Math.Round(CDec(Client.Billing.Money) - CDec(ReserveTarifInfo.ReservingCost), 2, MidpointRounding.AwayFromZero)
                                ' A dot is forced as the decimal separator whatever the culture.
                                ' For example, 12.345 becomes "12.35". This text goes into both
                                ' the cash and basevalue columns.
                                Dim Value1 As String = "" : Value1 = Math.Round(CDec(ReserveTarifInfo.ReservingCost), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
                                ' actball records the balance after the charge. The statement is
                                ' queued, not run at once.
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`," &
                                              "`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " &
                                              "VALUES ('" & Client.Autorize.MoneyAccountOrShortGUID & "','" &
                                              DateToUNIXtime2(Now) & "', '" &
                                              Value1 & "','" &
                                              EscapeString(MyParams.CurrencyName) & "','" &
                                              EscapeString(Strings(172)) & "','" &
                                              Math.Round(CDec(Client.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" &
                                              EscapeString(Client.Autorize.ShortGUID) & "',18, '2', 0, " & Value1 & ", '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        End If
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function

    Friend Function API_StopReserving(Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        ' Only values above 999 count as an active reservation here. Anything else
                        ' leaves the client untouched.
                        If Client.Billing.ReservingParentGUID > 999 Then
                            WriteActionLog(InitiatorAction.ReservationStop, InitiatorType.Script, SE.GUID,
                                           Client.Autorize.ShortGUID, 0, Client.Autorize.Client, "", "")
                            Client.Billing.ReservingParentGUID = 0
                            Client.Billing.ReservationStart = Date.MaxValue
                            WriteToLog(String.Format(Strings(173), Client.Autorize.Client), False)
                            ' Stopping a reservation does not change the balance. The money record
                            ' is written with a cash amount of "0".
                            Dim VM As String = "" : VM = 0
                            SendMoneyOfDay(Client)
                            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`," &
                                                  "`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " &
                                                  "VALUES ('" & Client.Autorize.MoneyAccountOrShortGUID & "','" &
                                                  DateToUNIXtime2(Now) & "', '" &
                                                  VM & "','" &
                                                  EscapeString(MyParams.CurrencyName) & "','" &
                                                  EscapeString(Strings(174)) & "','" &
                                                  Math.Round(CDec(Client.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" &
                                                  EscapeString(Client.Autorize.ShortGUID) & "',18, '2', 0, '" & VM & "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function


    Friend Function API_StartClients(Params() As String, ByVal SE As ScriptEngine) As Boolean
        'Включаем клиентов.
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For I = 0 To Params.Length - 1
                    Dim Client = FindUSRindex2(Params(I).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then
                        WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Script, SE.GUID,
                                       Client.Autorize.ShortGUID, 1, Client.Autorize.Client, "", "")
                        Client.Autorize.Enabled = True
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function

    Friend Function API_GetClientCurrentLimitRx(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    ' ProcessSetRx is returned, while the limit getters below return TopRx and
                    ' TopTx.
                    If Not IsNothing(Client) Then Return """" & Client.Billing.ProcessSetRx & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.ProcessSetRx & """"
                End If
            End If
        End If
        ' When the client is not found, the result is "0" in quotes.
        Return """0"""
    End Function

    Friend Function API_GetClientCurrentLimitTx(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.ProcessSetTx & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.ProcessSetTx & """"
                End If
            End If
        End If
        Return """0"""
    End Function

    Friend Function API_GetClientLimitRx(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopRx & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopRx & """"
                End If
            End If
        End If
        Return """0"""
    End Function

    Friend Function API_GetClientLimitTx(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopTx & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopTx & """"
                End If
            End If
        End If
        Return """0"""
    End Function

#End Region

End Module
End Namespace
