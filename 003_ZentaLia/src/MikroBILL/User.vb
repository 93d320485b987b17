' Holds a subscriber's personal and contract data as a nested part of User, with setters that keep
' derived values in step. These cover transliterations of the name parts, uppercase copies of the
' addresses, a normalized contract string and number, and a digits-only mobile number. Several
' members reach through Parent to billing and authorization data, and changing the mobile number
' triggers Wink and Telegram updates through UpdateWinkWhetTelChanged and UpdateTelegramTel. The
' constructor writes many backing fields directly, which bypasses those setter side effects.
' FieldsAndValues stores typed values of custom fields, and UserFilesInfo describes attached
' files.
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Class User
    Partial Friend Class PersonalInfo2
        Implements ICloneable


        Friend PrevOut As Integer
        ''' <summary>
        ''' Pairs a custom field id with a value that the FieldValue setter coerces according to
        ''' FieldType.
        ''' </summary>
        Friend Class FieldsAndValues
            Friend FieldGUID As Long = 0
            Friend _FieldValue As Object = ""
            Friend Property FieldValue() As Object
                Get
                    Return _FieldValue
                End Get
                Set(ByVal value As Object)
                    ' FieldType must be set before a value is assigned, which is why the
                    ' constructor assigns it first; any conversion failure stores an empty string.
                    Try
                        Select Case FieldType
                            Case FieldTypeInfo.TextValue, FieldTypeInfo.GPS_Coords
                                _FieldValue = CStr(value)
                            ' A non-numeric input such as "abc" stores 0, and numeric input is
                            ' kept as Decimal.
                            Case FieldTypeInfo.NumValue
                                If IsNumeric(value) Then
                                    _FieldValue = CDec(value)
                                Else
                                    _FieldValue = 0
                                End If
                            Case FieldTypeInfo.DateValue
                                ' A value that isn't a date leaves the previous value untouched,
                                ' so a fresh instance keeps its initial empty string.
                                If IsDate(value) Then
                                    _FieldValue = CDate(value)
                                End If
                            Case FieldTypeInfo.IP_Address
                                ' IP and MAC values keep their text in _FieldValue and a numeric
                                ' form in FieldValue2, produced by ConvertIPtoINT or MACtoLong.
                                _FieldValue = CStr(value)
                                FieldValue2 = ConvertIPtoINT(CStr(value))
                            Case FieldTypeInfo.MAC_Address
                                _FieldValue = CStr(value)
                                FieldValue2 = MACtoLong(CStr(value))
                            Case FieldTypeInfo.File
                                _FieldValue = value
                            Case Else
                                _FieldValue = value
                        End Select
                    Catch ex As Exception
                        _FieldValue = ""
                    End Try
                End Set
            End Property

            Friend FieldValue2 As Object = 0
            Friend FieldType As FieldTypeInfo
            Friend ParentField As Settings.Fields = Nothing
            Friend SpeedField As Settings.SpeedFieldInfo = Nothing
            Friend TrafField As Settings.TrafficFieldInfo = Nothing

            Sub New(ByVal FieldGUID_ As Long, ByVal FieldValue_ As Object, ByVal FieldType_ As FieldTypeInfo)
                FieldGUID = FieldGUID_
                FieldType = FieldType_
                FieldValue = FieldValue_
                ParentField = FindFields(FieldGUID_)
            End Sub

        End Class
        Friend Fields As New List(Of FieldsAndValues)

        ''' <summary>
        ''' Both address arrays hold seven slots; the ids start at -1 and the texts start empty.
        ''' </summary>
        Friend AddressComponents() As Long = {-1, -1, -1, -1, -1, -1, -1}
        Friend AddressComponentsStr() As String = {"", "", "", "", "", "", ""}
        Friend Class UserFilesInfo
            Friend ID As Long = -1
            Friend Comment As String = ""
            Friend LoadDate As Date = CDate(Nothing)
            Friend FileName As String = ""
            Friend Parent As Long = 0
            ''' <summary>
            ''' The file's icon in the console's print-template menu.
            ''' </summary>
            Friend Ico As New Bitmap(16, 16)
            Public Sub New(_ID As Long, _Comment As String, _FileName As String, _LoadDate As Date, _Parent As Long)
                ID = _ID
                Comment = _Comment
                FileName = _FileName
                LoadDate = _LoadDate
                Parent = _Parent
            End Sub
        End Class

        Friend UserFiles As New List(Of UserFilesInfo)
        Friend Parent As User
        Friend FIO_UP As String = ""
        Friend Name_Translit As String = ""
        Friend SecondName_Translit As String = ""
        Friend ThirdName_Translit As String = ""
        Friend _Name As String = ""
        Friend _SecondName As String = ""
        Friend _ThirdName As String = ""
        ''' <summary>
        ''' Setting any of the three name parts through its property also refreshes the matching
        ''' transliterated field, while writing the backing field directly does not.
        ''' </summary>
        Friend Property Name() As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                Name_Translit = Translit(value)
            End Set
        End Property
        Friend Property SecondName() As String
            Get
                Return _SecondName
            End Get
            Set(value As String)
                _SecondName = value
                SecondName_Translit = Translit(value)
            End Set
        End Property

        Friend Property ThirdName() As String
            Get
                Return _ThirdName
            End Get
            Set(value As String)
                _ThirdName = value
                ThirdName_Translit = Translit(value)
            End Set
        End Property

        Friend Property FIO2() As String
            Get
                ' The full name is assembled by GetFIOcomponent, fed the parts in SecondName,
                ' Name, ThirdName order into the same accumulator.
                Dim TEMPVAR As String = ""
                GetFIOcomponent(TEMPVAR, SecondName)
                GetFIOcomponent(TEMPVAR, Name)
                GetFIOcomponent(TEMPVAR, ThirdName)
                Return TEMPVAR
            End Get
            Set(value As String)
                Try
                    ' Runs of spaces are collapsed so Split yields no empty tokens between words;
                    ' a leading or trailing space still yields an empty token, which the length
                    ' check below skips.
                    While InStr(value, "  ") > 0
                        value = value.Replace("  ", " ")
                    End While

                    Dim parms() As String = value.Split(" ")
                    Dim NumField As Integer = 0
                    ' The first three non-empty tokens go to SecondName, Name and ThirdName
                    ' through their setters, so the transliterations update, and any further
                    ' tokens are ignored. For "X  Y" only SecondName and Name change, and
                    ' ThirdName keeps its old value.
                    For i As Integer = 0 To parms.Length - 1
                        If parms(i).Length > 0 Then
                            Select Case NumField
                                Case 0
                                    SecondName = parms(i)
                                Case 1
                                    Name = parms(i)
                                Case 2
                                    ThirdName = parms(i)
                                    Exit For
                            End Select
                            NumField += 1
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' FIO_UP is rebuilt from the three parts even when parsing failed and was logged.
                FIO_UP = (SecondName & " " & Name & " " & ThirdName).Trim
            End Set
        End Property

        Friend ShortAddress As String = ""
        Friend ForceRefreshAddressCoords As Boolean = False
        Friend Address_UP As String = ""
        Friend _Address As String = ""
        Friend Property Address() As String
            Get
                Return _Address
            End Get
            Set(value As String)

                ' Address_UP mirrors the address in upper case; the constructor writes _Address
                ' directly, so it leaves Address_UP unchanged.
                _Address = value
                Address_UP = value.ToUpper

            End Set
        End Property

        Friend Address2_UP As String = ""
        Friend _Address2 As String = ""
        Friend Property Address2() As String
            Get
                Return _Address2
            End Get
            Set(value As String)
                _Address2 = value
                Address2_UP = value.ToUpper
            End Set
        End Property

        Friend LegalAddress As String = ""
        Friend MailingAddress As String = ""
        Friend BillingAddress As String = ""
        Friend ContactPerson As String = ""
        Friend Comments As String = ""
        Friend Comments2 As String = ""
        Friend Comments3 As String = ""
        Friend Comments4 As String = ""
        Friend Inform As String = ""
        Friend Inform2 As String = ""
        Friend Company As String = ""
        Friend ICQ As String = ""
        Friend _MailUP As String = ""
        Friend _Mail As String = ""
        Friend Property Mail() As String
            Get
                Return _Mail
            End Get
            Set(value As String)
                ' The stored address is trimmed, and an uppercase copy is kept in _MailUP.
                _Mail = Trim(value)
                _MailUP = value.ToUpper
            End Set
        End Property

        Friend Skype As String = ""
        Friend ContractNumber As Long = 0
        Public _Contract As String = ""
        Friend Property Contract() As String
            Get
                Try
                    ' For a master billing account the stored contract is wiped on every read and
                    ' an empty string is returned; a failure such as a missing Parent or Billing
                    ' is logged and also returns "".
                    If Parent.Billing.IsMaster Then _Contract = ""
                    Return If(Parent.Billing.IsMaster, "", _Contract)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return ""
            End Get
            Set(ByVal value As String)
                Try
                    If value.Length > 0 Then
                        ' Leading zeros are dropped only while the string is longer than
                        ' MyParams.ClientContractLen; with a length of 6, "00012345" becomes
                        ' "012345" and stops there.
                        While value.Length > MyParams.ClientContractLen And value.Substring(0, 1) = "0"
                            value = Mid(value, 2)
                        End While
                    End If
                    Try
                        Dim vNumber As String = CStr(value)
                        ' ContractNumber is updated only for numeric text and otherwise keeps its
                        ' previous value, while _Contract takes the string regardless.
                        If IsNumeric(vNumber) Then
                            ContractNumber = CLng(vNumber)
                        End If
                    Catch
                    End Try
                    _Contract = value
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Reading this property rewrites _Contract as a side effect: numeric contracts of users
        ''' not marked removed are zero-padded to MyParams.ClientContractLen, so with a length of 6
        ''' a stored "123" becomes "000123". Empty or non-numeric contracts are returned as stored.
        ''' </summary>
        Friend ReadOnly Property ContractWithoutPreffix() As String
            Get
                Try
                    If _Contract.Length > 0 And Parent.Billing.IsRemoved = False Then
                        Dim ContractNum As Long
                        If IsNumeric(_Contract) Then
                            ContractNum = CLng(_Contract)

                            If Parent.Billing.MyContractPreffix.Length > 0 Then
                                If _Contract.StartsWith(Parent.Billing.MyContractPreffix) Then
                                    _Contract = Mid(_Contract, Parent.Billing.MyContractPreffix.Length + 1)
                                End If
                            End If
                            ' When a contract number has more digits than the configured width,
                            ' the width is widened globally to that digit count; for example, a
                            ' width of 6 and the number 1234567 raise it to 7.
                            If MyParams.ClientContractLen < ContractNum.ToString.Length And _Contract.Length <> MyParams.ClientContractLen Then
                                MyParams.ClientContractLen = ContractNum.ToString.Length
                                Try
                                    ' Administrators on each connected terminal get an alert
                                    ' command pushed onto that terminal's command stack, with the
                                    ' command's text fields separated by Chr(1).
                                    If Not IsNothing(SVCc) Then
                                        For a As Integer = ConnectedTerminals.Count - 1 To 0 Step -1
                                            Dim CurTerm As Settings.ConnectedTerminalInfo = ConnectedTerminals(a)
                                            Dim CurCashier As Settings.CashierInfo = FindCashierIndexFromGUID(ConnectedTerminals(a).ParentCashierGUID)
                                            If Not IsNothing(CurCashier) Then
                                                If CurCashier.CheckPermission(CashierPermission.Administration) Then
                                                    Dim TempCMD As New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_GOOD" + Chr(1) + String.Format(Strings(1567), ContractNum.ToString.Length, Parent.Autorize.Client, ContractNum.ToString.Length) + Chr(1) + "1", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                                    If Not IsNothing(TempCMD) Then CurTerm.CMD_Stack.Add(TempCMD)
                                                End If
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try

                                ' Every user's contract is then read again so all are padded to
                                ' the new width. When this user is reached again the width already
                                ' equals its digit count, so the widening branch is not
                                ' re-entered.
                                Dim ReprocessList As New List(Of User)
                                ReprocessList.AddRange(UsersArray)

                                For x As Integer = ReprocessList.Count - 1 To 0 Step -1
                                    Dim a As String = ReprocessList(x).PersonalInfo.ContractWithoutPreffix
                                Next

                                ReprocessList.Clear()
                                ReprocessList = Nothing
                            End If

                            ' The number of zeros is the width minus the digit count, for example
                            ' 6 - 3 = 3 zeros for 123.
                            _Contract = New String("0", MyParams.ClientContractLen - ContractNum.ToString.Length) + CStr(ContractNum)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return _Contract
            End Get
        End Property

        Friend PassportVidan As String = ""
        Friend PassportDate As Date = #1/1/1900#
        Friend PassportCode As String = ""
        Friend PassportSeria As String = ""
        Friend PassportNumber As String = ""

        Friend Property Passport() As String
            Get
                ' The date is concatenated as text, and the outer spaces are trimmed.
                Return (PassportVidan + " " + PassportDate + " " + PassportCode + " " + PassportSeria + " " + PassportNumber).Trim(" ")
            End Get
            Set(ByVal value As String)
                ' Assigning a whole string puts all of it into PassportVidan and resets the other
                ' passport parts to their defaults.
                PassportVidan = value
                PassportDate = #1/1/1900#
                PassportCode = ""
                PassportSeria = ""
                PassportNumber = ""
            End Set
        End Property

        Friend PrevFieldsCount As Integer = 0
        Friend HomeTel As String = ""
        ''' <summary>
        ''' Runs after the mobile number has changed, so the Telegram binding tied to the old number
        ''' is dropped and the web side receives the updated user.
        ''' </summary>
        Friend Sub UpdateTelegramTel()
            Try
                AddToSQLStack("DELETE FROM `telegram_users` WHERE `shortguid2` = " & Parent.Autorize.ShortGUID2 & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False) 'Удаляем из таблицы telegram пользователей (при изменении номера телефона)
                Parent.Billing.TelegramUserID = -1  'Обнуляем номер Telegram пользователя
                UpdateUserInWEB(Parent) 'Обновляем пользователя в WEB
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Every Wink service among the current services is disabled for the old number. They are
        ''' re-enabled for the new number only if it is longer than three characters, and
        ''' Wink_UserName takes the new number either way.
        ''' </summary>
        Friend Sub UpdateWinkWhetTelChanged(OldTel As String, NewTel As String)
            Try
                Dim AllWinkServices As New List(Of Settings.CustomServiceInfo)

                For i As Integer = Parent.Billing.CurServices.Count - 1 To 0 Step -1
                    Dim DstService As CurServiceInfo = Parent.Billing.CurServices(i)
                    If IsNothing(DstService.DstService) = False Then
                        If DstService.DstService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Wink Then
                            AllWinkServices.Add(DstService.DstService)
                            ProcessWinkDisable(Parent, DstService.DstService, OldTel)
                        End If
                    End If
                Next

                If NewTel.Length > 3 Then
                    For Each WinkDst In AllWinkServices
                        ProcessWinkEnable(Parent, WinkDst, NewTel)
                    Next
                End If

                Parent.Billing.Wink_UserName = NewTel
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        Friend _MobileTel As String = ""
        Friend Property MobileTel() As String
            Get
                Return _MobileTel
            End Get
            Set(value As String)
                Try
                    ' Dashes, spaces and parentheses are stripped, so "(12) 3-4" becomes "1234".
                    ' Only an actual change runs the Wink update with the old and new numbers and
                    ' then the Telegram reset.
                    Dim NewVal As String = value.Replace("-", "").Replace(" ", "").Replace("(", "").Replace(")", "")
                    If _MobileTel <> NewVal Then
                        UpdateWinkWhetTelChanged(_MobileTel, NewVal)
                        If _MobileTel <> NewVal Then
                            _MobileTel = NewVal
                            UpdateTelegramTel()    'Обновляем данные в Telegram
                        End If
                    End If
                    _MobileTel = NewVal
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

        Friend BornIn As String = ""
        Friend Property BornDate() As Date = #1/1/1900#

        Friend PassportScanID As Integer = -1
        Friend Address2ScanID As Integer = -1

        Friend Principal As String = ""   'Директор, принципал
        Friend Bank As String = ""   'Банк
        Friend RS As String = ""   'Расчетный счет
        Friend LS As String = ""   'Лицевые счета
        Friend KS As String = ""   'Корреспондентский счет
        Friend INN As String = ""
        Friend KPP As String = ""
        Friend BIK As String = ""
        Friend OGRN As String = ""
        Friend VAT As Single = 20   'Величина налога на док-т
        Friend UseBaseVAT As Boolean = True

        Friend ReadOnly Property MyVAT() As Single
            Get
                ' With UseBaseVAT set, the global rate from MyParams applies and the per-user VAT
                ' is ignored.
                If UseBaseVAT Then Return MyParams.GlobalVAT
                Return VAT
            End Get
        End Property

        Friend ZIP_CODE As Long = 0 'Почтовый индекс Клиента

        ''' <summary>
        ''' Name parts, _Address and _MobileTel are written to backing fields, so no
        ''' transliteration, Address_UP, Wink or Telegram work happens here. Address2, Mail and
        ''' Contract go through their setters and are normalized, and the address is set only when
        ''' UpdateAdress is True.
        ''' </summary>
        Public Sub New(ByVal FIO_ As String, ByVal Address_ As String, ByVal BornIn_ As String, ByVal Comments_ As String, ByVal ICQ_ As String, ByVal Mail_ As String, ByVal Contract_ As String, ByVal Passport_ As String, ByVal HomeTel_ As String, ByVal MobileTel_ As String, ByVal BornDate_ As Date, ByVal Principal_ As String, ByVal Bank_ As String, ByVal RS_ As String, ByVal KS_ As String, ByVal INN_ As String, ByVal KPP_ As String, ByVal BIK_ As String, ByVal OGRN_ As String, ByVal Comments2_ As String, ByVal Comments3_ As String, ByVal Parent_ As User, ByVal Address2_ As String, ByVal Skype_ As String, ByVal Comments4_ As String, ByVal Inform_ As String, ByVal Inform2_ As String, ByVal _Company As String, Name_ As String, SecondName_ As String, ThirdName_ As String, _PassportVidan As String, _PassportDate As Date, _PassportCode As String, _PassportSeria As String, _PassportNumber As String, _LS As String, _LegalAddress As String, _MailingAddress As String, _BillingAddress As String, _ContactPerson As String, _VAT As Single, _UseBaseVAT As Boolean, UpdateAdress As Boolean)
            Parent = Parent_
            _Name = Name_
            _SecondName = SecondName_
            _ThirdName = ThirdName_

            ' Built from the raw name parts with single spaces, so any empty part leaves an extra
            ' space.
            FIO_UP = SecondName + " " + Name + " " + ThirdName
            If UpdateAdress Then _Address = Address_
            Address2 = Address2_
            BornIn = BornIn_
            Comments = Comments_
            Comments2 = Comments2_
            Comments3 = Comments3_
            Comments4 = Comments4_
            Inform = Inform_
            Inform2 = Inform2_
            ICQ = ICQ_
            Mail = Trim(Mail_)
            Skype = Skype_
            ' Runs the contract setter, which depends on MyParams.ClientContractLen and may set
            ' ContractNumber.
            Contract = Contract_

            PassportVidan = _PassportVidan
            PassportDate = _PassportDate
            PassportCode = _PassportCode
            PassportSeria = _PassportSeria
            PassportNumber = _PassportNumber

            HomeTel = HomeTel_
            _MobileTel = Trim(MobileTel_)
            BornDate = BornDate_
            Company = _Company
            Principal = Principal_
            Bank = Bank_
            RS = RS_
            LS = _LS
            KS = KS_
            INN = INN_
            KPP = KPP_
            BIK = BIK_
            OGRN = OGRN_
            LegalAddress = _LegalAddress
            MailingAddress = _MailingAddress
            BillingAddress = _BillingAddress
            ContactPerson = _ContactPerson
            VAT = _VAT
            UseBaseVAT = _UseBaseVAT
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            ' Shallow copy: lists, arrays and Parent are shared with the source, so a caller
            ' needing separate lists must replace them, as User.Clone does for UserFiles.
            Return MemberwiseClone()
        End Function
    End Class

End Class

End Namespace
