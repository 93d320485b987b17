' Extends the nested BillingInfo part of User with derived billing and routing members: service
' checks (email, SMS), the effective credit limit, the PPP profile, per-connection traffic
' counters and several tests of whether the user belongs to a given router connection. The members
' read the user's CurServices, current and previous Group and Tarif, and the global MyParams
' settings. Group settings are consulted first when the group has a non-empty name, then tariff
' settings, then a fixed default. The Group and RemovedDate setters keep the group's and tariff's
' user lists matched to whether the user is removed, where Date.MaxValue in RemovedDate means not
' removed. Most members catch exceptions, log them and return a default value instead of throwing.
Imports Newtonsoft.Json
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings
Imports System.ServiceModel
Imports MySql.Data.MySqlClient
Imports ZentaLia.PW_LIB
Imports System.Management
Imports System.Math
Imports System.Runtime.CompilerServices

Namespace ZentaLia
Partial Class User
    Implements ICloneable

#Region "Class описывающий пользователя PPPoE"
    Partial Class BillingInfo
        Implements ICloneable
        'Флаг первого сервиса проверки коннекта

        'промежутки дат когда пользователь был уже удален(нужно для ічетов по траф) так же дата удаляеться из SQL таблицы чтобы при выгрузке маикса не стерло юзера если он еще не обновился там

        'траффик юзера с микрота(в случае Masquarade и радиус аккаунтинга)

        'GUID планово запущеной комманды на обновление абонплаты


        'Юзер уже получил смс о коннекте
        'Юзер уже получил смс о токм что отключился блокировщик

        'заблокирован ли из за отрицательного баланса(current)
        '_BlockedWithNoMoney - трогать только при создании пользователя и в констракторах (чтобы не вызывало ElseActions) и в
        'геттерах и сеттерах запрещено использовать(только для MyCredit и MyCredit2) нужно если юзер при дісконнекте при нулевом балансе а потом додают бабок и перекидывают на другой тариф аюз онлайн

        Friend ReadOnly Property UseEmail As Boolean
            Get
                ' Walks CurServices from the end and returns True on the first one whose target
                ' service is of the email type. Entries whose DstService is Nothing are skipped,
                ' and any exception is logged and turns into False.
                Try
                    For i As Integer = CurServices.Count - 1 To 0 Step -1
                        Dim sr As CustomServiceInfo = CurServices(i).DstService
                        If Not IsNothing(sr) Then
                            If sr.ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Then Return True
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Runs in two passes. The first checks whether any current service is already an SMS
        ''' service. Only if none is found, and automatic SMS is on in MyParams, it attaches the
        ''' first configured SMS client service whose LinkedGUIDs contain the user's group GUID or
        ''' tariff GUID.
        ''' </summary>
        Public Sub CheckSMSService()
            Try
                Dim found As Boolean = False
                For i As Integer = CurServices.Count - 1 To 0 Step -1
                    Dim sr As CustomServiceInfo = CurServices(i).DstService
                    If Not IsNothing(sr) Then
                        If sr.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                            found = True
                            Exit For
                        End If
                    End If
                Next
                If MyParams.AutoSMSservice And Not found Then
                    For i As Integer = 0 To MyParams.ClientServices.Count - 1
                        ' And/Or here do not short-circuit, so both IndexOf lookups always run. A
                        ' service qualifies if either the group or the tariff GUID is linked, for
                        ' example a service that lists only the tariff GUID.
                        If MyParams.ClientServices(i).ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice And (MyParams.ClientServices(i).LinkedGUIDs.IndexOf(Group.GUID) > -1 Or MyParams.ClientServices(i).LinkedGUIDs.IndexOf(Tarif.GUID) > -1) Then
                            ' FirstSMSConnect makes the automatic attach happen once per flag
                            ' lifetime. After it is set, a user whose SMS service was later
                            ' removed does not get it re-added by this method.
                            If Not FirstSMSConnect Then
                                FirstSMSConnect = True
                                WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, InitiatorType.Auto, 0, Parent.Autorize.ShortGUID, MyParams.ClientServices(i).GUID, Parent.Autorize.Client, "1", MyParams.ClientServices(i).Name)
                                ' The new service starts now, is open-ended (end date
                                ' Date.MaxValue) and carries "True" as its value string. The
                                ' action log entry is written just before it, marked with an
                                ' automatic initiator.
                                CurServices.Add(New CurServiceInfo(Parent, MyParams.ClientServices(i).GUID, Now, CStr(True), 0, Now, "", Date.MaxValue))
                            End If
                            ' Leaves after the first matching service even when the flag was
                            ' already set, so one call adds at most one service.
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Date.MaxValue means the user is active, and any other date means removed. Group and
        ''' tariff membership lists are updated from that meaning, so other code listing users per
        ''' group or tariff depends on this setter.
        ''' </summary>
        Friend Property RemovedDate As Date
            Get
                Return _RemovedDate
            End Get
            Set(value As Date)
                Try
                    ' The user is re-added to the tariff and group lists only when moving from a
                    ' real removal date back to MaxValue. Assigning MaxValue again while already
                    ' active adds nothing, so no duplicates appear.
                    If value = Date.MaxValue Then
                        If _RemovedDate <> Date.MaxValue Then
                            Tarif.UsersFromTarif.Add(Parent)
                            Group.UsersFromGroup.Add(Parent)
                        End If
                    Else
                        ' Any real date removes the user from both lists, even if it was already
                        ' removed.
                        Tarif.UsersFromTarif.Remove(Parent)
                        Group.UsersFromGroup.Remove(Parent)
                    End If
                Catch ex As Exception
                End Try
                ' The value is stored even when list maintenance threw, because the catch above is
                ' empty.
                _RemovedDate = value
            End Set
        End Property

        ''' <summary>
        ''' Picks the credit limit by PersonalCreditAlgoritm. For example, a tariff credit of 200
        ''' with PercentOf and PersonalCredit 50 gives 200 * 0.5 = 100. Unknown algorithm values
        ''' fall back to the tariff's credit.
        ''' </summary>
        Friend ReadOnly Property MyCredit As Single
            Get
                Dim cr As Single = 0
                Try
                    Select Case PersonalCreditAlgoritm
                        Case PersonalFeeOrCreditAlgoritmType.AsInTariff
                            cr = Tarif.Credit
                        Case PersonalFeeOrCreditAlgoritmType.PercentOf
                            cr = Tarif.Credit * (PersonalCredit / 100.0F)
                        Case PersonalFeeOrCreditAlgoritmType.Absolute
                            cr = PersonalCredit
                        Case Else
                            cr = Tarif.Credit
                    End Select
                    ' Caps how far below zero the credit may go. With cr = -300 and BlockMoneySize
                    ' = 100, -cr is 300 > 100, so cr becomes -100. With cr = -50, or any positive
                    ' cr (given a non-negative BlockMoneySize), the value is unchanged.
                    If -cr > MyParams.BlockMoneySize Then cr = -MyParams.BlockMoneySize
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return cr
            End Get
        End Property

        ''' <summary>
        ''' Same selection as MyCredit but without the BlockMoneySize cap, so it returns the raw
        ''' personal or tariff credit.
        ''' </summary>
        Friend ReadOnly Property MyCredit2 As Single
            Get
                Dim cr As Single = 0
                Try
                    Select Case PersonalCreditAlgoritm
                        Case PersonalFeeOrCreditAlgoritmType.AsInTariff
                            cr = Tarif.Credit
                        Case PersonalFeeOrCreditAlgoritmType.PercentOf
                            cr = Tarif.Credit * (PersonalCredit / 100.0F)
                        Case PersonalFeeOrCreditAlgoritmType.Absolute
                            cr = PersonalCredit
                        Case Else
                            cr = Tarif.Credit
                    End Select
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return cr
            End Get
        End Property

        ''' <summary>
        ''' True when the user's tariff is the block tariff of any configured connection. The result
        ''' is a boxed Boolean typed As Object, so callers must convert it.
        ''' </summary>
        Friend ReadOnly Property OnBlockerTarif As Object
            Get
                Try
                    For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                        If MyParams.ConnectParams(i)._BlockTarifGUID = Tarif.GUID Then Return True
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Updates the Rx/Tx pair for the given connection GUID in place, or appends a new entry if
        ''' none exists, so the list keeps at most one entry per TikGUID.
        ''' </summary>
        Friend Sub SetUserMikrotikTraffic(Rx As Decimal, Tx As Decimal, TikGUID As Long)
            Try
                For i As Integer = 0 To UserMikrotikTraffic.Count - 1
                    If UserMikrotikTraffic(i).TikGUID = TikGUID Then
                        UserMikrotikTraffic(i).Rx = Rx
                        UserMikrotikTraffic(i).Tx = Tx
                        Exit Sub
                    End If
                Next
                UserMikrotikTraffic.Add(New TrafficAndTiks(Rx, Tx, TikGUID))
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the stored counters for the connection, or a freshly constructed SpeedData when
        ''' there is no entry. Convert.ToInt64 on a Decimal rounds to the nearest integer with ties
        ''' to even and throws on overflow; that exception is logged and the partly filled result is
        ''' returned.
        ''' </summary>
        Friend Function GetUserMikrotikTraffic(TikGUID As Long) As SpeedData
            Dim sd As New SpeedData
            Try
                For i As Integer = 0 To UserMikrotikTraffic.Count - 1
                    If UserMikrotikTraffic(i).TikGUID = TikGUID Then
                        sd.Rx = Convert.ToInt64(UserMikrotikTraffic(i).Rx)
                        sd.Tx = Convert.ToInt64(UserMikrotikTraffic(i).Tx)
                        Return sd
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Return sd
        End Function

        ''' <summary>
        ''' When StatusON is set, the primary profile is used. Otherwise the secondary profile
        ''' (PPPprofile2) is used, falling back to the primary one when it is empty. For example,
        ''' with no group name, status off, tariff PPPprofile "fast" and PPPprofile2 "blocked", the
        ''' result is "blocked". If nothing is found, "default" is returned.
        ''' </summary>
        Friend ReadOnly Property PPPprofile As String
            Get
                Dim prof As String = ""
                Try
                    If Group.Name.Length > 0 Then prof = If(StatusON, Group.PPPprofile, If(Group.PPPprofile2.Length = 0, Group.PPPprofile, Group.PPPprofile2))
                    If prof.Length = 0 And Tarif.Name.Length > 0 Then prof = If(StatusON, Tarif.PPPprofile, If(Tarif.PPPprofile2.Length = 0, Tarif.PPPprofile, Tarif.PPPprofile2))
                    If prof.Length = 0 Then prof = "default"
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return prof
            End Get
        End Property

        ''' <summary>
        ''' Same group-then-tariff choice as PPPprofile but without the "default" fallback, so an
        ''' empty string means no profile is configured.
        ''' </summary>
        Friend ReadOnly Property ClearPPPprofile As String
            Get
                Dim prof As String = ""
                Try
                    If Group.Name.Length > 0 Then prof = If(StatusON, Group.PPPprofile, If(Group.PPPprofile2.Length = 0, Group.PPPprofile, Group.PPPprofile2))
                    If prof.Length = 0 And Tarif.Name.Length > 0 Then prof = If(StatusON, Tarif.PPPprofile, If(Tarif.PPPprofile2.Length = 0, Tarif.PPPprofile, Tarif.PPPprofile2))
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return prof
            End Get
        End Property

        ''' <summary>
        ''' A named group decides outright, even when its value is False, and the tariff is only
        ''' consulted when the group name is empty.
        ''' </summary>
        Friend ReadOnly Property InputTrafWithOutput As Boolean
            Get
                Try
                    If Group.Name.Length > 0 Then Return Group.InputTrafWithOutput
                    If Tarif.Name.Length > 0 Then Return Tarif.InputTrafWithOutput
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        Friend Property TurboLen As Integer
            Get
                Return _TurboLen
            End Get
            Set(value As Integer)
                _TurboLen = value
            End Set
        End Property

        Friend Property DelayedFeeGUID As Long
            Get
                Return _DelayedFeeGUID
            End Get
            Set(value As Long)
                _DelayedFeeGUID = value
            End Set
        End Property

        ''' <summary>
        ''' Ignored entirely until MyParams is initialized. Any real change flags recommendations
        ''' for recalculation, and only the False-to-True transition runs the blocking side effects.
        ''' </summary>
        Friend Property BlockedWithNoMoney As Boolean
            Get
                Return _BlockedWithNoMoney
            End Get
            Set(value As Boolean)
                If Not MyParams.Initialized Then Exit Property
                If _BlockedWithNoMoney <> value Then NeedToUpdateRecomendations = True
                If Not _BlockedWithNoMoney And value Then

                    ' The field is set before the side-effect calls below, so code they reach
                    ' reads the user as already blocked.
                    _BlockedWithNoMoney = value
                    Try
                        ' Only prepaid tariffs get the day's charge and the money record.
                        ' CheckAutoPromisedPay runs on every transition regardless of pay time.
                        If Tarif.PayTime = PayTimeInfo.PreFee Then
                            SendMoneyOfDay(Parent)
                            If Not NoMessageAboutBlock Then
                                WaitNewCash(Parent)
                                NoWaitCash = False
                                ' Queues a money row with zero cash that records the current
                                ' balance. The balance is rounded to two places away from zero
                                ' (12.345 becomes 12.35), and a comma decimal separator is swapped
                                ' for a dot so the SQL literal parses. Text values go through
                                ' EscapeString.
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(Parent.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Core_Base.Strings(1425)) & "','" & Math.Round(CDec(Parent.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".") & "','" & EscapeString(CStr(Parent.Autorize.ShortGUID)) & "',10,'0', 0, '" & 0 & "', '99', 0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                            UpdateUserInDB(Parent, False, Nothing, False, True)
                        End If
                        CheckAutoPromisedPay(Parent)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    ' NoMessageAboutBlock suppresses the message for one transition only and is
                    ' cleared afterwards.
                    NoMessageAboutBlock = False
                End If
                _BlockedWithNoMoney = value
            End Set
        End Property

        'юзер отконнекчен на Sync
        Friend Property SyncMacAndIP As Boolean
        'В каком адресном пространстве заблокирован по Sync
        Friend Property SyncMacAndIP_Adr As Integer

        'Смотрешка
        Friend Property SmotreshkaUserID As String
            Get
                Return _SmotreshkaUserID
            End Get
            Set(value As String)
                ' Each assignment also recomputes SmotreshkaUserID_INT from the string's hash, so
                ' the two stay consistent. The value must not be Nothing, because GetHashCode is
                ' called on it.
                _SmotreshkaUserID = value
                'добавляем хеш от этого значения
                SmotreshkaUserID_INT = value.GetHashCode
            End Set
        End Property

        'Wink
        Friend Property Wink_UserName As String
            Get
                Return _Wink_UserName
            End Get
            Set(value As String)
                ' Before initialization the side effects are skipped and only the value is stored.
                ' Afterwards, if a name was already set, every current service of the Wink type is
                ' disabled before the new name replaces the old one.
                Try
                    If Not MyParams.Initialized Then Exit Try
                    If _Wink_UserName.Length > 0 Then
                        For i As Integer = Parent.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim sr As CustomServiceInfo = Parent.Billing.CurServices(i).DstService
                            If Not IsNothing(sr) Then
                                If sr.ServiceType = CustomServiceInfo.ServiceTypeInfo.Wink Then
                                    ProcessWinkDisable(Parent, sr, Nothing)
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' Stored unconditionally, including after a logged exception.
                _Wink_UserName = value
            End Set
        End Property
        'Группа
        Friend ReadOnly Property PrevGroup As GroupInfo
            Get
                ' Looks the previous group up by GUID on each read and returns NullGroup instead
                ' of Nothing, so callers can read its members without null checks.
                Dim gr As GroupInfo = FindGroupIndexFromGUID(_PrevGroupGUID)
                If Not IsNothing(gr) Then
                    Return gr
                Else
                    Return NullGroup
                End If
            End Get
        End Property
        Friend Property Group As GroupInfo
            Set(value As GroupInfo)
                ' Detaches the user from the old group's list first. Failures are ignored so that
                ' the assignment still goes ahead.
                Try
                    If Not IsNothing(_Group) Then
                        _Group.UsersFromGroup.Remove(Parent)
                    End If
                Catch
                End Try
                ' OldGUID is True only when a group was already set and its GUID differs from the
                ' new one. The first assignment and re-assigning the same group therefore do not
                ' flag recommendations.
                Dim OldGUID As Boolean = False
                If Not IsNothing(_Group) Then
                    OldGUID = _Group.GUID <> value.GUID
                End If

                _Group = value
                Try
                    ' Without a Parent.Billing the user is treated as active. Otherwise it joins
                    ' the new group's list only when RemovedDate is Date.MaxValue, matching the
                    ' RemovedDate setter.
                    Dim newRemoved = True
                    If Not IsNothing(Parent) Then
                        If Not IsNothing(Parent.Billing) Then
                            newRemoved = Parent.Billing.RemovedDate = Date.MaxValue
                        End If
                        If newRemoved Then
                            _Group.UsersFromGroup.Add(Parent)
                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If OldGUID Then If MyParams.Initialized Then NeedToUpdateRecomendations = True
            End Set
            Get
                Return _Group
            End Get
        End Property

        'Тариф    
        'на случай удаления тарифа (нужно для ладійтар) (или смены тарифа в ручную)
        Friend Property PrevTarifGUID As Long
            Get
                Return _PrevTarifGUID
            End Get
            Set(Value As Long)
                ' Re-assigning the same GUID is a no-op. Otherwise the cached _PrevTarif is
                ' refreshed, with NullTarif when the GUID matches no tariff.
                If Value = _PrevTarifGUID Then Exit Property
                _PrevTarifGUID = Value
                Dim tr As TarifInfo = FindTarifIndexFromGUID(Value)
                If Not IsNothing(tr) Then
                    _PrevTarif = tr
                Else
                    _PrevTarif = NullTarif
                End If
            End Set
        End Property
        ''' <summary>
        ''' Looks the tariff up again on each read instead of using the cached _PrevTarif, and
        ''' returns NullTarif when it is not found.
        ''' </summary>
        Public ReadOnly Property PrevTarif As TarifInfo
            Get
                Dim tr As TarifInfo = FindTarifIndexFromGUID(_PrevTarifGUID)
                If Not IsNothing(tr) Then
                    Return tr
                Else
                    Return NullTarif
                End If
            End Get
        End Property

        ''' <summary>
        ''' A named group or tariff with its flag set forces True. Otherwise the connection's own
        ''' setting decides, and a connection of Nothing gives False.
        ''' </summary>
        Friend Function NoWriteGetway(MT_Obj As MikroTikObjects) As Boolean
            Try
                If Group.Name.Length > 0 And Group.NoWriteGetway Then Return True
                If Tarif.Name.Length > 0 And Tarif.NoWriteGetway Then Return True
                Dim con As Settings.Connection = MT_Obj.MyConnection
                If Not IsNothing(con) Then Return con.NoWriteGetway
                Return False
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' TikID is compared against "IP:Port" of the first connection at the end, which shows its
        ''' expected form. Order of precedence: an archived tariff means not linked; any current
        ''' service linked to the resolved connection means linked; then the group, the tariff, and
        ''' finally the first connection.
        ''' </summary>
        Friend Function LinkedToTik(TikID As String, Optional ReturnZeroIfNotFound As Boolean = True) As Boolean
            Try
                If Tarif.Archive Then Return False
                For i As Integer = CurServices.Count - 1 To 0 Step -1
                    Dim cs As CurServiceInfo = CurServices(i)
                    Dim sr As CustomServiceInfo = cs.DstService
                    If Not IsNothing(sr) Then
                        If sr.LinkedToTiks.Count > 0 Then
                            ' The connection index is used without a range check. An out-of-range
                            ' index throws, and the empty Catch turns that into False for the
                            ' whole call. ReturnZeroIfNotFound is passed on only for the tariff
                            ' lookup further down.
                            Dim srvInd As Integer = FindTikIndex(TikID, -1, True)
                            Dim con As Settings.Connection = MyParams.ConnectParams(srvInd)
                            If sr.LinkedToTiks.IndexOf(con.GUID) > -1 Then Return True
                        End If
                    End If
                Next
                If Group.Name.Length > 0 Then
                    If Group.LinkedTiks.Count > 0 Then
                        ' The group's list decides only when its first entry exceeds 10000.
                        ' Otherwise the group is skipped and the tariff check below applies.
                        If Group.LinkedTiks(0) > 10000 Then
                            Dim grInd As Integer = FindTikIndex(TikID, -1, True)
                            If grInd > -1 And grInd < MyParams.ConnectParams.Count Then
                                Return Group.LinkedTiks.IndexOf(MyParams.ConnectParams(grInd).GUID) > -1
                            End If
                            Return False
                        End If
                    End If
                End If
                ' A named tariff decides by whether the connection lists the tariff GUID in
                ' LinkedTarifs. An unresolved index gives False.
                If Tarif.Name.Length > 0 Then
                    Dim trInd As Integer = FindTikIndex(TikID, -1, ReturnZeroIfNotFound)
                    If trInd > -1 And trInd < MyParams.ConnectParams.Count Then
                        Return MyParams.ConnectParams(trInd).LinkedTarifs.IndexOf(Tarif.GUID) > -1
                    End If
                    Return False
                End If
                ' A user with neither a named group nor a named tariff counts as linked only to
                ' the first configured connection.
                If MyParams.ConnectParams.Count > 0 Then
                    Return TikID = MyParams.ConnectParams(0).IP & ":" & MyParams.ConnectParams(0).Port
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Index-based variant. LookForArchive lets archived tariffs through, and an index outside
        ''' ConnectParams gives False before any lookup.
        ''' </summary>
        Friend Function LinkedToTik2(TikInd As Integer, Optional LookForArchive As Boolean = False) As Boolean
            Try
                If Not LookForArchive Then
                    If Tarif.Archive Then Return False
                End If
                If TikInd < 0 Or TikInd > MyParams.ConnectParams.Count - 1 Then Return False
                For i As Integer = CurServices.Count - 1 To 0 Step -1
                    Dim cs As CurServiceInfo = CurServices(i)
                    Dim sr As CustomServiceInfo = cs.DstService
                    If Not IsNothing(sr) Then
                        Dim con As Settings.Connection = MyParams.ConnectParams(TikInd)
                        If sr.LinkedToTiks.IndexOf(con.GUID) > -1 Then Return True
                    End If
                Next
                ' A non-empty group link list decides outright here, with no name check and no
                ' 10000 threshold, unlike LinkedToTik.
                If Group.LinkedTiks.Count > 0 Then
                    Return Group.LinkedTiks.IndexOf(MyParams.ConnectParams(TikInd).GUID) > -1
                End If
                If Not (MyParams.ConnectParams.Count > TikInd) Then Return False
                ' The branches after this point are reached only for archived tariffs, which
                ' requires LookForArchive. A named previous tariff then decides in place of the
                ' archived one.
                If Not Tarif.Archive Then
                    Return MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(Tarif.GUID) > -1
                End If
                If PrevTarif.Name.Length > 0 Then
                    Return MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(PrevTarifGUID) > -1
                End If
                ' An archived tariff with no named previous tariff counts as linked to every
                ' connection.
                Return True
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Connection-object variant. Group links replace tariff links whenever the group has any.
        ''' For an archived tariff, reached only with LookForArchive, the previous tariff GUID is
        ''' checked instead.
        ''' </summary>
        Friend Function LinkedToTik3(Connection As Settings.Connection, Optional LookForArchive As Boolean = False) As Boolean
            Try
                If Not LookForArchive Then
                    If Tarif.Archive Then Return False
                End If
                Dim linked As Boolean = False
                If Group.LinkedTiks.Count = 0 Then
                    If Not Tarif.Archive Then
                        linked = Connection.LinkedTarifs.IndexOf(Tarif.GUID) > -1
                    Else
                        linked = Connection.LinkedTarifs.IndexOf(PrevTarifGUID) > -1
                    End If
                Else
                    linked = Group.LinkedTiks.IndexOf(Connection.GUID) > -1
                End If
                ' Services are consulted only when ServicesWithLinkToTik is set and the group or
                ' tariff check failed, so they can only add a link.
                If ServicesWithLinkToTik Then
                    If Not linked Then
                        For i As Integer = CurServices.Count - 1 To 0 Step -1
                            Dim cs As CurServiceInfo = CurServices(i)
                            Dim sr As CustomServiceInfo = cs.DstService
                            If Not IsNothing(sr) Then
                                If sr.LinkedToTiks.IndexOf(Connection.GUID) > -1 Then Return True
                            End If
                        Next
                    End If
                End If
                ' A user with both the null tariff and the null group is linked to every
                ' connection, overriding the computed result.
                If Tarif.GUID = NullTarif.GUID And Group.GUID = NullGroup.GUID Then Return True
                Return linked
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Judges the link by the previous group and previous tariff rather than the current ones.
        ''' The archive check still uses the current tariff, and current services linked to the
        ''' connection win first.
        ''' </summary>
        Friend Function LinkedToTik4(Connection As Settings.Connection, Optional LookForArchive As Boolean = False) As Boolean
            Try
                Dim pg As GroupInfo = PrevGroup
                Dim pt As TarifInfo = PrevTarif
                If Not LookForArchive Then
                    If Tarif.Archive Then Return False
                End If
                For i As Integer = CurServices.Count - 1 To 0 Step -1
                    Dim cs As CurServiceInfo = CurServices(i)
                    Dim sr As CustomServiceInfo = cs.DstService
                    If Not IsNothing(sr) Then
                        If sr.LinkedToTiks.IndexOf(Connection.GUID) > -1 Then Return True
                    End If
                Next
                ' A previous group with any linked connections decides outright.
                If pg.LinkedTiks.Count > 0 Then
                    Return pg.LinkedTiks.IndexOf(Connection.GUID) > -1
                End If
                ' When there is a previous tariff, a connection GUID of 1000 or below is always
                ' linked. Above that, a non-archived previous tariff is checked against
                ' LinkedTarifs, and an archived one falls through to False. Without a previous
                ' tariff the result is False.
                If pt.GUID <> NullTarif.GUID Then
                    If Connection.GUID > 1000 Then
                        If Not pt.Archive Then
                            Return Connection.LinkedTarifs.IndexOf(pt.GUID) > -1
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function

        Friend Property LastFeeProcessed As Date
            Get
                Return _LastFeeProcessed
            End Get
            Set(value As Date)
                _LastFeeProcessed = value
            End Set
        End Property
        Friend Property LastChangeMoneyComment As String

#Region "Current Services"
        'подключенные сервисы

#End Region

    End Class

#End Region

End Class
End Namespace
