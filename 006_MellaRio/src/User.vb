''' <summary>
''' Holds everything the program keeps about one client as six objects created at field
''' initialization: authorization (login, IP/MAC entries, dial-in), billing (tariff, group, balance,
''' services, credit and fee timing), monthly and daily traffic limits, live activity state, and
''' personal and contract data. Each object keeps a Parent reference back to this User, and many
''' computed properties go through it. For example, billing and limit totals sum Autorize.IP_MAC,
''' and the contract getter asks Billing for its prefix. So the objects must be created in the
''' declared order, and Parent must point at the owning User. Clone copies each object memberwise,
''' points Parent at the copy and gives it fresh empty lists, while Clone2 sets CopyFiles around
''' that call so file entries are carried over. Text setters throughout refresh an upper-case twin
''' and other derived fields on every assignment.
''' </summary>
Friend Class User
    Implements ICloneable

    ''' <summary>
    ''' Field initializers run in declaration order and pass the object under construction as
    ''' Parent. Autorize is built first, with an empty Date1 and a ShortGUID of -1. The empty Date1
    ''' equals the stored one, so its setter never reads Parent.Billing, which is still Nothing
    ''' here. The -1 makes the constructor draw a fresh random ShortGUID unless NoGenNewGUIDs is
    ''' set.
    ''' </summary>
    Friend Autorize As New AutorizeSettings("", "", "", New List(Of IP_MAC_Info), "", "", "", False, "any", -1, CType(Me, User))
    ''' <summary>
    ''' Billing must exist before PersonalInfo, because that constructor runs the Contract setter,
    ''' which reads Parent.Billing.MyContractPreffix. It starts with Priority 8, zero money,
    ''' StatusON False and MinValue dates.
    ''' </summary>
    Friend Billing As New BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0, False, 0, 0, 8, False, 0, 0, Date.MinValue, Date.MinValue, CType(Me, User))
    ''' <summary>
    ''' Both limit objects start with zero caps and steps and MinStepedPriority 8. Their traffic
    ''' totals are read live from Parent.Autorize.IP_MAC, so Autorize has to be created before they
    ''' are read, as it is.
    ''' </summary>
    Friend MonthTrafLimits As New MonthLimits(0, CType(Me, User), 0, 0, 0, 0, 0, 8, False, 0, 0)
    Friend DayTrafLimits As New DayLimits(0, CType(Me, User), 0, 0, 0, 0, 0, 8, False, 0, 0)
    ''' <summary>
    ''' UserActiveStatus assigns Parent after Connected, CurRx and CurTx, so the zero rates passed
    ''' here reach no IP_MAC entry.
    ''' </summary>
    Friend ActiveState As New UserActiveStatus(False, 0, 0, CType(Me, User))
    ''' <summary>
    ''' Arguments are positional. The eighth, "7", becomes MobileTel, and the twentieth is the
    ''' owning User. The last two set VAT to 20 and UseBaseVAT to True, so MyVAT follows the global
    ''' rate until UseBaseVAT is cleared.
    ''' </summary>
    Friend PersonalInfo As New PersonalInfo2("", "", "", "", "", "", "", "7", MinDate,
                                             "", "", "", "", "", "", "", "", "", "", CType(Me, User),
                                             "", "", "", "", "", "", "", "", "", "", MinDate,
                                             "", "", "", "", "", "", "", "", 20, True)

    Friend NoEvents As Boolean
    Friend NumID As Integer = -1
    ''' <summary>
    ''' Read only by Clone, to decide whether PersonalInfo.UserFiles entries go into the copy;
    ''' Clone2 is the path that sets it.
    ''' </summary>
    Friend CopyFiles As Boolean = False

    ''' <summary>
    ''' Returns a copy made by Clone that also carries the file entries, or Nothing when Clone
    ''' throws. The exception is logged, not rethrown.
    ''' </summary>
    Friend Function Clone2() As User
        Try
            ' Clone reads CopyFiles to decide whether UserFiles are copied. The flag is cleared
            ' on the returned copy, and on the original afterwards even if Clone throws.
            CopyFiles = True
            Dim NewUser As User
            NewUser = CType(Me.Clone(), User)
            NewUser.CopyFiles = False
            Return NewUser
        Catch ex As Exception
            ErrorToLog(ex)
        Finally
            CopyFiles = False
        End Try
        ' Reached only after Clone threw and the error was logged, so callers must expect Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' MemberwiseClone copies only references, so each nested object is cloned separately and
    ''' pointed back at the new User. Without the Parent reassignments, the copy's computed
    ''' properties (traffic totals, contract prefix, interface) would read the original user's data.
    ''' </summary>
    Friend Function Clone() As Object Implements ICloneable.Clone
        Dim newUser As User = CType(Me.MemberwiseClone(), User)
        ' AutorizeSettings.Clone is memberwise too. Besides Parent, the IP_MAC list is the only
        ' mutable reference it holds, and both are replaced here; its strings and dates cannot
        ' change in place.
        newUser.Autorize = CType(Autorize.Clone(), AutorizeSettings)
        newUser.Autorize.Parent = newUser
        ' The copy starts with no IP/MAC entries, so its traffic sums read 0. The CurRx and CurTx
        ' setters write IP_MAC(0), so an entry must be added before they are used on the copy.
        newUser.Autorize.IP_MAC = New List(Of IP_MAC_Info)

        newUser.Billing = CType(Billing.Clone, BillingInfo)
        newUser.Billing.Parent = newUser
        ' Every Billing list and the time-billing tables get new empty instances. Scheduled
        ' payments, planned starts, per-connection traffic, active services and the access log are
        ' therefore not carried over, and later edits do not leak between the two users. The
        ' PaymentsInMonthses array is not replaced and stays shared.
        newUser.Billing.ScheduledPaying = New List(Of BillingInfo.ScheduledPayingInfo)
        newUser.Billing.ServiceStartPlanner = New List(Of BillingInfo.ServiceStartPlannerInfo)
        newUser.Billing.UserMikrotikTraffic = New List(Of BillingInfo.TrafficAndTiks)
        ' TimeBillingInfo's constructor overwrites its declared 7 by 24 arrays with the ones
        ' passed, so the copy's tables have no elements.
        newUser.Billing.TimeBilling = New TimeBillingInfo(New Single(,) {}, New Single(,) {}, New Single(,) {}, New String() {}, New Boolean(,) {})
        newUser.Billing.CurServices = New List(Of CurServiceInfo)
        newUser.Billing.FriendlyAccessStartLog = New List(Of Date)
        newUser.Billing.LanFromBallance = New BillingInfo.LansAndTiksList

        newUser.ActiveState = CType(ActiveState.Clone, UserActiveStatus)
        newUser.ActiveState.Parent = newUser
        ' Activity GUIDs and pending messages start empty. Other reference fields of ActiveState,
        ' such as the SQL data objects and the TurboAndPromisePay array, stay shared with the
        ' original.
        newUser.ActiveState.LastActivityTiksGUID = New List(Of Long)
        newUser.ActiveState.MSGtoSend = New List(Of String)

        newUser.PersonalInfo = CType(PersonalInfo.Clone, PersonalInfo2)
        newUser.PersonalInfo.Parent = newUser
        ' A new list is made first so the copy never shares the original's list. When CopyFiles is
        ' set, AddRange puts the same UserFilesInfo objects into it, so the entries themselves are
        ' shared, not duplicated.
        newUser.PersonalInfo.UserFiles = New List(Of PersonalInfo2.UserFilesInfo)
        If CopyFiles Then newUser.PersonalInfo.UserFiles.AddRange(PersonalInfo.UserFiles)
        ' Custom field values are never copied, whatever CopyFiles says. The AddressComponents
        ' arrays are not replaced and remain shared between the two users.
        newUser.PersonalInfo.Fields = New List(Of PersonalInfo2.FieldsAndValues)

        ' The limit objects hold no lists, so a memberwise copy plus the new Parent is enough.
        ' Their totals then come from the copy's own, empty IP_MAC list.
        newUser.MonthTrafLimits = CType(MonthTrafLimits.Clone, MonthLimits)
        newUser.MonthTrafLimits.Parent = newUser

        newUser.DayTrafLimits = CType(DayTrafLimits.Clone, DayLimits)
        newUser.DayTrafLimits.Parent = newUser

        Return newUser
    End Function

    ''' <summary>
    ''' Holds a client's name, addresses, contacts, contract number, passport and bank details. Most
    ''' text setters also store an upper-case twin, and each of Name, Surname and MiddleName
    ''' rebuilds FIO_UP.
    ''' </summary>
    Friend Class PersonalInfo2
        Implements ICloneable
        ''' <summary>
        ''' Custom field values; the User.Clone path resets this to an empty list.
        ''' </summary>
        Friend Fields As New List(Of FieldsAndValues)
        ''' <summary>
        ''' Seven slots set to -1 and empty strings; nothing in this class reads or writes them
        ''' after initialization.
        ''' </summary>
        Friend AddressComponents As Long() = {-1, -1, -1, -1, -1, -1, -1}
        Friend AddressComponentsStr As String() = {"", "", "", "", "", "", ""}
        ''' <summary>
        ''' Attached files; a copy gets them, by reference, only through Clone2.
        ''' </summary>
        Friend UserFiles As New List(Of UserFilesInfo)

        ''' <summary>
        ''' Owning user, which Contract and ContractWithoutPreffix use to reach Billing. It must be
        ''' set before the Contract setter runs.
        ''' </summary>
        Friend Parent As User
        ''' <summary>
        ''' The getter passes an accumulator by reference to GetFIOcomponent with surname, name and
        ''' middle name in that order. The setter fills the same three parts from space-separated
        ''' words in the same order.
        ''' </summary>
        Friend Property FIO2 As String
            Get
                Dim TmpFio As String = ""
                GetFIOcomponent(TmpFio, Surname)
                GetFIOcomponent(TmpFio, Name)
                GetFIOcomponent(TmpFio, MiddleName)
                Return TmpFio
            End Get
            Set(fioVal As String)
                ' Replace makes a single pass, so runs of three or more spaces still leave empty
                ' items after Split. The length check skips those without advancing indf.
                fioVal = fioVal.Replace("  ", " ")
                Dim vv() As String = Split(fioVal)
                Dim indf As Integer = 0
                ' Only as many parts as there are words are assigned. "Smith John" sets Surname
                ' and Name and leaves MiddleName with its old value. "Smith John Paul Jr" sets all
                ' three and drops "Jr" through the jump below.
                For x As Integer = 0 To vv.Length - 1
                    If vv(x).Length > 0 Then
                        Select Case indf
                            Case 0
                                Surname = vv(x)
                            Case 1
                                Name = vv(x)
                            Case 2
                                MiddleName = vv(x)
                                ' Leaves the loop after the third word, so any further words are
                                ' ignored.
                                GoTo 1
                        End Select
                        indf += 1
                    End If
                Next
1:
                ' Each part setter already refreshes FIO_UP; this line also covers input with no
                ' words, where nothing was assigned.
                FIO_UP = (Surname & " " & Name & " " & MiddleName).ToUpper()
            End Set

        End Property

        ''' <summary>
        ''' Surname, Name and MiddleName joined by single spaces and upper-cased, so empty parts
        ''' leave extra spaces: a surname "Smith" alone gives "SMITH" followed by two spaces.
        ''' </summary>
        Friend FIO_UP As String = ""
        Private _Name As String = ""
        Friend Property Name As String
            Get
                Return _Name
            End Get
            Set(name_Val As String)
                _Name = name_Val
                FIO_UP = (Surname & " " & Name & " " & MiddleName).ToUpper()
            End Set
        End Property
        Private _Surname As String = ""
        Friend Property Surname As String
            Get
                Return _Surname
            End Get
            Set(sname_Val As String)
                _Surname = sname_Val
                FIO_UP = (Surname & " " & Name & " " & MiddleName).ToUpper()
            End Set
        End Property
        Private _MiddleName As String = ""
        Friend Property MiddleName As String
            Get
                Return _MiddleName
            End Get
            Set(tname_Val As String)
                _MiddleName = tname_Val
                FIO_UP = (Surname & " " & Name & " " & MiddleName).ToUpper()
            End Set
        End Property

        ''' <summary>
        ''' Builds "Surname N. M." from the first letter of each given name. When the surname is
        ''' blank, the first nonblank part is used in full, so Name "John" with MiddleName "Paul"
        ''' gives "John P.". Blank tests use Trim, but the kept text and initials are taken
        ''' untrimmed. Any exception is logged and FIO2 is returned instead.
        ''' </summary>
        Friend ReadOnly Property ShortFIO As String
            Get
                Try
                    Dim Tmp_FIO As String = ""
                    If Surname.Trim().Length > 0 Then Tmp_FIO = Surname
                    If Name.Trim().Length > 0 Then
                        If Tmp_FIO.Length > 0 Then
                            Tmp_FIO &= " " & Name.Substring(0, 1) & "."
                        Else
                            Tmp_FIO = Name
                        End If
                    End If
                    If MiddleName.Trim().Length > 0 Then
                        If Tmp_FIO.Length > 0 Then
                            Tmp_FIO &= " " & MiddleName.Substring(0, 1) & "."
                        Else
                            Tmp_FIO = MiddleName
                        End If
                    End If
                    Return Tmp_FIO
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return Me.FIO2
            End Get
        End Property

        Friend Address_UP As String = ""
        Friend _Address As String = ""
        Friend AddressWithoutApartment As String = ""
        Friend ShortAddressWithoutApartment As String = ""
        Friend ShortAddress_UP As String
        Friend _ShortAddress As String = ""
        ''' <summary>
        ''' The getter returns the normalized form, while Address_UP keeps the raw input
        ''' upper-cased. The setter turns a trailing "- apartment" into ", apartment", then builds
        ''' AddressWithoutApartment by zero-padding short comma parts. Example: "Oak St, 7 - 3b" is
        ''' stored as "Oak St, 7, 3", Address_UP is "OAK ST, 7 - 3B", and AddressWithoutApartment is
        ''' "Oak St, 00007, 00003". An empty address yields "00000".
        ''' </summary>
        Friend Property Address As String
            Get
                Return _Address
            End Get
            Set(address_Val As String)
                _Address = address_Val
                Address_UP = address_Val.ToUpper()
                Try
                    Dim Appartment As String = ""
                    ' InStrRev gives the 1-based position of the last "- ". The suffix is treated
                    ' as an apartment only when that hyphen lies within the last seven characters,
                    ' so a hyphen further left, as in a street name, is left alone.
                    Dim index As Integer = InStrRev(_Address, "- ")
                    If index > 0 Then
                        If _Address.Length - index < 7 Then
                            ' Mid is 1-based, so index + 2 starts right after the hyphen and its
                            ' following space.
                            Appartment = Mid(_Address, index + 2)
                            ' A non-numeric apartment keeps only its digits, each character
                            ' compared as a one-character string against "0" to "9". If no digit
                            ' is left, the original text is restored, so "3b" becomes "3" while
                            ' "b" stays "b".
                            If Not IsNumeric(Appartment) Then
                                Dim OldAppartment As String = Appartment
                                Dim ValidateChar As List(Of String) _
                                    = New List(Of String)({0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                For x As Integer = Appartment.Length - 1 To 0 Step -1
                                    If ValidateChar.IndexOf(Appartment.Chars(x)) < 0 Then
                                        Appartment = Appartment.Remove(x, 1)
                                    End If
                                Next
                                If Appartment.Length = 0 Then Appartment = OldAppartment
                            End If
                            ' Taking index - 2 characters keeps the text up to the space before
                            ' the hyphen, so "7 - 3" loses " -" and the apartment follows a comma
                            ' instead.
                            _Address = Mid(_Address, 1, index - 2) & ", " & Appartment
                        End If
                    End If

                    Dim s_s() As String = _Address.Split(",")
                    For x As Integer = 0 To s_s.Length - 1
                        s_s(x) = s_s(x).Trim()
                        ' Parts of five or fewer characters are reduced to their digits the same
                        ' way, then left-padded with zeros to five. So "12a" becomes "00012", and
                        ' "A", which keeps no digit, becomes "0000A". Longer parts such as street
                        ' names are only trimmed. The padding makes numbers compare in numeric
                        ' order as strings.
                        If s_s(x).Length <= 5 Then
                            If Not IsNumeric(s_s(x)) Then
                                Dim OldS As String = s_s(x)
                                Dim ValidateChar As List(Of String) _
                                    = New List(Of String)({0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                For c As Integer = s_s(x).Length - 1 To 0 Step -1
                                    If ValidateChar.IndexOf(s_s(x).Chars(c)) < 0 Then
                                        s_s(x) = s_s(x).Remove(c, 1)
                                    End If
                                Next
                                If s_s(x).Length = 0 Then s_s(x) = OldS
                            End If
                            ' The part is at most five characters here, since stripping only
                            ' shortens it and the restore brings back a part that already passed
                            ' the length test, so the zero count is never negative.
                            s_s(x) = New String("0", 5 - s_s(x).Length) & s_s(x)
                        End If
                    Next
                    AddressWithoutApartment = Join(s_s, ", ")
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Applies the same apartment and padding rules as Address, writing
        ''' ShortAddressWithoutApartment. The constructor never sets this property, so until the
        ''' first assignment ShortAddress_UP is Nothing and the derived field is empty.
        ''' </summary>
        Friend Property ShortAddress As String
            Get
                Return _ShortAddress
            End Get
            Set(ShortAddress_Val As String)
                _ShortAddress = ShortAddress_Val
                ShortAddress_UP = ShortAddress_Val.ToUpper()
                Try
                    Dim Appartment As String = ""
                    Dim index As Integer = InStrRev(_ShortAddress, "- ")
                    If index > 0 Then
                        If _ShortAddress.Length - index < 7 Then
                            Appartment = Mid(_ShortAddress, index + 2)
                            If Not IsNumeric(Appartment) Then
                                Dim OldAppartment As String = Appartment
                                Dim ValidateChar As List(Of String) _
                                    = New List(Of String)({0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                For x As Integer = Appartment.Length - 1 To 0 Step -1
                                    If ValidateChar.IndexOf(Appartment.Chars(x)) < 0 Then
                                        Appartment = Appartment.Remove(x, 1)
                                    End If
                                Next
                                If Appartment.Length = 0 Then Appartment = OldAppartment
                            End If
                            _ShortAddress = Mid(_ShortAddress, 1, index - 2) & ", " & Appartment
                        End If
                    End If

                    Dim s_s() As String = _ShortAddress.Split(",")
                    For x As Integer = 0 To s_s.Length - 1
                        s_s(x) = s_s(x).Trim()
                        If s_s(x).Length <= 5 Then
                            If Not IsNumeric(s_s(x)) Then
                                Dim OldS As String = s_s(x)
                                Dim ValidateChar As List(Of String) _
                                    = New List(Of String)({0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                For c As Integer = s_s(x).Length - 1 To 0 Step -1
                                    If ValidateChar.IndexOf(s_s(x).Chars(c)) < 0 Then
                                        s_s(x) = s_s(x).Remove(c, 1)
                                    End If
                                Next
                                If s_s(x).Length = 0 Then s_s(x) = OldS
                            End If
                            s_s(x) = New String("0", 5 - s_s(x).Length) & s_s(x)
                        End If
                    Next
                    ShortAddressWithoutApartment = Join(s_s, ", ")
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End Set
        End Property
        Friend Address2_UP As String = ""
        Friend _Address2 As String = ""
        Friend Property Address2 As String
            Get
                Return _Address2
            End Get
            Set(address2_Val As String)
                _Address2 = address2_Val
                Address2_UP = address2_Val.ToUpper()
            End Set
        End Property
        ''' <summary>
        ''' The rate to use: MyParams.GlobalVAT while UseBaseVAT is True, which is the default,
        ''' otherwise the personal VAT, which defaults to 20.
        ''' </summary>
        Friend ReadOnly Property MyVAT As Single
            Get
                If UseBaseVAT Then
                    Return MyParams.GlobalVAT
                Else
                    Return VAT
                End If
            End Get
        End Property
        Friend VAT As Single = 20
        Friend UseBaseVAT As Boolean = True

        Friend LegalAddress_UP As String = ""
        Friend _LegalAddress As String = ""
        Friend Property LegalAddress As String
            Get
                Return _LegalAddress
            End Get
            Set(_LegalAddressParameter As String)
                _LegalAddress = _LegalAddressParameter
                LegalAddress_UP = _LegalAddressParameter.ToUpper
            End Set
        End Property

        Friend MailingAddress_UP As String = ""
        Friend _MailingAddress As String = ""
        Friend Property MailingAddress As String
            Get
                Return _MailingAddress
            End Get
            Set(_MailingAddressParameter As String)
                _MailingAddress = _MailingAddressParameter
                MailingAddress_UP = _MailingAddressParameter.ToUpper
            End Set
        End Property

        Friend BillingAddress_UP As String = ""
        Friend _BillingAddress As String = ""
        Friend Property BillingAddress As String
            Get
                Return _BillingAddress
            End Get
            Set(_BillingAddressParameter As String)
                _BillingAddress = _BillingAddressParameter
                BillingAddress_UP = _BillingAddressParameter.ToUpper
            End Set
        End Property

        Friend ContactPerson_UP As String = ""
        Friend _ContactPerson As String = ""
        Friend Property ContactPerson As String
            Get
                Return _ContactPerson
            End Get
            Set(_ContactPersonParameter As String)
                _ContactPerson = _ContactPersonParameter
                ContactPerson_UP = _ContactPersonParameter.ToUpper
            End Set
        End Property

        Friend CommentsUP As String = ""
        Friend _Comments As String = ""
        Friend Property Comments As String
            Get
                Return _Comments
            End Get
            Set(comments_Val As String)
                _Comments = comments_Val
                CommentsUP = comments_Val.ToUpper()
            End Set
        End Property
        Friend Comments2UP As String = ""
        Friend _Comments2 As String = ""
        Friend Property Comments2 As String
            Get
                Return _Comments2
            End Get
            Set(comments2_Val As String)
                _Comments2 = comments2_Val
                Comments2UP = comments2_Val.ToUpper()
            End Set
        End Property
        Friend Comments3UP As String = ""
        Friend _Comments3 As String = ""
        Friend Property Comments3 As String
            Get
                Return _Comments3
            End Get
            Set(comments3_Val As String)
                _Comments3 = comments3_Val
                Comments3UP = comments3_Val.ToUpper()
            End Set
        End Property
        Friend Comments4UP As String = ""
        Friend _Comments4 As String = ""
        Friend Property Comments4 As String
            Get
                Return _Comments4
            End Get
            Set(comments4_Val As String)
                _Comments4 = comments4_Val
                Comments4UP = comments4_Val.ToUpper()
            End Set
        End Property
        Friend Inform As String = ""
        Friend Inform2 As String = ""

        Friend _Company As String = ""
        Friend Property Company As String
            Get
                Return _Company
            End Get
            Set(_CompanyNew As String)
                _Company = _CompanyNew
                Company_UP = _CompanyNew.ToUpper
            End Set
        End Property
        Friend Company_UP As String = ""

        Friend ZIP_CODE As Long = 0
        Friend PassportScanID As Integer = -1
        Friend Address2ScanID As Integer = -1

        Friend Property Telegram_UP As String = ""
        Friend _Telegram As String = ""
        Friend Property Telegram As String
            Get
                Return _Telegram
            End Get
            Set(Telegram_Val As String)
                _Telegram = Telegram_Val
                Telegram_UP = Telegram_Val.ToUpper
            End Set
        End Property

        Friend MAX_UP As String = ""
        Friend _MAX As String = ""
        Friend Property MAX As String
            Get
                Return _MAX
            End Get
            Set(MAX_Val As String)
                _MAX = MAX_Val
                MAX_UP = MAX_Val.ToUpper
            End Set
        End Property

        Friend MailUP As String = ""
        Friend _Mail As String = ""
        Friend Property Mail As String
            Get
                Return _Mail
            End Get
            Set(mail_Val As String)
                _Mail = mail_Val
                MailUP = mail_Val.ToUpper()
            End Set
        End Property

        Friend WhatsApp_UP As String = ""
        Friend _WhatsApp As String = ""
        Friend Property WhatsApp As String
            Get
                Return _WhatsApp
            End Get
            Set(_WhatsAppVal As String)
                _WhatsApp = _WhatsAppVal
                WhatsApp_UP = _WhatsAppVal.ToUpper
            End Set
        End Property

        ''' <summary>
        ''' Holds the number without its prefix. The getter prepends Billing.MyContractPreffix on
        ''' every read, so a change of group or tariff changes the contract shown without touching
        ''' _Contract.
        ''' </summary>
        Public _Contract As String = ""
        Friend Property Contract As String
            Get
                ' A master account (Billing.MasterGUID above 10000) has no contract: the getter
                ' returns "" and also erases the stored digits.
                If Parent.Billing.IsMaster Then _Contract = ""
                Return If(Parent.Billing.IsMaster, "", Parent.Billing.MyContractPreffix & _Contract)
            End Get
            Set(Contract_Val As String)
                ' The setter strips the prefix and any non-digits so only the number is stored.
                ' Example with prefix "AB" and MyParams.ClientContractLen 5: "AB00123" and
                ' "ABAB00123" both store "00123", and the getter returns "AB00123". Values no
                ' longer than the prefix skip straight to the final CheckNumeric trimming.
                Dim PreffixCT As String = Parent.Billing.MyContractPreffix
                If Contract_Val.Length > PreffixCT.Length Then
                    Dim flag As Boolean
                    Try
                        flag = True
                        If Contract_Val.Length >= PreffixCT.Length Then
                            If Contract_Val.Substring(0, PreffixCT.Length) <> PreffixCT Then flag = False
                        Else
                            flag = False
                        End If
                        ' Strips leading prefixes while the value is at least one full number plus
                        ' one prefix long. The length bound keeps a numeric prefix from being cut
                        ' out of the number itself: with prefix "12" and length 5, "12345" stays
                        ' whole and "1212345" becomes "12345".
                        While Contract_Val.Length >= MyParams.ClientContractLen + Parent.Billing.MyContractPreffix.Length _
                          And flag And Parent.Billing.MyContractPreffix.Length > 0
                            Contract_Val = Mid(Contract_Val, PreffixCT.Length + 1)
                            flag = True
                            If Contract_Val.Length >= PreffixCT.Length Then
                                If Contract_Val.Substring(0, PreffixCT.Length) <> PreffixCT Then flag = False
                            Else
                                flag = False
                            End If
                        End While
                        flag = True
                        If Contract_Val.Length >= PreffixCT.Length Then
                            If Contract_Val.Substring(0, PreffixCT.Length) <> PreffixCT Then flag = False
                        Else
                            flag = False
                        End If
                        ' One more strip happens only when the value still starts with the prefix
                        ' and is not numeric. So "AB123" with prefix "AB" becomes "123", while an
                        ' all-digit value is kept.
                        If flag Then
                            If Not IsNumeric(Contract_Val) Then
                                Contract_Val = Mid(Contract_Val, PreffixCT.Length + 1)
                                flag = True
                                If Contract_Val.Length >= PreffixCT.Length Then
                                    If Contract_Val.Substring(0, PreffixCT.Length) <> PreffixCT Then flag = False
                                Else
                                    flag = False
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Every non-digit character is removed wherever it sits, so "12a34" becomes
                    ' "1234".
                    For x As Integer = Contract_Val.Length - 1 To 0 Step -1
                        If Not IsNumeric(Contract_Val(x)) Then
                            Contract_Val = Contract_Val.Remove(x, 1)
                        End If
                    Next
                    If Contract_Val.Length > 0 Then
                        ' Leading zeros are trimmed only down to ClientContractLen: with length 5,
                        ' "0000123" becomes "00123" and "00123" stays.
                        While Contract_Val.Length > MyParams.ClientContractLen And Contract_Val.Substring(0, 1) = "0"
                            Contract_Val = Mid(Contract_Val, 2)
                        End While
                    End If
                End If
                ' The stored value must then pass CheckNumeric; characters are dropped from the
                ' front until it does or nothing is left.
                _Contract = Contract_Val
                If _Contract.Length > 0 Then
                    If CheckNumeric(_Contract) = False Then
                        While (_Contract.Length > 0 And CheckNumeric(_Contract) = False)
                            _Contract = _Contract.Remove(0, 1)
                        End While
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the zero-padded number without prefix, "-1" when no contract is stored, and ""
        ''' after an error. It also rewrites _Contract in its padded form. Removed users and values
        ''' failing CheckNumeric are returned as stored.
        ''' </summary>
        Friend ReadOnly Property ContractWithoutPreffix As String
            Get
                Try
                    If _Contract.Length > 0 And Not Parent.Billing.IsRemoved Then
                        If CheckNumeric(_Contract) = True Then
                            Dim tmpContractNum As Long = CLng(_Contract)

                            If Parent.Billing.MyContractPreffix.Length > 0 Then
                                If _Contract.StartsWith(Parent.Billing.MyContractPreffix) Then
                                    _Contract = Mid(_Contract, Parent.Billing.MyContractPreffix.Length + 1)
                                End If
                            End If
                            ' When a number has more digits than MyParams.ClientContractLen, the
                            ' global length is raised to that digit count. Every user's getter is
                            ' then read only for its side effect of re-padding their stored
                            ' contract: length 5 and "1234567" raise it to 7, and "00123"
                            ' elsewhere becomes "0000123". The raised length keeps the nested read
                            ' of this user from entering the branch again.
                            If MyParams.ClientContractLen < tmpContractNum.ToString.Length _
                                And Not _Contract.Length = MyParams.ClientContractLen Then
                                MyParams.ClientContractLen = tmpContractNum.ToString.Length
                                For x As Integer = UsersArray.Count - 1 To 0 Step -1
                                    Dim sabbb As String = UsersArray.Item(x).PersonalInfo.ContractWithoutPreffix
                                Next
                            End If
                            ' Pads the parsed number to ClientContractLen, so "123" with length 5
                            ' becomes "00123".
                            _Contract = New String("0", MyParams.ClientContractLen - tmpContractNum.ToString.Length) & tmpContractNum
                        End If
                    End If
                    Return If(_Contract.Length > 0, _Contract, "-1")
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return ""
            End Get
        End Property

        Friend PassportVidan As String = ""
        Friend PassportDate As Date = MinDate
        Friend PassportCode As String = ""
        Friend PassportSeria As String = ""
        Friend PassportNumber As String = ""
        ''' <summary>
        ''' The getter joins the five passport parts with spaces and trims. The setter puts the
        ''' whole text into PassportVidan and resets the other parts, so reading back afterwards
        ''' still ends with the text of PassportDate, now MinDate.
        ''' </summary>
        Friend Property Passport As String
            Get
                Return (PassportVidan & " " & PassportDate & " " & PassportCode & " " & PassportSeria & " " & PassportNumber).Trim(" ")
            End Get
            Set(value As String)
                PassportVidan = value
                PassportDate = MinDate
                PassportCode = ""
                PassportSeria = ""
                PassportNumber = ""
            End Set
        End Property

        Friend HomeTel As String = ""
        Friend MobileTel As String = ""

        Friend BornIn As String = ""
        Friend Property BornDate As Date = MinDate

        Friend Principal_UP As String = ""
        Friend _Principal As String = ""
        Friend Property Principal As String
            Get
                Return _Principal
            End Get
            Set(Principal_New As String)
                _Principal = Principal_New
                Principal_UP = Principal_New.ToUpper
            End Set
        End Property
        Friend Bank As String = ""
        Friend RS As String = ""
        Friend LS As String = ""
        Friend KS As String = ""
        Friend INN As String = ""
        Friend KPP As String = ""
        Friend BIK As String = ""
        Friend OGRN As String = ""

        ''' <summary>
        ''' Parent is set first because the Contract setter reads Parent.Billing. The three name
        ''' parts go straight to their backing fields and FIO_UP is built once; most other values
        ''' pass through their setters so the upper-case twins and address normalization are
        ''' produced. Parameters such as _Company and _LegalAddress shadow same-named fields, so
        ''' those lines hand the argument, not the field, to the setter.
        ''' </summary>
        Public Sub New(Address_ As String, BornIn_ As String, Comments_ As String, Telegram_ As String, Mail_ As String,
                       Contract_ As String, HomeTel_ As String, MobileTel_ As String, BornDate_ As Date,
                       Principal_ As String,
                       Bank_ As String, RS_ As String, KS_ As String, INN_ As String, KPP_ As String,
                       BIK_ As String, OGRN_ As String,
                       Comments2_ As String, Comments3_ As String, Parent_ As User,
                       Address2_ As String, WhatsApp_ As String, Comments4_ As String,
                       Inform_ As String, Inform2_ As String, _Company As String,
                       Name_ As String, SecondName_ As String, ThirdName_ As String,
                       _PassportVidan As String, _PassportDate As Date, _PassportCode As String,
                       _PassportSeria As String, _PassportNumber As String,
                       _LS As String, _LegalAddress As String, _MailingAddress As String, _BillingAddress As String,
                       ContactPerson_ As String, _VAT As Single, _UseBaseVAT As Boolean)
            Parent = Parent_
            _Name = Name_
            _Surname = SecondName_
            _MiddleName = ThirdName_
            FIO_UP = (Surname & " " & Name & " " & MiddleName).ToUpper()
            Me.Address = Address_
            Me.Address2 = Address2_
            Me.BornIn = BornIn_
            Me.Comments = Comments_
            Me.Comments2 = Comments2_
            Me.Comments3 = Comments3_
            Me.Comments4 = Comments4_
            Me.Inform = Inform_
            Me.Inform2 = Inform2_
            Me.Telegram = Telegram_
            Me.Mail = Mail_
            Me.WhatsApp = WhatsApp_
            Me.Contract = Contract_
            PassportVidan = _PassportVidan
            PassportDate = _PassportDate
            PassportCode = _PassportCode
            PassportSeria = _PassportSeria
            PassportNumber = _PassportNumber
            Me.HomeTel = HomeTel_
            Me.MobileTel = MobileTel_
            Me.BornDate = BornDate_
            Me.Principal = Principal_
            Me.Company = _Company
            Me.Bank = Bank_
            Me.RS = RS_
            Me.LS = _LS
            Me.KS = KS_
            Me.INN = INN_
            Me.KPP = KPP_
            Me.BIK = BIK_
            Me.OGRN = OGRN_
            LegalAddress = _LegalAddress
            MailingAddress = _MailingAddress
            BillingAddress = _BillingAddress
            ContactPerson = ContactPerson_
            VAT = _VAT
            UseBaseVAT = _UseBaseVAT
        End Sub

        ''' <summary>
        ''' Memberwise, so lists and arrays stay shared with the original. User.Clone then replaces
        ''' UserFiles and Fields but not AddressComponents.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function

        ''' <summary>
        ''' One custom field value; how FieldValue is stored depends on FieldType.
        ''' </summary>
        Friend Class FieldsAndValues
            Implements ICloneable
            Friend SpeedField As SpeedFieldInfo = Nothing
            Friend TrafField As TrafficFieldInfo = Nothing
            Friend GUID As Long = 0
            Friend FieldGUID As Long = 0
            Friend _FieldValue As Object = ""
            Friend FieldValue2 As Object = 0
            ''' <summary>
            ''' The setter converts by FieldType, so FieldType must be set first, as the constructor
            ''' does. A non-numeric value for a number field, or a non-date for a date field, leaves
            ''' the previous value, which is "" on a new instance. IP and MAC fields also keep a
            ''' numeric form in FieldValue2, from ConvertIPtoINT and MACtoLong. Any exception sets
            ''' the value to "".
            ''' </summary>
            Friend Property FieldValue As Object
                Get
                    Return _FieldValue
                End Get
                Set(value As Object)
                    Try
                        Select Case FieldType
                            Case FieldTypeInfo.TextValue, FieldTypeInfo.GPS_Coords
                                _FieldValue = CStr(value)

                            Case FieldTypeInfo.NumValue
                                If IsNumeric(value) Then
                                    _FieldValue = CDec(value)
                                End If

                            Case FieldTypeInfo.File
                                _FieldValue = value

                            Case FieldTypeInfo.DateValue
                                If IsDate(value) Then
                                    _FieldValue = CDate(value)
                                End If

                            Case FieldTypeInfo.IP_Address
                                _FieldValue = CStr(value)
                                FieldValue2 = ConvertIPtoINT(CStr(value))

                            Case FieldTypeInfo.MAC_Address
                                _FieldValue = CStr(value)
                                FieldValue2 = MACtoLong(CStr(value))

                            Case Else
                                _FieldValue = value
                        End Select
                    Catch ex As Exception
                        _FieldValue = ""
                    End Try
                End Set
            End Property
            Friend FieldType As FieldTypeInfo
            Public Sub New(FieldGUID_ As Long, FieldValue_ As Object, FieldType_ As FieldTypeInfo)
                FieldGUID = FieldGUID_
                FieldType = FieldType_
                FieldValue = FieldValue_
                ' Fifteen random decimal digits, converted implicitly to Long; uniqueness is not
                ' checked here.
                GUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            End Sub
            ''' <summary>
            ''' Memberwise, so SpeedField, TrafField and an object held in FieldValue are shared
            ''' with the copy.
            ''' </summary>
            Public Function Clone() As Object Implements ICloneable.Clone
                Return Me.MemberwiseClone()
            End Function
        End Class

        ''' <summary>
        ''' One attached file. Parent here is a Long identifier, not a User.
        ''' </summary>
        Friend Class UserFilesInfo
            Implements ICloneable
            Friend ID As Long = -1
            Friend Comment As String = ""
            Friend LoadDate As Date = Date.MinValue
            Friend FileName As String = ""
            Friend Parent As Long = 0
            ''' <summary>
            ''' The blank 16 by 16 bitmap stays the icon unless LoadICO is set and the shell returns
            ''' an icon for the file's extension. Failures are logged and keep the blank icon.
            ''' </summary>
            Friend Ico As New Bitmap(16, 16)
            Public Sub New(_ID As Long, _Comment As String, _FileName As String, _LoadDate As Date, _Parent As Long, Optional LoadICO As Boolean = False)
                ID = _ID
                Comment = _Comment
                FileName = _FileName
                LoadDate = _LoadDate
                Parent = _Parent

                Try
                    If LoadICO Then
                        Dim BigICO As Icon = GetIconFromShell(IO.Path.GetExtension(_FileName), True)
                        If Not IsNothing(BigICO) Then
                            Ico = BigICO.ToBitmap()
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End Sub

            ''' <summary>
            ''' The copy shares the Ico bitmap with the original.
            ''' </summary>
            Friend Function Clone() As Object Implements ICloneable.Clone
                Return Me.MemberwiseClone()
            End Function
        End Class
    End Class
    ''' <summary>
    ''' Holds a user's balance, tariff and group, services, credit rules, fee timing and
    ''' per-connection traffic. Several properties reach the same user's Autorize through Parent.
    ''' Tarif and Group fall back to NullTarif and NullGroup, so their Name can be read without a
    ''' Nothing check; an empty Name is how the code tests for none.
    ''' </summary>
    Friend Class BillingInfo
        Implements ICloneable
        ''' <summary>
        ''' The address a client holds in a pool for one of his address objects (-1: none).
        ''' </summary>
        Friend Class IPandPoolInfo
            Friend IP_INT As Integer = -1
            Friend PoolGUID As Long = -1
            Friend ParentIPobj As Long = -1
            Public Sub New(ByVal IP_INT_ As Integer, ByVal PoolGUID_ As Long, ByVal ParentIPobj_ As Long)
                IP_INT = IP_INT_
                PoolGUID = PoolGUID_
                ParentIPobj = ParentIPobj_
            End Sub
        End Class
        ''' <summary>
        ''' Planned and recurring charges; User.Clone gives the copy empty lists.
        ''' </summary>
        Friend ScheduledPaying As New List(Of ScheduledPayingInfo)
        Friend ServiceStartPlanner As New List(Of ServiceStartPlannerInfo)
        Friend MegaFonLock As MegafonLockInfo = MegafonLockInfo.NoLock

        Friend Class ServiceStartPlannerInfo
            Friend DstGUID As Long = -1
            Private _SVC As Object = Nothing
            ''' <summary>
            ''' Looks DstGUID up as a service, then a turbo, a delayed payment and a reservation,
            ''' stopping at the first hit, and caches the result. A miss stays Nothing and is
            ''' retried on the next read. A cached object is kept even if DstGUID changes later.
            ''' </summary>
            Friend ReadOnly Property SVC() As Object
                Get
                    If IsNothing(_SVC) Then
                        _SVC = FindServiceIndexFromGUID(DstGUID)
                        If IsNothing(_SVC) Then _SVC = FindTurboFromGUID(DstGUID)
                        If IsNothing(_SVC) Then _SVC = FindDelayedPayFromGUID(DstGUID)
                        If IsNothing(_SVC) Then _SVC = FindReservationFromGUID(DstGUID)
                    End If
                    Return _SVC
                End Get
            End Property
            Friend InitTime As Date = Date.MaxValue
            Friend InitiatorGUID As Long = -1
            Friend Quantity As Decimal = 1
            Friend StartService As Boolean = True
            Public Sub New(DstGUID_ As Long, InitTime_ As Date, InitiatorGUID_ As Long, Quantity_ As Decimal, StartService_ As Boolean)
                DstGUID = DstGUID_
                InitTime = InitTime_
                InitiatorGUID = InitiatorGUID_
                Quantity = Quantity_
                StartService = StartService_
            End Sub
        End Class

        Friend Class ScheduledPayingInfo
            Implements ICloneable

            Friend Tag As Object = Nothing
            Public Function Clone() As Object Implements ICloneable.Clone
                Return Me.MemberwiseClone()
            End Function
            Friend _PayDate As Date
            Friend Property PayDate As Date
                Get
                    Return _PayDate
                End Get
                Set(value As Date)
                    _PayDate = value
                End Set
            End Property
            Friend PaySize As Decimal = 0
            Friend PlannedPaySize As Decimal = 0
            Friend Comment As String = ""
            Friend CommentExt As String = ""
            Friend PeriodType As Integer = 0

            Friend IsSystemPayment As Boolean = False
            Friend SystemPayInitializer As ScheduledPayingServiceInitializer = ScheduledPayingServiceInitializer.Tariff
            Friend DstGUID As Long = 0
            Friend PrevGUID As Long = 0
            Friend SystemPayAction As ScheduledPayingServiceAction = ScheduledPayingServiceAction.ProcessFee
            Friend ThisIsPersonalFee As Boolean = False
            Friend Property Parent As User
            Friend Part As Boolean = False
            Friend Changed As Boolean = False
            Friend Locked As Boolean = False
            Private _GUID As Integer = 0
            Public Property GUID As Integer
                Get
                    Return _GUID
                End Get
                Set(value As Integer)
                    ' Values outside 10000 to 9999999, including the 0 default, are replaced with
                    ' a random seven-digit number, so every assignment leaves a GUID set.
                    If value < 10000 Or value > 9999999 Then
                        _GUID = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    Else
                        _GUID = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Constructor for a manual payment: IsSystemPayment stays False and the system fields
            ''' keep their defaults. _Parent is an Object and is converted to User on assignment.
            ''' </summary>
            Public Sub New(PayDate_ As Date, _PaySize As Decimal,
                           _Comment As String, _Parent As Object,
                           _GUID As Integer, _PeriodType As Integer)
                PayDate = PayDate_
                PaySize = _PaySize
                Comment = _Comment
                Parent = _Parent
                GUID = _GUID
                PeriodType = _PeriodType
            End Sub
            ''' <summary>
            ''' Constructor for a system-created payment: it sets IsSystemPayment, and the
            ''' initializer, action and target GUID record what created the payment.
            ''' </summary>
            Public Sub New(_PayDate As Date, _PaySize As Decimal, _Parent As User,
                           _GUID As Integer, _PeriodType As Integer,
                           _SystemPayInitializer As ScheduledPayingServiceInitializer,
                           _DstGUID As Long, _SystemPayAction As ScheduledPayingServiceAction,
                           _Part As Boolean, _Changed As Boolean, _ThisIsPersonalFee As Boolean, _Locked As Boolean)
                PeriodType = _PeriodType
                IsSystemPayment = True
                PayDate = _PayDate
                PaySize = _PaySize
                Parent = _Parent
                GUID = _GUID
                SystemPayInitializer = _SystemPayInitializer
                DstGUID = _DstGUID
                SystemPayAction = _SystemPayAction
                Part = _Part
                Changed = _Changed
                ThisIsPersonalFee = _ThisIsPersonalFee
                Locked = _Locked
            End Sub
        End Class

        Friend Enum ScheduledPayingPeriod As Integer
            Once
            Dayly
            Monthly
        End Enum
        Friend Enum ScheduledPayingServiceInitializer As Integer
            Tariff
            Service
            PromisedPayment
            PromisedPaymentFee
            TurboFee
            Reservation
        End Enum
        Friend Enum ScheduledPayingServiceAction As Integer
            ProcessFee
            PortPay
            Recalculate
            RecalculatePort
            DelayedFee
            Turbo
            Reservation
        End Enum

        ''' <summary>
        ''' Last Rx and Tx reported for one connection, -1 until set.
        ''' </summary>
        Friend Class TrafficAndTiks
            Friend TikGUID As Long = 0
            Friend Rx As Double = -1
            Friend Tx As Double = -1

            Public Sub New(Rx_ As Double, Tx_ As Double, TikGUID_ As Long)
                TikGUID = TikGUID_
                Rx = Rx_
                Tx = Tx_
            End Sub

        End Class

        Friend Class LansAndTiks
            Friend ParentTik As Long = -1
            Friend DstInterface As String = ""
            Public Sub New(ParentTik_ As Long, DstInterface_ As String)
                ParentTik = ParentTik_
                DstInterface = DstInterface_
            End Sub
        End Class

        ''' <summary>
        ''' MasterGUID above 10000 marks a master account; the default 0 does not.
        ''' </summary>
        Friend ReadOnly Property IsMaster As Boolean
            Get
                Return MasterGUID > 10000
            End Get
        End Property
        Friend Enum MegafonLockInfo As Integer
            NoLock = -1
            PermanentlyLocked = 0
            PermanentlyUnlocked = 1
        End Enum
        Friend IsAccident As Boolean = False
        Friend NoBalanceThisUser As Boolean = False
        ''' <summary>
        ''' RemovedDate stays Date.MaxValue while the user is active, so any other date marks the
        ''' user as removed.
        ''' </summary>
        Friend ReadOnly Property IsRemoved As Boolean
            Get
                Return RemovedDate <> Date.MaxValue
            End Get
        End Property
        ''' <summary>
        ''' Sums the traffic of the owning user's IP/MAC entries; an empty list gives 0.
        ''' </summary>
        Friend ReadOnly Property Traffic As Decimal
            Get
                Dim Res As Decimal = 0
                For Each lan In Parent.Autorize.IP_MAC
                    Res += lan.Traffic
                Next
                Return Res
            End Get
        End Property
        Friend ReadOnly Property TrafficOut As Decimal
            Get
                Dim Res As Decimal = 0
                For Each lan In Parent.Autorize.IP_MAC
                    Res += lan.TrafficOut
                Next
                Return Res
            End Get
        End Property
        Friend DelayedFeeAlreadyPayed As Boolean = False
        Friend FirstMACwasObtained As Boolean = False
        Friend UsePersonalSpeed As Boolean = False
        Friend LastFeeWriteOff As Date = Date.MinValue
        Friend LastFeeWriteOff2 As Date = Date.MinValue
        Friend BlockedWithNoMoney As Boolean = False
        Friend LastConnected As Date = Year2000
        Friend Property StopedDate As Date = Date.MinValue
        Friend Property StartedDate As Date = Date.MinValue
        Friend Property StartDate As Date = Date.MinValue
        Friend LastPromisePayEnded As Date = Date.MinValue
        Friend UsePersonalGuarantieedSpeed As Boolean = False
        Friend PersonalGuarantieedSpeed As Single = 70
        Friend PersonalGuarantieedType As Integer = 0
        Friend FirstSMSConnect As Boolean = False
        Friend NeedToPayAndNoMoney As Boolean = False
        Friend LastDelayedFeeTime As Date = Date.MinValue
        Friend ChangeTariffInitiator As Long = 0
        Friend StartMeAt1St As Boolean = False
        Friend StartMeAt1StDate As Date = Date.MinValue
        Friend Property UserWithoutDelayedFee As Boolean = False
        Friend UserWithoutAutoWebEnter As Boolean
        Friend UserWithoutAIchat As Boolean
        Friend OnlySMS As Boolean
        Friend Locked As Boolean
        Friend NoTickets As Boolean

        Friend MoneyAccountObj As MoneyAccountInfo = Nothing
        Friend _MoneyAccount As Long = 0
        ''' <summary>
        ''' MoneyAccountObj is looked up only when the value changes, so assigning 0 to a new
        ''' instance leaves it Nothing.
        ''' </summary>
        Friend Property MoneyAccount As Long
            Get
                Return _MoneyAccount
            End Get
            Set(value As Long)
                If value <> _MoneyAccount Then
                    MoneyAccountObj = FindMoneyAccountFromGUID(value)
                    _MoneyAccount = value
                End If
            End Set
        End Property

        Friend SmotreshkaUserID_INT As Integer = 0
        Private _SmotreshkaUserID As String = ""
        Friend Property SmotreshkaUserID As String
            Get
                Return _SmotreshkaUserID
            End Get
            Set(value As String)
                _SmotreshkaUserID = value
                SmotreshkaUserID_INT = value.GetHashCode()
            End Set
        End Property
        Friend SmotreshkaLogin As String = ""
        Friend SmotreshkaPass As String = ""

        Friend OmegaTVUserID As Integer = -1
        Friend OmegaTVactivationCode As String = ""
        Friend OmegaTVlastRetrActivationCode As Date = Date.MinValue

        Friend IPTVPORTAL_UserID As Integer = -1
        Friend IPTVPORTAL_UserLogin As String = ""
        Friend IPTVPORTAL_UserPassword As String = ""

        Friend Moovi_UserID As Integer = -1
        Friend Moovi_UserLogin As String = ""
        Friend Moovi_UserPassword As String = ""
        Friend Tvime_UserLogin As String = ""

        Friend TV24hUserID As Integer = -1
        Friend TV24hLogin As String = ""

        Friend IPTVmedia_UserID As Integer = -1
        Friend IPTVmedia_UserLogin As String = ""
        Friend IPTVmedia_UserPassword As String = ""
        Friend IPTVmedia_DevsPerAcc As String = ""

        Friend TrinitY_UserID As Integer = -1
        Friend Sweet_UserID As Integer = -1
        Friend ProstoTV_UserID As Integer = -1
        Friend ProstoTV_Password As String = ""
        Friend Wink_UserName As String = ""
        Friend Wink_OTTcode As String = ""

        Friend MegogoTV_UserID As Integer = -1
        Friend MegogoLogin As String = ""
        Friend MegogoPassword As String = ""

        Friend UserSideID As Long = -1
        Friend PersonalFeeDayOfMonth As Integer = -1
        Friend EditedTime As Date = Date.MinValue
        Friend BlockReason As BlockReasonInfo = BlockReasonInfo.NoBlock
        Friend RecomendedPay As Single = 0
        Friend WebAuthStarted As Date
        Friend ChangeTarifDate As Date = Date.MinValue
        Friend PersonalFeeAutomaticChanged As Boolean = False
        Friend prevPersonalFee As Decimal = 0
        Friend Enum PersonalFeeOrCreditAlgoritmType As Integer
            AsInTariff
            PercentOf
            Absolute
            Discount
        End Enum
        Friend prevPersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType = PersonalFeeOrCreditAlgoritmType.AsInTariff
        Friend prevPersonalFeePlaneDisable As Boolean
        Friend PersonalFee As Decimal = 0
        Friend PersonalFeeWithServices As Boolean = False
        Friend PersonalFeeAlgoritm As Integer = 0
        Friend PersonalFeePlaneDisable As Boolean
        Friend PersonalFeeDisableTime As Date
        Friend PersonalFeeDisableAtTariffChanged As Boolean = False
        Friend MasterGUID As Long = 0

        ''' <summary>
        ''' Builds a comma-separated list of names. It takes each current service found in the
        ''' catalog, adding a Strings table text when the service is prepaid and blocked for lack of
        ''' money. Then it adds the reservation, promised payment and turbo names. Errors are logged
        ''' and return "".
        ''' </summary>
        Friend Function GetEnabledServices() As String
            Try
                Dim sb As New System.Text.StringBuilder
                For x As Integer = 0 To CurServices.Count - 1
                    Dim SvcInfo As CustomServiceInfo = FindServiceIndexFromGUID(CurServices(x).DstGUID)
                    If Not IsNothing(SvcInfo) Then
                        sb.Append(SvcInfo.Name & If(SvcInfo.PayTime = PayTimeInfo.PreFee And CurServices(x).BlockedWithNoMoney, " " & Strings(1442), "") & ", ")
                    End If
                Next
                ' Each of the three extras appears only when its flag is set and its GUID is
                ' found; an unknown GUID adds nothing.
                If IsReserving Then
                    Dim FoundReservation As ReservingInfo = FindReservationFromGUID(ReservingParentGUID)
                    If Not IsNothing(FoundReservation) Then sb.Append(FoundReservation.Name & ", ")
                End If
                If IsPromisedPay Then
                    Dim FoundDelayedFee As DelayedFeeInfo = FindDelayedPayFromGUID(DelayedFeeGUID)
                    If Not IsNothing(FoundDelayedFee) Then sb.Append(FoundDelayedFee.Name & ", ")
                End If
                If IsTurbo Then
                    Dim FoundTurbo As TurboInfo = FindTurboFromGUID(TurboGUID)
                    If Not IsNothing(FoundTurbo) Then sb.Append(FoundTurbo.Name & ", ")
                End If
                ' TrimEnd() drops the last space and TrimEnd(",") the comma before it, so "A, B, "
                ' becomes "A, B" and an empty builder gives "".
                Return sb.ToString.TrimEnd().TrimEnd(",")
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Like GetEnabledServices, but for catalog services only. Each entry is the name, " - "
        ''' and LastFeeDate in day.month.year hour:minute form, plus a Strings text when
        ''' BlockedWithNoMoney is set. When PaysLimit is above 0, it adds a parenthesized count of
        ''' CurPays against that limit.
        ''' </summary>
        Friend Function GetEnabledServicesWithPay() As String
            Try
                Dim sb As New System.Text.StringBuilder
                For x As Integer = 0 To CurServices.Count - 1
                    Dim CurrService As CurServiceInfo = CurServices(x)
                    Dim SvcInfo As CustomServiceInfo = FindServiceIndexFromGUID(CurrService.DstGUID)
                    If Not IsNothing(SvcInfo) Then
                        Dim PaysText As String = ""
                        If SvcInfo.PaysLimit > 0 Then PaysText = " (" & CurrService.CurPays & " " & Strings(539) & " " & SvcInfo.PaysLimit & ")"
                        sb.Append(SvcInfo.Name & " - " & CurServices(x).LastFeeDate.ToString("dd.MM.yyyy HH:mm") &
                                  If(CurServices(x).BlockedWithNoMoney, " " & Strings(1597), "") & PaysText & ", ")
                    End If
                Next
                Return sb.ToString.TrimEnd().TrimEnd(",")
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

        Friend _RemovedDate As Date = Date.MaxValue
        Friend Property RemovedDate As Date
            Get
                Return _RemovedDate
            End Get
            Set(value As Date)
                Try
                    _RemovedDate = value
                Catch
                End Try
            End Set
        End Property
        Friend PaymentsInMonthses As Boolean()
        ''' <summary>
        ''' Credit limit by PersonalCreditAlgoritm: 1 takes PersonalCredit percent of the tariff
        ''' credit, and 2 uses PersonalCredit itself. 0 or any other value uses the tariff credit,
        ''' replaced by the money account's credit rounded to two places when that account exists
        ''' and its size is at least 0.01. Errors are logged and return the value reached so far.
        ''' </summary>
        Friend ReadOnly Property MyCredit As Decimal
            Get
                Dim Res As Decimal = 0
                Dim needTariffCredit As Boolean = False
                Try
                    Select Case PersonalCreditAlgoritm
                        Case 0
                            Res = Tarif.Credit
                            needTariffCredit = True
                        Case 1
                            Res = Tarif.Credit * (PersonalCredit / 100)
                        Case 2
                            Res = PersonalCredit
                        Case Else
                            Res = Tarif.Credit
                            needTariffCredit = True
                    End Select
                    If needTariffCredit Then
                        If Not IsNothing(Parent.Billing.MoneyAccountObj) Then
                            If Math.Abs(Parent.Billing.MoneyAccountObj.Credit) >= 0.01 Then
                                Res = CDec(Math.Round(Parent.Billing.MoneyAccountObj.Credit, 2))
                            End If
                        End If
                    End If
                    ' MyParams.BlockMoneySize then bounds the result. At zero or below, the result
                    ' is raised to at least its negation: with -100, a credit of 50 becomes 100.
                    ' When it is positive, a smaller negative credit is lowered to it: with 300,
                    ' -100 becomes -300, while -500 and 0 stay.
                    If MyParams.BlockMoneySize <= 0 Then
                        If Res < -MyParams.BlockMoneySize Then Res = -MyParams.BlockMoneySize
                    Else
                        If Res > -MyParams.BlockMoneySize And
                            Res < 0 And MyParams.BlockMoneySize > 0 Then Res = -MyParams.BlockMoneySize
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return Res
            End Get
        End Property
        ''' <summary>
        ''' Same calculation as MyCredit without the BlockMoneySize bound.
        ''' </summary>
        Friend ReadOnly Property MyCredit2 As Decimal
            Get
                Dim Res As Decimal = 0
                Dim needTariffCredit As Boolean = False
                Try
                    Select Case PersonalCreditAlgoritm
                        Case 0
                            Res = Tarif.Credit
                            needTariffCredit = True
                        Case 1
                            Res = Tarif.Credit * (PersonalCredit / 100)
                        Case 2
                            Res = PersonalCredit
                        Case Else
                            Res = Tarif.Credit
                            needTariffCredit = True
                    End Select
                    If needTariffCredit Then
                        If Not IsNothing(Parent.Billing.MoneyAccountObj) Then
                            If Math.Abs(Parent.Billing.MoneyAccountObj.Credit) >= 0.01 Then
                                Res = CDec(Math.Round(Parent.Billing.MoneyAccountObj.Credit, 2))
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return Res
            End Get
        End Property

        ''' <summary>
        ''' True when the user's tariff is the block tariff of any connection LinkedToTik2 accepts.
        ''' It is declared without a type, so it returns Object.
        ''' </summary>
        Friend ReadOnly Property OnBlockerTarif
            Get
                For x As Integer = 0 To MyParams.ConnectParams.Count - 1
                    If LinkedToTik2(x) Then
                        If Tarif.GUID = MyParams.ConnectParams(x).BlockTarifGUID Then
                            Return True
                        End If
                    End If
                Next
                Return False
            End Get
        End Property

        Friend PrevMyCredit As Decimal = CDec(-999999)
        Friend UserMikrotikTraffic As New List(Of TrafficAndTiks)
        ''' <summary>
        ''' Updates the Rx/Tx pair for the given TikGUID in place, or appends an entry the first
        ''' time that GUID appears, keeping one entry per GUID.
        ''' </summary>
        Friend Sub SetUserMikrotikTraffic(Rx As Double, Tx As Double, TikGUID As Long)
            For x As Integer = 0 To UserMikrotikTraffic.Count - 1
                If UserMikrotikTraffic(x).TikGUID = TikGUID Then
                    UserMikrotikTraffic(x).Rx = Rx
                    UserMikrotikTraffic(x).Tx = Tx
                    Exit Sub
                End If
            Next
            UserMikrotikTraffic.Add(New TrafficAndTiks(Rx, Tx, TikGUID))
        End Sub
        ''' <summary>
        ''' Returns the stored pair for the GUID, or a new SpeedData with its defaults when there is
        ''' none.
        ''' </summary>
        Friend Function GetUserMikrotikTraffic(TikGUID As Long) As SpeedData
            Dim Res As New SpeedData
            For x As Integer = 0 To UserMikrotikTraffic.Count - 1
                If UserMikrotikTraffic(x).TikGUID = TikGUID Then
                    Res.Rx = UserMikrotikTraffic(x).Rx
                    Res.Tx = UserMikrotikTraffic(x).Tx
                    Return Res
                End If
            Next
            Return Res
        End Function

        ''' <summary>
        ''' A named group's profile wins over the tariff's when it yields a value. StatusON picks
        ''' PPPprofile; otherwise PPPprofile2 is used, falling back to PPPprofile when it is empty.
        ''' With nothing configured the result is "default".
        ''' </summary>
        Friend ReadOnly Property PPPprofile As String
            Get
                Dim resultPPPprofile As String = ""
                If Group.Name.Length > 0 Then
                    resultPPPprofile = If(StatusON, Group.PPPprofile, If(Group.PPPprofile2.Length = 0, Group.PPPprofile, Group.PPPprofile2))
                End If
                If resultPPPprofile.Length = 0 And Tarif.Name.Length > 0 Then
                    resultPPPprofile = If(StatusON, Tarif.PPPprofile, If(Tarif.PPPprofile2.Length = 0, Tarif.PPPprofile, Tarif.PPPprofile2))
                End If
                If resultPPPprofile.Length = 0 Then resultPPPprofile = "default"
                Return resultPPPprofile
            End Get
        End Property
        ''' <summary>
        ''' Same choice as PPPprofile, but returns "" instead of "default" when nothing is
        ''' configured.
        ''' </summary>
        Friend ReadOnly Property ClearPPPprofile As String
            Get
                Dim resultPPPprofile As String = ""
                If Group.Name.Length > 0 Then
                    resultPPPprofile = If(StatusON, Group.PPPprofile, If(Group.PPPprofile2.Length = 0, Group.PPPprofile, Group.PPPprofile2))
                End If
                If resultPPPprofile.Length = 0 And Tarif.Name.Length > 0 Then
                    resultPPPprofile = If(StatusON, Tarif.PPPprofile, If(Tarif.PPPprofile2.Length = 0, Tarif.PPPprofile, Tarif.PPPprofile2))
                End If
                Return resultPPPprofile
            End Get
        End Property
        ''' <summary>
        ''' A named group decides even when its flag is False; the tariff decides only when there is
        ''' no group.
        ''' </summary>
        Friend ReadOnly Property InputTrafWithOutput As Boolean
            Get
                If Group.Name.Length > 0 Then
                    Return Group.InputTrafWithOutput
                End If
                If Tarif.Name.Length > 0 Then
                    Return Tarif.InputTrafWithOutput
                End If
                Return False
            End Get
        End Property
        Friend DelayedFeeLen As Integer = 0
        Friend _TurboLen As Integer = 0
        Friend Property TurboLen As Integer
            Get
                Return _TurboLen
            End Get
            Set(value As Integer)
                _TurboLen = value
            End Set
        End Property
        Friend DelayedFeeGUID As Long = 0
        Private DelayedFeeObj As DelayedFeeInfo = Nothing
        ''' <summary>
        ''' The cache is refreshed when it is empty or its GUID no longer matches DelayedFeeGUID, so
        ''' changing the GUID is enough to switch. A failed lookup returns MyParams.NullDelayedPay.
        ''' The setter stores only value.GUID, so value must not be Nothing.
        ''' </summary>
        Friend Property DelayedFee As DelayedFeeInfo
            Get
                If IsNothing(DelayedFeeObj) OrElse
                   Not DelayedFeeObj.GUID = DelayedFeeGUID Then DelayedFeeObj = FindDelayedPayFromGUID(DelayedFeeGUID)
                Return If(Not IsNothing(DelayedFeeObj), DelayedFeeObj, MyParams.NullDelayedPay)
            End Get
            Set(value As DelayedFeeInfo)
                DelayedFeeGUID = value.GUID
            End Set
        End Property
        Friend DelayedTurboPay As Single = 0
        Friend TurboGUID As Long = 0
        Private TurboObj As TurboInfo = Nothing
        ''' <summary>
        ''' Same caching as DelayedFee, keyed by TurboGUID, with MyParams.NullTurbo as the fallback.
        ''' </summary>
        Friend Property Turbo As TurboInfo
            Get
                If IsNothing(TurboObj) OrElse
                   Not TurboObj.GUID = TurboGUID Then TurboObj = FindTurboFromGUID(TurboGUID)
                Return If(Not IsNothing(TurboObj), TurboObj, MyParams.NullTurbo)
            End Get
            Set(value As TurboInfo)
                TurboGUID = value.GUID
            End Set
        End Property
        Friend OfertaAcceptedDate As Date = Date.MinValue
        Friend OfertaAccepted As Boolean = False
        Friend PrevTraffic2 As Decimal
        Friend PrevTrafficOut2 As Decimal
        Friend PayedAfterDelayedFee As Single = 0
        Friend PrevConnectionEstablishedAt As Date = Date.MinValue
        Friend ConnectionEstablishedAt As Date = Date.MinValue
        Friend NoReturnMoneyWithCancelDelayedFee As Boolean = False
        Friend DelauedFeeAdminsReset As Boolean = False
        Friend LastProcessSubscriptionFee As Date = Date.MinValue

        Friend DelayedFeeClosedAt As Integer = 99999
        Private Money_ As Decimal = 0
        Friend Property Money As Decimal
            Get
                Return Money_
            End Get
            Set(value As Decimal)
                Money_ = value
            End Set
        End Property

        Friend _Group As GroupInfo = NullGroup
        ''' <summary>
        ''' A Nothing value makes the UsersCount read throw; the error is logged and the group stays
        ''' as it was.
        ''' </summary>
        Friend Property Group As GroupInfo
            Get
                Return _Group
            End Get
            Set(value As GroupInfo)
                Try
                    If _Group.UsersCount > value.UsersCount Then
                        Dim tmpStr As String = ""
                    End If
                    _Group = value
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End Set
        End Property
        Friend _PrevTarifGUID As Long = 0
        Friend PrevTarif As TarifInfo = NullTarif

        Friend PWA_User As Boolean = False
        Friend SendToTelegram As Boolean = False
        Friend SendToMax As Boolean = False
        Friend AdminsTarifChanged As Boolean
        Friend PayWithAdminsChangeTarif As Boolean
        Friend PayWithAdminsChangeTarif2 As Boolean = True
        Friend NoChangeMonthPay As Boolean
        Friend NoSendSMSAfterChangeBallance As Boolean = False
        Friend BlockedAfterPay As Boolean = False
        Friend BlockedAfterPay2 As Boolean = False
        Friend ThisIsStartDelayedFee As Boolean = False
        Friend LastFeeDateChanged As Boolean = False
        Friend LastFeeProcessed As Date
        Friend AddCashSMSVal As Single = 0
        Friend PayAfterPromisedPayment As Single = 0
        Friend NoChangeMoneyAction As Boolean = False
        Friend MoneyPrevSMSsend As Decimal
        Friend SpentMoney As Decimal
        Friend SpentMoneyByTrafficAtDay As Decimal
        Friend ChangeStateNoCreateAction As Boolean = True
        Private _StatusON As Boolean = False
        Friend StatusON2 As Boolean
        Private ReservingObj As ReservingInfo = Nothing
        Friend ReservingParentGUID As Long = 0
        Friend NextReservationGUID As Long = 0
        Friend MTstatusON As Integer = 1

        ''' <summary>
        ''' MTstatusON holds 1 for True and 0 for False, because CInt(True) is -1 and Math.Abs turns
        ''' it into 1.
        ''' </summary>
        Friend Property StatusON As Boolean
            Get
                Return _StatusON
            End Get
            Set(value As Boolean)
                MTstatusON = Math.Abs(CInt(value))
                _StatusON = value
            End Set
        End Property

        ''' <summary>
        ''' Same caching as DelayedFee, keyed by ReservingParentGUID, with MyParams.NullReservation
        ''' as the fallback.
        ''' </summary>
        Friend Property Reserving As ReservingInfo
            Get
                If IsNothing(ReservingObj) OrElse
                   Not ReservingObj.GUID = ReservingParentGUID Then ReservingObj = FindReservationFromGUID(ReservingParentGUID)
                Return If(Not IsNothing(ReservingObj), ReservingObj, MyParams.NullReservation)
            End Get
            Set(value As ReservingInfo)
                ReservingParentGUID = value.GUID
            End Set
        End Property

        ''' <summary>
        ''' An unknown GUID sets NullTarif and stores NullTarif's GUID, so the stored value can
        ''' differ from the one assigned. An unchanged value skips the lookup.
        ''' </summary>
        Friend Property PrevTarifGUID As Long
            Get
                Return _PrevTarifGUID
            End Get
            Set(value As Long)
                If value <> _PrevTarifGUID Then
                    Dim ptarif As TarifInfo = FindTarifIndexFromGUID(value)
                    If Not IsNothing(ptarif) Then
                        PrevTarif = ptarif
                        _PrevTarifGUID = ptarif.GUID
                    Else
                        PrevTarif = NullTarif
                        _PrevTarifGUID = NullTarif.GUID
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Decides whether the user belongs on connection TikInd of MyParams.ConnectParams,
        ''' checking in order. An archived tariff gives False unless LookForArchive. A current
        ''' service linked to the connection gives True. A named group whose first linked entry
        ''' exceeds 10000 decides by its list. Otherwise the tariff, or the previous tariff when
        ''' archived, must be in LinkedTarifs, or that list must hold 12211221122112. No tariff
        ''' name, a negative index, or no named previous tariff give True; exceptions give False.
        ''' </summary>
        Friend Function LinkedToTik2(TikInd As Integer, Optional LookForArchive As Boolean = False) As Boolean
            Try
                If Not LookForArchive Then If Tarif.Archive Then Return False
                For x As Integer = CurServices.Count - 1 To 0 Step -1
                    Dim CurrService As CurServiceInfo = CurServices(x)
                    Dim ServiceInfo As CustomServiceInfo = FindServiceIndexFromGUID(CurrService.DstGUID)
                    If Not IsNothing(ServiceInfo) Then
                        If ServiceInfo.LinkedToTiks.Count > 0 Then
                            ' The connection is indexed here before the range check further down,
                            ' so an out-of-range index throws inside the Try and yields False.
                            Dim CurTik As Connection = MyParams.ConnectParams(TikInd)
                            If ServiceInfo.LinkedToTiks.IndexOf(CurTik.GUID) > -1 Then
                                Return True
                            End If
                        End If
                    End If
                Next
                If Group.Name.Length > 0 Then
                    If Group.LinkedTiks.Count > 0 Then
                        If Group.LinkedTiks(0) > 10000 Then
                            Return Group.LinkedTiks.IndexOf(MyParams.ConnectParams(TikInd).GUID) > -1
                        End If
                    End If
                End If
                If Tarif.Name.Length > 0 Then
                    If TikInd > -1 Then
                        If MyParams.ConnectParams.Count <= TikInd Then Return False
                        If Not Tarif.Archive Then
                            Return MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(Tarif.GUID) > -1 Or
                               MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(12211221122112) > -1
                        Else
                            If PrevTarif.Name.Length > 0 Then
                                Return MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(PrevTarif.GUID) > -1 Or
                                    MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(12211221122112) > -1
                            Else
                                Return True
                            End If
                        End If
                    Else
                        Return True
                    End If
                End If

                Return True
            Catch exxx As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same decision for a Connection object, in a different order. With no group-linked
        ''' connections, the tariff (PrevTarifGUID when archived) decides; otherwise the group's
        ''' list does. A current service linked to the connection can still turn an unlinked result
        ''' True. A user with NullTarif and NullGroup who passes the archive check is linked.
        ''' </summary>
        Friend Function LinkedToTik3(Connection As Connection, Optional LookForArchive As Boolean = False) As Boolean
            Try
                If Not LookForArchive Then If Tarif.Archive Then Return False
                Dim Linked As Boolean = False
                If Group.LinkedTiks.Count = 0 Then
                    If Not Tarif.Archive Then
                        Linked = Connection.LinkedTarifs.IndexOf(Tarif.GUID) > -1 Or
                            Connection.LinkedTarifs.IndexOf(12211221122112) > -1
                    Else
                        Linked = Connection.LinkedTarifs.IndexOf(PrevTarifGUID) > -1 Or
                            Connection.LinkedTarifs.IndexOf(12211221122112) > -1
                    End If
                Else
                    Linked = Group.LinkedTiks.IndexOf(Connection.GUID) > -1
                End If
                If Not Linked Then
                    For x As Integer = CurServices.Count - 1 To 0 Step -1
                        Dim CurrService As CurServiceInfo = CurServices(x)
                        Dim ServiceInfo As CustomServiceInfo = CurrService.DstService
                        If Not IsNothing(ServiceInfo) Then
                            If ServiceInfo.LinkedToTiks.IndexOf(Connection.GUID) > -1 Then Return True
                        End If
                    Next
                End If
                If Tarif.GUID = NullTarif.GUID And Group.GUID = NullGroup.GUID Then
                    Return True
                End If
                Return Linked
            Catch exxx As Exception
                Return False
            End Try
        End Function

        Friend TopRx, TopTx As Long
        Friend BurstProz As Integer
        Friend BurstTime As Integer
        Friend SetBurstProz As Integer
        Friend SetBurstTime As Integer
        Friend PrevBurstProz As Integer = 0
        Private PrevBurstTime_ As Integer = 0
        Friend Property PrevBurstTime As Integer
            Get
                Return PrevBurstTime_
            End Get
            Set(value As Integer)
                PrevBurstTime_ = value
            End Set
        End Property
        Friend SetRx As Long
        Friend SetTx As Long
        Friend ProcessSetRx As Long
        Friend ProcessSetTx As Long
        Friend PrevSetRx As Long = -1
        Friend PrevSetTx As Long = -1

        ''' <summary>
        ''' Created with empty arrays, so the per-hour tables start without elements.
        ''' </summary>
        Friend TimeBilling As New TimeBillingInfo(New Single(,) {}, New Single(,) {}, New Single(,) {}, New String() {}, New Boolean(,) {})
        Friend CurServices As New List(Of CurServiceInfo)
        Friend Priority As Integer
        Friend PrevPriority As Integer
        Friend MinusOnPrevPay As Boolean
        Friend MinusOnTarifGUID As Long = 0
        Friend PayDateChangedAfterMinus As Boolean = False
        Friend ArchivedDate As Date = Date.MinValue
        Friend ReservationStart As Date = Date.MaxValue
        Friend ReservationNextState As Integer = -1
        Friend ReservationChangeTime As Date = Date.MaxValue

        Friend PrevDelayedFeeCost As Single = -1
        Friend DelayedFeeBlockReason As DelayedFeeBlockReasonInfo = DelayedFeeBlockReasonInfo.Allowed

        Friend DenyWEBaccess As Boolean = False
        Friend WAN_Interface As String = ""

        Friend ReadOnly Property OutInterface As String
            Get
                If Tarif.Name.Length > 0 Then
                    Return Tarif.OutInterface
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' The group's prefix is used only when the group is named and has one; otherwise the named
        ''' tariff's prefix, otherwise "". Contract prepends this on every read.
        ''' </summary>
        Friend ReadOnly Property MyContractPreffix As String
            Get
                If Group.Name.Length > 0 And Group.ContractPreffix.Length > 0 Then
                    Return Group.ContractPreffix
                Else
                    If Tarif.Name.Length > 0 Then
                        Return Tarif.ContractPreffix
                    Else
                        Return ""
                    End If
                End If
            End Get
        End Property

        Private _Tarif As TarifInfo = NullTarif
        ''' <summary>
        ''' The getter never returns Nothing. The setter assigns only when both the current and the
        ''' new value are not Nothing, so assigning Nothing leaves the tariff unchanged.
        ''' </summary>
        Friend Property Tarif As TarifInfo
            Get
                Return If(IsNothing(_Tarif), NullTarif, _Tarif)
            End Get
            Set(value As TarifInfo)
                Try
                    If Not IsNothing(_Tarif) And Not IsNothing(value) Then
                        Dim NeedChangeBallance As Boolean = True
                        If Not IsNothing(Parent.Billing) Then
                            NeedChangeBallance = (Parent.Billing.RemovedDate = Date.MaxValue)
                        End If
                        _Tarif = If(IsNothing(value), NullTarif, value)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' An unknown group name sets NullGroup.
        ''' </summary>
        Friend Sub SetGroup(GroupName As String)
            Try
                Dim FoundGroup As GroupInfo = FindGroupIndex(GroupName)
                If Not IsNothing(FoundGroup) Then
                    Group = FoundGroup
                Else
                    Group = NullGroup
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Sets the found tariff and returns True, or sets NullTarif and returns False. An
        ''' exception is logged and also returns False.
        ''' </summary>
        Friend Function SetTarif(TarifName As String) As Boolean
            Try
                Dim FoundTarif As TarifInfo = FindTarifIndex(TarifName, True, Nothing)
                If Not IsNothing(FoundTarif) Then
                    Tarif = FoundTarif
                    Return True
                End If
                Tarif = NullTarif
                Return False
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return False
        End Function

        Friend _PrevGroupGUID As Long = -1
        Friend MovedOnBlockTarif As Boolean = False
        Friend NoPayWithSetTarif As Boolean = False
        Friend PersonalCredit As Decimal = 0
        Friend PersonalCreditAlgoritm As Integer = 0
        Friend PersonalCreditPlaneDisable As Boolean
        Friend PersonalCreditDisableTime As Date
        Friend PersonalCreditDisableAtTariffChanged As Boolean = False

        Friend PaymentMinutes As Integer = 0
        Private _UseTimeBilling As Boolean
        Friend Property UseTimeBilling As Boolean
            Get
                Return _UseTimeBilling
            End Get
            Set(value As Boolean)
                _UseTimeBilling = value
            End Set
        End Property

        Friend _FeeDate As Date = Date.MinValue
        ''' <summary>
        ''' The getter drops the time of day.
        ''' </summary>
        Friend Property FeeDate As Date
            Get
                Return _FeeDate.Date
            End Get
            Set(value As Date)
                _FeeDate = value
            End Set
        End Property
        Private _FeeTime As Date = Date.MinValue
        ''' <summary>
        ''' A stored time still ahead of Now is read one day earlier, so at 10:00 a fee time of
        ''' 23:00 today reads as 23:00 yesterday.
        ''' </summary>
        Friend Property FeeTime As Date
            Get
                Return If((Now - _FeeTime).TotalSeconds < 0, _FeeTime.AddDays(-1), _FeeTime)
            End Get
            Set(value As Date)
                _FeeTime = value
            End Set
        End Property
        ''' <summary>
        ''' Seconds chosen by the tariff's fee time mode. The global MyParams value is used by
        ''' default or for unknown modes, PaymentMinutes converted to seconds when fees follow the
        ''' previous payment, and the tariff's own value when a time is selected.
        ''' </summary>
        Friend ReadOnly Property FeeDivSecs As Integer
            Get
                Select Case Tarif.TarifFeeTime
                    Case TarifInfo.TarifFeeTimeType.ModeDefault
                        Return MyParams.FeeDivSecs
                    Case TarifInfo.TarifFeeTimeType.AsPrevPayment
                        Return PaymentMinutes * 60
                    Case TarifInfo.TarifFeeTimeType.SelectTime
                        Return Tarif.FeeDivSecs
                    Case Else
                        Return MyParams.FeeDivSecs
                End Select
            End Get
        End Property
        ''' <summary>
        ''' In the previous-payment mode this is the rest of the day: PaymentMinutes 600 gives
        ''' FeeDivSecs 36000 and FeeDivSecs2 50400, which sum to 86400.
        ''' </summary>
        Friend ReadOnly Property FeeDivSecs2 As Integer
            Get
                Select Case Tarif.TarifFeeTime
                    Case TarifInfo.TarifFeeTimeType.ModeDefault
                        Return MyParams.FeeDivSecs2
                    Case TarifInfo.TarifFeeTimeType.AsPrevPayment
                        Return 86400 - PaymentMinutes * 60
                    Case TarifInfo.TarifFeeTimeType.SelectTime
                        Return Tarif.FeeDivSecs2
                    Case Else
                        Return MyParams.FeeDivSecs2
                End Select
            End Get
        End Property

        Friend UserWEBlanguage As UserWEBlanguageInfo = UserWEBlanguageInfo.RUS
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
        Friend Property TIUser As Boolean = False

        Friend NeedToReSetLimits As Boolean = False
        Friend TurboStartIn As Date = Date.MinValue
        Friend PrevTurboState As Boolean = True
        Friend TIStatusON As Boolean
        Friend CanStopReservingAt As Date = Date.MinValue
        Friend _DelayedPayStartIn As Date = Date.MinValue
        Friend Property DelayedPayStartIn As Date
            Get
                Return _DelayedPayStartIn
            End Get
            Set(value As Date)
                _DelayedPayStartIn = value
            End Set
        End Property
        Friend DelayedPayPrevStart As Date = Date.MinValue
        Friend RealDelayedPayPrevStart As Date = Date.MinValue
        Friend DelayedPayPrevSize As Decimal = 0
        Friend DelayedPayPrevSize2 As Decimal = 0
        Friend DelayedPayPrevSizeDays As Integer = 0
        Friend PayMoneysAfterDelayedFee As Decimal = 0
        Friend PayDaysAfterDelayedFee As Single = 0

        Friend FriendlyAccessLastStarted As Date = Date.MinValue
        Friend FriendlyAccessStartLog As New List(Of Date)
        Friend Property IsFriendlyAccess As Boolean = False
        Friend FriendlyAccessEndTime As Date = Date.MinValue

        Friend Property IsTurbo As Boolean = False
        Friend IsReserving As Boolean
        Friend IsPromisedPay As Boolean
        Friend LanFromBallance As New LansAndTiksList

        Friend CurrTarifActivated As Date = Date.MinValue
        Private _NextTarif As Long = 0
        Friend Property NextTarif As Long
            Get
                Return _NextTarif
            End Get
            Set(value As Long)
                _NextTarif = value
            End Set
        End Property
        Friend NextTarifChangeDate As Date = Date.MaxValue
        Friend NextTariffAtPayTime As Boolean = False

        Friend LastCashAdd As Date = Date.MinValue
        Friend LastPayInCurMonth As Date = Date.MinValue
        Friend DaysInLastMonthWithNegativeBallance As Integer = 0
        Friend CurrMonthOnNegativeBallance As Date = Date.MinValue
        Friend DaysInLastMonthWithReservation As Integer = 0
        Friend CurrMonthOnReservation As Date = Date.MinValue
        Friend PaysInCurMonth As Decimal = 0
        Friend PaysInPrevMonth As Decimal = 0
        Private FixedMAC_ As Boolean = False
        ''' <summary>
        ''' Reads True whenever the tariff forces static MACs or TIUser is set, whatever was
        ''' assigned; otherwise it returns the assigned value.
        ''' </summary>
        Friend Property FixedMAC As Boolean
            Get
                Dim TmpRes As Boolean = FixedMAC_
                If Tarif.Name.Length > 0 Then
                    If Tarif.MakeStaticMACOnly Then
                        Return True
                    End If
                End If
                If TIUser Then Return True
                Return TmpRes
            End Get
            Set(value As Boolean)
                FixedMAC_ = value
            End Set
        End Property
        Friend DropStaticMAC As Boolean = False
        Friend DropDynamicMAC As Boolean = False
        Friend DropDynamicARP As Boolean = False
        Friend DropStaticARP As Boolean = False

        Friend LastSMSSendAction As Date = Date.MinValue
        Friend LastSMSWillBeSended As Date = Date.MinValue
        Friend NoSendSMMore As Boolean = False
        Friend AutoPromisePay As Boolean = False
        Friend CreationDate As Date = Date.MinValue
        Friend Parent As User
        Friend NoAddUsrToTarifArray As Boolean

        ''' <summary>
        ''' Parent is set first. Group and Tarif are then assigned through their setters, which
        ''' depend on the fields starting as NullGroup and NullTarif rather than Nothing.
        ''' </summary>
        Public Sub New(FeeDate_ As Date, PrevConnectionEstablishedAt_ As Date, ConnectionEstablishedAt_ As Date,
                       Money_ As Decimal, StatusON_ As Boolean, TopRx_ As Long, TopTx_ As Long, Priority_ As Integer,
                       UseTimeBilling_ As Boolean, BurstProz_ As Integer, BurstTime_ As Integer, LastCashAdd_ As Date,
                       CreationDate_ As Date, Parent_ As User)
            Parent = Parent_
            Group = NullGroup
            PrevConnectionEstablishedAt = PrevConnectionEstablishedAt_
            ConnectionEstablishedAt = ConnectionEstablishedAt_
            NoChangeMonthPay = True
            NoChangeMoneyAction = True
            Money = Money_
            NoChangeMonthPay = False
            StatusON = StatusON_
            TopRx = TopRx_
            TopTx = TopTx_
            Priority = Priority_
            Tarif = NullTarif
            UseTimeBilling = UseTimeBilling_
            BurstProz = BurstProz_
            BurstTime = BurstTime_
            FeeDate = FeeDate_
            LastCashAdd = LastCashAdd_
            CreationDate = CreationDate_
        End Sub

        ''' <summary>
        ''' Memberwise, so lists, arrays and the cached lookup objects are shared until User.Clone
        ''' replaces the lists.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' Holds login credentials, IP/MAC entries, service dates and the dial-in mode. The setters
    ''' keep LoginUP, the hashes and the parsed dates in step with their text values.
    ''' </summary>
    Friend Class AutorizeSettings
        Implements ICloneable

        Friend Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
        Friend Accs As Integer = -1 ' max index of users accs
        ''' <summary>
        ''' Scans IP_MAC for the highest Acc_index, stores it in Accs and returns one more. Indices
        ''' 0 and 2 give 3, and an empty list gives 1 because the scan starts from 0.
        ''' </summary>
        Friend ReadOnly Property AccsMAX As Integer 'count of accs
            Get
                Dim CurMax As Integer = 0
                For x As Integer = 0 To IP_MAC.Count - 1
                    If IP_MAC(x).Acc_index > CurMax Then CurMax = IP_MAC(x).Acc_index
                Next
                Accs = CurMax
                Return Accs + 1
            End Get
        End Property
        Friend _Client As String = ""
        Friend Property Client As String
            Get
                Return _Client
            End Get
            Set(value As String)
                _Client = value
                ClientUP = _Client.ToUpper()
            End Set
        End Property
        Friend ClientUP As String = ""
        Friend _ShortGUID As Long = -1
        Friend Property ShortGUID As Long
            Get
                Return _ShortGUID
            End Get
            Set(value As Long)
                _ShortGUID = value
            End Set
        End Property
        Private _ShortGUID2 As Integer = 0
        ''' <summary>
        ''' Values outside 10000 to 9999999 are ignored and the old value stays, unlike
        ''' ScheduledPayingInfo.GUID, which draws a random one.
        ''' </summary>
        Public Property ShortGUID2 As Integer
            Get
                Return _ShortGUID2
            End Get
            Set(value As Integer)
                If value < 10000 Or value > 9999999 Then
                Else
                    _ShortGUID2 = value
                End If
            End Set
        End Property

        Friend LoginHash As String
        Friend PassHash As String
        Friend _Login As String = ""
        Friend LoginUP As String = ""
        ''' <summary>
        ''' Each assignment refreshes LoginHash through GenerateMD5 and the upper-case LoginUP.
        ''' </summary>
        Friend Property Login As String
            Get
                Return _Login
            End Get
            Set(value As String)
                _Login = value
                LoginHash = GenerateMD5(value)
                LoginUP = value.ToUpper()
            End Set
        End Property
        Private _Pass As String = ""
        ''' <summary>
        ''' Each assignment refreshes PassHash through GenerateMD5.
        ''' </summary>
        Friend Property Pass As String
            Get
                Return _Pass
            End Get
            Set(value As String)
                _Pass = value
                PassHash = GenerateMD5(value)
            End Set
        End Property
        Friend IP_MAC As New List(Of IP_MAC_Info)
        ''' <summary>
        ''' Normalizes the text and stores it in entry N when that entry exists. Text without colons
        ''' gets one after every two characters, up to position 14, so "AABBCCDDEEFF" becomes
        ''' "aa:bb:cc:dd:ee:ff". The outer loop repeats, but once the text has a colon only the
        ''' lower-casing repeats. An empty string stores "".
        ''' </summary>
        Friend Sub SetMac(MAC As String, N As Integer)
            Try
                For x As Integer = 0 To MAC.Length - 1
                    If Not MAC.Contains(":") Then
                        Dim yy As Integer = 2
                        While yy < 15 And yy < MAC.Length
                            MAC = MAC.Insert(yy, ":")
                            yy += 3
                        End While
                    End If
                    MAC = MAC.ToLower()
                Next

                If IP_MAC.Count > N Then IP_MAC.Item(N).MAC = MAC
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only the argument is lower-cased, so it matches only entries whose MAC is already stored
        ''' in lower case, as SetMac stores it.
        ''' </summary>
        Friend Function GetMACid_old(MAC As String) As Integer
            MAC = MAC.ToLower()
            For x As Integer = 0 To IP_MAC.Count - 1
                If MAC = IP_MAC(x).MAC Then Return x
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Index of the first entry whose MAC_INT equals the value, or -1.
        ''' </summary>
        Friend Function GetMACid2(MAC As Long) As Integer
            For x As Integer = 0 To IP_MAC.Count - 1
                If MAC = IP_MAC(x).MAC_INT Then Return x
            Next
            Return -1
        End Function
        Friend _StartDate As Date = Date.MinValue
        Friend ReadOnly Property StartDate As Date
            Get
                Return _StartDate
            End Get
        End Property
        Friend _Date1 As String = ""
        ''' <summary>
        ''' Once MyParams is initialized, changing the text clears Billing's StartMeAt1St flag and
        ''' date. The text is parsed into StartDate, which becomes Date.MinValue when parsing fails.
        ''' </summary>
        Friend Property Date1 As String
            Get
                Return _Date1
            End Get
            Set(value As String)
                If Not IsNothing(MyParams) Then
                    If MyParams.Initialized Then
                        If Not _Date1 = value Then
                            Parent.Billing.StartMeAt1St = False
                            Parent.Billing.StartMeAt1StDate = Date.MinValue
                        End If
                    End If
                End If
                _Date1 = value
                If Not Date.TryParse(value, _StartDate) Then
                    _StartDate = Date.MinValue
                End If
            End Set
        End Property
        Friend _StopDate As Date = Date.MaxValue
        Friend ReadOnly Property StopDate As Date
            Get
                Return _StopDate
            End Get
        End Property
        Friend _Date2 As String = ""
        ''' <summary>
        ''' Unparsable or empty text makes StopDate Date.MaxValue, meaning no stop date.
        ''' </summary>
        Friend Property Date2 As String
            Get
                Return _Date2
            End Get
            Set(value As String)
                _Date2 = value
                If Not Date.TryParse(value, _StopDate) Then
                    _StopDate = Date.MaxValue
                End If
            End Set
        End Property
        Friend _Enabled As Boolean
        Friend Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
            End Set
        End Property
        Friend PrevIP As String = ""
        Private _HotSpot As Boolean = False
        ''' <summary>
        ''' Turning HotSpot on switches dial-in off and clears its name; turning it off does not
        ''' switch dial-in back on.
        ''' </summary>
        Friend Property HotSpot As Boolean
            Get
                Return _HotSpot
            End Get
            Set(value As Boolean)
                If value Then
                    _DialIn = False
                    _DialInName = ""
                End If
                _HotSpot = value
            End Set
        End Property
        Private _DialIn As Boolean = True
        ''' <summary>
        ''' Reading with an empty DialInName forces the flag False, so DialIn = True has no lasting
        ''' effect without a name. Setting it False clears the name.
        ''' </summary>
        Friend Property DialIn As Boolean
            Get
                If _DialInName.Length = 0 Then
                    _DialIn = False
                End If
                Return _DialIn
            End Get
            Set(value As Boolean)
                _DialIn = value
                If Not value Then
                    _DialInName = ""
                End If
            End Set
        End Property

        Private _DialInName As String = "any"
        ''' <summary>
        ''' The name is lower-cased and kept only if PPP_Auth contains it; otherwise both the name
        ''' and the flag are cleared. A Nothing value throws in ToLower, which is logged and changes
        ''' nothing.
        ''' </summary>
        Friend Property DialInName As String
            Get
                Return _DialInName
            End Get
            Set(value As String)
                Try
                    value = value.ToLower()
                    If PPP_Auth.IndexOf(value) > -1 Then
                        _DialInName = value
                    Else
                        _DialInName = ""
                        _DialIn = False
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End Set
        End Property

        Private _InterfaseName As String = ""
        ''' <summary>
        ''' The group's default interface wins, then the tariff's; the stored value is returned only
        ''' when neither is set.
        ''' </summary>
        Friend Property InterfaseName As String
            Get
                If Parent.Billing.Group.Name.Length > 0 Then
                    If Parent.Billing.Group.DefInterface.Length > 0 Then Return Parent.Billing.Group.DefInterface
                End If
                If Parent.Billing.Tarif.Name.Length > 0 Then
                    If Parent.Billing.Tarif.DefInterface.Length > 0 Then Return Parent.Billing.Tarif.DefInterface
                End If
                Return _InterfaseName
            End Get
            Set(value As String)
                _InterfaseName = value
            End Set
        End Property
        Friend Parent As User
        Friend IgnoreARP_IP As Boolean = False
        ''' <summary>
        ''' IP_MAC gets a blank entry when none is passed, because SetMac and the CurRx and CurTx
        ''' setters write entry 0. DialIn is set after DialInName, so it is True only when the name
        ''' survived validation.
        ''' </summary>
        Public Sub New(ClientName As String, Login_ As String, Password As String, IP_MAC_ As List(Of IP_MAC_Info),
                       MAC_ As String, Date1_ As String, Date2_ As String, Enabled_ As Boolean,
                       DialInName_ As String, ShortGUID_ As Long, Parent_ As User)
            Parent = Parent_
            Client = ClientName
            Login = Login_
            Pass = Password
            IP_MAC.AddRange(IP_MAC_)
            If IP_MAC.Count = 0 Then
                IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, Parent))
            End If
            SetMac(MAC_, 0)
            Date1 = Date1_
            Date2 = Date2_
            Enabled = Enabled_
            DialInName = DialInName_
            If DialInName.Length = 0 Then
                DialIn = False
            Else
                DialIn = True
            End If
            ShortGUID = ShortGUID_
            ' A negative ShortGUID is replaced with a random fifteen-digit one, drawn again until
            ' FindUSRindexFromShortGUID finds no user holding it. A non-negative value is kept.
            ' Nothing is generated while NoGenNewGUIDs is set.
            If Not NoGenNewGUIDs Then
                If Not ShortGUID < 0 Then
                    If ShortGUID.ToString.Length > 19 Then
                        ShortGUID = Mid(ShortGUID, 1, 15)
                    End If
                Else
Gen_GUID:
                    ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    If Not IsNothing(FindUSRindexFromShortGUID(ShortGUID)) Then GoTo Gen_GUID
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Holds a user's live connection state: connected flags, current rates, activity times and
    ''' pending messages. Rates and activity are aggregated from Parent.Autorize.IP_MAC, so the
    ''' object needs its Parent.
    ''' </summary>
    Friend Class UserActiveStatus
        Implements ICloneable

        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
        Friend SQL_users_Data As Object
        Friend SQL_user_stat_Data As Object
        Friend SQL_trafofday_Data As Object
        Friend SQL_users_Data2 As Object
        Friend SQL_user_stat_Data2 As Object
        Friend SQL_trafofday_Data2 As Object
        Friend SQL_trafstat_Data As Object

        Friend UserColor As Drawing.Color = Color.Black
        Friend StatusGUID As Long = 0
        Friend HostName As String = ""
        Friend TurboAndPromisePay() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}

        Private _DetailViewEnabled As Boolean = False
        Friend Property DetailViewEnabled As Boolean
            Get
                Return _DetailViewEnabled
            End Get
            Set(value As Boolean)
                _DetailViewEnabled = value
            End Set
        End Property
        Friend Parent As User

        ''' <summary>
        ''' Parent is assigned last, so the Connected, CurRx and CurTx assignments run with Parent
        ''' Nothing, and the rate setters store nothing.
        ''' </summary>
        Public Sub New(Connected_ As Boolean, CurRx_ As Long, CurTx_ As Long, Parent_ As User)
            Connected = Connected_
            CurRx = CurRx_
            CurTx = CurTx_
            Parent = Parent_
        End Sub
        Private Connected_ As Boolean
        ''' <summary>
        ''' On a real change while MyParams is initialized, for tariffs with GroupOnBallance, a
        ''' disconnect clears LanFromBallance and a connect sets NeedReBalance. Any change also sets
        ''' NeedReBalance when an enabled connection the user is linked to uses out-balance. Every
        ''' assignment of False, repeated or not, resets the rates and clears LastActivityTiksGUID.
        ''' </summary>
        Friend Property Connected As Boolean
            Get
                Return Connected_
            End Get
            Set(value As Boolean)
                If Not Connected_ = value Then
                    If MyParams.Initialized Then
                        If Not value Then
                            If Parent.Billing.Tarif.Name.Length > 0 Then
                                If Parent.Billing.Tarif.GroupOnBallance Then Parent.Billing.LanFromBallance.Clear()
                            End If
                        Else
                            If Parent.Billing.Tarif.Name.Length > 0 Then
                                If Parent.Billing.Tarif.GroupOnBallance Then NeedReBalance = True
                            End If
                        End If
                    End If
                    For x As Integer = 0 To MyParams.ConnectParams.Count - 1
                        If MyParams.ConnectParams(x).Enabled Then
                            If Parent.Billing.LinkedToTik2(x) Then
                                If MyParams.ConnectParams(x).UseOutBalance Then
                                    NeedReBalance = True
                                End If
                            End If
                        End If
                    Next
                End If
                If Not value Then
                    ' These go through the CurRx and CurTx setters, which zero only the first
                    ' IP_MAC entry, and the getters still add the other entries. ConnectedAgent,
                    ' by contrast, zeroes every entry.
                    CurRx = 0
                    CurTx = 0
                    LastActivityTiksGUID.Clear()
                End If
                Connected_ = value
            End Set
        End Property
        Friend LastActivityTiksGUID As New List(Of Long)
        Friend PrevConnected As Boolean
        ''' <summary>
        ''' The getter sums CurRx over all IP/MAC entries, but the setter writes only entry 0, so a
        ''' value reads back unchanged only when the other entries are zero.
        ''' </summary>
        Friend Property CurRx As Long
            Get
                Dim Res As Long = 0
                For Each lan In Parent.Autorize.IP_MAC
                    Res += lan.CurRx
                Next
                Return Res
            End Get
            Set(value As Long)
                If Not IsNothing(Parent) Then
                    Parent.Autorize.IP_MAC(0).CurRx = value
                End If
            End Set
        End Property
        Friend Property CurTx As Long
            Get
                Dim Res As Long = 0
                For Each lan In Parent.Autorize.IP_MAC
                    Res += lan.CurTx
                Next
                Return Res
            End Get
            Set(value As Long)
                If Not IsNothing(Parent) Then
                    Parent.Autorize.IP_MAC(0).CurTx = value
                End If
            End Set
        End Property
        Friend LastActiveTime2 As Date
        Friend _LastActiveTime As Date = Date.MinValue
        ''' <summary>
        ''' Returns the later of the stored time and every entry's LastActiveTime and caches that
        ''' maximum. Setting an earlier time therefore has no visible effect while an entry holds a
        ''' later one.
        ''' </summary>
        Friend Property LastActiveTime As Date
            Get
                Dim NewTime As Date = _LastActiveTime
                If Not IsNothing(Parent) Then
                    For x As Integer = 0 To Parent.Autorize.IP_MAC.Count - 1
                        If NewTime < Parent.Autorize.IP_MAC(x).LastActiveTime Then
                            NewTime = Parent.Autorize.IP_MAC(x).LastActiveTime
                            _LastActiveTime = NewTime
                        End If
                    Next
                End If
                Return NewTime
            End Get
            Set(value As Date)
                _LastActiveTime = value
            End Set
        End Property
        Friend LastActiveTraffic As Decimal = 0
        Friend ConnectedAgent_ As Boolean
        ''' <summary>
        ''' Going from True to False zeroes the rates on every IP/MAC entry; any other change only
        ''' stores the flag.
        ''' </summary>
        Friend Property ConnectedAgent As Boolean
            Get
                Return ConnectedAgent_
            End Get
            Set(value As Boolean)
                If Not ConnectedAgent_ = value And Not value Then
                    For x As Integer = 0 To Parent.Autorize.IP_MAC.Count - 1
                        Parent.Autorize.IP_MAC(x).CurRx = 0
                        Parent.Autorize.IP_MAC(x).CurTx = 0
                    Next
                End If
                ConnectedAgent_ = value
            End Set
        End Property

        Friend Property DaysToStop0 As Integer = 0
        Friend Property DaysToStop00 As Date = Date.MinValue
        Friend Property DaysToStop3 As Integer = 0
        Friend Property DaysToStop2 As Date = Date.MinValue
        Friend DaysToPay As Integer = 0
        Friend CurPaySize As Decimal = 0
        Friend CurPaySizeServices As Single = 0

        Friend LastResetTraffic As Boolean = False

        Friend PrevSimpleQueueTrafficRx, PrevSimpleQueueTrafficTx As Decimal
        Friend TrafToDynamicPorts As Long
        Friend TrafToDynamicPortsStart As Date = Date.MinValue
        Friend LastFlowMinuteStart As Date
        Friend SavedFlowStrings As Integer

        Friend WebAutorized As Boolean
        Friend TIClientGUID As String = ""
        Friend LastSpeedChange As Date = Date.MinValue
        Friend MSGtoSend As New List(Of String)
        Friend TmpValue As Object
    End Class

    ''' <summary>
    ''' Monthly traffic cap and step-down settings. Month totals are summed live from the owner's
    ''' IP/MAC entries and read 0 without Parent.
    ''' </summary>
    Friend Class MonthLimits
        Implements ICloneable

        Friend Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
        Friend MaxMonthTraffic As Decimal
        Friend ReadOnly Property CurMonthTraffic As Decimal
            Get
                Dim res As Decimal = 0
                If Not IsNothing(Parent) Then
                    For Each lan In Parent.Autorize.IP_MAC
                        res += lan.CurMonthTraffic
                    Next
                End If
                Return res
            End Get
        End Property
        Friend ReadOnly Property CurMonthTrafficOut As Decimal
            Get
                Dim res As Decimal = 0
                If Not IsNothing(Parent) Then
                    For Each lan In Parent.Autorize.IP_MAC
                        res += lan.CurMonthTrafficOut
                    Next
                End If
                Return res
            End Get
        End Property
        Friend Property CurMonthStart As Date = Date.MinValue
        Friend StepRx As Long
        Friend StepTx As Long
        Friend StepPriority As Single = 0
        Friend MinStepedRx As Long
        Friend MinStepedTx As Long
        Friend MinStepedPriority As Single = 8
        Friend ResetTrafficOn1stDayInMonth As Boolean = False
        Friend BlockOnZero As Boolean = False

        Friend Parent As User

        Public Sub New(MaxMonthTraffic_ As Decimal, Parent_ As User,
                       StepRx_ As Long, StepTx_ As Long, StepPriority_ As Single,
                       MinStepedRx_ As Long, MinStepedTx_ As Long, MinStepedPriority_ As Single, BlockOnZero_ As Boolean,
                       BonusMonthTrafRx_ As Long, BonusMonthTrafTx_ As Long)
            MaxMonthTraffic = MaxMonthTraffic_
            StepRx = StepRx_
            StepTx = StepTx_
            StepPriority = StepPriority_
            MinStepedRx = MinStepedRx_
            MinStepedTx = MinStepedTx_
            MinStepedPriority = MinStepedPriority_
            BlockOnZero = BlockOnZero_
            Parent = Parent_
            BonusMonthTrafRx = BonusMonthTrafRx_
            BonusMonthTrafTx = BonusMonthTrafTx_
        End Sub

        Friend MinimumLimitRx, MinimumLimitTx As Boolean
        Friend TrafLimActive As Boolean
        Friend BonusMonthTrafRx, BonusMonthTrafTx As Long

    End Class

    ''' <summary>
    ''' The daily counterpart of MonthLimits, also holding the day's money figures; totals read 0
    ''' without Parent.
    ''' </summary>
    Friend Class DayLimits
        Implements ICloneable

        Friend Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
        Friend ReadOnly Property CurDayTraffic As Decimal
            Get
                Dim res As Decimal = 0
                If Not IsNothing(Parent) Then
                    For Each lan In Parent.Autorize.IP_MAC
                        res += lan.CurDayTraffic
                    Next
                End If
                Return res
            End Get
        End Property
        Friend ReadOnly Property CurDayTrafficOut As Decimal
            Get
                Dim res As Decimal = 0
                If Not IsNothing(Parent) Then
                    For Each lan In Parent.Autorize.IP_MAC
                        res += lan.CurDayTrafficOut
                    Next
                End If
                Return res
            End Get
        End Property
        Friend MaxDayTraffic As Decimal
        Friend MinimumLimitRx, MinimumLimitTx As Boolean
        Friend TrafLimActive As Boolean
        Friend BonusDayTrafRx, BonusDayTrafTx As Long
        Friend CurDayMoney As Decimal
        Friend CurDayFeeMoney As Decimal

        Friend StepRx As Long
        Friend StepTx As Long
        Friend StepPriority As Single = 0
        Friend MinStepedRx As Long
        Friend MinStepedTx As Long
        Friend MinStepedPriority As Single = 8
        Friend CurDayStart As Date = Date.MinValue
        Friend BlockOnZero As Boolean = False

        Friend Parent As User

        Public Sub New(MaxDayTraffic_ As Decimal, Parent_ As User,
                       StepRx_ As Long, StepTx_ As Long, StepPriority_ As Single,
                       MinStepedRx_ As Long, MinStepedTx_ As Long, MinStepedPriority_ As Single, BlockOnZero_ As Boolean,
                       BonusDayTrafRx_ As Long, BonusDayTrafTx_ As Long)
            MaxDayTraffic = MaxDayTraffic_
            Parent = Parent_
            StepRx = StepRx_
            StepTx = StepTx_
            StepPriority = StepPriority_
            MinStepedRx = MinStepedRx_
            MinStepedTx = MinStepedTx_
            MinStepedPriority = MinStepedPriority_
            BlockOnZero = BlockOnZero_
            BonusDayTrafRx = BonusDayTrafRx_
            BonusDayTrafTx = BonusDayTrafTx_
        End Sub

    End Class

    ''' <summary>
    ''' Per-hour tables for rates, priority and access, declared 7 by 24.
    ''' </summary>
    Friend Class TimeBillingInfo
        Implements ICloneable
        Public TopRx24h(6, 23) As Single
        Public TopTx24h(6, 23) As Single
        Public TimeBillingData(23) As String
        Public Priority24h(6, 23) As Single
        Public Comment24h(,) As String
        Public Useds(,) As Boolean

        Public Access(6, 23) As Boolean

        ''' <summary>
        ''' The constructor replaces the declared arrays with those passed, so their size is
        ''' whatever the caller supplies. Comment24h and Useds are not set and stay Nothing.
        ''' </summary>
        Public Sub New(TopRx24h_ As Single(,), TopTx24h_ As Single(,), Priority24h_ As Single(,),
                       TimeBillingData_ As String(), Access_ As Boolean(,))
            TopRx24h = TopRx24h_
            TopTx24h = TopTx24h_
            TimeBillingData = TimeBillingData_
            Priority24h = Priority24h_
            Access = Access_
        End Sub

        ''' <summary>
        ''' Memberwise, so the copy shares every array with the original.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
    End Class

End Class
