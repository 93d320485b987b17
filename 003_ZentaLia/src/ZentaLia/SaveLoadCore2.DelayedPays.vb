' Builds or refreshes four kinds of settings objects (TurboInfo, DelayedFeeInfo, ReservingInfo and
' TimelyPaymentDiscountInfo) from the attributes of XML nodes. Each reader starts every field at a
' default and overwrites it from the matching attribute when that attribute is present. Text is
' turned into Boolean, Int64, Integer, Single or enum values by Visual Basic's implicit
' conversions, and Single values first have BadDecimalSeparator swapped for GoodDecimalSeparator.
' Only after all parsing does each reader look up an existing object by GUID, then either update
' it in place or construct a new one. The first three readers then call RefDBoj, and all four log
' any exception through ErrorToLog and return Nothing instead of throwing.
Imports System.Xml
Imports ZentaLia.Settings
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Namespace ZentaLia
Partial Class SaveLoadCore2
    ''' <summary>
    ''' Reads one TurboInfo node. Every attribute is parsed into locals before FindTurboFromGUID
    ''' runs, so a value that fails to convert raises inside the Try before any object is touched,
    ''' and an existing TurboInfo is left unchanged. CFG_VER defaults to 999, so the legacy
    ''' PayWithSubscriptionFee handling runs only when a caller passes a value below 23.
    ''' </summary>
    Friend Function GetTurboFromXML(Turbos_Node As XmlNode, Optional IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As TurboInfo

        Try

            ' These initial values are what the object receives when an attribute is missing.
            ' TPause starts at 60 * 24 = 1440, TLen at 60, and both percentage values and TCost at
            ' 100.
            Dim TBool As Boolean = True
            Dim TGUID As Int64 = 0
            Dim TName As String = ""
            Dim TPause As Int64 = 60 * 24
            Dim TLen As Single = 60
            Dim TProzRx As Single = 100
            Dim TProzTx As Single = 100
            Dim TCost As Single = 100
            Dim TType As Integer = 0
            Dim TPay As PayTimeInfo = PayTimeInfo.PreFee


            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Int64 = 0
            Dim VPN_On_Commands As String = ""
            Dim VPN_Off_Commands As String = ""


            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Int64 = 0
            Dim LinkedOffScriptGUID As Int64 = 0

            If Not IsNothing(Turbos_Node.Attributes("GUID")) Then
                ' The attribute text is converted implicitly to Int64, so non-numeric text throws
                ' here and the method ends in the Catch block, returning Nothing.
                TGUID = Turbos_Node.Attributes("GUID").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("Enabled")) Then
                ' Implicit string-to-Boolean conversion accepts "True"/"False" and also numeric
                ' text, where "0" gives False and any other number gives True. Other text throws.
                TBool = Turbos_Node.Attributes("Enabled").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboName")) Then
                TName = Turbos_Node.Attributes("TurboName").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboType")) Then
                TType = Turbos_Node.Attributes("TurboType").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("PayTime")) Then
                ' The text is converted to the PayTimeInfo enum through its underlying integer
                ' type, so the attribute is expected to hold the numeric value. When the attribute
                ' is absent, PreFee is kept.
                TPay = Turbos_Node.Attributes("PayTime").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboLen")) Then
                ' The separator swap runs before the implicit conversion to Single, so a value
                ' written with BadDecimalSeparator still parses as a decimal number rather than
                ' throwing or losing its fraction.
                TLen = Turbos_Node.Attributes("TurboLen").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboProz")) Then
                ' The combined TurboProz attribute sets both directions at once. Because it is
                ' read before TurboProzRx and TurboProzTx, those specific attributes win. For
                ' example, TurboProz="50" with TurboProzTx="80" gives Rx 50 and Tx 80.
                TProzRx = Turbos_Node.Attributes("TurboProz").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                TProzTx = TProzRx
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboProzRx")) Then
                TProzRx = Turbos_Node.Attributes("TurboProzRx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboProzTx")) Then
                TProzTx = Turbos_Node.Attributes("TurboProzTx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboCost")) Then
                TCost = Turbos_Node.Attributes("TurboCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(Turbos_Node.Attributes("TurboPause")) Then
                TPause = Turbos_Node.Attributes("TurboPause").Value
            End If

            ' When these attributes are absent the locals keep their defaults (False, 0, empty
            ' strings). Since they are assigned to the object on both paths below, a reload clears
            ' any telnet or script settings an existing object had.
            If Not IsNothing(Turbos_Node.Attributes("UseTelnet")) Then
                UseTelnet = Turbos_Node.Attributes("UseTelnet").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("TelnetConnection")) Then
                TelnetConnection = Turbos_Node.Attributes("TelnetConnection").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("OnCommands")) Then
                VPN_On_Commands = Turbos_Node.Attributes("OnCommands").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("OffCommands")) Then
                VPN_Off_Commands = Turbos_Node.Attributes("OffCommands").Value
            End If


            If Not IsNothing(Turbos_Node.Attributes("UseScript")) Then
                UseScript = Turbos_Node.Attributes("UseScript").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("LinkedOnScriptGUID")) Then
                LinkedOnScriptGUID = Turbos_Node.Attributes("LinkedOnScriptGUID").Value
            End If
            If Not IsNothing(Turbos_Node.Attributes("LinkedOffScriptGUID")) Then
                LinkedOffScriptGUID = Turbos_Node.Attributes("LinkedOffScriptGUID").Value
            End If

            ' Ver is read from the class, not from the CFG_VER parameter. Below 143, double quotes
            ' in the name become single quotes, so "A"B" turns into "A'B".
            If Ver < 143 Then
                TName = TName.Replace("""", "'")
            End If

            ' The legacy PayWithSubscriptionFee flag is only consulted when CFG_VER is below 23.
            ' In that case a True value forces PostFee, overriding any PayTime attribute read
            ' above, while False leaves TPay as already parsed.
            If CFG_VER < 23 Then
                Dim PayWithSubscriptionFee As Boolean = False
                If Not IsNothing(Turbos_Node.Attributes("PayWithSubscriptionFee")) Then 'old version
                    PayWithSubscriptionFee = Turbos_Node.Attributes("PayWithSubscriptionFee").Value
                End If
                If PayWithSubscriptionFee = True Then
                    TPay = PayTimeInfo.PostFee
                End If
            End If


            ' The lookup by GUID decides between update and create. A GUID of 0 is used when the
            ' attribute is missing, so the lookup then runs with 0. A found object is mutated in
            ' place, so every holder of that reference sees the new values.
            Dim T As TurboInfo = FindTurboFromGUID(TGUID)
            If IsNothing(T) Then
                ' The constructor takes the Tx percentage last, after the pay time, which differs
                ' from the field order used in the update branch.
                T = New TurboInfo(TGUID, TName, TLen, TProzRx, TCost, TPause, TType, TBool, TPay, TProzTx)
            Else
                T.Name = TName
                T.TurboLen = TLen
                T.TurboProzRx = TProzRx
                T.TurboCost = TCost
                T.TurboPause = TPause
                T.TurboType = TType
                T.Enabled = TBool
                T.PayTime = TPay
                T.TurboProzTx = TProzTx
            End If

            ' These fields are outside the constructor's parameters, so they are assigned here for
            ' both newly built and existing objects.
            T.UseTelnet = UseTelnet
            T.TelnetConnection = TelnetConnection
            T.OnCommands = VPN_On_Commands
            T.OffCommands = VPN_Off_Commands

            T.UseScript = UseScript
            T.LinkedOnScriptGUID = LinkedOnScriptGUID
            T.LinkedOffScriptGUID = LinkedOffScriptGUID

            ' RefDBoj runs only after every field on T has its final value, and on both the create
            ' and the update path.
            RefDBoj()

            Return T
        Catch ex As Exception
            ' Any exception from parsing, lookup, property setters or RefDBoj ends here. Callers
            ' receive Nothing and must check for it before using the result.
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one DelayedFeeInfo node in the same parse-then-lookup order as the turbo reader: all
    ''' attributes are converted first, then FindDelayedPayFromGUID decides between updating in
    ''' place and constructing. It has no configuration-version parameter and only applies the Ver
    ''' &lt; 143 name rewrite.
    ''' </summary>
    Friend Function GetDelayedPayFromXML(DelayedPays_Node As XmlNode, Optional IsImport As Boolean = False) As DelayedFeeInfo

        Try

            Dim TBool As Boolean = True
            Dim TGUID As Int64 = 0
            Dim TAddDays As Int64 = 0
            Dim TAddMoney As Single = 0
            Dim TLen As Single = 30
            Dim TCost As Single = 0

            Dim TName As String = ""


            Dim TOnlyOne As Boolean = False
            Dim TCashFromDays As Boolean = False
            Dim TAutoFinish As Boolean = False
            ' CashFromDaysMin starts negative, and the sign step after parsing keeps it at zero or
            ' below whatever the attribute held.
            Dim TCashFromDaysMin As Single = -500

            Dim AsTarifCost As Boolean = False


            ' MaxAutoSumm defaults to 1000 and FastReturn_NoFee_Size to 1.0 when their attributes
            ' are absent.
            Dim TMaxAutoSumm As Single = 1000

            Dim FastReturn_NoFee As Boolean = False
            Dim FastReturn_NoFee_Size As Single = 1.0

            Dim AutoEndIfClientStoped As Boolean = False


            ' UseCreditLimit is the only flag in this reader that defaults to True, so a node
            ' without the attribute enables it.
            Dim UseCreditLimit As Boolean = True
            Dim IfPayLarger As Boolean = False


            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Int64 = 0
            Dim VPN_On_Commands As String = ""
            Dim VPN_Off_Commands As String = ""


            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Int64 = 0
            Dim LinkedOffScriptGUID As Int64 = 0

            If Not IsNothing(DelayedPays_Node.Attributes("GUID")) Then
                TGUID = DelayedPays_Node.Attributes("GUID").Value
            End If

            If Not IsNothing(DelayedPays_Node.Attributes("Enabled")) Then
                TBool = DelayedPays_Node.Attributes("Enabled").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeName")) Then
                TName = DelayedPays_Node.Attributes("DelayedFeeName").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeAddMoney")) Then
                ' Money and length values go through the same separator swap before becoming
                ' Single. DelayedFeeAddDays, by contrast, is converted straight to Int64 without
                ' it.
                TAddMoney = DelayedPays_Node.Attributes("DelayedFeeAddMoney").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeAddDays")) Then
                TAddDays = DelayedPays_Node.Attributes("DelayedFeeAddDays").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeLen")) Then
                TLen = DelayedPays_Node.Attributes("DelayedFeeLen").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("AutoFinish")) Then
                TAutoFinish = DelayedPays_Node.Attributes("AutoFinish").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("IfPayLarger")) Then
                IfPayLarger = DelayedPays_Node.Attributes("IfPayLarger").Value
            End If


            If Not IsNothing(DelayedPays_Node.Attributes("UseCreditLimit")) Then
                UseCreditLimit = DelayedPays_Node.Attributes("UseCreditLimit").Value
            End If


            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeCost")) Then
                TCost = DelayedPays_Node.Attributes("DelayedFeeCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeOnlyOneInMonth")) Then
                ' The DelayedFeeOnlyOneInMonth attribute feeds TOnlyOne, which reaches both the
                ' constructor and the DelayedFeeOnlyOneInMonth property.
                TOnlyOne = DelayedPays_Node.Attributes("DelayedFeeOnlyOneInMonth").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("CashFromDays")) Then
                TCashFromDays = DelayedPays_Node.Attributes("CashFromDays").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("CashFromDaysMin")) Then
                TCashFromDaysMin = DelayedPays_Node.Attributes("CashFromDaysMin").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("AsTarifCost")) Then
                AsTarifCost = DelayedPays_Node.Attributes("AsTarifCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If

            If Not IsNothing(DelayedPays_Node.Attributes("MaxAutoSumm")) Then
                TMaxAutoSumm = DelayedPays_Node.Attributes("MaxAutoSumm").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If

            If Not IsNothing(DelayedPays_Node.Attributes("FastReturn_NoFee")) Then
                FastReturn_NoFee = DelayedPays_Node.Attributes("FastReturn_NoFee").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("FastReturn_NoFee_Size")) Then
                FastReturn_NoFee_Size = DelayedPays_Node.Attributes("FastReturn_NoFee_Size").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If

            If Not IsNothing(DelayedPays_Node.Attributes("AutoEndIfClientStoped")) Then
                AutoEndIfClientStoped = DelayedPays_Node.Attributes("AutoEndIfClientStoped").Value
            End If


            If Not IsNothing(DelayedPays_Node.Attributes("UseTelnet")) Then
                UseTelnet = DelayedPays_Node.Attributes("UseTelnet").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("TelnetConnection")) Then
                TelnetConnection = DelayedPays_Node.Attributes("TelnetConnection").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("OnCommands")) Then
                VPN_On_Commands = DelayedPays_Node.Attributes("OnCommands").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("OffCommands")) Then
                VPN_Off_Commands = DelayedPays_Node.Attributes("OffCommands").Value
            End If


            If Not IsNothing(DelayedPays_Node.Attributes("UseScript")) Then
                UseScript = DelayedPays_Node.Attributes("UseScript").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("LinkedOnScriptGUID")) Then
                LinkedOnScriptGUID = DelayedPays_Node.Attributes("LinkedOnScriptGUID").Value
            End If
            If Not IsNothing(DelayedPays_Node.Attributes("LinkedOffScriptGUID")) Then
                LinkedOffScriptGUID = DelayedPays_Node.Attributes("LinkedOffScriptGUID").Value
            End If
            ' A positive stored value is flipped to its negative. For example, "500" becomes -500,
            ' while 0 and negative values pass through unchanged.
            If TCashFromDaysMin > 0 Then
                TCashFromDaysMin = -TCashFromDaysMin
            End If


            If Ver < 143 Then
                TName = TName.Replace("""", "'")
            End If
            ' The lookup happens only after all parsing and the sign adjustment, so a conversion
            ' failure above leaves any existing DelayedFeeInfo untouched.
            Dim T As DelayedFeeInfo = FindDelayedPayFromGUID(TGUID)
            If IsNothing(T) Then
                ' Fourteen values go to the constructor. The fast-return, auto-end, credit-limit,
                ' telnet and script fields are not among them and are assigned below on both
                ' paths.
                T = New DelayedFeeInfo(TGUID, TName, TAddMoney, TAddDays, TLen, TCost, TOnlyOne, TCashFromDays, TCashFromDaysMin, TAutoFinish, TBool, TMaxAutoSumm, AsTarifCost, IfPayLarger)
            Else
                T.Name = TName
                T.DelayedFeeAddMoney = TAddMoney
                T.DelayedFeeAddDays = TAddDays
                T.DelayedFeeLen = TLen
                T.DelayedFeeCost = TCost
                T.DelayedFeeOnlyOneInMonth = TOnlyOne
                T.CashFromDays = TCashFromDays
                T.CashFromDaysMin = TCashFromDaysMin
                T.AutoFinish = TAutoFinish
                T.Enabled = TBool
                T.MaxAutoSumm = TMaxAutoSumm
                T.AsTarifCost = AsTarifCost
                T.IfPayLarger = IfPayLarger
            End If

            ' These are set for new and existing objects alike, so missing attributes reset them
            ' to the defaults declared at the top of the method.
            T.FastReturn_NoFee = FastReturn_NoFee
            T.FastReturn_NoFee_Size = FastReturn_NoFee_Size
            T.AutoEndIfClientStoped = AutoEndIfClientStoped

            T.UseCreditLimit = UseCreditLimit

            T.UseTelnet = UseTelnet
            T.TelnetConnection = TelnetConnection
            T.OnCommands = VPN_On_Commands
            T.OffCommands = VPN_Off_Commands

            T.UseScript = UseScript
            T.LinkedOnScriptGUID = LinkedOnScriptGUID
            T.LinkedOffScriptGUID = LinkedOffScriptGUID

            ' As in the turbo reader, RefDBoj is called once T is fully populated.
            RefDBoj()

            Return T
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one ReservingInfo node. The constructor takes only the first eight values, so the
    ''' start limit, start-date flag, pay size, pool links, telnet and script settings are assigned
    ''' afterwards for both new and existing objects.
    ''' </summary>
    Friend Function GetReservingFromXML(Reservings_Node As XmlNode, Optional IsImport As Boolean = False) As ReservingInfo

        Try

            Dim TGUID As Int64 = 0
            Dim TName As String = ""

            ' Day limits default to 180 maximum and 30 minimum, and MaxStartsPerYear defaults to
            ' 3. These three are converted implicitly to Integer, not Single, and get no separator
            ' swap.
            Dim TMaxDays As Integer = 180
            Dim TMinDays As Integer = 30
            Dim TCost As Single = 0.0

            Dim TEnabled As Boolean = True
            ' StartAtFeeDate defaults to True, while StartIfBlocked and CanSetStartDate default to
            ' False.
            Dim TStartOnFeeDate As Boolean = True
            Dim TStartIfBlocked As Boolean = False
            Dim TCanSetStartDate As Boolean = False

            Dim TPaySize As Single = 0.0
            Dim TMaxYear As Integer = 3

            Dim UsePools As Boolean = False
            Dim LinkedPoolGUID As Int64 = 0
            Dim LinkedPoolGUID2 As Int64 = 0

            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Int64 = 0
            Dim VPN_On_Commands As String = ""
            Dim VPN_Off_Commands As String = ""


            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Int64 = 0
            Dim LinkedOffScriptGUID As Int64 = 0


            If Not IsNothing(Reservings_Node.Attributes("GUID")) Then
                TGUID = Reservings_Node.Attributes("GUID").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("Name")) Then
                TName = Reservings_Node.Attributes("Name").Value
            End If


            If Not IsNothing(Reservings_Node.Attributes("Enabled")) Then
                TEnabled = Reservings_Node.Attributes("Enabled").Value
            End If

            If Not IsNothing(Reservings_Node.Attributes("MaxReservingDays")) Then
                TMaxDays = Reservings_Node.Attributes("MaxReservingDays").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("MinReservingDays")) Then
                TMinDays = Reservings_Node.Attributes("MinReservingDays").Value
            End If

            If Not IsNothing(Reservings_Node.Attributes("ReservingCost")) Then
                ' ReservingCost and PaySize are the two Single values here, so only they get the
                ' separator swap before conversion.
                TCost = Reservings_Node.Attributes("ReservingCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If

            If Not IsNothing(Reservings_Node.Attributes("StartAtFeeDate")) Then
                TStartOnFeeDate = Reservings_Node.Attributes("StartAtFeeDate").Value
            End If

            If Not IsNothing(Reservings_Node.Attributes("StartIfBlocked")) Then
                TStartIfBlocked = Reservings_Node.Attributes("StartIfBlocked").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("CanSetStartDate")) Then
                TCanSetStartDate = Reservings_Node.Attributes("CanSetStartDate").Value
            End If


            If Not IsNothing(Reservings_Node.Attributes("PaySize")) Then
                TPaySize = Reservings_Node.Attributes("PaySize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If

            If Not IsNothing(Reservings_Node.Attributes("MaxStartsPerYear")) Then
                TMaxYear = Reservings_Node.Attributes("MaxStartsPerYear").Value
            End If

            ' UsePools and the two pool GUIDs follow the same reset-on-absence rule as the telnet
            ' and script values, since they are assigned on both paths.
            If Not IsNothing(Reservings_Node.Attributes("UsePools")) Then
                UsePools = Reservings_Node.Attributes("UsePools").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("LinkedPoolGUID")) Then
                LinkedPoolGUID = Reservings_Node.Attributes("LinkedPoolGUID").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("LinkedPoolGUID2")) Then
                LinkedPoolGUID2 = Reservings_Node.Attributes("LinkedPoolGUID2").Value
            End If

            If Not IsNothing(Reservings_Node.Attributes("UseTelnet")) Then
                UseTelnet = Reservings_Node.Attributes("UseTelnet").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("TelnetConnection")) Then
                TelnetConnection = Reservings_Node.Attributes("TelnetConnection").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("OnCommands")) Then
                VPN_On_Commands = Reservings_Node.Attributes("OnCommands").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("OffCommands")) Then
                VPN_Off_Commands = Reservings_Node.Attributes("OffCommands").Value
            End If


            If Not IsNothing(Reservings_Node.Attributes("UseScript")) Then
                UseScript = Reservings_Node.Attributes("UseScript").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("LinkedOnScriptGUID")) Then
                LinkedOnScriptGUID = Reservings_Node.Attributes("LinkedOnScriptGUID").Value
            End If
            If Not IsNothing(Reservings_Node.Attributes("LinkedOffScriptGUID")) Then
                LinkedOffScriptGUID = Reservings_Node.Attributes("LinkedOffScriptGUID").Value
            End If

            ' Same Ver < 143 quote rewrite as the other readers, applied before the name reaches
            ' the object.
            If Ver < 143 Then
                TName = TName.Replace("""", "'")
            End If
            ' Parsing is complete before this lookup, so a bad attribute aborts without modifying
            ' an existing reservation.
            Dim T As ReservingInfo = FindReservationFromGUID(TGUID)
            If IsNothing(T) Then
                T = New ReservingInfo(TGUID, TName, TEnabled, TMaxDays, TMinDays, TCost, TStartOnFeeDate, TStartIfBlocked)
            Else
                T.Name = TName
                T.Enabled = TEnabled
                T.MaxReservingDays = TMaxDays
                T.MinReservingDays = TMinDays
                T.ReservingCost = TCost
                T.StartAtFeeDate = TStartOnFeeDate
                T.StartIfBlocked = TStartIfBlocked
            End If

            ' These three fields are outside the constructor, so they are written here for both
            ' newly created and updated reservations.
            T.MaxStartsPerYear = TMaxYear
            T.CanSetStartDate = TCanSetStartDate
            T.PaySize = TPaySize


            T.UsePools = UsePools
            T.LinkedPoolGUID = LinkedPoolGUID
            T.LinkedPoolGUID2 = LinkedPoolGUID2


            T.UseTelnet = UseTelnet
            T.TelnetConnection = TelnetConnection
            T.OnCommands = VPN_On_Commands
            T.OffCommands = VPN_Off_Commands

            T.UseScript = UseScript
            T.LinkedOnScriptGUID = LinkedOnScriptGUID
            T.LinkedOffScriptGUID = LinkedOffScriptGUID


            ' RefDBoj is called after pools, telnet and script settings are in place.
            RefDBoj()

            Return T
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one TimelyPaymentDiscountInfo node, including a list of linked GUIDs, and returns the
    ''' found or new object. This reader ends without calling RefDBoj and has no Ver-based name
    ''' handling.
    ''' </summary>
    Friend Function GetDiscountFromXML(Discounts_Node As XmlNode, Optional IsImport As Boolean = False) As TimelyPaymentDiscountInfo
        Try

            Dim TStepSize As Single = 0
            Dim TMaxSize As Single = 0
            ' The default type is FromPercent. The DiscountType attribute is converted to the enum
            ' through its underlying integer, like PayTime in the turbo reader.
            Dim TType As TimelyPaymentDiscountInfo.DiscountTypeInfo = TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent
            Dim TList As New List(Of Int64)
            Dim TempVal As String = ""
            Dim TGUID As Int64 = 0

            ' UseDayDiscount defaults to True and SaveDiscountAtTariffChange to False.
            Dim Daytime As Boolean = True
            Dim SaveAtTariffChange As Boolean = False

            If Not IsNothing(Discounts_Node.Attributes("DiscountStepSize")) Then
                TStepSize = Discounts_Node.Attributes("DiscountStepSize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(Discounts_Node.Attributes("DiscountMinSize")) Then
                TMaxSize = Discounts_Node.Attributes("DiscountMinSize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If Not IsNothing(Discounts_Node.Attributes("DiscountType")) Then
                TType = Discounts_Node.Attributes("DiscountType").Value
            End If
            If Not IsNothing(Discounts_Node.Attributes("UseDayDiscount")) Then
                Daytime = Discounts_Node.Attributes("UseDayDiscount").Value
            End If
            If Not IsNothing(Discounts_Node.Attributes("SaveDiscountAtTariffChange")) Then
                SaveAtTariffChange = Discounts_Node.Attributes("SaveDiscountAtTariffChange").Value
            End If

            If Not IsNothing(Discounts_Node.Attributes("LinkedGUIDs")) Then
                ' LinkedGUIDs is stored as one string with entries separated by "||".
                TempVal = Discounts_Node.Attributes("LinkedGUIDs").Value
                Dim A() As String = Split(TempVal, "||")
                For Each itm In A
                    ' Entries that IsNumeric rejects are dropped silently and duplicates are kept.
                    ' For example, "12||abc||12" yields [12, 12], and an empty attribute splits
                    ' into one empty entry, which is rejected and leaves an empty list.
                    If IsNumeric(itm) Then
                        TList.Add(itm)
                    End If
                Next
            End If

            If Not IsNothing(Discounts_Node.Attributes("GUID")) Then
                TGUID = Discounts_Node.Attributes("GUID").Value
            End If
            ' GUID is parsed last in this reader but still before the lookup, so every conversion
            ' has succeeded by the time an existing discount is modified.
            Dim D As TimelyPaymentDiscountInfo = FindDiscountFromGUID(TGUID)
            If IsNothing(D) Then
                D = New TimelyPaymentDiscountInfo(TStepSize, TMaxSize, TGUID, TType, TList, Daytime, SaveAtTariffChange)
            Else
                D.DiscountStepSize = TStepSize
                D.DiscountMaxSize = TMaxSize
                D.DiscountType = TType
                ' Clear empties the old list object before the reference is replaced, so any other
                ' holder of the previous LinkedGUIDs list sees it become empty rather than keep
                ' the stale entries.
                D.LinkedGUIDs.Clear()
                D.LinkedGUIDs = TList
                D.UseDayDiscount = Daytime
                D.SaveDiscountAtTariffChange = SaveAtTariffChange
            End If

            Return D

        Catch ex As Exception
            ' A failure anywhere, including a non-numeric GUID or DiscountType, is logged and
            ' yields Nothing. An existing discount is left as it was unless the failure happens
            ' inside the update branch.
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function


End Class
End Namespace
