Imports MikroBILL.Core_Base
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Friend Class User
    Implements ICloneable

    Partial Friend Class BillingInfo : Implements ICloneable

#Region "Declarations"

#End Region

#Region "Public Members"


        Function GetEnabledServicesWithPay() As String
            Dim S As New Text.StringBuilder
            Try
                ' Services without a DstService are skipped. On an error the text built so far is
                ' returned. The result reads "Name - dd.MM.yyyy HH:mm, Name - ...", with the
                ' trailing comma removed.
                For c = 0 To CurServices.Count - 1
                    Dim curser = CurServices(c)
                    Dim tServ = CurServices(c).DstService
                    If Not IsNothing(tServ) Then
                        S.Append(tServ.Name & " - " & curser.LastFeeDate.ToString("dd.MM.yyyy HH:mm") & ", ")
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return S.ToString.TrimEnd.TrimEnd(",")
        End Function

        'определяем, работает ли юзер в выходные дни
        Friend ReadOnly Property CheckAccessInWeekend() As Boolean
            Get
                ' If reading StatusON throws, Res stays True and access is granted.
                Dim Res As Boolean = True
                Try
                    Res = StatusON
                    Dim useNewYearWork As Boolean = MyParams.IntegrityCheck And JsonConversionExtensions.IsNewYearTime(True)
                    ' A running account always passes. A stopped one gets weekend grace only when
                    ' AllowAccessOnWeekend is set.
                    If MyParams.AllowAccessOnWeekend Or Res Then
                        If Not Res Then
                            ' DayOfWeek gives Sunday = 0 and Saturday = 6.
                            Dim DayNo As Integer = Now.DayOfWeek 'суббота и воскресенье
                            Dim DaysStoped As Single = (Now - StopedDate).TotalDays
                            ' During the new-year period, when IntegrityCheck is on, any stop
                            ' under 2 days old keeps access on every day of the week.
                            If useNewYearWork Then
                                If DaysStoped < 2 Then
                                    Return True
                                End If
                            End If
                            ' And binds tighter than Or, so access is kept on Saturday within 1
                            ' day of the stop, or on Sunday within 2 days. A stop on Friday at
                            ' 20:00 is 1.92 days old on Sunday at 18:00, so access is still
                            ' allowed.
                            If DayNo = 6 And DaysStoped <= 1 Or DayNo = 0 And DaysStoped <= 2 Then
                                Res = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return Res
            End Get
        End Property

        Friend ReadOnly Property UseSMS() As Boolean
            Get
                Try
                    Dim Answer As Boolean = False
                    ' Returns True at the first SMS service found; an error is logged and counts
                    ' as False.
                    For i = CurServices.Count - 1 To 0 Step -1
                        Dim curser = CurServices(i)
                        Dim DstService = CurServices(i).DstService
                        If Not IsNothing(DstService) Then
                            If DstService.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                                Return True
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        Friend ReadOnly Property UseEmail() As Boolean
            Get
                Try
                    Dim Answer As Boolean = False
                    For i = CurServices.Count - 1 To 0 Step -1
                        Dim curser = CurServices(i)
                        Dim DstService = CurServices(i).DstService
                        If Not IsNothing(DstService) Then
                            If DstService.ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Then
                                Return True
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        'автонастройка клиентской службы SMS при начале работы в ней
        Public Sub CheckSMSService()
            Try
                Dim Answer As Boolean = False
                For i = CurServices.Count - 1 To 0 Step -1
                    Dim curser = CurServices(i)
                    Dim DstService = CurServices(i).DstService
                    If Not IsNothing(DstService) Then
                        If DstService.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                            Answer = True
                            Exit For
                        End If
                    End If
                Next
                If MyParams.AutoSMSservice And Not Answer Then
                    For i = 0 To MyParams.ClientServices.Count - 1
                        ' VB And and Or evaluate every operand, so both the Group and the Tarif
                        ' lookups run. Only the first SMS service linked to the user's group or
                        ' tariff is taken.
                        If MyParams.ClientServices(i).ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice And
                                (MyParams.ClientServices(i).LinkedGUIDs.IndexOf(Group.GUID) > -1 Or MyParams.ClientServices(i).LinkedGUIDs.IndexOf(Tarif.GUID) > -1) Then 'нашли сервис sms
                            ' FirstSMSConnect is never reset here, so the automatic add happens at
                            ' most once per object, even if the service is later dropped. Both
                            ' branches stop at the first matching service.
                            If Not FirstSMSConnect Then
                                FirstSMSConnect = True
                                ' The action is logged before the service is added.
                                WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, InitiatorType.Auto, 0, Parent.Autorize.ShortGUID, MyParams.ClientServices(i).GUID, Parent.Autorize.Client, "1", MyParams.ClientServices(i).Name)
                                CurServices.Add(New CurServiceInfo(Parent, MyParams.ClientServices(i).GUID, Now, True, 0, Now, "", Date.MaxValue))
                                Exit For
                            Else
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ' устанавливаем даты для RemovedDate == Date.MaxValue для юзера
        '- устанавливаем даты выключения для заархивированных услуг
        '- отключаем заархивированные услуги в списке CurServices
        Friend Property RemovedDate() As Date
            Get
                Return _RemovedDate
            End Get
            Set(ByVal value As Date)
                Try
                    ' Only a date other than Date.MaxValue changes membership: the parent is taken
                    ' out of the tariff's and the group's user lists. The field is set even if
                    ' that fails.
                    If value = Date.MaxValue Then
                        If value <> Date.MaxValue Then
                            Tarif.UsersFromTarif.Add(Parent)
                            Group.UsersFromGroup.Add(Parent)
                        End If
                    Else
                        Tarif.UsersFromTarif.Remove(Parent)
                        Group.UsersFromGroup.Remove(Parent)
                    End If
                Catch
                End Try
                _RemovedDate = value
            End Set
        End Property

        'определяем размер личного кредита абонента 
        'если стоит признак "не использовать кредит" то Credit будет = 0
        Friend ReadOnly Property MyCredit As Single
            Get
                ' On an error the value reached so far is returned, which may be 0 or the credit
                ' before the BlockMoneySize clamp.
                MyCredit = 0
                Dim AddMoney As Boolean = False
                Try
                    Select Case PersonalCreditAlgoritm
                        Case PersonalFeeOrCreditAlgoritmType.AsInTariff 'не используем кредит
                            MyCredit = Tarif.Credit
                            AddMoney = True
                        Case PersonalFeeOrCreditAlgoritmType.PercentOf 'проценты от кредита тарифа
                            ' For example, PersonalCredit 50 on a tariff credit of 200 gives 100.
                            MyCredit = Tarif.Credit * CSng(PersonalCredit / 100)
                        Case PersonalFeeOrCreditAlgoritmType.Absolute 'задаем числом
                            MyCredit = PersonalCredit
                        Case Else
                            MyCredit = Tarif.Credit
                            AddMoney = True
                    End Select
                    ' The override runs only for AsInTariff and unrecognized algorithms, not for
                    ' PercentOf. A money-account credit of at least 0.01 in size replaces the
                    ' tariff value, rounded to two places.
                    If AddMoney Then 'для тарифа и для процентов от тарифного кредита - размер кредита может быть задан в личном поле кредита
                        If Not IsNothing(Parent.Billing.MoneyAccountObj) Then
                            If Math.Abs(Parent.Billing.MoneyAccountObj.Credit) >= 0.01 Then
                                MyCredit = Math.Round(Parent.Billing.MoneyAccountObj.Credit, 2)
                            End If
                        End If
                    End If
                    If MyParams.BlockMoneySize <= 0 Then 'Если размер блок-суммы = 0 то используется кредит тарифа
                        ' With BlockMoneySize <= 0 the credit is raised to at least
                        ' -BlockMoneySize. With -50, a credit of 20 becomes 50 and 100 stays. With
                        ' 0, a negative credit becomes 0.
                        If -MyCredit > MyParams.BlockMoneySize Then
                            MyCredit = -MyParams.BlockMoneySize 'если разрешено уходить в <минус>, то при расчете разрешеного отрицательного кредита не смотреть на личный добавочный кредит абонента???
                        End If
                    Else
                        ' With a positive BlockMoneySize only a negative credit of smaller size is
                        ' pushed down to -BlockMoneySize. With 30, -10 becomes -30, while -40, 0
                        ' and positive credits stay.
                        If MyCredit > -MyParams.BlockMoneySize And MyCredit < 0 And MyParams.BlockMoneySize > 0 Then
                            MyCredit = -MyParams.BlockMoneySize 'если разрешено уходить в <минус>, то при расчете разрешеного отрицательного кредита не смотреть на личный добавочный кредит абонента???
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Get
        End Property

        'определяем размер личного кредита абонента 
        Friend ReadOnly Property MyCredit2 As Single
            Get
                ' The same lookup as MyCredit but without the BlockMoneySize clamp.
                MyCredit2 = 0
                Dim AddMoney As Boolean = False
                Try
                    Select Case PersonalCreditAlgoritm
                        Case PersonalFeeOrCreditAlgoritmType.AsInTariff 'не используем кредит
                            MyCredit2 = Tarif.Credit
                            AddMoney = True
                        Case PersonalFeeOrCreditAlgoritmType.PercentOf 'проценты от кредита тарифа
                            MyCredit2 = Tarif.Credit * CSng(PersonalCredit / 100)
                        Case PersonalFeeOrCreditAlgoritmType.Absolute 'задаем числом
                            MyCredit2 = PersonalCredit
                        Case Else
                            MyCredit2 = Tarif.Credit
                            AddMoney = True
                    End Select
                    If AddMoney Then 'для тарифа и для процентов от тарифного кредита - размер кредита может быть задан в личном поле кредита
                        If Not IsNothing(Parent.Billing.MoneyAccountObj) Then
                            If Math.Abs(Parent.Billing.MoneyAccountObj.Credit) >= 0.01 Then
                                MyCredit2 = Math.Round(Parent.Billing.MoneyAccountObj.Credit, 2)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Get
        End Property

        'проверяем, не попадает ли Тариф юзера в тариф-блокировщик
        '- если тариф юзера используется как тариф-блокировщик, то для всех юзеров в нем не проверять доступ в интернет
        Friend ReadOnly Property OnBlockerTarif()
            Get
                Try
                    ' True when any connection uses the user's tariff as its block tariff. The
                    ' property has no As clause, so callers get an Object holding the Boolean.
                    For i = 0 To MyParams.ConnectParams.Count - 1
                        If MyParams.ConnectParams(i)._BlockTarifGUID = Tarif.GUID Then
                            Return True
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        'показатели тафика пользователя на текущем тике 
        Friend Sub SetUserMikrotikTraffic(ByVal Rx As Decimal, ByVal Tx As Decimal, ByVal TikGUID As Long)
            Try
                ' Keeps one entry per TikGUID: an existing entry is updated in place, otherwise a
                ' new one is appended.
                For i1 = 0 To UserMikrotikTraffic.Count - 1
                    If UserMikrotikTraffic(i1).TikGUID = TikGUID Then
                        UserMikrotikTraffic(i1).Rx = Rx
                        UserMikrotikTraffic(i1).Tx = Tx
                        Exit Sub
                    End If
                Next
                UserMikrotikTraffic.Add(New User.BillingInfo.TrafficAndTiks(Rx, Tx, TikGUID))
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        End Sub

        'показатели тафика пользователя на текущем тике 
        Friend Function GetUserMikrotikTraffic(ByVal TikGUID As Long) As SpeedData
            ' An unknown TikGUID returns a fresh SpeedData.
            Dim Res As New SpeedData
            Try
                For i1 = 0 To UserMikrotikTraffic.Count - 1
                    If UserMikrotikTraffic(i1).TikGUID = TikGUID Then
                        Res.Rx = UserMikrotikTraffic(i1).Rx
                        Res.Tx = UserMikrotikTraffic(i1).Tx
                        Return Res
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Return Res
        End Function

        'выбираем какой профиль использовать
        Friend ReadOnly Property PPPprofile() As String
            Get
                Dim Res As String = ""
                Try
                    If Group.Name.Length > 0 Then
                        ' A named group wins. Active accounts get PPPprofile, and stopped ones get
                        ' PPPprofile2, falling back to PPPprofile when PPPprofile2 is empty. A
                        ' group that resolves to an empty profile still hands over to the tariff.
                        Res = If(StatusON, Group.PPPprofile, If(Group.PPPprofile2.Length = 0, Group.PPPprofile, Group.PPPprofile2))
                    End If
                    If Res.Length = 0 And Tarif.Name.Length > 0 Then
                        Res = If(StatusON, Tarif.PPPprofile, If(Tarif.PPPprofile2.Length = 0, Tarif.PPPprofile, Tarif.PPPprofile2))
                    End If
                    ' The result is never empty here, unlike ClearPPPprofile.
                    If Res.Length = 0 Then Res = "default"
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return Res
            End Get
        End Property

        'выбираем какой профиль использовать
        Friend ReadOnly Property ClearPPPprofile() As String
            Get
                ' The same lookup as PPPprofile, but it returns "" when neither group nor tariff
                ' gives a profile.
                Dim Res As String = ""
                Try
                    If Group.Name.Length > 0 Then
                        Res = If(StatusON, Group.PPPprofile, If(Group.PPPprofile2.Length = 0, Group.PPPprofile, Group.PPPprofile2))
                    End If
                    If Res.Length = 0 And Tarif.Name.Length > 0 Then
                        Res = If(StatusON, Tarif.PPPprofile, If(Tarif.PPPprofile2.Length = 0, Tarif.PPPprofile, Tarif.PPPprofile2))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return Res
            End Get
        End Property

        'выбираем интернет включен или выключен
        Friend ReadOnly Property InputTrafWithOutput() As Boolean
            Get
                Try
                    ' A named group decides even when its value is False; the tariff is consulted
                    ' only when the group name is empty.
                    If Group.Name.Length > 0 Then
                        Return Group.InputTrafWithOutput
                    ElseIf Tarif.Name.Length > 0 Then
                        Return Tarif.InputTrafWithOutput
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return False
            End Get
        End Property

        'используется ли TurboMode
        Friend Property TurboLen() As Integer
            Get
                Return _TurboLen
            End Get
            Set(ByVal value As Integer)
                _TurboLen = value
            End Set
        End Property

        'идентификатор отложенного платежа
        Friend Property DelayedFeeGUID() As Long
            Get
                Return _DelayedFeeGUID
            End Get
            Set(ByVal value As Long)
                _DelayedFeeGUID = value
            End Set
        End Property

        'блокировка юзера, т.к. нет денег
        Friend Property BlockedWithNoMoney() As Boolean
            Get
                Return _BlockedWithNoMoney
            End Get
            Set(ByVal value As Boolean)
                ' Before MyParams.Initialized every assignment is dropped: the field keeps its old
                ' value and none of the block side effects run.
                If MyParams.Initialized Then
                    Dim BlNeedToUpdateRecomendations As Boolean = False
                    If _BlockedWithNoMoney <> value Then
                        NeedToUpdateRecomendations = True
                        BlNeedToUpdateRecomendations = True
                    End If
                    If _BlockedWithNoMoney = False And value = True Then
                        ' The field is set before the calls below, so anything they read from this
                        ' account already shows it blocked; the assignment after the If only
                        ' repeats it.
                        _BlockedWithNoMoney = value

                        Try
                            If Tarif.PayTime = PayTimeInfo.PreFee Then
                                SendMoneyOfDay(Parent)
                                ' The balance row is written only for a prepaid tariff, when the
                                ' block is not silenced and the balance is still above the credit
                                ' floor (Money > -MyCredit). BlNeedToUpdateRecomendations is
                                ' always True in this branch, since the value went from False to
                                ' True.
                                If Not NoMessageAboutBlock And BlNeedToUpdateRecomendations And Money > -MyCredit Then
                                    WaitNewCash(Parent)
                                    NoWaitCash = False
                                    ' A zero-cash row carrying the current balance. The balance is
                                    ' rounded away from zero to two places, and a comma is
                                    ' replaced by a dot for SQL, so 12.345 is written as "12.35".
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(Parent.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Strings(1425)) & "','" & Math.Round(CDec(Parent.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "',10,'0', 0, '" & 0 & "', '99', 0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                End If
                                UpdateUserInDB(Parent, False, Nothing, False, True)
                            End If
                            ' Runs on every new block, not only for prepaid tariffs.
                            CheckAutoPromisedPay(Parent)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        ' Cleared after every False-to-True change, whatever the tariff, so
                        ' NoMessageAboutBlock silences only one block.
                        NoMessageAboutBlock = False
                    End If
                    _BlockedWithNoMoney = value
                End If
            End Set
        End Property

        'синхронизировать mac-адреса и IP при биллинг-запросах
        Friend Property SyncMacAndIP() As Boolean

        'синхронизировать mac-адреса и IP при биллинг-запросах - тип передачи IP-адреса
        Friend Property SyncMacAndIP_Adr() As Integer

        'идентификатор зрителя на смотрешке
        Friend Property SmotreshkaUserID() As String
            Get
                Return _SmotreshkaUserID
            End Get
            Set(ByVal value As String)
                _SmotreshkaUserID = value
                ' On .NET 6 String.GetHashCode is randomized per process, so SmotreshkaUserID_INT
                ' differs between runs and must not be stored or compared across restarts. A
                ' Nothing value is stored first and then throws here.
                SmotreshkaUserID_INT = value.GetHashCode
            End Set
        End Property

        'идентификатор зрителя на IPTVPORTAL
        Friend Property IPTVPORTAL_UserID() As Integer
            Get
                Return _IPTVPORTAL_UserID
            End Get
            Set(ByVal value As Integer)
                _IPTVPORTAL_UserID = value
            End Set
        End Property

        'идентификатор юзера на Винке
        Friend Property Wink_UserName() As String
            Get
                Return _Wink_UserName
            End Get
            Set(ByVal value As String)
                Try
                    If MyParams.Initialized Then
                        If _Wink_UserName.Length > 0 Then
                            For i = Parent.Billing.CurServices.Count - 1 To 0 Step -1
                                Dim curser = Parent.Billing.CurServices(i)
                                Dim DstService = Parent.Billing.CurServices(i).DstService
                                If Not IsNothing(DstService) Then
                                    If DstService.ServiceType = CustomServiceInfo.ServiceTypeInfo.Wink Then
                                        ' Runs before the field changes, so the Wink disable still
                                        ' sees the old user name. If the old name is Nothing,
                                        ' Length throws, the error is logged and the new value is
                                        ' still stored.
                                        ProcessWinkDisable(Parent, DstService, Nothing) 'пробуем обновить на Винке перед тем, как сменим
                                    End If
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                _Wink_UserName = value
            End Set
        End Property

#Region "Group"
        Friend ReadOnly Property PrevGroup As GroupInfo
            Get
                Dim Res = FindGroupIndexFromGUID(_PrevGroupGUID)
                ' Resolved from _PrevGroupGUID on every read. NullGroup stands in for an unknown
                ' GUID, so the result is never Nothing.
                If Not IsNothing(Res) Then Return Res Else Return NullGroup
            End Get
        End Property
        Friend Property Group() As GroupInfo
            Get
                Return _Group
            End Get
            Set(ByVal value As GroupInfo)
                Try
                    ' Removing the user from the old group's list first leaves them in at most one
                    ' group's list after the change.
                    If Not IsNothing(_Group) Then _Group.UsersFromGroup.Remove(Parent)
                Catch
                End Try
                Dim GroupChanged As Boolean = False
                If Not IsNothing(_Group) Then
                    ' The first assignment, with no previous group, never counts as a change.
                    GroupChanged = _Group.GUID <> value.GUID
                End If
                _Group = value
                Try
                    Dim NoPerent As Boolean = True
                    If Not IsNothing(Parent) Then
                        ' The user is added to the new group's list only while RemovedDate is
                        ' Date.MaxValue, or when Billing is Nothing.
                        If Not IsNothing(Parent.Billing) Then NoPerent = Parent.Billing.RemovedDate = Date.MaxValue
                        If NoPerent Then _Group.UsersFromGroup.Add(Parent)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If GroupChanged Then
                    If MyParams.Initialized Then NeedToUpdateRecomendations = True
                End If
            End Set
        End Property
#End Region


#Region "Tarif"
        Friend Property PrevTarifGUID() As Long
            Get
                Return _PrevTarifGUID
            End Get
            Set(ByVal value As Long)
                ' An unchanged GUID skips the lookup.
                If value = _PrevTarifGUID Then Return
                Dim ResTemp = FindTarifIndexFromGUID(value)
                If Not IsNothing(ResTemp) Then
                    _PrevTarif = ResTemp
                Else
                    _PrevTarif = NullTarif
                End If
                _PrevTarifGUID = value
            End Set
        End Property
        Public ReadOnly Property PrevTarif() As TarifInfo
            Get
                Dim ResTemp = FindTarifIndexFromGUID(_PrevTarifGUID)
                ' Resolved from _PrevTarifGUID on every read, with NullTarif for an unknown GUID,
                ' so the result is never Nothing.
                If Not IsNothing(ResTemp) Then Return ResTemp Else Return NullTarif
            End Get
        End Property
#End Region


        'проверяем необходимость перезаписи шлюза по умолчанию
        '- если в группе или тарифе заполнено NoWriteGetway = True - то перезапись игнорировать
        Friend Function NoWriteGetway(ByVal MT_Obj As MikroTikObjects) As Boolean
            Try
                ' Only a named group or tariff counts. A flag set on either wins over the
                ' connection, but False there does not override a connection set to True.
                If Group.Name.Length > 0 And Group.NoWriteGetway Then Return True
                If Tarif.Name.Length > 0 And Tarif.NoWriteGetway Then Return True
                Dim TikConn = MT_Obj.MyConnection
                If Not IsNothing(TikConn) Then
                    ' Without a connection the result is False.
                    Return TikConn.NoWriteGetway
                End If
                Return False
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return False
        End Function

        ' возвращает, используется ли данный тик для работы этого пользователя
        Friend Function LinkedToTik(ByVal TikID As String, Optional ReturnZeroIfNotFound As Boolean = True) As Boolean
            'обойдемся без сложных проверок, т.к. при синхронизации не обновится GUID тарифа
            Try
                ' An archived tariff links the user to no tik, whatever the services or group say.
                If Tarif.Archive Then Return False
                For i = CurServices.Count - 1 To 0 Step -1
                    Dim curser = CurServices(i)
                    Dim DstService = curser.DstService
                    If Not IsNothing(DstService) Then
                        If DstService.LinkedToTiks.Count > 0 Then
                            ' The service and group lookups always pass True to FindTikIndex; the
                            ' caller's ReturnZeroIfNotFound reaches only the tariff lookup. Any
                            ' failed lookup ends in the empty Catch and returns False.
                            Dim DstTik = MyParams.ConnectParams(FindTikIndex(TikID, -1, True))
                            Dim tTikInd = DstService.LinkedToTiks.IndexOf(DstTik.GUID)
                            If tTikInd > -1 Then
                                Return True
                            End If
                        End If
                    End If
                Next
                If Group.Name.Length > 0 Then
                    ' Group links count only when the first entry is above 10000; otherwise the
                    ' tariff decides.
                    If Group.LinkedTiks.Count > 0 AndAlso Group.LinkedTiks(0) > 10000 Then 'если = 10000 то не удаляли его
                        Dim tInd As Integer = FindTikIndex(TikID, -1, True)
                        If tInd > -1 And tInd < MyParams.ConnectParams.Count Then
                            Return Group.LinkedTiks.IndexOf(MyParams.ConnectParams(tInd).GUID) > -1
                        Else
                            Return False
                        End If
                    End If
                End If
                If Tarif.Name.Length > 0 Then
                    Dim tInd As Integer = FindTikIndex(TikID, -1, ReturnZeroIfNotFound)
                    If tInd > -1 And tInd < MyParams.ConnectParams.Count Then
                        Return MyParams.ConnectParams(tInd).LinkedTarifs.IndexOf(Tarif.GUID) > -1
                    Else
                        Return False
                    End If
                ElseIf MyParams.ConnectParams.Count > 0 Then
                    ' With no named tariff the user is tied only to the first connection, matched
                    ' as "IP:Port" text, so TikID must use that form.
                    Return (TikID = MyParams.ConnectParams(0).IP & ":" & MyParams.ConnectParams(0).Port)
                End If
            Catch
            End Try
            Return False
        End Function

        Friend Function LinkedToTik2(ByVal TikInd As Integer, Optional LookForArchive As Boolean = False) As Boolean
            Try
                ' Out-of-range indexes return False before any list is read.
                If Not LookForArchive Then If Tarif.Archive Then Return False
                If TikInd < 0 Or TikInd > MyParams.ConnectParams.Count - 1 Then Return False
                'v 6.5.3 - если есть услуга, привязанная к тик-у - то привязываем к тикам через услуги, а не через тарифы и группы
                For i = CurServices.Count - 1 To 0 Step -1
                    Dim curser = CurServices(i)
                    Dim DstService = curser.DstService
                    If Not IsNothing(DstService) Then
                        Dim CheckTik = MyParams.ConnectParams(TikInd)
                        If DstService.LinkedToTiks.IndexOf(CheckTik.GUID) > -1 Then
                            Return True
                        End If
                    End If
                Next
                ' Non-empty group links decide on their own; the tariff is consulted only when the
                ' group lists no tiks.
                If Group.LinkedTiks.Count > 0 Then Return Group.LinkedTiks.IndexOf(MyParams.ConnectParams(TikInd).GUID) > -1
                If MyParams.ConnectParams.Count <= TikInd Then Return False
                If Not Tarif.Archive Then
                    Return MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(Tarif.GUID) > -1
                Else
                    ' With LookForArchive on an archived tariff, the previous tariff decides.
                    ' Without a named previous tariff the user is linked to every tik.
                    If PrevTarif.Name.Length > 0 Then
                        Return MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(PrevTarifGUID) > -1
                    Else
                        Return True
                    End If
                End If
            Catch
            End Try
            Return False
        End Function

        Friend Function LinkedToTik3(ByVal Connection As Connection, Optional LookForArchive As Boolean = False) As Boolean
            Try
                If Not LookForArchive Then If Tarif.Archive Then Return False
                Dim Res As Boolean = False
                ' Group links override the tariff here. For an archived tariff the previous tariff
                ' GUID is used.
                If Group.LinkedTiks.Count = 0 Then
                    If Not Tarif.Archive Then
                        Res = Connection.LinkedTarifs.IndexOf(Tarif.GUID) > -1
                    Else
                        Res = Connection.LinkedTarifs.IndexOf(PrevTarifGUID) > -1
                    End If
                Else
                    Res = Group.LinkedTiks.IndexOf(Connection.GUID) > -1
                End If
                ' Services are consulted only when ServicesWithLinkToTik is set and the group or
                ' tariff gave no link.
                If ServicesWithLinkToTik Then
                    If Not Res Then
                        For i = CurServices.Count - 1 To 0 Step -1
                            Dim curser = CurServices(i)
                            Dim DstService = curser.DstService
                            If Not IsNothing(DstService) Then
                                If DstService.LinkedToTiks.IndexOf(Connection.GUID) > -1 Then
                                    Return True
                                End If
                            End If
                        Next
                    End If
                End If
                ' A user with neither tariff nor group is linked to every connection. This check
                ' comes last and overrides a False result.
                If Tarif.GUID = NullTarif.GUID And Group.GUID = NullGroup.GUID Then Return True
                Return Res
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return False
        End Function

        Friend Function LinkedToTik4(ByVal Connection As Connection, Optional LookForArchive As Boolean = False) As Boolean
            Try
                ' The result is decided by the previous group and tariff, not the current ones;
                ' only the archive check looks at the current tariff.
                Dim TmpGroup = PrevGroup
                Dim TmpTarif As TarifInfo = PrevTarif
                If Not LookForArchive Then If Tarif.Archive Then Return False
                For i = CurServices.Count - 1 To 0 Step -1
                    Dim curser = CurServices(i)
                    Dim DstService = curser.DstService
                    If Not IsNothing(DstService) Then
                        If DstService.LinkedToTiks.IndexOf(Connection.GUID) > -1 Then
                            Return True
                        End If
                    End If
                Next
                If TmpGroup.LinkedTiks.Count > 0 Then Return TmpGroup.LinkedTiks.IndexOf(Connection.GUID) > -1
                If Not TmpTarif.GUID = NullTarif.GUID Then
                    ' A connection GUID of 1000 or less links any user who has a previous tariff.
                    ' An archived previous tariff falls through to False.
                    If Connection.GUID > 1000 Then
                        If Not TmpTarif.Archive Then
                            Return Connection.LinkedTarifs.IndexOf(TmpTarif.GUID) > -1
                        End If
                    Else
                        Return True 'для портальных и виртуальных тиков
                    End If
                Else
                    Return False 'Если не привязан тарифный план
                End If
            Catch
                Return False
            End Try
            Return False
        End Function

        'дата последнего списания за услуги
        Friend Property LastFeeProcessed() As Date
            Get
                Return _LastFeeProcessed
            End Get
            Set(ByVal value As Date)
                _LastFeeProcessed = value
            End Set
        End Property

        Friend Property LastChangeMoneyComment() As String

#End Region

    End Class

End Class
End Namespace
