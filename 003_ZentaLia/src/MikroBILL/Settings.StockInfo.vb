' Declares the data holders nested in Settings for stock items and stock types, payments, RADIUS
' attributes, shortcuts, delayed SQL requests and flat record rows, plus the GUID and balance
' logic of MoneyAccountInfo. Most classes only copy their constructor arguments into fields.
' Several constructors and setters replace a GUID that is too small with a random digit string
' from GetRandomString, converted to a number. StockItemInfo builds display text from its
' StockTypeInfo's Fields list, its own field values and its LinkedTo entries, and caches the
' creator and link text after the first read. MoneyAccountInfo.Money updates the balance under
' MoneyLock, runs the replenish trigger and the send, and on an increase queues unblock checks for
' users tied to the account.
Namespace ZentaLia
Partial Class Settings

        Friend Class DeletedMasterInfo
            Friend GUID As Long = -1
            Friend PublicName As String = ""
            Public Sub New(GUID_ As Long, PublicName_ As String)
                GUID = GUID_
                PublicName = PublicName_
            End Sub
        End Class

        Friend Class RenameInfo
            Friend ObjName As String = ""
            Friend OldName As String = ""
            ''' <summary>
            ''' WEB_Name is not set by the constructor, so it stays "" until something assigns it.
            ''' </summary>
            Friend WEB_Name As String = ""
            Friend NewName As String = ""
            Public Sub New(ObjName_ As String, OldName_ As String, NewName_ As String)
                ObjName = ObjName_
                OldName = OldName_
                NewName = NewName_
            End Sub
        End Class

        Public Class PaymentInfo
            Friend GUID As Long = -1
            Friend Usr As Long = -1
            Friend From As PaymentTypeID = PaymentTypeID.Unknown
            Friend PaySize As Single = 0
            Friend Comment As String = ""
            ''' <summary>
            ''' Time is not a constructor argument; the field initializer sets it to Now, so it
            ''' records when the object was created.
            ''' </summary>
            Friend Time As Date = Now
            Public Sub New(GUID_ As Long, Usr_ As Long, From_ As PaymentTypeID, Comment_ As String, PaySize_ As Single)
                GUID = GUID_
                Usr = Usr_
                Comment = Comment_
                From = From_
                PaySize = PaySize_
            End Sub
        End Class

        Friend Class FieldsAndTypesInfo
            Friend FieldType As Core_Base.FieldTypeInfo = Core_Base.FieldTypeInfo.Unknown
            Friend FieldGUID As Long = 0
            Public Sub New(FieldType_ As Core_Base.FieldTypeInfo, FieldGUID_ As Long)
                FieldType = FieldType_
                FieldGUID = FieldGUID_
            End Sub
        End Class

        Friend Class RADIUS_Attribute_Info
            Implements ICloneable
            Private _GUID As Integer = -1
            Private _Name As String = ""
            Private _NameUP As String = ""
            Friend Value As String = ""

            Friend Property GUID As Integer
                Get
                    Return _GUID
                End Get
                Set(value As Integer)
                    ' A value whose decimal text is shorter than two characters (0 to 9) is
                    ' replaced. So is -1, which has two characters and needs its own check. The
                    ' replacement is GetRandomString's 7-character result over the ten digit
                    ' characters, implicitly converted to Integer. For example, 5 is replaced,
                    ' while 42 and -7 are kept.
                    If value.ToString.Length < 2 Or value = -1 Then
                        _GUID = GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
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
                    ' The upper-case copy is taken in the same setter, so NameUP stays in step
                    ' with Name for comparisons that don't repeat ToUpper. The value must not be
                    ' Nothing, since ToUpper is called on it.
                    _NameUP = value.ToUpper
                    _Name = value
                End Set
            End Property
            Friend ReadOnly Property NameUP As String
                Get
                    Return _NameUP
                End Get
            End Property

            Friend Sub New(GUID_ As Integer, Name_ As String, Value_ As String)
                ' The constructor assigns through the properties rather than the fields, so the
                ' GUID replacement and the NameUP copy also apply to new objects.
                GUID = GUID_
                Name = Name_
                Value = Value_
            End Sub

            Friend Function Clone() As Object Implements ICloneable.Clone
                ' MemberwiseClone makes a shallow copy; every member here is an Integer or an
                ' immutable String, so the copy does not share mutable state.
                Return MemberwiseClone()
            End Function
        End Class

        Friend Class StockItemInfo
            Implements ICloneable
            Public GUID As Long = 0
            Public StockType As StockTypeInfo
            Public AddedDate As Date = Nothing
            ''' <summary>
            ''' Holds the creator's GUID; the Creator property resolves it to a name on first read.
            ''' </summary>
            Public _Creator As Long = 0
            ''' <summary>
            ''' Nothing means the creator name has not been looked up yet.
            ''' </summary>
            Private _CreatorSTR As String = Nothing
            Public Balance As Decimal = 0
            Public BaseBalance As Decimal = 0
            Public Property Reserved As Decimal = 0
            Friend LinkedTo As List(Of LinkedInfo)
            Public Enum LinketToTypeInfo
                Unknown = -1
                User = 0
                Map = 1
            End Enum
            ''' <summary>
            ''' One link from a stock item to an object of type LinkedToType, with a count.
            ''' LinkedToExt renders only User links.
            ''' </summary>
            Public Class LinkedInfo
                Public LinkedField As Long = -1
                Public LinkedTo As Long
                Public LinkedToType As LinketToTypeInfo = LinketToTypeInfo.Unknown
                Public Count As Decimal = 0
                Public Sub New(LinkedToType_ As LinketToTypeInfo, LinkedTo_ As Long, LinkedField_ As Long, Count_ As Decimal)
                    LinkedField = LinkedField_
                    LinkedTo = LinkedTo_
                    LinkedToType = LinkedToType_
                    Count = Count_
                End Sub
            End Class

            Public Fields As List(Of User.PersonalInfo2.FieldsAndValues)
            Public ReadOnly Property Name As String
                Get
                    ' The name comes from StockType, so this throws when StockType is Nothing.
                    Return StockType.Name
                End Get
            End Property

            ''' <summary>
            ''' The item's field values as the stock window's parameters column shows them: in the
            ''' order of its type's fields, "field: value" joined by "; " (a value of several parts,
            ''' a file or a linked object, by its first part; empty values left out).
            ''' </summary>
            Public ReadOnly Property ParamsData As String
                Get
                    ' Example: type fields Color and Size, with item values "red" and an array
                    ' whose first element is "L", give "Color: red; Size: L". An exception ends
                    ' the loop, and the parts built so far are still joined and returned.
                    Dim Parts As New List(Of String)
                    Try
                        For Each F As Fields In StockType.Fields
                            ' Find returns the first value whose FieldGUID matches. A type field
                            ' that has no value on this item gives Nothing and is skipped.
                            Dim V = Me.Fields.Find(Function(X) X.FieldGUID = F.GUID)
                            If IsNothing(V) OrElse IsNothing(V.FieldValue) Then Continue For
                            ' A Date is formatted with ToShortDateString, so its text follows the
                            ' current culture. Any other non-array value goes through CStr.
                            Dim Text As String = If(IsArray(V.FieldValue), CStr(V.FieldValue(0)), If(TypeOf V.FieldValue Is Date, CDate(V.FieldValue).ToShortDateString, CStr(V.FieldValue)))
                            If Text.Length > 0 Then Parts.Add(F.FieldName & ": " & Text)
                        Next
                    Catch ex As Exception
                    End Try
                    Return String.Join("; ", Parts)
                End Get
            End Property
            Public ReadOnly Property Creator As String
                Get
                    ' The lookup runs only once. The name, or "-" when FindCashierIndexFromGUID
                    ' gives Nothing, is kept in _CreatorSTR and returned on later calls, even if
                    ' the cashier becomes findable afterwards.
                    If IsNothing(_CreatorSTR) = True Then
                        Dim CashierIndex As CashierInfo = FindCashierIndexFromGUID(_Creator)
                        _CreatorSTR = If(IsNothing(CashierIndex) = True, "-", CashierIndex.PublicName)
                    End If
                    Return _CreatorSTR
                End Get
            End Property

            ''' <summary>
            ''' Nothing means the link text is not built yet. Once built, it is reused, so later
            ''' changes to LinkedTo do not show in LinkedToExt.
            ''' </summary>
            Private _LinkedToExt As String = Nothing
            Public ReadOnly Property LinkedToExt As String
                Get
                    Try
                        If IsNothing(_LinkedToExt) = True Then

                            _LinkedToExt = ""

                            ' Walks from the last link to the first, so names appear in reverse
                            ' list order. Only User links add text; Map and Unknown links are
                            ' passed over.
                            For i = LinkedTo.Count - 1 To 0 Step -1
                                Dim cL = LinkedTo(i)

                                Select Case cL.LinkedToType
                                    Case LinketToTypeInfo.User

                                        Dim User = FindUSRindexFromShortGUID(cL.LinkedTo, 0, Nothing, -1)
                                        If IsNothing(User) = False Then
                                            _LinkedToExt += User.Autorize.Client
                                            ' No separator follows the entry at index 0, because
                                            ' it is written last.
                                            If i <> 0 Then _LinkedToExt += ", "
                                        Else
                                            ' An unresolved user adds "?, " even at index 0,
                                            ' leaving a trailing separator for the trim at the
                                            ' return to remove.
                                            _LinkedToExt += "?, "
                                        End If
                                End Select
                            Next
                        End If

                        ' TrimEnd removes trailing whitespace first, then trailing commas. Example
                        ' with users A at index 2 and B at index 0, and no match at index 1: "A, "
                        ' then "A, ?, " then "A, ?, B". If index 0 is the unresolved one instead,
                        ' "A, ?, " trims to "A, ?,", then to "A, ?".
                        Return _LinkedToExt.TrimEnd.TrimEnd(","c)
                    Catch ex As Exception
                        ' The exception is logged, and the getter then falls through to return "".
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    Return ""
                End Get
            End Property

            ''' <summary>
            ''' The Fields and LinkedTo lists are stored as given, so the caller and the item share
            ''' the same list objects.
            ''' </summary>
            Public Sub New(GUID_ As Long, StockType_ As StockTypeInfo, AddedDate_ As Date, Creator_ As Long, Balance_ As Decimal, BaseBalance_ As Decimal, Fields_ As List(Of User.PersonalInfo2.FieldsAndValues), LinkedTo_ As List(Of LinkedInfo), Reserved_ As Decimal)
                GUID = GUID_
                StockType = StockType_
                AddedDate = AddedDate_
                _Creator = Creator_
                Balance = Balance_
                BaseBalance = BaseBalance_
                Fields = Fields_
                LinkedTo = LinkedTo_
                Reserved = Reserved_
            End Sub

            ''' <summary>
            ''' Shallow copy: the clone shares StockType, Fields and LinkedTo with the original. It
            ''' also carries over any cached Creator and LinkedToExt text.
            ''' </summary>
            Friend Function Clone() As Object Implements ICloneable.Clone
                Return MemberwiseClone()
            End Function
        End Class

        Friend Class StockTypeInfo
            Friend GUID As Long = 0
            Friend Name As String = ""
            Friend Comment As String = ""
            Friend Countable As Boolean = True
            Friend MeasureName As String = ""
            Friend Fields As List(Of Fields)
            ''' <summary>
            ''' Count and CountAll are not constructor arguments and start at 0.
            ''' </summary>
            Friend Count As Single = 0
            Friend CountAll As Single = 0
            Public Sub New(GUID_ As Long, Name_ As String, Comment_ As String, Countable_ As Boolean, MeasureName_ As String, Fields_ As List(Of Fields))
                ' Any GUID below 9999 is replaced by 16 random digits converted to Long. For
                ' example, 0 and -1 are replaced, while 9999 and 12345 are kept.
                If GUID_ < 9999 Then GUID_ = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                GUID = GUID_
                Name = Name_
                Comment = Comment_
                Countable = Countable_
                MeasureName = MeasureName_
                Fields = Fields_
            End Sub
        End Class

        ''' <summary>
        ''' Holds a stock record with its links as one string and its creation time as a Long, where
        ''' StockItemInfo uses a list and a Date.
        ''' </summary>
        Friend Class Stock_DB
            Friend ID As Long
            Friend Parent As Long
            Friend Creator As Long
            Friend Data As String
            Friend CreateDate As Long
            Friend Linked_To As String
            Friend Balance As Decimal
            Friend BaseBalance As Decimal
            Friend Reserved As Decimal = 0
            Public Sub New(ID_ As Long, Parent_ As Long, Creator_ As Long, Data_ As String, CreateDate_ As Long, Linked_To_ As String, Balance_ As Decimal, BaseBalance_ As Decimal, Reserved_ As Decimal)
                ID = ID_
                Parent = Parent_
                Creator = Creator_
                Data = Data_
                CreateDate = CreateDate_
                Linked_To = Linked_To_
                Balance = Balance_
                BaseBalance = BaseBalance_
                Reserved = Reserved_
            End Sub
        End Class

        Friend Class Money_DB
            Friend user_name As Long
            Friend moneytime As Date
            Friend actionid As Long
            Friend actionsubid As String
            Friend actball As Single
            Friend uid As Long
            Friend actionsubsubid As String
            ''' <summary>
            ''' Each argument is stored in the field of the matching name; the order of the
            ''' assignments does not matter.
            ''' </summary>
            Public Sub New(user_name_ As Long, moneytime_ As Date, actionid_ As Long, actionsubid_ As String, actball_ As Single, uid_ As Long, actionsubsubid_ As String)
                user_name = user_name_
                moneytime = moneytime_
                actball = actball_
                uid = uid_
                actionid = actionid_
                actionsubid = actionsubid_
                actionsubsubid = actionsubsubid_
            End Sub
        End Class

        Friend Class Stat_DB
            Friend shortguid As Long
            Friend block_reason As Integer
            Public Sub New(shortguid_ As Long, block_reason_ As Integer)
                shortguid = shortguid_
                block_reason = block_reason_
            End Sub
        End Class

        Friend Class TicketsTypeInfo
            Friend Name As String = ""
            ''' <summary>
            ''' DaysToExpired defaults to 5. ID is not set by the constructor and stays -1 until
            ''' assigned.
            ''' </summary>
            Friend DaysToExpired As Integer = 5
            Friend IsVisible As Boolean = True
            Friend ID As Long = -1
            Public Sub New(Name_ As String, DaysToExpired_ As Integer, IsVisible_ As Boolean)
                Name = Name_
                DaysToExpired = DaysToExpired_
                IsVisible = IsVisible_
            End Sub
        End Class

        Friend Class SpeedTestInfo
            Friend GUID As Long = 0
            Friend Name As String = ""
            Friend URL As String = ""
            Friend SpeedTestSize As SpeedTestSizeInfo = SpeedTestSizeInfo.Medium
            Friend Enum SpeedTestSizeInfo
                Small
                Medium
                Large
            End Enum
            Public Sub New(GUID_ As Long, Name_ As String, URL_ As String, SpeedTestSize_ As SpeedTestSizeInfo)
                ' Only GUIDs whose decimal text is one character long (0 to 9) are replaced, here
                ' by 14 random digits. -1 has two characters and is kept, and so is 10.
                If GUID_.ToString.Length < 2 Then GUID_ = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                GUID = GUID_
                Name = Name_
                URL = URL_
                SpeedTestSize = SpeedTestSize_
            End Sub
        End Class

        Friend Class ToponymsClass
            Friend id As Long
            Friend Name As String = ""
            Friend Level As Integer
            Friend OrigLevel As Integer = 0
            Friend Parent As Long
            Public Sub New(id_ As Long, Name_ As String, level_ As Integer, Parent_ As Long)
                id = id_
                Name = Name_
                Level = level_
                ' OrigLevel gets the same starting level as Level, so it still holds that value
                ' after Level is changed.
                OrigLevel = level_
                Parent = Parent_
            End Sub
        End Class

        Friend Class LostReceiptInfo
            Friend PaymentAcc As PaymentTypeInfo
            Friend Cashier As CashierInfo
            Friend Usr As User
            Friend PaySize As Single = 0
            Friend IsOnline As Boolean
            Friend ReadOnly Property NextTry As Date
                Get
                    ' The retry delay grows with the failure count, measured from FailTime. A
                    ' count of 1 waits 1 minute, 2 waits 5, 3 waits 15, 4 waits 60 and 5 waits
                    ' 480. So FailCount 3 gives FailTime plus 15 minutes.
                    Select Case FailCount
                        Case 1
                            Return FailTime.AddMinutes(1)
                        Case 2
                            Return FailTime.AddMinutes(5)
                        Case 3
                            Return FailTime.AddMinutes(15)
                        Case 4
                            Return FailTime.AddMinutes(60)
                        Case 5
                            Return FailTime.AddMinutes(480)
                    End Select
                    ' A count of 0, a negative count or a count above 5 gives Date.MaxValue, a
                    ' time that no later time exceeds.
                    Return Date.MaxValue
                End Get
            End Property
            ''' <summary>
            ''' FailTime and FailCount start at Now and 1, so a new entry's first NextTry is one
            ''' minute after creation.
            ''' </summary>
            Friend FailTime As Date = Now
            Friend FailCount As Integer = 1
            Friend ReceiptType As PaymentTypeID = PaymentTypeID.Unknown
            Friend SMSsended As Boolean = False
            Public Sub New(PaymentAcc_ As PaymentTypeInfo, Cashier_ As CashierInfo, Usr_ As User, PaySize_ As Single, IsOnline_ As Boolean, ReceiptType_ As PaymentTypeID)
                PaymentAcc = PaymentAcc_
                Cashier = Cashier_
                Usr = Usr_
                PaySize = PaySize_
                IsOnline = IsOnline_
                ReceiptType = ReceiptType_
            End Sub
        End Class

        Friend Class WEB_Template_Info
            Friend DB_ID As Long = -1
            Friend FileName As String = ""
            Public Sub New(DB_ID_ As Long, FileName_ As String)
                DB_ID = DB_ID_
                FileName = FileName_
            End Sub
        End Class

        Friend Class PaymentTypeInfo
            Public GUID As Long = 0
            Friend PaymentType As PaymentTypeID = PaymentTypeID.Unknown
            Public Name As String = ""
            ''' <summary>
            ''' The constructor replaces this empty dictionary with Params_, so a Nothing argument
            ''' leaves Params as Nothing.
            ''' </summary>
            Friend Params As New Dictionary(Of String, Object)
            Public Sub New(GUID_ As Long, Name_ As String, PaymentType_ As PaymentTypeID, Params_ As Dictionary(Of String, Object))
                GUID = GUID_
                Name = Name_
                PaymentType = PaymentType_
                Params = Params_
            End Sub
        End Class

        Friend Class UserSideCommandInfo
            Friend Enum CommandTypeInfo
                Add
                Edit
                Remove
                Change
                AddMoney
                ChangeTariff
                TariffAdd
                TariffEdit
                UpdateIPInClient
            End Enum
            Friend CommandType As CommandTypeInfo = CommandTypeInfo.Edit
            Friend CommandText As String = ""
            Friend Parent As Object = Nothing
            Public Sub New(CommandType_ As CommandTypeInfo, Obj_ As Object, CommandText_ As String)
                CommandType = CommandType_
                ' Parent is typed Object and holds whatever was passed as Obj_; CommandType is the
                ' only indication of what it is.
                Parent = Obj_
                CommandText = CommandText_
            End Sub
        End Class

        Friend Class SpeedFieldInfo
            Friend RxDate As Date = Nothing
            Friend TxDate As Date = Nothing
            Friend RxTraf As ULong = 0
            Friend TxTraf As ULong = 0
            Friend CurRx As ULong = 0
            Friend CurTx As ULong = 0
            Public Sub New(RxDate_ As Date, TxDate_ As Date, RxTraf_ As ULong, TxTraf_ As ULong, CurRx_ As ULong, CurTx_ As ULong)
                RxDate = RxDate_
                TxDate = TxDate_
                RxTraf = RxTraf_
                TxTraf = TxTraf_
                CurRx = CurRx_
                CurTx = CurTx_
            End Sub
        End Class

        Friend Class TrafficFieldInfo
            Friend CurDayTraffic As ULong = 0
            Friend CurDayTrafficOut As ULong = 0
            Friend CurMonthTraffic As ULong = 0
            Friend CurMonthTrafficOut As ULong = 0
            Friend Traffic As ULong = 0
            Friend TrafficOut As ULong = 0
            Public Sub New(CurDayTraffic_ As ULong, CurDayTrafficOut_ As ULong, CurMonthTraffic_ As ULong, CurMonthTrafficOut_ As ULong, Traffic_ As ULong, TrafficOut_ As ULong)
                CurDayTraffic = CurDayTraffic_
                CurDayTrafficOut = CurDayTrafficOut_
                CurMonthTraffic = CurMonthTraffic_
                CurMonthTrafficOut = CurMonthTrafficOut_
                Traffic = Traffic_
                TrafficOut = TrafficOut_
            End Sub
        End Class

        Friend Class Fields
            Friend GUID As Long = 0
            Friend FieldType As Core_Base.FieldTypeInfo = Core_Base.FieldTypeInfo.TextValue
            ''' <summary>
            ''' The empty-array default is always overwritten by ParentArray_ in the constructor,
            ''' which may be Nothing.
            ''' </summary>
            Friend ParentArray As String() = {}
            Friend FieldName As String = ""
            Public Sub New(GUID_ As Long, FieldName_ As String, FieldType_ As Core_Base.FieldTypeInfo, ParentArray_ As String())
                ' Same rule as in StockTypeInfo: a GUID below 9999 becomes 16 random digits, so
                ' 9999 itself is kept.
                If GUID_ < 9999 Then GUID_ = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                GUID = GUID_
                FieldName = FieldName_
                FieldType = FieldType_
                ParentArray = ParentArray_
            End Sub
        End Class

        Friend Class TrinitYBaseInfo
            Friend Name As String = ""
            Friend ID As String = ""
            Public Sub New(Name_ As String, ID_ As String)
                Name = Name_
                ID = ID_
            End Sub
        End Class

        Friend Class ShortcutInfo
            Enum ShortcutTypeInfo
                TelnetCommand
                ScriptExecute
                ShellCommandOnServer
                ShellCommandOnClient
                ShellCommandWithIntegratedFile
                HTTP_Command
            End Enum
            Friend GUID As Long = 0
            Friend Name As String = ""
            Friend FileName As String = ""
            Friend CRC As String = ""
            ''' <summary>
            ''' Nothing assigned to a Long is 0.
            ''' </summary>
            Friend ShortcutKeys As Long = Nothing
            Friend IconID As Long = -1
            Friend ShortcutType As ShortcutTypeInfo = ShortcutTypeInfo.ScriptExecute
            Friend Command As String = ""
            Friend LinkedObject As Long = -1

            ''' <summary>
            ''' None of the HTTP members below are set by the constructor. They keep these defaults
            ''' until assigned.
            ''' </summary>
            Friend POST_Query As String = ""
            Friend UseBasicAuth As Boolean = False
            Friend HTTP_Headers As New List(Of SMSCardsInfo.HTTP_Header_Info)
            Friend HTTP_Basic_Login As String = ""
            Friend HTTP_Basic_Password As String = ""
            Friend UserAgent As String = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36"
            Friend Content As Core_Base.WEB_CONTENT_TYPE = Core_Base.WEB_CONTENT_TYPE.URLENCODE
            Public Sub New(GUID_ As Long, Name_ As String, ShortcutType_ As ShortcutTypeInfo, Command_ As String,
                           LinkedObject_ As Long, FileName_ As String, CRC_ As String, IconID_ As Long)
                GUID = GUID_
                Name = Name_
                ShortcutType = ShortcutType_
                Command = Command_
                LinkedObject = LinkedObject_
                FileName = FileName_
                CRC = CRC_
                IconID = IconID_
            End Sub
        End Class

        Friend Class CustomMenuInfo
            Friend MenuID As Integer = 0
            Friend InNewWindow As Boolean = False
            Friend InInterface As Boolean = True
            Friend Name As String = ""
            Friend URL As String = ""
            Friend IsDoc As Boolean = False
            Public Sub New(MenuID_ As Integer, InNewWindow_ As Boolean, InInterface_ As Boolean, Name_ As String, URL_ As String, IsDoc_ As Boolean)
                MenuID = MenuID_
                InNewWindow = InNewWindow_
                InInterface = InInterface_
                Name = Name_
                URL = URL_
                IsDoc = IsDoc_
            End Sub
        End Class

        Friend Class ContactsInfo
            Friend ContactName As String = ""
            Friend ContactValue As String = ""
            Public Sub New(ContactName_ As String, ContactValue_ As String)
                ContactName = ContactName_
                ContactValue = ContactValue_
            End Sub
        End Class

        Friend Class FilterConfInfo
            ''' <summary>
            ''' Being a Byte, FilterID is limited to 0 through 255.
            ''' </summary>
            Friend FilterID As Byte
            Friend FilterEnabled As Boolean = True
            Public Sub New(FilterID_ As Byte, FilterEnabled_ As Boolean)
                FilterID = FilterID_
                FilterEnabled = FilterEnabled_
            End Sub
        End Class

        Friend Class BinaryDataInfo
            Friend CashierGUID As Long = 0
            Friend Name As String = ""
            Friend Data As String = ""
            Public Sub New(_CashierGUID As Long, _Name As String, _Data As String)
                CashierGUID = _CashierGUID
                Name = _Name
                Data = _Data
            End Sub
        End Class

        Friend Class SQL_Delayed_RequestsInfo
            Friend SQLtext As String = ""
            Friend Quick As Boolean = False
            Friend InfinityStack As Boolean = False
            ''' <summary>
            ''' Nothing for a Date is Date.MinValue. This field is not a constructor argument, so it
            ''' holds that value until something sets it.
            ''' </summary>
            Friend LastAttemptTime As Date = Nothing
            Friend LogToBusiness As String = "-1"
            Friend LogPaymentType As PaymentTypeID = PaymentTypeID.BusinessRU
            Friend ReceiptObj As Core_Base.ReceiptObjectInfo
            Friend Priority As Boolean = False
            Public Sub New(_SQLtext As String, _Quick As Boolean, _InfinityStack As Boolean, _LogToBusiness As String, _LogPaymentType As PaymentTypeID, ReceiptObj_ As Core_Base.ReceiptObjectInfo, Priority_ As Boolean)
                SQLtext = _SQLtext
                Quick = _Quick
                InfinityStack = _InfinityStack
                LogToBusiness = _LogToBusiness
                LogPaymentType = _LogPaymentType
                ReceiptObj = ReceiptObj_
                Priority = Priority_
            End Sub
        End Class

        Friend Class UsersStatusesInfo
            Friend StatusName As String = ""
            ''' <summary>
            ''' This random initial color never lasts, because the constructor overwrites it with
            ''' StatusColor_.
            ''' </summary>
            Friend StatusColor As Integer = GetRNDColor(CInt(Rnd() * 100)).ToArgb
            Public GUID As Long
            Public Sub New(GUID_ As Long, StatusName_ As String, StatusColor_ As Integer)
                ' The threshold here is 10000, not 9999, so 9999 is replaced in this class but
                ' kept in StockTypeInfo and Fields. The replacement length comes from
                ' API_Engine_Version.
                If GUID_ < 10000 Then
                    GUID = GetRandomString(API_Engine_Version, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Else
                    GUID = GUID_
                End If
                StatusName = StatusName_
                StatusColor = StatusColor_
            End Sub
        End Class

        Partial Friend Class MoneyAccountInfo
            Friend Property GUID As Long
                Get
                    Return _GUID
                End Get
                Set(value As Long)
                    ' Any value of 0 or more is replaced by the negation of 15 random digits,
                    ' while negative values are stored as given. For example, assigning 5 stores a
                    ' negative random number, and assigning -42 stores -42.
                    If value >= 0 Then
                        _GUID = -CLng(GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                    Else
                        _GUID = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Holds the raw balance. Reading or setting _Money directly bypasses MoneyLock, the
            ''' trigger, the send and the unblock scan.
            ''' </summary>
            Friend Property _Money As Decimal

            Friend Property Money As Decimal
                Get
                    ' Reads take the same lock as writes, so a reader never sees a balance that a
                    ' concurrent set is still working on.
                    SyncLock MoneyLock
                        Return _Money
                    End SyncLock
                End Get
                Set(value As Decimal)
                    Try
                        ' The whole update runs inside MoneyLock, including the trigger, the send
                        ' and the user scan. Concurrent sets are therefore serialized, and readers
                        ' wait until the scan ends.
                        SyncLock MoneyLock
                            ' Assigning the current value does nothing: no trigger, no send and no
                            ' unblock checks.
                            If _Money <> value Then

                                ' The change is computed before _Money is overwritten and is
                                ' rounded to 2 decimals. For example, going from 10 to 12.50 gives
                                ' 2.50. Going from 10 to 10.004 gives 0.00, which still triggers
                                ' and sends but skips the user scan.
                                Dim AddMoney As Decimal = Math.Round(value - _Money, 2)
                                ' A failure in the trigger or the send is logged here and does not
                                ' prevent the unblock step below.
                                Try
                                    _Money = value
                                    Trigger_MoneyAccReplanish(Me)
                                    SendMoneyAccInfo(Me)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                Try
                                    ' Only increases of at least 0.01 lead to unblock checks.
                                    ' Decreases and changes that round below a cent skip the scan.
                                    If AddMoney >= 0.01 Then
                                        For i = UsersArray.Count - 1 To 0 Step -1
                                            Dim User As User = UsersArray(i)
                                            ' This compares the user's MoneyAccount with this
                                            ' account's GUID; only users of this account are
                                            ' examined.
                                            If User.Billing.MoneyAccount = Me.GUID = True Then
                                                ' A user qualifies if its billing, or any of its
                                                ' current services, has BlockedWithNoMoney set. The
                                                ' inner loop stops at the first such service.
                                                Dim NeedBlock As Boolean = User.Billing.BlockedWithNoMoney
                                                If NeedBlock = False Then
                                                    For j = User.Billing.CurServices.Count - 1 To 0 Step -1
                                                        Dim CurService = User.Billing.CurServices(j)
                                                        If CurService.BlockedWithNoMoney = True Then
                                                            NeedBlock = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If

                                                ' AddCheckUnblock is called while MoneyLock is still
                                                ' held.
                                                If NeedBlock = True Then AddCheckUnblock(User)
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            End If
                        End SyncLock
                    Catch ex As Exception
                        ' Anything that escapes the inner handlers, such as a failure while taking
                        ' the lock, is logged here, and the setter returns normally.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End Set
            End Property

        End Class
End Class
End Namespace
