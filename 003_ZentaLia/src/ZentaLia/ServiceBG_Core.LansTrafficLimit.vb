' Two service command handlers that change shared settings in MyParams. Service_ADD_LANS_LIST
' reads a LAN list from XML and adds or replaces it in MyParams.LansList. It then queues a {new
' name, previous name, text, GUID} entry on each linked, enabled MikroTikObjects entry and marks
' those entries for a LAN-list-only sync. Service_SET_TRAFFIC_LIMIT writes one day or month
' traffic-limit field on a client or a tariff and answers with WAITER or WAITER_BAD. In the first
' handler the list is stored, the action is logged and host resolution is started before anything
' is queued. The sync flags and NeedToResend_Lans are set last.
Imports System
Imports System.Runtime.InteropServices
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Web.HttpUtility


Imports MySql.Data.MySqlClient

Imports ZentaLia.Settings
Imports ZentaLia.Core_Base
Imports ZentaLia.ZentaLia_Core

Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Stores or replaces a LAN list and queues its change for connected MikroTikObjects entries.
    ''' Nothing is sent on success. A missing cashier, a missing ProcessLanLists permission, a
    ''' one-element command or an XML that yields no list all end the call with no reply. Only the
    ''' catch replies, and only to API_Engine terminals.
    ''' </summary>
    Friend Sub Service_ADD_LANS_LIST(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessLanLists) = True Then
                    If MyCommand.Length > 1 Then
                        Dim MSG As New Xml.XmlDocument
                        ' Malformed XML makes LoadXml throw, so the catch logs the error and
                        ' replies with WAITER_BAD.
                        MSG.LoadXml(MyCommand(1))
                        Dim LinkedToTik As New List(Of Long)
                        ' The list is built from the first child node. LinkedToTik starts empty
                        ' and is handed to the parser, and whatever the parser leaves in it is
                        ' used later as a second set of connection GUIDs to queue for.
                        Dim DLst As LanListInfo = SLC2.GetLanListFromXML(MSG.FirstChild, , LinkedToTik)
                        If Not IsNothing(DLst) Then
                            ' Lists are matched by GUID, not by name. A result of -1 means the
                            ' GUID is new and the list will be appended.
                            Dim LanIndex As Integer = FindLanIndexFromGUID(DLst.GUID)
                            ' For a bad-hosts list that replaces a stored one, the stored text and
                            ' IP ranges are carried over, so any text in the incoming XML is
                            ' dropped. A new bad-hosts list keeps what the XML gave. Any other
                            ' list goes through ProcessBad instead.
                            If DLst.IsBadHosts = True Then
                                If LanIndex > -1 Then
                                    DLst.LanText = MyParams.LansList(LanIndex).LanText
                                    DLst.IpRanges = MyParams.LansList(LanIndex).IpRanges
                                End If
                            Else
                                DLst.ProcessBad()
                            End If

                            ' The add array holds {new name, previous name, text, GUID as text},
                            ' and every queued entry below is built from it. For example, renaming
                            ' stored list "A" to "B" gives {"B", "A", text, guid}. A new list
                            ' repeats its own name in both slots.
                            Dim add() As String = {}
                            If LanIndex < 0 Then
                                add = {DLst.Name, DLst.Name, DLst.LanText, CStr(DLst.GUID)}
                                ' The action log entry is written before the list is stored, for
                                ' both the add and the edit case.
                                WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Cashier, CIND.GUID, DLst.GUID, , DLst.Name)
                                MyParams.LansList.Add(DLst)
                            Else
                                WriteActionLog(InitiatorAction.LanListEdit, InitiatorType.Cashier, CIND.GUID, DLst.GUID, , DLst.Name)
                                add = {DLst.Name, MyParams.LansList(LanIndex).Name, DLst.LanText, CStr(DLst.GUID)}
                                ' An edit replaces the stored object at its existing index, so the
                                ' order of LansList is kept.
                                MyParams.LansList(LanIndex) = DLst
                            End If

                            ' LastRefHostIPs is cleared before CheckToResolveHosts is called.
                            MyParams.LastRefHostIPs = Nothing
                            BG_Worker.CheckToResolveHosts()

                            ' Collects each object that received the OnlyLansLists action, at most
                            ' once each, so that NeedToSync can be set at the end.
                            Dim sbgs As New List(Of MikroTikObjects)
                            ' The body never uses a, so each pass repeats the same scan. From the
                            ' second pass on, the entry queued earlier matches add(0) and is only
                            ' rewritten, so no duplicates appear. An empty DLst.LinkedToTik skips
                            ' this whole block.
                            For a As Integer = DLst.LinkedToTik.Count - 1 To 0 Step -1
                                For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim mt_o As MikroTikObjects = MyParams.MTikObjects(i)
                                    ' Every object scanned gets sync state here, linked or not.
                                    ' Because of that, the MT_Sync test further down always passes
                                    ' in this loop.
                                    If IsNothing(mt_o.MT_Sync) Then
                                        mt_o.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(mt_o)}
                                    End If


                                    Dim conn As Connection = mt_o.MyConnection
                                    If Not IsNothing(conn) Then
                                        If conn.Enabled = True Then
                                            ' A connection qualifies if its own GUID is in
                                            ' DLst.LinkedToTik. If the fixed value 12211221122112
                                            ' is in that list, every enabled connection qualifies.
                                            If DLst.LinkedToTik.IndexOf(conn.GUID) > -1 Or DLst.LinkedToTik.IndexOf(12211221122112L) > -1 Then
                                                Dim reccount As Integer = mt_o.Mikro.LansListToEdit.Count - 1
                                                ' Searches the pending queue backwards for an entry
                                                ' whose first field equals the new name.
                                                For rc = reccount To 0 Step -1
                                                    ' An entry already queued under the new name keeps its
                                                    ' old name and takes the newer text; nothing is added.
                                                    If mt_o.Mikro.LansListToEdit(rc)(0) = add(0) Then
                                                        mt_o.Mikro.LansListToEdit(rc) = {add(0), mt_o.Mikro.LansListToEdit(rc)(1), If(DLst.IsBadHosts = True, DLst.LanText, add(2)), add(3)}
                                                        ' Leaving through SkipTik also skips the sync flag
                                                        ' and sbgs. An object reached only through this
                                                        ' match is therefore not marked by this call.
                                                        GoTo SkipTik
                                                    End If
                                                Next
                                                ' Both text choices read DLst.LanText. add(2) is the
                                                ' value captured when add was built, while the
                                                ' bad-hosts case reads the current value.
                                                mt_o.Mikro.LansListToEdit.Add({add(0), add(1), If(DLst.IsBadHosts = True, DLst.LanText, add(2)), add(3)})
                                                If IsNothing(mt_o.MT_Sync) = False Then
                                                    ' OnlyLansLists is added at most once, however many
                                                    ' lists are queued for the object.
                                                    If mt_o.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then
                                                        mt_o.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                                    End If
                                                    If sbgs.IndexOf(mt_o) < 0 Then sbgs.Add(mt_o)
                                                End If
SkipTik:
                                            End If
                                        End If
                                    End If
                                Next
                            Next

                            ' The fixed value in the parser-filled list is expanded into every
                            ' connection GUID in ConnectParams. Remove drops only the first
                            ' occurrence. The descending loop appends the GUIDs in reverse order.
                            If LinkedToTik.IndexOf(12211221122112L) > -1 Then
                                LinkedToTik.Remove(12211221122112L)
                                For c As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    Dim conn = MyParams.ConnectParams(c)
                                    LinkedToTik.Add(conn.GUID)
                                Next
                            End If

                            For l As Integer = LinkedToTik.Count - 1 To 0 Step -1
                                ' Connections already in DLst.LinkedToTik were handled by the
                                ' first loop and are skipped here. A connection reached through
                                ' the fixed value in the first loop can still arrive here, and its
                                ' entry then merges through the name match.
                                If DLst.LinkedToTik.IndexOf(LinkedToTik(l)) < 0 Then
                                    ' The connection record found by GUID is checked for Enabled
                                    ' first. The MikroTikObjects entry is looked up separately,
                                    ' and if either lookup returns Nothing the GUID is skipped.
                                    Dim Fconn = FindTikIndexFromGUID2(LinkedToTik(l))
                                    If Not IsNothing(Fconn) Then
                                        If Fconn.Enabled = True Then
                                            Dim mt_o = FindTikIndexFromGUID3(LinkedToTik(l))
                                            If Not IsNothing(mt_o) Then
                                                Dim reccount As Integer = mt_o.Mikro.LansListToEdit.Count - 1
                                                For rc = reccount To 0 Step -1
                                                    If mt_o.Mikro.LansListToEdit(rc)(0) = add(0) Then
                                                        mt_o.Mikro.LansListToEdit(rc) = {add(0), mt_o.Mikro.LansListToEdit(rc)(1), If(DLst.IsBadHosts = True, DLst.LanText, add(2)), add(3)}
                                                        GoTo SkipLinked
                                                    End If
                                                Next
                                                ' The entry takes the same shape as in the first
                                                ' loop: new name, previous name, text, GUID.
                                                mt_o.Mikro.LansListToEdit.Add({add(0), add(1), If(DLst.IsBadHosts = True, DLst.LanText, add(2)), add(3)})
                                                ' Unlike the first loop, no sync state is created
                                                ' here. An object without MT_Sync keeps the queued
                                                ' entry but gets no flag and no place in sbgs.
                                                If IsNothing(mt_o.MT_Sync) = False Then
                                                    If mt_o.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then
                                                        mt_o.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                                    End If
                                                    If sbgs.IndexOf(mt_o) < 0 Then sbgs.Add(mt_o)
                                                End If
SkipLinked:
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            For Each mt_o In sbgs
                                ' Every object in sbgs was given OnlyLansLists before being added,
                                ' so this test holds for each of them.
                                If mt_o.MT_Sync.OnlyActionList.Count > 0 Then
                                    mt_o.NeedToSync = True
                                End If
                            Next

                            ' This is set whenever a list was parsed and stored, even when no
                            ' MikroTikObjects entry was queued.
                            NeedToResend_Lans = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' MyCommand(1) is echoed back with the message and the stack trace, joined by
                ' NewLineConst. Other terminal types get only the log entry.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets one day or month traffic field on a client or a tariff for an API terminal; other
    ''' terminal types get no processing and no reply. Arguments: 1 is echoed first in every reply,
    ''' 2 is the target (0 client, 1 tariff), 3 its id, 4 the detail type, 5 the field, 6 the value.
    ''' Parse errors in arguments 2 to 6 fall to the catch, which logs them and sends WAITER_BAD.
    ''' </summary>
    Friend Sub Service_SET_TRAFFIC_LIMIT(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' A missing cashier ends the call with no reply.
                If Not IsNothing(CIND) Then
                    ' Non-numeric text makes CInt throw and falls to the catch. A value such as
                    ' "2" or "-1" passes the conversion but is rejected just below.
                    Dim tl_type = CInt(MyCommand(2))
                    If tl_type < 0 Or tl_type > 1 Then
                        'Bad traffic limit type
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad object type!"})
                        ' Exit Sub inside Try returns at once, so no log is written and no other
                        ' reply is sent.
                        Exit Sub
                    End If
                    If tl_type = 0 Then
                        ' Clients need EditClient. The tariff branch checks ProcessTarifs instead.
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim CIO As Long = CLng(MyCommand(3))
                            ' Clients are looked up by short GUID. Tariffs are looked up by full
                            ' GUID further down.
                            Dim USR As User = FindUSRindexFromShortGUID(CIO)
                            If Not IsNothing(USR) Then
                                ' The edit is logged after the value is applied, and only for a
                                ' known detail and field. The tariff branch writes no action log.
                                Select Case CInt(MyCommand(4)) 'DetailType 
                                    Case TypeOfDetail.Day
                                        Select Case CInt(MyCommand(5)) 'LimitType 
                                            Case DayLimitTypes.DayLimit
                                                ' The value is parsed directly as Decimal, so all
                                                ' significant digits are kept.
                                                USR.DayTrafLimits.MaxDayTraffic = CDec(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                ' Every successful field write replies WAITER with
                                                ' the echo and CStr(True), which is the text "True".
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.RxLimit
                                                ' The Rx and Tx step and minimum fields convert with
                                                ' CSng and the current culture only. The limit and
                                                ' priority fields first replace BadDecimalSeparator
                                                ' with GoodDecimalSeparator.
                                                USR.DayTrafLimits.StepRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.TxLimit
                                                USR.DayTrafLimits.StepTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.PriorityLimit
                                                USR.DayTrafLimits.StepPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.MinStepedTrafficLimit_Rx
                                                USR.DayTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.MinStepedTrafficLimit_Tx
                                                USR.DayTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.MinStepedturnOffTrafficOnLimitZero
                                                USR.DayTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.TurnOffClientOnLimitZero
                                                ' CBool accepts "True" or "False", or numeric text
                                                ' where zero is False and any other number is True.
                                                ' Other text throws into the catch.
                                                USR.DayTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.Start_Time
                                                ' The value must be integer text; CLng throws on
                                                ' anything else and the catch replies WAITER_BAD.
                                                USR.DayTrafLimits.CurDayStart = DateFromBinary(CLng(MyCommand(6)))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            ' An unknown field is reported and not logged.
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad traffic limit parameter!"})
                                        End Select
                                    ' The month fields mirror the day fields. The one extra is
                                    ' ResetTrafficOn1stDayInMonth, which has no day counterpart.
                                    Case TypeOfDetail.Month
                                        Select Case CInt(MyCommand(5)) 'LimitType
                                            Case MonthLimitTypes.MonthLimit
                                                USR.MonthTrafLimits.MaxMonthTraffic = CDec(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.RxLimit
                                                USR.MonthTrafLimits.StepRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.TxLimit
                                                USR.MonthTrafLimits.StepTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.PriorityLimit
                                                USR.MonthTrafLimits.StepPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.MinStepedTrafficLimit_Rx
                                                USR.MonthTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.MinStepedTrafficLimit_Tx
                                                USR.MonthTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.MinStepedturnOffTrafficOnLimitZero
                                                USR.MonthTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            ' This month-only flag goes through CBool like
                                            ' BlockOnZero.
                                            Case MonthLimitTypes.ResetTrafficOnFirstDay
                                                USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.TurnOffClientOnLimitZero
                                                USR.MonthTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.Start_Time
                                                USR.MonthTrafLimits.CurMonthStart = DateFromBinary(CLng(MyCommand(6)))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad traffic limit parameter!"})
                                        End Select
                                    Case Else
                                        ' An unknown detail code is answered as a bad type, while
                                        ' an unknown field code inside a known detail is answered
                                        ' as a bad parameter.
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad traffic limit type!"})
                                End Select
                                ' The test is a numeric range from 0 up to the Start_Time value,
                                ' not the Case list itself. A field number inside that range is
                                ' logged even if no Case handled it. If a conversion above threw,
                                ' the catch runs and this line is never reached.
                                If (CInt(MyCommand(4)) = TypeOfDetail.Day AndAlso CInt(MyCommand(5)) >= 0 AndAlso CInt(MyCommand(5)) <= DayLimitTypes.Start_Time) OrElse (CInt(MyCommand(4)) = TypeOfDetail.Month AndAlso CInt(MyCommand(5)) >= 0 AndAlso CInt(MyCommand(5)) <= MonthLimitTypes.Start_Time) Then WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USR.Autorize.ShortGUID, , USR.Autorize.Client)
                            Else
                                ' An unknown client gets this reply, and no log entry is written.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            ' The denial text is format string 1125 filled with the cashier's
                            ' login. The tariff branch sends the same text.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If

                    ElseIf tl_type = 1 Then
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            ' Tariffs take the same detail and field codes as clients and write to
                            ' the tariff's own DayTrafLimits and MonthTrafLimits.
                            Dim TL As TarifInfo = FindTarifIndexFromGUID(CLng(MyCommand(3)))
                            If Not IsNothing(TL) Then
                                Select Case CInt(MyCommand(4)) 'DetailType 
                                    Case TypeOfDetail.Day
                                        Select Case CInt(MyCommand(5)) 'LimitType 
                                            Case DayLimitTypes.DayLimit
                                                ' Parsed directly as Decimal, as for clients.
                                                TL.DayTrafLimits.MaxDayTraffic = CDec(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.RxLimit
                                                TL.DayTrafLimits.StepRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.TxLimit
                                                TL.DayTrafLimits.StepTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.PriorityLimit
                                                TL.DayTrafLimits.StepPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.MinStepedTrafficLimit_Rx
                                                TL.DayTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.MinStepedTrafficLimit_Tx
                                                TL.DayTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.MinStepedturnOffTrafficOnLimitZero
                                                TL.DayTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            ' On a tariff this sets BlockOnZero on the tariff's
                                            ' day limits, not on any client.
                                            Case DayLimitTypes.TurnOffClientOnLimitZero
                                                TL.DayTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case DayLimitTypes.Start_Time
                                                TL.DayTrafLimits.CurDayStart = DateFromBinary(CLng(MyCommand(6)))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad traffic limit parameter!"})
                                        End Select
                                    Case TypeOfDetail.Month
                                        Select Case CInt(MyCommand(5)) 'LimitType
                                            Case MonthLimitTypes.MonthLimit
                                                ' The month limit is parsed as Decimal after the
                                                ' separator replacement, as in the client branch.
                                                TL.MonthTrafLimits.MaxMonthTraffic = CDec(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.RxLimit
                                                TL.MonthTrafLimits.StepRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.TxLimit
                                                TL.MonthTrafLimits.StepTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.PriorityLimit
                                                TL.MonthTrafLimits.StepPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.MinStepedTrafficLimit_Rx
                                                TL.MonthTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.MinStepedTrafficLimit_Tx
                                                TL.MonthTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.MinStepedturnOffTrafficOnLimitZero
                                                TL.MonthTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.ResetTrafficOnFirstDay
                                                TL.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.TurnOffClientOnLimitZero
                                                TL.MonthTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case MonthLimitTypes.Start_Time
                                                TL.MonthTrafLimits.CurMonthStart = DateFromBinary(CLng(MyCommand(6)))
                                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad traffic limit parameter!"})
                                        End Select
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad traffic limit type!"})
                                End Select
                            Else
                                ' An unknown tariff GUID gets this reply. A GUID that is not
                                ' numeric throws in CLng instead and reaches the catch.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Tariff not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' The length check guards the echo of MyCommand(1). Unlike Service_ADD_LANS_LIST, only
            ' the exception message is sent, without the stack trace.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso MyCommand.Length > 1 Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message})
        End Try
    End Sub

End Module
End Namespace
