' Handles two terminal commands: one changes a single field of a custom service, and the other
' adds a tariff or replaces one. A service change is accepted only from API connections. Tariffs
' come either from a console as XML or from an API connection as positional fields. Both handlers
' check the cashier's permission, answer API callers with WAITER or WAITER_BAD tagged with the
' request id from element 1, raise the NeedToResend flags and queue SQL through AddToSQLStack. A
' tariff edit goes further: it rebinds every user on that tariff, rebuilds their RADIUS and remote
' entries, and marks every MikroTik for a queue-tree and address-list sync.
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Settings
Imports Settings.CustomServiceInfo
Imports System.Management
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.ServiceModel
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions.Regex
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports OpenPop.Mime
Imports System.IO.File
Imports System.Threading.Thread

Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient
Imports Settings.Params

Imports ZentaLia.Core_Base
Imports ZentaLia.FindIndexCore
Imports ZentaLia.Core_SLC
Imports MikroTikObjects.MikroTikUTILS

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Sets one field of a custom service found by GUID. Element 2 holds the service GUID, element
    ''' 3 the parameter code (0 to 12) and element 4 the new value. Element 1 is echoed back in
    ''' every reply so the API caller can match it to its request.
    ''' </summary>
    Friend Sub Service_SET_INFORMING_DATA(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            ' Console connections and commands with fewer than two elements get no reply at all,
            ' and the same holds when no cashier is given.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        ' The service is looked up by GUID rather than by position, so a stale
                        ' index on the caller's side cannot hit the wrong service.
                        Dim SI As CustomServiceInfo = FindServiceIndexFromGUID(MyCommand(2))
                        If Not IsNothing(SI) Then
                            ' Each known code assigns element 4 to one property through implicit
                            ' conversion. Text the property type cannot take throws and ends in
                            ' the Catch below, and an earlier case is not undone.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    SI.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    SI.IsVisible = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    SI.Comment = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    ' The separator is rewritten before the implicit conversion,
                                    ' so a money value sent with the separator the server counts
                                    ' as bad still parses. Case 4 does the same.
                                    SI.StartCost = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    SI.PaySize = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    SI.PayTime = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    SI.PayAfterDay2 = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 7
                                    SI.DayOrMonth2 = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 8
                                    SI.PeriodLen = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 9
                                    SI.PartFee = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 10
                                    SI.AutoRecalculate = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 11
                                    SI.PayIfClientStoped = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 12
                                    SI.ServiceFeeDate = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' This is done after every handled code, including an unknown one, so
                            ' cashiers get the service list resent and the service row is stored.
                            NeedToResend_Cashiers = True
                            NeedToResend_Services = True
                            ' The three lists are filled by MakeServiceString; only SQLFields is
                            ' used afterwards, and its parts are joined with spaces into a single
                            ' statement.
                            Dim SQLFields As New List(Of String) : Dim RadIndexes As New List(Of Object) : Dim IndexTypes As New List(Of Integer)
                            ' The stored row is addressed by the service's position in
                            ' MyParams.ClientServices. If the service is not in that list (-1),
                            ' the field is changed in memory but no SQL is queued.
                            Dim InsertPos = MyParams.ClientServices.IndexOf(SI)
                            If InsertPos > -1 Then NW.MakeServiceString(InsertPos, RadIndexes, IndexTypes, SQLFields, True) : If SQLFields.Count > 0 Then AddToSQLStack(String.Join(" ", SQLFields))
                        Else
                            ' A GUID that matches no service leaves all flags and SQL untouched.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Service not found!"})
                        End If
                    Else
                        ' Strings(1125) is a format text, and the cashier's login fills its
                        ' placeholder.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure is logged, but a console gets no message; only API callers receive the
            ' exception text and stack trace with their request id.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Adds a tariff, or replaces one with the same GUID. A console sends the whole tariff as XML
    ''' in element 1, and the change then spreads to users, RADIUS, Skat and routers. An API
    ''' connection sends a name and fields in elements 2 to 13 and can only add. Both paths require
    ''' the ProcessTarifs permission, and on success of the check the configuration is saved at the
    ''' end.
    ''' </summary>
    Friend Sub Service_ADD_TARIFF(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' Every connection that is not the API engine is treated as a console
                        ' sending XML.
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim MyXMLTarifInfo As New System.Xml.XmlDocument
                            ' With no resolver, LoadXml fetches no external DTDs or entities named
                            ' in the incoming text.
                            MyXMLTarifInfo.XmlResolver = Nothing
                            MyXMLTarifInfo.LoadXml(MyCommand(1))
                            ' Only the first child node of the document is read as the tariff. A
                            ' Nothing result skips every step down to the MikroTik loop, but the
                            ' configuration is still saved below.
                            Dim CT As TarifInfo = SLC2.GetTarifFromXML(MyXMLTarifInfo.FirstChild, False, 999)
                            If Not IsNothing(CT) Then
                                Dim TarifIndex As TarifInfo = FindTarifIndexFromGUID(CT.GUID)
                                ' An unknown GUID means a new tariff; a known one means the
                                ' console edited an existing tariff.
                                If IsNothing(TarifIndex) Then
                                    ' The new tariff is linked to the adding cashier and added to
                                    ' that cashier's groups, so the cashier can see and handle it.
                                    ' SendPermissions below then pushes the updated rights to this
                                    ' terminal.
                                    CIND.LinkedObjects.Add(CT.GUID)
                                    CIND.CashierGroups.Add(CT.GUID)
                                    CIND.ProcessCashierGroups()
                                    ' The consoles learn the cashier's new tariff with the cashiers.
                                    NeedToResend_Cashiers = True
                                    WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Cashier, CIND.GUID, CT.GUID, 0, CT.Name)
                                    ' The tariff must be appended before the SQL is built, because
                                    ' Count - 1 below has to point at it.
                                    MyParams.Tarifs.Add(CT)
                                    SBG.SendPermissions(ConnectedTerminal)
                                    UpdateUserSideTariff(CT)
                                    Dim SQLCommand As New List(Of String)
                                    Dim TP1 As New List(Of Object)
                                    Dim TP2 As New List(Of Integer)
                                    ' Count - 1 is the tariff just appended by Add, and
                                    ' CheckArchivePos runs only after this. Only the first two
                                    ' statements collected from both builders are queued, and a
                                    ' failure while queuing is logged without stopping the add.
                                    NW.MakeTarifString(MyParams.Tarifs.Count - 1, TP1, TP2, SQLCommand, True)
                                    NW.MakeTarifString2(CT, SQLCommand)
                                    Try
                                        If SQLCommand.Count > 0 Then AddToSQLStack(SQLCommand(0))
                                        If SQLCommand.Count > 1 Then AddToSQLStack(SQLCommand(1))
                                    Catch ass As Exception
                                        ErrorToLog(ass)
                                    End Try
                                    ' The archive stays last, as after the tariff window's add.
                                    CheckArchivePos()
                                Else 'возможно изменен профиль скорости на клиентских правилах, и надо подстроить всех клиентов, кто использует этот тариф
                                    WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.Cashier, CIND.GUID, CT.GUID, 0, CT.Name)
                                    ' The position is looked up separately because the replacement
                                    ' has to be written into the list slot. If no slot is found,
                                    ' the list is not changed, but users holding this GUID are
                                    ' still rebound below.
                                    Dim TarifIndex2 As Integer = FindTarifIndexFromGUID2(TarifIndex.GUID)
                                    Dim NeedResetConnection As Boolean = False
                                    If TarifIndex2 > -1 Then
                                        MyParams.Tarifs(TarifIndex2).UpdatedSkatProfile = False
                                        ' A change in the caller-id use or mode is remembered
                                        ' here, so that dial-in users' PPP secrets are rewritten
                                        ' below.
                                        NeedResetConnection = (CT.UseCallerID <> MyParams.Tarifs(TarifIndex2).UseCallerID) Or (CT.CallerIDMode <> MyParams.Tarifs(TarifIndex2).CallerIDMode)
                                        Dim CheckPPPProfile As Boolean = False
                                        ' If either PPP profile differs, the credentials of every
                                        ' IP_MAC entry of the tariff's users are refreshed below.
                                        If MyParams.Tarifs(TarifIndex2).PPPprofile <> CT.PPPprofile Or MyParams.Tarifs(TarifIndex2).PPPprofile2 <> CT.PPPprofile2 Then CheckPPPProfile = True
                                        ' These values are copied from the stored tariff, so the
                                        ' replacement keeps its user list and PCQ ids instead of
                                        ' whatever the parsed XML held.
                                        CT.UsersFromTarif = MyParams.Tarifs(TarifIndex2).UsersFromTarif
                                        CT.PCQ_Blocled_DOWN_ID = MyParams.Tarifs(TarifIndex2).PCQ_Blocled_DOWN_ID
                                        CT.PCQ_Blocled_UP_ID = MyParams.Tarifs(TarifIndex2).PCQ_Blocled_UP_ID
                                        CT.PCQ_Credit_DOWN_ID = MyParams.Tarifs(TarifIndex2).PCQ_Credit_DOWN_ID
                                        CT.PCQ_Credit_UP_ID = MyParams.Tarifs(TarifIndex2).PCQ_Credit_UP_ID
                                        CT.PCQ_DOWN_ID = MyParams.Tarifs(TarifIndex2).PCQ_DOWN_ID
                                        CT.PCQ_Turbo_DOWN_ID = MyParams.Tarifs(TarifIndex2).PCQ_Turbo_DOWN_ID
                                        CT.PCQ_Turbo_UP_ID = MyParams.Tarifs(TarifIndex2).PCQ_Turbo_UP_ID
                                        CT.PCQ_UP_ID = MyParams.Tarifs(TarifIndex2).PCQ_UP_ID
                                        Dim CheckSKAT_DPI As Boolean = MyParams.Tarifs(TarifIndex2).SKAT_DPI_Name <> CT.SKAT_DPI_Name
                                        ' The old DPI name is kept before the replacement, because
                                        ' the Skat removal below must use the name under which
                                        ' users were registered.
                                        Dim OldSKAT_DPI_Name As String = MyParams.Tarifs(TarifIndex2).SKAT_DPI_Name

                                        ' The new object takes the old one's slot, so the list
                                        ' order and the index used for SQL stay the same.
                                        MyParams.Tarifs(TarifIndex2) = CT
                                        UpdateUserSideTariff(CT)
                                        If CheckSKAT_DPI Then
                                            'у нас изменились настройки DPI в Skat, необходимо изменить их у всех клиентов на строне Skat
                                            If MyParams.SkatSyncEnabled Then
                                                ' The removal uses the old name and the update the
                                                ' current tariff. The loop runs over every user in
                                                ' UsersArray, not only users of this tariff.
                                                For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                                    RemoveUserFromSkat(UsersArray(i), OldSKAT_DPI_Name)
                                                    UpdateUserInSkat(UsersArray(i))
                                                Next
                                            End If
                                        End If
                                        If CheckPPPProfile = True Then
                                            Try
                                                ' The users are taken from the list copied from the
                                                ' old tariff. An error stops the refresh for the
                                                ' remaining users, but it is logged and the edit
                                                ' goes on.
                                                For j As Integer = CT.UsersFromTarif.Count - 1 To 0 Step -1
                                                    Dim L As User = CT.UsersFromTarif(j)
                                                    For i As Integer = L.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                        Dim G As IP_MAC_Info = L.Autorize.IP_MAC(i)
                                                        G.RefreshCrendentials()
                                                    Next
                                                Next
                                            Catch ex As Exception
                                                ErrorToLog(ex)
                                            End Try
                                        End If
                                        Dim SQLCommand As New List(Of String)
                                        Dim TP1 As New List(Of Object)
                                        Dim TP2 As New List(Of Integer)
                                        ' The row is built from the slot index that now holds the
                                        ' replacement, so the stored tariff row is updated rather
                                        ' than a new one added.
                                        NW.MakeTarifString(TarifIndex2, TP1, TP2, SQLCommand, True)
                                        NW.MakeTarifString2(CT, SQLCommand)
                                        Try
                                            If SQLCommand.Count > 0 Then AddToSQLStack(SQLCommand(0))
                                            If SQLCommand.Count > 1 Then AddToSQLStack(SQLCommand(1))
                                        Catch ass As Exception
                                            ErrorToLog(ass)
                                        End Try
                                    End If
                                    ' Runs on every edit, even when no list slot was found.
                                    Trigger_TariffEdited(CT)
                                    For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                        Dim curUser As User = UsersArray(i)
                                        ' Users are matched by GUID, because their Billing.Tarif
                                        ' still points at the old object.
                                        If curUser.Billing.Tarif.GUID = CT.GUID Then
                                            ' The user is removed from RADIUS while still on the
                                            ' old tariff and inserted again further down, after
                                            ' the new tariff and its fees have been applied.
                                            ClearUserInRADIUS(curUser)

                                            curUser.Billing.Tarif = CT
                                            curUser.Billing.NeedToUpdateSpeedLimits = True
                                            ' Only dial-in users need this step, and only when the
                                            ' caller-id settings changed.
                                            If curUser.Autorize.DialIn And NeedResetConnection Then
                                                For j As Integer = curUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                    Dim CM As IP_MAC_Info = curUser.Autorize.IP_MAC(j)
                                                    ' Mode 0 copies the IP and mode 1 the MAC. Any other
                                                    ' mode leaves the caller id unchanged, and turning
                                                    ' caller id off clears it.
                                                    If CT.UseCallerID Then
                                                        Select Case CT.CallerIDMode
                                                            Case 0 ' caller id = IP
                                                                CM.CallerID = CM.IP
                                                            Case 1 ' caller id = MAC
                                                                CM.CallerID = CM.MAC
                                                        End Select
                                                    Else
                                                        CM.CallerID = ""
                                                    End If
                                                Next
                                                ' A PPP secret change is queued for every IP_MAC
                                                ' entry on every MikroTik, whether or not that
                                                ' router serves the user.
                                                For k As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                                    Dim MyMT As MikroTikObjects = MyParams.MTikObjects(k)
                                                    For j As Integer = curUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                        Dim CM As IP_MAC_Info = curUser.Autorize.IP_MAC(j)
                                                        Dim UA As New DelayedAction2(Nothing, CM, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Change)
                                                        AddToActionStack(UA, MyMT)
                                                    Next
                                                Next
                                            End If

                                            ' Copies are passed to the unblock and fee checks, so
                                            ' whatever those checks do with the lists touches the
                                            ' copies, not the user's own lists.
                                            Dim DaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                            Dim DaysInLastMonthWithPositiveBallance2 As New List(Of Date)
                                            DaysInLastMonthWithNegativeBallance2.AddRange(curUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                            DaysInLastMonthWithPositiveBallance2.AddRange(curUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                            ' Only a user blocked for lack of money is tried for
                                            ' unblocking, and only when the new tariff takes its
                                            ' fee in advance.
                                            If curUser.Billing.BlockReason = BlockReasonInfo.NoMoneyToFee And curUser.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then CheckUnblock(curUser, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)

                                            ' The tariff fee is checked against the new tariff,
                                            ' and then each current service whose payment comes
                                            ' with the fee is checked too. Services with no target
                                            ' are skipped.
                                            BG_Fee.CheckTariffFeeExist(curUser, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False)

                                            For k As Integer = curUser.Billing.CurServices.Count - 1 To 0 Step -1
                                                Dim CT_CSI As CurServiceInfo = curUser.Billing.CurServices(k)
                                                Dim CT_SI As CustomServiceInfo = CT_CSI.DstService
                                                If Not IsNothing(CT_SI) Then
                                                    If CT_SI.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.WithFee Then BG_Fee.CheckServiceFeeExist(curUser, CT_SI, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                                                End If
                                            Next
                                            ' The user is inserted into RADIUS again and updated
                                            ' in REMOTE with the new tariff and balance, and the
                                            ' recommendations are marked for recalculation.
                                            InsertUserToRADIUS(curUser)
                                            UpdateUserInREMOTE(curUser)
                                            curUser.Billing.NeedToUpdateRecomendations = True
                                        End If
                                    Next
                                End If
                                ' Runs after both the add and the edit: limits are recalculated
                                ' and the tariff list is sent to consoles again.
                                BG_Worker.CalculateLimits()
                                NeedToResend_Tarifs = True
                                For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MT As MikroTikObjects = MyParams.MTikObjects(i)
                                    ' A router with no sync state gets one with its own
                                    ' controller, so every router can take the request.
                                    If IsNothing(MT.MT_Sync) Then MT.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MT)}
                                    If Not IsNothing(MT.MT_Sync) Then
                                        ' Each sync action is added only once, even when several
                                        ' edits arrive before a sync runs. NeedToSync then starts
                                        ' the sync.
                                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then
                                            MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                                        End If
                                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                            MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                        End If
                                        MT.NeedToSync = True
                                    End If
                                Next
                            End If
                        Else
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                ' On the API path, the tariff is looked up by name in element 2,
                                ' so names stay unique here but GUIDs are made on the server.
                                Dim TarifIndex As TarifInfo = FindTarifIndex(MyCommand(2))
                                If IsNothing(TarifIndex) Then
                                    ' A name not yet in use creates the tariff. The money fields
                                    ' get their separator rewritten, DefaultBallanceOption is True
                                    ' only when element 9 is 0, and the last two fields are cast
                                    ' from their numeric text to the enums.
                                    TarifIndex = New TarifInfo With {.GUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}),
                                                                    .Name = MyCommand(2),
                                                                    .TrafficCost = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator),
                                                                    .TrafficCostOut = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator),
                                                                    .TopRx = MyCommand(5),
                                                                    .TopTx = MyCommand(6),
                                                                    .Credit = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator),
                                                                    .DefaultBallance = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator),
                                                                    .DefaultBallanceOption = (CInt(MyCommand(9)) = 0),
                                                                    .DayCost = MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator),
                                                                    .PortPay = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator),
                                                                    .PayTime = CType(MyCommand(12), PayTimeInfo),
                                                                    .DayOrMonthCost = CType(MyCommand(13), TarifInfo.TariffPaymentType)}
                                    ' The tariff joins the cashier's groups, as the console's add does, so the
                                    ' link is saved and the cashier's consoles are sent it.
                                    CIND.CashierGroups.Add(TarifIndex.GUID)
                                    CIND.ProcessCashierGroups()
                                    WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.CashierAPI, CIND.GUID, TarifIndex.GUID, 0, TarifIndex.Name)
                                    MyParams.Tarifs.Add(TarifIndex)
                                    ' The archive stays last, as after the tariff window's add.
                                    CheckArchivePos()

                                    Dim SQLCommand As New List(Of String)
                                    NW.MakeTarifString2(TarifIndex, SQLCommand)
                                    ' Only the last statement from MakeTarifString2 is queued;
                                    ' unlike the console path, MakeTarifString is not called here.
                                    If SQLCommand.Count > 0 Then AddToSQLStack(SQLCommand(SQLCommand.Count - 1))
                                    SQLCommand.Clear()
                                    SQLCommand = Nothing

                                    ' Permissions are pushed before the WAITER reply, and the
                                    ' user-side tariff is updated after it. Unlike the console
                                    ' path, no limit recalculation or MikroTik sync follows.
                                    SBG.SendPermissions(ConnectedTerminal)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    UpdateUserSideTariff(TarifIndex)
                                Else
                                    ' A name already in use is refused, and nothing is added.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Tariff with name '{0}' already exist!", MyCommand(2))})
                                End If
                            End If
                        End If
                        ' Tariffs are kept in the configuration only: it is saved at once, as a change of
                        ' the settings is, so a tariff outlives a stop that comes before the next timed save.
                        SLC.SaveCFG(True)
                    Else
                        ' A console without the permission gets no answer; only an API caller is
                        ' told, with the same message as for services.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Everything the edit changed before the failure stays in place; the error is logged,
            ' and only API callers get the text and stack trace.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
