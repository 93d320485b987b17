' Nested data classes for Settings: money accounts, live agent, terminal and PHP-terminal
' connections, SMS templates and outgoing SMS, trigger queue entries, web branding paths, payment
' discount and bonus rules, and telnet/SSH endpoints. The three connection classes take the peer
' address from their TcpClient's remote endpoint when they are built. SMS_SEND_INFO,
' TimelyPaymentDiscountInfo, BonusInfo and TelnetConnectionInfo share one GUID setter rule: any
' value below 10000 is replaced by one from GetRandomString. TelnetConnectionInfo can start its
' own background worker thread in the constructor, and Dispose stops it.
Imports System.Threading
Imports MikroTikHomeSpot
Imports Renci.SshNet
Imports MySqlConnector
Imports System.Text
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Net.Sockets

Namespace ZentaLia
Partial Class Settings
#Region "Settings types"
    Partial Class MoneyAccountInfo
        Friend Name As String = ""
        Private _GUID As Long = 0
        Friend Comment As String = ""
        Private ReadOnly MoneyLock As New Object
        Friend Credit As Single = 0
        Friend tmpRecomendedPay As Single = 0
        Private _RecomendedPay As Single = 0
        Friend PlannedMoney2 As Single = 0
        Friend FindedPlannedMoney2 As Boolean = False
        Friend ScheduledPaying As New List(Of User.BillingInfo.ScheduledPayingInfo)

        ''' <summary>
        ''' Writes the _RecomendedPay field directly rather than the property, so building an
        ''' account never triggers SendMoneyAccInfo.
        ''' </summary>
        Public Sub New(ByVal GUID_ As Long, ByVal Name_ As String, ByVal Comment_ As String, ByVal Money_ As Decimal, ByVal ScheduledPaying_ As List(Of User.BillingInfo.ScheduledPayingInfo), ByVal RecomendedPay As Single)
            GUID = GUID_
            Me.Name = Name_
            Me.Comment = Comment_
            _Money = Money_
            Me.ScheduledPaying = ScheduledPaying_
            _RecomendedPay = RecomendedPay
        End Sub
        Friend Property RecomendedPay As Single
            Get
                Return _RecomendedPay
            End Get
            Set(value As Single)
                ' The new value is stored before SendMoneyAccInfo runs, so a failed send still
                ' keeps the change; any exception is logged and never reaches the caller.
                Try
                    ' Assigning the same value again is a no-op, so repeated sets do not resend
                    ' the account info.
                    If value <> _RecomendedPay Then
                        _RecomendedPay = value
                        SendMoneyAccInfo(Me)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property
    End Class

    Friend Class ConnectedAgentInfo
        Friend Tclient As System.Net.Sockets.TcpClient
        Friend IP_INT As Integer = 0
        Friend MyGUID As String = ""
        Friend MyShortGUID As Long = 0
        Friend Usr As User
        Friend LastPingTime As Date = Now
        Friend BadPingCount As Integer = 0
        Friend MSGtoSend As New List(Of String)
        Friend PrevStatusON As Boolean = False
        Friend Crp As New Crypto
        Friend Crypted As Boolean = False

        Public Sub New(ByVal Tclient_ As System.Net.Sockets.TcpClient, ByVal MyGUID_ As String)
            Tclient = Tclient_
            MyGUID = MyGUID_
            IP_INT = ConvertIPtoINT(Tclient.Client.RemoteEndPoint.ToString.Split(":")(0))
        End Sub
    End Class


    Friend Class ConnectedPHPTerminalInfo
        Friend Tclient As TcpClient
        Friend Property GUID As Long = 0
        Friend Property IP_INT As Integer = 0
        Friend IP As String = ""
        Friend ParentCashierGUID As Long = 0
        Friend LastPingTime As Date = Now
        Friend OutBuffer As New StringBuilder

        Public Sub New(Tclient_ As TcpClient, GUID_ As Long)
            Tclient = Tclient_
            GUID = GUID_
            ' A Nothing client is accepted: IP then stays "" and IP_INT stays 0.
            If Not IsNothing(Tclient) Then
                IP = Tclient.Client.RemoteEndPoint.ToString.Split(":")(0)
                IP_INT = ConvertIPtoINT(IP)
            End If
        End Sub
        Friend OutCounter As Integer = 0
    End Class

    Friend Class ConnectedTerminalInfo
        Friend Tclient As TcpClient
        Friend CMD_Stack As New List(Of ActionCommand)
        Friend LastSendedDirectMessages As Date = Now
        Friend Property TerminalGUID As Long = 0
        Friend Property IP_INT As Integer = 0
        Friend IP As String = ""
        Friend LastPingTime As Date = Now
        Friend LastPingTime2 As Date = Now
        Friend LastSendMTStateTime As Date = Now
        ''' <summary>
        ''' Starts at Date.MaxValue, so a check such as Now &gt; EndUsersSendEnded stays false until
        ''' a real time is assigned; MarkedToRemove below works the same way.
        ''' </summary>
        Friend EndUsersSendEnded As Date = Date.MaxValue
        Friend BadPingCount As Integer = 0
        Friend MSGtoSend As New List(Of String)
        Friend HandShake As Boolean = False
        Friend GoodLogin As Boolean = False
        Friend MaxPacketLen As Long = 9999999
        Friend MarkedToRemove As Date = Date.MaxValue
        ''' <summary>
        ''' Starts at Date.MinValue, so a check such as Now &gt; ManyWaiters is true until a real
        ''' time is assigned; NoWaiters and HelloTime work the same way.
        ''' </summary>
        Friend ManyWaiters As Date = Date.MinValue
        Friend NoWaiters As Date = Date.MinValue
        ''' <summary>
        ''' -1 is below any GUID that the generating setters in this file would store, since those
        ''' keep only values of 10000 or more.
        ''' </summary>
        Friend LastRefreshGUID As Long = -1
        Friend NowSendingUsers As Boolean = False
        Friend FirstUsersSended As Boolean = False
        Friend Crp As Crypto
        ''' <summary>
        ''' Declared with upper bound 0, so each of these three arrays starts with exactly one
        ''' element, holding 0.
        ''' </summary>
        Friend UsrStr(0) As Integer
        Friend UsrStr2(0) As Integer
        Friend UsrStr3(0) As Integer
        Friend HelloTime As Date = Date.MinValue
        Friend PingTime As Single = 0
        Friend NewMode As Boolean = False
        Friend ForceNewMode As Boolean = False
        Friend InformedAboutNewMode As Boolean = False
        Friend LastFullRefresh As Date = Now
        Friend ReadOnly NetworkLock As New Object
        Friend ConnectTime As Date = Date.MinValue
        Friend ParentCashierGUID As Long = 0
        Private _ParentCashier As CashierInfo = Nothing
        Friend SMSConfigChanged As Boolean = False
        Friend NewClientsGUID As New List(Of User)
        Friend NowSendCoreFile As Boolean = False
        Friend NeedSendLen As Boolean = True
        Friend ActiveActions As New List(Of Core_Base.TerminalActiveActionsInfo)
        Friend GlobalCurUsr As New GlobalCurUsrInfo
        Friend ConnectionType As ConnectionTypeInfo = ConnectionTypeInfo.Unknown

        Friend ReadOnly Property ParentCashier As CashierInfo
            Get
                ' Looks the cashier up lazily on first read and caches it. A Nothing result is
                ' retried on every read. A found cashier is kept even if ParentCashierGUID is
                ' later changed.
                If IsNothing(_ParentCashier) Then _ParentCashier = FindCashierIndexFromGUID(ParentCashierGUID)
                Return _ParentCashier
            End Get
        End Property

        Public Sub New(Tclient_ As TcpClient, GUID_ As Long)
            Tclient = Tclient_
            TerminalGUID = GUID_
            ' Same endpoint parsing as the agent class, but skipped when no client is given.
            If Not IsNothing(Tclient_) Then
                IP = Tclient.Client.RemoteEndPoint.ToString.Split(":")(0)
                IP_INT = ConvertIPtoINT(IP)
            End If
        End Sub

        ''' <summary>
        ''' One queued send for a terminal, held either as text in CMD or as raw bytes in
        ''' byteCMD/byteCMD2.
        ''' </summary>
        Friend Class ActionCommand
            Friend CMD As String = ""
            ''' <summary>
            ''' A bound of -1 gives zero-length arrays, so the text constructor leaves both byte
            ''' payloads empty rather than Nothing.
            ''' </summary>
            Friend byteCMD(-1) As Byte
            Friend byteCMD2(-1) As Byte
            Friend ActionType As ActionTypeInfo
            Friend DstGUID As Long = -1
            Friend NeedFlush As Boolean = False

            Public Sub New(CMD_ As String, ActionType_ As ActionTypeInfo, DstGUID_ As Long, Optional NeedFlush_ As Boolean = False)
                CMD = CMD_
                ActionType = ActionType_
                DstGUID = DstGUID_
                NeedFlush = NeedFlush_
            End Sub
            ''' <summary>
            ''' The byte form sets CMD to Nothing and leaves NeedFlush False, so CMD Is Nothing
            ''' tells the two forms apart.
            ''' </summary>
            Public Sub New(byteCMD_ As Byte(), byteCMD2_ As Byte(), ActionType_ As ActionTypeInfo, DstGUID_ As Long)
                byteCMD = byteCMD_
                byteCMD2 = byteCMD2_
                CMD = Nothing
                ActionType = ActionType_
                DstGUID = DstGUID_
            End Sub

            Friend Enum ActionTypeInfo As Integer
                Unknown = -1
                UserUpdate = 0
                Waiter = 1
                Alert = 2
            End Enum
        End Class

        Friend Class GlobalCurUsrInfo
            Friend Usr As User
            Friend WaiterGUID As Long = 0
        End Class

        Friend Enum ConnectionTypeInfo As Integer
            Unknown = -1
            MikroREMOTE = 0
            WEB_Admin = 1
            API_Engine = 2
            PHP_API = 3
        End Enum
    End Class

    Friend Class SMS_TemplateInfo
        Friend Id As Integer = 0
        Friend Text As String = ""
        Public Sub New(_Id As Integer, _Text As String)
            Id = _Id
            Text = _Text
        End Sub
    End Class

    Friend Class TriggerActionInfo
        Friend Usr As User
        Friend Action As TriggerAction
        Friend Objects As Object()
        ''' <summary>
        ''' Extra arguments are gathered by ParamArray; with none passed, Objects is an empty array,
        ''' not Nothing.
        ''' </summary>
        Public Sub New(Usr_ As User, Action_ As TriggerAction, ParamArray Objects_ As Object())
            Usr = Usr_
            Action = Action_
            Objects = Objects_
        End Sub
    End Class

    Friend Class TriggerStackInfo
        Friend TriggerGUID As Long = 0
        Friend Usr As User
        Friend ObjType As ScritStackObjectType
        Friend Property ObjGUID As Long = 0
        Friend Property Others As Object = Nothing
        Friend Property Others2 As Object = Nothing

        Public Sub New(TriggerGUID_ As Long, Usr_ As User, ObjType_ As ScritStackObjectType, ObjGUID_ As Long, Optional Others_ As Object = Nothing, Optional Others2_ As Object = Nothing)
            TriggerGUID = TriggerGUID_
            Usr = Usr_
            ObjType = ObjType_
            ObjGUID = ObjGUID_
            Others = Others_
            Others2 = Others2_
        End Sub
    End Class

    Friend Class WebPersonalizeInfo
        Friend MainImg As String = ""
        Friend LogonImg As String = ""
        Friend Favicon As String = ""
        Friend StyleFile As String = ""
        Friend TemplateDef As String = ""
        Friend TemplateClear As String = ""
        Friend StaticPages As String = ""
        Friend OtherPath As String = ""
        Friend UseWebPersonalize As Boolean = False

        Public Sub New(MainImg_ As String, LogonImg_ As String, StyleFile_ As String, TemplateDef_ As String, TemplateClear_ As String, StaticPages_ As String, UseWebPersonalize_ As Boolean, OtherPath_ As String, Favicon_ As String)
            MainImg = MainImg_
            LogonImg = LogonImg_
            Favicon = Favicon_
            StyleFile = StyleFile_
            TemplateDef = TemplateDef_
            TemplateClear = TemplateClear_
            StaticPages = StaticPages_
            OtherPath = OtherPath_
            UseWebPersonalize = UseWebPersonalize_
        End Sub
        ''' <summary>
        ''' Leaves every path empty and UseWebPersonalize False.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class

    Friend Class SMS_SEND_INFO
        Friend Text As String = ""
        Friend Usr As User
        Friend SMSNumber As Integer = -1
        Friend Tel As String = ""
        Friend FreeSMS As Boolean = False
        Friend SendTime As Date = Date.MinValue
        Friend Forced As Boolean = False
        Friend IsError As Boolean
        Friend ErrorCount As Integer = 0
        Friend SendWithCard As Integer = -1
        Friend AfterDelayedPay As Boolean = False
        Friend OnlyToMessangers As Boolean = False
        Friend ReplyToEmail As Boolean = False
        Friend ReplyToAgent As Boolean = False

        ''' <summary>
        ''' Reads and writes the GUID_ field declared after this property.
        ''' </summary>
        Public Property GUID As Long
            Get
                Return GUID_
            End Get
            Set(value As Long)
                ' Zero, negatives and anything up to 9999 are swapped for a fresh value from
                ' GetRandomString, converted implicitly to Long; e.g. passing 0 yields a generated
                ' GUID, while 123456 is kept.
                If value < 10000 Then
                    GUID_ = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Else
                    GUID_ = value
                End If
            End Set
        End Property
        Private GUID_ As Long = 0

        Public Sub New(ByVal _GUID As Long, ByVal Text_ As String, ByVal Usr_ As User, ByVal SMSNumber_ As Integer, ByVal Tel_ As String, ByVal FreeSMS_ As Boolean, ByVal SendTime_ As Date, Forced_ As Boolean, SendWithCard_ As Integer, ByVal OnlyToMessangers_ As Boolean, Optional ByVal ReplyToEmail_ As Boolean = False, Optional ByVal ReplyToAgent_ As Boolean = False)
            Text = Text_
            Usr = Usr_
            SMSNumber = SMSNumber_
            Tel = Tel_
            FreeSMS = FreeSMS_
            SendTime = SendTime_
            Me.Forced = Forced_
            Me.SendWithCard = SendWithCard_
            Me.OnlyToMessangers = OnlyToMessangers_
            Me.ReplyToEmail = ReplyToEmail_
            Me.ReplyToAgent = ReplyToAgent_
            ' GUID is assigned last, through the property, so a low _GUID gets a generated value.
            GUID = _GUID
        End Sub
    End Class

    Friend Class TimelyPaymentDiscountInfo
        Friend DiscountStepSize As Single = 0
        Friend DiscountMaxSize As Single = 0
        Friend DiscountType As DiscountTypeInfo = DiscountTypeInfo.FromPercent
        Friend LinkedGUIDs As New List(Of Long)
        Friend UseDayDiscount As Boolean = True
        Friend SaveDiscountAtTariffChange As Boolean = False
        Friend _GUID As Long = 0

        Public Sub New(DiscountStepSize_ As Single, DiscountMaxSize_ As Single, GUID_ As Long, DiscountType_ As DiscountTypeInfo, _LinkedGUIDs As List(Of Long), UseDayDiscount_ As Boolean, _SaveDiscountAtTariffChange As Boolean)
            DiscountStepSize = DiscountStepSize_
            DiscountMaxSize = DiscountMaxSize_
            ' Goes through the GUID property, so a GUID_ below 10000 is replaced by a generated
            ' value.
            GUID = GUID_
            DiscountType = DiscountType_
            ' Copies the elements into this object's own list, so later edits to the caller's list
            ' do not affect it; passing Nothing makes AddRange throw.
            LinkedGUIDs.AddRange(_LinkedGUIDs)
            UseDayDiscount = UseDayDiscount_
            SaveDiscountAtTariffChange = _SaveDiscountAtTariffChange
        End Sub
        ''' <summary>
        ''' Same rule as SMS_SEND_INFO.GUID: values below 10000 are replaced by a generated one,
        ''' larger values are stored as given.
        ''' </summary>
        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Else
                    _GUID = value
                End If
            End Set
        End Property

        Public Enum DiscountTypeInfo As Integer
            FromCash = 0
            FromPercent = 1
        End Enum
    End Class

    Friend Class BonusInfo
        Implements ICloneable
        Friend PaySize As Single = 0
        Friend CurPaySize As Single = 0
        Friend BonusSize As Single = 0
        Friend CurBonusSize As Single = 0
        Friend BonusType As BonusTypeInfo = BonusTypeInfo.FromPaySize
        Friend BonusSizeType As BonusTypeInfo = BonusTypeInfo.FromPercent
        Friend LinkedGUIDs As New List(Of Long)
        Friend _GUID As Long = 0

        Public Sub New(PaySize_ As Single, BonusSize_ As Single, GUID_ As Long, BonusType_ As BonusTypeInfo, BonusSizeType_ As BonusTypeInfo, _LinkedGUIDs As List(Of Long))
            PaySize = PaySize_
            BonusSize = BonusSize_
            ' As in TimelyPaymentDiscountInfo, the GUID property replaces values below 10000.
            GUID = GUID_
            BonusType = BonusType_
            BonusSizeType = BonusSizeType_
            ' Copies the linked GUIDs into this object's list rather than keeping the caller's
            ' list.
            LinkedGUIDs.AddRange(_LinkedGUIDs)
        End Sub
        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Else
                    _GUID = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' MemberwiseClone is shallow: the copy gets its own numeric fields, but it shares the same
        ''' LinkedGUIDs list object with the original.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return MyBase.MemberwiseClone()
        End Function

        Public Enum BonusTypeInfo As Integer
            FromPaySize = 0
            FromPercent = 1
        End Enum
    End Class

    Friend Class TelnetConnectionInfo
        ''' <summary>
        ''' Same GUID rule as the other classes here: values below 10000 become a generated value.
        ''' </summary>
        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Else
                    _GUID = value
                End If
            End Set
        End Property
        Friend _GUID As Long = 0
        Public Name As String = ""
        Friend IP As String = ""
        ''' <summary>
        ''' 23 is the standard telnet port; the constructor always overwrites it with Port_.
        ''' </summary>
        Friend Port As Integer = 23
        Friend Login As String = ""
        Friend Pass As String = ""
        Friend Comment As String = ""
        Friend TelnetBG As TelnetWorker
        Friend Enabled As Boolean = True
        Friend Connected As Boolean
        Friend IsSSH As Boolean = False
        Friend Timeout As Integer = 10

        Public Sub New(IP_ As String, Port_ As Integer, Login_ As String, Pass_ As String, GUID_ As Long, Comment_ As String, Enabled_ As Boolean, Name_ As String, CreateThread As Boolean, IsSSH_ As Boolean, Timeout_ As Integer)
            IP = IP_
            Port = Port_
            Login = Login_
            Pass = Pass_
            Comment = Comment_
            ' Set through the property, so a GUID_ below 10000 is replaced before the worker can
            ' start.
            GUID = GUID_
            Enabled = Enabled_
            Name = Name_
            IsSSH = IsSSH_
            Timeout = Timeout_
            ' The worker is created and started only when CreateThread is True; otherwise TelnetBG
            ' stays Nothing until someone assigns it.
            If CreateThread Then
                TelnetBG = New TelnetWorker(Me)
                StartTelnetThread()
            End If
        End Sub

        ''' <summary>
        ''' Needs TelnetBG to be set. If it is Nothing, the resulting exception is caught and
        ''' logged, and no thread starts.
        ''' </summary>
        Friend Sub StartTelnetThread()
            Try
                TelnetBG.MyThread = New Thread(AddressOf TelnetBG.Go)
                Try
                    ' A four-character random suffix from GetRandomString is added to the thread
                    ' name; a failure while naming is ignored so the thread still starts.
                    TelnetBG.MyThread.Name = "Telnet_Connector_" & GetRandomString(4, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Catch ex2 As Exception
                End Try
                ' The apartment state is set before Start because .NET does not allow changing it
                ' once the thread is running.
                Core_Unix.WinSetApartmentState(TelnetBG.MyThread, ApartmentState.STA)
                TelnetBG.MyThread.Start()
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Stops the worker thread and drops the references to it. Any exception is swallowed,
        ''' including the one raised when TelnetBG is Nothing.
        ''' </summary>
        Friend Sub Dispose()
            Try
                ' Only a worker whose thread exists is torn down; if MyThread is Nothing, TelnetBG
                ' is left as it is.
                If Not IsNothing(TelnetBG.MyThread) Then
                    ' Abort is called first and Interrupt second. If Abort throws, the catch skips
                    ' Interrupt and the two lines that clear the references.
                    TelnetBG.MyThread.Abort()
                    TelnetBG.MyThread.Interrupt()
                    TelnetBG.MyThread = Nothing
                    TelnetBG = Nothing
                End If
            Catch ex As Exception
            End Try
        End Sub
    End Class
#End Region

End Class
End Namespace
