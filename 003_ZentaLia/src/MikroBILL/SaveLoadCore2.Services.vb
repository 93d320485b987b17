' Reads one service definition from an XML element and turns it into a CustomServiceInfo, either
' updating the existing service with the same GUID in place or creating a new one. Every attribute
' is optional: each local starts at a default and is overwritten only when its attribute is
' present. Two version numbers steer the parsing. CFG_VER picks legacy attribute layouts and
' remaps old payment settings, while the class member Ver controls the date decoding, list parsing
' and name cleanup. Any conversion failure outside the inner Try blocks is logged, and the
' function then returns Nothing.
Imports MikroBILL.Settings
Imports System.Xml
Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Parses Service_Node into a service. The optional CFG_VER defaults to 999, so a caller that
    ''' omits it gets the newest-format branches everywhere. IsImport is accepted but not read in
    ''' this body.
    ''' </summary>
    Public Function GetServiceFromXML(Service_Node As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As CustomServiceInfo
        ' Defaults used when the matching attribute is missing. Assignments below rely on implicit
        ' VB conversion from the attribute's string value, so a non-convertible value throws and
        ' ends in the outer Catch.
        Dim Name As String = ""
        Dim OneTimeService As Boolean = False
        Dim GUID As Long = 0
        Dim NewGUID As String = 0
        Dim RootService As Long = 0
        Dim RootService2 As String = ""
        Dim ServiceFeeDate As Integer = 1
        Dim ShutdownTime As DateTime = New DateTime
        Dim IsSMSService As Boolean = False
        Dim IsEmailService As Boolean = False
        Dim PayStart As Single = 0.0
        Dim StopCost As Single = 0.0
        Dim Paysize As Single = 0.0
        Dim DayOrMonth As Integer = 0
        Dim GetoutAfterPeriod As Integer = 1
        Dim IsVisible As Boolean = True
        Dim UseTelnet As Boolean = False
        Dim TelnetConnection As Long = 0.0
        Dim OnCommands As String = ""
        Dim OffCommands As String = ""
        Dim CanOnlyDisable As Boolean = False
        Dim UseScript As Boolean = False
        Dim LinkedOnScriptGUID As Long = 0
        Dim LinkedOffScriptGUID As Long = 0
        Dim UsePools As Boolean = False
        Dim LinkedPoolGUID As Long = 0
        Dim LinkedPoolGUID2 As Long = 0
        Dim PaysLimit As Integer = 12
        Dim DisableAfterNpays As Boolean = False
        Dim DisableOnStopClient As Boolean = False
        Dim BlockWithClient As Boolean = False
        Dim LinkedGUIDs As String = ""
        Dim ServicesToDisable As String = ""
        ' PeriodLen defaults to 30 and PayTime to PreFee. PayTime changes only through the
        ' PayOnEnable legacy flag or the PayTime attribute.
        Dim PeriodLen As Integer = 30, PayTime As PayTimeInfo = PayTimeInfo.PreFee
        Dim PayOnEnable As Boolean = True, PayIfClientStoped As Boolean = True
        Dim RootService2List As New List(Of Long)
        Dim AfterDisablePrintToLog As Boolean = True
        Dim IsTVService As Integer = 0
        Dim ServiceType As CustomServiceInfo.ServiceTypeInfo = CustomServiceInfo.ServiceTypeInfo.Standart, Comment As String = "", FeeAfterNpays As Integer = 0
        Dim PartFee As Boolean = True, OneStartPerClinet As Boolean = False
        Dim AutoRecalculate As Boolean = True
        Dim OnetimePaymentType As CustomServiceInfo.ServiceOneTimePaymentType = CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays
        Dim lnkd As New List(Of Long)
        Dim lnkdTiks As New List(Of Long)
        Dim ServicesToDsture As New List(Of Long)
        Dim Tag2 As String = ""
        Dim UsePayNds As Boolean = False
        Dim PayNds As Integer = 0
        Dim DisableAfterPeriod2 As Boolean = True
        Dim Paysize2 As Single = 0.0
        Dim AddressList As Boolean = True
        Dim SetInterfaceIP As Boolean = False
        Dim Tag As String = ""
        Dim DisableIfNoMoney2 As Boolean = False
        Dim FriendlySpeed As Single = 70
        Dim FriendlySpeedType As Integer = 0
        Dim FriendlyList As Long = 0
        Dim FriendlyInformer As Boolean = True
        Dim FriendlyPeriod As Integer = 10
        Dim FriendlyMaxStartCount As Integer = 1
        Dim SMSafterStop As Boolean = False
        ' Default notification text with #...# placeholders. It is later split on "/|\" into an
        ' array, so this default becomes a single-element array.
        Dim SMStext As String = "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#."
        Try
            ' Attributes.GetNamedItem and Attributes("name") both yield Nothing for an absent
            ' attribute, and the IsNothing guard keeps the default in that case.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceName")) Then Name = Service_Node.Attributes.GetNamedItem("ServiceName").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Comment")) Then Comment = Service_Node.Attributes.GetNamedItem("Comment").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OneTimeService")) Then OneTimeService = Service_Node.Attributes.GetNamedItem("OneTimeService").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceGUID")) Then GUID = Service_Node.Attributes.GetNamedItem("ServiceGUID").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("NewGUID")) Then NewGUID = Service_Node.Attributes.GetNamedItem("NewGUID").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("RootService")) Then RootService = Service_Node.Attributes.GetNamedItem("RootService").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("RootService2")) Then RootService2 = Service_Node.Attributes.GetNamedItem("RootService2").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Tag")) Then Tag = Service_Node.Attributes.GetNamedItem("Tag").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Tag2")) Then Tag2 = Service_Node.Attributes.GetNamedItem("Tag2").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("FeeAfterNpays")) Then FeeAfterNpays = Service_Node.Attributes.GetNamedItem("FeeAfterNpays").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("AutoRecalculate")) Then AutoRecalculate = Service_Node.Attributes.GetNamedItem("AutoRecalculate").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OneStartPerClinet")) Then OneStartPerClinet = Service_Node.Attributes.GetNamedItem("OneStartPerClinet").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("AddressList")) Then AddressList = Service_Node.Attributes.GetNamedItem("AddressList").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("SetInterfaceIP")) Then SetInterfaceIP = Service_Node.Attributes.GetNamedItem("SetInterfaceIP").Value
            ' The stored separator is swapped for GoodDecimalSeparator before the implicit
            ' conversion to Single, so values saved with either separator convert the same way.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("StartCost")) Then PayStart = Service_Node.Attributes.GetNamedItem("StartCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("StopCost")) Then StopCost = Service_Node.Attributes.GetNamedItem("StopCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            ' PaySize is rounded to two decimals with midpoint away from zero, e.g. "9.999"
            ' becomes 10.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PaySize")) Then Paysize = Math.Round(CSng(Service_Node.Attributes.GetNamedItem("PaySize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PaySize2")) Then Paysize2 = Math.Round(CSng(Service_Node.Attributes.GetNamedItem("PaySize2").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OnetimePaymentType")) Then OnetimePaymentType = Service_Node.Attributes.GetNamedItem("OnetimePaymentType").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PayAfterDay")) Then UsePayNds = Service_Node.Attributes.GetNamedItem("PayAfterDay").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PayAfterDay2")) Then PayNds = Service_Node.Attributes.GetNamedItem("PayAfterDay2").Value
            ' For Ver below 90 the value is decoded with DateTime.FromBinary; from 90 on, the
            ' DateFromBinary helper is used instead.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ShutdownTime")) Then _
                ShutdownTime = If(Ver < 90, DateTime.FromBinary(Service_Node.Attributes.GetNamedItem("ShutdownTime").Value), DateFromBinary(Service_Node.Attributes.GetNamedItem("ShutdownTime").Value))
            If Not IsNothing(Service_Node.Attributes("GetoutAfterPeriod")) Then GetoutAfterPeriod = Service_Node.Attributes("GetoutAfterPeriod").Value
            If Not IsNothing(Service_Node.Attributes("DisableIfNoMoney")) Then DisableIfNoMoney2 = Service_Node.Attributes("DisableIfNoMoney").Value
            If Not IsNothing(Service_Node.Attributes("DisableAfterPeriod")) Then DisableAfterPeriod2 = Service_Node.Attributes("DisableAfterPeriod").Value
            If Not IsNothing(Service_Node.Attributes("PaysLimit")) Then PaysLimit = Service_Node.Attributes("PaysLimit").Value
            If Not IsNothing(Service_Node.Attributes("DisableOnStopClient")) Then DisableOnStopClient = Service_Node.Attributes("DisableOnStopClient").Value
            If Not IsNothing(Service_Node.Attributes("BlockWithClient")) Then BlockWithClient = Service_Node.Attributes("BlockWithClient").Value
            If Not IsNothing(Service_Node.Attributes("IsVisible")) Then IsVisible = Service_Node.Attributes("IsVisible").Value
            If Not IsNothing(Service_Node.Attributes("CanOnlyDisable")) Then CanOnlyDisable = Service_Node.Attributes("CanOnlyDisable").Value
            If Not IsNothing(Service_Node.Attributes("DayOrMonth2")) Then DayOrMonth = Service_Node.Attributes("DayOrMonth2").Value
            If Not IsNothing(Service_Node.Attributes("PeriodLen")) Then PeriodLen = Service_Node.Attributes("PeriodLen").Value
            If Not IsNothing(Service_Node.Attributes("ServiceFeeDate")) Then ServiceFeeDate = Service_Node.Attributes("ServiceFeeDate").Value
            If Not IsNothing(Service_Node.Attributes("PartFee")) Then PartFee = Service_Node.Attributes("PartFee").Value
            If Not IsNothing(Service_Node.Attributes("AfterDisablePrintToLog")) Then AfterDisablePrintToLog = Service_Node.Attributes("AfterDisablePrintToLog").Value
            If Not IsNothing(Service_Node.Attributes("SMSafterStop")) Then SMSafterStop = Service_Node.Attributes("SMSafterStop").Value
            If Not IsNothing(Service_Node.Attributes("SMStext")) Then SMStext = Service_Node.Attributes("SMStext").Value
            ' Configs older than 23 describe payment timing and service type with separate flags,
            ' so those flags are mapped onto PayTime and ServiceType here.
            If CFG_VER < 23 Then
                If Not IsNothing(Service_Node.Attributes("PayOnEnable")) Then PayOnEnable = Service_Node.Attributes("PayOnEnable").Value
                ' A stored PayOnEnable of False switches PayTime from the PreFee default to
                ' PostFee.
                If Not PayOnEnable Then PayTime = PayTimeInfo.PostFee
                If Not IsNothing(Service_Node.Attributes.GetNamedItem("IsSMSService")) Then IsSMSService = Service_Node.Attributes.GetNamedItem("IsSMSService").Value
                If Not IsNothing(Service_Node.Attributes.GetNamedItem("IsEmailService")) Then IsEmailService = Service_Node.Attributes.GetNamedItem("IsEmailService").Value
                If Not IsNothing(Service_Node.Attributes("IsTVService")) Then IsTVService = Service_Node.Attributes("IsTVService").Value
                ' The flags are checked in order SMS, then email, then TV. With IsSMSService and
                ' IsEmailService both true, the type becomes SMSservice. If no flag is set, the
                ' Standart default stays.
                If IsSMSService Then ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Else If IsEmailService Then ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Else If IsTVService > 0 Then ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka
            Else
                If Not IsNothing(Service_Node.Attributes("PayTime")) Then PayTime = Service_Node.Attributes("PayTime").Value
                If Not IsNothing(Service_Node.Attributes("ServiceType")) Then ServiceType = Service_Node.Attributes("ServiceType").Value
                ' Takes the first six digits of the GUID; the implicit conversion to Long drops
                ' any leading text form. E.g. GUID 128502000017 gives 128502. A GUID shorter than
                ' six digits gives a short number that matches none of the cases.
                Dim p6 As Long = Mid(GUID.ToString, 1, 6)
                ' A matching GUID prefix overrides whatever ServiceType attribute was read just
                ' above.
                If p6 = 128500 Then ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka Else If p6 = 128501 Then ServiceType = CustomServiceInfo.ServiceTypeInfo.OmegaTV Else If p6 = 128502 Then ServiceType = CustomServiceInfo.ServiceTypeInfo.TV24h Else If p6 = 128503 Then ServiceType = CustomServiceInfo.ServiceTypeInfo.TrinitY
            End If
            If Not IsNothing(Service_Node.Attributes("PayIfClientStoped")) Then PayIfClientStoped = Service_Node.Attributes("PayIfClientStoped").Value
            If Not IsNothing(Service_Node.Attributes("UseTelnet")) Then UseTelnet = Service_Node.Attributes("UseTelnet").Value
            If Not IsNothing(Service_Node.Attributes("TelnetConnection")) Then TelnetConnection = Service_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(Service_Node.Attributes("OnCommands")) Then OnCommands = Service_Node.Attributes("OnCommands").Value
            If Not IsNothing(Service_Node.Attributes("OffCommands")) Then OffCommands = Service_Node.Attributes("OffCommands").Value
            If Not IsNothing(Service_Node.Attributes("UseScript")) Then UseScript = Service_Node.Attributes("UseScript").Value
            If Not IsNothing(Service_Node.Attributes("LinkedOnScriptGUID")) Then LinkedOnScriptGUID = Service_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(Service_Node.Attributes("LinkedOffScriptGUID")) Then LinkedOffScriptGUID = Service_Node.Attributes("LinkedOffScriptGUID").Value
            If Not IsNothing(Service_Node.Attributes("UsePools")) Then UsePools = Service_Node.Attributes("UsePools").Value
            If Not IsNothing(Service_Node.Attributes("LinkedPoolGUID")) Then LinkedPoolGUID = Service_Node.Attributes("LinkedPoolGUID").Value
            If Not IsNothing(Service_Node.Attributes("LinkedPoolGUID2")) Then LinkedPoolGUID2 = Service_Node.Attributes("LinkedPoolGUID2").Value
            If Not IsNothing(Service_Node.Attributes("LinkedGUIDs")) Then LinkedGUIDs = Service_Node.Attributes("LinkedGUIDs").Value
            ' This inner Try swallows any error silently, so a bad LinkedGUIDs value leaves lnkd
            ' partly filled or empty instead of aborting the load.
            Try
                If Ver >= 95 Then
                    ' Tokens are split on "||". Only numeric tokens longer than four characters
                    ' are kept, e.g. "123||98765||abcde" yields just 98765. For Ver below 95, lnkd
                    ' stays empty.
                    Dim ms = Split(LinkedGUIDs, "||")
                    For Each m In ms
                        If m.Length > 4 Then If IsNumeric(m) Then lnkd.Add(m)
                    Next
                End If
            Catch ex As Exception
            End Try
            ' This reuses the LinkedGUIDs variable. When LinkedToTiks is absent, the tik list
            ' below is parsed from the LinkedGUIDs string instead.
            If Not IsNothing(Service_Node.Attributes("LinkedToTiks")) Then LinkedGUIDs = Service_Node.Attributes("LinkedToTiks").Value
            ' Unlike the loop above, this one has no length or Ver check. Any numeric token is
            ' added except the single value compared here.
            For Each Ts In Split(LinkedGUIDs, "||")
                If IsNumeric(Ts) Then If Not CDbl(Ts) = 1.2211221122112E+13 Then lnkdTiks.Add(Ts)
            Next
            If Not IsNothing(Service_Node.Attributes("ServicesToDisable")) Then ServicesToDisable = Service_Node.Attributes("ServicesToDisable").Value
            ' Same pattern as the linked list: "||"-separated numeric tokens longer than four
            ' characters, only from Ver 95, with errors silently ignored.
            Try
                If Ver >= 95 Then
                    Dim ms = Split(ServicesToDisable, "||")
                    For Each m In ms
                        If m.Length > 4 Then If IsNumeric(m) Then ServicesToDsture.Add(m)
                    Next
                End If
            Catch ex As Exception

            End Try
            If Not IsNumeric(GUID) Then GUID = 0


            ' For Ver below 143, double quotes in the name are replaced with single quotes.
            If Ver < 143 Then Name = Name.Replace("""", "'") '143 build

            ' RootService2 is comma-separated, and non-numeric pieces, including the empty string
            ' left by an absent attribute, are skipped. E.g. "5,x,7" gives [5, 7].
            For Each s In Split(RootService2, ",")
                If IsNumeric(s) Then RootService2List.Add(s)
            Next
            ' OtherData is only parsed for FriendlyAccess services. It holds six "||"-separated
            ' fields in a fixed order: speed, speed type, list, informer, period, max start count.
            If ServiceType = CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                If Not IsNothing(Service_Node.Attributes("OtherData")) Then
                    Try
                        Dim vs = Split(Service_Node.Attributes("OtherData").Value, "||")
                        ' Only the first field, the speed, can carry a decimal part, so only it
                        ' gets the separator swap.
                        vs(0) = vs(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' Each field is assigned only if it looks numeric; otherwise its default
                        ' stays. With fewer than six fields, indexing throws after the earlier
                        ' fields were already set. E.g. three fields set speed, type and list, and
                        ' the rest keep their defaults.
                        If IsNumeric(vs(0)) Then FriendlySpeed = vs(0)
                        If IsNumeric(vs(1)) Then FriendlySpeedType = vs(1)
                        If IsNumeric(vs(2)) Then FriendlyList = vs(2)
                        ' A numeric string converts to Boolean as zero = False and any other
                        ' number = True.
                        If IsNumeric(vs(3)) Then FriendlyInformer = vs(3)
                        If IsNumeric(vs(4)) Then FriendlyPeriod = vs(4)
                        If IsNumeric(vs(5)) Then FriendlyMaxStartCount = vs(5)
                    Catch ex As Exception
                        ' The error is logged, but loading continues with whatever Friendly values
                        ' were parsed.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
            ' Looks up an already-loaded service by GUID. Updating that object in place keeps
            ' every existing reference to it pointing at the refreshed data.
            Dim srv As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(GUID)
            ' Configs before 97 have no separate second price, so PaySize2 is forced equal to
            ' PaySize even if a PaySize2 attribute was read.
            If CFG_VER < 97 Then Paysize2 = Paysize
            If IsNothing(srv) Then
                ' For a new service, the constructor receives the core fields, and everything else
                ' is set in the locked block below.
                srv = New CustomServiceInfo(Name, Paysize, OnetimePaymentType, GUID, GetoutAfterPeriod, IsVisible, PayStart, UseTelnet, TelnetConnection, OnCommands, OffCommands, ServiceType, UseScript, LinkedOnScriptGUID, LinkedOffScriptGUID, lnkd)
            Else  'Обновляется
                srv.Name = Name
                srv.PaySize = Paysize
                srv.OnetimePaymentType = OnetimePaymentType
                srv.GetoutAfterPeriod = GetoutAfterPeriod
                srv.IsVisible = IsVisible
                srv.StartCost = PayStart
                srv.UseTelnet = UseTelnet
                srv.TelnetConnection = TelnetConnection
                srv.OnCommands = OnCommands
                srv.OffCommands = OffCommands
                srv.ServiceType = ServiceType
                srv.UseScript = UseScript
                srv.LinkedOnScriptGUID = LinkedOnScriptGUID
                srv.LinkedOffScriptGUID = LinkedOffScriptGUID
                ' The old list object is emptied before being replaced, so any code still holding
                ' the previous LinkedGUIDs reference sees an empty list.
                srv.LinkedGUIDs.Clear()
                srv.LinkedGUIDs = lnkd
            End If
            ' Locks the service object so that threads which also lock on srv never see it
            ' half-updated. Fields set in the Else branch above are written before this lock.
            SyncLock srv
                srv.CanOnlyDisable = CanOnlyDisable
                srv.NewGUID = NewGUID
                ' As with LinkedGUIDs, the previous LinkedToTiks list is cleared before the new
                ' list replaces it.
                srv.LinkedToTiks.Clear()
                srv.LinkedToTiks = lnkdTiks
                srv.PayAfterDay2 = PayNds
                srv.ShutdownTime = ShutdownTime
                srv.DisableOnStopClient = DisableOnStopClient
                srv.BlockWithClient = BlockWithClient
                srv.PaysLimit = PaysLimit
                srv.Comment = Comment
                srv.ServiceFeeDate = ServiceFeeDate
                srv.DayOrMonth2 = DayOrMonth
                srv.PeriodLen = PeriodLen
                srv.PayTime = PayTime
                srv.PartFee = PartFee
                srv.RootService = RootService
                srv.RootService2 = RootService2List
                srv.PayIfClientStoped = PayIfClientStoped
                ' Tag and Tag2 are stored Base64-encoded in the XML and decoded via
                ' BASE64ToString. An absent attribute passes "" to the helper.
                srv.Tag = BASE64ToString(Tag)
                srv.Tag2 = BASE64ToString(Tag2)
                srv.FeeAfterNpays = FeeAfterNpays
                srv.AutoRecalculate = AutoRecalculate
                srv.AfterDisablePrintToLog = AfterDisablePrintToLog
                srv.OneStartPerClinet = OneStartPerClinet
                srv.ServicesToDisable = ServicesToDsture
                srv.DisableAfterPeriod = DisableAfterPeriod2
                srv.StopCost = StopCost
                srv.PaySize2 = Paysize2
                srv.AddressList = AddressList
                srv.SetInterfaceIP = SetInterfaceIP
                srv.UsePools = UsePools
                srv.LinkedPoolGUID = LinkedPoolGUID
                srv.LinkedPoolGUID2 = LinkedPoolGUID2
                srv.DisableIfNoMoney = DisableIfNoMoney2
                srv.SMSafterStop = SMSafterStop
                ' Splits the text on "/|\" into an array of message variants.
                srv.SMStext = Split(SMStext, "/|\")
                ' Configs older than 22 kept payment kind in OneTimeService, UsePayNds, PayNds and
                ' DayOrMonth. This block rebuilds PayAfterDay2, PaysLimit, OnetimePaymentType and
                ' the period from them, overwriting the values assigned above.
                If CFG_VER < 22 Then
                    If Not IsNothing(Service_Node.Attributes("DisableAfterNpays")) Then DisableAfterNpays = Service_Node.Attributes("DisableAfterNpays").Value
                    ' A one-time service gets payment kind OneTime and a single payment. Otherwise
                    ' PaysLimit is zeroed unless the old DisableAfterNpays flag was set.
                    If OneTimeService Then
                        srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.OneTime
                        srv.PaysLimit = 1
                    Else
                        If Not DisableAfterNpays Then srv.PaysLimit = 0
                    End If
                    ' This branch overwrites the OneTime kind set just above, which is why OneTime
                    ' is applied again at the end of the block.
                    If UsePayNds Then
                        srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everyday
                    Else
                        srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                        ' Example with UsePayNds off, PayNds 0 and DayOrMonth 1: kind is
                        ' Everymonth, OnetimePaymentType is AfterNdays, then the range check below
                        ' sets FreeLen with PeriodLen 30.
                        If PayNds = 0 Then
                            srv.OnetimePaymentType = CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays
                        ElseIf PayNds = 1 Then
                            srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth '1
                        ElseIf PayNds = 2 Then
                            srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.WithFee
                        ElseIf PayNds = 3 Then
                            srv.OnetimePaymentType = CustomServiceInfo.ServiceOneTimePaymentType.AtSelectedDate
                        End If
                        ' PayNds values 1 to 3 are fully handled above. Anything else, including
                        ' 0, falls back to DayOrMonth: 0 gives AtSelectedDay, 1 gives a 30-day
                        ' FreeLen period, 2 gives DateToDate, and other values change nothing.
                        If PayNds < 1 Or PayNds > 3 Then
                            If DayOrMonth = 0 Then
                                srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.AtSelectedDay
                            ElseIf DayOrMonth = 1 Then
                                srv.DayOrMonth2 = CustomServiceInfo.ServicePaymentPerion.FreeLen
                                srv.PeriodLen = 30
                            ElseIf DayOrMonth = 2 Then
                                srv.DayOrMonth2 = CustomServiceInfo.ServicePaymentPerion.DateToDate
                            End If
                        End If
                    End If
                    ' Restores OneTime for one-time services after the UsePayNds branch. E.g.
                    ' OneTimeService with PayNds 2 goes OneTime, Everymonth, WithFee, then ends as
                    ' OneTime.
                    If OneTimeService Then srv.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.OneTime
                ElseIf CFG_VER < 24 Then
                    ' For CFG_VER 22 or 23, stored payment kinds above 2 shift up by one, e.g. 3
                    ' becomes 4. Values 0 to 2 stay as they are.
                    If srv.PayAfterDay2 > 2 Then srv.PayAfterDay2 += 1
                End If
                ' Configs before 27 get the GUID-prefix type mapping again. For CFG_VER 23 to 26
                ' the newer branch above already applied it.
                If CFG_VER < 27 Then If GUID.ToString.StartsWith("128500") Then srv.ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka
                ' Any period kind above 1 is collapsed to DateToDate. This also affects values
                ' read directly from DayOrMonth2.
                If srv.DayOrMonth2 > 1 Then srv.DayOrMonth2 = CustomServiceInfo.ServicePaymentPerion.DateToDate
                ' StopAds and FriendlyAccess services always get AddressList turned on, whatever
                ' the attribute said.
                If srv.ServiceType = CustomServiceInfo.ServiceTypeInfo.StopAds Or srv.ServiceType = CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then srv.AddressList = True
                ' The Friendly values are written for every service type. They hold their defaults
                ' unless OtherData was parsed for a FriendlyAccess service.
                srv.FriendlySpeed = FriendlySpeed
                srv.FriendlySpeedType = FriendlySpeedType
                srv.FriendlyList = FriendlyList
                srv.FriendlyInformer = FriendlyInformer
                srv.FriendlyPeriod = FriendlyPeriod
                srv.FriendlyMaxStartCount = FriendlyMaxStartCount
            End SyncLock
            ' RefDBoj is called after every successful load, whether the service was new or
            ' updated, and only then is the service returned.
            RefDBoj()
            Return srv
        Catch ex As Exception
            ' Any unhandled conversion or parsing error ends here. It is logged, and Nothing is
            ' returned, so callers must handle a missing service.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
