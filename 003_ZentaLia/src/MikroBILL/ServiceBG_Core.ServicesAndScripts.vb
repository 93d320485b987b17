' Handles cashier commands that enable or disable delayed fees and reservations, start and stop
' services for a client, and add, edit and remove scripts. Each handler takes the parsed command
' in MyCommand, requires a non-null CIND holding the needed permission, and then branches on
' whether the connection is the API engine, because the two kinds of caller lay out their
' arguments differently. Changes go into shared in-memory objects and MyParams.ScriptsList.
' Afterwards NeedToResend_Services or NeedToResend_Scripts is raised, and the script handlers also
' call UpdTarifsInDB2 and UpdGroupsInDB2. Replies go out through SBG.Send as WAITER or WAITER_BAD,
' usually echoing MyCommand(1) as the request id. Exceptions are logged, and only API engine
' callers get the exception text back.
Imports System.Net.Security
Imports System.Security.Cryptography
Imports System.Xml
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module [ServiceBG_Core]
    ''' <summary>
    ''' Expects MyCommand(1) to hold the new enabled flag and MyCommand(2) onward to hold
    ''' delayed-fee GUIDs, for example {cmd, "True", g1, g2}. GUIDs that match nothing are skipped
    ''' silently. Nothing is sent back on success, whatever the connection type.
    ''' </summary>
    Friend Sub Service_SET_SERVICE_AVAILABLE3(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim i2 As Integer
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        ' Indexes start at 2, so a command of length 2 runs no iterations but
                        ' still raises the resend flag below.
                        For i2 = 2 To MyCommand.Length - 1
                            Dim CurrentAvanspay As DelayedFeeInfo = FindDelayedPayFromGUID(MyCommand(i2))
                            If Not IsNothing(CurrentAvanspay) Then
                                ' The flag is converted from text only after a GUID matches, so a
                                ' value that cannot become a Boolean throws only when there is
                                ' something to change. That exception lands in the catch below.
                                Dim EnabledBUF As Boolean = MyCommand(1)
                                CurrentAvanspay.Enabled = EnabledBUF
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, CurrentAvanspay.GUID, 0, CurrentAvanspay.Name)
                                ' Queues the change as SQL text for later execution instead of
                                ' writing it at once. The in-memory Enabled flag and NeedToSync
                                ' are set in the same pass, so memory, the queued update and sync
                                ' stay together.
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(EnabledBUF) & "' WHERE `guid` = " & CurrentAvanspay.GUID & ";")
                                CurrentAvanspay.NeedToSync = True
                            End If
                        Next
                        ' Set once after the loop whenever the permission check passes, even if no
                        ' GUID matched.
                        NeedToResend_Services = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Only API engine connections are told about the failure; other terminals get no
            ' reply.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Service_SET_SERVICE_AVAILABLE3, except that the GUIDs are resolved through
    ''' FindReservationFromGUID to reservation entries. The update is still queued against the
    ''' `services` table by GUID.
    ''' </summary>
    Friend Sub Service_SET_SERVICE_AVAILABLE4(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim i2 As Integer
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        For i2 = 2 To MyCommand.Length - 1
                            Dim CurrentAvanspay As ReservingInfo = FindReservationFromGUID(MyCommand(i2))
                            If Not IsNothing(CurrentAvanspay) Then
                                Dim EnabledBUF As Boolean = MyCommand(1)
                                CurrentAvanspay.Enabled = EnabledBUF
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, CurrentAvanspay.GUID, 0, CurrentAvanspay.Name)
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(EnabledBUF) & "' WHERE `guid` = " & CurrentAvanspay.GUID & ";")
                                CurrentAvanspay.NeedToSync = True
                            End If
                        Next
                        NeedToResend_Services = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Starts a service for a client. Terminal callers send {id, serviceGUID, userShortGUID}, while
    ''' API engine callers send {id, userShortGUID, serviceGUID}, so positions 2 and 3 are swapped
    ''' between the two paths.
    ''' </summary>
    Friend Sub Service_START_SERVICE(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Try
                If MyCommand.Length > 1 Then
                    If Not IsNothing(CIND) Then
                        ' Terminal path: requests are deduplicated by the id in MyCommand(1) using
                        ' CIND.LastGuids. Each new id is acknowledged with WAITER/True even if the
                        ' client is not found.
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                Dim NoDubl As Boolean = False
                                ' NoDubl stays False for a non-numeric id, so such a request is
                                ' neither processed nor answered.
                                If IsNumeric(MyCommand(1)) Then
                                    NoDubl = CIND.LastGuids.IndexOf(MyCommand(1)) < 0
                                    ' Bounds the history by dropping the oldest 1000 ids once it
                                    ' holds more than 10000. For example, 10001 entries become
                                    ' 9001 before the current id is appended. The duplicate check
                                    ' above runs before this trim.
                                    If CIND.LastGuids.Count > 10000 Then CIND.LastGuids.RemoveRange(0, 1000)
                                End If
                                If NoDubl Then
                                    CIND.LastGuids.Add(MyCommand(1))
                                    Dim CurrentServiceUserIndex As Integer = -1
                                    Dim CurrentServiceUser As User = Nothing
                                    CurrentServiceUser = FindUSRindexFromShortGUID(MyCommand(3), 0, Nothing, CurrentServiceUserIndex)
                                    If Not IsNothing(CurrentServiceUser) Then
                                        ' The Administration permission of the cashier is passed
                                        ' through as the fourth argument. The API path below
                                        ' passes True there.
                                        ProcessServiceEnable(FindServiceIndexFromGUID(MyCommand(2)), CurrentServiceUser, False, CIND.CheckPermission(CashierPermission.Administration), InitiatorType.Cashier, CIND.GUID, False, 0, False, 0)
                                    End If
                                    SBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                End If
                            End If
                        Else
                            ' API path: every outcome gets an explicit reply, either success,
                            ' client not found, service not found, service already active, or no
                            ' permission.
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                Dim CurrentServiceUserIndex As Integer = -1
                                Dim CurrentServiceUser As User = Nothing
                                CurrentServiceUser = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, CurrentServiceUserIndex)
                                If Not IsNothing(CurrentServiceUser) Then
                                    ' Converting the GUID text to Long throws on a non-numeric
                                    ' value, and the inner catch then answers WAITER_BAD with the
                                    ' exception text.
                                    Dim ServiceGUID As Long = MyCommand(3)
                                    ' Refuses the request if any of the client's current services
                                    ' already has this service as its DstGUID, so the same service
                                    ' is never started twice through the API.
                                    For i = CurrentServiceUser.Billing.CurServices.Count - 1 To 0 Step -1
                                        If CurrentServiceUser.Billing.CurServices(i).DstGUID = ServiceGUID Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Service already used by client!")
                                            Exit Sub
                                        End If
                                    Next
                                    Dim ServiceFinded As CustomServiceInfo = FindServiceIndexFromGUID(MyCommand(3))
                                    If Not IsNothing(ServiceFinded) Then
                                        ProcessServiceEnable(ServiceFinded, CurrentServiceUser, False, True, InitiatorType.CashierAPI, CIND.GUID, False, 0, False, 0)
                                        SBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Service not found!")
                                    End If
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!")
                                End If
                            Else
                                ' Strings(1125) is a format string filled with the cashier's login
                                ' to report the missing permission.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), CIND.CashierLogin))
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Stops a service for a client, using the same argument layouts as Service_START_SERVICE. The
    ''' terminal path also carries a Boolean in MyCommand(4) that is passed as the third argument of
    ''' ProcessServiceDisable.
    ''' </summary>
    Friend Sub Service_STOP_SERVICE(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Try
                If MyCommand.Length > 1 Then
                    If Not IsNothing(CIND) Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                ' Unlike the start handler, duplicates are detected here without
                                ' requiring a numeric id. This means non-numeric ids are
                                ' processed, but the history is trimmed only for numeric ones.
                                Dim NoDubl As Boolean = CIND.LastGuids.IndexOf(MyCommand(1)) < 0
                                ' When CheckWaiter returns False, the request is acknowledged as
                                ' successful and nothing is disabled.
                                If Not CheckWaiter(MyCommand(1), CIND) Then
                                    NoDubl = False
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Exit Sub
                                End If
                                If IsNumeric(MyCommand(1)) Then
                                    If CIND.LastGuids.Count > 10000 Then CIND.LastGuids.RemoveRange(0, 1000)
                                End If
                                ' A repeated id gets no reply at all.
                                If NoDubl Then
                                    CIND.LastGuids.Add(MyCommand(1))
                                    Dim CurrentServiceUserIndex As Integer = -1
                                    Dim CurrentServiceUser As User = Nothing
                                    CurrentServiceUser = FindUSRindexFromShortGUID(MyCommand(3), 0, Nothing, CurrentServiceUserIndex)
                                    If Not IsNothing(CurrentServiceUser) Then
                                        ProcessServiceDisable(FindServiceIndexFromGUID(MyCommand(2)), CurrentServiceUser, CBool(MyCommand(4)), True, InitiatorType.Cashier, CIND.GUID, False, False, False, False)
                                    End If
                                    SBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                End If
                            End If
                        Else
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                Dim CurrentServiceUserIndex As Integer = -1
                                Dim CurrentServiceUser As User = Nothing
                                CurrentServiceUser = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, CurrentServiceUserIndex)
                                If Not IsNothing(CurrentServiceUser) Then
                                    Dim ServiceGUID As Long = MyCommand(3)
                                    ' Scans the client's current services from the end and
                                    ' disables on the first one whose DstGUID matches. It then
                                    ' exits, so exactly one disable call is made and one reply is
                                    ' sent.
                                    For i = CurrentServiceUser.Billing.CurServices.Count - 1 To 0 Step -1
                                        If CurrentServiceUser.Billing.CurServices(i).DstGUID = ServiceGUID Then
                                            ProcessServiceDisable(FindServiceIndexFromGUID(ServiceGUID), CurrentServiceUser, False, True, InitiatorType.CashierAPI, CIND.GUID, False, False, False, False)
                                            SBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                            Exit Sub
                                        End If
                                    Next
                                    ' Reached only when no current service of the client matches
                                    ' the requested GUID.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Service not use by client!")
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!")
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), CIND.CashierLogin))
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Adds or replaces a script. Terminal callers send the whole script as XML in MyCommand(1) and
    ''' get no reply. API engine callers send {id, name, text} and get a WAITER acknowledgement.
    ''' </summary>
    Friend Sub Service_ADD_SCRIPT(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                ' The permission check comes before the length check. On failure only API engine
                ' callers are answered.
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                    If MyCommand.Length > 1 Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim NewXMLDoc As New XmlDocument
                            ' Clearing the resolver stops the parser from fetching external DTDs
                            ' or entities while loading the text from the terminal.
                            NewXMLDoc.XmlResolver = Nothing
                            NewXMLDoc.LoadXml(MyCommand(1))
                            ' Only the document's first node is passed to the parser. A null
                            ' result means the XML did not yield a script, and then nothing
                            ' changes.
                            Dim NewScriptBUF As ScriptInfo = SLC2.GetScriptFromXML(NewXMLDoc.FirstChild, False)
                            If Not IsNothing(NewScriptBUF) Then
                                Dim IndexBUF As Integer = -1
                                IndexBUF = FindScriptFromGUID(NewScriptBUF.GUID)
                                ' Works as an upsert keyed by the script GUID: an unknown GUID is
                                ' appended, and a known one replaces the entry at the same index,
                                ' keeping its position in the list.
                                If IndexBUF < 0 Then
                                    WriteActionLog(InitiatorAction.ScriptAdd, InitiatorType.Cashier, CIND.GUID, NewScriptBUF.GUID, 0, NewScriptBUF.Name)
                                    MyParams.ScriptsList.Add(NewScriptBUF)
                                Else
                                    WriteActionLog(InitiatorAction.ScriptEdit, InitiatorType.Cashier, CIND.GUID, NewScriptBUF.GUID, 0, NewScriptBUF.Name)
                                    MyParams.ScriptsList(IndexBUF) = NewScriptBUF
                                End If
                                NeedToResend_Scripts = True
                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                        Else
                            ' The new script's constructor receives a 15-character value from
                            ' GetRandomString over the digits 0 to 9. No lookup checks it against
                            ' existing scripts before the add.
                            Dim NewScript As New ScriptInfo(GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                            If Not IsNothing(NewScript) Then
                                NewScript.Name = MyCommand(2)
                                NewScript.Text = MyCommand(3)
                                MyParams.ScriptsList.Add(NewScript)

                                WriteActionLog(InitiatorAction.ScriptAdd, InitiatorType.CashierAPI, CIND.GUID, NewScript.GUID, 0, NewScript.Name)
                                NeedToResend_Scripts = True

                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End If
                    End If
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Edits a single field of an existing script, and only for API engine callers. The layout is
    ''' {id, scriptGUID, selector, value[, index]}. Other connections and short commands get no
    ''' reply.
    ''' </summary>
    Friend Sub Service_SET_SCRIPT_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                        Dim ScriptFromGUID As ScriptInfo = FindScriptFromGUID2(MyCommand(2))
                        If Not IsNothing(ScriptFromGUID) Then
                            ' Selector values: 0 is the name, 1 is the text, 2 is IgnoreErrors, 3
                            ' and 4 are the scheduler's Enabled flag, 5 is one day and 6 is one
                            ' hour. For example, {id, g, "6", "True", "13"} sets Hours(13) to
                            ' True.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    ScriptFromGUID.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    ScriptFromGUID.Text = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    ScriptFromGUID.IgnoreErrors = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    ScriptFromGUID.Sheduler.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    ScriptFromGUID.Sheduler.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    ' MyCommand(5) selects the element of Days. A missing or
                                    ' out-of-range index throws and is answered as WAITER_BAD by
                                    ' the catch.
                                    ScriptFromGUID.Sheduler.Days(MyCommand(5)) = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    ScriptFromGUID.Sheduler.Hours(MyCommand(5)) = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' Raised after every known or unknown selector once a script is found,
                            ' so clients are refreshed even when nothing changed.
                            NeedToResend_Scripts = True
                        Else
                            ' Sent whenever FindScriptFromGUID2 finds no script for MyCommand(2).
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Cashier not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Removes scripts by GUID. Terminal callers list one or more GUIDs starting at MyCommand(1),
    ''' while API engine callers send {id, scriptGUID}. The database updates and the resend flag run
    ''' whenever the permission check passes.
    ''' </summary>
    Friend Sub Service_REMOVE_SCRIPT(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                    If MyCommand.Length > 1 Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' The index is looked up again for each GUID, so removing an entry
                            ' does not invalidate later lookups, and GUIDs that are repeated or
                            ' unknown are skipped.
                            For i = 1 To MyCommand.Length - 1
                                Dim IndexBUF As Integer = -1
                                IndexBUF = FindScriptFromGUID(MyCommand(i))
                                If IndexBUF > -1 Then
                                    WriteActionLog(InitiatorAction.ScriptRemove, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(IndexBUF).GUID, 0, MyParams.ScriptsList(IndexBUF).Name)
                                    MyParams.ScriptsList.RemoveAt(IndexBUF)
                                End If
                            Next
                        Else
                            Dim IndexBUF As Integer = -1
                            IndexBUF = FindScriptFromGUID(MyCommand(2))
                            If IndexBUF > -1 Then
                                WriteActionLog(InitiatorAction.ScriptRemove, InitiatorType.CashierAPI, CIND.GUID, MyParams.ScriptsList(IndexBUF).GUID, 0, MyParams.ScriptsList(IndexBUF).Name)
                                MyParams.ScriptsList.RemoveAt(IndexBUF)
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End If
                        NeedToResend_Scripts = True
                    End If
                    NeedToResend_Scripts = True
                    UpdTarifsInDB2()
                    UpdGroupsInDB2()
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                Else
                    ' Unlike the add handler, a missing permission is reported to every connection
                    ' type, not only the API engine.
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
End Module
End Namespace
