Imports System.Net.Sockets
Imports System.Text

Namespace ZentaLia
Partial Class NewWeb

    ''' <summary>
    ''' Serializes one connection to JSON and appends an upsert to SQL_A without running it. With
    ''' isTemplate, linked tariffs are left out and full pick lists (tariffs, groups, masters) are
    ''' written in their place. Errors are logged and swallowed.
    ''' </summary>
    Public Sub MakeConnectionString2(MyConnection As Settings.Connection, ByRef SQL_A As List(Of String), Optional ByVal isTemplate As Boolean = False)

        Try
            Dim writer As New Core_Base.MyJSONwriter
            With MyConnection
                ' The flag is cleared before any writing. If serialization throws, it stays False
                ' and nothing is appended to SQL_A.
                .NeedToSync = False

                writer.AddParam("NameText", .ConnectionName, True)
                writer.AddParam("MTSrvText", .IP, True)
                writer.AddParam("MTSrvPort", .Port)
                writer.AddParam("MTSrvLogin", .Login, True)
                writer.AddParam("MTSrvPass", .Pass, True)
                writer.AddParam("CommentText", .Comment, True)


                writer.AddParam("SpeedFrom", .GetTrafficAndSpeedFrom)
                writer.AddParam("CreateNetFlowTarget", Not .NoCreateNetFlowTarget)
                writer.AddParam("UseNetFlow", .UseNetFlow)
                writer.AddParam("OnlyStaticPortNetFlow", .OnlyStaticPortNetFlow)
                writer.AddParam("FlowPort", .FlowPort)


                ' 0 = simple queues without PCQ, 1 = simple queues with PCQ, 2 = no simple queues,
                ' in which case the PCQ setting is ignored.
                Dim UseQ = 0
                If .UseSimpleQueues Then
                    If .UsePCQforSimpleQueues Then
                        UseQ = 1
                    Else
                        UseQ = 0
                    End If
                Else
                    UseQ = 2
                End If
                writer.AddParam("UseQueue", UseQ)

                writer.StartObject("TarifsListOBJ")

                writer.StartArray("Select")
                ' "Select" is always present. For a template it is an empty array.
                If Not isTemplate Then
                    For tt = 0 To MyConnection.LinkedTarifs.Count - 1
                        writer.WriteShortObject({"id", MyConnection.LinkedTarifs(tt).ToString})

                    Next
                End If
                writer.EndArray()

                ' Tariffs and groups share one object keyed by GUID, and "type" tells them apart:
                ' 1 for a tariff, 2 for a group.
                If isTemplate Then
                    writer.StartObject("List")

                    For tt = 0 To MyParams.Tarifs.Count - 1
                        Dim ItemX = MyParams.Tarifs(tt)
                        writer.StartObject(ItemX.GUID.ToString)
                        writer.AddParam("name", ItemX.Name, True)
                        writer.AddParam("type", 1)
                        writer.EndObject(1)
                    Next
                    For tt = 0 To MyParams.Groups.Count - 1
                        Dim ItemX = MyParams.Groups(tt)
                        writer.StartObject(ItemX.GUID.ToString)
                        writer.AddParam("name", ItemX.Name, True)
                        writer.AddParam("type", 2)
                        writer.EndObject(1)
                    Next
                    writer.EndObject(1)
                End If
                writer.EndObject(1)

                writer.WriteDropdownObject("TarifsBOX", .BlockTarifGUID, MyParams.Tarifs)

                writer.AddParam("AfterPayGetOutFromBlockTariff", .AfterPayGetOutFromBlockTariff)


                ' Offered from 9 down to 1, with nothing preselected.
                writer.WriteDropdownObject("priority", Nothing, {"9", "8", "7", "6", "5", "4", "3", "2", "1"})

                writer.StartObject("BallanceListOBJ")

                writer.StartObject("Catalog")
                For Each Item In MyConnection.InterfaceBallance
                    writer.StartObject(Item.GUID.ToString)
                    writer.AddParam("IsWAN", Item.IsWAN)
                    writer.AddParam("InterfaceName", Item.InterfaceName, True)
                    writer.AddParam("InterfaceTopRx", Item.TopRx)
                    writer.AddParam("InterfaceTopTx", Item.TopTx)

                    writer.AddParam("GatewayOption", Item.GatewayOption)
                    writer.AddParam("GatewayIP", Item.GatewayIP, True)

                    writer.AddParam("TimeCheck", Item.UseTimeBilling)
                    writer.StartArray("Schedule")
                    For t1 = 0 To Item.TimeBilling.TimeBillingData.Length - 1

                        Dim temp = Item.TimeBilling.TimeBillingData(t1)

                        ' Entries of five characters or fewer are skipped entirely, so no schedule
                        ' object is emitted for them.
                        If temp.Length > 5 Then
                            writer.StartObject()

                            ' Appending eight pipes adds four empty "||" fields, which only
                            ' guarantees xx(0) to xx(4). xx(5) and xx(7) exist only if the stored
                            ' entry has at least three "||" separators of its own. Otherwise the
                            ' index throws and the outer handler drops this connection's upsert.
                            ' Fields 3 and 6 are not written out.
                            Dim xx = Split(temp & "||||||||", "||")
                            ' The range is expected as "HH:MM  --  HH:MM", with two spaces on each
                            ' side of the dashes. Only the hour before the first colon is used.
                            Dim xxX = Split(xx(0), "  --  ")

                            writer.StartArray("time")

                            If xxX.Length > 1 Then
                                Dim xStart = xxX(0).Split(":")(0)
                                Dim xEnd = xxX(1).Split(":")(0)

                                ' If either hour is not numeric, the "time" array is still written
                                ' but left empty.
                                If IsNumeric(xStart) And IsNumeric(xEnd) Then

                                    ' The end hour is exclusive and minutes are ignored. For
                                    ' example, "08:30  --  11:00" yields "08", "09", "10". If the
                                    ' end is not past the start, the array stays empty.
                                    For ttt = CInt(xStart) To xEnd - 1
                                        Dim tttt = CStr(ttt)
                                        If tttt.Length = 1 Then tttt = "0" & tttt
                                        writer.writer.WriteValue(tttt)
                                    Next
                                End If

                            End If

                            ' Closes the "time" array opened above. It has to come before the
                            ' In/Out properties, or they would land inside the array.
                            writer.writer.WriteEndArray()


                            writer.AddParam("In", xx(1), True)
                            writer.AddParam("Out", xx(2), True)
                            writer.AddParam("note", xx(4), True)
                            writer.AddParam("id", xx(5), True)
                            writer.AddParam("day", xx(7), True)
                            writer.EndObject(1)
                        End If
                    Next
                    writer.EndArray()

                    writer.EndObject(1)
                Next
                ' Closes "Catalog"; the next line closes "BallanceListOBJ".
                writer.EndObject(1)
                writer.EndObject(1)


                writer.AddParam("UseOutBalance", .UseOutBalance)

                writer.AddParam("CheckAliveOnBallance", .CheckAliveOnBallance)

                writer.AddParam("PingHosts", .PingHosts, True)
                writer.AddParam("CheckInterval", .CheckInterval)
                writer.AddParam("PingPacketSize", .PingPacketSize)
                writer.AddParam("MaxPing", .MaxPing)
                writer.AddParam("AlertWhenWANdown", .AlertWhenWANdown)
                writer.AddParam("LocationInfo", .LocationInfo, True)

                ' A template gets the full masters dropdown. A real connection stores only its
                ' selected value.
                If isTemplate Then
                    writer.WriteDropdownObject("MastersList", .NotificationToMaster, MyParams.TicketsMasters)
                Else
                    writer.AddParam("MastersList", .NotificationToMaster)
                End If
                writer.StartObject("ObjectsForBallancing")
                writer.StartArray("Select")
                For ttt = 0 To .ObjectsForBallancing.Count - 1
                    writer.writer.WriteValue(.ObjectsForBallancing(ttt).ToString)
                Next
                writer.EndArray()
                writer.EndObject(1)


                writer.StartObject("ObjectsManaged")

                writer.AddParam("UseFirewall", .UseFirewall)
                writer.AddParam("UseOtherFirewall", .OtherFirewall)
                writer.AddParam("UseNAT", .CreateNATrules)
                writer.AddParam("UseOthreNAT", .OtherNAT)
                writer.AddParam("UseMangle", .ProcessMangle)
                writer.AddParam("UseOtherMangle", .OtherMangle)
                writer.AddParam("CreatePPPserv", .CreatePPPserv)
                writer.AddParam("ProcessPPP2", .ProcessPPP2)
                writer.AddParam("ProcessPPP", .ProcessPPP)

                writer.AddParam("RemoveArchivePPP", .RemoveArchivePPP)
                writer.AddParam("NoWriteGetwayPPP", .NoWriteGetway)


                writer.AddParam("UseSimpleQueues", .UseSimpleQueues)
                writer.AddParam("SimpleQueueOnline", .SimpleQueuesWithOnlyConnectedUsers)

                writer.AddParam("UseOtherQueues", .NoSendOthersLimitsDown)

                writer.AddParam("Address_Lists_CreateFor_Tarifs", .Address_Lists_CreateFor_Tarifs)
                writer.AddParam("Address_Lists_CreateFor_Tarifs_OFF", .Address_Lists_CreateFor_Tarifs_OFF)
                writer.AddParam("Address_Lists_CreateFor_Tarifs_Credit", .Address_Lists_CreateFor_Tarifs_Credit)
                writer.AddParam("Address_Lists_CreateFor_Groups", .Address_Lists_CreateFor_Groups)
                writer.AddParam("Address_Lists_CreateFor_Services", .Address_Lists_CreateFor_Services)
                writer.AddParam("Address_Lists_CreateFor_Turbo", .Address_Lists_CreateFor_Turbo)
                writer.AddParam("Address_Lists_CreateFor_DelayedFee", .Address_Lists_CreateFor_DelayedFee)
                writer.AddParam("Address_Lists_CreateFor_OFFClients", .Address_Lists_CreateFor_OFFClients)

                writer.AddParam("ReadDHCP", .ReadIPFromDHCP)
                writer.AddParam("ReadARPLiIst", .ReadARPFromList)
                writer.AddParam("PoolsInMikroTik", .PoolsInMikroTik)
                writer.AddParam("ProcessRoutes", .ProcessRoutes)
                writer.AddParam("ReadHotspot", .ReadHotspot)
                writer.AddParam("WriteMACtoHotSpot", .WriteMACtoHotSpot)
                writer.AddParam("ProcessUserManager", .ProcessUserManager)

                writer.EndObject(1)

                ' Closes the root object, which must be done before the text is read.
                writer.EndObject(1)

                Dim FullJSON = writer.RedadToEnd
                ' Backslashes must be doubled before the quotes are escaped. Otherwise the
                ' backslashes added for the quotes would be doubled as well. object_type 2 marks a
                ' connection. On a duplicate key the row's id and object_type stay as they are.
                ' quick_info stores "true" or "false".
                SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & MyConnection.GUID & ", '" & MyConnection.ConnectionName.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'") & "',2,'" & FullJSON.Replace("\", "\\").Replace("'", "\'") & "', '" & MyConnection.Enabled.ToString.ToLower & "') ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = VALUES(`quick_info`);")

            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the subscriber portal settings from MyParams as indented JSON. Each switch is written
    ''' through Int, and its interval setting, where it has one, follows it as a raw value. Errors
    ''' are logged and swallowed.
    ''' </summary>
    Public Sub MakeConfig()
        Try
            Dim JsonBuilder As New Text.StringBuilder
            Dim writerx As New IO.StringWriter(JsonBuilder)
            With MyParams
                ' Disposing the JsonTextWriter also closes writerx by default. The text written so
                ' far stays in JsonBuilder.
                Using writer As New Newtonsoft.Json.JsonTextWriter(writerx)
                    writer.Formatting = Newtonsoft.Json.Formatting.Indented


                    writer.WriteStartObject()

                    writer.WritePropertyName("UserCanChangePassword")
                    writer.WriteValue(Int(.UserCanChangePassword))
                    writer.WritePropertyName("ClientCanChangeMAC")
                    writer.WriteValue(Int(.ClientCanChangeMAC))
                    writer.WritePropertyName("UserCanChangeTarif")
                    writer.WriteValue(Int(.UserCanChangeTarif))
                    writer.WritePropertyName("EnablePayCards")
                    writer.WriteValue(Int(.EnablePayCards))
                    writer.WritePropertyName("UseTicketsForUsers")
                    writer.WriteValue(Int(.UseTicketsForUsers))
                    writer.WritePropertyName("EnableUseServices")
                    writer.WriteValue(Int(.EnableUseServices))
                    writer.WritePropertyName("HideServicesList")
                    writer.WriteValue(Int(.HideServicesList))
                    writer.WritePropertyName("CanSendMoney")
                    writer.WriteValue(Int(.CanSendMoney))
                    writer.WritePropertyName("CanSendMoney2")
                    writer.WriteValue(Int(.CanSendMoney2))

                    writer.WritePropertyName("SMS_Registr")
                    writer.WriteValue(Int(.SMS_Registr))
                    writer.WritePropertyName("Email_Registr")
                    writer.WriteValue(Int(.Email_Registr))
                    writer.WritePropertyName("UseSpeedTest")
                    writer.WriteValue(Int(.UseSpeedTest))

                    writer.WritePropertyName("WEB_Pass_Restore")
                    writer.WriteValue(Int(.WEB_Pass_Restore))
                    writer.WritePropertyName("WEB_Pass_Restore_Email")
                    writer.WriteValue(Int(.WEB_Pass_Restore_Email))
                    writer.WritePropertyName("SMS_RestoreWithoutLogin")
                    writer.WriteValue(Int(.SMS_RestoreWithoutLogin))

                    writer.WritePropertyName("SaveSpeeds")
                    writer.WriteValue(Int(.SaveSpeeds))
                    writer.WritePropertyName("SaveSpeedsInterval")
                    writer.WriteValue(.SaveSpeedsInterval)
                    writer.WritePropertyName("SaveChangeOnOfflineStatus")
                    writer.WriteValue(Int(.SaveChangeOnOfflineStatus))
                    writer.WritePropertyName("SaveChangeOnOfflineStatusInterval")
                    writer.WriteValue(.SaveChangeOnOfflineStatusInterval)
                    writer.WritePropertyName("SavePPP_IPs")
                    writer.WriteValue(Int(.SavePPP_IPs))
                    writer.WritePropertyName("SavePPP_IPsInterval")
                    writer.WriteValue(.SavePPP_IPsInterval)
                    writer.WritePropertyName("SaveTrafOfDay")
                    writer.WriteValue(Int(.SaveTrafOfDay))
                    writer.WritePropertyName("SaveTrafOfDayInterval")
                    writer.WriteValue(.SaveTrafOfDayInterval)
                    writer.WritePropertyName("ActionsLog")
                    writer.WriteValue(Int(.ActionsLog))
                    writer.WritePropertyName("ActionsLogInterval")
                    writer.WriteValue(.ActionsLogInterval)

                    writer.WritePropertyName("UseCallerIDlogin")
                    writer.WriteValue(Int(.UseCallerIDlogin))
                    writer.WritePropertyName("UseCallerIDloginInterval")
                    writer.WriteValue(.UseCallerIDloginInterval)

                    writer.WritePropertyName("Drives")
                    writer.WriteStartArray()
                    writer.WriteValue("DVD read/writer")
                    writer.WriteValue("500 gigabyte hard drive")
                    writer.WriteValue("200 gigabyte hard drive")

                    ' Closes the innermost open container, the "Drives" array, before the root
                    ' object is ended.
                    writer.WriteEnd()
                    writer.WriteEndObject()

                End Using
            End With

            Dim FullJSON = ""
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


End Class
End Namespace
