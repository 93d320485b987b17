' Holds a user's authorization settings: client name, login, password, two generated account
' numbers, service start and stop dates, the enabled flag, dial-in and interface names, and the
' IP/MAC records. Most setters keep hash and uppercase copies in step with the raw value. Once
' MyParams.Initialized is true, some setters also act on the outside world. They queue NetIdent
' trigger actions, refresh credentials on the first IP_MAC entry, write rows to the `moneys` table
' through AddToSQLStack, send add-days SMS, or recheck interface record IDs. The constructor
' assigns Parent first because later setters read Parent.Billing.
Namespace ZentaLia
Partial Class User
    Implements ICloneable
    Partial Class BillingInfo
        Implements ICloneable
        ''' <summary>
        ''' Pairs a parent tik identifier with a destination interface name; ParentTik defaults to
        ''' -1 when no value is given.
        ''' </summary>
        Friend Class LansAndTiks
            Friend ParentTik As Long = -1            'Тиктрафик
            Friend DstInterface As String = ""
            Public Sub New(ParentTik_ As Long, DstInterface_ As String)
                ParentTik = ParentTik_
                DstInterface = DstInterface_
            End Sub
        End Class
        ''' <summary>
        ''' Language codes are stored as integers, with -1 kept for an unknown language.
        ''' </summary>
        Friend Enum UserWEBlanguageInfo As Integer
            Unknown = -1
            RUS = 0
            ENG = 1
            UKR = 2
            KAZ = 3
            GREEK = 4
            ROM = 5
            HAY = 6
            UZ = 7
        End Enum
    End Class

    Friend Class AutorizeSettings
        Implements ICloneable

        Friend Property Client As String
            Get
                Return _Client
            End Get
            Set(value As String)
                ' Only before initialization is an empty name filled in: first from GetFirstLogin,
                ' then from a random 10-character string over MyParams.EtalonChars. After
                ' initialization an empty name is stored as given.
                If MyParams.Initialized = False Then
                    If value.Length = 0 Then
                        value = GetFirstLogin(0, Nothing)(0)
                        If value.Length = 0 Then value = GetRandomString(10, MyParams.EtalonChars)
                    End If
                End If
                _Client = value
                ' The hash and uppercase copies are refreshed on every set, so case-insensitive
                ' comparisons can use ClientUP and ClientUPIntHash.
                ClientIntHash = value.GetHashCode
                ClientUP = _Client.ToUpper
                ClientUPIntHash = ClientUP.GetHashCode
            End Set
        End Property

        Friend ReadOnly Property MoneyAccountOrShortGUID As Long
            Get
                ' Returns the billing money account only when Parent, Parent.Billing and
                ' MoneyAccountObj all exist; otherwise falls back to ShortGUID. The `moneys`
                ' inserts below use this as `user_name`.
                If IsNothing(Parent) = False Then
                    If IsNothing(Parent.Billing) = False Then
                        If IsNothing(Parent.Billing.MoneyAccountObj) Then Return ShortGUID
                        Return Parent.Billing.MoneyAccount
                    Else
                        Return ShortGUID
                    End If
                Else
                    Return ShortGUID
                End If
            End Get
        End Property

        Friend Property ShortGUID As Long       'Код аккаунта (логин (и пароль теперь))
            Get
                Return _ShortGUID
            End Get
            Set(value As Long)
                ' When NoGenNewGUIDs is false, a negative value is replaced by a random 15-digit
                ' number. The number is drawn again until FindUSRindexFromShortGUID returns
                ' Nothing for it. When NoGenNewGUIDs is true, negatives are stored unchanged.
                If NoGenNewGUIDs = False Then
                    If value < 0 Then
                        value = GetRandomString(15, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Do While IsNothing(FindIndexCore.FindUSRindexFromShortGUID(value, 0, Nothing, -1)) = False
                            value = GetRandomString(15, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Loop
                    End If
                End If
                _ShortGUID = value
            End Set
        End Property

        Public Property ShortGUID2 As Integer
            Get
                Return _ShortGUID2
            End Get
            Set(value As Integer)
                ' Only values from 10000 to 9999999 are kept, e.g. 123456. Anything else, e.g. 500
                ' or -1, is replaced by random 7-digit numbers drawn until
                ' FindUSRindexFromShort2GUID returns a negative index for one of them.
                If value < 10000 Or value > 9999999 Then
                    Dim Rnd As Integer = GetRandomString(7, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    Do While FindIndexCore.FindUSRindexFromShort2GUID(Rnd, 0) >= 0
                        Rnd = GetRandomString(7, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    Loop
                    _ShortGUID2 = Rnd
                Else
                    _ShortGUID2 = value
                End If
            End Set
        End Property

        Friend Property Login As String         'Логин
            Get
                Return _Login
            End Get
            Set(value As String)
                ' After initialization, a changed login with NoAction false queues a NetIdent
                ' trigger for Parent and refreshes credentials on the first IP_MAC entry. Both
                ' happen only when that list is not empty. Exceptions are logged, not rethrown.
                If MyParams.Initialized Then
                    If _Login <> value And NoAction = False Then
                        Try
                            _Login = value
                            LoginHash = GenerateMD5(value)
                            LoginIntHash = value.GetHashCode
                            LoginUP = value.ToUpper
                            LoginUPIntHash = LoginUP.GetHashCode
                            If IP_MAC.Count > 0 Then
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Parent, Settings.TriggerAction.NetIdent))
                                IP_MAC(0).RefreshCrendentials(False)
                            End If
                        Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                End If

                ' Repeated outside the conditional branch so the login, its MD5, its hash and its
                ' uppercase forms match whichever path was taken, including before initialization.
                _Login = value
                LoginHash = GenerateMD5(value)
                LoginIntHash = value.GetHashCode
                LoginUP = value.ToUpper
                LoginUPIntHash = LoginUP.GetHashCode
            End Set
        End Property
        Friend Property Pass As String          'Пароль
            Get
                Return _Pass
            End Get
            Set(value As String)
                ' PassHash holds the MD5 of the plain password and is refreshed on every set.
                _Pass = value
                PassHash = GenerateMD5(value)
                If MyParams.Initialized Then
                    Try
                        If _Pass <> value And NoAction = False Then
                            _Pass = value
                            PassHash = GenerateMD5(value)
                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Parent, Settings.TriggerAction.NetIdent))
                            If IP_MAC.Count > 0 Then IP_MAC(0).RefreshCrendentials(False)
                        End If
                    Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
                ' The final assignment leaves _Pass and PassHash matching the new value after the
                ' conditional block, whatever happened inside it.
                _Pass = value
                PassHash = GenerateMD5(value)
            End Set
        End Property
        Friend Sub SetMac(MAC As String, N As Integer)      'Запись MAC
            Try
                ' A MAC without colons gets one inserted every three positions, starting at index
                ' 2 and stopping before index 15. For example, "AABBCCDDEEFF" becomes
                ' "AA:BB:CC:DD:EE:FF" and is then lowercased. An empty MAC skips the loop and is
                ' stored as "".
                For cx As Integer = 0 To MAC.Length - 1
                    If MAC.Contains(":") = False Then
                        Dim xc As Integer = 2
                        While xc < 15 And xc < MAC.Length
                            MAC = MAC.Insert(xc, ":")
                            xc += 3
                        End While
                    End If
                    MAC = MAC.ToLower
                Next
                ' An index N beyond the list is ignored without error.
                If IP_MAC.Count > N Then IP_MAC(N).MAC = MAC
            Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Scans from the last entry to the first, so the highest matching index wins. Returns -1
        ''' when nothing matches or an exception is logged.
        ''' </summary>
        Friend Function GetMACid2(MAC As Long) As Integer        'Нахождение IP адреса ACC индекса по MAC адресу (2 работает не через индексы, а по адресам MAC)
            Try
                Dim Intx As Integer = IP_MAC.Count - 1
                For N As Integer = Intx To 0 Step -1
                    If MAC = IP_MAC(N).MAC_INT Then Return N
                Next
            Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
            End Try
            Return -1
        End Function
        ''' <summary>
        ''' Same backward scan as GetMACid2, comparing the integer form of the IP.
        ''' </summary>
        Friend Function GetIPid2(IP As Integer) As Integer        'Нахождение IP адреса ACC индекса по IP адресу (2 работает не через индексы, а по адресам IP)
            Try
                Dim Intx As Integer = IP_MAC.Count - 1
                For N As Integer = Intx To 0 Step -1
                    If IP = IP_MAC(N).IP_INT Then Return N
                Next
            Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
            End Try
            Return -1
        End Function
        Friend ReadOnly Property StartDate As Date
            Get
                Return _StartDate
            End Get
        End Property
        Friend Property Date1 As String 'Дата заморозки услуги
            Get
                Return _Date1
            End Get
            Set(value As String)
                Try
                    ' Any change of the freeze date cancels the billing's pending
                    ' start-at-first-day setting.
                    If _Date1 <> value Then
                        If IsNothing(Parent.Billing) = False Then
                            Parent.Billing.StartMeAt1St = False
                            Parent.Billing.StartMeAt1StDate = Nothing
                        End If
                    End If
                    _Date1 = value
                    ' StartDate falls back to Date.MinValue when the string does not parse. A
                    ' MinValue date is never in the future, so no log row is written for it.
                    If Date.TryParse(value, _StartDate) = False Then _StartDate = Date.MinValue
                    If MyParams.Initialized Then
                        ' A negative difference means the start date lies in the future. Only then
                        ' is a zero-cash `moneys` row logged, with the date text stripped of a
                        ' "00:00:00" or "0:00:00" time part.
                        If (Now - _StartDate).TotalSeconds < 0 Then
                            If IsDate(Date1) Then
                                Dim Comment = EscapeString(String.Format(Strings(1514), _StartDate)).Replace("00:00:00", "").Replace("0:00:00", "")

                                Dim actionsubid = "0"
                                Dim actionsubsubid = ""
                                ' LastDaysAddInitiator is used once: a positive value marks the
                                ' row with actionsubid 1 and itself as actionsubsubid, then is
                                ' reset to 0.
                                If LastDaysAddInitiator > 0 Then
                                    actionsubid = 1
                                    actionsubsubid = LastDaysAddInitiator
                                    LastDaysAddInitiator = 0
                                End If
                                Dim sql = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & 0 & "','" & Strings(210) & "','" & Comment & "','" & 0 & "','" & EscapeString(Login) & "','" & actionsubid & "', '" & actionsubsubid & "', 0, '" & 0 & "', '',1);"
                                AddToSQLStack(sql, True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        End If
                    End If
                Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property
        Friend ReadOnly Property StopDate As Date
            Get
                Return _StopDate
            End Get
        End Property
        Friend Property Date2 As String        'Дата окончания действия услуги
            Get
                Return _Date2
            End Get
            Set(value As String)
                Try
                    ' The baseline for counting added days is the previous stop date, or now if
                    ' that date has already passed.
                    Dim StopDateTime = _StopDate
                    If (Now - StopDateTime).TotalSeconds > 0 Then StopDateTime = Now
                    _Date2 = value
                    ' An unparsable string makes StopDate Date.MaxValue; the resulting day
                    ' difference is far above 999, so no SMS is sent.
                    If Date.TryParse(value, _StopDate) = False Then _StopDate = Date.MaxValue

                    If MyParams.Initialized Then
                        Dim DiffDAYS = CSng((_StopDate - StopDateTime).TotalDays)
                        ' Only extensions between 0.001 and 999 days trigger the SMS; shortening
                        ' or an unchanged date does not. Example: old stop date in the past, new
                        ' one 30 days ahead, so DiffDAYS is about 30 and 30.0 is sent after
                        ' rounding to 4 places.
                        If DiffDAYS >= 0.001 And DiffDAYS <= 999 Then
                            ProcessAddDaysSMS(Parent, Math.Round(DiffDAYS, 4, MidpointRounding.AwayFromZero))
                        End If
                    End If
                Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property
        Friend Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                If MyParams.Initialized Then
                    If _Enabled <> value Then
                        ' The 5-second check skips logging for users whose billing record was just
                        ' created; the ShortGUID check skips users without an assigned code.
                        If (Now - Parent.Billing.CreationDate).TotalSeconds > 5 Then
                            If ShortGUID > -1 Then
                                ' Money of the day is sent before the row below, which records the
                                ' current balance rounded to 2 places with a dot separator.
                                SendMoneyOfDay(Parent)
                                Dim Comment As String
                                If value Then Comment = Strings(1115) Else Comment = Strings(1114)
                                If EnabledComment.Trim.Length > 0 Then Comment &= " (" & EscapeString(EnabledComment) & ")"
                                Dim actionsubid = ChangeEnabledParentGUID
                                ' Logged with actionid 24. `client_login` is the login when
                                ' MoneyAccount is 0, otherwise ShortGUID. ChangeEnabledParentGUID
                                ' goes into `actionsubid`.
                                Dim sql = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Comment) & "','" & Math.Round(CDec(Parent.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(If(Parent.Billing.MoneyAccount = 0, Login, ShortGUID)) & "',24, '" & actionsubid & "', 0, '0', '', 0);"
                                AddToSQLStack(sql, True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                            ' The field first: the check works out his state from it.
                            If value = True Then _Enabled = value : AddCheckUnblock(Parent)
                        End If
                        ' EnabledComment applies to a single change after initialization and is
                        ' cleared once that change is seen.
                        EnabledComment = ""
                    End If
                End If
                ' Before initialization, or when the value is unchanged, only the field is set.
                ' ChangeEnabledParentGUID is reset on every set.
                _Enabled = value
                ChangeEnabledParentGUID = 0
            End Set
        End Property
        Friend Property HotSpot As Boolean
            Get
                Return _HotSpot
            End Get
            Set(value As Boolean)
                ' Turning HotSpot on clears dial-in state; turning it off leaves dial-in
                ' untouched.
                If value Then
                    _DialIn = False
                    _DialInName = ""
                End If
                _HotSpot = value
            End Set
        End Property
        Friend Property DialIn As Boolean
            Get
                ' The getter recomputes the flag from the name on each read, so setting True while
                ' the name is empty still reads back False.
                If _DialInName.Length = 0 Then
                    _DialIn = False
                Else
                    _DialIn = True
                End If
                Return _DialIn
            End Get
            Set(value As Boolean)
                _DialIn = value
                If value = False Then _DialInName = ""
            End Set
        End Property
        Friend Property DialInName As String
            Get
                Return _DialInName
            End Get
            Set(value As String)
                Try
                    ' The name is lowercased and kept only when PPP_Auth.IndexOf finds it;
                    ' otherwise both the name and the flag are cleared.
                    value = value.ToLower
                    If PPP_Auth.IndexOf(value) > -1 Then
                        _DialInName = value
                    Else
                        _DialInName = ""
                        _DialIn = False
                    End If
                Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

        Friend Sub UpdateInterfaceRecordID()
            Try
                ' For each MTik object whose connection is linked to this user's billing, every
                ' IP_MAC entry rechecks its interface record ID against that object. Objects
                ' without a connection are skipped.
                For id = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim Tariff3 = MyParams.MTikObjects(id)
                    Dim Connection3 = Tariff3.MyConnection
                    If IsNothing(Connection3) = False Then
                        If Parent.Billing.LinkedToTik3(Connection3, False) Then
                            For I = IP_MAC.Count - 1 To 0 Step -1
                                Dim L = IP_MAC(I)
                                L.CheckInterfaceRecordID(Tariff3, False)
                            Next
                        End If
                    End If
                Next
            Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        Friend Property InterfaseName As String        'Тайное имя интерфейса
            Get
                Try
                    ' Priority order: the group's default interface, when the group is named, wins
                    ' over the tariff's. The stored name is returned only when neither gives a
                    ' non-empty default.
                    If Parent.Billing.Group.Name.Length > 0 Then
                        If Parent.Billing.Group.DefInterface.Length > 0 Then Return Parent.Billing.Group.DefInterface
                    End If
                    If Parent.Billing.Tarif.Name.Length > 0 Then
                        If Parent.Billing.Tarif.DefInterface.Length > 0 Then Return Parent.Billing.Tarif.DefInterface
                    End If
                Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                End Try
                Return _InterfaseName
            End Get
            Set(value As String)
                ' Computed before the assignment so it compares against the old name. It stays
                ' false when there is no billing object.
                Dim _NeedResetQueues As Boolean = _InterfaseName <> value And IsNothing(Parent.Billing) = False
                _InterfaseName = value
                Interface_UP = value.ToUpper
                If MyParams.Initialized Then
                    If _NeedResetQueues Then
                        UpdateInterfaceRecordID()
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Order matters here: Parent comes first for the setters, and ShortGUID comes last so a
        ''' negative code is generated once everything else is set.
        ''' </summary>
        Public Sub New(ClientName As String, Login_ As String, Password As String, IP_MAC_ As List(Of Settings.IP_MAC_Info), MAC_ As String, Date1_ As String, Date2_ As String, Enabled_ As Boolean, DialInName_ As String, ShortGUID_ As Long, Parent_ As User)        'Присвоение пустого значения
            Parent = Parent_
            Client = ClientName
            Login = Login_
            Pass = Password
            IP_MAC.AddRange(IP_MAC_)        'Важно использовать копию
            ' Ensures at least one entry exists, so IP_MAC(0) references in the setters have a
            ' target.
            If IP_MAC.Count = 0 Then IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, Parent))
            ' The separate MAC string is applied only when the caller supplied no entries, so it
            ' lands on the placeholder entry.
            If IP_MAC_.Count = 0 Then SetMac(MAC_, 0)
            Date1 = Date1_
            Date2 = Date2_
            ' Assigned to the field directly to skip the Enabled setter's logging and unblock
            ' logic.
            _Enabled = Enabled_
            DialInName = DialInName_        'Обязательно после клиента (оптимизация!)
            ' A name equal to Strings(784) in uppercase turns dial-in off, which also clears the
            ' name. Setting True does not change the name, since the getter derives the flag from
            ' it.
            If DialInName.ToUpper = Strings(784) Then DialIn = False Else DialIn = True
            ShortGUID = ShortGUID_
        End Sub

    End Class

End Class
End Namespace
