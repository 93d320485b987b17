' Keeps two cached views of one billing client, its connection and access status and its personal
' and banking details, each tied to the owning Client through Parent. Almost every getter first
' calls Parent.CheckRefresh and then returns a locally cached field. Setters go through
' Parent.API_Parent using Parent._GUID, and only when that call reports success do they refresh
' and overwrite the cache. If the call fails, the old value is kept and the caller is not told.
' The three permission checks in StatusInfo ask the API on every read instead of using the cache.
' Each object must receive its Parent through the Friend constructor before any member is touched.
Option Strict Off
Option Explicit On
Imports System.Net.Mime.MediaTypeNames
Imports System.Security.Cryptography

Partial Public Class API
	Partial Public Class Client

        Partial Public Class StatusInfo
            Private _IsConnected As Boolean

            ''' <summary>
            ''' Back-reference to the owning client, and the route to CheckRefresh, API_Parent,
            ''' _GUID, Billing, Authorize and Status. It is set only in the constructor, so passing
            ''' Nothing there makes almost every property throw NullReferenceException when first
            ''' read.
            ''' </summary>
            Private Parent As Client
            ''' <summary>
            ''' Declared Friend, unlike its private neighbours, so other code in the assembly can
            ''' assign it after construction. RecomendedPay reports 0 until something does.
            ''' </summary>
            Friend _RecomendedPay As Single = 0.0F
            Friend _IsTemporaryAccess As Boolean
            Private _IsWebAutorized As Boolean

            Private _Blocked As Boolean
            Private _ReadOnly As Boolean
            ''' <summary>
            ''' Neither reason is a constructor parameter, so these defaults of NoBlock and Allowed
            ''' stand until something in the assembly writes the Friend fields directly.
            ''' </summary>
            Friend _BlockReason As BlockReasonType = BlockReasonType.NoBlock
            Friend _DelayedFeeBlockReason As DelayedFeeBlockReasonType = DelayedFeeBlockReasonType.Allowed
            ''' <summary>
            ''' The constructor overwrites this default. A Nothing argument would be stored as
            ''' Nothing, and HostName would then return Nothing instead of an empty string.
            ''' </summary>
            Private _HostName As String = ""
            Private _CurrentSpeedIn As Long
            Private _CurrentSpeedOut As Long
            Private _CurrentSpeedLimitIn As Integer
            Private _CurrentSpeedLimitOut As Integer

            Public ReadOnly Property IsPromisedPaymentAllowed() As Boolean
                Get
                    ' Asks the API with the client GUID on every read, so the answer is live and
                    ' not taken from the cached fields. No CheckRefresh is called first.
                    Dim ret = Parent.API_Parent.IsPromisedPaymentAllowed(Parent._GUID)

                    If ret Then
                        ' A refresh of the parent follows only a positive answer with AutoUpdate
                        ' switched on. A False result, or AutoUpdate off, leaves the cached client
                        ' data untouched.
                        If Parent.API_Parent.AutoUpdate Then
                            Parent.API_Parent.RefreshMe(Parent, False)
                        End If
                    End If

                    Return ret
                End Get
            End Property

            Public ReadOnly Property IsReserving() As Boolean
                Get
                    ' Reads the reserving identifier from the parent's Billing data after the
                    ' refresh, not from a field of this class.
                    Parent.CheckRefresh()
                    ' Only values strictly above 10000 count as reserving. For example, 10000 and
                    ' 0 both give False, and 10001 gives True.
                    Return Parent.Billing._ReservingGUID > 10000
                End Get
            End Property

            Public ReadOnly Property IsTurboAllowed() As Boolean
                Get
                    ' Same pattern as IsPromisedPaymentAllowed: a live API query by GUID, followed
                    ' by an optional RefreshMe when the answer is True and AutoUpdate is on.
                    Dim ret = Parent.API_Parent.IsTurboAllowed(Parent._GUID)

                    If ret Then
                        If Parent.API_Parent.AutoUpdate Then
                            Parent.API_Parent.RefreshMe(Parent, False)
                        End If
                    End If

                    Return ret
                End Get
            End Property

            Public ReadOnly Property IsReservationAllowed() As Boolean
                Get
                    ' Asks whether a reservation may be made, live from the API. IsReserving
                    ' instead reports whether one is in place, using cached Billing data.
                    Dim ret = Parent.API_Parent.IsReservationAllowed(Parent._GUID)

                    If ret Then
                        If Parent.API_Parent.AutoUpdate Then
                            Parent.API_Parent.RefreshMe(Parent, False)
                        End If
                    End If

                    Return ret
                End Get
            End Property

            Public ReadOnly Property RecomendedPay As Single
                Get
                    ' Standard getter shape for this class: refresh first so the cached field is
                    ' current, then return it. Removing the CheckRefresh call would return
                    ' whatever was stored at construction or at the last write.
                    Parent.CheckRefresh()
                    Return _RecomendedPay
                End Get
            End Property
            Public ReadOnly Property IsTemporaryAccess As Boolean
                Get
                    Parent.CheckRefresh()
                    Return _IsTemporaryAccess
                End Get
            End Property
            Public ReadOnly Property IsWebAutorized As Boolean
                Get
                    Parent.CheckRefresh()
                    Return _IsWebAutorized
                End Get
            End Property
            Public ReadOnly Property IsArchived() As Boolean
                Get
                    Parent.CheckRefresh()
                    ' In Visual Basic, Nothing compared to a Date means the default date
                    ' 0001-01-01 00:00. Any other ArchivedDate, including a date in the future,
                    ' counts as archived.
                    Return Parent.Billing.ArchivedDate <> Nothing
                End Get
            End Property
            Public Property Blocked() As Boolean
                Get
                    Parent.CheckRefresh()
                    Return _Blocked
                End Get
                Set(ByVal Value As Boolean)
                    ' The comparison uses the raw field before any refresh. If the cache is stale,
                    ' a request matching the server state may be skipped, or one may be sent
                    ' needlessly.
                    If Value = _Blocked Then Exit Property

                    ' The flag is inverted before it is sent. Setting Blocked to True passes False
                    ' to SetClientState, and setting it to False passes True.
                    If Parent.API_Parent.SetClientState(Parent._GUID, CBool(Not Value)) Then
                        Parent.CheckRefresh()
                        ' Writes through Parent.Status rather than through this instance, so the
                        ' value lands on whichever StatusInfo the parent holds after CheckRefresh,
                        ' even if the refresh replaced it.
                        Parent.Status._Blocked = Value
                    End If
                End Set
            End Property
            Public Property LockedForEditing() As Boolean
                Get
                    Parent.CheckRefresh()
                    Return _ReadOnly
                End Get
                Set(ByVal Value As Boolean)
                    ' Like Blocked, compares against the cached _ReadOnly without refreshing. The
                    ' constructor never sets _ReadOnly, so it starts False.
                    If Value = _ReadOnly Then Exit Property

                    ' Unlike Blocked, the value goes to SetBlockedState as is, with no inversion.
                    ' True requests the locked state.
                    If Parent.API_Parent.SetBlockedState(Parent._GUID, Value) Then
                        Parent.CheckRefresh()
                        ' Assigned through Parent.Status for the same reason as in Blocked: a
                        ' refresh may have handed the parent a different StatusInfo.
                        Parent.Status._ReadOnly = Value
                    End If
                End Set
            End Property
            Public ReadOnly Property BlockReason() As BlockReasonType
                Get
                    Parent.CheckRefresh()
                    Return _BlockReason
                End Get
            End Property

            Public ReadOnly Property DelayedFeeBlockReason() As DelayedFeeBlockReasonType
                Get
                    Parent.CheckRefresh()
                    Return _DelayedFeeBlockReason
                End Get
            End Property

            Public ReadOnly Property HostName() As String
                Get
                    Parent.CheckRefresh()
                    Return _HostName
                End Get
            End Property

            Public ReadOnly Property LastActiveTime() As Date
                Get
                    Parent.CheckRefresh()

                    ' A new Date is 0001-01-01 00:00. It is returned unchanged when the client has
                    ' no accounts, or when no account has a later time.
                    Dim ret As New Date

                    ' Walks the accounts backwards, which does not change the maximum. The strict
                    ' less-than keeps the first of several equal times found. For example, times
                    ' of 10:00, 12:00 and 11:00 give 12:00.
                    For i As Integer = Parent.Authorize.Accounts.Count - 1 To 0 Step -1
                        If ret < Parent.Authorize.Accounts(i).LastActiveTime Then
                            ret = Parent.Authorize.Accounts(i).LastActiveTime
                        End If
                    Next

                    Return ret
                End Get
            End Property
            Public ReadOnly Property CurrentSpeedIn() As Long
                Get
                    Parent.CheckRefresh()
                    Return _CurrentSpeedIn
                End Get
            End Property

            Public ReadOnly Property CurrentSpeedOut() As Long
                Get
                    Parent.CheckRefresh()
                    Return _CurrentSpeedOut
                End Get
            End Property

            Public ReadOnly Property CurrentSpeedLimitIn() As Integer
                Get
                    Parent.CheckRefresh()
                    Return _CurrentSpeedLimitIn
                End Get
            End Property

            Public ReadOnly Property CurrentSpeedLimitOut() As Integer
                Get
                    Parent.CheckRefresh()
                    Return _CurrentSpeedLimitOut
                End Get
            End Property

            Public ReadOnly Property Traffic() As Decimal
                Get
                    Parent.CheckRefresh()
                    ' Decimal accumulator, so adding many account totals does not lose precision
                    ' the way Single or Double would. With no accounts the result is 0.
                    Dim ret As Decimal = 0

                    For Each acc In Parent.Authorize.Accounts
                        ' Sums each account's Traffic value after one refresh. The accounts
                        ' collection is read as it stands at that moment.
                        ret += acc.Traffic
                    Next

                    Return ret
                End Get
            End Property

            Public ReadOnly Property TrafficOut() As Decimal
                Get
                    Parent.CheckRefresh()
                    Dim ret As Decimal = 0

                    For Each acc In Parent.Authorize.Accounts
                        ' Same summation as Traffic, over each account's TrafficOut value.
                        ret += acc.TrafficOut
                    Next

                    Return ret
                End Get
            End Property

            Public ReadOnly Property IsRemoved() As Boolean
                Get
                    Parent.CheckRefresh()
                    ' Date.MaxValue marks a client that has not been removed. Any other date,
                    ' including the default 0001-01-01, counts as removed. This differs from
                    ' IsArchived, which treats the default date as "not set".
                    Return Parent.Billing.RemovedDate <> Date.MaxValue
                End Get
            End Property

            ''' <summary>
            ''' The parameters are positional, and several share a type: two Longs for speeds, two Integers
            ''' for limits, and several Booleans. Swapping two of them compiles without warning.
            ''' BlockReason, DelayedFeeBlockReason and RecomendedPay are not among them.
            ''' </summary>
            Friend Sub New(ByVal IsConnected_ As Boolean, ByVal isWebAutorized_ As Boolean, ByVal Parent_ As Client, ByVal HostName_ As String, ByVal Blocked_ As Boolean, ByVal CurrentSpeedIn_ As Long, _
                ByVal CurrentSpeedOut_ As Long, ByVal CurrentSpeedLimitIn_ As Integer, ByVal CurrentSpeedLimitOut_ As Integer, ByVal IsTemporaryAccess_ As Boolean)
                ' Plain field copies with no validation. _ReadOnly, _RecomendedPay and the two
                ' block reasons keep their field defaults.
                _IsWebAutorized = isWebAutorized_
                _IsConnected = IsConnected_
                Parent = Parent_
                _HostName = HostName_
                _Blocked = Blocked_
                _CurrentSpeedIn = CurrentSpeedIn_
                _CurrentSpeedOut = CurrentSpeedOut_
                _CurrentSpeedLimitIn = CurrentSpeedLimitIn_
                _CurrentSpeedLimitOut = CurrentSpeedLimitOut_
                _IsTemporaryAccess = IsTemporaryAccess_
            End Sub
        End Class

        Partial Public Class PersonalDataInfo
            ''' <summary>
            ''' Friend, so code elsewhere in the assembly can rebind this object to a client. The
            ''' constructor is the only place in this class that assigns it.
            ''' </summary>
            Friend Parent As Client
            ''' <summary>
            ''' Starts empty. Nothing in this class adds to it, so any entries come from Friend
            ''' access elsewhere in the assembly.
            ''' </summary>
            Friend _Fields As New List(Of FieldInfo)
            Public ReadOnly Property Fields() As ObjectModel.ReadOnlyCollection(Of FieldInfo)
                Get
                    ' AsReadOnly wraps the live list without copying it, so later changes to
                    ' _Fields show through a collection obtained earlier. No refresh is done here.
                    Return _Fields.AsReadOnly
                End Get
            End Property

            Private _FIO As String = ""
            Public Property FIO() As String
                Get
                    Parent.CheckRefresh()
                    Return _FIO

                End Get
                Set(ByVal Value As String)
                    ' Setter pattern for the personal fields: send the new value by type to the
                    ' server, and only when the result converts to True, refresh and then update
                    ' the cache. A failed call leaves the old value and raises nothing.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.FIO, Value)) Then
                        Parent.CheckRefresh()
                        ' The local field is assigned after CheckRefresh, so if that refresh
                        ' reloads this object's fields, the new value still wins on this instance.
                        _FIO = Value
                    End If
                End Set
            End Property
            Private _Name As String = ""
            Public Property Name() As String
                Get
                    Parent.CheckRefresh()
                    Return _Name

                End Get
                Set(ByVal Value As String)
                    ' Name, Surname and MiddleName are sent and stored separately from FIO.
                    ' Setting one does not change the others locally.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Name, Value)) Then
                        Parent.CheckRefresh()
                        _Name = Value
                    End If
                End Set
            End Property
            Private _Surname As String = ""
            Public Property Surname() As String
                Get
                    Parent.CheckRefresh()
                    Return _Surname

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Surname, Value)) Then
                        Parent.CheckRefresh()
                        _Surname = Value
                    End If
                End Set
            End Property
            Private _MiddleName As String = ""
            Public Property MiddleName() As String
                Get
                    Parent.CheckRefresh()
                    Return _MiddleName

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.MiddleName, Value)) Then
                        Parent.CheckRefresh()
                        _MiddleName = Value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Полный адрес клиента
            ''' </summary>
            Private _Address As String = ""
            ''' <summary>
            ''' Read-only here. The full address is taken only from the constructor, and there is no
            ''' setter that sends it to the server.
            ''' </summary>
            Public ReadOnly Property Address() As String
                Get
                    Parent.CheckRefresh()
                    Return _Address
                End Get
            End Property

            ''' <summary>
            ''' Компоненты адреса - улица, дом, корпус, строение, квартира
            ''' </summary>
            Friend _AddressComponents() As String = {"", "", "", "", "", "", ""}
            ''' <summary>
            ''' Unlike the other getters, this one skips CheckRefresh and returns whatever the
            ''' Friend array holds now.
            ''' </summary>
            Public ReadOnly Property AddressComponents() As ObjectModel.ReadOnlyCollection(Of String)
                Get

                    ' A new list is built on every read, so the returned collection is a snapshot.
                    ' Later changes to _AddressComponents do not reach collections already handed
                    ' out.
                    Dim Lst As New List(Of String)

                    ' Copies all seven slots of the backing array, including empty strings. The
                    ' count is therefore seven unless other code replaces the array.
                    Lst.AddRange(_AddressComponents)

                    Return Lst.AsReadOnly
                End Get
            End Property

            ''' <summary>
            ''' Адрес2 - дополнительный адрес клиента/клиентов или например точка подключения. Параметр управляется на самом сервере (или на сайте)..
            ''' </summary>
            Private _Address2 As String = ""
            Public Property Address2() As String
                Get
                    Parent.CheckRefresh()
                    Return _Address2
                End Get
                Set(ByVal value As String)
                    ' Sent as its own PersonalDataType.Address2, so it can be written even though
                    ' the full Address has no setter.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Address2, value)) Then
                        Parent.CheckRefresh()
                        _Address2 = value
                    End If
                End Set
            End Property
            Private _LegalAddress As String = ""
            Public Property LegalAddress() As String
                Get
                    Parent.CheckRefresh()
                    Return _LegalAddress
                End Get
                Set(ByVal Value As String)
                    ' The legal, mailing and billing addresses each have their own
                    ' PersonalDataType. Changing one leaves the other two and Address untouched.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.LegalAddress, Value)) Then
                        Parent.CheckRefresh()
                        _LegalAddress = Value
                    End If
                End Set
            End Property

            Private _MailingAddress As String = ""
            Public Property MailingAddress() As String
                Get
                    Parent.CheckRefresh()
                    Return _MailingAddress
                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.MailingAddress, Value)) Then
                        Parent.CheckRefresh()
                        _MailingAddress = Value
                    End If
                End Set
            End Property

            Private _BillingAddress As String = ""
            Public Property BillingAddress() As String
                Get
                    Parent.CheckRefresh()
                    Return _BillingAddress
                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.BillingAddress, Value)) Then
                        Parent.CheckRefresh()
                        _BillingAddress = Value
                    End If
                End Set
            End Property

            Private _Comments As String = ""
            Public Property Comments() As String
                Get
                    Parent.CheckRefresh()

                    Return _Comments
                End Get
                Set(ByVal Value As String)
                    ' Comments go through SetClientComment instead of SetPersonalInfo, and the
                    ' numeric slot picks the field: 0 here, then 2, 3 and 4 for Comments2 to
                    ' Comments4. The result is tested directly, without CBool.
                    If Parent.API_Parent.SetClientComment(Parent._GUID, Value, 0) Then
                        Parent.CheckRefresh()
                        _Comments = Value
                    End If
                End Set
            End Property
            Private _Comments2 As String = ""
            Public Property Comments2() As String
                Get
                    Parent.CheckRefresh()

                    Return _Comments2
                End Get
                Set(ByVal Value As String)
                    ' Slot 2 for Comments2. The slot numbers are fixed in each setter, so moving
                    ' one would write into another comment field on the server.
                    If Parent.API_Parent.SetClientComment(Parent._GUID, Value, 2) Then
                        Parent.CheckRefresh()
                        _Comments2 = Value
                    End If
                End Set
            End Property

            Private _Comments3 As String = ""
            Public Property Comments3() As String
                Get
                    Parent.CheckRefresh()

                    Return _Comments3
                End Get
                Set(ByVal Value As String)
                    ' Slot 3 for Comments3, with the same success-then-refresh-then-store order as
                    ' the other comment setters.
                    If Parent.API_Parent.SetClientComment(Parent._GUID, Value, 3) Then
                        Parent.CheckRefresh()
                        _Comments3 = Value
                    End If
                End Set
            End Property

            Private _Comments4 As String = ""
            Public Property Comments4() As String
                Get
                    Parent.CheckRefresh()

                    Return _Comments4
                End Get
                Set(ByVal Value As String)
                    ' Slot 4 for Comments4.
                    If Parent.API_Parent.SetClientComment(Parent._GUID, Value, 4) Then
                        Parent.CheckRefresh()
                        _Comments4 = Value
                    End If
                End Set
            End Property

            Private _Information As String = ""
            Public Property Information() As String
                Get
                    Parent.CheckRefresh()

                    Return _Information
                End Get
                Set(ByVal Value As String)
                    ' Information and Information2 map to PersonalDataType.Inform and Inform2, not
                    ' to the comment slots, so they are written by SetPersonalInfo.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Inform, Value)) Then
                        Parent.CheckRefresh()
                        _Information = Value
                    End If
                End Set
            End Property

            Private _Information2 As String = ""
            Public Property Information2() As String
                Get
                    Parent.CheckRefresh()

                    Return _Information2
                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Inform2, Value)) Then
                        Parent.CheckRefresh()
                        _Information2 = Value
                    End If
                End Set
            End Property

            Private _Company As String = ""
            Public Property Company() As String
                Get
                    Parent.CheckRefresh()
                    Return _Company

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Company, Value)) Then
                        Parent.CheckRefresh()
                        _Company = Value
                    End If
                End Set
            End Property


            Private _ICQ As String = ""
            Public Property ICQ() As String
                Get
                    Parent.CheckRefresh()
                    Return _ICQ

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.ICQ, Value)) Then
                        Parent.CheckRefresh()
                        _ICQ = Value
                    End If
                End Set
            End Property

            Private _Mail As String = ""
            Public Property Mail() As String
                Get
                    Parent.CheckRefresh()
                    Return _Mail

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Mail, Value)) Then
                        Parent.CheckRefresh()
                        _Mail = Value
                    End If
                End Set
            End Property

            Private _Skype As String = ""
            Public Property Skype() As String
                Get
                    Parent.CheckRefresh()
                    Return _Skype

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Skype, Value)) Then
                        Parent.CheckRefresh()
                        _Skype = Value
                    End If
                End Set
            End Property
            Private _Contract As String = ""
            Public Property Contract() As String
                Get
                    Parent.CheckRefresh()
                    Return _Contract

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Contract, Value)) Then
                        Parent.CheckRefresh()
                        _Contract = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' No As clause, so with Option Strict Off the property returns Object holding a
            ''' String, and callers receive it late-bound.
            ''' </summary>
            Friend ReadOnly Property ContractWithoutPreffix
                Get
                    Try
                        Parent.CheckRefresh()
                        ' Keeps the last ClientContractLen characters. For example, "AB123456"
                        ' with a length of 6 gives a start of 8 - 6 + 1 = 3 and returns "123456".
                        ' If the length equals the contract length, the start is 1 and the whole
                        ' string is returned.
                        Return Mid(_Contract, _Contract.Length - MyParams.ClientContractLen + 1)
                    Catch ex As Exception
                        ' Reached when the contract is shorter than ClientContractLen, because Mid
                        ' then gets a start below 1 and throws. Also reached when _Contract is
                        ' Nothing. In both cases the error is logged and "" is returned.
                        ErrorToLog(ex)
                        Return ""
                    End Try
                End Get
            End Property

            Private _PassportFrom As String = ""
            Public Property PassportFrom() As String
                Get
                    Parent.CheckRefresh()
                    Return _PassportFrom

                End Get
                Set(ByVal Value As String)
                    ' PassportFrom is sent as PersonalDataType.Passport. The other passport parts
                    ' each have their own type.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Passport, Value)) Then
                        Parent.CheckRefresh()
                        _PassportFrom = Value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Starts at 1900-01-01, not at Date.MinValue like BornDate. Passport will therefore
            ''' show that date until a real one is loaded or set.
            ''' </summary>
            Private _PassportDate As New Date(1900, 1, 1)
            Public Property PassportDate() As Date
                Get
                    Parent.CheckRefresh()
                    Return _PassportDate

                End Get
                Set(ByVal Value As Date)
                    ' The date is converted with DateToBinary before sending. The cache keeps the
                    ' original Date value.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.PassportDate, DateToBinary(Value))) Then
                        Parent.CheckRefresh()
                        _PassportDate = Value
                    End If
                End Set
            End Property

            Private _PassportCode As String = ""
            Public Property PassportCode() As String
                Get
                    Parent.CheckRefresh()
                    Return _PassportCode

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.PassportCode, Value)) Then
                        Parent.CheckRefresh()
                        _PassportCode = Value
                    End If
                End Set
            End Property
            Private _PassportSeria As String = ""
            Public Property PassportSeria() As String
                Get
                    Parent.CheckRefresh()
                    Return _PassportSeria

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.PassportSeria, Value)) Then
                        Parent.CheckRefresh()
                        _PassportSeria = Value
                    End If
                End Set
            End Property

            Private _PassportNumber As String = ""
            Public Property PassportNumber() As String
                Get
                    Parent.CheckRefresh()
                    Return _PassportNumber

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.PassportNumber, Value)) Then
                        Parent.CheckRefresh()
                        _PassportNumber = Value
                    End If
                End Set
            End Property

            Public ReadOnly Property Passport() As String
                Get
                    ' Reads each part through its getter, so CheckRefresh runs five times. The
                    ' date is turned into text by implicit conversion in the current culture. Trim
                    ' removes only outer spaces, so empty middle parts leave doubled spaces
                    ' inside.
                    Return (PassportFrom & " " & PassportDate & " " & PassportCode & " " & PassportSeria & " " & PassportNumber).Trim(" ")
                End Get
            End Property
            Private _HomeTel As String = ""
            Public Property HomeTel() As String
                Get
                    Parent.CheckRefresh()

                    Return _HomeTel
                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.HomeTel, Value)) Then
                        Parent.CheckRefresh()
                        _HomeTel = Value
                    End If
                End Set
            End Property

            Private _MobileTel As String = ""
            Public Property MobileTel() As String
                Get
                    Parent.CheckRefresh()
                    Return _MobileTel

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.MobileTel, Value)) Then
                        Parent.CheckRefresh()
                        _MobileTel = Value
                    End If
                End Set
            End Property

            Private _BornIn As String = ""
            Public Property BornIn() As String
                Get
                    Parent.CheckRefresh()
                    Return _BornIn

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.BornIn, Value)) Then
                        Parent.CheckRefresh()
                        _BornIn = Value
                    End If
                End Set
            End Property


            ''' <summary>
            ''' Date.MinValue is the default until the constructor or setter supplies a date.
            ''' </summary>
            Private _BornDate As Date = Date.MinValue
            Public Property BornDate() As Date
                Get
                    Parent.CheckRefresh()
                    Return _BornDate

                End Get
                Set(ByVal Value As Date)
                    ' Converted with DateToBinary like PassportDate, while the local cache keeps
                    ' the Date.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.BornDate, DateToBinary(Value))) Then
                        Parent.CheckRefresh()
                        _BornDate = Value
                    End If
                End Set
            End Property

            Private _Principal As String = ""
            Public Property Principal() As String
                Get
                    Parent.CheckRefresh()
                    Return _Principal

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Principal, Value)) Then
                        Parent.CheckRefresh()
                        _Principal = Value
                    End If
                End Set
            End Property

            Private _Bank As String = ""
            Public Property Bank() As String
                Get
                    Parent.CheckRefresh()
                    Return _Bank

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.Bank, Value)) Then
                        Parent.CheckRefresh()
                        _Bank = Value
                    End If
                End Set
            End Property

            Private _RS As String = ""
            Public Property RS() As String
                Get
                    Parent.CheckRefresh()
                    Return _RS

                End Get
                Set(ByVal Value As String)
                    ' RS, LS and KS each go out under the PersonalDataType of the same name. The
                    ' strings are passed unchanged, with no format checks here.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.RS, Value)) Then
                        Parent.CheckRefresh()
                        _RS = Value
                    End If
                End Set
            End Property

            Private _LS As String = ""
            Public Property LS() As String
                Get
                    Parent.CheckRefresh()
                    Return _LS

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.LS, Value)) Then
                        Parent.CheckRefresh()
                        _LS = Value
                    End If
                End Set
            End Property

            Private _KS As String = ""
            Public Property KS() As String
                Get
                    Parent.CheckRefresh()
                    Return _KS

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.KS, Value)) Then
                        Parent.CheckRefresh()
                        _KS = Value
                    End If
                End Set
            End Property

            Private _INN As String = ""
            Public Property INN() As String
                Get
                    Parent.CheckRefresh()
                    Return _INN

                End Get
                Set(ByVal Value As String)
                    ' INN, KPP, BIK and OGRN are stored and sent as plain strings. Leading zeros
                    ' and length are kept exactly as given, with no validation.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.INN, Value)) Then
                        Parent.CheckRefresh()
                        _INN = Value
                    End If
                End Set
            End Property
            Private _KPP As String = ""
            Public Property KPP() As String
                Get
                    Parent.CheckRefresh()
                    Return _KPP

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.KPP, Value)) Then
                        Parent.CheckRefresh()
                        _KPP = Value
                    End If
                End Set
            End Property

            Private _BIK As String = ""
            Public Property BIK() As String
                Get
                    Parent.CheckRefresh()
                    Return _BIK

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.BIK, Value)) Then
                        Parent.CheckRefresh()
                        _BIK = Value
                    End If
                End Set
            End Property

            Private _OGRN As String = ""
            Public Property OGRN() As String
                Get
                    Parent.CheckRefresh()
                    Return _OGRN

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.OGRN, Value)) Then
                        Parent.CheckRefresh()
                        _OGRN = Value
                    End If
                End Set
            End Property

            Private _ContactPerson As String = ""
            Public Property ContactPerson() As String
                Get
                    Parent.CheckRefresh()
                    Return _ContactPerson

                End Get
                Set(ByVal Value As String)
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.ContactPerson, Value)) Then
                        Parent.CheckRefresh()
                        _ContactPerson = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Defaults to 20 until the constructor supplies VAT_. The constructor always does, so
            ''' this default matters only if the field is read before construction finishes.
            ''' </summary>
            Private _VAT As Single = 20
            Public Property VAT() As Single
                Get
                    Parent.CheckRefresh()
                    Return _VAT
                End Get
                Set(ByVal Value As Single)
                    ' The Single is passed straight to SetPersonalInfo with no range check, so
                    ' negative or very large rates go to the server as they are.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.VAT, Value)) Then
                        Parent.CheckRefresh()
                        _VAT = Value
                    End If
                End Set
            End Property

            Private _UseBaseVAT As Boolean = False
            Public Property UseBaseVAT() As Boolean
                Get
                    Parent.CheckRefresh()
                    Return _UseBaseVAT
                End Get
                Set(ByVal Value As Boolean)
                    ' UseBaseVAT is sent under PersonalDataType.UseGlobalVAT. The local flag
                    ' changes only after the server accepts it.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.UseGlobalVAT, Value)) Then
                        Parent.CheckRefresh()
                        _UseBaseVAT = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Not a constructor parameter and Friend, so it stays 0 until the setter or other
            ''' assembly code writes it.
            ''' </summary>
            Friend _ZIP_CODE As Long = 0

            Public Property ZIP_CODE() As Long
                Get
                    Parent.CheckRefresh()
                    Return _ZIP_CODE
                End Get
                Set(ByVal Value As Long)
                    ' Stored as Long, so leading zeros of a postal code cannot be kept. For
                    ' example, 01234 is held as 1234.
                    If CBool(Parent.API_Parent.SetPersonalInfo(Parent._GUID, PersonalDataType.ZIP_CODE, Value)) Then
                        Parent.CheckRefresh()
                        _ZIP_CODE = Value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Long positional list with many String parameters in a row. Swapping two of them
            ''' compiles without warning and quietly stores data in the wrong field. Passport_ is
            ''' accepted but not stored; Passport is built from its five parts instead.
            ''' </summary>
            Friend Sub New(ByVal FIO_ As String, ByVal Address_ As String, ByVal BornIn_ As String, ByVal Comments_ As String, _
                ByVal ICQ_ As String, ByVal Mail_ As String, ByVal Contract_ As String, ByVal Passport_ As String, _
                ByVal HomeTel_ As String, _
                ByVal MobileTel_ As String, _
                ByVal BornDate_ As Date, _
                ByVal Principal_ As String, _
                ByVal Bank_ As String, _
                ByVal RS_ As String, _
                ByVal KS_ As String, _
                ByVal INN_ As String, _
                ByVal KPP_ As String, _
                ByVal BIK_ As String, _
                ByVal OGRN_ As String, _
                ByVal Comments2_ As String, _
                ByVal Comments3_ As String, _
                ByVal Parent_ As Client, _
                ByVal Address2_ As String, _
                ByVal Skype_ As String, _
                ByVal Comments4_ As String, _
                ByVal Information_ As String, _
                ByVal Information2_ As String, _
                ByVal Company_ As String, _
                ByVal PassportFrom_ As String, ByVal PassportDate_ As Date, ByVal PassportCode_ As String, ByVal PassportSeria_ As String, ByVal PassportNumber_ As String, _
                ByVal LegalAddress_ As String, _
                ByVal MailingAddress_ As String, _
                ByVal BillingAddress_ As String, _
                ByVal Name_ As String, ByVal Surname_ As String, ByVal MiddleName_ As String, ByVal ContactPerson_ As String, ByVal VAT_ As Single,
                ByVal UseBaseVAT_ As Boolean)
                ' Parent is assigned first. The assignments below are plain copies with no refresh
                ' or server call, so constructing the object never contacts the API.
                Parent = Parent_
                _FIO = FIO_
                _Address = Address_
                _Address2 = Address2_
                _BornIn = BornIn_
                _Comments = Comments_
                _Comments2 = Comments2_
                _Comments3 = Comments3_
                _Comments4 = Comments4_
                _Information = Information_
                _Information2 = Information2_
                _ICQ = ICQ_
                _Mail = Mail_
                _Skype = Skype_
                ' The contract is stored whole. ContractWithoutPreffix trims it on each read
                ' rather than here.
                _Contract = Contract_
                _PassportFrom = PassportFrom_
                _PassportDate = PassportDate_
                _PassportCode = PassportCode_
                _PassportSeria = PassportSeria_
                _PassportNumber = PassportNumber_
                _HomeTel = HomeTel_
                _MobileTel = MobileTel_
                _BornDate = BornDate_
                _Company = Company_
                _Principal = Principal_
                _Bank = Bank_
                _RS = RS_
                _KS = KS_
                _INN = INN_
                _KPP = KPP_
                _BIK = BIK_
                _OGRN = OGRN_
                _LegalAddress = LegalAddress_
                _MailingAddress = MailingAddress_
                _BillingAddress = BillingAddress_
                _Name = Name_
                _Surname = Surname_
                _MiddleName = MiddleName_
                _ContactPerson = ContactPerson_
                ' Replaces the default of 20 with the caller's rate, whatever the value of
                ' UseBaseVAT_.
                _VAT = VAT_
                _UseBaseVAT = UseBaseVAT_
            End Sub

        End Class

    End Class

End Class
