' Rebuilds a service definition from one XML element of a saved configuration. Attributes are read
' into locals that start with defaults, then legacy layouts are converted according to the config
' version passed in and the shared Ver value. The result is written onto the service already
' registered under the same GUID, or onto a new one. The assignments run under a lock on that
' service, and RefDBoj is called after each successful load. Any exception is logged and the
' function returns Nothing.
Imports ZentaLia.Core_VARs
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Reads one service element and returns the updated or new service, or Nothing if anything
    ''' throws. CFG_VER defaults to 999, so a caller that leaves it out skips every legacy branch
    ''' below (all of them test values under 98) and gets the current attribute layout.
    ''' </summary>
    Public Function GetServiceFromXML(ByVal Service_Node As Xml.XmlNode, Optional ByVal IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As Settings.CustomServiceInfo
        ' Every local below holds the value used when its attribute is absent, for example
        ' PaysLimit 12, PeriodLen 30 and GetoutAfterPeriod 1, so elements with few attributes
        ' still produce a complete service.
        Dim NewServiceName As String = ""
        Dim OneTimeService As Boolean = False
        Dim NewServiceGUID As Long = Nothing
        Dim NewGUID As String = CStr(0)
        Dim IsSMSService As Boolean = False
        Dim IsEmailService As Boolean = False
        Dim StartCost2 As Single = 0
        Dim StopCost2 As Single = 0
        Dim PaySize As Single = 0
        Dim PaySize2 As Single = 0
        Dim PayAfterDay As Boolean = Nothing
        Dim PayAfterDay2 As Integer = Nothing
        Dim PayDate As DateTime = Nothing
        Dim GetoutAfterPeriod As Integer = 1
        Dim IsVisible As Boolean = True
        Dim CanOnlyDisable As Boolean = Nothing
        Dim UseTelnet As Boolean = False
        Dim TelnetConnection As Long = Nothing
        Dim OnCommands As String = ""
        Dim OffCommands As String = ""
        Dim UseScript As Boolean = False
        Dim LinkedOnScriptGUID As Long = Nothing
        Dim LinkedOffScriptGUID As Long = Nothing
        Dim LinkedGUIDs As New List(Of Long)
        Dim ServicesToDisable As String = ""
        Dim LinkedToTiks As New List(Of Long)
        Dim ServicesToDisable3 As New List(Of Long)
        Dim LinkedToTiksStr As String = ""
        Dim PaysLimit As Integer = 12
        Dim DisableAfterNpays As Boolean = False
        Dim DisableOnStopClient As Boolean = False
        Dim BlockWithClient As Boolean = False
        Dim DisableIfNoMoney As Boolean = False
        Dim Comment As String = ""
        Dim ServiceFeeDate As Integer = 1
        Dim DayOrMonth As Integer = 0
        Dim PartFee As Boolean = True
        Dim PayOnEnable As Boolean = True
        Dim PayTime As Settings.PayTimeInfo = Settings.PayTimeInfo.PreFee
        Dim RootServiceGUID As Long = Nothing
        Dim RootServiceGUID2 As New List(Of Long)
        Dim PayOnStartup As Boolean = True
        Dim CanCreateIfNotExistOnRouter As Integer = 0
        Dim AfterDisablePrintToLog As Boolean = True
        Dim NewOneTimeGuid As String = ""
        Dim PayIfClientStoped As Boolean = True
        Dim IsTVService As Integer = 0
        Dim Tag As String = "", Tag2 As String = ""
        Dim FeeAfterNpays As Integer = 0
        Dim PeriodLen As Integer = 30
        Dim AutoRecalculate As Boolean = True
        Dim OneStartPerClinet As Boolean = False
        Dim DayOfFeeMode As Settings.CustomServiceInfo.ServiceOneTimePaymentType = Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays
        Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = Settings.CustomServiceInfo.ServiceTypeInfo.Standart
        Dim UsePools As Boolean = False
        Dim LinkedPoolGUID As Long = Nothing
        Dim LinkedPoolGUID2 As Long = Nothing
        Dim DisableAfterPeriod As Boolean = False
        Dim AddressList As Boolean = True
        Dim FriendlySpeed As Single = 70
        Dim FriendlySpeedType As Integer = 0
        Dim FriendlyList As Long = 0
        Dim FriendlyInformer As Boolean = True
        Dim FriendlyPeriod As Integer = 10
        Dim FriendlyMaxStartCount As Integer = 1
        Try
            ' Each attribute is read only if present. Values are assigned to typed locals by
            ' implicit conversion, so text that cannot convert (for example "yes" into a Boolean)
            ' throws and ends the whole load in the outer Catch.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceName")) Then NewServiceName = Service_Node.Attributes.GetNamedItem("ServiceName").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Comment")) Then Comment = Service_Node.Attributes.GetNamedItem("Comment").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OneTimeService")) Then OneTimeService = CType(Service_Node.Attributes.GetNamedItem("OneTimeService").Value, Boolean)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ServiceGUID")) Then NewServiceGUID = Service_Node.Attributes.GetNamedItem("ServiceGUID").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("NewGUID")) Then NewGUID = Service_Node.Attributes.GetNamedItem("NewGUID").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("RootService")) Then RootServiceGUID = Service_Node.Attributes.GetNamedItem("RootService").Value
            Dim RootService2 As String = ""
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("RootService2")) Then RootService2 = Service_Node.Attributes.GetNamedItem("RootService2").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Tag")) Then Tag = Service_Node.Attributes.GetNamedItem("Tag").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("Tag2")) Then Tag2 = Service_Node.Attributes.GetNamedItem("Tag2").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("FeeAfterNpays")) Then FeeAfterNpays = Service_Node.Attributes.GetNamedItem("FeeAfterNpays").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("AutoRecalculate")) Then AutoRecalculate = Service_Node.Attributes.GetNamedItem("AutoRecalculate").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OneStartPerClinet")) Then OneStartPerClinet = Service_Node.Attributes.GetNamedItem("OneStartPerClinet").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("AddressList")) Then AddressList = Service_Node.Attributes.GetNamedItem("AddressList").Value

            ' The decimal separator is swapped before the string is converted to Single, so costs
            ' saved with the other separator still parse.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("StartCost")) Then StartCost2 = Service_Node.Attributes.GetNamedItem("StartCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("StopCost")) Then StopCost2 = Service_Node.Attributes.GetNamedItem("StopCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            ' The pay size is rounded to two places with midpoint away from zero, so "10.125"
            ' becomes 10.13 rather than the 10.12 that banker's rounding would give.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PaySize")) Then PaySize = CType(Math.Round(CSng(Service_Node.Attributes.GetNamedItem("PaySize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero), Single)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PaySize2")) Then PaySize2 = CType(Math.Round(CSng(Service_Node.Attributes.GetNamedItem("PaySize2").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero), Single)
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("OnetimePaymentType")) Then DayOfFeeMode = Service_Node.Attributes.GetNamedItem("OnetimePaymentType").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PayAfterDay")) Then PayAfterDay = Service_Node.Attributes.GetNamedItem("PayAfterDay").Value
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("PayAfterDay2")) Then PayAfterDay2 = Service_Node.Attributes.GetNamedItem("PayAfterDay2").Value
            ' Before Ver 90 the stored number is decoded with DateTime.FromBinary; from 90 on it
            ' goes through DateFromBinary instead.
            If Not IsNothing(Service_Node.Attributes.GetNamedItem("ShutdownTime")) Then PayDate = If(Ver < 90, DateTime.FromBinary(Service_Node.Attributes.GetNamedItem("ShutdownTime").Value), DateFromBinary(Service_Node.Attributes.GetNamedItem("ShutdownTime").Value))
            ' The Attributes indexer returns Nothing for a missing name, just as GetNamedItem does
            ' above, so both forms of the check behave alike.
            If Not IsNothing(Service_Node.Attributes("GetoutAfterPeriod")) Then GetoutAfterPeriod = Service_Node.Attributes("GetoutAfterPeriod").Value
            If Not IsNothing(Service_Node.Attributes("DisableIfNoMoney")) Then DisableIfNoMoney = Service_Node.Attributes("DisableIfNoMoney").Value
            If Not IsNothing(Service_Node.Attributes("DisableAfterPeriod")) Then DisableAfterPeriod = Service_Node.Attributes("DisableAfterPeriod").Value
            If Not IsNothing(Service_Node.Attributes("PaysLimit")) Then PaysLimit = CType(Service_Node.Attributes("PaysLimit").Value, Integer)
            If Not IsNothing(Service_Node.Attributes("DisableOnStopClient")) Then DisableOnStopClient = Service_Node.Attributes("DisableOnStopClient").Value
            If Not IsNothing(Service_Node.Attributes("BlockWithClient")) Then BlockWithClient = Service_Node.Attributes("BlockWithClient").Value
            If Not IsNothing(Service_Node.Attributes("IsVisible")) Then IsVisible = Service_Node.Attributes("IsVisible").Value
            If Not IsNothing(Service_Node.Attributes("CanOnlyDisable")) Then CanOnlyDisable = Service_Node.Attributes("CanOnlyDisable").Value
            If Not IsNothing(Service_Node.Attributes("DayOrMonth2")) Then DayOrMonth = Service_Node.Attributes("DayOrMonth2").Value
            If Not IsNothing(Service_Node.Attributes("PeriodLen")) Then PeriodLen = Service_Node.Attributes("PeriodLen").Value
            If Not IsNothing(Service_Node.Attributes("ServiceFeeDate")) Then ServiceFeeDate = Service_Node.Attributes("ServiceFeeDate").Value
            If Not IsNothing(Service_Node.Attributes("PartFee")) Then PartFee = Service_Node.Attributes("PartFee").Value
            If Not IsNothing(Service_Node.Attributes("AfterDisablePrintToLog")) Then AfterDisablePrintToLog = Service_Node.Attributes("AfterDisablePrintToLog").Value
            ' Configs older than version 23 had no PayTime or ServiceType attributes. Here PayTime
            ' falls back to PostFee only when PayOnEnable is false. The type is taken from the
            ' separate flags in the order SMS, then email, then TV, so an element marked both SMS
            ' and email becomes an SMS service.
            If CFG_VER < 23 Then
                If Not IsNothing(Service_Node.Attributes("PayOnEnable")) Then PayOnEnable = Service_Node.Attributes("PayOnEnable").Value
                If Not PayOnEnable Then PayTime = Settings.PayTimeInfo.PostFee

                If Not IsNothing(Service_Node.Attributes.GetNamedItem("IsSMSService")) Then IsSMSService = Service_Node.Attributes.GetNamedItem("IsSMSService").Value
                If Not IsNothing(Service_Node.Attributes.GetNamedItem("IsEmailService")) Then IsEmailService = Service_Node.Attributes.GetNamedItem("IsEmailService").Value
                If Not IsNothing(Service_Node.Attributes("IsTVService")) Then IsTVService = Service_Node.Attributes("IsTVService").Value
                If IsSMSService Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SMSservice
                ElseIf IsEmailService Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.EmailService
                ElseIf IsTVService > 0 Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                End If

            Else
                ' Newer configs store PayTime and ServiceType directly, but the GUID prefix check
                ' below can still replace the stored type.
                If Not IsNothing(Service_Node.Attributes("PayTime")) Then PayTime = Service_Node.Attributes("PayTime").Value
                If Not IsNothing(Service_Node.Attributes("ServiceType")) Then ServiceType = Service_Node.Attributes("ServiceType").Value
                'workaround
                Dim lSID As Long = Mid(NewServiceGUID.ToString, 1, 6)
                If lSID = 128500 Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                ElseIf lSID = 128501 Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV
                ElseIf lSID = 128502 Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TV24h
                ElseIf lSID = 128503 Then
                    ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY
                End If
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

            ' The LinkedGUIDs text is held in LinkedToTiksStr and parsed into LinkedGUIDs before
            ' that variable is reused for the LinkedToTiks attribute.
            If Not IsNothing(Service_Node.Attributes("LinkedGUIDs")) Then LinkedToTiksStr = Service_Node.Attributes("LinkedGUIDs").Value
            Try
                ' LinkedGUIDs are parsed only when Ver is 95 or more. Entries are split on "||"
                ' and kept only if longer than four characters and numeric, so "123456||12||abc"
                ' yields just 123456. A failure part way through keeps the entries added so far.
                If Ver >= 95 Then
                    Dim linksplit As String() = Split(LinkedToTiksStr, "||")
                    For Each Line In linksplit
                        If Line.Length > 4 Then
                            If IsNumeric(Line) Then LinkedGUIDs.Add(CType(Line, Long))
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
            If Not IsNothing(Service_Node.Attributes("LinkedToTiks")) Then LinkedToTiksStr = Service_Node.Attributes("LinkedToTiks").Value
            ' Unlike the other lists, LinkedToTiks entries have no length filter and no Ver check.
            ' Every numeric entry is kept except the one compared value, and the comparison is
            ' done as Double before the entry is added as Long.
            Dim linksplit2 As String() = Split(LinkedToTiksStr, "||")
            For Each Line In linksplit2
                If IsNumeric(Line) Then
                    If CType(Line, Double) <> 12211221122112 Then
                        LinkedToTiks.Add(CType(Line, Long))
                    End If
                End If
            Next
            If Not IsNothing(Service_Node.Attributes("ServicesToDisable")) Then ServicesToDisable = Service_Node.Attributes("ServicesToDisable").Value
            Try
                ' ServicesToDisable uses the same rules as LinkedGUIDs: Ver 95 or more, "||"
                ' separated, numeric, and longer than four characters.
                If Ver >= 95 Then
                    Dim linksplit As String() = Split(ServicesToDisable, "||")
                    For Each Line In linksplit
                        If Line.Length > 4 Then
                            If IsNumeric(Line) Then ServicesToDisable3.Add(CType(Line, Long))
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

            If Not IsNumeric(NewServiceGUID) Then NewServiceGUID = 0
            ' Before Ver 143, double quotes in the name are replaced by single quotes.
            If Ver < 143 Then
                NewServiceName = NewServiceName.Replace("""", "'")
            End If
            ' RootService2 is comma separated and non-numeric pieces are dropped, so "5,x,7" gives
            ' 5 and 7. An absent attribute splits into one empty piece and leaves the list empty.
            For Each ItemN In Split(RootService2, ",")
                If IsNumeric(ItemN) Then RootServiceGUID2.Add(CType(ItemN, Long))
            Next

            ' OtherData is decoded only for FriendlyAccess services. It holds six positional "||"
            ' fields: speed, speed type, list, informer, period and max start count.
            If ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                If Not IsNothing(Service_Node.Attributes("OtherData")) Then
                    ' With fewer than six fields the indexing throws here and is logged. Fields
                    ' already read are kept and the rest stay at their defaults, so "50||1" sets
                    ' speed 50 and type 1 only. The load itself carries on.
                    Try
                        Dim fls As String() = Split(Service_Node.Attributes("OtherData").Value, "||")
                        fls(0) = fls(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNumeric(fls(0)) Then FriendlySpeed = CSng(fls(0))
                        If IsNumeric(fls(1)) Then FriendlySpeedType = CInt(fls(1))
                        If IsNumeric(fls(2)) Then FriendlyList = CLng(fls(2))
                        ' The informer field is numeric text, so CBool turns "0" into False and
                        ' "1" into True.
                        If IsNumeric(fls(3)) Then FriendlyInformer = CBool(fls(3))
                        If IsNumeric(fls(4)) Then FriendlyPeriod = CInt(fls(4))
                        If IsNumeric(fls(5)) Then FriendlyMaxStartCount = CInt(fls(5))
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

            End If
            ' A service already registered under this GUID is updated in place, so existing
            ' references to it see the new values. Otherwise a new object is built from the core
            ' fields.
            Dim NewService As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(NewServiceGUID)
            ' Configs before version 97 had a single pay size, so both pay sizes get the same
            ' value.
            If CFG_VER < 97 Then
                PaySize2 = PaySize
            End If
            If IsNothing(NewService) Then
                NewService = New Settings.CustomServiceInfo(NewServiceName, PaySize, DayOfFeeMode, NewServiceGUID, GetoutAfterPeriod, IsVisible, StartCost2, UseTelnet, TelnetConnection, OnCommands, OffCommands, ServiceType, UseScript, LinkedOnScriptGUID, LinkedOffScriptGUID, LinkedGUIDs)
            Else
                NewService.Name = NewServiceName
                NewService.PaySize = PaySize
                NewService.OnetimePaymentType = DayOfFeeMode
                NewService.GetoutAfterPeriod = GetoutAfterPeriod
                NewService.IsVisible = IsVisible
                NewService.StartCost = StartCost2
                NewService.UseTelnet = UseTelnet
                NewService.TelnetConnection = TelnetConnection
                NewService.OnCommands = OnCommands
                NewService.OffCommands = OffCommands
                NewService.ServiceType = ServiceType
                NewService.UseScript = UseScript
                NewService.LinkedOnScriptGUID = LinkedOnScriptGUID
                NewService.LinkedOffScriptGUID = LinkedOffScriptGUID
                ' The old list object is emptied before the new one replaces it, so any holder of
                ' the old list now sees it empty.
                NewService.LinkedGUIDs.Clear()
                NewService.LinkedGUIDs = LinkedGUIDs
            End If
            With NewService
                ' The remaining assignments run while holding a lock on the service, so code that
                ' also locks on it does not see a half-applied update.
                SyncLock NewService
                    .CanOnlyDisable = CanOnlyDisable
                    .NewGUID = NewGUID

                    .LinkedToTiks.Clear()
                    .LinkedToTiks = LinkedToTiks
                    .PayAfterDay2 = PayAfterDay2
                    .ShutdownTime = PayDate

                    .DisableOnStopClient = DisableOnStopClient
                    .BlockWithClient = BlockWithClient
                    .PaysLimit = PaysLimit
                    .Comment = Comment
                    .ServiceFeeDate = ServiceFeeDate
                    .DayOrMonth2 = DayOrMonth
                    .PeriodLen = PeriodLen
                    .PayTime = PayTime
                    .PartFee = PartFee
                    .RootService = RootServiceGUID
                    .RootService2 = RootServiceGUID2
                    .PayIfClientStoped = PayIfClientStoped
                    ' Tags are stored encoded and are decoded through BASE64ToString before being
                    ' kept.
                    .Tag = BASE64ToString(Tag)
                    .Tag2 = BASE64ToString(Tag2)
                    .FeeAfterNpays = FeeAfterNpays
                    .AutoRecalculate = AutoRecalculate
                    .AfterDisablePrintToLog = AfterDisablePrintToLog
                    .OneStartPerClinet = OneStartPerClinet
                    .ServicesToDisable = ServicesToDisable3
                    .DisableAfterPeriod = DisableAfterPeriod
                    .StopCost = StopCost2
                    .PaySize2 = PaySize2
                    .AddressList = AddressList
                    .UsePools = UsePools
                    .LinkedPoolGUID = LinkedPoolGUID
                    .LinkedPoolGUID2 = LinkedPoolGUID2
                    .DisableIfNoMoney = DisableIfNoMoney
                    ' Before version 22 the payment schedule came from separate flags. They are
                    ' mapped onto PayAfterDay2, PaysLimit, OnetimePaymentType and the period
                    ' fields, overwriting the raw values just assigned above.
                    If CFG_VER < 22 Then 'multipayments from 22
                        If Not IsNothing(Service_Node.Attributes("DisableAfterNpays")) Then DisableAfterNpays = Service_Node.Attributes("DisableAfterNpays").Value

                        ' A one-time service is limited to one payment. A recurring one keeps the
                        ' read limit only when DisableAfterNpays was set; otherwise the limit
                        ' becomes 0.
                        If OneTimeService Then
                            .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime
                            .PaysLimit = 1
                        Else
                            If Not DisableAfterNpays Then .PaysLimit = 0
                        End If
                        ' This branch always overwrites PayAfterDay2, which is why the one-time
                        ' setting is applied again at the end of this block.
                        If PayAfterDay Then
                            .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everyday
                        Else
                            .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                            ' The old PayAfterDay2 code chooses the schedule: 0 sets the one-time
                            ' mode to AfterNdays, 1 keeps Everymonth, 2 gives WithFee, and 3 sets
                            ' the one-time mode to AtSelectedDate.
                            If PayAfterDay2 = 0 Then 'multipayments after from 19
                                .OnetimePaymentType = Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays
                            ElseIf PayAfterDay2 = 1 Then 'multipayments from 11
                                .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                            ElseIf PayAfterDay2 = 2 Then 'multipayments from 11
                                .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee
                            ElseIf PayAfterDay2 = 3 Then
                                .OnetimePaymentType = Settings.CustomServiceInfo.ServiceOneTimePaymentType.AtSelectedDate
                            End If
                            ' Codes outside 1 to 3, including 0, then take the period from
                            ' DayOrMonth. For example, code 0 with DayOrMonth 1 ends as
                            ' Everymonth, AfterNdays, FreeLen and a 30-day period.
                            If PayAfterDay2 < 1 OrElse PayAfterDay2 > 3 Then
                                If DayOrMonth = 0 Then 'multipayments from 5 v2
                                    .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay
                                ElseIf DayOrMonth = 1 Then
                                    .DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.FreeLen
                                    .PeriodLen = 30
                                ElseIf DayOrMonth = 2 Then
                                    .DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.DateToDate
                                End If
                            End If
                        End If
                        ' This restores OneTime, which the daily or monthly assignment above would
                        ' otherwise have replaced.
                        If OneTimeService Then
                            .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime
                        End If
                    ElseIf CFG_VER < 24 Then
                        If .PayAfterDay2 > 2 Then
                            .PayAfterDay2 += 1
                        End If
                    End If
                    ' Before version 27, a GUID starting with 128500 forces the Smotreshka type.
                    ' This also covers configs under 23, which skip the prefix check earlier on.
                    If CFG_VER < 27 Then 'SMOTRESHKA
                        If NewServiceGUID.ToString.StartsWith("128500") Then
                            .ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                        End If
                    End If
                    ' Any period mode above 1 is clamped to DateToDate, so a stored 5 ends as
                    ' DateToDate.
                    If .DayOrMonth2 > 1 Then
                        .DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.DateToDate
                    End If
                    ' StopAds and FriendlyAccess services always get AddressList set, whatever the
                    ' attribute said.
                    If .ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.StopAds Or .ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                        .AddressList = True
                    End If
                    ' The friendly-access values are written for every service type. Types other
                    ' than FriendlyAccess receive the defaults.
                    .FriendlySpeed = FriendlySpeed
                    .FriendlySpeedType = FriendlySpeedType
                    .FriendlyList = FriendlyList
                    .FriendlyInformer = FriendlyInformer
                    .FriendlyPeriod = FriendlyPeriod
                    .FriendlyMaxStartCount = FriendlyMaxStartCount
                End SyncLock
            End With
            ' This runs only after the service has been fully applied, just before it is returned.
            RefDBoj()
            Return NewService
        Catch ex As Exception
            ' Any conversion or lookup error is logged and Nothing is returned. A service found by
            ' GUID may already have been changed in place by that point.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

End Class
End Namespace
