' Lookup helpers over the settings lists held in MyParams, plus UsersArray, that find an entry by
' its GUID, by its name or by a linked master GUID. Each scan walks its list from the last element
' to the first, so when two entries share a key, the one with the higher index wins. Most helpers
' come in pairs: one returns the position, with -1 for a miss, and one returns the entry itself,
' with Nothing for a miss. Which name carries the suffix 2 differs from pair to pair. Most bodies
' sit in a Try block that passes any exception to ErrorToLog and then reports a miss. The two
' block-tariff functions chain together: FindBlockTarifFromUser picks connection parameters and
' calls FindBlockTarif for each one.
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports MikroBILL.MyTurbo
Imports Newtonsoft.Json
Imports Renci.SshNet

Namespace ZentaLia
Partial Module FindIndexCore
    ''' <summary>
    ''' Поиск счета по коду
    ''' </summary>
    Public Function FindMoneyAccountFromGUID(ByVal GUID As Long) As Settings.MoneyAccountInfo
        ' Scans MyParams.MoneyAccounts from the end. With GUIDs 500, 700, 500 at indexes 0 to 2, a
        ' search for 500 returns the entry at index 2. Entries are not checked for Nothing here.
        ' Such an entry raises an exception, which is logged, and the function then returns
        ' Nothing.
        Try
            Dim max = MyParams.MoneyAccounts.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.MoneyAccounts(i).GUID = GUID Then
                    Return MyParams.MoneyAccounts(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Поиск счета по коду
    ''' </summary>
    Public Function FindMoneyAccountFromGUID2(ByVal GUID As Long) As Integer
        ' Index twin of FindMoneyAccountFromGUID. On an empty list max is -1, so the loop from -1
        ' to 0 Step -1 never runs and the function returns -1.
        Try
            Dim max = MyParams.MoneyAccounts.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.MoneyAccounts(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Поиск указанного теста в списке тестов
    ''' </summary>
    Public Function FindSpeedTestFromGUID(ByVal GUID As Long) As Settings.SpeedTestInfo
        ' Returns the SpeedTest entry itself. A miss, an empty list or a logged exception all give
        ' Nothing.
        Try
            Dim max = MyParams.SpeedTest.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.SpeedTest(i).GUID = GUID Then
                    Return MyParams.SpeedTest(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same scan as FindSpeedTestFromGUID, but it returns the position instead, so callers can
    ''' index MyParams.SpeedTest directly.
    ''' </summary>
    Public Function FindSpeedTestFromGUID2(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.SpeedTest.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.SpeedTest(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Поиск указанной скидки
    ''' </summary>
    Public Function FindDiscountFromGUID(ByVal GUID As Long) As Settings.TimelyPaymentDiscountInfo
        ' Returns the TimelyPaymentDiscounts entry whose GUID matches, taking the highest index if
        ' there are duplicates.
        Try
            Dim max = MyParams.TimelyPaymentDiscounts.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.TimelyPaymentDiscounts(i).GUID = GUID Then
                    Return MyParams.TimelyPaymentDiscounts(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Поиск премии
    ''' </summary>
    Public Function FindPayBonusFromGUID(ByVal GUID As Long) As Integer
        ' Returns only the position in MyParams.PayBonuses; this file has no twin that returns the
        ' entry. -1 means not found or an exception was logged.
        Try
            Dim max = MyParams.PayBonuses.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.PayBonuses(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Despite the word Index in its name, this variant returns the SellingPointInfo entry, and
    ''' Nothing on a miss.
    ''' </summary>
    Public Function FindSellingPointIndexFromGUID2(ByVal GUID As Long) As Settings.SellingPointInfo
        Try
            Dim max = MyParams.SellingPoints.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.SellingPoints(i).GUID = GUID Then
                    Return MyParams.SellingPoints(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Position twin of the function above; this one returns -1 when nothing matches.
    ''' </summary>
    Public Function FindSellingPointIndexFromGUID(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.SellingPoints.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.SellingPoints(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindLiqpayFromGUID(ByVal GUID As Long) As Integer
        Try
            ' ReadLiqpays(Nothing) runs on every call before the scan, so the search covers
            ' whatever that call leaves in MyParams.Liqpays. If it throws, the error is logged and
            ' -1 is returned.
            Call ReadLiqpays(Nothing)
            Dim max = MyParams.Liqpays.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.Liqpays(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindLiqpayFromGUID2(ByVal GUID As Long) As Settings.LiqpayInfo
        Try
            ' Same pre-read as FindLiqpayFromGUID, but the matching entry is returned instead of
            ' its index.
            Call ReadLiqpays(Nothing)
            Dim max = MyParams.Liqpays.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.Liqpays(i).GUID = GUID Then
                    Return MyParams.Liqpays(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindYandexFromGUID2(ByVal GUID As Long) As Settings.YandexInfo
        Try
            ' ReadYandexes(Nothing) is called before each search, the same way the Liqpay lookups
            ' do it.
            Call ReadYandexes(Nothing)
            Dim max = MyParams.Yandexes.Count - 1
            For i As Integer = max To 0 Step -1
                If MyParams.Yandexes(i).GUID = GUID Then
                    Return MyParams.Yandexes(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindDHCPPoolIndexFromGUID(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.DHCPPools.Count - 1
            For i As Integer = max To 0 Step -1
                Dim pool = MyParams.DHCPPools(i)
                ' Nothing slots in DHCPPools are skipped, so a gap in the list does not end the
                ' search early through the exception path.
                If IsNothing(pool) Then Continue For
                If pool.GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindDHCPPoolIndexFromGUID2(ByVal GUID As Long) As DHCPpool
        Try
            Dim max = MyParams.DHCPPools.Count - 1
            For i As Integer = max To 0 Step -1
                Dim pool = MyParams.DHCPPools(i)
                ' Same null-skipping scan as the index version, but it returns the pool object.
                If IsNothing(pool) Then Continue For
                If pool.GUID = GUID Then
                    Return pool
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindTriggerIndexFromGUID2(ByVal GUID As Long) As Settings.TriggerInfo
        Try
            Dim max = MyParams.Triggers.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Trigger = MyParams.Triggers(i)
                ' Nothing triggers are skipped. The match is returned by indexing
                ' MyParams.Triggers again at i, which gives the same element as Trigger.
                If IsNothing(Trigger) Then Continue For
                If Trigger.GUID = GUID Then
                    Return MyParams.Triggers(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindTriggerIndexFromGUID(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.Triggers.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Trigger = MyParams.Triggers(i)
                ' Position variant. Note that in this pair the name without 2 returns the index.
                If IsNothing(Trigger) Then Continue For
                If Trigger.GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindTurboFromGUID(ByVal GUID As Long) As Settings.TurboInfo
        Try
            Dim max = MyParams.Turbos.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Turbo = MyParams.Turbos(i)
                ' Nothing entries in Turbos are skipped before the GUID is compared.
                If IsNothing(Turbo) Then Continue For
                If Turbo.GUID = GUID Then
                    Return Turbo
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindTurboFromName(ByVal Name As String) As Settings.TurboInfo
        Try
            Dim max = MyParams.Turbos.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Turbo = MyParams.Turbos(i)
                If IsNothing(Turbo) Then Continue For
                ' Name is compared as given, with no upper-casing, unlike FindDelayedPayFromName
                ' and FindGroupIndex.
                If Turbo.Name = Name Then
                    Return Turbo
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindDelayedPayFromGUID(ByVal GUID As Long) As Settings.DelayedFeeInfo
        Try
            Dim max = MyParams.DelayedPays.Count - 1
            For i As Integer = max To 0 Step -1
                Dim DelayedPay = MyParams.DelayedPays(i)
                If IsNothing(DelayedPay) Then Continue For
                If DelayedPay.GUID = GUID Then
                    Return DelayedPay
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindDelayedPayFromName(ByVal Name As String) As Settings.DelayedFeeInfo
        Try
            ' The argument is upper-cased and compared with NameUP, so a match depends on NameUP
            ' holding the same upper-cased form. A Nothing Name throws here; the error is logged
            ' and Nothing is returned.
            Name = Name.ToUpper
            Dim max = MyParams.DelayedPays.Count - 1
            For i As Integer = max To 0 Step -1
                Dim DelayedPay = MyParams.DelayedPays(i)
                If IsNothing(DelayedPay) Then Continue For
                If DelayedPay.NameUP = Name Then
                    Return DelayedPay
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindReservationFromGUID(ByVal GUID As Long) As Settings.ReservingInfo
        Try
            Dim max = MyParams.Reservings.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Reserve = MyParams.Reservings(i)
                ' Nothing reservations are skipped, and the highest-index GUID match is returned.
                If IsNothing(Reserve) Then Continue For
                If Reserve.GUID = GUID Then
                    Return Reserve
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindReservationFromName(ByVal Name As String) As Settings.ReservingInfo
        Try
            Dim max = MyParams.Reservings.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Reserve = MyParams.Reservings(i)
                If IsNothing(Reserve) Then Continue For
                ' Plain comparison of Name with no case folding.
                If Reserve.Name = Name Then
                    Return Reserve
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindTelnetIndexFromGUID(ByVal GUID As Long) As Integer
        Try
            ' A GUID below 10000 returns -1 at once, without looking at the list.
            If GUID < 10000 Then Return -1
            Dim max = MyParams.MyTelnetConnections.Count - 1
            For i As Integer = max To 0 Step -1
                Dim TelnetConnection = MyParams.MyTelnetConnections(i)
                If IsNothing(TelnetConnection) Then Continue For
                If TelnetConnection.GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindTelnetIndexFromGUID2(ByVal GUID As Long) As Settings.TelnetConnectionInfo
        Try
            ' Same lower bound on GUID as FindTelnetIndexFromGUID, but this variant returns the
            ' connection entry.
            If GUID < 10000 Then Return Nothing
            Dim max = MyParams.MyTelnetConnections.Count - 1
            For i As Integer = max To 0 Step -1
                Dim TelnetConnection = MyParams.MyTelnetConnections(i)
                If IsNothing(TelnetConnection) Then Continue For
                If TelnetConnection.GUID = GUID Then
                    Return TelnetConnection
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindTelnetIndex(ByVal TelnetID As String) As Integer
        ' There is no Try block here, so any exception during the scan reaches the caller instead
        ' of being logged.
        Dim max = MyParams.MyTelnetConnections.Count - 1
        For i As Integer = max To 0 Step -1
            ' The key is built from IP, a colon and Port, so TelnetID must be in that exact form.
            ' For example, IP "a" with Port 23 matches only "a:23".
            If MyParams.MyTelnetConnections(i).IP & ":" & MyParams.MyTelnetConnections(i).Port = TelnetID Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function FindTelnetIndexFromName(ByVal TelnetName As String) As Settings.TelnetConnectionInfo
        Dim max = MyParams.MyTelnetConnections.Count - 1
        For i As Integer = max To 0 Step -1
            ' Exact Name match with no Try block. Exceptions, including one from a Nothing entry,
            ' go to the caller.
            If MyParams.MyTelnetConnections(i).Name = TelnetName Then
                Return MyParams.MyTelnetConnections(i)
            End If
        Next
        Return Nothing
    End Function

    Public Function FindMasterIndexFromGUID(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.TicketsMasters.Count - 1
            For i As Integer = max To 0 Step -1
                ' Returns the position in TicketsMasters, or -1 on a miss or a logged exception.
                If MyParams.TicketsMasters(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindClientLinkedToMasterGUID(ByVal GUID As Long) As User
        Try
            ' Searches UsersArray rather than MyParams, and compares each user's
            ' Billing.MasterGUID. If several users share one master GUID, the user with the
            ' highest index is returned.
            Dim max = UsersArray.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Usr = UsersArray(i)
                If IsNothing(Usr) Then Continue For
                ' If Usr.Billing is Nothing, an exception is raised. ErrorToLog receives it with
                ' the extra True argument, and the function returns Nothing.
                If Usr.Billing.MasterGUID = GUID Then
                    Return Usr
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    Public Function FindCashierLinkedToMasterGUID(ByVal GUID As Long) As Settings.CashierInfo
        Try
            Dim max = MyParams.CashiersList.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Cashier = MyParams.CashiersList(i)
                If IsNothing(Cashier) Then Continue For
                ' Matches on the cashier's MasterGUID field.
                If Cashier.MasterGUID = GUID Then
                    Return Cashier
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    Public Function FindCashierLinkedToNetMasterGUID(ByVal GUID As Long) As Settings.CashierInfo
        Try
            Dim max = MyParams.CashiersList.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Cashier = MyParams.CashiersList(i)
                If IsNothing(Cashier) Then Continue For
                ' Differs from FindCashierLinkedToMasterGUID only in comparing NetMasterGUID.
                If Cashier.NetMasterGUID = GUID Then
                    Return Cashier
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    Public Function FindGroupIndex(ByVal Name As String) As Settings.GroupInfo
        Try
            ' An empty name returns Nothing before the scan. A Nothing name throws on Length; the
            ' error is logged and Nothing is returned.
            If Name.Length < 1 Then Return Nothing
            Name = Name.ToUpper
            Dim max = MyParams.Groups.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Group = MyParams.Groups(i)
                If IsNothing(Group) Then Continue For
                ' Compared against NameUP after the argument has been upper-cased, so "abc" and
                ' "ABC" find the same group.
                If Group.NameUP = Name Then
                    Return Group
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Despite the 2, this variant returns the position. Its twin without the suffix returns the
    ''' GroupInfo.
    ''' </summary>
    Public Function FindGroupIndexFromGUID2(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.Groups.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Group = MyParams.Groups(i)
                If IsNothing(Group) Then Continue For
                If Group.GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Same scan as FindGroupIndexFromGUID2, returning the group object, or Nothing on a miss.
    ''' </summary>
    Public Function FindGroupIndexFromGUID(ByVal GUID As Long) As Settings.GroupInfo
        Try
            Dim max = MyParams.Groups.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Group = MyParams.Groups(i)
                If IsNothing(Group) Then Continue For
                If Group.GUID = GUID Then
                    Return Group
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Overload that searches a list supplied by the caller instead of MyParams.Groups. If Groups
    ''' is Nothing, the Count call throws; the error is logged and Nothing is returned.
    ''' </summary>
    Public Function FindGroupIndexFromGUID(ByVal GUID As Long, ByVal Groups As List(Of Settings.GroupInfo)) As Settings.GroupInfo
        Try
            Dim max = Groups.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Group = Groups(i)
                If IsNothing(Group) Then Continue For
                If Group.GUID = GUID Then
                    Return Groups(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindScriptFromGUID(ByVal GUID As Long) As Integer
        Try
            Dim max = MyParams.ScriptsList.Count - 1
            For i As Integer = max To 0 Step -1
                ' Entries are not checked for Nothing here, unlike in FindScriptFromGUID2. Such an
                ' entry raises an exception, which is logged, and -1 is returned.
                If MyParams.ScriptsList(i).GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindScriptFromGUID2(ByVal GUID As Long) As ScriptInfo
        Try
            Dim max = MyParams.ScriptsList.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Script = MyParams.ScriptsList(i)
                If IsNothing(Script) Then Continue For
                ' Nothing scripts are skipped, and the highest-index GUID match is returned.
                If Script.GUID = GUID Then
                    Return Script
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindScriptFromName(ByVal Name As String) As Integer
        Try
            Name = Name.ToUpper
            Dim max = MyParams.ScriptsList.Count - 1
            For i As Integer = max To 0 Step -1
                ' Both sides are upper-cased on every comparison, so the match ignores letter
                ' case. The stored name is converted anew for each element.
                If MyParams.ScriptsList(i).Name.ToUpper = Name Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Public Function FindScriptFromName2(ByVal Name As String) As ScriptInfo
        Try
            Name = Name.ToUpper
            Dim max = MyParams.ScriptsList.Count - 1
            For i As Integer = max To 0 Step -1
                ' Case-insensitive name match like FindScriptFromName, but it returns the
                ' ScriptInfo entry.
                If MyParams.ScriptsList(i).Name.ToUpper = Name Then
                    Return MyParams.ScriptsList(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindFieldTypeFromXML(ByVal FieldGUID As Long) As FieldTypeInfo
        Try
            Dim max = MyParams.FieldsAndTypes.Count - 1
            For i As Integer = max To 0 Step -1
                Dim FieldInfo = MyParams.FieldsAndTypes(i)
                If IsNothing(FieldInfo) Then Continue For
                If FieldInfo.FieldGUID = FieldGUID Then
                    ' Only the FieldType of the matching entry is returned, not the whole entry.
                    Return FieldInfo.FieldType
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        ' A miss or a logged exception returns FieldTypeInfo.Unknown rather than Nothing, so
        ' callers always get an enum value.
        Return FieldTypeInfo.Unknown
    End Function

    ''' <summary>
    ''' Поиск блокирующего тарифа по условиям подключения (из настроек)
    ''' Только после загрузки тарифов!
    ''' </summary>
    Public Function FindBlockTarif(ByVal TikInd As Integer) As Settings.TarifInfo
        Try
            ' Returns Nothing when TikInd is outside ConnectParams or when that entry's
            ' BlockTarifGUID is below 9999. For example, TikInd -1 or a BlockTarifGUID of 0 gives
            ' Nothing.
            If TikInd < 0 OrElse TikInd >= MyParams.ConnectParams.Count OrElse MyParams.ConnectParams(TikInd).BlockTarifGUID < 9999 Then Return Nothing
            If TikInd > -1 And TikInd < MyParams.ConnectParams.Count Then
                ' The lookup by BlockTarifGUID is passed to FindTarifIndexFromGUID, whose return
                ' value is handed back unchanged.
                Return FindTarifIndexFromGUID(MyParams.ConnectParams(TikInd).BlockTarifGUID)
            End If
            Return Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Поиск блокирующего тарифа по условиям подключения (из настроек)
    ''' Только после загрузки тарифов!
    ''' </summary>
    Public Function FindBlockTarifFromUser(ByVal Usr As User) As Settings.TarifInfo
        Try
            ' A user whose tariff has UseBlockTariff set to False gets Nothing without any scan.
            If Usr.Billing.Tarif.UseBlockTariff = False Then Return Nothing
            Dim Ret As Settings.TarifInfo = Nothing
            ' ConnectParams are walked from last to first, and the first one that both links to
            ' the user and yields a block tariff wins. For example, suppose the user links to
            ' indexes 2 and 0, and index 2's BlockTarifGUID is below 9999. Then index 2 gives
            ' Nothing and the tariff from index 0 is returned.
            For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                ' LinkedToTik3 is called with False as its second argument; parameters for which
                ' it returns False are skipped.
                If Usr.Billing.LinkedToTik3(MyParams.ConnectParams(i), False) = False Then Continue For
                Ret = FindBlockTarif(i)
                If Not IsNothing(Ret) Then Exit For
            Next
            ' Ret is still Nothing if no linked parameter produced a block tariff.
            Return Ret
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Поиск типа платежа в доступных для биллинга платежах
    ''' </summary>
    Public Function FindPaymentByGUID(ByVal GUID As Long) As Settings.PaymentTypeInfo
        Try
            ' A negative GUID returns Nothing at once. GUID 0 is still searched for.
            If GUID < 0 Then Return Nothing
            Dim max = MyParams.Payments.Count - 1
            For i As Integer = max To 0 Step -1
                Dim PaymentType = MyParams.Payments(i)
                If IsNothing(PaymentType) Then Continue For
                If PaymentType.GUID = GUID Then
                    Return PaymentType
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Поиск количества типа платежа в доступных для биллинга платежах
    ''' </summary>
    Public Function FindPaymentCountByType(ByVal PaymentType As Settings.PaymentTypeID) As Integer
        ' Ret is declared outside the Try block, so an exception midway returns the count gathered
        ' so far. For example, if two matches are counted before an error, the result is 2.
        Dim Ret = 0
        Try
            Dim max = MyParams.Payments.Count - 1
            For i As Integer = max To 0 Step -1
                Dim Payment = MyParams.Payments(i)
                If IsNothing(Payment) Then Continue For
                ' Counts every payment whose PaymentType equals the argument. Nothing entries are
                ' skipped, and an empty list gives 0.
                If Payment.PaymentType = PaymentType Then
                    Ret += 1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Ret
    End Function

End Module
End Namespace
