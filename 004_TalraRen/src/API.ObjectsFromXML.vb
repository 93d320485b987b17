' Rebuilds configuration objects from XML nodes: billing services, LAN interfaces, custom fields,
' scheduled scripts, Telnet/SSH connections, IP pools and named text blobs. Each parser reads
' attributes by name and keeps a built-in default whenever an attribute is absent. It leans on
' Visual Basic's implicit conversion to turn attribute text into numbers, Booleans and enum
' values, then builds the object, in most cases handing it the shared API_BG instance. Every
' parser catches any exception, reports it through Core.ErrorToLog and returns Nothing, so callers
' must check each result for Nothing before using it.
Imports TalraRen.Crypto
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports TikSharp

Partial Public Class API


#Region "Methods"

#Region "Parsers for Import Objects"

    ''' <summary>
    ''' Builds a Service from a service node in two stages. It first collects every recognised
    ''' attribute into locals with defaults, then creates the Service and attaches an info object
    ''' that depends on the service type. Malformed text in any attribute, such as "abc" for a Long,
    ''' throws inside the Try, so the whole service is logged and Nothing is returned rather than a
    ''' partly filled object.
    ''' </summary>
    Friend Function GetServiceFromXML(ByVal Service_Node As System.Xml.XmlNode) As Service
            Dim _SName As String = ""
            Dim _SGUID As String = ""
            Dim _SType As ServiceTypeInfo = ServiceTypeInfo.Standard
        Dim _StartDate As Boolean = False
        Dim _isExpired As Boolean = False
        Dim _isDisabled As Boolean = False
        ' Both money values are kept as text. The Integer default 0 becomes the string "0", and
        ' whatever the attribute holds is passed on unparsed, apart from the separator swap below.
        Dim _PaySize As String = 0
        Dim _StartCost As String = 0
            Dim ShutdownType As Integer = 0
            Dim ShutdownTime As DateTime = Nothing
            Dim GetoutAfterPeriod As Integer = 1
            Dim IsVisible As Boolean = True
        Dim UseTelnet As Boolean = False
        Dim TelnetConnection As Long = 0
        Dim OnCommands As String = ""
        Dim OffCommands As String = ""
        Dim UseScript As Boolean = False
        Dim LinkedOnScriptGUID As Long = 0
        Dim LinkedOffScriptGUID As Long = 0
        Dim LinkedGUIDs As String = ""
        Dim LinkedGUIDsList As New List(Of Long)
        Dim PaysLimit As Integer = 12
        Dim DisableOnStopClient As Boolean = False
        Dim lServiceComment As String = ""
        Dim lDayOrMonth As Integer = 0
        Dim _ServiceFeeDay As Integer = 1
        Dim _PartFee As Boolean = True
        Dim _PayTime As TurboPaymentType = TurboPaymentType.PrePayment
        Dim _RootService As Long = 0
        Dim _RootService2 As String = ""
        Dim _serviceGUIDs2 As New List(Of Long)
        Dim Tag As String = ""
        Dim _PayIfStopped As Boolean = False
        Dim _IsTVService As Integer = 0
        Dim _AfterDisablePrintToLog As Boolean = True
        Dim _LinkedToTiksGUIDs As New List(Of Long)
        Dim _FeeAfterNpays As Integer = 0
        Dim _PeriodLen As Integer = 30
        Dim _AutoRecalculate As Boolean = True
        Dim _OneStartPerClinet As Boolean = False
        Dim _UsePools As Boolean = False
        Dim _LinkedPoolGUID As Long = 0
        Dim _LinkedPoolGUID2 As Long = 0

        Try

            ' GetNamedItem returns Nothing for a missing attribute, so the guard keeps the default
            ' declared above. When the attribute is present, its text is converted implicitly to
            ' the local's type, for example "30" to Integer or "True" to Boolean.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceName")) Then _SName = Service_Node.Attributes.GetNamedItem("ServiceName").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Comment")) Then lServiceComment = Service_Node.Attributes.GetNamedItem("Comment").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceGUID")) Then _SGUID = Service_Node.Attributes.GetNamedItem("ServiceGUID").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("RootService")) Then _RootService = Service_Node.Attributes.GetNamedItem("RootService").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("RootService2")) Then _RootService2 = Service_Node.Attributes.GetNamedItem("RootService2").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Tag")) Then Tag = Service_Node.Attributes.GetNamedItem("Tag").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("FeeAfterNpays")) Then _FeeAfterNpays = Service_Node.Attributes.GetNamedItem("FeeAfterNpays").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PeriodLen")) Then _PeriodLen = Service_Node.Attributes.GetNamedItem("PeriodLen").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("AutoRecalculate")) Then _AutoRecalculate = Service_Node.Attributes.GetNamedItem("AutoRecalculate").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("AfterDisablePrintToLog")) Then _AfterDisablePrintToLog = Service_Node.Attributes.GetNamedItem("AfterDisablePrintToLog").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OneStartPerClinet")) Then _OneStartPerClinet = Service_Node.Attributes.GetNamedItem("OneStartPerClinet").Value

            ' Every occurrence of Core.BadDecimalSeparator is replaced with
            ' Core.GoodDecimalSeparator. This means the stored text always uses the one separator
            ' that the info object receives.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("StartCost")) Then _StartCost = Service_Node.Attributes.GetNamedItem("StartCost").Value.Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PaySize")) Then _PaySize = Service_Node.Attributes.GetNamedItem("PaySize").Value.Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            ' ServiceType is converted from text to the ServiceTypeInfo enum. The attribute must
            ' therefore hold text that converts to a number, and any other text throws and fails
            ' the whole parse.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceType")) Then _SType = Service_Node.Attributes.GetNamedItem("ServiceType").Value
            ' The PayAfterDay2 attribute fills ShutdownType. Further down, that value becomes the
            ' info object's _TarifficationPeriod.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PayAfterDay2")) Then ShutdownType = Service_Node.Attributes.GetNamedItem("PayAfterDay2").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ShutdownTime")) Then ShutdownTime = Core.DateFromBinary(Service_Node.Attributes.GetNamedItem("ShutdownTime").Value)
            ' The Attributes("name") indexer also yields Nothing for a missing attribute. These
            ' guards therefore behave the same as the GetNamedItem form above.
            If Not IsNothing(Service_Node.Attributes("GetoutAfterPeriod")) Then GetoutAfterPeriod = Service_Node.Attributes("GetoutAfterPeriod").Value
            If Not IsNothing(Service_Node.Attributes("PaysLimit")) Then PaysLimit = Service_Node.Attributes("PaysLimit").Value
            If Not IsNothing(Service_Node.Attributes("DisableOnStopClient")) Then DisableOnStopClient = Service_Node.Attributes("DisableOnStopClient").Value
            If Not IsNothing(Service_Node.Attributes("IsVisible")) Then IsVisible = Service_Node.Attributes("IsVisible").Value
            If Not IsNothing(Service_Node.Attributes("DayOrMonth2")) Then lDayOrMonth = Service_Node.Attributes("DayOrMonth2").Value
            If Not IsNothing(Service_Node.Attributes("ServiceFeeDate")) Then _ServiceFeeDay = Service_Node.Attributes("ServiceFeeDate").Value
            If Not IsNothing(Service_Node.Attributes("PartFee")) Then _PartFee = Service_Node.Attributes("PartFee").Value
            If Not IsNothing(Service_Node.Attributes("PayTime")) Then _PayTime = Service_Node.Attributes("PayTime").Value
            If Not IsNothing(Service_Node.Attributes("PayIfClientStoped")) Then _PayIfStopped = Service_Node.Attributes("PayIfClientStoped").Value
            If Not IsNothing(Service_Node.Attributes("IsTVService")) Then _IsTVService = Service_Node.Attributes("IsTVService").Value

            If Not IsNothing(Service_Node.Attributes("UseTelnet")) Then UseTelnet = Service_Node.Attributes("UseTelnet").Value
            If Not IsNothing(Service_Node.Attributes("TelnetConnection")) Then TelnetConnection = Service_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(Service_Node.Attributes("OnCommands")) Then OnCommands = Service_Node.Attributes("OnCommands").Value
            If Not IsNothing(Service_Node.Attributes("OffCommands")) Then OffCommands = Service_Node.Attributes("OffCommands").Value
            If Not IsNothing(Service_Node.Attributes("UseScript")) Then UseScript = Service_Node.Attributes("UseScript").Value
            If Not IsNothing(Service_Node.Attributes("LinkedOnScriptGUID")) Then LinkedOnScriptGUID = Service_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(Service_Node.Attributes("LinkedOffScriptGUID")) Then LinkedOffScriptGUID = Service_Node.Attributes("LinkedOffScriptGUID").Value

            If Not IsNothing(Service_Node.Attributes("UsePools")) Then _UsePools = Service_Node.Attributes("UsePools").Value
            If Not IsNothing(Service_Node.Attributes("LinkedPoolGUID")) Then _LinkedPoolGUID = Service_Node.Attributes("LinkedPoolGUID").Value
            If Not IsNothing(Service_Node.Attributes("LinkedPoolGUID2")) Then _LinkedPoolGUID2 = Service_Node.Attributes("LinkedPoolGUID2").Value

            If Not IsNothing(Service_Node.Attributes("LinkedGUIDs")) Then LinkedGUIDs = Service_Node.Attributes("LinkedGUIDs").Value
            ' The list is split on "||" and only numeric pieces are kept. For example, "5||abc||7"
            ' gives [5, 7], and an empty or missing attribute gives an empty list, because
            ' IsNumeric("") is False.
            For Each lLinkedGUID As String In Split(LinkedGUIDs, "||")
                If IsNumeric(lLinkedGUID) Then
                    LinkedGUIDsList.Add(lLinkedGUID)
                End If
            Next
            If Not IsNothing(Service_Node.Attributes("LinkedToTiks")) Then LinkedGUIDs = Service_Node.Attributes("LinkedToTiks").Value
            For Each lLinkedGUID As String In Split(LinkedGUIDs, "||")
                If IsNumeric(lLinkedGUID) Then
                    _LinkedToTiksGUIDs.Add(lLinkedGUID)
                End If
            Next

            ' An empty or non-numeric GUID is replaced with 0, stored as the text "0". This
            ' guarantees the Service constructor receives numeric text.
            If Not IsNumeric(_SGUID) Then _SGUID = 0

            ' RootService2 uses commas rather than "||" as its separator. For example, "3,x,9"
            ' yields [3, 9].
            For Each s As String In Split(_RootService2, ",")
                If IsNumeric(s) Then _serviceGUIDs2.Add(s)
            Next

            ' The Service is created before its info object because InformingServiceInfo takes the
            ' finished service as a constructor argument.
            Dim result2 As New Service(_SGUID, _SName, _SType, API_BG)
            ' The five listed types (Standard, OmegaTV, Smotreshka, TrinitY, TV24h) get a bare
            ' ServiceInfo. None of the billing attributes read above are copied into it.
            If _SType = ServiceTypeInfo.Standard Or _SType = ServiceTypeInfo.OmegaTV Or _SType = ServiceTypeInfo.Smotreshka Or _SType = ServiceTypeInfo.TrinitY Or _SType = ServiceTypeInfo.TV24h Then
                result2._ServiceObject = New Service.ServiceInfo
            Else
                ' Every other type gets an InformingServiceInfo, which receives the billing
                ' settings parsed above: period length, fee day, part-fee flag, payment timing,
                ' cost texts and the two tariffication values.
                Dim serInfo As New Service.InformingServiceInfo(API_BG, result2)
                result2._ServiceObject = serInfo
                serInfo._AfterStopServiceRecalculateBalance = _AutoRecalculate
                serInfo._Comment = lServiceComment
                serInfo._Enabled = IsVisible
                serInfo._FeePeriod = _PeriodLen
                serInfo._PartialFee = _PartFee
                serInfo._PayIfStoped = _PayIfStopped
                serInfo._PaymentType = _PayTime
                serInfo._ServiceFeeDay = _ServiceFeeDay
                serInfo._StartCost = _StartCost
                serInfo._SubscriptionFee = _PaySize
                serInfo._TarifficationMonthPeriod = lDayOrMonth
                serInfo._TarifficationPeriod = ShutdownType
            End If

            Return result2
        Catch ex As Exception
            ' Conversion or construction failures end here. The caller only ever sees Nothing, and
            ' the details are available only in the log.
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a LANInterface from an interface node. Bandwidth caps, flags, gateway settings and
    ''' the owning MikroTik are read first, and then the time-billing schedule is parsed onto the
    ''' finished object.
    ''' </summary>
    Friend Function GetInterfaceFromXML(ByVal Interface_Node As System.Xml.XmlNode) As LANInterface
        Try
            Dim Interface_Name As String = ""
            Dim Interface_GUID As Long = 0
            Dim Interface_ParentMikroTikGUID As Long = 0
            Dim TopRx As Long = 0
            Dim TopTx As Long = 0
            ' Unlike services, interfaces default to not visible when the IsVisible attribute is
            ' missing.
            Dim IsVisible As Boolean = False
            Dim IsWAN As Boolean = False
            Dim TmBillData As String = ""
            Dim UseTimeBilling As Boolean = False
            Dim iGatewayOption As Integer = 0
            Dim _GatewayIP As String = ""


            If Not IsNothing(Interface_Node.Attributes("InterfaceName")) Then
                Interface_Name = Interface_Node.Attributes("InterfaceName").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("TopRx")) Then
                TopRx = Interface_Node.Attributes("TopRx").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("TopTx")) Then
                TopTx = Interface_Node.Attributes("TopTx").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("IsWAN")) Then
                IsWAN = Interface_Node.Attributes("IsWAN").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("IsVisible")) Then
                IsVisible = Interface_Node.Attributes("IsVisible").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("TimeBillingData")) Then
                TmBillData = Interface_Node.Attributes("TimeBillingData").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("UseTimeBilling")) Then
                UseTimeBilling = Interface_Node.Attributes("UseTimeBilling").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("GUID")) Then
                Interface_GUID = Interface_Node.Attributes("GUID").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("ParentMikroTikGUID")) Then
                Interface_ParentMikroTikGUID = Interface_Node.Attributes("ParentMikroTikGUID").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("GatewayIP")) Then
                _GatewayIP = Interface_Node.Attributes("GatewayIP").Value
            End If
            If Not IsNothing(Interface_Node.Attributes("GatewayOption")) Then
                iGatewayOption = Interface_Node.Attributes("GatewayOption").Value
            End If

#Region "TimeBill"
            ' The constructor does not receive the raw parent GUID. It receives whatever
            ' FindMikroTikIndexFromGUID returns for that GUID, which is how the link to the owning
            ' device is resolved.
            Dim Interface_Info As New LANInterface(Interface_Name, TopRx, TopTx, IsWAN, IsVisible, UseTimeBilling, Interface_GUID, FindMikroTikIndexFromGUID(Interface_ParentMikroTikGUID), iGatewayOption, _GatewayIP, API_BG)
            ' The schedule is parsed only after construction because GetTimeBill3 takes the
            ' interface itself together with the raw TimeBillingData text. An absent attribute
            ' passes an empty string.
            Interface_Info._SpeedAndTimeIntervals = GetTimeBill3(Interface_Info, TmBillData)
#End Region

            Return Interface_Info
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a Fields definition from its GUID, name, type and action attributes. The GUID stays
    ''' as text and is never checked to be numeric. A non-numeric FieldType throws and makes the
    ''' method return Nothing.
    ''' </summary>
    Friend Function GetFieldsFromXML(ByVal Fields_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As Fields
        Try
            Dim _FieldTypeGUID As String = ""
            Dim _FieldName As String = ""
            Dim _FieldAction As String = ""
            Dim _FieldType As Integer = 0
            If Not IsNothing(Fields_Node.Attributes("GUID")) Then _FieldTypeGUID = Fields_Node.Attributes("GUID").Value
            If Not IsNothing(Fields_Node.Attributes("FieldName")) Then _FieldName = Fields_Node.Attributes("FieldName").Value
            If Not IsNothing(Fields_Node.Attributes("FieldType")) Then _FieldType = Fields_Node.Attributes("FieldType").Value
            If Not IsNothing(Fields_Node.Attributes("FieldAction")) Then _FieldAction = Fields_Node.Attributes("FieldAction").Value

            ' Name, type and action are given to the constructor and then assigned again through
            ' the properties. Both paths therefore end with the attribute values.
            Dim Res As New Fields(_FieldTypeGUID, _FieldName, _FieldAction, _FieldType)
            Res.FieldName = _FieldName
            Res.FieldType = _FieldType
            Res.FieldAction = _FieldAction
            Return Res
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a Script from a script node, including its run counters and the per-day and per-hour
    ''' masks that are passed to the Script constructor.
    ''' </summary>
    Friend Function GetScriptFromXML(ByVal ScriptObj As System.Xml.XmlNode) As Script
        Try
            Dim GUID As Long = 0
            Dim Name As String = ""
            Dim Enabled As Boolean = True
            Dim ScriptText As String = ""
            ' LastRun has no initializer, so a missing attribute leaves it at DateTime.MinValue. A
            ' present attribute is decoded by Core.DateFromBinary.
            Dim LastRun As DateTime
            Dim Period As Integer = 60
            Dim RunsCount As Long = 0
            Dim IgnoreErr As Boolean = False
            ' A Visual Basic array bound is the upper index, so Days has 31 slots (0 to 30) and
            ' Hours has 24 slots (0 to 23). Both start all False.
            Dim Days(30) As Boolean
            Dim Hours(23) As Boolean

            If Not IsNothing(ScriptObj.Attributes("GUID")) Then GUID = ScriptObj.Attributes("GUID").Value
            If Not IsNothing(ScriptObj.Attributes("Name")) Then Name = ScriptObj.Attributes("Name").Value
            If Not IsNothing(ScriptObj.Attributes("Enabled")) Then Enabled = ScriptObj.Attributes("Enabled").Value
            If Not IsNothing(ScriptObj.Attributes("Text")) Then ScriptText = ScriptObj.Attributes("Text").Value
            If Not IsNothing(ScriptObj.Attributes("LastRun")) Then LastRun = Core.DateFromBinary(ScriptObj.Attributes("LastRun").Value)
            If Not IsNothing(ScriptObj.Attributes("Period")) Then Period = ScriptObj.Attributes("Period").Value
            If Not IsNothing(ScriptObj.Attributes("RunsCount")) Then RunsCount = ScriptObj.Attributes("RunsCount").Value
            If Not IsNothing(ScriptObj.Attributes("IgnoreErrors")) Then IgnoreErr = ScriptObj.Attributes("IgnoreErrors").Value
            If Not IsNothing(ScriptObj.Attributes("Days")) Then
                ' Each "||"-separated piece is converted to Boolean and stored in order. For
                ' example, "True||False" sets Days(0)=True and Days(1)=False and leaves slots 2 to
                ' 30 False. More than 31 pieces overflow the array and throw. A piece that is not
                ' Boolean or numeric text, such as an empty one, also throws, and in both cases
                ' the method returns Nothing.
                Dim s() As String = Split(ScriptObj.Attributes("Days").Value, "||")
                If Not IsNothing(s) Then
                    For i As Integer = 0 To s.Length - 1
                        Days(i) = s(i)
                    Next
                End If
            End If
            If Not IsNothing(ScriptObj.Attributes("Hours")) Then
                ' The Hours mask follows the same rules against 24 slots, so a 25th piece throws.
                Dim s() As String = Split(ScriptObj.Attributes("Hours").Value, "||")
                If Not IsNothing(s) Then
                    For i As Integer = 0 To s.Length - 1
                        Hours(i) = s(i)
                    Next
                End If
            End If

            ' The masks are passed as the arrays built above, already filled.
            Dim Res As New Script(GUID, Name, ScriptText, LastRun, RunsCount, IgnoreErr, Enabled, Period, Days, Hours, API_BG)
            Return Res
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a TelnetConnection from a connection node. The stored password is decrypted and the
    ''' SSH flag and timeout are applied as well.
    ''' </summary>
    Friend Function GetTelnetFromXML(ByVal TelnetItem As System.Xml.XmlNode) As TelnetConnection
        Try
            Dim GUID As String = ""
            Dim IP As String = ""
            ' Defaults apply when attributes are missing: port 23 and a timeout of 10.
            Dim Port As Integer = 23
            Dim Login As String = ""
            Dim Pass As String = ""
            Dim Comment As String = ""
            Dim Enable As Boolean = True
            Dim Name As String = ""
            Dim Connected As Boolean = False
            Dim Timeout As Integer = 10
            Dim IsSSH As Boolean = False

            If Not IsNothing(TelnetItem.Attributes("GUID")) Then GUID = TelnetItem.Attributes("GUID").Value
            If Not IsNothing(TelnetItem.Attributes("Name")) Then Name = TelnetItem.Attributes("Name").Value
            If Not IsNothing(TelnetItem.Attributes("IP")) Then IP = TelnetItem.Attributes("IP").Value
            If Not IsNothing(TelnetItem.Attributes("Port")) Then Port = TelnetItem.Attributes("Port").Value
            If Not IsNothing(TelnetItem.Attributes("Timeout")) Then Timeout = TelnetItem.Attributes("Timeout").Value
            If Not IsNothing(TelnetItem.Attributes("Login")) Then Login = TelnetItem.Attributes("Login").Value
            ' The password attribute is passed through BILL_Crp.Decrypt with the second argument
            ' True before use. If decryption throws, the whole connection parse fails and Nothing
            ' is returned.
            If Not IsNothing(TelnetItem.Attributes("Pass")) Then Pass = BILL_Crp.Decrypt(TelnetItem.Attributes("Pass").Value, True)
            If Not IsNothing(TelnetItem.Attributes("IsSSH")) Then IsSSH = TelnetItem.Attributes("IsSSH").Value
            If Not IsNothing(TelnetItem.Attributes("Comment")) Then Comment = TelnetItem.Attributes("Comment").Value
            If Not IsNothing(TelnetItem.Attributes("Enabled")) Then Enable = TelnetItem.Attributes("Enabled").Value
            If Not IsNothing(TelnetItem.Attributes("Connected")) Then Connected = TelnetItem.Attributes("Connected").Value

            Dim Result As New TelnetConnection(GUID, IP, Port, Login, Pass, Enable, Comment, Name, Connected, API_BG)
            ' The constructor has no parameters for timeout or SSH, so both are written to the
            ' fields after creation.
            Result._Timeout = Timeout
            Result._IsSSH = IsSSH

            Return Result
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an IPPool from a pool node. Its ranges come from parallel ";"-separated lists of
    ''' start addresses (IP1), end addresses (IP2) and per-range GUIDs (GUID2).
    ''' </summary>
    Friend Function GetDHCPpoolFromXML(ByVal Pool As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As IPPool
        Try
            Dim IP1 As String = ""
            Dim IP2 As String = ""
            Dim PoolName As String = ""
            Dim PoolGUID As Long = 0
            Dim PoolGUID2 As String = ""
            Dim IsWhite As Boolean = False

            If Not IsNothing(Pool.Attributes("IsWhitePool")) Then IsWhite = Pool.Attributes("IsWhitePool").Value
            If Not IsNothing(Pool.Attributes("PoolName")) Then PoolName = Pool.Attributes("PoolName").Value
            If Not IsNothing(Pool.Attributes("IP1")) Then IP1 = Pool.Attributes("IP1").Value
            If Not IsNothing(Pool.Attributes("IP2")) Then IP2 = Pool.Attributes("IP2").Value
            If Not IsNothing(Pool.Attributes("GUID")) Then PoolGUID = Pool.Attributes("GUID").Value
            If Not IsNothing(Pool.Attributes("GUID2")) Then PoolGUID2 = Pool.Attributes("GUID2").Value

            ' The pool is created first with an empty range list so that each IPRange can be given
            ' a reference to its parent pool. The real ranges are attached afterwards.
            Dim lPoolObject As New IPPool(PoolName, New List(Of IPRange), PoolGUID, API_BG, IsWhite)
            ' A pool with an empty name is not built. The method falls through to Nothing without
            ' writing anything to the log.
            If PoolName.Length > 0 Then
                Dim cArr1() As String = Split(IP1, ";")
                Dim cArr2() As String = Split(IP2, ";")
                Dim PoolGUID2_Items() As String = Split(PoolGUID2, ";")
                Dim Ranges_List As New List(Of IPRange)
                For i As Integer = 0 To cArr1.Length - 1
                    Dim PoolGUID2_Item As Long = 0
                    ' A pair is kept only if both addresses are longer than six characters, which
                    ' drops empty pieces. Visual Basic's And evaluates both sides, so cArr2(i) is
                    ' always read. An IP2 list shorter than IP1 therefore throws, and the whole
                    ' pool comes back as Nothing.
                    If cArr1(i).Length > 6 And cArr2(i).Length > 6 Then
                        ' A missing or non-numeric GUID2 piece leaves the range GUID at 0.
                        If PoolGUID2_Items.Length > i Then
                            If IsNumeric(PoolGUID2_Items(i)) Then
                                PoolGUID2_Item = PoolGUID2_Items(i)
                            End If
                        End If
                        Ranges_List.Add(New IPRange(cArr1(i), cArr2(i), PoolGUID2_Item, lPoolObject, API_BG))
                    End If
                Next
                ' The finished ranges replace the empty list as a read-only view, so callers
                ' cannot add or remove ranges through _Ranges.
                lPoolObject._Ranges = Ranges_List.AsReadOnly()
                Return lPoolObject
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a BinaryDataInfo name/content pair from a node. The Data attribute is Base64 text
    ''' that is turned back into a string.
    ''' </summary>
    Friend Function GetBinaryDataFromXML(ByVal BDs_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As BinaryDataInfo
        Try
            Dim BinaryName As String = ""
            Dim BinaryData As String = ""
            If Not IsNothing(BDs_Node.Attributes("Name")) Then BinaryName = BDs_Node.Attributes("Name").Value
            ' Core.BASE64ToUTF8String decodes the Base64 and reads the bytes as UTF-8. Text that
            ' is not valid Base64 is expected to throw and make the method return Nothing, while a
            ' missing attribute leaves the content empty.
            If Not IsNothing(BDs_Node.Attributes("Data")) Then BinaryData = Core.BASE64ToUTF8String(BDs_Node.Attributes("Data").Value)
            Return New BinaryDataInfo(BinaryName, BinaryData)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

#End Region

#End Region

End Class
