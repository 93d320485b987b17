' Nested data holders for the Settings partial class: a copyable connection, trigger details whose
' setters have side effects, user load records, a deferred service enable/disable task, selling
' points, series comments, reserving options and two staff-record classes. Several classes share
' one GUID rule: a value below 10000 is replaced by a number made from GetRandomString(14, digits
' 0–9), so constructors passed 0 end up with a fresh identifier. Name setters keep an upper-cased
' copy in step with the stored text. WorkWithServicesInfo captures a user, a service and its
' handler when constructed, and Go later routes them to the matching enable or disable routine.
' TriggerInfo's RunsCount setter pushes each new count to connected terminals before storing it.
Imports System.Net.Sockets
Imports Newtonsoft
Imports EldaTor

Namespace ZentaLia
Partial Class Settings


#Region "MAIN SPISOK"

    Partial Friend Class Connection
        Implements ICloneable

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy: value-type fields are duplicated, but
        ''' reference-type fields on the clone point at the same objects as the source, so changing
        ''' a nested object through the clone also changes it for the original.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function

    End Class

    Partial Friend Class TriggerInfo
        ''' <summary>
        ''' Setting 0 or 9999 stores a newly generated number instead, and each such assignment
        ''' yields a different one; 123456 is stored unchanged.
        ''' </summary>
        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    ' CLng converts the 14-character string returned for the digit set 0–9 into a
                    ' Long; a 14-digit value fits well within the Long range.
                    _GUID = CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                Else
                    _GUID = value
                End If
            End Set
        End Property
        Friend Property TriggerType As Integer
            Get
                Return _TriggerType
            End Get
            Set(value As Integer)
                ' TicksWithoutPing is reset only when the type really changes; assigning the
                ' current type again keeps the counter running.
                If _TriggerType <> value Then
                    TicksWithoutPing = 0
                End If
                _TriggerType = value
            End Set
        End Property

        Friend ReadOnly Property NameUP As String
            Get
                Return _NameUP
            End Get
        End Property

        Friend Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                ' The upper-case copy is refreshed on every assignment, and because NameUP is
                ' read-only this is its only writer; assigning Nothing throws, since ToUpper is
                ' called on the value.
                _NameUP = value.ToUpper
            End Set
        End Property





        Friend Property TrafLimit As String
            Get
                Return _TrafLimit
            End Get
            Set(value As String)
                ' The assignment takes effect only while _TriggerType is 0; for any other type it
                ' is silently ignored and both _TrafLimit and TrafLimNum keep their old values, so
                ' TriggerType must be set before TrafLimit when filling an instance.
                If _TriggerType = 0 Then
                    _TrafLimit = value
                    ' TrafLimNum holds a copy with BadDecimalSeparator swapped for
                    ' GoodDecimalSeparator, while _TrafLimit keeps the raw text as given.
                    TrafLimNum = _TrafLimit.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                End If
            End Set
        End Property
        Friend UseScript As Boolean

        Friend Property RunsCount As Long
            Get
                Return _RunsCount
            End Get
            Set(value As Long)
                ' A failure while broadcasting is logged and swallowed; the assignment below the
                ' Try still runs, so the count is stored even when sending failed.
                Try
                    ' Nothing is sent until MyParams is initialized and SVCc exists, so counts set
                    ' while loading are stored without notifying anyone.
                    If MyParams.Initialized = True Then
                        If IsNothing(SVCc) Then
                        Else
                            ' Terminals are visited by index from the last one down to index 0;
                            ' the count is read once, before the loop starts.
                            Dim I As Integer = ConnectedTerminals.Count - 1
                            Do While I >= 0
                                Dim TERMItem As ConnectedTerminalInfo = ConnectedTerminals(I)
                                ' Message layout: "RUNS_COUNT", two Chr(1) characters, the GUID,
                                ' "|" and the new value; GUID 12345678901234 with value 7 gives
                                ' "RUNS_COUNT" & Chr(1) & Chr(1) & "12345678901234|7". At this
                                ' point _RunsCount still holds the previous count.
                                SVCc.Send(TERMItem, "RUNS_COUNT" & Chr(1) & Chr(1) & GUID & "|" & value, Nothing)
                                I = I - 1
                            Loop
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                _RunsCount = value
            End Set
        End Property

    End Class

#End Region

    ''' <summary>
    ''' Carries one user's type plus one string per data section; the constructor copies its
    ''' arguments into the fields in the same order, and UserType stays -1 only if no constructor
    ''' value replaces it.
    ''' </summary>
    Friend Class UsersLoadInfo
        Friend UserType As Integer = -1
        Friend Autorize As String = ""
        Friend Billing As String = ""
        Friend DayTrafLimits As String = ""
        Friend MonthTrafLimits As String = ""
        Friend PersonalInfo As String = ""
        Friend TimeBillingData As String = ""
        Friend Sub New(UserType_ As Integer, Autorize_ As String, Billing_ As String, DayTrafLimits_ As String, MonthTrafLimits_ As String, PersonalInfo_ As String, TimeBillingData_ As String)
            UserType = UserType_
            Autorize = Autorize_
            Billing = Billing_
            DayTrafLimits = DayTrafLimits_
            MonthTrafLimits = MonthTrafLimits_
            PersonalInfo = PersonalInfo_
            TimeBillingData = TimeBillingData_
        End Sub
    End Class

    ''' <summary>
    ''' Bundles a user, a service definition and its per-user handler with two mode flags, so that
    ''' Go can act on them later; Created records the construction time.
    ''' </summary>
    Friend Class WorkWithServicesInfo
        Friend Usr As User
        Friend SVC As Settings.CustomServiceInfo
        Friend SVC_Handler As CurServiceInfo
        Friend ForceScripts As Boolean = False
        Friend ProcessServiceStatus As Boolean = False

        Friend Created As Date = Now
        Friend Disabled As Boolean = False

        Public Sub New(Usr_ As User, SVC_ As Settings.CustomServiceInfo, SVC_Handler_ As CurServiceInfo, ForceScripts_ As Boolean, ProcessServiceStatus_ As Boolean)
            Usr = Usr_
            SVC = SVC_
            SVC_Handler = SVC_Handler_
            ForceScripts = ForceScripts_
            ProcessServiceStatus = ProcessServiceStatus_
        End Sub

        ''' <summary>
        ''' Go works in three modes: with ProcessServiceStatus False it only runs enable routines,
        ''' and with it True it enables or disables according to the handler's money block and the
        ''' user's authorization, queueing an SMS after a disable.
        ''' </summary>
        Friend Sub Go()
            Try
                ' This plain enable path has no case for Standart services, so those are left
                ' untouched here, and no disable routine is ever called from it.
                If ProcessServiceStatus = False Then
                    Select Case SVC.ServiceType
                        Case CustomServiceInfo.ServiceTypeInfo.Smotreshka
                            ProcessSmotreshkaEnable(Usr, SVC, False)
                        Case CustomServiceInfo.ServiceTypeInfo.OmegaTV
                            ProcessOmegaEnable(Usr, SVC, False)
                        Case CustomServiceInfo.ServiceTypeInfo.TV24h
                            ProcessTV24hEnable(Usr, SVC, SVC_Handler)
                        Case CustomServiceInfo.ServiceTypeInfo.TrinitY
                            ProcessTrinityEnable(Usr, SVC, CustomServiceInfo.ServiceTypeInfo.TrinitY)
                        Case CustomServiceInfo.ServiceTypeInfo.SweetTV
                            ProcessTrinityEnable(Usr, SVC, CustomServiceInfo.ServiceTypeInfo.SweetTV)
                        Case CustomServiceInfo.ServiceTypeInfo.ProstoTV
                            ' ForceScripts chooses between calling ProstoEnableUser directly and
                            ' the general ProcessProstoEnable routine.
                            If ForceScripts = True Then
                                ProstoEnableUser(Usr)
                            Else
                                ProcessProstoEnable(Usr, SVC, False)
                            End If
                        Case CustomServiceInfo.ServiceTypeInfo.Megogo
                            ' With ForceScripts both routines run, ProcessMegogoEnable first and
                            ' then MegogoEnableUser; without it only the first runs.
                            If ForceScripts = True Then
                                ProcessMegogoEnable(Usr, SVC, False)
                                MegogoEnableUser(Usr, SVC)
                            Else
                                ProcessMegogoEnable(Usr, SVC, False)
                            End If
                        Case CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL
                            ' When ForceScripts is True this service type does nothing in this
                            ' path.
                            If ForceScripts = True Then
                            Else
                                Process_IPTVPORTAL_Enable(Usr, SVC, False)
                            End If
                        Case CustomServiceInfo.ServiceTypeInfo.Zajzev
                            ' The third argument is True here but False in the status-driven
                            ' enable branch below.
                            ProcessZajzevEnable(Usr, SVC, True)
                        Case CustomServiceInfo.ServiceTypeInfo.Wink
                            ProcessWinkEnable(Usr, SVC, Nothing)
                    End Select
                Else
                    ' Because And evaluates both operands, Usr.Autorize.Enabled is read even when
                    ' the service is already blocked for money; the service is enabled only when
                    ' it is not blocked and authorization is enabled, and every other combination
                    ' falls through to the disable branch.
                    If SVC_Handler.BlockedWithNoMoney2 = False And Usr.Autorize.Enabled = True Then
                        Select Case SVC.ServiceType
                            Case CustomServiceInfo.ServiceTypeInfo.Smotreshka
                                ProcessSmotreshkaEnable(Usr, SVC, False)
                            Case CustomServiceInfo.ServiceTypeInfo.OmegaTV
                                ProcessOmegaEnable(Usr, SVC, False)
                            Case CustomServiceInfo.ServiceTypeInfo.TV24h
                                ProcessTV24hEnable(Usr, SVC, SVC_Handler)
                            Case CustomServiceInfo.ServiceTypeInfo.TrinitY
                                ProcessTrinityEnable(Usr, SVC, CustomServiceInfo.ServiceTypeInfo.TrinitY)
                            Case CustomServiceInfo.ServiceTypeInfo.SweetTV
                                ProcessTrinityEnable(Usr, SVC, CustomServiceInfo.ServiceTypeInfo.SweetTV)
                            Case CustomServiceInfo.ServiceTypeInfo.ProstoTV
                                ProstoEnableUser(Usr)
                            Case CustomServiceInfo.ServiceTypeInfo.Megogo
                                MegogoEnableUser(Usr, SVC)
                            Case CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL
                                Process_IPTVPORTAL_Enable(Usr, SVC, False)
                            Case CustomServiceInfo.ServiceTypeInfo.Zajzev
                                ProcessZajzevEnable(Usr, SVC, False)
                            Case CustomServiceInfo.ServiceTypeInfo.Wink
                                ProcessWinkEnable(Usr, SVC, Nothing)
                            Case CustomServiceInfo.ServiceTypeInfo.Standart
                                ' Standart services go through the general ProcessServiceEnable
                                ' with an automatic initiator and zero or False for the remaining
                                ' options.
                                ProcessServiceEnable(SVC, Usr, True, True, InitiatorType.Auto, 0L, False, 0, False, 0.0F, Nothing)
                        End Select
                    Else
                        Select Case SVC.ServiceType
                            Case CustomServiceInfo.ServiceTypeInfo.Smotreshka
                                ProcessSmotreshkaDisable(Usr, SVC, False, False)
                            Case CustomServiceInfo.ServiceTypeInfo.OmegaTV
                                ProcessOmegaDisable(Usr, SVC, False)
                            Case CustomServiceInfo.ServiceTypeInfo.TV24h
                                ProcessTV24hDisable(Usr, SVC, SVC_Handler)
                            Case CustomServiceInfo.ServiceTypeInfo.TrinitY
                                ProcessTrinityDisable(Usr, SVC, CustomServiceInfo.ServiceTypeInfo.TrinitY)
                            Case CustomServiceInfo.ServiceTypeInfo.SweetTV
                                ProcessTrinityDisable(Usr, SVC, CustomServiceInfo.ServiceTypeInfo.SweetTV)
                            Case CustomServiceInfo.ServiceTypeInfo.ProstoTV
                                ProstoDisableUser(Usr)
                            Case CustomServiceInfo.ServiceTypeInfo.Megogo
                                MegogoDisableUser(Usr, SVC)
                            Case CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL
                                Process_IPTVPORTAL_Disable(Usr, SVC, False)
                            Case CustomServiceInfo.ServiceTypeInfo.Wink
                                ProcessWinkDisable(Usr, SVC, Nothing)
                            Case CustomServiceInfo.ServiceTypeInfo.Zajzev
                                ProcessZajzevDisable(Usr)
                            Case CustomServiceInfo.ServiceTypeInfo.Standart
                                ' The second argument is the inverse of SVC.DisableOnStopClient: a
                                ' service with DisableOnStopClient True passes False here.
                                ProcessServiceDisable(SVC, Usr, Not SVC.DisableOnStopClient, False, InitiatorType.Auto, 0L, False, False, False, False)
                        End Select

                        ' The notice is queued only when the user's billing has SMS enabled and
                        ' the service asks for an SMS after stopping.
                        If Usr.Billing.UseSMS = True And SVC.SMSafterStop = True Then
                            ' The template is picked by the user's web language, and every
                            ' #SERVICE_NAME# placeholder in it is replaced with the service name.
                            Dim SMStext As String = SVC.SMStext(Usr.Billing.UserWEBlanguage).Replace("#SERVICE_NAME#", SVC.Name)
                            Dim NextTime As Date
                            ' If sending during sleep time is allowed, the base time is now;
                            ' otherwise it comes from GetNextSMStime.
                            If MyParams.SMSInformer.SendInSleepTime = True Then
                                NextTime = Now
                            Else
                                NextTime = GetNextSMStime()
                            End If
                            ' The send time is pushed 22 seconds past the base time, for example
                            ' 10:00:00 becomes 10:00:22; the sleep-time flag and messenger-only
                            ' setting are taken from MyParams.
                            Dim Sms_info As New SMS_SEND_INFO(0, SMStext, Usr, 0, 0, True, NextTime.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers, False, False)
                            MyParams.SMS_Stack.Add(Sms_info)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception from the routing or SMS step is logged here, so Go never throws to
                ' its caller.
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' _GUID is a Friend field, so code that writes it directly skips the below-10000 replacement
    ''' applied by the GUID property.
    ''' </summary>
    Friend Class SellingPointInfo
        Friend _GUID As Long = 0
        Private _Name As String = ""
        Friend NameUP As String = ""
        Friend Address As String = ""
        Friend Contacts As String = ""

        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                Else
                    _GUID = value
                End If
            End Set
        End Property

        Friend Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                NameUP = value.ToUpper
            End Set
        End Property

        Public Sub New(GUID_ As Long, Name_ As String, Address_ As String, Contacts_ As String)
            ' Assigning through the properties applies the GUID rule and fills NameUP; a GUID_ of
            ' 0 yields a generated identifier.
            GUID = GUID_
            Name = Name_
            Address = Address_
            Contacts = Contacts_
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a series number with its comment text, both set by the constructor.
    ''' </summary>
    Friend Class SeriesCommentInfo
        Friend Series As Long
        Friend Comment As String = ""

        Public Sub New(_Series As Long, _Comment As String)
            Series = _Series
            Comment = _Comment
        End Sub
    End Class

    ''' <summary>
    ''' Field initializers supply the defaults: enabled, reserving between 30 and 180 days, up to 3
    ''' starts per year, start at fee date; the full constructor overrides only some of these.
    ''' </summary>
    Friend Class ReservingInfo
        Public Name As String = ""
        Public NeedToSync As Boolean = False
        Friend Enabled As Boolean = True
        Friend MaxReservingDays As Integer = 180
        Friend MinReservingDays As Integer = 30
        Friend ReservingCost As Single = 0
        Friend CanSetStartDate As Boolean = False
        Friend StartAtFeeDate As Boolean = True
        Friend StartIfBlocked As Boolean = False
        Friend PaySize As Single = 0
        Friend MaxStartsPerYear As Integer = 3
        Friend UsePools As Boolean = False
        Friend LinkedPoolGUID As Long = 0
        Friend LinkedPoolGUID2 As Long = 0
        Friend UseTelnet As Boolean = False
        Friend TelnetConnection As Long = 0
        Friend OnCommands As String = ""
        Friend OffCommands As String = ""
        Friend UseScript As Boolean = False
        Friend LinkedOnScriptGUID As Long = 0
        Friend LinkedOffScriptGUID As Long = 0
        Friend _GUID As Long = 0

        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                Else
                    _GUID = value
                End If
            End Set
        End Property

        Public Sub New(GUID_ As Long, Name_ As String, Enabled_ As Boolean, MaxReservingDays_ As Integer, MinReservingDays_ As Integer, ReservingCost_ As Single, StartAtFeeDate_ As Boolean, StartIfBlocked_ As Boolean)
            GUID = GUID_
            Name = Name_
            Enabled = Enabled_
            MaxReservingDays = MaxReservingDays_
            MinReservingDays = MinReservingDays_
            ReservingCost = ReservingCost_
            StartAtFeeDate = StartAtFeeDate_
            StartIfBlocked = StartIfBlocked_
        End Sub

        ''' <summary>
        ''' Assigning 0 through the property makes a parameterless instance receive a generated
        ''' GUID, while all other fields keep their initializer values.
        ''' </summary>
        Public Sub New()
            GUID = 0
        End Sub
    End Class

    Friend Class NetActivityMasterInfo
        Friend Login As String = ""
        Friend Password As String = ""
        Friend Enabled As Boolean = True
        Friend FIO_UP As String = ""
        Private _Name As String = ""
        Private _SecondName As String = ""
        Private _ThirdName As String = ""
        Friend Tel As String = ""
        Friend Email As String = ""
        Friend Comment As String = ""
        Friend _GUID As Long = 0

        ''' <summary>
        ''' The full name is built by passing Result to GetFIOcomponent for SecondName, Name and
        ''' ThirdName in that order, and it is rebuilt on every read.
        ''' </summary>
        Friend Property FIO2 As String
            Get
                Dim Result As String = ""
                GetFIOcomponent(Result, SecondName)
                GetFIOcomponent(Result, Name)
                GetFIOcomponent(Result, ThirdName)
                Return Result
            End Get
            Set(value As String)
                ' Each pair of spaces becomes one, so "A  B" becomes "A B"; any empty pieces that
                ' remain after splitting are skipped by the length check in the loop.
                value = value.Replace("  ", " ")
                Dim Parts() As String = Split(value, " ")
                Dim PartIndex As Integer = 0
                ' The first non-empty word goes to SecondName, the second to Name and the third to
                ' ThirdName, after which the loop exits: "A B C D" drops D, and "A B" leaves the
                ' old ThirdName in place.
                For I As Integer = 0 To Parts.Length - 1
                    If Parts(I).Length > 0 Then
                        Select Case PartIndex
                            Case 0
                                SecondName = Parts(I)
                            Case 1
                                Name = Parts(I)
                            Case 2
                                ThirdName = Parts(I)
                                Exit For
                        End Select
                        PartIndex = PartIndex + 1
                    End If
                Next
                ' Each part setter has already refreshed FIO_UP; this final refresh matches the
                ' state after all parts are assigned.
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                ' FIO_UP joins SecondName, Name and ThirdName with single spaces and upper-cases
                ' the result; empty parts still leave their spaces, so "a", "b" and "" give "A B
                ' ".
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property SecondName As String
            Get
                Return _SecondName
            End Get
            Set(value As String)
                _SecondName = value
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property ThirdName As String
            Get
                Return _ThirdName
            End Get
            Set(value As String)
                _ThirdName = value
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                Else
                    _GUID = value
                End If
            End Set
        End Property

        Public Sub New(Name_ As String, SecondName_ As String, ThirdName_ As String, TEL_ As String, Comment_ As String, GUID_ As Long, Email_ As String, Login_ As String, Password_ As String, Enabled_ As Boolean)
            ' The constructor writes the backing fields directly and computes FIO_UP once
            ' afterwards, instead of recomputing it through each property setter.
            _Name = Name_
            _SecondName = SecondName_
            _ThirdName = ThirdName_
            FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            Tel = TEL_
            Email = Email_
            Comment = Comment_
            GUID = GUID_
            Login = Login_
            Password = Password_
            Enabled = Enabled_
        End Sub

        ''' <summary>
        ''' Only the GUID is assigned, so the name fields stay empty and FIO_UP stays "".
        ''' </summary>
        Public Sub New(GUID_ As Long)
            GUID = GUID_
        End Sub
    End Class

    ''' <summary>
    ''' Holds the same name, contact and login data as NetActivityMasterInfo, with the same FIO_UP
    ''' upkeep, plus flags for creating a linked user or cashier and a display name.
    ''' </summary>
    Friend Class MasterInfo
        Friend Enabled As Boolean = True
        Friend Login As String = ""
        Friend Password As String = ""
        Friend FIO_UP As String = ""
        Private _Name As String = ""
        Private _SecondName As String = ""
        Private _ThirdName As String = ""
        Friend Tel As String = ""
        Friend Email As String = ""
        Friend Comment As String = ""
        Friend _GUID As Long = 0
        Friend CreateLinkedUser As Boolean = False
        Friend CreateLinkedCashier As Boolean = False

        Public Property FIO2 As String
            Get
                Dim Result As String = ""
                GetFIOcomponent(Result, SecondName)
                GetFIOcomponent(Result, Name)
                GetFIOcomponent(Result, ThirdName)
                Return Result
            End Get
            Set(value As String)
                value = value.Replace("  ", " ")
                Dim Parts() As String = Split(value, " ")
                Dim PartIndex As Integer = 0
                For I As Integer = 0 To Parts.Length - 1
                    If Parts(I).Length > 0 Then
                        Select Case PartIndex
                            Case 0
                                SecondName = Parts(I)
                            Case 1
                                Name = Parts(I)
                            Case 2
                                ThirdName = Parts(I)
                                Exit For
                        End Select
                        PartIndex = PartIndex + 1
                    End If
                Next
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property SecondName As String
            Get
                Return _SecondName
            End Get
            Set(value As String)
                _SecondName = value
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Friend Property ThirdName As String
            Get
                Return _ThirdName
            End Get
            Set(value As String)
                _ThirdName = value
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            End Set
        End Property

        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                Else
                    _GUID = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' FIO2 is rebuilt on each read; when it is shorter than 4 characters the login is shown
        ''' instead, so "Li" (2 characters) returns Login while "Anna" (4 characters) returns the
        ''' name; the initial "-" is always overwritten.
        ''' </summary>
        Friend ReadOnly Property PublicName As String
            Get
                Dim Result As String = "-"
                If FIO2.Length < 4 Then
                    Result = Login
                Else
                    Result = FIO2
                End If
                Return Result
            End Get
        End Property

        Public Sub New(Name_ As String, SecondName_ As String, ThirdName_ As String, TEL_ As String, Comment_ As String, GUID_ As Long, Email_ As String, Login_ As String, Password_ As String, CreateLinkedUser_ As Boolean, CreateLinkedCashier_ As Boolean, Enabled_ As Boolean)
            _Name = Name_
            _SecondName = SecondName_
            _ThirdName = ThirdName_
            ' FIO_UP is computed once, after all three backing fields are set, using the same
            ' format as the property setters.
            FIO_UP = (SecondName & " " & Name & " " & ThirdName).ToUpper
            Tel = TEL_
            Email = Email_
            Comment = Comment_
            ' The GUID goes through the property, so a GUID_ below 10000 is replaced by a
            ' generated number.
            GUID = GUID_
            Login = Login_
            Password = Password_
            Enabled = Enabled_
            CreateLinkedUser = CreateLinkedUser_
            CreateLinkedCashier = CreateLinkedCashier_
        End Sub
    End Class

End Class
End Namespace
