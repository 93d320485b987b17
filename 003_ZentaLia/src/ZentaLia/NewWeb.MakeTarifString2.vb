Imports System.Text
Imports MikroTikLib.RouterOS
Imports MikroTikLib.RouterOS.Commands
Imports Renci.SshNet
Imports System.Net.Sockets
Imports Newtonsoft.Json
Imports System.ServiceProcess
Imports MySql.Data.MySqlClient

Namespace ZentaLia
Partial Class NewWeb

    Sub MakeTarifString2(MyTariff As Settings.TarifInfo, ByRef SQL_A As List(Of String), Optional isTemplate As Boolean = False)

        Try
            If ExitInitialized Then Exit Sub

            Dim DT1 As Date = Now

            With MyTariff
                .NeedToSync = False
                Dim NewJSON As New StringBuilder
                NewJSON.Append("{")
                'Общая информация
                AddParam(NewJSON, "NameText", .Name, True)
                AddParam(NewJSON, "Note", .Note, True)

                Dim PPPprofiles As New List(Of String)
                Dim INTERFACESlist As New List(Of String)
                Dim OUTINTERFACElist As New List(Of String)
                Dim SimpleQueues As New List(Of String)
                Dim sbcontrol As New StringBuilder
                Dim sblist As New StringBuilder
                For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                    Dim MikrotikRouter = MyParams.ConnectParams(i)

                    If isTemplate = True Then
                        For Each qq In MikrotikRouter.NoBillSimpleQueue
                            If SimpleQueues.IndexOf(qq) < 0 Then SimpleQueues.Add(qq)
                        Next
                    End If

                    'собираем по всем серверам списки
                    If MikrotikRouter.LinkedTarifs.IndexOf(.GUID) >= 0 Then
                        sbcontrol.Append("{""id"":""" & CType(MikrotikRouter.GUID, String) & """},")
                    Else
                        If isTemplate = False Then Continue For
                    End If

                    For Each n In MyParams.ConnectParams(i).PPPprofiles.ToArray()
                        If n.Length > 0 Then If PPPprofiles.IndexOf(n) < 0 Then PPPprofiles.Add(n)
                    Next

                    For Each g In MikrotikRouter.InterfacesList
                        If g.Length > 0 Then If INTERFACESlist.IndexOf(g) < 0 Then INTERFACESlist.Add(g)
                    Next

                    For Each g In MikrotikRouter.InterfaceBallance
                        If g.IsWAN = True And g.IsVisible = True Then If OUTINTERFACElist.IndexOf(g.InterfaceName) < 0 Then OUTINTERFACElist.Add(g.InterfaceName)
                    Next
                Next

                'нужно для идентификации строк в списках (нужно экранировать символы) для id. Значения строк не меняются
                For i As Integer = 0 To PPPprofiles.Count - 1 Step 1
                    PPPprofiles(i) = EncodeJSON(PPPprofiles(i)).Replace("\", "\\").Replace("""", "\\""")
                Next
                For i As Integer = 0 To INTERFACESlist.Count - 1 Step 1
                    INTERFACESlist(i) = EncodeJSON(INTERFACESlist(i)).Replace("\", "\\").Replace("""", "\\""")
                Next
                For i As Integer = 0 To OUTINTERFACElist.Count - 1 Step 1
                    OUTINTERFACElist(i) = EncodeJSON(OUTINTERFACElist(i)).Replace("\", "\\").Replace("""", "\\""")
                Next

                NewJSON.Append("""MikrotikOBJ"":{")
                NewJSON.Append("""control"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                If NEW_ADMIN = False Or isTemplate = True Then
                    NewJSON.Append(",""List"":{}")
                End If

                sbcontrol.Length = 0
                sblist.Length = 0

                For i As Integer = 0 To MyParams.CashiersList.Count - 1 Step 1
                    Dim m As Settings.CashierInfo = MyParams.CashiersList(i)
                    If m.LinkedObjects.IndexOf(.GUID) >= 0 Or .GUID = NullTarif.GUID Then sbcontrol.Append("{""id"":""" & CType(m.GUID, String) & """},")
                    If NEW_ADMIN = False Or isTemplate = True Then sblist.Append("""" & CType(m.GUID, String) & """:{""name"":""" & EncodeJSON(m.PublicName).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """},")
                Next

                NewJSON.Append("},")
                NewJSON.Append("""CashierOBJ"":{")
                NewJSON.Append("""control"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                If NEW_ADMIN = False Or isTemplate = True Then NewJSON.Append(",""List"":{" & sblist.ToString.TrimEnd(",") & "}")
                NewJSON.Append("},")

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, MyParams.DHCPPools.ToArray, "PoolCombo", CType(.LinkedPoolGUID, String), sbcontrol, True)
                    GetDropboxSB(NewJSON, MyParams.DHCPPools.ToArray, "PoolCombo2", CType(.LinkedPoolGUID2, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "PoolCombo", CType(.LinkedPoolGUID, Object), True)
                    AddParam(NewJSON, "PoolCombo2", CType(.LinkedPoolGUID2, Object), True)
                End If
                sbcontrol.Length = 0
                sbcontrol = Nothing
                GetDropboxSB(NewJSON, PPPprofiles.ToArray, "PPPprofile", .PPPprofile, sbcontrol, True)
                GetDropboxSB(NewJSON, PPPprofiles.ToArray, "PPPprofile2", .PPPprofile2, sbcontrol, True)
                AddParam(NewJSON, "ContractPreffix", .ContractPreffix, True)
                sbcontrol.Length = 0
                sbcontrol = Nothing
                GetDropboxSB(NewJSON, INTERFACESlist.ToArray, "DefInterface", .DefInterface, sbcontrol, True)
                sbcontrol.Length = 0
                sbcontrol = Nothing
                GetDropboxSB(NewJSON, OUTINTERFACElist.ToArray, "OutInterface2", .OutInterface2, sbcontrol, True)
                sbcontrol.Length = 0

                'Модификаторы
                For Each g In .RADIUS_Attributes 'для работы с RADIUS
                    sbcontrol.Append("{""Name"":""" & EncodeJSON(g.Name).Replace("\", "\\").Replace("'", "\'") & """,""Value"":""" & EncodeJSON(g.Value).Replace("\", "\\").Replace("'", "\'") & """,""id"":""" & CType(g.GUID, String) & """},")
                Next

                NewJSON.Append("""RADIUS_AttributesOBJ"":{")
                NewJSON.Append("""RADattr"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                NewJSON.Append("},")

                sbcontrol.Length = 0
                sblist.Length = 0
                'time_script - обработка временного графика
                For z1 As Integer = 0 To .TimeBilling.TimeBillingData.Length - 1 Step 1
                    Dim zz As String = .TimeBilling.TimeBillingData(z1)
                    If zz.Length > 5 Then
                        Dim mass0 As String() = Split(zz & "||||||||", "||")
                        Dim mass1 As String() = Split(mass0(0), "  --  ")
                        Dim str_time As New StringBuilder
                        If mass1.Length > 1 Then
                            Dim time_first As String = mass1(0).Split(":")(0)
                            Dim time_last As String = mass1(1).Split(":")(0)

                            If IsNumeric(time_first) = True And IsNumeric(time_last) = True Then
                                For u As Integer = CType(time_first, Integer) To (time_last - 1) Step 1
                                    Dim msg001 As String = CType(u, String)
                                    If msg001.Length = 1 Then msg001 = "0" & msg001
                                    str_time.Append("""" & msg001 & """,")
                                Next
                            End If
                        End If
                        sbcontrol.Append("{""time"":[" & str_time.ToString.TrimEnd(",") & "],""In"":""" & ScheduleFieldText(mass0(1)) & """,""Out"":""" & ScheduleFieldText(mass0(2)) & """,""priority"":""" & ScheduleFieldText(mass0(3)) & """,""note"":""" & EncodeJSON(mass0(4)).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """,""id"":""" & ScheduleFieldText(mass0(5)) & """},")
                    End If
                Next
                NewJSON.Append("""SpeedLimitOBJ"":{")
                NewJSON.Append("""Schedule"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                NewJSON.Append("},")

                AddParam(NewJSON, "UseScript", CType(.UseScript, Object), True)

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, MyParams.ScriptsList.ToArray, "ScriptsList1", CType(.LinkedOnScriptGUID, String), sbcontrol, True)
                    GetDropboxSB(NewJSON, MyParams.ScriptsList.ToArray, "ScriptsList2", CType(.LinkedOffScriptGUID, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "ScriptsList1", CType(.LinkedOnScriptGUID, Object), True)
                    AddParam(NewJSON, "ScriptsList2", CType(.LinkedOffScriptGUID, Object), True)
                End If
                AddParam(NewJSON, "TimeCheck", CType(.UseTimeBilling, Object), True)


                AddParam(NewJSON, "DialyLimit", CType(.DayTrafLimits.MaxDayTraffic, Object), True)
                AddParam(NewJSON, "DialyLimitRx", CType(.DayTrafLimits.MinStepedRx, Object), True)
                AddParam(NewJSON, "DialyLimitTx", CType(.DayTrafLimits.MinStepedTx, Object), True)
                AddParam(NewJSON, "DialyStepLimitRx", CType(.DayTrafLimits.StepRx, Object), True)
                AddParam(NewJSON, "DialyStepLimitTx", CType(.DayTrafLimits.StepTx, Object), True)
                AddParam(NewJSON, "DialyPriorityBOXTx", CType(.DayTrafLimits.MinStepedPriority, Object), True)
                AddParam(NewJSON, "DialyStepLimitBlocking", CType(.DayTrafLimits.BlockOnZero, Object), True)

                AddParam(NewJSON, "MonthLimit", CType(.MonthTrafLimits.MaxMonthTraffic, Object), True)
                AddParam(NewJSON, "MonthLimitRx", CType(.MonthTrafLimits.MinStepedRx, Object), True)
                AddParam(NewJSON, "MonthLimitTx", CType(.MonthTrafLimits.MinStepedTx, Object), True)
                AddParam(NewJSON, "MonthStepLimitRx", CType(.MonthTrafLimits.StepRx, Object), True)
                AddParam(NewJSON, "MonthStepLimitTx", CType(.MonthTrafLimits.StepTx, Object), True)
                AddParam(NewJSON, "MonthPriorityBOXRx", CType(.MonthTrafLimits.StepPriority, Object), True)
                AddParam(NewJSON, "MonthPriorityBOXTx", CType(.MonthTrafLimits.MinStepedPriority, Object), True)
                AddParam(NewJSON, "MonthStepLimitBlocking", CType(.MonthTrafLimits.BlockOnZero, Object), True)

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, {"1", "2", "3", "4", "5", "6", "7", "8"}, "priority", CType(1, String), sbcontrol, True)
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, {"0", "1", "2", "3", "4", "5", "6", "7", "8"}, "DialyPriorityBOXRx", CType(0, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "DialyPriorityBOXRx", CType(.DayTrafLimits.StepPriority, Object), True)
                End If

                AddParam(NewJSON, "UseTelnet", CType(.UseTelnet, Object), True)
                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    Dim MyList1 As New List(Of Settings.TelnetConnectionInfo)
                    Dim a1 As New Settings.TelnetConnectionInfo("", 0, "", "", 77777777777, "", True, "[All Telnet connections]", False, False, 10)
                    MyList1.Add(a1)

                    MyList1.AddRange(MyParams.MyTelnetConnections)
                    GetDropboxSB(NewJSON, MyList1.ToArray, "TelnetConnectionsList", CType(.TelnetConnection, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "TelnetConnectionsList", CType(.TelnetConnection, Object), True)
                End If

                AddParam(NewJSON, "OnCommands", .TelnetOnCommands, True)
                AddParam(NewJSON, "OffCommands", .TelnetOffCommands, True)
                AddParam(NewJSON, "BlockWithoutAgent", CType(.BlockWithoutAgent, Object), True)
                AddParam(NewJSON, "NoWriteGetwayCheck", CType(.NoWriteGetway, Object), True)
                AddParam(NewJSON, "InputTrafWithOutput", CType(.InputTrafWithOutput, Object), True)

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, {"sfq", "pfifo", "pcq", "cake", "codel"}, "SQkind", .SQkind, sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "SQkind", .SQkind, True)
                End If

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, MyParams.UserManagerProfiles.ToArray, "UserManagerProfile", .UserManagerProfile, sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "UserManagerProfile", .UserManagerProfile, True)
                End If
                AddParam(NewJSON, "Information", .Information, True)
                AddParam(NewJSON, "TrafCost", CType(.TrafficCost, Object), True)
                AddParam(NewJSON, "TrafCostOut", CType(.TrafficCostOut, Object), True)
                AddParam(NewJSON, "TrafCostSchedule", CType(.UseTimePay, Object), True)

                'здесь будет график платы за трафик
                sbcontrol.Length = 0
                sblist.Length = 0
                'time_script - обработка временного графика ф платы
                For z1 As Integer = 0 To .TimeBilling2.TimeBillingData.Length - 1 Step 1
                    Dim zz As String = .TimeBilling2.TimeBillingData(z1)
                    If zz.Length > 5 Then
                        Dim mass0 As String() = Split(zz & "||||||||", "||")
                        Dim mass1 As String() = Split(mass0(0), "  --  ")
                        Dim str_time As New StringBuilder
                        If mass1.Length > 1 Then
                            Dim time_first As String = mass1(0).Split(":")(0)
                            Dim time_last As String = mass1(1).Split(":")(0)

                            If IsNumeric(time_first) = True And IsNumeric(time_last) = True Then
                                For u As Integer = CType(time_first, Integer) To (time_last - 1) Step 1
                                    Dim msg001 As String = CType(u, String)
                                    If msg001.Length = 1 Then msg001 = "0" & msg001
                                    str_time.Append("""" & msg001 & """,")
                                Next
                            End If
                        End If
                        sbcontrol.Append("{""time"":[" & str_time.ToString.TrimEnd(",") & "],""In"":""" & ScheduleFieldText(mass0(1).Replace(",", ".")) & """,""Out"":""" & ScheduleFieldText(mass0(2).Replace(",", ".")) & """,""correction"":""" & ScheduleFieldText(mass0(3).Replace(",", ".")) & """,""note"":""" & EncodeJSON(mass0(4)).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """,""id"":""" & ScheduleFieldText(mass0(5)) & """},")
                    End If
                Next

                NewJSON.Append("""TrafCostOBJ"":{")
                NewJSON.Append("""Schedule"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                NewJSON.Append("},")

                AddParam(NewJSON, "CreditText", CType(.Credit, Object), True)
                AddParam(NewJSON, "CreditProz", CType(.CreditSpeedProz, Object), True)
                AddParam(NewJSON, "CreditSpeedType", CType(.CreditSpeedType, Object), True)
                AddParam(NewJSON, "BlockedSpeed", CType(.AccessWhenBlockedSpeedPercent, Object), True)
                AddParam(NewJSON, "AccessWhenBlockedType", CType(.AccessWhenBlockedType, Object), True)
                AddParam(NewJSON, "StartBal", CType(.DefaultBallance, Object), True)
                AddParam(NewJSON, "FreeTraf", CType(.FreeTraffic, Object), True)
                AddParam(NewJSON, "FreeTime", CType(.FreeTime, Object), True)
                AddParam(NewJSON, "SpeedLimit", CType(.LimitsOnOFF, Object), True)
                AddParam(NewJSON, "RxText", CType(.TopRx, Object), True)
                AddParam(NewJSON, "TxText", CType(.TopTx, Object), True)
                AddParam(NewJSON, "PriorityBOX", CType(.Priority, Object), True)

                AddParam(NewJSON, "BurstProz", CType(.BurstProz, Object), True)
                AddParam(NewJSON, "BurstTime", CType(.BurstTime, Object), True)
                AddParam(NewJSON, "FakeLimit", CType(.UseFakeLimits, Object), True)
                AddParam(NewJSON, "FakeLimitRx", CType(.FakeTopRx, Object), True)
                AddParam(NewJSON, "FakeLimitTx", CType(.FakeTopTx, Object), True)
                AddParam(NewJSON, "HideTrafficLimits", CType(.HideTrafficLimits, Object), True)

                AddParam(NewJSON, "DayCost", CType(.DayCost, Object), True)
                AddParam(NewJSON, "PortPay", CType(.PortPay, Object), True)

                AddParam(NewJSON, "PortFeeMaxDays", CType(.PortFeeMaxDays, Object), True)
                AddParam(NewJSON, "DayOrMonth", CType(CType(.DayOrMonthCost, Integer), Object), True)

                AddParam(NewJSON, "DayPay", CType(.TarifFeeDate, Object), True)

                AddParam(NewJSON, "DayOrMonth2", CType(CType(.DayOrMonth2, Integer), Object), True)

                AddParam(NewJSON, "PeriodLength", CType(.PeriodLen, Object), True)

                AddParam(NewJSON, "PayTime", CType(CType(.PayTime, Integer), Object), True)
                AddParam(NewJSON, "PayOptions", CType(Int(CType(.PayIfActive, Object)), Object), True)

                AddParam(NewJSON, "MinTrafficSize", CType(.MinTrafficSize, Object), True)

                AddParam(NewJSON, "PayIfStoped", CType(.PayIfStoped, Object), True)
                AddParam(NewJSON, "PayIfstopedDays", CType(.PayIfstopedDays, Object), True)
                AddParam(NewJSON, "PayIfStopedType", CType(.PayIfStopedType, Object), True)

                AddParam(NewJSON, "AlwaysFullPay", CType(.AlwaysFullPay, Object), True)
                AddParam(NewJSON, "PartPay", CType(.PartPay, Object), True)

                AddParam(NewJSON, "PartPayType", CType(CType(.PartPayType, Integer), Object), True)
                AddParam(NewJSON, "PartPayAfterDays", CType(.PartPayAfterDays, Object), True)
                AddParam(NewJSON, "PartPayAfterBlock", CType(.PartPayAfterBlock, Object), True)
                AddParam(NewJSON, "AfterBlockMonthPaymentNeeded", CType(.AfterBlockMonthPaymentNeeded, Object), True)
                AddParam(NewJSON, "NoPayOnLowerTariff", CType(.NoPayOnLowerTariff, Object), True)

                AddParam(NewJSON, "DefaultBallance", CType(Int(CType(.DefaultBallanceOption, Object)), Object), True)
                AddParam(NewJSON, "TurboEnabled", CType(.TurboEnabled, Object), True)

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, MyParams.Turbos.ToArray, "TurbosBOX", CType(.Turbo.GUID, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "TurbosBOX", CType(.Turbo.GUID, Object), True)
                End If

                AddParam(NewJSON, "DelayedFeeEnable", CType(.DelayedFeeEnabled, Object), True)
                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, MyParams.DelayedPays.ToArray, "CreditsBOX", CType(.DelayedFee.GUID, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "CreditsBOX", CType(.DelayedFee.GUID, Object), True)
                End If

                AddParam(NewJSON, "ReservingEnabled", CType(.ReservingEnabled, Object), True)
                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, MyParams.Reservings.ToArray, "ReservingBOX", CType(.Reserving.GUID, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "ReservingBOX", CType(.Reserving.GUID, Object), True)
                End If


                AddParam(NewJSON, "ChangeTarifCost", CType(.ChangeTarifCost, Object), True)
                AddParam(NewJSON, "ChangeTarifTerms2", CType(.ChangeTarifTerms2, Object), True)
                AddParam(NewJSON, "ResetTrafficAfterSetTarif", CType(.ResetTrafficAfterSetTarif, Object), True)
                AddParam(NewJSON, "GetoutAfterPeriod", CType(.GetoutAfterPeriod, Object), True)
                AddParam(NewJSON, "AfterChangeTarifUseRecalculate", CType(.AfterChangeTarifUseRecalculate, Object), True)

                AddParam(NewJSON, "TarifDescr", .TarifDescr, True)

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, SimpleQueues.ToArray, "SimpleQueueParent", .SimpleQueueParent, sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "SimpleQueueParent", .SimpleQueueParent, True)
                End If

                sbcontrol.Length = 0
                sblist.Length = 0
                For i As Integer = 0 To MyParams.Tarifs.Count - 1 Step 1
                    Dim m As Settings.TarifInfo = MyParams.Tarifs(i)
                    If m.GUID = MyTariff.GUID Then Continue For
                    If .TarifsToChange.IndexOf(m.GUID) >= 0 Then sbcontrol.Append("{""id"":""" & CType(m.GUID, String) & """},")
                    If NEW_ADMIN = False Or isTemplate = True Then sblist.Append("""" & CType(m.GUID, String) & """:{""name"":""" & EncodeJSON(m.Name).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """},")
                Next

                NewJSON.Append("""GroupsList"":{")
                NewJSON.Append("""go"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                If NEW_ADMIN = False Or isTemplate = True Then NewJSON.Append(",""List"":{" & sblist.ToString.TrimEnd(",") & "}")
                NewJSON.Append("},")
                AddParam(NewJSON, "AutoAddClients", CType(.AutoAddClients, Object), True)

                sbcontrol.Length = 0
                For Each m As IPRange In .AutoAddRanges
                    sbcontrol.Append("{""In"":""" & m.StartIP & """,""Out"":""" & m.StopIP & """,""id"":""" & CType(m.GUID, String) & """},")
                Next
                NewJSON.Append("""AutoAddClientsOBJ"":{")
                NewJSON.Append("""pool"":[" & sbcontrol.ToString.TrimEnd(",") & "]")
                NewJSON.Append("},")

                'Дополнительные услуги
                'busy, GUID=True,Form=False
                sbcontrol.Length = 0
                sblist.Length = 0
                Dim sblist_pre As New StringBuilder
                For Each n In MyTariff.EnterTariffServicesListGUIDs
                    sbcontrol.Append("{""connect"":true,""id"":""" & CType(n, String) & """},") 'можно включать
                Next
                For Each n In MyTariff.EnterTariffServicesListGUIDs2
                    sbcontrol.Append("{""connect"":false,""id"":""" & CType(n, String) & """},") 'можно включать
                Next

                For Each n In MyTariff.LeaveTariffServicesListGUIDs
                    sblist.Append("{""connect"":false,""id"":""" & CType(n, String) & """},") 'можно выключать
                Next
                For Each n In MyTariff.LeaveTariffServicesListGUIDs2
                    sblist.Append("{""connect"":true,""id"":""" & CType(n, String) & """},") 'можно выключать
                Next

                Dim sblist2_pre As New StringBuilder
                Dim sblist2 As New StringBuilder
                For Each n In MyTariff.ClientStartServicesListGUIDs
                    sblist2_pre.Append("{""connect"":true,""id"":""" & CType(n, String) & """},") 'временно запрещено
                Next
                For Each n In MyTariff.ClientStartServicesListGUIDs2
                    sblist2_pre.Append("{""connect"":false,""id"":""" & CType(n, String) & """},") 'временно запрещено
                Next
                For Each n In MyTariff.ClientStopServicesListGUIDs
                    sblist2.Append("{""connect"":true,""id"":""" & CType(n, String) & """},") 'временно запрещено
                Next
                For Each n In MyTariff.ClientStopServicesListGUIDs2
                    sblist2.Append("{""connect"":false,""id"":""" & CType(n, String) & """},") 'временно запрещено
                Next

                Dim ServicesFriendly As New List(Of Settings.CustomServiceInfo)

                If NEW_ADMIN = False Or isTemplate = True Then
                    For i As Integer = 0 To MyParams.ClientServices.Count - 1
                        Dim n As Settings.CustomServiceInfo = MyParams.ClientServices(i)
                        sblist_pre.Append("""" & CType(n.GUID, String) & """:{""name"":""" & EncodeJSON(n.Name).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """},")
                        If n.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then ServicesFriendly.Add(n)
                    Next
                End If

                NewJSON.Append("""ServicesList"":{")
                NewJSON.Append("""activate"":[" & sbcontrol.ToString.TrimEnd(",") & "],")
                NewJSON.Append("""deactivate"":[" & sblist.ToString.TrimEnd(",") & "],")
                NewJSON.Append("""activate2"":[" & sblist2_pre.ToString.TrimEnd(",") & "],")
                NewJSON.Append("""deactivate2"":[" & sblist2.ToString.TrimEnd(","c) & "]")
                If NEW_ADMIN = False Or isTemplate = True Then NewJSON.Append(",""List"":{" & sblist_pre.ToString.TrimEnd(",") & "}")
                NewJSON.Append("},")

                AddParam(NewJSON, "CallerID", CType(.UseCallerID, Object), True)
                AddParam(NewJSON, "CallerIDMode", CType(.CallerIDMode, Object), True)
                AddParam(NewJSON, "UseTarifFeeTime", CType(.TarifFeeTime, Object), True)
                AddParam(NewJSON, "FeeTime", .FeeTime, True)
                AddParam(NewJSON, "FeeAfterNpays", CType(.FeeAfterNpays, Object), True)
                AddParam(NewJSON, "UseFriendlyAccess", CType(Int(CType(.UseFriendlyAccess, Object)), Object), True)

                If isTemplate = True Then 'шаблоны
                    'busy, GUID=True,Form=False
                    sbcontrol.Length = 0
                    sbcontrol = Nothing
                    GetDropboxSB(NewJSON, ServicesFriendly.ToArray, "LinkedFriendlyAccess", CType(.LinkedFriendlyAccess, String), sbcontrol, True)
                Else 'правка
                    AddParam(NewJSON, "LinkedFriendlyAccess", CType(.LinkedFriendlyAccess, Object), True)
                End If

                AddParam(NewJSON, "RefreshIP", CType(.RefreshIP, Object), True)
                AddParam(NewJSON, "CorrectBallanceOnPrePayment", CType(.CorrectBallanceOnPrePayment, Object), True)

                AddParam(NewJSON, "PlanedStartAtFirst", CType(.PlanedStartAtFirst, Object), True)
                AddParam(NewJSON, "PlanedStartAtFirstSize", CType(.PlanedStartAtFirstSize, Object), False)
                NewJSON.Append("}")

                Dim GroupsJSON As String = ""
                If NEW_ADMIN Then
                    GroupsJSON = NewJSON.ToString
                Else
                    GroupsJSON = "{""" & CType(MyTariff.GUID, String) & """:" & NewJSON.ToString & "}"
                End If

                SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & CType(MyTariff.GUID, String) & ", '" & MyTariff.Name.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'") & "',0,'" & GroupsJSON & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")

            End With
        Catch ex As Exception
            MyTariff.NeedToSync = True
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Shared Function ScheduleFieldText(value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'")
    End Function


End Class
End Namespace
