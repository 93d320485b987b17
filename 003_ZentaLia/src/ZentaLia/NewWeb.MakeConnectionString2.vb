Namespace ZentaLia
Partial Class NewWeb
    Sub MakeConnectionString2(MyConnection As Settings.Connection, ByRef SQL_A As List(Of String), Optional isTemplate As Boolean = False)
        Try
            Dim TimeNow As Date = Now
            If ExitInitialized Then
                Exit Sub
            End If
            With MyConnection
                .NeedToSync = False
                Dim ts As New System.Text.StringBuilder
                Dim tso As New System.Text.StringBuilder
                Dim sb As New System.Text.StringBuilder

                sb.Append("{")
                If Not isTemplate Then AddParam(sb, "id", .GUID, True)
                AddParam(sb, "NameText", .ConnectionName, True)
                AddParam(sb, "MTSrvText", .IP, True)
                AddParam(sb, "MTSrvPort", .Port, True)
                AddParam(sb, "MTSrvLogin", .Login, True)
                AddParam(sb, "MTSrvPass", .Pass, True)
                AddParam(sb, "CommentText", .Comment, True)
                AddParam(sb, "SpeedFrom", .GetTrafficAndSpeedFrom, True)
                AddParam(sb, "CreateNetFlowTarget", .NoCreateNetFlowTarget = False, True)
                AddParam(sb, "UseNetFlow", .UseNetFlow, True)
                AddParam(sb, "OnlyStaticPortNetFlow", .OnlyStaticPortNetFlow, True)
                AddParam(sb, "FlowPort", .FlowPort, True)
                Dim QMode As Integer = 0
                If .UseSimpleQueues Then
                    If .UsePCQforSimpleQueues Then
                        QMode = 1
                    Else
                        QMode = 0
                    End If
                Else
                    QMode = 2
                End If
                AddParam(sb, "UseQueue", QMode, True)
                If Not NEW_ADMIN Or isTemplate Then
                    For i = 0 To MyConnection.LinkedTarifs.Count - 1
                        ts.Append(MyConnection.LinkedTarifs(i) & ",")
                    Next
                    For i = 0 To MyParams.Tarifs.Count - 1
                        With MyParams.Tarifs(i)
                            tso.Append("""" & .GUID & """:{""name"":""" & EncodeJSON(.Name).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """,""type"":1},")
                        End With
                    Next
                    For i = 0 To MyParams.Groups.Count - 1
                        With MyParams.Groups(i)
                            tso.Append("""" & .GUID & """:{""name"":""" & EncodeJSON(.Name).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """,""type"":2},")
                        End With
                    Next
                End If
                sb.Append("""TarifsListOBJ"":{")
                sb.Append("""Select"":[" & ts.ToString.TrimEnd(","c) & "]")
                sb.Append(",""List"":{" & tso.ToString.TrimEnd(",") & "}")
                sb.Append("},")
                AddParam(sb, "TarifsBOX", "", True)
                AddParam(sb, "AfterPayGetOutFromBlockTariff", .AfterPayGetOutFromBlockTariff, True)
                sb.Append("""priorityOBJ"":{""Option"":[{""text"":""1"",""value"":""1""},{""text"":""2"",""value"":""2""},{""text"":""3"",""value"":""3""},{""text"":""4"",""value"":""4""},{""text"":""5"",""value"":""5""},{""text"":""6"",""value"":""6""},{""text"":""7"",""value"":""7""},{""text"":""8"",""value"":""8""},{""text"":""9"",""value"":""9""}]},")

                ts.Length = 0
                tso.Length = 0
                'Выбор баллансирования
                For Each BallanceIT As InterfaceBallanceInfo In MyConnection.InterfaceBallance
                    With (BallanceIT)
                        tso.Append("""" & .GUID & """:{")
                        AddParam(tso, "IsWAN", .IsWAN, True)
                        AddParam(tso, "InterfaceName", .InterfaceName, True)
                        AddParam(tso, "InterfaceTopRx", .TopRx, True)
                        AddParam(tso, "InterfaceTopTx", .TopTx, True)
                        AddParam(tso, "GatewayOption", .GatewayOption, True)
                        AddParam(tso, "GatewayIP", .GatewayIP, True)
                        AddParam(tso, "TimeCheck", .UseTimeBilling, True)
                        ts.Length = 0
                        For i = 0 To .TimeBilling.TimeBillingData.Length - 1
                            If .TimeBilling.TimeBillingData(i).Length > 5 Then
                                Dim TArr() As String = Split(.TimeBilling.TimeBillingData(i) & "||||||||", "||")
                                Dim TimesArr = Split(TArr(0), "  --  ")
                                Dim TimesArrResult As New System.Text.StringBuilder
                                If TimesArr.Length > 1 Then
                                    Dim TimeStart = TimesArr(0).Split(":")(0)
                                    Dim TimeEnd = TimesArr(1).Split(":")(0)
                                    If IsNumeric(TimeStart) And IsNumeric(TimeEnd) Then
                                        For it2 As Integer = CInt(TimeStart) To TimeEnd - 1
                                            Dim ptm As String = CStr(it2)
                                            If ptm.Length = 1 Then
                                                ptm = "0" & ptm
                                            End If
                                            TimesArrResult.Append("""" & ptm & """,")
                                        Next
                                    End If
                                End If
                                ts.Append("{""time"":[" & TimesArrResult.ToString.TrimEnd(",") & "]" & ",""In"":""" & JsonSqlText(TArr(1)) & """,""Out"":""" & JsonSqlText(TArr(2)) & """,""note"":""" & JsonSqlText(TArr(3)) & """,""id"":""" & JsonSqlText(TArr(4)) & """},")
                            End If
                        Next
                        tso.Append("""Schedule"":[" & ts.ToString.TrimEnd(",") & "]")
                        tso.Append("},")
                    End With
                Next
                sb.Append("""BallanceListOBJ"":{""Catalog"":{" & tso.ToString.TrimEnd(",") & "}},")
                AddParam(sb, "UseOutBalance", .UseOutBalance, True)
                AddParam(sb, "CheckAliveOnBallance", .CheckAliveOnBallance, True)
                AddParam(sb, "PingHosts", .PingHosts, True)
                AddParam(sb, "CheckInterval", .CheckInterval, True)
                AddParam(sb, "PingPacketSize", .PingPacketSize, True)
                AddParam(sb, "MaxPing", .MaxPing, True)

                AddParam(sb, "AlertWhenWANdown", .AlertWhenWANdown, True)

                AddParam(sb, "LocationInfo", .LocationInfo, True)

                If isTemplate Then
                    ts.Length = 0
                    ts = Nothing
                    Dim MasterList As New System.Collections.Generic.List(Of Settings.MasterInfo)
                    MasterList.AddRange(MyParams.TicketsMasters)
                    GetDropboxSB(sb, MasterList.ToArray, "MastersList", CStr(.NotificationToMaster), ts, True)
                Else
                    AddParam(sb, "MastersList", .NotificationToMaster, True)
                End If

                ts.Length = 0
                For i = 0 To .ObjectsForBallancing.Count - 1
                    ts.Append("""" & JsonSqlText(CStr(.ObjectsForBallancing(i))) & """,")
                Next
                sb.Append("""ObjectsForBallancing"":{""Select"":[" & ts.ToString.TrimEnd(",") & "]},")

                sb.Append("""ObjectsManaged"":{")

                AddParam(sb, "UseFirewall", .UseFirewall, True)
                AddParam(sb, "UseOtherFirewall", .OtherFirewall, True)
                AddParam(sb, "UseNAT", .CreateNATrules, True)
                AddParam(sb, "UseOthreNAT", .OtherNAT, True)
                AddParam(sb, "UseMangle", .ProcessMangle, True)
                AddParam(sb, "UseOtherMangle", .OtherMangle, True)
                AddParam(sb, "CreatePPPserv", .CreatePPPserv, True)
                AddParam(sb, "ProcessPPP2", .ProcessPPP2, True)
                AddParam(sb, "ProcessPPP", .ProcessPPP, True)
                AddParam(sb, "RemoveArchivePPP", .RemoveArchivePPP, True)
                AddParam(sb, "NoWriteGetwayPPP", .NoWriteGetway, True)
                AddParam(sb, "UseSimpleQueues", .UseSimpleQueues, True)
                AddParam(sb, "SimpleQueueOnline", .SimpleQueuesWithOnlyConnectedUsers, True)
                AddParam(sb, "UseOtherQueues", .NoSendOthersLimitsDown, True)

                AddParam(sb, "Address_Lists_CreateFor_Tarifs", .Address_Lists_CreateFor_Tarifs, True)
                AddParam(sb, "Address_Lists_CreateFor_Tarifs_OFF", .Address_Lists_CreateFor_Tarifs_OFF, True)
                AddParam(sb, "Address_Lists_CreateFor_Tarifs_Credit", .Address_Lists_CreateFor_Tarifs_Credit, True)
                AddParam(sb, "Address_Lists_CreateFor_Groups", .Address_Lists_CreateFor_Groups, True)
                AddParam(sb, "Address_Lists_CreateFor_Services", .Address_Lists_CreateFor_Services, True)
                AddParam(sb, "Address_Lists_CreateFor_Turbo", .Address_Lists_CreateFor_Turbo, True)
                AddParam(sb, "Address_Lists_CreateFor_DelayedFee", .Address_Lists_CreateFor_DelayedFee, True)
                AddParam(sb, "Address_Lists_CreateFor_OFFClients", .Address_Lists_CreateFor_OFFClients, True)
                AddParam(sb, "ReadDHCP", .ReadIPFromDHCP, True)
                AddParam(sb, "ReadARPLiIst", .ReadARPFromList, True)
                AddParam(sb, "PoolsInMikroTik", .PoolsInMikroTik, True)
                AddParam(sb, "ProcessRoutes", .ProcessRoutes, True)
                AddParam(sb, "ReadHotspot", .ReadHotspot, True)
                AddParam(sb, "WriteMACtoHotSpot", .WriteMACtoHotSpot, True)
                AddParam(sb, "ProcessUserManager", .ProcessUserManager, False)

                sb.Append("}")
                sb.Append("}")
                Dim out_data As String = ""
                If NEW_ADMIN Then
                    out_data = sb.ToString
                Else
                    out_data = "{""" & MyConnection.GUID & """:" & sb.ToString & "}"
                End If
                SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & MyConnection.GUID & ", '" & MyConnection.ConnectionName.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'") & "',2,'" & out_data & "', '" & MyConnection.Enabled.ToString.ToLower & "') ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = VALUES(`quick_info`);")

            End With
        Catch ex As Exception
            MyConnection.NeedToSync = True
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Function JsonSqlText(value As String) As String
        Return EncodeJSON(value).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'")
    End Function
End Class
End Namespace
