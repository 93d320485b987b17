' Applies settings pushed to this client as positional string arrays to the shared MyParams
' object; MyCommand(0) is not read by any handler here. Service_SET_SMS_PARAMS maps numbered
' fields straight onto SMS, e-mail, phone and messenger settings, reusing SetSMSInformerParams for
' fields 1 to 25 and FillIntegerArr for the "/|\"-joined integer lists. The list handlers parse an
' XML field with SBG.SLC2, build a fresh list, then swap it into the matching MyParams collection
' while holding a SyncLock on that collection. Every handler logs its failures through ErrorToLog
' and never rethrows.
Imports System.ServiceProcess
Imports System.Math
Imports System.Net.Mime.MediaTypeNames
Imports ZedGraph
Imports System.Xml

Partial Module ServiceConnector_Core

    ''' <summary>
    ''' The SMS informer's fields 1 to 25, which SET_SMS_PARAMS and the logon's SMS_PARAMS share.
    ''' </summary>
    Private Sub SetSMSInformerParams(MyCommand As String())
        ' There is no Try here, so a missing index or a value that won't convert to a field's
        ' declared type throws to the caller. Fields already assigned above that point keep their
        ' new values. MyCommand(20) and MyCommand(24) are not read.
        With MyParams
            .SMSInformer.UseSMSInformer = MyCommand(1)
            .SMSInformer.UseDateAlarmCheck = MyCommand(2)
            .SMSInformer.UseMoneyAlarmCheck = MyCommand(3)
            .SMSInformer.UseSMSInformerWithAddCash = MyCommand(4)
            .SMSInformer.SMSSenderName = MyCommand(5)
            .SMSInformer.SMSSendPeriod = MyCommand(6)
            .SMSInformer.SMSSendPeriod2 = MyCommand(7)
            ' Split treats "/|\" as one three-character delimiter, so "Hi/|\Bye" gives
            ' {"Hi","Bye"}. An empty field gives a one-element array holding an empty string, not
            ' an empty array.
            .SMSInformer.SMSInformerTextCash = Split(MyCommand(8), "/|\")
            .SMSInformer.SMSInformerAddCashText = Split(MyCommand(9), "/|\")
            .SMSInformer.UseDelayedFeeSMS = MyCommand(10)
            .SMSInformer.UseDelayedFeeEndSMS = MyCommand(11)
            .SMSInformer.DelayedFeeSMSText = Split(MyCommand(12), "/|\")
            .SMSInformer.DelayedFeeEndSMSText = Split(MyCommand(13), "/|\")
            .SMSInformer.SendStartHour = MyCommand(14)
            .SMSInformer.SendStopHour = MyCommand(15)
            .SMSInformer.MinBal = MyCommand(16)
            .SMSInformer.MinBal2 = MyCommand(17)
            .SMSInformer.SendInSleepTime = MyCommand(18)
            .SMSInformer.NoSMSifAgent = MyCommand(19)
            .SMS_ToArchive = MyCommand(21)
            .AutoSMSservice = MyCommand(22)
            .AllSMSTranslit = MyCommand(23)
            .SMSInformer.DelayedFeeEndSMSifNoMoney = MyCommand(25)
        End With
    End Sub

    Friend Sub Service_SET_SMS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With MyParams
                ' This must come first inside the Try, because a throw from fields 1 to 25 skips
                ' every assignment below it.
                SetSMSInformerParams(MyCommand)
                ' From here on, one bad field (array too short or text that won't convert) ends
                ' the method through the Catch, and later fields keep their old values. The
                ' FillIntegerArr calls differ: they catch and log on their own, so the method goes
                ' on past them.
                .SMSInformer.ChangeTelText = Split(MyCommand(26), "/|\")
                .AutoEmailService = MyCommand(27)
                .SMSInformer.Signature = Split(MyCommand(28), "/|\")
                .SMS_Tel_RemovePrefix = MyCommand(29)
                .SMS_Tel_AddPrefix = MyCommand(30)
                .SMS_Send_Interval = MyCommand(31)
                ' The separator swap happens before CSng, so the converted text carries only
                ' GoodDecimalSeparator, whichever of the two separators the sender used.
                .SMSInformer.MinSMSsumm = CSng(MyCommand(32).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .AutoRecheckUsersMobTel = MyCommand(33)
                ' CInt accepts fractional text and rounds half to even, so a value that reads as
                ' 2.5 after the swap is stored as 2 and 3.5 as 4.
                .AutoRecheckUsersMobTelInterval = CInt(MyCommand(34).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseTelegramMessages = MyCommand(35)
                .TelegramHelloMessage = MyCommand(36)
                .UseMaskedTel = MyCommand(37)
                .TelPattern = MyCommand(38)
                .TelPlaceholder = MyCommand(39)
                .TelInputSlot = MyCommand(40)
                .SMSOnlyToMessangers = MyCommand(41)
                .SMSInformer.SMSInformerTextCash2 = Split(MyCommand(42), "/|\")
                .SMSInformer.SMSInformerAddCashText2 = Split(MyCommand(43), "/|\")
                .SMSInformer.DelayedFeeSMSText2 = Split(MyCommand(44), "/|\")
                .SMSInformer.DelayedFeeEndSMSText2 = Split(MyCommand(45), "/|\")
                .SMSInformer.Signature2 = Split(MyCommand(46), "/|\")
                .SMSInformer.SMS_ToArchiveText2 = Split(MyCommand(47), "/|\")
                .SMSInformer.SMS_FromArchiveText2 = Split(MyCommand(48), "/|\")
                .SMSInformer.RestorePassSMSText = Split(MyCommand(49), "/|\")
                .SMSInformer.RestorePassSMSText2 = Split(MyCommand(50), "/|\")
                ' The target arrays are filled in place and keep their length. If a target is
                ' Nothing, FillIntegerArr logs and changes nothing, and this method still carries
                ' on.
                FillIntegerArr(.SMSInformer.SMSInformerTextCash3, MyCommand(51))
                FillIntegerArr(.SMSInformer.SMSInformerAddCashText3, MyCommand(52))
                FillIntegerArr(.SMSInformer.SMS_ToArchiveText3, MyCommand(53))
                FillIntegerArr(.SMSInformer.SMS_FromArchiveText3, MyCommand(54))
                FillIntegerArr(.SMSInformer.DelayedFeeSMSText3, MyCommand(55))
                FillIntegerArr(.SMSInformer.DelayedFeeEndSMSText3, MyCommand(56))
                FillIntegerArr(.SMSInformer.RestorePassEmailText3, MyCommand(57))
                FillIntegerArr(.SMSInformer.CreateClientEmailText3, MyCommand(58))
                .SmsErrorThreshold = MyCommand(59)
                .SMSInformer.UseStartClientSMS = MyCommand(60)
                .SMSInformer.StartClientSMSText = Split(MyCommand(61), "/|\")
                .SMSInformer.StartClientSMSText2 = Split(MyCommand(62), "/|\")
                FillIntegerArr(.SMSInformer.StartClientSMSText3, MyCommand(63))
                .SMSInformer.UseStopClientSMS = MyCommand(64)
                .SMSInformer.StopClientSMSText = Split(MyCommand(65), "/|\")
                .SMSInformer.StopClientSMSText2 = Split(MyCommand(66), "/|\")
                FillIntegerArr(.SMSInformer.StopClientSMSText3, MyCommand(67))
                .SMSInformer.AllLanguagesOneText = MyCommand(68)
                .AlwaysSMS = MyCommand(69)
                .SMSInformer.TextCashMessageGateway = MyCommand(70)
                .SMSInformer.AddCashTextMessageGateway = MyCommand(71)
                .SMSInformer.ToArchiveTextMessageGateway = MyCommand(72)
                .SMSInformer.FromArchiveTextMessageGateway = MyCommand(73)
                .SMSInformer.DelayedFeeSMSTextMessageGateway = MyCommand(74)
                .SMSInformer.DelayedFeeEndSMSTextMessageGateway = MyCommand(75)
                .SMSInformer.ChangeTelTextMessageGateway = MyCommand(76)
                .SMSInformer.RestorePassSMSTextMessageGateway = MyCommand(77)
                .SMSInformer.CreateClientSMSTextMessageGateway = MyCommand(78)
                .SMSInformer.StopClientSMSTextMessageGateway = MyCommand(79)
                .SMSInformer.StartClientSMSTextMessageGateway = MyCommand(80)
                .TelegramOnlyFromPhone = MyCommand(81)
                .EmailFirstElseSMS = MyCommand(82)
                .SMSInformer.NoSMSifPWA = MyCommand(83)
                FillIntegerArr(.SMSInformer.SMSInformerTextCash3_2, MyCommand(84))
                FillIntegerArr(.SMSInformer.SMSInformerAddCashText3_2, MyCommand(85))
                FillIntegerArr(.SMSInformer.DelayedFeeSMSText3_2, MyCommand(86))
                FillIntegerArr(.SMSInformer.DelayedFeeEndSMSText3_2, MyCommand(87))
                FillIntegerArr(.SMSInformer.StartClientSMSText3_2, MyCommand(88))
                FillIntegerArr(.SMSInformer.StopClientSMSText3_2, MyCommand(89))
                FillIntegerArr(.SMSInformer.SMS_ToArchiveText3_2, MyCommand(90))
                FillIntegerArr(.SMSInformer.SMS_FromArchiveText3_2, MyCommand(91))
            End With
        Catch ex As Exception
            ' The caller gets no sign that only some of the settings were applied.
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Field 4 carries cashier-group XML and field 1 carries cashier XML. Groups load first, and
    ''' only when at least five fields arrive; cashiers load when at least two arrive.
    ''' </summary>
    Friend Sub Service_CASHIERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 4 Then
                ' The lock is on the shared list itself, and the new list is fully built before
                ' Clear. A parse error therefore leaves the old groups intact, and code that locks
                ' the same object never sees a half-filled list.
                SyncLock MyParams.CashierGroups
                    Try
                        Dim MyList As New List(Of Settings.CashierGroupInfo)
                        Dim MyConfig = New XmlDocument
                        ' LoadXml throws on an empty or malformed string, which lands in the inner
                        ' Catch with the shared list unchanged.
                        MyConfig.LoadXml(MyCommand(4))
                        ' The XPath is absolute from the root, so a well-formed document with a
                        ' different root matches nothing and the groups are replaced by an empty
                        ' list.
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/CashierGroups/CashierGroupItem")
                        For Each node In MyNodeList
                            ' Nodes for which the parser returns Nothing are dropped and do not
                            ' stop the load.
                            Dim elem = SBG.SLC2.GetCashierGroupFromXML(node, False, 999) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        ' AddRange copies the element references into the shared list, so clearing
                        ' the temporary list afterwards leaves the shared list filled.
                        MyParams.CashierGroups.Clear() : MyParams.CashierGroups.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
            If MyCommand.Length > 1 Then
                SyncLock MyParams.CashiersList
                    Try
                        Dim MyList As New List(Of Settings.CashierInfo)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/Cashiers/CashierItem")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.GetCashierFromXML(node, False)
                            If Not IsNothing(elem) Then
                                MyList.Add(elem)
                                ' This keeps the current cashier's LinkedObjects in step with the
                                ' fresh data, before MyCashier itself is reassigned below.
                                If Not IsNothing(MyCashier) AndAlso elem.GUID = MyCashier.GUID Then MyCashier._LinkedObjects = elem.LinkedObjects
                            End If
                        Next
                        MyParams.CashiersList.Clear() : MyParams.CashiersList.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
                ' This runs after the lock is released, once CashiersList holds the new entries.
                ' Lookup by MyGUID comes first, and lookup by Service_Login is the fallback.
                Dim CashierFromServer = FindCashierIndexFromGUID(MyGUID)
                If Not IsNothing(CashierFromServer) Then
                    MyCashier = CashierFromServer
                Else
                    MyCashier = FindCashierIndex(Service_Login)
                End If
                ' Only Length > 1 was checked, so a command of two or three fields throws here.
                ' With three fields, EnableKassa is set, then reading MyCommand(3) throws into the
                ' outer Catch, after the lists and MyCashier are already updated.
                MyParams.BillParams.EnableKassa = MyCommand(2) : MyParams.CashiersPreemptiveAuthorization = MyCommand(3)
            End If
        Catch ex As Exception
            ' The outer Catch also covers a MyCommand of Nothing, since reading its Length throws
            ' before any lock is taken.
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same build-then-swap pattern as the cashier lists, fed from field 1. A command
    ''' with only MyCommand(0) leaves the triggers untouched.
    ''' </summary>
    Friend Sub Service_TRIGGERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.Triggers
                    Try
                        Dim MyList As New List(Of Settings.TriggerInfo)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        ' Only TriggerItem children of a TriggersItems root are read. Any other
                        ' well-formed document yields an empty trigger list.
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/TriggersItems/TriggerItem")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.GetTriggerFromXML(node, False) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        MyParams.Triggers.Clear() : MyParams.Triggers.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' This follows the same pattern for router types. An XML failure leaves the old list in place,
    ''' while matching no RouterTypeItem nodes empties it.
    ''' </summary>
    Friend Sub Service_ROUTER_TYPES_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.RouterTypes
                    Try
                        Dim MyList As New List(Of Settings.RouterTypeInfo)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/RouterTypeItems/RouterTypeItem")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.GetRouterTypeFromXML(node, False) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        MyParams.RouterTypes.Clear() : MyParams.RouterTypes.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Selling points are replaced as a whole from field 1, never merged, so an entry absent from
    ''' the new XML disappears from MyParams.SellingPoints.
    ''' </summary>
    Friend Sub Service_SELL_POINTS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.SellingPoints
                    Try
                        Dim MyList As New List(Of Settings.SellingPointInfo)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/SellingPoints/SellingPoint")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.GetSellingPointFromXML(node, False) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        MyParams.SellingPoints.Clear() : MyParams.SellingPoints.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' DHCP pools are rebuilt from field 1 in the same way. Nodes for which GetDHCPpoolFromXML
    ''' returns Nothing are left out of the new list.
    ''' </summary>
    Friend Sub Service_POOLS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.DHCPPools
                    Try
                        Dim MyList As New List(Of DHCPpool)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/DHCPpools/DHCPpoolItem")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.GetDHCPpoolFromXML(node, False) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        MyParams.DHCPPools.Clear() : MyParams.DHCPPools.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Telnet connections are rebuilt from field 1, with the lock held on MyTelnetConnections for
    ''' the whole parse.
    ''' </summary>
    Friend Sub Service_TELNET_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.MyTelnetConnections
                    Try
                        Dim MyList As New List(Of Settings.TelnetConnectionInfo)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/TelnetConnections/TelnetItem")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.GetTelnetFromXML(node, False) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        MyParams.MyTelnetConnections.Clear() : MyParams.MyTelnetConnections.AddRange(MyList) : MyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' The pending SMS entries are replaced wholesale from field 1. Anything queued locally that
    ''' the XML does not list is gone after the swap.
    ''' </summary>
    Friend Sub Service_SMS_STACK_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.SMS_Stack
                    Try
                        Dim MyList As New List(Of Settings.SMS_SEND_INFO)
                        Dim MyConfig = New XmlDocument
                        MyConfig.LoadXml(MyCommand(1))
                        Dim MyNodeList As XmlNodeList = MyConfig.SelectNodes("/SMS_STACK_Items/SMS_STACK_Item")
                        For Each node In MyNodeList
                            Dim elem = SBG.SLC2.Get_SMS_STACK_FromXML(node, False) : If Not IsNothing(elem) Then MyList.Add(elem)
                        Next
                        ' The swap happens while the lock is held, so code that locks SMS_Stack
                        ' sees either the old entries or the complete new set.
                        MyParams.SMS_Stack.Clear() : MyParams.SMS_Stack.AddRange(MyList) : MyList.Clear() : MyList = Nothing
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills Arr in place from a text joined with "/|\" and never resizes it. Extra fields are
    ''' ignored and non-numeric fields keep the old value: "5/|\x/|\7" into {0,0} gives {5,0}.
    ''' </summary>
    Friend Sub FillIntegerArr(ByRef Arr() As Integer, Str As String)
        ' Split always returns at least one element, so when Arr is Nothing the first read of
        ' Arr.Length throws. That exception is logged and Arr stays as it was.
        Try
            Dim strArr() As String = Split(Str, "/|\")
            For i As Integer = 0 To strArr.Length - 1
                ' Fields past the end of the array are skipped rather than growing it: with Arr of
                ' length 2, "1/|\2/|\3" gives {1,2}.
                If i < Arr.Length Then
                    ' IsNumeric also accepts text that CInt cannot hold, such as "99999999999".
                    ' CInt then overflows, the Catch logs it, and the later fields are not applied
                    ' while earlier ones keep their new values. Fractional text is rounded half to
                    ' even.
                    If IsNumeric(strArr(i)) Then Arr(i) = CInt(strArr(i))
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
