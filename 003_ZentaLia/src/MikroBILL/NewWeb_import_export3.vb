' Turns a group's settings and the tariff list into MySQL writes that store JSON for the web side.
' MakeGroupString2 scans every connection to collect de-duplicated PPP profiles, interfaces, WAN
' interfaces and DHCP servers. It then writes the group's fields in a fixed key order through one
' MyJSONwriter and appends an upsert into system_objects to the caller's list without running it.
' With isTemplate set, many fields become dropdown objects that carry their option lists instead
' of bare values. ExportTarifs2 rebuilds the shared User Manager profile list and writes each
' tariff flagged for sync on its own. On a forced run it also sends collected statements in
' batches and records the saved data per tariff after each batch that reports success.
Imports Newtonsoft.Json
Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Class NewWeb
    ''' <summary>
    ''' Builds the whole group JSON in one pass and only appends to SQL_A, so a caller can collect
    ''' statements for several groups and run them together. If any step throws, the exception is
    ''' logged and swallowed, and SQL_A gets no statement for this group.
    ''' </summary>
    Sub MakeGroupString2(ByVal MyGroup As GroupInfo, ByRef SQL_A As List(Of String), Optional ByVal isTemplate As Boolean = False)
        Try
            Dim StartT As DateTime = Now
            Dim GroupData As New MyJSONwriter

            Dim selGroup As GroupInfo
            selGroup = MyGroup

            GroupData.AddParam("NameText", selGroup.Name, True)

            ' Option lists for dropdowns written later. Each is filled from every connection and
            ' de-duplicated with IndexOf, so a name keeps the position of its first occurrence.
            Dim PPPprofilesList As New List(Of String)
            Dim InterFacesList As New List(Of String)
            Dim WANInterFacesList As New List(Of String)
            Dim DHCPcontrolList As New List(Of String)

            ' Seeding "all" makes it the first DHCP server option, and a connection that also
            ' reports "all" is skipped as a duplicate.
            DHCPcontrolList.Add("all")

            GroupData.StartObject("MikrotikOBJ")

            For Each cp As Connection In MyParams.ConnectParams
                Dim MyArray As String() = cp.PPPprofiles.ToArray
                For Each MyItem As String In MyArray
                    ' Empty profile names are skipped and repeats across connections appear once.
                    ' For example, {"a","b"} on one connection and {"b","c"} on another give
                    ' "a","b","c".
                    If MyItem.Length > 0 Then
                        If PPPprofilesList.IndexOf(MyItem) < 0 Then
                            PPPprofilesList.Add(MyItem)
                        End If
                    End If
                Next

                For Each iface As String In cp.InterfacesList
                    If iface.Length > 0 Then
                        If InterFacesList.IndexOf(iface) < 0 Then
                            InterFacesList.Add(iface)
                        End If
                    End If
                Next
                For Each iface As InterfaceBallanceInfo In cp.InterfaceBallance
                    ' Only interfaces flagged as both WAN and visible become options for
                    ' OutInterface2; every other interface is ignored here.
                    If iface.IsWAN = True And iface.IsVisible = True Then
                        If WANInterFacesList.IndexOf(iface.InterfaceName) < 0 Then
                            WANInterFacesList.Add(iface.InterfaceName)
                        End If
                    End If
                Next
                For i2 As Integer = 0 To cp.DHCP_Servers.Count - 1
                    ' The duplicate check runs before the length check, and either order gives the
                    ' same list. Names of one character or less are never added.
                    If DHCPcontrolList.IndexOf(cp.DHCP_Servers.Item(i2)) < 0 Then
                        If cp.DHCP_Servers.Item(i2).Length > 1 Then
                            DHCPcontrolList.Add(cp.DHCP_Servers.Item(i2))
                        End If
                    End If
                Next
            Next

            ' Inside MikrotikOBJ, "control" holds one short {"id": ...} object per linked
            ' connection GUID.
            GroupData.StartArray("control")

            For i As Integer = 0 To MyGroup.LinkedTiks.Count - 1
                GroupData.WriteShortObject("id", MyGroup.LinkedTiks.Item(i).ToString)
            Next
            GroupData.EndArray()
            ' In template mode MikrotikOBJ gets an empty "List" object, while CashierOBJ below
            ' fills its List with entries.
            If isTemplate Then
                GroupData.StartObject("List")
                GroupData.EndObject()
            End If

            GroupData.EndObject()

            GroupData.StartObject("CashierOBJ")
            GroupData.StartArray("control")

            For i As Integer = 0 To MyParams.CashiersList.Count - 1
                Dim cs As CashierInfo = MyParams.CashiersList.Item(i)
                ' A cashier goes into "control" only when its LinkedObjects contains this group's
                ' GUID.
                If cs.LinkedObjects.IndexOf(selGroup.GUID) >= 0 Then
                    GroupData.WriteShortObject("id", cs.GUID.ToString)
                End If
            Next
            GroupData.EndArray()
            If isTemplate Then
                GroupData.StartObject("List")
                ' The template List holds every cashier, linked or not, keyed by GUID with its
                ' public name, so the dropdown can offer all of them.
                For i As Integer = 0 To MyParams.CashiersList.Count - 1
                    Dim cs As CashierInfo = MyParams.CashiersList.Item(i)
                    GroupData.WriteShortObject(cs.GUID.ToString, "name", cs.PublicName)
                Next
                GroupData.EndObject()
            End If
            GroupData.EndObject()
            ' This pattern repeats for every linked-object field below. Template output carries
            ' the selected GUID plus the full option list, and plain output carries only the
            ' stored value.
            If isTemplate Then
                GroupData.WriteDropdownObject("PoolCombo", CStr(selGroup.LinkedPoolGUID), MyParams.DHCPPools, False, False)
                GroupData.WriteDropdownObject("PoolCombo2", CStr(selGroup.LinkedPoolGUID2), MyParams.DHCPPools, False, False)
            Else
                GroupData.AddParam("PoolCombo", selGroup.LinkedPoolGUID)
                GroupData.AddParam("PoolCombo2", selGroup.LinkedPoolGUID2)

            End If
            ' The PPP profile, interface and DHCP dropdowns are written with options in both
            ' modes, using the lists gathered from the connections above.
            GroupData.WriteDropdownObject("PPPprofile", selGroup.PPPprofile, PPPprofilesList)
            GroupData.WriteDropdownObject("PPPprofile2", selGroup.PPPprofile2, PPPprofilesList)

            GroupData.AddParam("ContractPreffix", selGroup.ContractPreffix, True)
            GroupData.WriteDropdownObject("DefInterface", selGroup.DefInterface, InterFacesList)
            GroupData.WriteDropdownObject("OutInterface2", selGroup.OutInterface2, WANInterFacesList)

            GroupData.AddParam("InfineteAdrList", selGroup.InfineteAdrList)
            GroupData.AddParam("SetInterfaceIP", selGroup.SetInterfaceIP)

            GroupData.AddParam("AbsoluteSpeed", selGroup.AbsoluteSpeed)
            GroupData.AddParam("AbsoluteSpeedProz", selGroup.AbsoluteSpeedProz)
            GroupData.AddParam("AbsoluteSpeedType", selGroup.AbsoluteSpeedType)

            GroupData.AddParam("TotalSpeed", selGroup.TotalSpeed)
            GroupData.AddParam("TotalSpeedProz", selGroup.TotalSpeedProz)
            GroupData.AddParam("LimitsOnOFF", selGroup.LimitsOnOFF)

            GroupData.AddParam("RxText", selGroup.TopRx)
            GroupData.AddParam("TxText", selGroup.TopTx)

            ' Schedule entries come from the stored TimeBillingData strings, one JSON object per
            ' usable record.
            GroupData.StartObject("SpeedLimitOBJ")
            GroupData.StartArray("Schedule")
            For i As Integer = 0 To selGroup.TimeBilling.TimeBillingData.Length - 1
                Dim TimeBilling_Data As String = selGroup.TimeBilling.TimeBillingData(i)
                ' Records of five characters or fewer produce no schedule object.
                If TimeBilling_Data.Length > 5 Then
                    GroupData.StartObject()
                    ' Appending eight pipes adds four empty "||" fields after the record's own.
                    ' For example, a record with three separators splits into eight parts, indexes
                    ' 0 to 7, and the last four are empty.
                    Dim TBA As String() = Split(TimeBilling_Data & "||||||||", "||")
                    ' Field 0 holds the time range, with start and end separated by "  --  "; only
                    ' the hour before the first colon is used.
                    Dim TBT As String() = Split(TBA(0), "  --  ")

                    GroupData.StartArray("time")

                    ' If either side is missing or not numeric, the "time" array is written empty
                    ' but the rest of the entry is still emitted.
                    If TBT.Length > 1 Then
                        Dim hour1 As String = TBT(0).Split(":")(0)
                        Dim hour2 As String = TBT(1).Split(":")(0)
                        If IsNumeric(hour1) And IsNumeric(hour2) Then
                            Dim h1 As Integer = hour1
                            ' Lists every whole hour from start up to but not including the end
                            ' hour, zero-padded to two digits. For example, "08:00  --  11:30"
                            ' yields "08","09","10", and an end hour at or before the start yields
                            ' nothing.
                            For h As Integer = h1 To hour2 - 1
                                Dim HH As String = h
                                If HH.Length = 1 Then HH = "0" & HH
                                GroupData.writer.WriteValue(HH)
                            Next
                        End If
                    End If
                    GroupData.EndArray()

                    ' Fields 1, 2, 4, 5 and 7 map to In, Out, note, id and day; fields 3 and 6 are
                    ' not written.
                    GroupData.AddParam("In", TBA(1), True)
                    GroupData.AddParam("Out", TBA(2), True)
                    GroupData.AddParam("note", TBA(4), True)
                    GroupData.AddParam("id", TBA(5), True)
                    GroupData.AddParam("day", TBA(7), True)
                    GroupData.EndObject()
                End If
            Next
            GroupData.EndArray()
            GroupData.EndObject()

            GroupData.AddParam("TimeCheck", selGroup.UseTimeBilling)


            GroupData.AddParam("DialyLimit", selGroup.DayTrafLimits.MaxDayTraffic)
            GroupData.AddParam("DialyLimitRx", selGroup.DayTrafLimits.MinStepedRx)
            GroupData.AddParam("DialyLimitTx", selGroup.DayTrafLimits.MinStepedTx)
            GroupData.AddParam("DialyStepLimitRx", selGroup.DayTrafLimits.StepRx)
            GroupData.AddParam("DialyStepLimitTx", selGroup.DayTrafLimits.StepTx)
            ' In template mode the priority dropdowns start at "1" instead of the group's stored
            ' values. The Tx list starts at 1, while the Rx list also offers 0.
            If isTemplate Then
                GroupData.WriteClassDropdownObject("priority", 1, GetPriority_List, True)
                GroupData.WriteDropdownObject("DialyPriorityBOXTx", CStr(1), {"1", "2", "3", "4", "5", "6", "7", "8"}, True)
                GroupData.WriteDropdownObject("DialyPriorityBOXRx", CStr(1), {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
            Else
                ' Tx takes MinStepedPriority and Rx takes StepPriority; the monthly keys below use
                ' the same pairing.
                GroupData.AddParam("DialyPriorityBOXTx", selGroup.DayTrafLimits.MinStepedPriority)
                GroupData.AddParam("DialyPriorityBOXRx", selGroup.DayTrafLimits.StepPriority)
            End If

            GroupData.AddParam("DialyStepLimitBlocking", selGroup.DayTrafLimits.BlockOnZero)

            GroupData.AddParam("MonthLimit", selGroup.MonthTrafLimits.MaxMonthTraffic)
            GroupData.AddParam("MonthLimitRx", selGroup.MonthTrafLimits.MinStepedRx)
            GroupData.AddParam("MonthLimitTx", selGroup.MonthTrafLimits.MinStepedTx)
            GroupData.AddParam("MonthStepLimitRx", selGroup.MonthTrafLimits.StepRx)
            GroupData.AddParam("MonthStepLimitTx", selGroup.MonthTrafLimits.StepTx)
            GroupData.AddParam("MonthPriorityBOXRx", selGroup.MonthTrafLimits.StepPriority)
            GroupData.AddParam("MonthPriorityBOXTx", selGroup.MonthTrafLimits.MinStepedPriority)
            GroupData.AddParam("MonthStepLimitBlocking", selGroup.MonthTrafLimits.BlockOnZero)

            GroupData.AddParam("UseScript", selGroup.UseScript)

            If isTemplate Then
                GroupData.WriteDropdownObject("ScriptsList1", CStr(selGroup.LinkedOnScriptGUID), MyParams.ScriptsList, False, False)
                GroupData.WriteDropdownObject("ScriptsList2", CStr(selGroup.LinkedOffScriptGUID), MyParams.ScriptsList, False, False)
            Else
                GroupData.AddParam("ScriptsList1", selGroup.LinkedOnScriptGUID)
                GroupData.AddParam("ScriptsList2", selGroup.LinkedOffScriptGUID)
            End If

            GroupData.AddParam("UseTelnet", selGroup.UseTelnet)
            If isTemplate Then
                ' The template's telnet dropdown starts with a synthetic "[All Telnet
                ' connections]" entry, followed by the configured connections in their stored
                ' order.
                Dim TelConnList As New List(Of TelnetConnectionInfo)
                Dim AllCons As New TelnetConnectionInfo("", 0, "", "", 77777777777, "", True, "[All Telnet connections]", False, False, 10)
                TelConnList.Add(AllCons)
                TelConnList.AddRange(MyParams.MyTelnetConnections)

                GroupData.WriteDropdownObject("TelnetConnectionsList",
                                              CStr(selGroup.TelnetConnection), TelConnList,
                                              False, False)
            Else
                GroupData.AddParam("TelnetConnectionsList", selGroup.TelnetConnection)
            End If

            GroupData.AddParam("OnCommands", selGroup.TelnetOnCommands, True)
            GroupData.AddParam("OffCommands", selGroup.TelnetOffCommands, True)

            ' Each RADIUS attribute becomes {Name, Value, id}, with its GUID as the id, in the
            ' group's own order.
            GroupData.StartObject("RADIUS_AttributesOBJ")
            GroupData.StartArray("RADattr")
            For Each a As RADIUS_Attribute_Info In selGroup.RADIUS_Attributes
                GroupData.StartObject()
                GroupData.AddParam("Name", a.Name, True)
                GroupData.AddParam("Value", a.Value, True)
                GroupData.AddParam("id", a.GUID.ToString, True)
                GroupData.EndObject()
            Next

            GroupData.EndArray()
            GroupData.EndObject()

            GroupData.AddParam("AutoAdd", selGroup.AutoAdd)
            GroupData.StartObject("AutoAddOBJ")
            GroupData.StartArray("pool")
            ' Each auto-add range becomes {In, Out, id}, holding the start IP, the stop IP and the
            ' range GUID.
            For Each ip_range As IPRange In selGroup.AutoAddRanges
                GroupData.StartObject()
                GroupData.AddParam("In", ip_range.StartIP, True)
                GroupData.AddParam("Out", ip_range.StopIP, True)
                GroupData.AddParam("id", ip_range.GUID.ToString, True)
                GroupData.EndObject()
            Next
            GroupData.EndArray()
            GroupData.EndObject()

            GroupData.AddParam("AddOnlyOnCreate", selGroup.AddOnlyOnCreate)

            GroupData.AddParam("BlockWithoutAgent", selGroup.BlockWithoutAgent)

            GroupData.AddParam("NoWriteGetwayCheck", selGroup.NoWriteGetway)
            GroupData.AddParam("UseInterfaceSpeedLimit", selGroup.UseInterfaceSpeedLimit)
            GroupData.AddParam("InputTrafWithOutput", selGroup.InputTrafWithOutput)
            GroupData.AddParam("ChangePortStatus", selGroup.ChangePortStatus)

            GroupData.AddParam("PersonalWebAuth", selGroup.PersonalWebAuth)

            GroupData.AddParam("SyncToUserManager", selGroup.SyncToUserManager)

            GroupData.AddParam("UserManagerChangeUserState", selGroup.UserManagerChangeUserState)

            If isTemplate Then
                GroupData.WriteDropdownObject("UserManagerCustomer", selGroup.UserManagerCustomer,
                   MyParams.UserManagerCustomers)
            Else
                GroupData.AddParam("UserManagerCustomer", selGroup.UserManagerCustomer, True)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("UserManagerProfile", selGroup.UserManagerProfile,
                   MyParams.UserManagerProfiles)
            Else
                GroupData.AddParam("UserManagerProfile", selGroup.UserManagerProfile, True)
            End If

            GroupData.AddParam("WriteToACL", selGroup.WriteToACL)
            GroupData.AddParam("UseClientID", selGroup.UseClientID)
            GroupData.AddParam("GetUsersFirstMAC", selGroup.GetUsersFirstMAC)
            GroupData.AddParam("LinkedQiwiBOX", selGroup.LinkedQiwiBOX, True)
            GroupData.WriteDropdownObject("DHCP_Servers", selGroup.DHCP_Server, DHCPcontrolList)

            If isTemplate Then
                ' Template mode offers SQkind options from GetSQkind_List; plain mode stores only
                ' the current value.
                GroupData.WriteClassDropdownObject("SQkind", selGroup.SQkind, GetSQkind_List, True)
            Else
                GroupData.AddParam("SQkind", selGroup.SQkind, True)
            End If
            If isTemplate Then
                ' The queue type options are a fixed set written here, not read from the
                ' connections.
                GroupData.WriteDropdownObject("TotalQueueType", selGroup.TotalQueueType, {"default", "default-small", "ethernet-default", "hotspot-default", "MikroBILL_PFIFO", "MikroBILL_SFQ", "MikroBILL_CAKE", "MikroBILL_CODEL"})
            Else
                GroupData.AddParam("TotalQueueType", selGroup.TotalQueueType, True)

            End If

            GroupData.AddParam("Information", selGroup.Information, True)
            GroupData.AddParam("OnlySMS", selGroup.OnlySMS)
            If isTemplate Then
                ' SMS cards are split by type, so Telegram bots fill the ParentTelegramCard
                ' dropdown and every other card type fills ParentSMSCard.
                Dim CardsList As New List(Of SMSCardsInfo)
                Dim TelegramBotsList As New List(Of SMSCardsInfo)
                For i As Integer = 0 To MyParams.SMSCards.Count - 1
                    Dim cs As SMSCardsInfo = MyParams.SMSCards.Item(i)
                    If cs.CardType <> SMScard.TelegramBot Then
                        CardsList.Add(cs)
                    Else
                        TelegramBotsList.Add(cs)
                    End If
                Next
                GroupData.WriteDropdownObject("ParentSMSCard", CStr(selGroup.ParentSMSCard), CardsList,
                                              True, False)
                GroupData.WriteDropdownObject("ParentTelegramCard", CStr(selGroup.ParentTelegramCard), TelegramBotsList,
                                              True, False)
            Else
                GroupData.AddParam("ParentSMSCard", selGroup.ParentSMSCard)
                GroupData.AddParam("ParentTelegramCard", selGroup.ParentTelegramCard)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedLiqpay", CStr(selGroup.LinkedLiqpay), MyParams.Liqpays, False, False)
            Else
                GroupData.AddParam("LinkedLiqpay", selGroup.LinkedLiqpay)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedYandex", CStr(selGroup.LinkedYandex), MyParams.Yandexes, False, False)
            Else
                GroupData.AddParam("LinkedYandex", selGroup.LinkedYandex)
            End If

            If isTemplate Then
                ' Each payment provider's dropdown lists only the payment entries that
                ' GetPaymentsByType returns for that provider's type.
                GroupData.WriteDropdownObject("LinkedPayeer", CStr(selGroup.LinkedPayeer), GetPaymentsByType(PaymentTypeID.Payeer))
            Else
                GroupData.AddParam("LinkedPayeer", selGroup.LinkedPayeer)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedOnpay", CStr(selGroup.LinkedOnpay), GetPaymentsByType(PaymentTypeID.Onpay))
            Else
                GroupData.AddParam("LinkedOnpay", selGroup.LinkedOnpay)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedVivaWallet", CStr(selGroup.LinkedVivaWallet), GetPaymentsByType(PaymentTypeID.VivaWallet))
            Else
                GroupData.AddParam("LinkedVivaWallet", selGroup.LinkedVivaWallet)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedYaKassa", CStr(selGroup.LinkedYaKassa), GetPaymentsByType(PaymentTypeID.Yandex_Kassa))
            Else
                GroupData.AddParam("LinkedYaKassa", selGroup.LinkedYaKassa)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedSberbank", CStr(selGroup.LinkedSberbank), GetPaymentsByType(PaymentTypeID.Sberbank))
            Else
                GroupData.AddParam("LinkedSberbank", selGroup.LinkedSberbank)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedClickUZ", CStr(selGroup.LinkedClickUZ), GetPaymentsByType(PaymentTypeID.Click))
            Else
                GroupData.AddParam("LinkedClickUZ", selGroup.LinkedClickUZ)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedPayMe", CStr(selGroup.LinkedPayMe), GetPaymentsByType(PaymentTypeID.PayMe))
            Else
                GroupData.AddParam("LinkedPayMe", selGroup.LinkedPayMe)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkediPayUA", CStr(selGroup.LinkediPayUA), GetPaymentsByType(PaymentTypeID.iPay))
            Else
                GroupData.AddParam("LinkediPayUA", selGroup.LinkediPayUA)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedTinkoff", CStr(selGroup.LinkedTinkoff), GetPaymentsByType(PaymentTypeID.Tinkoff))
            Else
                GroupData.AddParam("LinkedTinkoff", selGroup.LinkedTinkoff)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedPayPlug", CStr(selGroup.LinkedPayPlug), GetPaymentsByType(PaymentTypeID.PayPlug))
            Else
                GroupData.AddParam("LinkedPayPlug", selGroup.LinkedPayPlug)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedProdamus", CStr(selGroup.LinkedProdamus), GetPaymentsByType(PaymentTypeID.Prodamus))
            Else
                GroupData.AddParam("LinkedProdamus", selGroup.LinkedProdamus)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedBusinessRU", CStr(selGroup.LinkedBusinessRU), GetPaymentsByType(PaymentTypeID.BusinessRU))
            Else
                GroupData.AddParam("LinkedBusinessRU", selGroup.LinkedBusinessRU)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedInitPRO", CStr(selGroup.LinkedInitPRO), GetPaymentsByType(PaymentTypeID.InitPRO))
            Else
                GroupData.AddParam("LinkedInitPRO", selGroup.LinkedInitPRO)
            End If

            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedPayHUB", CStr(selGroup.LinkedPayHUB), GetPaymentsByType(PaymentTypeID.PayHUB))
            Else
                GroupData.AddParam("LinkedPayHUB", selGroup.LinkedPayHUB)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedROBOKASSA", CStr(selGroup.LinkedROBOKASSA), GetPaymentsByType(PaymentTypeID.ROBOKASSA))
            Else
                GroupData.AddParam("LinkedROBOKASSA", selGroup.LinkedROBOKASSA)
            End If

            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedRNKB", CStr(selGroup.LinkedRNKB), GetPaymentsByType(PaymentTypeID.RNKB))
            Else
                GroupData.AddParam("LinkedRNKB", selGroup.LinkedRNKB)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedPSB", CStr(selGroup.LinkedPSB), GetPaymentsByType(PaymentTypeID.PSB))
            Else
                GroupData.AddParam("LinkedPSB", selGroup.LinkedPSB)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedAlphabank", CStr(selGroup.LinkedAlphabank), GetPaymentsByType(PaymentTypeID.Alphabank))
            Else
                GroupData.AddParam("LinkedAlphabank", selGroup.LinkedAlphabank)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedPayAnyWay", CStr(selGroup.LinkedPayAnyWay), GetPaymentsByType(PaymentTypeID.PayAnyWay))
            Else
                GroupData.AddParam("LinkedPayAnyWay", selGroup.LinkedPayAnyWay)
            End If
            If isTemplate Then
                GroupData.WriteDropdownObject("LinkedPayKeeper", CStr(selGroup.LinkedPayKeeper), GetPaymentsByType(PaymentTypeID.PayKeeper))
            Else
                GroupData.AddParam("LinkedPayKeeper", selGroup.LinkedPayKeeper)
            End If

            ' Closes the top-level object. The text is read only after this, so every Start call
            ' above must already have a matching End.
            GroupData.EndObject()
            ' GroupDataSTR is the finished JSON that goes into object_data.
            Dim GroupDataSTR = GroupData.RedadToEnd

            ' Backslashes are escaped first so the backslashes added for quotes are not doubled
            ' again. The GUID goes in unquoted as the row id and object_type is 1. On a duplicate
            ' id the name and data are replaced and quick_info is reset to empty.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & MyGroup.GUID & ", '" & MyGroup.Name.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'") & "',1,'" & GroupDataSTR.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")

            Dim TimeResult As Single = 0.001 * Now.Subtract(StartT).TotalMilliseconds
            Dim Ads As String = ""
            selGroup = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes tariff changes to the database through SQLobj. Per-tariff sync writes always run, and
    ''' a forced run also sends the bulk statements that MakeTarifString collects.
    ''' </summary>
    Sub ExportTarifs2(ByVal SQLobj As SQL, ByVal Forced As Boolean)
        Try
            ' The activity time is recorded before the connection check, so it is updated even
            ' when the method exits early.
            LastDBactivity = Now
            If SQLobj.isConnected = False Then Exit Sub
            ' Clearing the status means the later status check reflects only the batches sent in
            ' this run.
            SQLobj.SQL_Status = ""
            Dim ListOfTariffs As New List(Of String)
            Dim ListOfUpdatedTariffs As New List(Of Object)
            Dim ListOfIndex As New List(Of Integer)
            Try
                ' The shared profile list is rebuilt from scratch with an empty first entry, then
                ' gets each distinct profile from every connection. A failure here is logged and
                ' the export continues.
                MyParams.UserManagerProfiles.Clear()
                MyParams.UserManagerProfiles.Add("")
                For _i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    For _n = MyParams.ConnectParams.Item(_i).UserManagerProfiles.Count - 1 To 0 Step -1
                        If MyParams.UserManagerProfiles.IndexOf(MyParams.ConnectParams.Item(_i).UserManagerProfiles.Item(_n)) < 0 Then
                            MyParams.UserManagerProfiles.Add(MyParams.ConnectParams.Item(_i).UserManagerProfiles.Item(_n))
                        End If
                    Next
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", True)
            End Try
            Dim StartT As DateTime = Now

            ' Archived tariffs are skipped entirely; the rest are visited from the last index
            ' down.
            For _i = MyParams.Tarifs.Count - 1 To 0 Step -1
                If MyParams.Tarifs.Item(_i).Archive = False Then
                    ' On a forced run, MakeTarifString adds to three parallel lists. ListOfIndex
                    ' position a holds the tariff index whose statement and data sit at the same
                    ' position in the other two lists.
                    If Forced Then MakeTarifString(_i, ListOfUpdatedTariffs, ListOfIndex, ListOfTariffs, False)
                    If MyParams.Tarifs.Item(_i).NeedToSync = True Then
                        ' The flag is cleared before the write, and only the last statement that
                        ' MakeTarifString2 produced is executed.
                        MyParams.Tarifs.Item(_i).NeedToSync = False
                        Dim ListOfTariffs2 As New List(Of String)
                        NW.MakeTarifString2(MyParams.Tarifs.Item(_i), ListOfTariffs2, False)
                        If ListOfTariffs2.Count > 0 Then SQLobj.ExecuteSQL(ListOfTariffs2(ListOfTariffs2.Count - 1), False)
                        ListOfTariffs2.Clear()
                        ListOfTariffs2 = Nothing
                    End If
                End If
            Next
            Dim TimeResult As Single = Now.Subtract(StartT).TotalSeconds
            ' NullTarif goes through the same single-statement path, but with True as the last
            ' argument.
            If NullTarif.NeedToSync = True Then
                NullTarif.NeedToSync = False
                Dim ListOfTariffs2 As New List(Of String)
                NW.MakeTarifString2(NullTarif, ListOfTariffs2, True)
                If ListOfTariffs2.Count > 0 Then SQLobj.ExecuteSQL(ListOfTariffs2(ListOfTariffs2.Count - 1), False)
                ListOfTariffs2.Clear()
                ListOfTariffs2 = Nothing
            End If
            If ListOfTariffs.Count > 0 Then
                Dim SS As New Text.StringBuilder
                Dim IndexStart As Integer = 0
                ' A batch holds Max_SQL_Query_SIZE + 1 statements. For example, MAX_QUERY_SIZE 6
                ' gives 2, so five statements go out as indexes 0..2 and then 3..4.
                Dim Max_SQL_Query_SIZE As Integer = MyParams.MAX_QUERY_SIZE \ 3
                For i As Integer = 0 To ListOfTariffs.Count - 1
                    Dim MySQLIndex As Integer = 0
                    ' When the list runs out, i is set to ListOfTariffs.Count, and Math.Min below
                    ' caps the update range at the last valid index.
                    For n = 0 To Max_SQL_Query_SIZE
                        MySQLIndex = i + n
                        If MySQLIndex < ListOfTariffs.Count Then
                            SS.Append(ListOfTariffs(MySQLIndex) & NewLineConst)
                        Else
                            i = MySQLIndex
                            Exit For
                        End If
                    Next
                    ' Each batch is one ExecuteSQL call with statements separated by NewLineConst,
                    ' and the builder is emptied for the next batch.
                    SQLobj.ExecuteSQL(SS.ToString, False)
                    SS.Length = 0
                    ' i now points at the last statement included, and the For loop's own
                    ' increment moves it to the first statement of the next batch.
                    i = MySQLIndex
                    ' Stored data is copied into each tariff only for a batch whose status matches
                    ' this string; a failed batch leaves those tariffs' SQL_tarifs_list_Data
                    ' unchanged.
                    If SQLobj.SQL_Status = "ОК" Then
                        For a = IndexStart To Math.Min(i, ListOfTariffs.Count - 1)
                            MyParams.Tarifs.Item(ListOfIndex(a)).SQL_tarifs_list_Data = ListOfUpdatedTariffs(a)
                        Next
                    End If
                    ' IndexStart tracks where the next batch begins, so each tariff's stored data
                    ' is updated at most once.
                    IndexStart = i + 1
                Next
            End If
            ListOfTariffs.Clear()
            ListOfTariffs = Nothing
            ListOfUpdatedTariffs.Clear()
            ListOfUpdatedTariffs = Nothing
            ListOfIndex.Clear()
            ListOfIndex = Nothing
        Catch ex As Exception
            ' Any other failure is logged and ends the export, leaving unsent batches and any
            ' remaining flagged tariffs unwritten.
            ErrorToLog(ex)
        End Try
    End Sub


End Class
End Namespace
