' Script commands that act on subscribers and on remote shells, each taking its arguments as a
' string array. Every argument is trimmed of spaces and double quotes before a subscriber, tariff,
' shortcut or connection is looked up by name through FindIndexCore. Commands that change
' subscribers write the action log, queue an Edited or Removed entry in MyParams.TriggerActions
' and refresh work parameters when the underlying setter reports success. Getters return their
' value wrapped in double quotes. When the engine runs from a remove-user trigger, getters look
' the name up among removed subscribers instead. Telnet commands either queue lines on a shared
' background connection or write directly to a connection object the script created.
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Module ApiCore

    '''<summary>Установить тариф {0} для абонентов {1}...</summary>
    '''<remarks>Устанавливает тариф с указанным названием абонентам. Возвращает True, если дошло до исполнения команд.</remarks>
    ''' <param name="Params">Название тарифа {0} для абонентов {1}, ...</param>
    Friend Function API_SetTarif(Params() As String, SE As ScriptEngine) As Boolean
        ' Return Nothing in a Boolean function yields False, so a null array or one with only the
        ' tariff name fails without touching anyone. Params(0) is overwritten in place, so the
        ' caller's array keeps the trimmed name.
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 1 Then Return Nothing
        Params(0) = Params(0).Trim(" ").Trim(Chr(34))

        ' An empty tariff name takes a separate path that passes "" to SetTarif for every listed
        ' subscriber. This path returns True even when no name resolves to a subscriber.
        If Params(0).Length = 0 Then
            Dim i = 1
            Do While i < Params.Length
                Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
                If Not IsNothing(usr) Then
                    ' Router traffic is only reset for subscribers who currently have a named
                    ' tariff. MTikObjects and ConnectParams are read with the same index ti, so
                    ' the two lists must stay aligned.
                    If usr.Billing.Tarif.Name <> "" Then
                        For ti = 0 To MyParams.MTikObjects.Count - 1
                            If usr.Billing.LinkedToTik(MyParams.MTikObjects(ti).MTik.ConnectID, True) = True Then
                                usr.Billing.SetUserMikrotikTraffic(-1, -1, MyParams.ConnectParams(ti).GUID)
                            End If
                        Next
                    End If
                    usr.Billing.ChangeTariffInitiator = 1
                    ' The initiator flag and the pre-edit trigger are set before SetTarif runs, so
                    ' that the trigger sees the subscriber in its old state.
                    preClientEditedNetIdent_Trigger(usr)
                    ' Work parameters are refreshed only when SetTarif reports success. The Edited
                    ' trigger action is queued whether or not it succeeded.
                    Dim rr = usr.Billing.SetTarif("", False, False, False, False, False, False, False, False, True, False, False)
                    If rr = True Then
                        RefreshWorkparams(usr.Billing.Tarif, usr.Billing.Group)
                    End If
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(usr, Settings.TriggerAction.Edited, {False, True, True, False}))
                End If
                i += 1
            Loop
            Return True
        End If

        ' An unknown tariff name falls through to the final Return False. An archived tariff is
        ' refused with Nothing, which is also False.
        Dim ptarif As Settings.TarifInfo = FindIndexCore.FindTarifIndex(Params(0), False, Nothing)
        If Not IsNothing(ptarif) Then
            If ptarif.Archive Then Return Nothing

            Dim result = False
            Dim i = 1
            Do While i < Params.Length
                Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
                If Not IsNothing(usr) Then
                    ' Subscribers already on the requested tariff are left untouched, yet they
                    ' still set result to True. For "A", u1, u2 where u1 is already on A and u2
                    ' does not resolve, nothing changes and the function returns True.
                    If usr.Billing.Tarif.Name <> ptarif.Name Then
                        For ti = 0 To MyParams.MTikObjects.Count - 1
                            If usr.Billing.LinkedToTik(MyParams.MTikObjects(ti).MTik.ConnectID, True) = True Then
                                usr.Billing.SetUserMikrotikTraffic(-1, -1, MyParams.ConnectParams(ti).GUID)
                            End If
                        Next

                        ' The full traffic reset happens only when the target tariff asks for it.
                        ' It runs after the router limits are cleared and before the tariff
                        ' switch.
                        If ptarif.ResetTrafficAfterSetTarif Then ResetUserTraffic(usr, ResetTrafficInfo.AllTraffic, InitiatorType.Script, SE.GUID, False)
                        usr.Billing.ChangeTariffInitiator = 1
                        preClientEditedNetIdent_Trigger(usr)
                        Dim rr = usr.Billing.SetTarif(ptarif.Name, False, False, False, False, False, False, False, False, True, False, False)
                        ' Both the log entry and the refresh are tied to rr, so a failed switch
                        ' leaves no ClientEdited record.
                        If rr = True Then WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, "", "")
                        If rr = True Then RefreshWorkparams(usr.Billing.Tarif, usr.Billing.Group)
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(usr, Settings.TriggerAction.Edited, {False, True, True, False}))
                    End If
                    result = True
                End If
                i += 1
            Loop
            Return result
        End If

        Return False

    End Function

    '''<summary>Возвращает название текущего тарифа абонента, чье имя {0}</summary>
    ''' <param name="Params">Название абонента {0}</param>
    ''' <returns>Возвращает название текущего тарифа абонента</returns>
    Friend Function API_GetTarif(Params() As String, SE As ScriptEngine) As String
        ' The empty result is the two-character string "" (a quoted empty string), not an empty
        ' .NET string. Scripts can therefore compare it like any other quoted value.
        If IsNothing(Params) Then Return """"""
        If Params.Length <= 0 Then Return """"""

        If SE.FromRemoveUserTrigger = False Then
            Dim uitem As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(uitem) Then Return Chr(34) & uitem.Billing.Tarif.Name & Chr(34)
        Else
            ' The -1 argument and the removed-user lookup are used only when the engine runs
            ' inside a remove-user trigger, because the subscriber is no longer in the live list
            ' then.
            Dim uitem As User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), -1)
            If Not IsNothing(uitem) Then Return Chr(34) & uitem.Billing.Tarif.Name & Chr(34)
        End If

        Return """"""
    End Function

    '''<summary>Возвращает название предыдущего тарифа абонента, чье имя {0}</summary>
    ''' <param name="Params">Название абонента {0}</param>
    ''' <returns>Возвращает название предыдущего тарифа абонента</returns>
    Friend Function API_GetPrevTarif(Params() As String, SE As ScriptEngine) As String
        If IsNothing(Params) Then Return """"""
        If Params.Length <= 0 Then Return """"""

        If SE.FromRemoveUserTrigger = False Then
            Dim uitem As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(uitem) Then
                ' PrevTarif may be Nothing, for example when the tariff was never changed. In that
                ' case the quoted empty string is returned rather than raising an error.
                Dim PrevTarif = uitem.Billing.PrevTarif
                If Not IsNothing(PrevTarif) Then
                    Return Chr(34) & PrevTarif.Name & Chr(34)
                Else
                    Return """"""
                End If
            End If
        Else
            Dim uitem As User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), -1)
            If Not IsNothing(uitem) Then
                Dim PrevTarif = uitem.Billing.PrevTarif
                If Not IsNothing(PrevTarif) Then
                    Return Chr(34) & uitem.Billing.PrevTarif.Name & Chr(34)
                Else
                    Return """"""
                End If
            End If
        End If

        Return """"""
    End Function

    '''<summary>Установить группу {0} для абонентов {1}</summary>
    ''' <param name="Params">Название группы {0} и абоненты {1}...</param>
    Friend Function API_SetGroup(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 1 Then Return Nothing
        ' The group name goes straight to SetGroup without a lookup here. Whether it exists is
        ' decided by SetGroup, whose Boolean result only controls the refresh.
        Dim groupName As String = Params(0).Trim(" ").Trim(Chr(34))

        Dim result = False
        Dim i = 1
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                ' The log entry is written before SetGroup, so it is recorded even if the group
                ' change fails. result turns True as soon as any listed name resolves to a
                ' subscriber.
                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, "", "")
                preClientEditedNetIdent_Trigger(usr)
                Dim ss = usr.Billing.SetGroup(groupName, False, False, True)
                If ss = True Then RefreshWorkparams(usr.Billing.Tarif, usr.Billing.Group)
                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(usr, Settings.TriggerAction.Edited, {False, True, True, False}))
                result = True
            End If
            i += 1
        Loop
        Return result

    End Function

    '''<summary>Возвращает текущую группу абонента, чье имя {0}</summary>
    ''' <param name="Params">Название абонента {0}</param>
    ''' <returns>Возвращает текущую группу абонента</returns>
    Friend Function API_GetGroup(Params() As String, SE As ScriptEngine) As String
        If IsNothing(Params) Then Return """"""
        If Params.Length <= 0 Then Return """"""

        If SE.FromRemoveUserTrigger = False Then
            Dim uitem As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(uitem) Then Return Chr(34) & uitem.Billing.Group.Name & Chr(34)
        Else
            Dim uitem As User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), -1)
            If Not IsNothing(uitem) Then Return Chr(34) & uitem.Billing.Group.Name & Chr(34)
        End If
        Return """"""
    End Function

    '''<summary>Пауза на выполнение команд {0} мс</summary>
    ''' <param name="Params">Время в мс {0}</param>
    Friend Function API_Sleep(Params() As String) As String
        If IsNothing(Params) Then Return """"""
        If Params.Length <= 0 Then Return """"""
        ' A non-numeric duration returns immediately without sleeping.
        If IsNumeric(Params(0)) = False Then Return """"""

        Dim sleepTime As Long = CLng(Params(0))
        Dim currentTime1 = Now

        ' Zero or negative values are raised to 1 ms, so the command always waits at least one
        ' polling step.
        If sleepTime <= 0 Then sleepTime = 1
        Dim spast As Single = CSng((Now - currentTime1).TotalMilliseconds)
        ' The loop polls the wall clock in 1 ms sleeps. The spast >= 0 test ends the wait if the
        ' clock moves backwards and elapsed time goes negative. A request of 50 keeps looping
        ' until at least 50 ms have passed.
        Do While spast >= 0 And spast < sleepTime
            Threading.Thread.Sleep(1)
            spast = CSng((Now - currentTime1).TotalMilliseconds)
        Loop

        Return """"""
    End Function

    '''<summary>Запустить для абонента {0} быструю команду {1}</summary>
    ''' <param name="Params">Абонент {0} и Быстрая команда {1}</param>
    Friend Function API_QuckCommandStart(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        ' Both a subscriber and a shortcut name are required. The function returns Nothing (False)
        ' on every path, including after the shortcut starts, so scripts cannot tell from the
        ' result whether it started.
        If Params.Length < 2 Then Return Nothing

        Dim cuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False)
        If IsNothing(cuser) Then Return Nothing

        Dim qkmz As Settings.ShortcutInfo = FindIndexCore.FindShortcuts2(Params(1).Trim(" ").Trim(Chr(34)))
        If IsNothing(qkmz) Then Return Nothing
        StartShortcut(cuser, qkmz, InitiatorType.Script, SE.GUID, Nothing)

        Return Nothing

    End Function

    '''<summary>Отправить через Telnet соединение {0} строку {1}</summary>
    '''<remarks>Не синхронизированная передача </remarks>
    ''' <param name="Params">Имя подключения {0} и строка {1}</param>
    Friend Function API_SSHSend(Params() As String) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length < 2 Then Return Nothing

        ' This routes to a named connection in MyParams.MyTelnetConnections by looking it up with
        ' FindTelnetIndex. The lines are not sent here; they are appended to the background
        ' ActionStack for the connection's worker to send later.
        Dim telnetIDX As Integer = FindIndexCore.FindTelnetIndex(Params(0).Trim(" ").Trim(Chr(34)))
        If telnetIDX > -1 Then
            For i = 1 To Params.Length - 1
                ' The length check is made before trimming, so single-character arguments are
                ' skipped. A two-character argument such as "" passes the check and is queued as
                ' an empty string after trimming.
                If Params(i).Length > 1 Then
                    MyParams.MyTelnetConnections(telnetIDX).TelnetBG.ActionStack.Add(Params(i).Trim(" ").Trim(Chr(34)))
                End If
            Next
            ' The result reflects only whether the connection is currently up, not whether the
            ' queued lines were sent.
            Return MyParams.MyTelnetConnections(telnetIDX).TelnetBG.MyTelnet.IsConnected
        End If

        Return False
    End Function

    '''<summary>Отправить через Telnet соединение {0} строку {1}</summary>
    '''<remarks>Не синхронизированная передача </remarks>
    ''' <param name="Params">Имя  Telnet подключения и строка</param>
    Friend Function API_TelnetSend(Params() As String) As Boolean
        ' This has the same behaviour as the command above: the connection is found by name, lines
        ' longer than one character are queued on ActionStack, and the connection state is
        ' returned.
        If IsNothing(Params) Then Return Nothing
        If Params.Length < 2 Then Return Nothing

        Dim telnetIDX As Integer = FindIndexCore.FindTelnetIndex(Params(0).Trim(" ").Trim(Chr(34)))
        If telnetIDX > -1 Then
            For i = 1 To Params.Length - 1
                If Params(i).Length > 1 Then
                    MyParams.MyTelnetConnections(telnetIDX).TelnetBG.ActionStack.Add(Params(i).Trim(" ").Trim(Chr(34)))
                End If
            Next
            Return MyParams.MyTelnetConnections(telnetIDX).TelnetBG.MyTelnet.IsConnected
        End If

        Return False
    End Function

    '''<summary>Отправить через SSH подключение {0} строку {1}</summary>
    ''' <param name="Params">Номер подключения {0} и строка {1}</param>
    ''' <returns>Вернет строку ответа</returns>
    Friend Function API_SSHSendSync(Params() As String, SE As ScriptEngine) As String
        Try
            ' The return type is String, so Return False hands the script the text "False", and
            ' Return True later gives "True".
            If IsNothing(Params) Then Return False
            If Params.Length < 2 Then Return False
            Params(0) = Params(0).Trim(" ").Trim(Chr(34))
            ' The first argument must be the numeric handle of an object created by this script
            ' engine. CInt throws on non-numeric text, and the Catch below logs that and returns
            ' "False".
            Dim ObjIDX As Integer = SE.FindObjIndex(CInt(Params(0)))
            If ObjIDX > -1 AndAlso SE.CreatedObjects(ObjIDX).PtrType = ScriptEngine.PtrType.SSH Then
                If CType(SE.CreatedObjects(ObjIDX).Obj, Renci.SshNet.SshClient).IsConnected Then
                    Dim cmd = ""
                    ' The optional fourth argument is read with CBool, so it must be convertible
                    ' to a Boolean, or the call throws.
                    If Params.Length > 3 Then
                        If CBool(Params(3)) Then
                            cmd = Core_Base.SendToSSH(CType(SE.CreatedObjects(ObjIDX).Obj, Renci.SshNet.SshClient), Params(1).Trim(" ").Trim(Chr(34)))
                        Else
                            cmd = Core_Base.SendToSSH(CType(SE.CreatedObjects(ObjIDX).Obj, Renci.SshNet.SshClient), Params(1).Trim(" ").Trim(Chr(34)))
                        End If
                    Else
                        cmd = Core_Base.SendToSSH(CType(SE.CreatedObjects(ObjIDX).Obj, Renci.SshNet.SshClient), Params(1).Trim(" ").Trim(Chr(34)))
                    End If
                    ' If the third argument names a script variable that already holds an array,
                    ' that variable receives every response line and the function returns "True".
                    ' Otherwise only the first line of the response is returned, wrapped in
                    ' quotes.
                    If Params.Length > 2 Then
                        Dim Variable = GetVariable(Params(2).Trim(" "), SE)
                        If Not IsNothing(Variable) Then
                            If Not IsNothing(Variable.Value) Then
                                If TypeOf Variable.Value Is Array Then
                                    Variable.Value = Split(cmd, Core_Base.NewLineConst)
                                    Return True
                                End If
                            End If
                        End If
                    End If
                    Return """" & Split(cmd, Core_Base.NewLineConst)(0) & """"
                Else
                    ' A created but disconnected SSH object yields the single-character string ",
                    ' not the quoted empty value the getters use.
                    Return """"
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

        Return False
    End Function


    '''<summary>Отправить через TelnetConnect подключение {0} строку {1} и дождаться ответа</summary>
    ''' <param name="Params">Номер подключения {0} и строка {1}</param>
    ''' <returns>Вернет строку ответа или ИСТИНА, если передан массив для полного ответа</returns>
    Friend Function API_TelnetSendSync(Params() As String, SE As ScriptEngine) As String
        Try
            If IsNothing(Params) Then Return False
            If Params.Length < 2 Then Return False
            Params(0) = Params(0).Trim(" ").Trim(Chr(34))

            ' A numeric first argument is treated as a handle to a Telnet object created by the
            ' script. Any other text is treated as the name of a shared background connection.
            If IsNumeric(Params(0)) Then
                Dim ObjIDX As Integer = SE.FindObjIndex(CInt(Params(0)))
                If ObjIDX > -1 AndAlso SE.CreatedObjects(ObjIDX).PtrType = ScriptEngine.PtrType.Telnet Then
                    If CType(SE.CreatedObjects(ObjIDX).Obj, TelnetConnections).IsConnected Then
                        ' When the fourth argument is True, the text is written without a line
                        ' terminator. When it is False or missing, WriteLine is used.
                        If Params.Length > 3 Then
                            If CBool(Params(3)) Then
                                CType(SE.CreatedObjects(ObjIDX).Obj, TelnetConnections).Write(Params(1).Trim(" ").Trim(Chr(34)))
                            Else
                                CType(SE.CreatedObjects(ObjIDX).Obj, TelnetConnections).WriteLine(Params(1).Trim(" ").Trim(Chr(34)))
                            End If
                        Else
                            CType(SE.CreatedObjects(ObjIDX).Obj, TelnetConnections).WriteLine(Params(1).Trim(" ").Trim(Chr(34)))
                        End If
                        ' The answer is read once with the arguments False and 25, and there is no
                        ' retry, so output that arrives later is not seen by this call.
                        Dim cmd As String = CType(SE.CreatedObjects(ObjIDX).Obj, TelnetConnections).Read(False, 25)
                        Dim ar() As String = Nothing
                        ar = Split(cmd, NewLineConst)
                        ' The second-to-last line is chosen, with a floor of index 1. With 4
                        ' lines, tdr is 2 and the third line is returned. With 2 lines, tdr is 0,
                        ' raised to 1, which is the last line. With a single line, ar.Length is
                        ' not greater than 1, so cmd keeps the whole text.
                        Dim tdr = ar.Length - 2
                        If tdr <= 0 Then tdr = 1
                        If ar.Length > tdr Then cmd = ar(tdr).Trim(Chr(34))

                        If Params.Length > 2 Then
                            Dim Variable = GetVariable(Params(2).Trim(" "), SE)
                            If Not IsNothing(Variable) Then
                                If Not IsNothing(Variable.Value) Then
                                    If TypeOf Variable.Value Is Array Then
                                        ' The array variable receives every line, including the
                                        ' prompt or echo lines the single-line result skips.
                                        Variable.Value = ar
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                        Return """" & cmd & """"
                    Else
                        Return """"
                    End If
                End If
            Else
                Dim telnetIDX As Integer = FindIndexCore.FindTelnetIndex(Params(0))
                If telnetIDX > -1 Then

                    Dim index As Integer
                    ' As in the asynchronous send, a command of one character or less is refused,
                    ' here with "False".
                    If Params(1).Length > 1 Then
                        MyParams.MyTelnetConnections(telnetIDX).TelnetBG.ActionStack.Add(Params(1).Trim(" ").Trim(Chr(34)))
                        ' The expected answer slot is the number of answers already received plus
                        ' everything still queued, minus one. With 3 answers and 1 line already
                        ' waiting, adding this line gives index 3 + 2 - 1 = 4, so the loop waits
                        ' for the fifth answer. This assumes the worker produces exactly one
                        ' answer per queued line, in order.
                        index = MyParams.MyTelnetConnections(telnetIDX).TelnetBG.TelnetAnswers.Count + MyParams.MyTelnetConnections(telnetIDX).TelnetBG.ActionStack.Count - 1
                    Else
                        Return False
                    End If
                    If MyParams.MyTelnetConnections(telnetIDX).TelnetBG.MyTelnet.IsConnected Then
                        ' There is no timeout here. The loop ends when the answer count passes
                        ' index or the connection drops.
                        Do While MyParams.MyTelnetConnections(telnetIDX).TelnetBG.TelnetAnswers.Count <= index AndAlso MyParams.MyTelnetConnections(telnetIDX).TelnetBG.MyTelnet.IsConnected
                            Threading.Thread.Sleep(1)
                        Loop
                        ' Reached when the connection dropped before the expected answer arrived.
                        If MyParams.MyTelnetConnections(telnetIDX).TelnetBG.TelnetAnswers.Count <= index Then Return False
                        Dim cmd As String = MyParams.MyTelnetConnections(telnetIDX).TelnetBG.TelnetAnswers(index)
                        Dim ar() As String = Split(cmd, NewLineConst)
                        ' Unlike the object branch above, this takes the last line of the answer,
                        ' not the second-to-last.
                        If ar.Length > 0 Then cmd = ar(ar.Length - 1).Trim(Chr(34))

                        If Params.Length > 2 Then
                            Dim Variable = GetVariable(Params(2).Trim(" "), SE)
                            If Not IsNothing(Variable) Then
                                If Not IsNothing(Variable.Value) Then
                                    If TypeOf Variable.Value Is Array Then
                                        Variable.Value = ar
                                        Return True
                                    End If
                                End If
                            End If
                        End If

                        Return """" & cmd & """"
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

        Return False
    End Function

    '''<summary>Переместить абонента {0} в архив</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_MoveToArchive(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim result = False
        Dim i = 0
        ' Every argument is a subscriber name, since the loop starts at index 0. result is True if
        ' at least one name resolved.
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                MoveToArchive(usr, InitiatorType.Script, SE.GUID)
                result = True
            End If
            i += 1
        Loop

        Return result
    End Function

    '''<summary>Убрать абонента из архива {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_RemoveFromArchive(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim result = False
        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                ' Only subscribers whose current tariff is marked Archive are restored. Others are
                ' skipped and do not affect result.
                If usr.Billing.Tarif.Archive Then
                    RemoveFromArchive(usr, False, InitiatorType.Script, SE.GUID)
                    result = True
                End If
            End If
            i += 1
        Loop

        Return result
    End Function

    '''<summary>Убрать абонента из блоктариф {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_RemoveFromBlockTarif(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim result = False
        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                ' RemoveFromBlockTarif is called for every resolved subscriber without checking
                ' their current tariff first.
                RemoveFromBlockTarif(usr, InitiatorType.Script, SE.GUID)
                result = True
            End If
            i += 1
        Loop

        Return result
    End Function

    '''<summary>Удалить абонента {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_RemoveClients(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                ' The current time is stamped into NoProcessDHCPLease30seconds before the
                ' subscriber is detached.
                NoProcessDHCPLease30seconds = Now
                ' The subscriber is unlinked from their tariff's member list, logged, queued for
                ' the Removed trigger, and moved from UsersArray into RemovedUsers. Their
                ' ShortGUID is added to NeedToRemove_Users. RemovedUsers is where the removed-user
                ' getters above look names up. The function returns True even when no name
                ' resolved.
                usr.Billing.Tarif.UsersFromTarif.Remove(usr)
                WriteActionLog(InitiatorAction.ClientRemove, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, "", "")
                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(usr, Settings.TriggerAction.Removed, {False, False, False}))
                RemovedUsers.Add(usr)
                UsersArray.Remove(usr)
                NeedToRemove_Users.Add(usr.Autorize.ShortGUID)
            End If
            i += 1
        Loop

        Return True
    End Function

    '''<summary>Остановить абонента {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_StopClients(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                ' The log value 0 marks a disable; the start command below writes 1 for the same
                ' action type.
                WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, "", "")
                usr.Autorize.Enabled = False
            End If
            i += 1
        Loop

        Return True
    End Function

    '''<summary>Запустить резервирование абонента, если у его тарифа задана резервная группа и тариф {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_StartReserving(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            ' Reservation starts only for subscribers whose ReservingParentGUID is 0. The stop
            ' command acts only above 999, so a value from 1 to 999 is handled by neither.
            If Not IsNothing(usr) AndAlso usr.Billing.ReservingParentGUID = 0 Then
                Dim rs = usr.Billing.Tarif.Reserving

                ' Both conditions must hold: the tariff's Reserving entry has a non-empty name and
                ' reservation is enabled on the tariff. Otherwise the subscriber is skipped
                ' silently.
                If rs.Name.Length > 0 And usr.Billing.Tarif.ReservingEnabled = True Then
                    WriteActionLog(InitiatorAction.ReservationStart, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, "", "")
                    usr.Billing.ReservingParentGUID = usr.Billing.Tarif.LinkedReservation
                    usr.Billing.ReservationStart = Date.MaxValue
                    WriteToLog(String.Format(Core_Base.Strings(171), usr.Autorize.Client), False)
                    ' SendMoneyOfDay runs before the balance changes, then the reservation cost is
                    ' deducted.
                    Core_Base.SendMoneyOfDay(usr)
                    usr.Billing.LastChangeMoneyComment = Core_Base.Strings(172)
                    ' The subtraction is done in Decimal and rounded to two places away from zero
                    ' before storing back as Single. For a balance of 100.5 and a cost of 12.345,
                    ' the result is 88.155, which rounds to 88.16.
                    usr.Billing.Money = CSng(Math.Round(CDec(usr.Billing.Money) - CDec(rs.ReservingCost), 2, MidpointRounding.AwayFromZero))

                    Dim uv As String = ""
                    ' The cost is rounded the same way, then any decimal comma from the current
                    ' culture is replaced with a dot so the SQL text parses. 12.345 becomes
                    ' "12.35".
                    uv = Math.Round(CDec(rs.ReservingCost), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
                    ' The payment row is queued rather than executed immediately. The cash column
                    ' holds the cost, and actball holds the balance after deduction. Text values
                    ' pass through EscapeString, while the numeric strings are inserted as built
                    ' above.
                    Core_Base.AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(usr.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now) & "', '" & uv & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Core_Base.Strings(172)) & "','" & Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',18, '2', 0, " & uv & ", '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                End If

            End If
            i += 1
        Loop

        Return True

    End Function

    '''<summary>Остановить резервирование абонента, если резервирование идет и тариф {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_StopReserving(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            ' Only subscribers whose ReservingParentGUID is above 999 are affected. Clearing it to
            ' 0 makes them eligible for the start command again.
            If Not IsNothing(usr) AndAlso usr.Billing.ReservingParentGUID > CLng(999) Then
                WriteActionLog(InitiatorAction.ReservationStop, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, "", "")
                usr.Billing.ReservingParentGUID = 0
                usr.Billing.ReservationStart = Date.MaxValue
                WriteToLog(String.Format(Core_Base.Strings(173), usr.Autorize.Client), False)
                Dim uv As String = ""
                ' Stopping records a zero-amount money row, so the balance is not changed. Only
                ' the current balance is written to actball.
                uv = CStr(0)
                Core_Base.SendMoneyOfDay(usr)
                Core_Base.AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(usr.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now) & "', '" & uv & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Core_Base.Strings(174)) & "','" & Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',18, '2', 0, '" & uv & "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If
            i += 1
        Loop

        Return True

    End Function

    '''<summary>Запустить абонента {0}</summary>
    ''' <param name="Params">Абоненты {0}...</param>
    Friend Function API_StartClients(Params() As String, SE As ScriptEngine) As Boolean
        If IsNothing(Params) Then Return Nothing
        If Params.Length <= 0 Then Return Nothing

        Dim i = 0
        Do While i < Params.Length
            Dim usr As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" ").Trim(Chr(34)), Nothing, False)
            If Not IsNothing(usr) Then
                ' The log value 1 marks an enable, matching the 0 used by the stop command.
                WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 1, usr.Autorize.Client, "", "")
                usr.Autorize.Enabled = True
            End If
            i += 1
        Loop

        Return True

    End Function

    '''<summary>Получить текущий клиентский лимит {0} на входящий трафик в Мбит\с</summary>
    ''' <param name="Params">Абонент {0}</param>
    ''' <returns>Текущий клиентский лимит в Мбит\с на входящий трафик</returns>
    Friend Function API_GetClientCurrentLimitRx(Params() As String, SE As ScriptEngine) As String
        ' On missing arguments or an unknown subscriber, the result is a quoted zero, so scripts
        ' always get a number-like value.
        If IsNothing(Params) Then Return """0"""
        If Params.Length <= 0 Then Return """0"""
        If SE.FromRemoveUserTrigger = False Then
            Dim uitem As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False)
            ' CStr formats ProcessSetRx with the current culture, so the decimal separator inside
            ' the quotes depends on system settings.
            If Not IsNothing(uitem) Then Return Chr(34) & CStr(uitem.Billing.ProcessSetRx) & Chr(34)
        Else
            Dim uitem As User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), -1)
            If Not IsNothing(uitem) Then Return Chr(34) & CStr(uitem.Billing.ProcessSetRx) & Chr(34)
        End If
        Return """0"""
    End Function

    '''<summary>Получить текущий клиентский лимит {0} на исходящий трафик в Мбит\с</summary>
    ''' <param name="Params">Абонент {0}</param>
    ''' <returns>Текущий клиентский лимит в Мбит\с на исходящий трафик</returns>
    Friend Function API_GetClientCurrentLimitTx(Params() As String, SE As ScriptEngine) As String
        If IsNothing(Params) Then Return """0"""
        If Params.Length <= 0 Then Return """0"""
        If SE.FromRemoveUserTrigger = False Then
            Dim uitem As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False)
            ' This mirrors the Rx getter, reading ProcessSetTx from the live or removed subscriber
            ' depending on the trigger context.
            If Not IsNothing(uitem) Then Return Chr(34) & CStr(uitem.Billing.ProcessSetTx) & Chr(34)
        Else
            Dim uitem As User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), -1)
            If Not IsNothing(uitem) Then Return Chr(34) & CStr(uitem.Billing.ProcessSetTx) & Chr(34)
        End If
        Return """0"""
    End Function


End Module
End Namespace
