Imports System.Threading

' Client start and unblock, payments in the money list, cashiers of admins and masters, and the
' background core's small helpers and switches.
Partial Module Core

    ''' <summary>
    ''' Start switches of the background core: the part they name does not run.
    ''' </summary>
    Friend NO_DB1 As Boolean
    Friend NO_SCRIPT As Boolean
    Friend NO_PING As Boolean
    Friend NO_CHECK_SERVICES As Boolean
    Friend NO_PROCESS_AD As Boolean
    ''' <summary>
    ''' Scripts of large installations run on the new engine (set by the state monitor).
    ''' </summary>
    Friend NEW_SCRIPTS_ENGINE As Boolean
    ''' <summary>
    ''' The last pass of the fee monitor.
    ''' </summary>
    Friend LastFeeMonitorTick As Date = Date.MinValue
    ''' <summary>
    ''' The last time a backup found no time to run.
    ''' </summary>
    Friend LastNoTimeToBackup As Date = Date.MinValue
    ''' <summary>
    ''' A client's login was found on a running agent (set by the state monitor).
    ''' </summary>
    Friend UsersOnAgentFinded As Boolean
    ''' <summary>
    ''' Some service is linked to a router (set by the state monitor).
    ''' </summary>
    Friend ServicesWithLinkToTik As Boolean

    ''' <summary>
    ''' The flow collectors the program runs.
    ''' </summary>
    Friend ReadOnly Property FlowThreadController As List(Of FlowMonitor_new)
        Get
            Return New List(Of FlowMonitor_new) From {FlowListeners}
        End Get
    End Property

    ''' <summary>
    ''' How many worker threads the machine runs at once: the processor count times PerCPU.
    ''' </summary>
    Friend Function Get_THREADS_CPU_COUNT(PerCPU As Integer) As Integer
        Return Math.Max(1, Environment.ProcessorCount * PerCPU)
    End Function

    ''' <summary>
    ''' Makes a newly added (or restored) client work: it joins the quick search, its state,
    ''' stop date and speed are worked out, and with SyncNow its services are set up at once; the
    ''' console's main list is filled again and the consoles' state pass goes at once, so he shows
    ''' in their lists at once.
    ''' </summary>
    Friend Sub InitUser(Usr As User, Optional SyncNow As Boolean = False, Optional NoServices As Boolean = False, Optional Terminal As Object = Nothing)
        Try
            If IsNothing(Usr) Then Exit Sub
            JsonConversionExtensions.InitNewSearchUser(Usr)
            Usr.Billing.NeedToUpdateRecomendations = True
            Usr.Billing.NeedToUpdateSpeedLimits = True
            ProcessUserState(Usr)
            ProcessStopDate(Usr, Now)
            If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
            If Not IsNothing(SVC_States_Thread_Obj) Then SVC_States_Thread_Obj.LastSendUsersStates = Date.MinValue
            If SyncNow And Not NoServices Then
                For Each CS As CurServiceInfo In Usr.Billing.CurServices.ToArray
                    CS.Parent = Usr
                    CS.ProsessServiceStatus()
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A client blocked for lack of money whose balance and credit now cover the next fee is
    ''' started again.
    ''' </summary>
    Friend Sub CheckUnblock(Usr As User, NegativeDays As List(Of Date), PositiveDays As List(Of Date))
        Try
            If Not Usr.Billing.BlockedWithNoMoney Then Exit Sub
            Dim Fee = GetPersonalFeeSize(Usr, Nothing, Now, Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth)
            Dim Need As Decimal = If(Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee, Fee(0) + Fee(1), 0)
            If CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit) >= Need Then
                Usr.Billing.BlockedWithNoMoney = False
                ProcessUserState(Usr)
                WaitNewCash(Usr)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks at once whether a stopped client can be started, and starts him when he can; the
    ''' state monitor skips the client meanwhile.
    ''' </summary>
    Friend Sub AddCheckUnblock(Usr As User)
        Try
            Usr.Billing.WaitingCheckUnblock = True
            CheckUnblock(Usr, New List(Of Date)(Usr.Billing.DaysInLastMonthWithNegativeBallance2), New List(Of Date)(Usr.Billing.DaysInLastMonthWithPositiveBallance2))
            ProcessUserState(Usr)
        Catch ex As Exception
            ErrorToLog(ex)
        Finally
            Usr.Billing.WaitingCheckUnblock = False
        End Try
    End Sub

    ''' <summary>
    ''' Charges a client's traffic: bytes in and out at the tariff's traffic cost per megabyte. IP
    ''' (ConvertIPtoINT2's form) and IP_INT (the address's bytes read as an Integer) are the far
    ''' end of a flow, -1 for a router's counters: traffic with an address of a LAN list whose
    ''' traffic cost is on is charged at the list's share of the cost (TrafCostCorrectionRx/Tx)
    ''' for its share of the bytes (RxTrafCorrection/TxTrafCorrection).
    ''' </summary>
    Friend Sub ProcessMoney2(Usr As User, BytesIn As Decimal, BytesOut As Decimal, IP As Long, IP_INT As Integer, Source As Object, Acc As Settings.IP_MAC_Info, Quiet As Boolean)
        Try
            Dim Trf = Usr.Billing.Tarif
            Dim CostIn As Decimal = CDec(Trf.TrafficCost)
            Dim CostOut As Decimal = CDec(Trf.TrafficCostOut)
            If CostIn = 0 And CostOut = 0 Then Exit Sub
            Dim Lan = If(IP < 0, Nothing, MyParams.LansList.Find(Function(L) L.UseTrafCost AndAlso Not IsNothing(L.IpRanges) AndAlso
                L.IpRanges.Exists(Function(R) If(R.IsHost, R.HostAddresses3.Contains(IP_INT), IP >= R.IP1 And IP <= R.IP2))))
            If Not IsNothing(Lan) Then
                CostIn *= CDec(Lan.TrafCostCorrectionRxVal * Lan.RxTrafCorrectionVal)
                CostOut *= CDec(Lan.TrafCostCorrectionTxVal * Lan.TxTrafCorrectionVal)
            End If
            Dim MB As Decimal = 1048576D
            Dim Summ As Decimal = BytesIn / MB * CostIn + BytesOut / MB * CostOut
            If Summ <= 0 Then Exit Sub
            ' No moneys row holds the charge: the next start keeps the saved balance. The flag is down
            ' through the change, which writes the client where it clears the flag, so a charge at
            ' each flow writes nothing and the timed save keeps the flag.
            Usr.Billing.NoReadDBmoneyOnStartup = False
            Usr.Billing.Money = CSng(CDec(Usr.Billing.Money) - Summ)
            Usr.Billing.NoReadDBmoneyOnStartup = True
            Usr.DayTrafLimits.CurDayFeeMoney += Summ
            WaitNewCash(Usr)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tells a client that its paid period was extended by Days days: the informer's
    ''' added-payment message, with the days in place of the sum.
    ''' </summary>
    Friend Sub ProcessAddDaysSMS(Usr As User, Days As Single)
        Try
            If Not MyParams.SMSInformer.UseSMSInformer Or Not MyParams.SMSInformer.UseSMSInformerWithAddCash Then Exit Sub
            If Not Usr.Billing.UseSMS Or Usr.Billing.NoSendSMSAfterChangeBallance Then Exit Sub
            Dim Text As String = MyParams.SMSInformer.SMSInformerAddCashText(Usr.Billing.UserWEBlanguage).Replace("#CASH+#", CStr(Days))
            Dim NextSMStime As Date = If(MyParams.SMSInformer.SendInSleepTime, Now, GetNextSMStime())
            MyParams.SMS_Stack.Add(New SMS_SEND_INFO(0, Text, Usr, 0, 0, True, NextSMStime, MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers, False, False))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A promised payment's fee was taken: its end, when it ends with the fee, follows.
    ''' </summary>
    Friend Sub ProcessDelayedFeeActions(Usr As User, PaymentList As Settings.DelayedFeeInfo)
        Try
            If IsNothing(PaymentList) Then Exit Sub
            Usr.Billing.DelayedFeeAlreadyPayed = True
            If PaymentList.AutoFinish And IsPromisedPay(Usr, PaymentList.GUID) Then StopPromisePay(Usr, False, False, 0, InitiatorType.Auto, True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a client new addresses from a pool (its tariff's pool when none, 0, is given): every
    ''' address, or only the one at IP_Index. Returns the last new address ("" when none).
    ''' </summary>
    Friend Function RenewClientIP(Usr As User, Optional Pool As Long = 0, Optional IP_Index As Integer = -1) As String
        Dim Ret As String = ""
        Try
            Dim PoolGUID As Long = If(Pool = 0, Usr.Billing.Tarif.LinkedPoolGUID, Pool)
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                If IP_Index > -1 And i <> IP_Index Then Continue For
                Dim ipm = Usr.Autorize.IP_MAC(i)
                Dim NewIP As String = GetFirstFreeIP(True, PoolGUID, 0, GetLinkedTiks(Usr), Usr, Nothing, Nothing, False, -1)
                If IsNothing(NewIP) OrElse NewIP.Length < 7 Then Continue For
                SetPool(ipm.IP, False, PoolGUID)
                ipm.IP = NewIP
                SetPool(NewIP, True, PoolGUID)
                Ret = NewIP
            Next
            WriteActionLog(InitiatorAction.ClientIPrefreshed, InitiatorType.Auto, 0, Usr.Autorize.ShortGUID, PoolGUID, Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Writes one row of a client's money history.
    ''' </summary>
    Private Sub WriteMoneysRow(SQLobj As SQL, Usr As User, Cash As Decimal, Comment As String, ActionID As Integer, ActionSubID As String, MoneyTime As Date)
        SQLobj.ExecuteSQLparams("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,0,@p2,'',0);", False,
                                Usr.Autorize.MoneyAccountOrShortGUID, DateToUNIXtime2(MoneyTime), Math.Round(Cash, 2, MidpointRounding.AwayFromZero), MyParams.CurrencyName, Comment,
                                Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero), CStr(Usr.Autorize.ShortGUID), ActionID, ActionSubID)
    End Sub

    ''' <summary>
    ''' Adds a payment of NewSumm dated NewDate to each client of the list; with ReCalcBallance
    ''' the balance changes by it.
    ''' </summary>
    Friend Sub InsertPayment(SQLobj As SQL, SQLobj2 As SQL, Usrs As List(Of User), ReCalcBallance As Boolean, NewDate As Date, PrevDate As Date, OrigSumm As Decimal, NewSumm As Decimal, Comment As String, CashierGUID As Long)
        Try
            Dim DB As SQL = If(SQLobj, New SQL(""))
            For Each Usr In Usrs
                If ReCalcBallance Then
                    WaitNewCash(Usr)
                    Usr.Billing.Money = CSng(Math.Round(CDec(Usr.Billing.Money) + NewSumm, 2, MidpointRounding.AwayFromZero))
                End If
                WriteMoneysRow(DB, Usr, NewSumm, Comment, 1, CStr(CashierGUID), NewDate)
                If ReCalcBallance Then ProcessUserState(Usr)
            Next
            If IsNothing(SQLobj) Then DB.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Corrects a row of the money history (table Tag, row ID): InputValues(0) the new sum,
    ''' (1) the old sum, (5) the new date, (8) the new comment. With ReCalcBallance the balance
    ''' changes by the difference.
    ''' </summary>
    Friend Sub CorrectPayment(ID As String, USR As User, InputValues As Object(), SQLobj2 As SQL, ReCalcBallance As Boolean, Optional Tag As String = "moneys", Optional Quiet As Boolean = False, Optional CashierGUID As Long = 0, Optional NeedSetOP As Boolean = False)
        Try
            Dim NewSumm As Decimal = CDec(CStr(InputValues(0)).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            Dim OldSumm As Decimal = CDec(CStr(InputValues(1)).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            Dim SQLobj As SQL = If(IsNothing(SQLobj2), New SQL(""), SQLobj2)
            SQLobj.ExecuteSQLparams("UPDATE `moneys` SET `cash` = @p0, `moneytime` = @p1, `value1` = @p2, `corrected` = 1 WHERE `uid` = @p3;", False,
                                    NewSumm, DateToUNIXtime2(CDate(InputValues(5))), CStr(InputValues(8)), CLng(ID))
            If IsNothing(SQLobj2) Then SQLobj.ConnectionClose()
            If ReCalcBallance And NewSumm <> OldSumm Then
                WaitNewCash(USR)
                USR.Billing.Money = CSng(Math.Round(CDec(USR.Billing.Money) + NewSumm - OldSumm, 2, MidpointRounding.AwayFromZero))
                ' No moneys row holds the new balance: the next start keeps the balance saved
                ' with the client, who is written at once.
                USR.Billing.NoReadDBmoneyOnStartup = True
                ProcessUserState(USR)
                UpdateUserInDB(USR, False, Nothing, False, True)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the shown rows of a list on the clipboard, tab-separated, with the given columns.
    ''' </summary>
    Friend Sub ExportToBuffer(MyForm As Object, MyList As ListView, HedersList() As Integer)
        Try
            Dim Txt As New Text.StringBuilder
            For Each c In HedersList
                If c < MyList.Columns.Count Then Txt.Append(MyList.Columns(c).Text).Append(vbTab)
            Next
            Txt.AppendLine()
            For i = 0 To If(MyList.VirtualMode, MyList.VirtualListSize, MyList.Items.Count) - 1
                Dim Itm = MyList.Items(i)
                For Each c In HedersList
                    If c < Itm.SubItems.Count Then Txt.Append(Itm.SubItems(c).Text).Append(vbTab)
                Next
                Txt.AppendLine()
            Next
            Clipboard.SetText(Txt.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The money columns of the payments list (column IDs of MyParams.MoneyColumns: balance,
    ''' client credit, client credit 2), whose headers carry the currency.
    ''' </summary>
    Friend Enum TabColumns As Byte
        ColSum = 4
        ColBALANS = 34
        ColCheckSumm = 41
    End Enum

    ''' <summary>
    ''' A cashier by login.
    ''' </summary>
    Friend Function FindCashierIndex(Name As String) As Settings.CashierInfo
        Try
            For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                If MyParams.CashiersList(i).CashierLogin = Name Then Return MyParams.CashiersList(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A reservation by name.
    ''' </summary>
    Friend Function FindReservationIndex(Name As String) As Settings.ReservingInfo
        Try
            For i = MyParams.Reservings.Count - 1 To 0 Step -1
                If MyParams.Reservings(i).Name = Name Then Return MyParams.Reservings(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Positions in UsersArray of the clients in the turbo (on router TikInd, -1: any).
    ''' </summary>
    Friend Function FindUSRsIndexInTurbo(TurboGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Res As New List(Of Integer)
        For i = 0 To UsersArray.Count - 1
            If IsTurbo(UsersArray(i), TurboGUID) AndAlso (TikInd = -1 OrElse UsersArray(i).Billing.LinkedToTik2(TikInd)) Then Res.Add(i)
        Next
        Return Res
    End Function

    ''' <summary>
    ''' Positions in UsersArray of the clients on the promised payment (on router TikInd, -1:
    ''' any).
    ''' </summary>
    Friend Function FindUSRsIndexInDelayedFee(DelayedFeeGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Res As New List(Of Integer)
        For i = 0 To UsersArray.Count - 1
            If IsPromisedPay(UsersArray(i), DelayedFeeGUID) AndAlso (TikInd = -1 OrElse UsersArray(i).Billing.LinkedToTik2(TikInd)) Then Res.Add(i)
        Next
        Return Res
    End Function

    ''' <summary>
    ''' Rebuilds the address pool list from the DHCP pools: every address of each range, used when
    ''' a client holds it. A range of more than 65536 addresses is not listed; its pool goes to
    ''' VeryLongPools.
    ''' </summary>
    Friend Sub FillDHCPPool()
        Try
            Dim Used As New HashSet(Of Integer)
            For Each U In UsersArray.ToArray
                For Each ipm In U.Autorize.IP_MAC
                    Used.Add(ConvertIPtoINT(ipm.IP))
                Next
            Next
            Dim NewPool As New List(Of DHCP)
            MyParams.VeryLongPools.Clear()
            SyncLock MyParams.DHCPPools
                For Each Pool2 As DHCPpool In MyParams.DHCPPools
                    Pool2.StartPos = NewPool.Count
                    For Each R In Pool2.Ranges
                        R.StartPos = NewPool.Count
                        Dim a As Long = ConvertIPtoINT2(R.StartIP), b As Long = ConvertIPtoINT2(R.StopIP)
                        If b - a > 65536 Then
                            If MyParams.VeryLongPools.IndexOf(Pool2.Name) < 0 Then MyParams.VeryLongPools.Add(Pool2.Name)
                        Else
                            For ip As Long = a To b
                                Dim Octets() As Byte = {CByte((ip >> 24) And 255), CByte((ip >> 16) And 255), CByte((ip >> 8) And 255), CByte(ip And 255)}
                                Dim Txt As String = Octets(0) & "." & Octets(1) & "." & Octets(2) & "." & Octets(3)
                                NewPool.Add(New DHCP(Txt, Used.Contains(ConvertIPtoINT(Txt)), Pool2.GUID, Octets))
                            Next
                        End If
                        R.EndPos = NewPool.Count
                    Next
                    Pool2.EndPos = NewPool.Count
                Next
            End SyncLock
            DHCP_POOL = NewPool
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stock (its types and items) from the database once, again with Forced.
    ''' </summary>
    Friend Function ReadStock(SQLobj As SQL, Optional Forced As Boolean = False) As Boolean
        Try
            If MyParams.StockInitialized And Not Forced Then Return True
            Dim Types = SQLobj.ReadSQLQuery("SELECT `id`, `name`, `comment`, `countable`, `measure` FROM `stock_types` ORDER BY `pos` ASC;", True)
            Dim Items = SQLobj.ReadSQLQuery("SELECT `id`, `parent`, `creator`, `create_date`, `balance`, `base_balance`, `reserved` FROM `stock`;", True)
            If IsNothing(Types) Or IsNothing(Items) Then Return False
            Dim NewTypes As New List(Of Settings.StockTypeInfo)
            For Each T In Types
                NewTypes.Add(New Settings.StockTypeInfo(CLng(T(0)), CStr(T(1)), CStr(T(2)), CBool(T(3)), CStr(T(4)), New List(Of Settings.Fields)))
            Next
            Dim NewItems As New List(Of Settings.StockItemInfo)
            For Each I In Items
                Dim Parent = NewTypes.Find(Function(T) T.GUID = CLng(I(1)))
                If IsNothing(Parent) Then Continue For
                NewItems.Add(New Settings.StockItemInfo(CLng(I(0)), Parent, DateFromUNIXtime(CLng(I(3))), CLng(I(2)), CDec(I(4)), CDec(I(5)), New List(Of User.PersonalInfo2.FieldsAndValues), New List(Of Settings.StockItemInfo.LinkedInfo), CDec(I(6))))
            Next
            MyParams.StockTypes.Clear()
            MyParams.StockTypes.AddRange(NewTypes)
            MyParams.StockItems.Clear()
            MyParams.StockItems.AddRange(NewItems)
            MyParams.StockInitialized = True
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The stock window's refresh: the types and items (ReadStock), then their fields, links and
    ''' field values (ReadStock2_BGclass), both read again at once.
    ''' </summary>
    Friend Function ReadStockAgain(SQLobj As SQL) As Boolean
        Call New ReadStock2_BGclass(SQLobj, True).Go()
        Return MyParams.StockInitialized
    End Function

    ''' <summary>
    ''' Forgets what was last written to the web tables, so the next pass writes every client,
    ''' tariff and group again.
    ''' </summary>
    Friend Sub ClearCashe()
        Try
            For Each U In UsersArray.ToArray
                With U.ActiveState
                    ._SQL_users_Data = 0
                    ._SQL_users_Data2 = 0
                    .SQL_users_Data = Nothing
                    .SQL_user_stat_Data = Nothing
                    .SQL_users_Data2 = Nothing
                    .SQL_user_stat_Data2 = Nothing
                    .SQL_trafofday_Data2 = Nothing
                End With
            Next
            For Each T In MyParams.Tarifs.ToArray
                T.SQL_tarifs_list_Data = Nothing
                T.SQL_tarifs_list_Data2 = Nothing
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the web cabinet's HTTPS up again (its web server configuration) when Forced or
    ''' never done yet.
    ''' </summary>
    Friend Sub InitHTTPS(Forced As Boolean)
        Try
            If Not Forced And MyParams.LastWinACMErefresh <> Nothing Then Exit Sub
            WriteWEBConfig()
            MyParams.LastWinACMErefresh = Now
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the cached culture data, so a changed system decimal separator reaches
    ''' BadDecimalSeparator and GoodDecimalSeparator.
    ''' </summary>
    Friend Sub CheckDecimalSeparator()
        Try
            Globalization.CultureInfo.CurrentCulture.ClearCachedData()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops finished router threads from the thread list.
    ''' </summary>
    Friend Sub CheckMT_Threads()
        Try
            SyncLock MT_ThreadController
                For i = MT_ThreadController.Count - 1 To 0 Step -1
                    Dim T = MT_ThreadController(i)
                    If IsNothing(T) OrElse IsNothing(T.MT_Base_Thread) OrElse Not T.MT_Base_Thread.IsAlive Then MT_ThreadController.RemoveAt(i)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The resolver thread: resolves the waiting host names once a minute.
    ''' </summary>
    Friend Sub GoIP_Resolve()
        While Not ExitInitialized
            Try
                CheckResolveStack()
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Thread.Sleep(60000)
        End While
    End Sub

    ''' <summary>
    ''' Resolves the host names of the addresses the resolve cache still waits for.
    ''' </summary>
    Friend Sub CheckResolveStack()
        Try
            Dim Items() As HostItem
            SyncLock ResolveCache
                Items = ResolveCache.FindAll(Function(H) Not H.Finished).ToArray
            End SyncLock
            If Items.Length = 0 Then Exit Sub
            Using WcRes As New MyWebClient
                For Each H In Items
                    Dim B = H.IP_Bytes
                    H.Host = ReverseIPLookup2(CStr(B(3)) & "." & CStr(B(2)) & "." & CStr(B(1)) & "." & CStr(B(0)), WcRes)
                    H.ResolveTime = Now
                    H.Finished = True
                Next
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an administrator cashier (all permissions, every object of the null tariff, null
    ''' group and the last tariff) when no enabled one exists.
    ''' </summary>
    Friend Sub AddAdminCashier()
        Try
            If MyParams.CashiersList.Exists(Function(C) C.Enabled AndAlso C.CheckPermission(CashierPermission.Administration)) Then Exit Sub
            Dim Objects As New List(Of String) From {CStr(NullTarif.GUID), CStr(NullGroup.GUID)}
            If MyParams.Tarifs.Count > 0 Then Objects.Add(CStr(MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID))
            Dim Perm As String = String.Join("||", Enumerable.Repeat("True", 41))
            Dim CINF As New Settings.CashierInfo("Admin", "Admin", Perm, Objects, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, New Boolean(6, 23) {})
            MyParams.CashiersList.Add(CINF)
            CINF.ProcessCashierGroups()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps an enabled administrator cashier and gives administrators every tariff.
    ''' </summary>
    Friend Sub CheckAdminCashiers()
        Try
            AddAdminCashier()
            For Each T In MyParams.Tarifs.ToArray
                AddTariffToAdminCashiers(T)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives every administrator cashier the tariff.
    ''' </summary>
    Friend Sub AddTariffToAdminCashiers(Tarif As Settings.TarifInfo)
        Try
            If IsNothing(Tarif) Then Exit Sub
            For Each C In MyParams.CashiersList.ToArray
                If Not C.CheckPermission(CashierPermission.Administration) Then Continue For
                If C.LinkedTarifsFromGroups.IndexOf(Tarif.GUID) < 0 Then C.LinkedTarifsFromGroups.Add(Tarif.GUID)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a cashier to the web cabinet's cashier table.
    ''' </summary>
    Friend Sub UpdateCashierInWEB(Cashier As Settings.CashierInfo)
        Try
            Dim Ind As Integer = MyParams.CashiersList.IndexOf(Cashier)
            If Ind < 0 Then Exit Sub
            Dim SQL_O As New List(Of Object), UI As New List(Of Integer), SQL_A As New List(Of String)
            Dim W As New NewWeb
            W.MakeCashierString(Ind, SQL_O, UI, SQL_A, True)
            For Each S In SQL_A
                AddToSQLStack(S)
            Next
            If SQL_O.Count > 0 Then Cashier.SQL_cashiers_list_Data = SQL_O(0)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A master's linked cashier: made or brought up to date when the master asks for one,
    ''' removed when it does not.
    ''' </summary>
    Friend Sub ProcessMasterCashierAndUser(Master As Settings.MasterInfo)
        Try
            Dim C = MyParams.CashiersList.Find(Function(X) X.MasterGUID = Master.GUID)
            If Not Master.CreateLinkedCashier Then
                If Not IsNothing(C) Then MyParams.CashiersList.Remove(C)
                Exit Sub
            End If
            If IsNothing(C) Then
                C = New Settings.CashierInfo(Master.Login, Master.Password, "", New List(Of String), Master.FIO2, 0, Master.Tel, Master.Email, New List(Of ULong), New List(Of ULong), Master.GUID, 0, New Boolean(6, 23) {})
                MyParams.CashiersList.Add(C)
            End If
            C.CashierLogin = Master.Login
            C.CashierPassword = Master.Password
            C.CashierFIO = Master.FIO2
            C.CashierTel = Master.Tel
            C.CashierEmail = Master.Email
            C.Enabled = Master.Enabled
            UpdateCashierInWEB(C)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A network-activity master's linked cashier, made or brought up to date.
    ''' </summary>
    Friend Sub ProcessNetActivityMasterCashier(Master As Settings.NetActivityMasterInfo)
        Try
            Dim C = MyParams.CashiersList.Find(Function(X) X.NetMasterGUID = Master.GUID)
            If IsNothing(C) Then
                C = New Settings.CashierInfo(Master.Login, Master.Password, "", New List(Of String), Master.FIO2, 0, Master.Tel, Master.Email, New List(Of ULong), New List(Of ULong), 0, Master.GUID, New Boolean(6, 23) {})
                MyParams.CashiersList.Add(C)
            End If
            C.CashierLogin = Master.Login
            C.CashierPassword = Master.Password
            C.CashierFIO = Master.FIO2
            C.Enabled = Master.Enabled
            UpdateCashierInWEB(C)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module

Partial Module Core
    ''' <summary>
    ''' The router commands that set the client's simple queue (speed limit) ID on the router of
    ''' MT_Obj, built by that router's own command builder.
    ''' </summary>
    Friend Sub GetSimpleQueueStr(MyStrings As List(Of String), Usr As User, MT_Obj As MikroTikObjects, ID As String)
        Try
            If Usr.Autorize.IP_MAC.Count = 0 Or IsNothing(MT_Obj.DelayedActionsObj) Then Exit Sub
            Dim Act As New DelayedAction2(Nothing, Usr.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
            MT_Obj.DelayedActionsObj.GetSpdCMD(Act, MyStrings, MT_Obj.MyConnection, MT_Obj)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
