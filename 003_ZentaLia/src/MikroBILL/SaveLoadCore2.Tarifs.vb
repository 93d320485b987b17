' Builds a Settings.TarifInfo from the attributes of one tariff XML node, or updates the tariff
' already found under the same GUID. The single function first reads each optional attribute into
' a local that starts at a default. It then folds in values from older configuration versions and
' copies the locals onto the tariff object in one pass. The delimited attributes "General",
' "MonthTrafLimits", "DayTrafLimits", "TimeBillingData" and "VariableTrafficCost_" are split into
' speed limits, traffic limits and hourly tables, with Core_Base.TimeBill filling the tables.
' Besides the returned object, it writes shared state in Core_Base.SLC.TarifsToChangeList and,
' before MyParams is initialized, in MyParams.ClientServices and the existing tariffs.
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Xml
Imports SharedLib
Imports Ionic.Zip
Imports Newtonsoft.Json
Imports System.Timers
Imports System.ServiceModel
Imports Renci.SshNet
Imports MikrotikAPI

Namespace ZentaLia


    Partial Friend Class SaveLoadCore2

#Region "Tarif Inmport/Export to XML"

        ''' <summary>
        ''' Two version numbers steer the migrations. Core_Base.Ver gates reads of legacy attribute
        ''' names and values. CFG_VER gates fix-ups of the values already read, and its default is
        ''' 999, so a caller that omits it skips every CFG_VER migration below 999. Returns the
        ''' filled tariff, or Nothing when any step throws.
        ''' </summary>
        Public Function GetTarifFromXML(ByVal Tarifs_Node As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Settings.TarifInfo
            ' Every CBool, CInt, CLng, CSng and CDate below throws on a malformed value, for
            ' example CBool("yes"). The Catch at the end handles that, so one bad attribute
            ' outside the small inner Try blocks makes the whole function return Nothing.
            Try
                'определения ненеобходимых для тарифа переменных
                Dim TarifName As String = ""
                Dim Note As String = ""
                Dim SKAT_DPI_Name As String = ""
                ' Stays 0 when the node has no GUID attribute, and 0 is then the key handed to
                ' FindTarifIndexFromGUID and finally stored as the tariff's GUID.
                Dim GUID As Long = 0
                Dim TrafficCost As String = ""
                Dim TrafficCostOut As String = ""
                Dim TimeBillingData As String = ""
                Dim RADIUS_Attributes As List(Of Settings.RADIUS_Attribute_Info)
                Dim RefreshIP As Boolean = False
                Dim DayCost As Single = 0.0F
                Dim DayOrMonthCost As Integer = 0
                Dim DayOrMonth2 As Integer = 0
                Dim NoCheckTraffic As Boolean = False
                Dim Credit As Single = 0.0F
                Dim CreditSpeedProz As Single = 0.0F
                Dim CreditSpeedType As Integer = 0
                Dim PayIfActive As Boolean = False
                Dim AlwaysFullPay As Boolean = False
                Dim NoPayOnLowerTariff As Boolean = False
                Dim CorrectBallanceOnPrePayment As Boolean = False
                Dim AfterBlockMonthPaymentNeeded As Boolean = False
                Dim LinkedFriendlyAccess As Long = -1
                Dim DefaultBallance As Decimal = 0
                ' Overwritten by the integer in "PayIfStopedType" and stored in
                ' TarifInfo.PayIfStopedType. ByOrder is only the fallback when that attribute is
                ' absent.
                Dim FeeType As Settings.TarifInfo.DaysToFullPayType = Settings.TarifInfo.DaysToFullPayType.ByOrder
                Dim PayIfStoped As Boolean = False
                Dim AutoStoped As Integer = 0
                ' These defaults are what a config written without the matching attributes ends up
                ' with. For example, PeriodLen becomes 30, PortFeeMaxDays 999, PartPayAfterDays 15
                ' and MinTrafficSize 10 (before the CFG_VER < 1 rule below).
                Dim PeriodLen As Single = 30
                Dim UserManagerProfile As String = ""
                Dim SimpleQueueParent As String = ""
                Dim UseFriendlyAccess As Boolean = False
                Dim UseMinTraffic As Boolean = False
                Dim LinkedOnScriptGUID As Long = 0
                Dim FriendlyAccessLength As Single = 15
                Dim FriendlyAccessMaxStartCount As Integer = 2
                Dim LinkedTurbo As Long = 0
                Dim LinkedDelayedPay As Long = 0
                Dim TarifDescr As String = ""
                Dim TelnetConnection As String = ""
                Dim AutoAddClientsList As String = ""
                Dim AutoAddClients As Boolean = False
                Dim CallerIDMode As Integer = 0
                Dim GroupOnBallance As Boolean = False
                Dim UseCallerID As Boolean = False
                Dim VariableTrafficCost As String = ""
                Dim UseTimePay As Boolean = False
                Dim ChangeTarifCost As Single = 0
                Dim ChangeTarifTerms As Integer = 0
                Dim ChangeTarifTerms2 As Integer = 0
                Dim TarifsToChange As String = ""
                Dim AfterChangeTarifUseRecalculate As Boolean = False
                Dim AfterEndTarifUseRecalculate As Boolean = False
                Dim LinkedPoolGUID As Long = 0
                Dim LinkedPoolGUID2 As Long = 0
                Dim DHCPinInterface As String = ""
                Dim PayTime As Integer = 1
                Dim PortPay As Single = 0
                Dim PartPay As Boolean = True
                Dim PartPayOnCreate As Boolean = True
                Dim PortFeeMaxDays As Integer = 999
                Dim PartPayType As Settings.TarifInfo.PartPayTypeInfo = Settings.TarifInfo.PartPayTypeInfo.Always
                Dim PartPayAfterDays As Integer = 15
                Dim PartPayAfterBlock As Boolean = False
                Dim ResetTrafficAfterSetTarif As Boolean = False
                Dim MakeStaticMACOnly As Boolean = True
                Dim ContractPreffix As String = ""
                Dim GetoutAfterPeriod As Boolean = True
                Dim DefInterface As String = ""
                Dim OutInterface As String = ""
                Dim FreeTraffic As Single = 0
                Dim FreeTime As Long = 0
                Dim AccessWhenBlocked As Boolean = False
                Dim AccessWhenBlockedSpeedPercent As Single = 0
                Dim AccessWhenBlockedType As Integer = 0
                Dim BlockWithoutAgent As Boolean = False
                Dim UseSMS As Boolean = True
                Dim UseEmail As Boolean = True
                Dim PPPprofile As String = ""
                Dim PPPprofile2 As String = ""
                Dim NoWriteGetway As Boolean = False
                Dim InputTrafWithOutput As Boolean = False
                Dim TarifFeeDate As Integer = 1
                Dim DefaultBallanceOption As Boolean = False
                Dim TarifFeeTime As Integer = 0
                Dim UseTarifFeeTime As Boolean = False
                Dim FeeTime As String = "00:00"
                Dim MinTrafficSize As Single = 10.0F
                Dim BlockIfNoMoneyToPay As Boolean = False
                Dim LinkedReservation As Long = 0
                Dim UseBlockTariff As Boolean = True
                Dim UseReserving As Boolean = False
                Dim UseTurbo As Boolean = False
                Dim UseDelayedPay As Boolean = False
                Dim LinkedOffScriptGUID As Long = 0
                Dim LinkedTelnetConnection As Long = 0
                Dim TelnetOnCommands As String = ""
                Dim TelnetOffCommands As String = ""
                Dim UseTelnet As Boolean = False
                Dim UseScript As Boolean = False
                Dim Information As String = ""
                Dim PaymentAsPrevPayment As Boolean = False
                Dim PlanedStartAtFirst As Boolean = False
                Dim NoPayAtTheEnd As Single = 0.0F
                Dim PlanedStartAtFirstSize As Integer = 3
                Dim FeeAfterNPays As Integer = 0
                Dim EnterTariffServicesListGUIDs As New List(Of Long)
                Dim EnterTariffServicesListGUIDs2 As New List(Of Long)
                Dim LeaveTariffServicesListGUIDs As New List(Of Long)
                Dim LeaveTariffServicesListGUIDs2 As New List(Of Long)
                Dim ClientStartServicesListGUIDs As New List(Of Long)
                Dim ClientStartServicesListGUIDs2 As New List(Of Long)
                Dim ClientStopServicesListGUIDs As New List(Of Long)
                Dim ClientStopServicesListGUIDs2 As New List(Of Long)

                ' -1 is the value for "no UserSide ID". Configs before 56 that stored 0 are mapped
                ' to -1 near the end, so both spellings end up the same.
                Dim UserSideTariffID As Long = -1

                RADIUS_Attributes = New List(Of Settings.RADIUS_Attribute_Info)

                Dim Attr_Name As String = "TarifName"
                ' Core_Base.Ver, not CFG_VER, decides which name attribute is read. Under version
                ' 25 the name is taken from "GroupName" instead of "TarifName".
                If Core_Base.Ver < 25 Then Attr_Name = "GroupName"

                ' Each optional attribute follows this pattern: the local is overwritten only when
                ' the attribute exists, so absent attributes keep the defaults above.
                ' XmlAttributeCollection looks names up case-sensitively, so spellings such as
                ' "FeeAfterNpays", "PayIfstopedDays" and "VariableTrafficCost_" must match the
                ' writer exactly.
                If Not IsNothing(Tarifs_Node.Attributes(Attr_Name)) Then
                    TarifName = Tarifs_Node.Attributes(Attr_Name).Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("SKAT_DPI_Name")) Then
                    SKAT_DPI_Name = Tarifs_Node.Attributes("SKAT_DPI_Name").Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("Note")) Then
                    Note = Tarifs_Node.Attributes("Note").Value()
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UserSideTariffID")) Then
                    ' CLng accepts a fractional text and rounds it half to even, so "2.5" gives 2
                    ' and "3.5" gives 4. A non-numeric value throws.
                    UserSideTariffID = CLng(Tarifs_Node.Attributes("UserSideTariffID").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("GUID")) Then
                    GUID = CLng(Tarifs_Node.Attributes("GUID").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("TrafficCost")) Then
                    ' TrafficCost stays text here and is converted with CSng only when it is put
                    ' on the tariff. An absent attribute leaves "", and CSng("") throws, so in
                    ' practice a tariff node must carry "TrafficCost". The same holds for
                    ' "TrafficCostOut".
                    TrafficCost = Tarifs_Node.Attributes("TrafficCost").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("TrafficCostOut")) Then
                    TrafficCostOut = Tarifs_Node.Attributes("TrafficCostOut").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("DayCost")) Then
                    ' The separator is normalized to Core_Base.GoodDecimalSeparator before the
                    ' culture-dependent CSng. The result is then rounded to two places away from
                    ' zero, so 0.125 becomes 0.13 rather than the half-to-even 0.12.
                    DayCost = Math.Round(CSng(Tarifs_Node.Attributes("DayCost").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("DayOrMonthCost")) Then
                    ' Kept as a plain Integer here and cast to TariffPaymentType only at
                    ' construction. The CFG_VER < 24 shift and the 0-to-5 clamp near the end
                    ' adjust it afterwards.
                    DayOrMonthCost = CInt(Tarifs_Node.Attributes("DayOrMonthCost").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("DayOrMonth2")) Then
                    DayOrMonth2 = CInt(Tarifs_Node.Attributes("DayOrMonth2").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("NoCheckTraffic")) Then
                    NoCheckTraffic = CBool(Tarifs_Node.Attributes("NoCheckTraffic").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("Credit")) Then
                    ' Credit gets the same normalize-then-round treatment as DayCost.
                    ' CreditSpeedProz just below gets only the separator fix, with no rounding.
                    Credit = Math.Round(CSng(Tarifs_Node.Attributes("Credit").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("CreditSpeedProz")) Then
                    CreditSpeedProz = CSng(Tarifs_Node.Attributes("CreditSpeedProz").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                End If

                If Not IsNothing(Tarifs_Node.Attributes("CreditSpeedType")) Then
                    CreditSpeedType = CInt(Tarifs_Node.Attributes("CreditSpeedType").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PayIfActive")) Then
                    PayIfActive = CBool(Tarifs_Node.Attributes("PayIfActive").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("NoPayOnLowerTariff")) Then
                    NoPayOnLowerTariff = CBool(Tarifs_Node.Attributes("NoPayOnLowerTariff").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AlwaysFullPay")) Then
                    AlwaysFullPay = CBool(Tarifs_Node.Attributes("AlwaysFullPay").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("Information")) Then
                    Information = Tarifs_Node.Attributes("Information").Value()
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PaymentAsPrevPayment")) Then
                    PaymentAsPrevPayment = CBool(Tarifs_Node.Attributes("PaymentAsPrevPayment").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("CorrectBallanceOnPrePayment")) Then
                    CorrectBallanceOnPrePayment = CBool(Tarifs_Node.Attributes("CorrectBallanceOnPrePayment").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AfterBlockMonthPaymentNeeded")) Then
                    AfterBlockMonthPaymentNeeded = CBool(Tarifs_Node.Attributes("AfterBlockMonthPaymentNeeded").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UserManagerProfile")) Then
                    UserManagerProfile = Tarifs_Node.Attributes("UserManagerProfile").Value()
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UseFriendlyAccess")) Then
                    UseFriendlyAccess = CBool(Tarifs_Node.Attributes("UseFriendlyAccess").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LinkedFriendlyAccess")) Then
                    LinkedFriendlyAccess = CLng(Tarifs_Node.Attributes("LinkedFriendlyAccess").Value())
                End If

                ' FriendlyAccessLength and FriendlyAccessMaxStartCount are not stored on the
                ' tariff. Their only use is the friendly-access migration near the end, where the
                ' values from this node go onto every service created there.
                If Not IsNothing(Tarifs_Node.Attributes("FriendlyAccessLength")) Then
                    FriendlyAccessLength = CSng(Tarifs_Node.Attributes("FriendlyAccessLength").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                End If
                If Not IsNothing(Tarifs_Node.Attributes("FriendlyAccessMaxStartCount")) Then
                    FriendlyAccessMaxStartCount = CInt(Tarifs_Node.Attributes("FriendlyAccessMaxStartCount").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("FeeAfterNpays")) Then
                    FeeAfterNPays = CInt(Tarifs_Node.Attributes("FeeAfterNpays").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("NoPayAtTheEnd")) Then
                    ' Unlike most Single fields, NoPayAtTheEnd is converted without the separator
                    ' replacement, so its text must already use the running culture's separator.
                    ' ChangeTarifCost and AccessWhenBlockedSpeedPercent are read the same way.
                    NoPayAtTheEnd = CSng(Tarifs_Node.Attributes("NoPayAtTheEnd").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PeriodLen")) Then
                    ' PeriodLen keeps its default of 30 when the attribute is missing. Fractional
                    ' values are allowed because it is a Single.
                    PeriodLen = CSng(Tarifs_Node.Attributes("PeriodLen").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                End If

                ' Under program version 122 a tariff could carry a UseBallanceStaticInterface
                ' flag, and when it is set DefInterface also serves as the outgoing interface. The
                ' inner Try swallows a conversion failure here, so only this legacy step is lost,
                ' not the tariff.
                Try
                    If Core_Base.Ver < 122 Then
                        Dim UseStaticInterFace As Boolean = False

                        If Not IsNothing(Tarifs_Node.Attributes("UseBallanceStaticInterface")) Then
                            UseStaticInterFace = CBool(Tarifs_Node.Attributes("UseBallanceStaticInterface").Value())
                        End If

                        If Not IsNothing(Tarifs_Node.Attributes("DefInterface")) Then
                            DefInterface = CStr(Tarifs_Node.Attributes("DefInterface").Value())
                        End If
                        ' This assignment comes before the "OutInterface" attribute is read
                        ' further down, so an explicit OutInterface attribute still wins.
                        ' DefInterface is read again unconditionally later and gets the same
                        ' value.
                        If UseStaticInterFace Then OutInterface = DefInterface
                    End If
                Catch ex As Exception

                End Try

                If Not IsNothing(Tarifs_Node.Attributes("EnterTariffServicesListGUIDs")) Then
                    ' Service lists are "|"-separated GUIDs. With StringSplitOptions.None, empty
                    ' pieces survive the split, and IsNumeric drops them together with any
                    ' non-numeric piece, so "5|x||7" yields 5 and 7. Order and duplicates are kept
                    ' as written.
                    For Each S In Tarifs_Node.Attributes("EnterTariffServicesListGUIDs").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then EnterTariffServicesListGUIDs.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("EnterTariffServicesListGUIDs2")) Then
                    For Each S In Tarifs_Node.Attributes("EnterTariffServicesListGUIDs2").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then EnterTariffServicesListGUIDs2.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LeaveTariffServicesListGUIDs")) Then
                    For Each S In Tarifs_Node.Attributes("LeaveTariffServicesListGUIDs").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then LeaveTariffServicesListGUIDs.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LeaveTariffServicesListGUIDs2")) Then
                    For Each S In Tarifs_Node.Attributes("LeaveTariffServicesListGUIDs2").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then LeaveTariffServicesListGUIDs2.Add(CLng(S))
                    Next
                End If


                ' The client start and stop lists use the same "|" format and filtering, each into
                ' its own fresh List.
                If Not IsNothing(Tarifs_Node.Attributes("ClientStartServicesListGUIDs")) Then
                    For Each S In Tarifs_Node.Attributes("ClientStartServicesListGUIDs").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then ClientStartServicesListGUIDs.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ClientStartServicesListGUIDs2")) Then
                    For Each S In Tarifs_Node.Attributes("ClientStartServicesListGUIDs2").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then ClientStartServicesListGUIDs2.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ClientStopServicesListGUIDs")) Then
                    For Each S In Tarifs_Node.Attributes("ClientStopServicesListGUIDs").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then ClientStopServicesListGUIDs.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ClientStopServicesListGUIDs2")) Then
                    For Each S In Tarifs_Node.Attributes("ClientStopServicesListGUIDs2").Value.Split({"|"c}, StringSplitOptions.None)
                        If IsNumeric(S) Then ClientStopServicesListGUIDs2.Add(CLng(S))
                    Next
                End If

                If Not IsNothing(Tarifs_Node.Attributes("RADIUS_Attributes")) Then
                    ' Attributes are separated by "**", and each one splits on "||" into exactly
                    ' three fields: a numeric code passed through CInt, then two strings passed
                    ' unchanged. "26||A||B**junk" yields one attribute. A value that itself
                    ' contains "||" gives more than three fields and is dropped.
                    Dim Str1() As String = Split(Tarifs_Node.Attributes("RADIUS_Attributes").Value(), "**")
                    For Each S In Str1
                        Dim Str2() As String = Split(S, "||")
                        If Str2.Length = 3 AndAlso IsNumeric(Str2(0)) Then
                            Dim A As New Settings.RADIUS_Attribute_Info(CInt(Str2(0)), Str2(1), Str2(2))
                            If Not IsNothing(A) Then RADIUS_Attributes.Add(A)
                        End If
                    Next
                End If


                If Not IsNothing(Tarifs_Node.Attributes("OutInterface")) Then
                    OutInterface = Tarifs_Node.Attributes("OutInterface").Value
                End If
                If Not IsNothing(Tarifs_Node.Attributes("DefaultBallance")) Then
                    ' DefaultBallance is a Decimal but is parsed through CSng and rounded as a
                    ' Double. Its precision is therefore that of a Single, about seven significant
                    ' digits, before the two-place rounding.
                    DefaultBallance = Math.Round(CSng(Tarifs_Node.Attributes("DefaultBallance").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PayIfStoped")) Then
                    PayIfStoped = CBool(Tarifs_Node.Attributes("PayIfStoped").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PayIfstopedDays")) Then
                    ' The "PayIfstopedDays" attribute fills the local AutoStoped, which is written
                    ' to TarifInfo.PayIfstopedDays.
                    AutoStoped = CInt(Tarifs_Node.Attributes("PayIfstopedDays").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PayIfStopedType")) Then
                    ' The integer goes into the enum-typed FeeType by implicit conversion, with no
                    ' range check, so any integer is accepted. "PartPayType" below is handled the
                    ' same way.
                    FeeType = CInt(Tarifs_Node.Attributes("PayIfStopedType").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("ContractPreffix")) Then
                    ContractPreffix = Tarifs_Node.Attributes("ContractPreffix").Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AutoAddRanges")) Then
                    ' Kept as raw text here. It is parsed into IPRange objects only after the
                    ' tariff object exists, replacing that tariff's AutoAddRanges.
                    AutoAddClientsList = Tarifs_Node.Attributes("AutoAddRanges").Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("UseSMS")) Then
                    UseSMS = CBool(Tarifs_Node.Attributes("UseSMS").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("UseEmail")) Then
                    UseEmail = CBool(Tarifs_Node.Attributes("UseEmail").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ReservingEnabled")) Then
                    UseReserving = CBool(Tarifs_Node.Attributes("ReservingEnabled").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LinkedReservation")) Then
                    LinkedReservation = CLng(Tarifs_Node.Attributes("LinkedReservation").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PlanedStartAtFirst")) Then
                    PlanedStartAtFirst = CBool(Tarifs_Node.Attributes("PlanedStartAtFirst").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PlanedStartAtFirstSize")) Then
                    PlanedStartAtFirstSize = CInt(Tarifs_Node.Attributes("PlanedStartAtFirstSize").Value())
                End If


                If Not IsNothing(Tarifs_Node.Attributes("RefreshIP")) Then
                    RefreshIP = CBool(Tarifs_Node.Attributes("RefreshIP").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("TarifFeeTime")) Then
                    TarifFeeTime = CInt(Tarifs_Node.Attributes("TarifFeeTime").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("UseBlockTariff")) Then
                    UseBlockTariff = CBool(Tarifs_Node.Attributes("UseBlockTariff").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UseTelnet")) Then
                    UseTelnet = CBool(Tarifs_Node.Attributes("UseTelnet").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("TelnetConnection")) Then
                    ' The "TelnetConnection" attribute is read as a Long link into
                    ' LinkedTelnetConnection and stored as TarifInfo.TelnetConnection.
                    LinkedTelnetConnection = CLng(Tarifs_Node.Attributes("TelnetConnection").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("TelnetOnCommands")) Then
                    TelnetOnCommands = CStr(Tarifs_Node.Attributes("TelnetOnCommands").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("TelnetOffCommands")) Then
                    TelnetOffCommands = CStr(Tarifs_Node.Attributes("TelnetOffCommands").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UseScript")) Then
                    UseScript = CBool(Tarifs_Node.Attributes("UseScript").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LinkedOnScriptGUID")) Then
                    LinkedOnScriptGUID = CLng(Tarifs_Node.Attributes("LinkedOnScriptGUID").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LinkedOffScriptGUID")) Then
                    LinkedOffScriptGUID = CLng(Tarifs_Node.Attributes("LinkedOffScriptGUID").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LinkedTurbo")) Then
                    LinkedTurbo = CLng(Tarifs_Node.Attributes("LinkedTurbo").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("LinkedDelayedPay")) Then
                    LinkedDelayedPay = CLng(Tarifs_Node.Attributes("LinkedDelayedPay").Value)
                End If
                ' The attribute names "TurboEnabled", "DelayedFeeEnabled" and "ReservingEnabled"
                ' differ from the locals they fill (UseTurbo, UseDelayedPay, UseReserving). They
                ' are written back under the attribute names.
                If Not IsNothing(Tarifs_Node.Attributes("TurboEnabled")) Then
                    UseTurbo = CBool(Tarifs_Node.Attributes("TurboEnabled").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("DelayedFeeEnabled")) Then
                    UseDelayedPay = CBool(Tarifs_Node.Attributes("DelayedFeeEnabled").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AutoAddClients")) Then
                    AutoAddClients = CBool(Tarifs_Node.Attributes("AutoAddClients").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("UseCallerID")) Then
                    UseCallerID = CBool(Tarifs_Node.Attributes("UseCallerID").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("CallerIDMode")) Then
                    CallerIDMode = CInt(Tarifs_Node.Attributes("CallerIDMode").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("GroupOnBallance")) Then
                    GroupOnBallance = CBool(Tarifs_Node.Attributes("GroupOnBallance").Value)
                End If

                ' Raw "/\"-separated rule text. It feeds the separate TimeBilling2 table, not the
                ' speed table built from "TimeBillingData".
                If Not IsNothing(Tarifs_Node.Attributes("VariableTrafficCost_")) Then
                    VariableTrafficCost = CStr(Tarifs_Node.Attributes("VariableTrafficCost_").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UseTimePay")) Then
                    UseTimePay = CBool(Tarifs_Node.Attributes("UseTimePay").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ChangeTarifCost")) Then
                    ChangeTarifCost = CSng(Tarifs_Node.Attributes("ChangeTarifCost").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ChangeTarifTerms")) Then
                    ChangeTarifTerms = CInt(Tarifs_Node.Attributes("ChangeTarifTerms").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ChangeTarifTerms2")) Then
                    ChangeTarifTerms2 = CInt(Tarifs_Node.Attributes("ChangeTarifTerms2").Value())
                End If

                ' Raw "/|\"-separated text. It is added as is to a shared list and parsed into
                ' this tariff's TarifsToChange near the end.
                If Not IsNothing(Tarifs_Node.Attributes("TarifsToChange")) Then
                    TarifsToChange = CStr(Tarifs_Node.Attributes("TarifsToChange").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("TarifDescr")) Then
                    TarifDescr = CStr(Tarifs_Node.Attributes("TarifDescr").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("AfterChangeTarifUseRecalculate")) Then
                    AfterChangeTarifUseRecalculate = CBool(Tarifs_Node.Attributes("AfterChangeTarifUseRecalculate").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("AfterEndTarifUseRecalculate")) Then
                    AfterEndTarifUseRecalculate = CBool(Tarifs_Node.Attributes("AfterEndTarifUseRecalculate").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("LinkedPoolGUID")) Then
                    ' These two reads check IsNumeric first, so a non-numeric pool link leaves 0
                    ' instead of aborting the whole tariff as the unguarded CLng reads do.
                    If IsNumeric(Tarifs_Node.Attributes("LinkedPoolGUID").Value) Then LinkedPoolGUID = CLng(Tarifs_Node.Attributes("LinkedPoolGUID").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("LinkedPoolGUID2")) Then
                    If IsNumeric(Tarifs_Node.Attributes("LinkedPoolGUID2").Value) Then LinkedPoolGUID2 = CLng(Tarifs_Node.Attributes("LinkedPoolGUID2").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("DHCPinInterface")) Then
                    DHCPinInterface = Tarifs_Node.Attributes("DHCPinInterface").Value
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PayTime")) Then
                    PayTime = CInt(Tarifs_Node.Attributes("PayTime").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PortPay")) Then
                    PortPay = Math.Round(CSng(Tarifs_Node.Attributes("PortPay").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PartPay")) Then
                    PartPay = CBool(Tarifs_Node.Attributes("PartPay").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PortFeeMaxDays")) Then
                    PortFeeMaxDays = CInt(Tarifs_Node.Attributes("PortFeeMaxDays").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PartPayType")) Then
                    PartPayType = CInt(Tarifs_Node.Attributes("PartPayType").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PartPayAfterDays")) Then
                    PartPayAfterDays = CInt(Tarifs_Node.Attributes("PartPayAfterDays").Value)
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PartPayAfterBlock")) Then
                    PartPayAfterBlock = CBool(Tarifs_Node.Attributes("PartPayAfterBlock").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PartPayOnCreate")) Then
                    PartPayOnCreate = CBool(Tarifs_Node.Attributes("PartPayOnCreate").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("ResetTrafficAfterSetTarif")) Then
                    ResetTrafficAfterSetTarif = CBool(Tarifs_Node.Attributes("ResetTrafficAfterSetTarif").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("GetoutAfterPeriod")) Then
                    GetoutAfterPeriod = CBool(Tarifs_Node.Attributes("GetoutAfterPeriod").Value)
                End If

                If Not IsNothing(Tarifs_Node.Attributes("DefInterface")) Then
                    DefInterface = Tarifs_Node.Attributes("DefInterface").Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("FreeTraffic")) Then
                    FreeTraffic = CSng(Tarifs_Node.Attributes("FreeTraffic").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                End If
                If Not IsNothing(Tarifs_Node.Attributes("FreeTime")) Then
                    FreeTime = CLng(Tarifs_Node.Attributes("FreeTime").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AccessWhenBlocked")) Then
                    AccessWhenBlocked = CBool(Tarifs_Node.Attributes("AccessWhenBlocked").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AccessWhenBlockedSpeedPercent")) Then
                    AccessWhenBlockedSpeedPercent = CSng(Tarifs_Node.Attributes("AccessWhenBlockedSpeedPercent").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("AccessWhenBlockedType")) Then
                    AccessWhenBlockedType = CInt(Tarifs_Node.Attributes("AccessWhenBlockedType").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("BlockWithoutAgent")) Then
                    BlockWithoutAgent = CBool(Tarifs_Node.Attributes("BlockWithoutAgent").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("PPPprofile")) Then
                    PPPprofile = Tarifs_Node.Attributes("PPPprofile").Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("PPPprofile2")) Then
                    PPPprofile2 = Tarifs_Node.Attributes("PPPprofile2").Value()
                End If
                If Not IsNothing(Tarifs_Node.Attributes("NoWriteGetway")) Then
                    NoWriteGetway = CBool(Tarifs_Node.Attributes("NoWriteGetway").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("InputTrafWithOutput")) Then
                    InputTrafWithOutput = CBool(Tarifs_Node.Attributes("InputTrafWithOutput").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("TarifFeeDate")) Then
                    TarifFeeDate = CInt(Tarifs_Node.Attributes("TarifFeeDate").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("DefaultBallanceOption")) Then
                    DefaultBallanceOption = CBool(Tarifs_Node.Attributes("DefaultBallanceOption").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("UseTarifFeeTime")) Then
                    UseTarifFeeTime = CBool(Tarifs_Node.Attributes("UseTarifFeeTime").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("FeeTime")) Then
                    ' FeeTime is kept as text with no format check. The default "00:00" applies
                    ' only when the attribute is absent.
                    FeeTime = CStr(Tarifs_Node.Attributes("FeeTime").Value())
                End If

                If Not IsNothing(Tarifs_Node.Attributes("MinTrafficSize")) Then
                    MinTrafficSize = CSng(Tarifs_Node.Attributes("MinTrafficSize").Value().Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                End If
                If Not IsNothing(Tarifs_Node.Attributes("BlockIfNoMoneyToPay")) Then
                    BlockIfNoMoneyToPay = CBool(Tarifs_Node.Attributes("BlockIfNoMoneyToPay").Value())
                End If
                If Not IsNothing(Tarifs_Node.Attributes("SimpleQueueParent")) Then
                    SimpleQueueParent = Tarifs_Node.Attributes("SimpleQueueParent").Value()
                End If

                If Not IsNothing(Tarifs_Node.Attributes("UseMinTraffic")) Then
                    UseMinTraffic = CBool(Tarifs_Node.Attributes("UseMinTraffic").Value())
                End If
                ' For configs with CFG_VER below 1, MinTrafficSize counts only when UseMinTraffic
                ' is set. Otherwise it is forced to 0, overriding both the default of 10 and any
                ' stored value.
                If CFG_VER < 1 Then
                    If UseMinTraffic = False Then
                        MinTrafficSize = 0
                    End If
                End If

                ' The test is equality, not less-than: only configs whose CFG_VER is exactly 27
                ' get CorrectBallanceOnPrePayment forced on, whatever the attribute said.
                If CFG_VER = 27 Then CorrectBallanceOnPrePayment = True

                Try
                    ' Under program version 41 the tariff takes its BlockWithoutAgent from
                    ' Core_Base.MyParams.BlockWithoutAgent, replacing what was read. The Try keeps
                    ' a failure to read MyParams from aborting the tariff.
                    If Core_Base.Ver < 41 Then BlockWithoutAgent = Core_Base.MyParams.BlockWithoutAgent
                Catch ex As Exception

                End Try

                ' A nameless tariff gets a 10-character random name drawn from
                ' MyParams.EtalonChars. The branch below then runs, and the address-list name and
                ' SKAT_DPI_Name are derived from that random name.
                If TarifName.Length = 0 Then TarifName = Core_Base.GetRandomString(10, Core_Base.MyParams.EtalonChars)
                If TarifName.Length > 0 Then

                    Dim TempTarif As Settings.TarifInfo

                    'Находим индекс тарифа для перезаписи настроек, либо создаем новый с определенными
                    TempTarif = FindIndexCore.FindTarifIndexFromGUID(GUID)
                    ' When no tariff is found under this GUID, a new TarifInfo is built from the
                    ' core pricing values. Otherwise only these seven values are set on the
                    ' returned tariff here, and every later assignment goes to whichever object
                    ' TempTarif holds.
                    If IsNothing(TempTarif) Then
                        TempTarif = New Settings.TarifInfo(TarifName, CSng(TrafficCost), DayCost, CType(DayOrMonthCost, Settings.TarifInfo.TariffPaymentType), NoCheckTraffic, Credit, PayIfActive, DefaultBallance)
                    Else
                        TempTarif.Name = TarifName
                        TempTarif.TrafficCost = CSng(TrafficCost)
                        TempTarif.DayCost = DayCost
                        TempTarif.DayOrMonthCost = DayOrMonthCost
                        TempTarif.Credit = Credit
                        TempTarif.PayIfActive = PayIfActive
                        TempTarif.DefaultBallance = DefaultBallance
                    End If


                    ' The list built from the node replaces the tariff's list as a whole, so
                    ' attributes from an earlier read are not merged in.
                    TempTarif.RADIUS_Attributes = RADIUS_Attributes

                    Dim E_B_P_L As String = "MikroBILL_Tarif_" & TarifName
                    ' The address-list name is a fixed prefix followed by TarifName. Renaming a
                    ' tariff therefore changes the list name it gets on the next read.
                    TempTarif.LinkedAdrList = E_B_P_L

                    TempTarif.ContractPreffix = ContractPreffix

                    TempTarif.RefreshIP = RefreshIP

                    Dim Templist() As String = Nothing
                    ' "General" is read with no existence check. A node without it throws here,
                    ' and the function returns Nothing. Its "||"-separated fields 0 to 12 map by
                    ' position to the properties assigned below.
                    Templist = Split(Tarifs_Node.Attributes("General").Value, "||")
                    If Not IsNothing(Templist) Then
                        ' ReDim Preserve to index 15 gives 16 slots, padding a shorter list and
                        ' cutting a longer one. The loop turns the new Nothing slots into "0", so
                        ' "1000||2000" gives TopRx 1000, TopTx 2000, UseTimeBilling False,
                        ' Priority 0 and OutInterface "0".
                        ReDim Preserve Templist(15)

                        For i As Integer = 0 To Templist.Length - 1
                            If IsNothing(Templist(i)) Then Templist(i) = 0
                        Next

                        TempTarif.TopRx = CLng(Templist(0))
                        TempTarif.TopTx = CLng(Templist(1))
                        TempTarif.UseTimeBilling = CBool(Templist(2))
                        TempTarif.BurstProz = CInt(Templist(3))
                        TempTarif.BurstTime = CInt(Templist(4))
                        TempTarif.LimitsOnOFF = CBool(Templist(5))
                        TempTarif.Priority = CInt(Templist(6))
                        TempTarif.OutInterface = Templist(7)
                        TempTarif.SQkind = Templist(8)
                        TempTarif.UseFakeLimits = CBool(Templist(9))
                        TempTarif.FakeTopRx = CLng(Templist(10))
                        TempTarif.FakeTopTx = CLng(Templist(11))
                        TempTarif.HideTrafficLimits = CBool(Templist(12))
                    End If
                    Templist = Nothing

                    ' "MonthTrafLimits" is required like "General", but the limits are replaced
                    ' only when it has at least 11 fields. Otherwise the tariff keeps the
                    ' MonthTrafLimits it already had. Fields enter the constructor out of order:
                    ' 0, 5, 6, 4, 2, 3, 1, then 10 as a flag.
                    Templist = Split(Tarifs_Node.Attributes("MonthTrafLimits").Value, "||")
                    If Not IsNothing(Templist) AndAlso Templist.Length > 10 Then
                        TempTarif.MonthTrafLimits = New User.MonthLimits(CDec(Templist(0).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), Nothing, CLng(Templist(5)), CLng(Templist(6)), CSng(Templist(4).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), CLng(Templist(2)), CLng(Templist(3)), CSng(Templist(1).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), CBool(Templist(10)), 0, 0)
                        ' CDate parses with the current culture, so field 8 must be written in a
                        ' date format the running culture understands, or the read fails.
                        TempTarif.MonthTrafLimits.CurMonthStart = CDate(Templist(8))
                        TempTarif.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(Templist(9))
                    End If
                    Templist = Nothing
                    ' "DayTrafLimits" uses the same field order as the month limits but needs only
                    ' 10 fields. It takes its flag from field 9 and has no start date.
                    Templist = Split(Tarifs_Node.Attributes("DayTrafLimits").Value, "||")
                    If Not IsNothing(Templist) AndAlso Templist.Length > 9 Then
                        TempTarif.DayTrafLimits = New User.DayLimits(CDec(Templist(0).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), Nothing, CLng(Templist(5)), CLng(Templist(6)), CSng(Templist(4).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), CLng(Templist(2)), CLng(Templist(3)), CSng(Templist(1).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)), CBool(Templist(9)), 0, 0)
                    End If
                    Templist = Nothing

                    'Создаем таблицу Time Billings
                    If Not IsNothing(Tarifs_Node.Attributes("TimeBillingData")) Then
                        TimeBillingData = Tarifs_Node.Attributes("TimeBillingData").Value()
                        ' The tariff's TimeBillingData is replaced only when this attribute
                        ' exists, with one string per "/\"-separated rule. An absent attribute
                        ' keeps the existing rules, which TimeBill still applies below.
                        Templist = Split(TimeBillingData, "/\")
                        If Not IsNothing(Templist) Then TempTarif.TimeBilling.TimeBillingData = Templist
                    End If
                    ' These tables are indexed by hour 0..23, giving 24 slots. Every
                    ' slot is first set to the base TopTx/TopRx from "General", and only then does
                    ' TimeBill get the arrays. TopRx and TopTx must therefore be assigned before
                    ' this point.
                    ReDim TempTarif.TimeBilling.TopTx24h(23)
                    ReDim TempTarif.TimeBilling.TopRx24h(23)

                    For Hour As Integer = 0 To 23
                        For Week As Integer = 0 To 6
                            TempTarif.TimeBilling.TopTx24h(Hour) = TempTarif.TopTx
                            TempTarif.TimeBilling.TopRx24h(Hour) = TempTarif.TopRx
                        Next
                    Next

                    ' TimeBill receives the rule strings, the 24-slot speed arrays prefilled
                    ' above, and the tariff's priority, comment and Useds arrays. This call passes
                    ' False for both trailing flags, while the TimeBilling2 call below passes True
                    ' for the first.
                    Core_Base.TimeBill(TempTarif.TimeBilling.TimeBillingData, TempTarif.TimeBilling.TopRx24h, TempTarif.TimeBilling.TopTx24h, TempTarif.TimeBilling.Priority24h, TempTarif.TimeBilling.Comment24h, TempTarif.TimeBilling.Useds, False, False)


                    ' A negative period code is treated as 0 before the cast to
                    ' TariffPaymentPerion.
                    If DayOrMonth2 < 0 Then DayOrMonth2 = 0
                    ' For configs before 38, the two flags are folded into the TarifFeeTime code:
                    ' UseTarifFeeTime alone gives 2, and with PaymentAsPrevPayment also set it
                    ' gives 1. Without UseTarifFeeTime, the stored "TarifFeeTime" value stays.
                    If CFG_VER < 38 Then
                        If UseTarifFeeTime Then
                            TarifFeeTime = 2
                            If PaymentAsPrevPayment Then
                                TarifFeeTime = 1
                            End If
                        End If
                    End If

                    ' The cast applies no range check, so any integer from the file or the
                    ' migration above is stored.
                    TempTarif.TarifFeeTime = CType(TarifFeeTime, Settings.TarifInfo.TarifFeeTimeType)

                    TempTarif.Note = Note

                    TempTarif.FeeTime = FeeTime

                    TempTarif.DayOrMonth2 = CType(DayOrMonth2, Settings.TarifInfo.TariffPaymentPerion)

                    TempTarif.TurboEnabled = UseTurbo
                    TempTarif.DelayedFeeEnabled = UseDelayedPay
                    TempTarif.CorrectBallanceOnPrePayment = CorrectBallanceOnPrePayment
                    TempTarif.AfterBlockMonthPaymentNeeded = AfterBlockMonthPaymentNeeded

                    TempTarif.UseBlockTariff = UseBlockTariff

                    TempTarif.UseFriendlyAccess = UseFriendlyAccess
                    TempTarif.LinkedFriendlyAccess = LinkedFriendlyAccess
                    ' Two interface values are kept apart. TarifInfo.OutInterface was set from
                    ' field 7 of "General", while the attribute-derived OutInterface, including
                    ' the legacy static-interface fallback, goes to OutInterface2.
                    TempTarif.OutInterface2 = OutInterface
                    TempTarif.LinkedTurbo = LinkedTurbo
                    TempTarif.LinkedDelayedPay = LinkedDelayedPay
                    TempTarif.CreditSpeedProz = CreditSpeedProz
                    TempTarif.CreditSpeedType = CreditSpeedType

                    TempTarif.PayIfStoped = PayIfStoped
                    TempTarif.PayIfstopedDays = AutoStoped
                    TempTarif.PayIfStopedType = FeeType

                    TempTarif.AfterChangeTarifUseRecalculate = AfterChangeTarifUseRecalculate
                    TempTarif.AfterEndTarifUseRecalculate = AfterEndTarifUseRecalculate

                    TempTarif.TarifFeeDate = TarifFeeDate

                    TempTarif.UseTelnet = UseTelnet
                    TempTarif.TelnetConnection = LinkedTelnetConnection
                    TempTarif.TelnetOnCommands = TelnetOnCommands
                    TempTarif.TelnetOffCommands = TelnetOffCommands

                    TempTarif.UseScript = UseScript
                    TempTarif.LinkedOnScriptGUID = LinkedOnScriptGUID
                    TempTarif.LinkedOffScriptGUID = LinkedOffScriptGUID

                    TempTarif.ReservingEnabled = UseReserving
                    TempTarif.LinkedReservation = LinkedReservation

                    TempTarif.MinTrafficSize = MinTrafficSize
                    BlockIfNoMoneyToPay = False
                    TempTarif.BlockIfNoMoneyToPay = BlockIfNoMoneyToPay

                    TempTarif.Information = Information
                    TempTarif.PeriodLen = PeriodLen

                    TempTarif.UserManagerProfile = UserManagerProfile
                    TempTarif.SimpleQueueParent = SimpleQueueParent

                    TempTarif.NoPayOnLowerTariff = NoPayOnLowerTariff
                    TempTarif.PlanedStartAtFirst = PlanedStartAtFirst
                    TempTarif.PlanedStartAtFirstSize = PlanedStartAtFirstSize

                    TempTarif.FeeAfterNpays = FeeAfterNPays

                    TempTarif.AutoAddClients = AutoAddClients

                    ' The ranges are cleared first, so they come only from this node. Pieces are
                    ' "**"-separated, and a piece of 10 characters or fewer is skipped. A kept
                    ' piece splits on "||" into start, end and an optional numeric format that
                    ' defaults to 0. A kept piece with no "||" has no second field, and Temp2(1)
                    ' throws.
                    TempTarif.AutoAddRanges.Clear()
                    If AutoAddClientsList.Length > 0 Then
                        Dim Temp() As String = Split(AutoAddClientsList, "**")
                        For Each St In Temp
                            If St.Length > 10 Then
                                Dim Temp2() As String = Split(St, "||")
                                Dim Format As Long = 0
                                If Temp2.Length > 2 Then
                                    If IsNumeric(Temp2(2)) Then Format = CLng(Temp2(2))
                                End If
                                TempTarif.AutoAddRanges.Add(New IPRange(Temp2(0), Temp2(1), Format))
                            End If
                        Next
                    End If

                    TempTarif.UseCallerID = UseCallerID

                    TempTarif.CallerIDMode = CallerIDMode

                    TempTarif.GroupOnBallance = GroupOnBallance

                    ' TrafficCostOut is converted only here, so like TrafficCost it must be
                    ' present and numeric for the read to succeed.
                    TempTarif.TrafficCostOut = CSng(TrafficCostOut)
                    TempTarif.MakeStaticMACOnly = MakeStaticMACOnly
                    TempTarif.ChangeTarifCost = ChangeTarifCost
                    TempTarif.ChangeTarifTerms2 = ChangeTarifTerms2

                    TempTarif.TarifDescr = TarifDescr
                    TempTarif.BlockWithoutAgent = BlockWithoutAgent
                    ' PayTime defaults to 1 and is cast to Settings.PayTimeInfo without a range
                    ' check.
                    TempTarif.PayTime = CType(PayTime, Settings.PayTimeInfo)

                    TempTarif.AlwaysFullPay = AlwaysFullPay

                    TempTarif.LinkedPoolGUID = LinkedPoolGUID
                    TempTarif.LinkedPoolGUID2 = LinkedPoolGUID2
                    TempTarif.PortPay = PortPay
                    TempTarif.PartPay = PartPay

                    TempTarif.PartPayType = PartPayType
                    TempTarif.PartPayAfterDays = PartPayAfterDays
                    TempTarif.PartPayAfterBlock = PartPayAfterBlock

                    TempTarif.ResetTrafficAfterSetTarif = ResetTrafficAfterSetTarif

                    TempTarif.GetoutAfterPeriod = GetoutAfterPeriod
                    TempTarif.DefInterface = DefInterface
                    TempTarif.FreeTraffic = FreeTraffic
                    TempTarif.FreeTime = FreeTime
                    TempTarif.AccessWhenBlockedType = AccessWhenBlockedType
                    TempTarif.AccessWhenBlockedSpeedPercent = AccessWhenBlockedSpeedPercent

                    TempTarif.DefaultBallanceOption = DefaultBallanceOption
                    TempTarif.NoPayAtTheEnd = NoPayAtTheEnd

                    TempTarif.UseTimePay = UseTimePay

                    ' TimeBilling2 starts with empty arrays and holds the variable traffic cost
                    ' schedule. An absent "VariableTrafficCost_" leaves "", which Split turns into
                    ' a single empty rule string. The whole object replaces the tariff's
                    ' TimeBilling2.
                    Dim TimeBilling2 As User.TimeBillingInfo = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})

                    TimeBilling2.TimeBillingData = Split(VariableTrafficCost, "/\")

                    Core_Base.TimeBill(TimeBilling2.TimeBillingData, TimeBilling2.TopRx24h, TimeBilling2.TopTx24h, TimeBilling2.Priority24h, TimeBilling2.Comment24h, TimeBilling2.Useds, True, False)

                    TempTarif.TimeBilling2 = TimeBilling2


                    Try
                        If Core_Base.Ver < 70 Then
                            If Not IsNumeric(GUID) Then
                                Dim TEMPGUID As Long = CLng(Core_Base.GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                                Core_Base.OldTarifGuids.Add({GUID, TEMPGUID})
                                GUID = TEMPGUID
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' GUID is written after the version-70 block and after construction, so a new
                    ' tariff also carries the GUID read from the file, or 0 when it had none.
                    TempTarif.GUID = GUID

                    ' The raw text is appended to the shared Core_Base.SLC.TarifsToChangeList on
                    ' every call that reaches this point, even when empty, so that list grows by
                    ' one entry per tariff read. The tariff's own list is then rebuilt from pieces
                    ' split on "/|\" that are longer than five characters, numeric and not yet
                    ' present: "1234567/|\42/|\1234567" yields just 1234567.
                    Core_Base.SLC.TarifsToChangeList.Add(TarifsToChange)
                    TempTarif.TarifsToChange.Clear()
                    Dim Temp_TC() As String = Split(TarifsToChange, "/|\")
                    For Each Tc In Temp_TC
                        If Tc.Length > 5 Then
                            If IsNumeric(Tc) Then
                                If TempTarif.TarifsToChange.IndexOf(CLng(Tc)) < 0 Then TempTarif.TarifsToChange.Add(CLng(Tc))
                            End If
                        End If
                    Next

                    TempTarif.PPPprofile = PPPprofile
                    TempTarif.PPPprofile2 = PPPprofile2

                    TempTarif.NoWriteGetway = NoWriteGetway
                    TempTarif.InputTrafWithOutput = InputTrafWithOutput

                    ' The lists built from this node replace the tariff's lists. Each call creates
                    ' its own List objects, so two tariffs read by separate calls never share a
                    ' list.
                    TempTarif.EnterTariffServicesListGUIDs = EnterTariffServicesListGUIDs

                    TempTarif.EnterTariffServicesListGUIDs2 = EnterTariffServicesListGUIDs2
                    TempTarif.LeaveTariffServicesListGUIDs = LeaveTariffServicesListGUIDs
                    TempTarif.LeaveTariffServicesListGUIDs2 = LeaveTariffServicesListGUIDs2

                    TempTarif.ClientStartServicesListGUIDs = ClientStartServicesListGUIDs
                    TempTarif.ClientStartServicesListGUIDs2 = ClientStartServicesListGUIDs2
                    TempTarif.ClientStopServicesListGUIDs = ClientStopServicesListGUIDs
                    TempTarif.ClientStopServicesListGUIDs2 = ClientStopServicesListGUIDs2

                    ' Without a "SKAT_DPI_Name" attribute, the DPI name is Core_Base.Translit
                    ' applied to the tariff name, including a random name made above.
                    If SKAT_DPI_Name.Length = 0 Then SKAT_DPI_Name = Core_Base.Translit(TarifName)

                    TempTarif.SKAT_DPI_Name = SKAT_DPI_Name
                    TempTarif.UserSideTariffID = UserSideTariffID

                    TempTarif.PortFeeMaxDays = PortFeeMaxDays

                    ' For configs before 24 the payment type is renumbered. Because the value is
                    ' an integer, only code 3 passes both tests and becomes 4.
                    If CFG_VER < 24 Then
                        If TempTarif.DayOrMonthCost > 2 Then
                            If TempTarif.DayOrMonthCost < 4 Then
                                TempTarif.DayOrMonthCost += 1
                            End If
                        End If
                    End If

                    ' For configs before 26, the FreeLen period is replaced by DateToDate.
                    If CFG_VER < 26 Then
                        If TempTarif.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen Then TempTarif.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.DateToDate
                    End If

                    ' Any payment type code outside 0 to 5 falls back to Everymonth, so a stored
                    ' 7, or a negative value, ends up as Everymonth whatever CFG_VER is.
                    If TempTarif.DayOrMonthCost < 0 Or TempTarif.DayOrMonthCost > 5 Then TempTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth
                    ' Configs before 43, and below 84 further down, get NeedToSync set on the
                    ' tariff. Newer configs keep whatever NeedToSync the object already had.
                    If CFG_VER < 43 Then TempTarif.NeedToSync = True

                    If CFG_VER < 56 Then
                        ' Brings old zero IDs in line with the -1 used when the attribute is
                        ' absent.
                        If TempTarif.UserSideTariffID = 0 Then TempTarif.UserSideTariffID = -1
                    End If

                    RefDBoj()

                    If CFG_VER < 84 Then TempTarif.NeedToSync = True

                    ' One-time migration, run only while MyParams is not yet initialized and only
                    ' for configs before 94. It scans every tariff already in MyParams.Tarifs, not
                    ' the one being read here. For each tariff that uses friendly access but has
                    ' LinkedFriendlyAccess = 0, it adds a temporary-access client service and links the
                    ' tariff to it. A tariff read without the attribute has -1, so it does not match.
                    If Not Core_Base.MyParams.Initialized Then
                        If CFG_VER < 94 Then
                            For i = Core_Base.MyParams.Tarifs.Count - 1 To 0 Step -1
                                Dim ttarif As Settings.TarifInfo = Core_Base.MyParams.Tarifs(i)
                                If ttarif.UseFriendlyAccess And ttarif.LinkedFriendlyAccess = 0 Then
                                    ' The new service gets the fixed name and comment shown,
                                    ' FriendlyAccess as its service type and an empty GUID list.
                                    ' Its GUID, as the object holds it after construction, becomes
                                    ' the tariff's LinkedFriendlyAccess.
                                    Dim client_service As Settings.CustomServiceInfo = New Settings.CustomServiceInfo("Временный доступ", 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, 0, 9999, True, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess, False, 0, 0, New List(Of Long))
                                    If Not IsNothing(client_service) Then
                                        client_service.Comment = "Кратковременный доступ к Интернет."
                                        client_service.AddressList = True
                                        ' CInt rounds half to even, so a FriendlyAccessLength of
                                        ' 14.5 gives 14 and 15.5 gives 16. Both settings come from
                                        ' the node being read, yet they go onto the service made
                                        ' for every matching tariff in the scan.
                                        client_service.FriendlyPeriod = CInt(FriendlyAccessLength)
                                        client_service.FriendlyMaxStartCount = FriendlyAccessMaxStartCount
                                        Core_Base.MyParams.ClientServices.Add(client_service)
                                        ttarif.LinkedFriendlyAccess = client_service.GUID
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' These cached fields are cleared on every read, so a re-read tariff does not
                    ' keep the friendly-access, reserving, turbo or delayed-fee values it held
                    ' before.
                    TempTarif._CurFrienlyAccess = Nothing

                    TempTarif._Reserving = Nothing
                    TempTarif._Turbo = Nothing
                    TempTarif._DelayedFee = Nothing

                    ' Set on every tariff this function returns, whether new or updated.
                    TempTarif.NeedToUpdateSpeedLimits = True
                    Return TempTarif
                End If
            Catch ex As Exception
                ' The exception is logged through Core_Base.ErrorToLog and control falls through
                ' to Return Nothing, so callers must handle a Nothing result.
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try

            ' Reached after a caught exception, or when TarifName is still empty after the
            ' random-name step.
            Return Nothing
        End Function


#End Region

    End Class
End Namespace
