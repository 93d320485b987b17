' Holds the settings of one SMS sending card or gateway: its identity, balance, credentials, card
' type, USB port and channel, and the options used by the HTTP sender such as headers, basic auth
' and the success condition. The Name, GUID and SenderName properties add logic on top of plain
' storage. The constructor assigns through them, so the upper-case name copy and the GUID rule
' apply from creation.
Namespace ZentaLia
Friend Class SMSCardsInfo
    ''' <summary>
    ''' Upper-case copy of Name, refreshed only by the Name setter; writing this field directly
    ''' leaves it out of step with Name.
    ''' </summary>
    Friend CardNameUP As String = ""
    Private _Name As String = ""
    Private _GUID As Int64 = 0
    Friend _SenderName As String = ""

    Friend Property NotAlive As Boolean = False
    Friend ID As String
    Friend Ballance As Int64, PinCode As String = "", LastCheckAlive As DateTime = DateTime.MinValue, CardType As SMScard = SMScard.smspilot_ru, Password As String = "", Password2 As String = ""
    Private _TikID As Int64 = 0
    Friend USB_PORT As String = "", IsDefault As Boolean = False, Channel As Integer = -1
    Private _Active As Boolean = True


    'Для HTTP SMS sender
    Friend POST_Query As String = ""
    Friend UseBasicAuth As Boolean = False
    Friend HTTP_Headers As New List(Of HTTP_Header_Info)
    Friend Class HTTP_Header_Info
        Friend Name As String = ""
        Friend Value As String = ""

        Sub New(Name_ As String, Value_ As String)
            Name = Name_
            Value = Value_
        End Sub
    End Class
    Friend HTTP_Basic_Login As String = ""
    Friend HTTP_Basic_Password As String = ""
    Friend SuccessСondition As String = ""
    Friend PaySize As Single = 0
    Friend UserAgent As String = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36"
    Friend Content As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.URLENCODE

    ''' <summary>Ид карты в системе (Номер телефона, WPOS и тд)</summary>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            ' Name must not be Nothing here, since ToUpper is called on the value.
            CardNameUP = value.ToUpper
        End Set
    End Property
    ''' <summary>Внутренний индефикатор в приложении</summary>
    Public Property GUID As Int64
        Get
            Return _GUID
        End Get
        Set(value As Int64)
            ' Values below 10000 are replaced: e.g. 0 or 9999 yields a new number from
            ' GetRandomString called with length 14 and the digits 0–9, while 10000 is kept as is.
            If value < 10000 Then
                _GUID = GetRandomString(14, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Else
                _GUID = value
            End If
        End Set
    End Property
    ''' <summary>Имя отправителя SMS</summary>
    Friend Property SenderName As String
        Get
            ' Empty or whitespace-only values, e.g. "  ", fall back to the global sender name from
            ' MyParams; the stored field keeps the blank.
            If _SenderName.Trim.Length = 0 Then Return MyParams.SMSInformer.SMSSenderName
            Return _SenderName
        End Get
        Set(value As String)
            _SenderName = value
        End Set
    End Property

    Friend Property TikID As Int64
        Get
            Return _TikID
        End Get
        Set(value As Int64)
            _TikID = value
        End Set
    End Property
    Friend Property Active As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            _Active = value
        End Set
    End Property
    Public Sub New(CardName_ As String, ID_ As String, Ballance_ As Int64, CardType_ As SMScard, Password_ As String, TikID_ As Int64, USB_PORT_ As String, Password2_ As String, GUID_ As Int64, IsDefault_ As Boolean, _Channel As Integer, UseBasicAuth_ As Boolean, HTTP_Headers_ As List(Of HTTP_Header_Info), HTTP_Basic_Login_ As String, HTTP_Basic_Password_ As String)
        Name = CardName_
        ID = ID_
        Ballance = Ballance_
        CardType = CardType_
        Password = Password_
        Password2 = Password2_
        TikID = TikID_
        USB_PORT = USB_PORT_
        GUID = GUID_
        IsDefault = IsDefault_
        Channel = _Channel
        UseBasicAuth = UseBasicAuth_
        ' Stores the caller's list reference rather than a copy, replacing the empty default list.
        HTTP_Headers = HTTP_Headers_
        HTTP_Basic_Login = HTTP_Basic_Login_
        HTTP_Basic_Password = HTTP_Basic_Password_
    End Sub
End Class

End Namespace
