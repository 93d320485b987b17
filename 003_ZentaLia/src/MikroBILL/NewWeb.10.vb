Imports System.Text

Namespace ZentaLia
Partial Class NewWeb

    Public Sub MakeCashierString(ByVal GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional ByVal Forced As Boolean = False)
        Try
            With MyParams.CashiersList.Item(GIND)
                If .MasterGUID > 9999 Then
                    If .CashierLogin.Length = 0 Then
                        .CashierLogin = GetRandomString(6, MyParams.CharsToLogin)
                        .CashierPassword = GetRandomString(8, MyParams.CharsToLogin)
                    End If
                End If

                Dim CH_STATUS As Integer = -1

                Dim t11 As Integer = Now.DayOfWeek - 1
                If t11 < 0 Then t11 = 6

                If .Access(t11, Now.Hour) = True Then
                    CH_STATUS = 1
                    Dim t2 = Now.AddMinutes(15)

                    Dim t21 As Integer = t2.DayOfWeek - 1
                    If t21 < 0 Then t21 = 6

                    If .Access(t21, t2.Hour) = False Then
                        CH_STATUS = 2
                    End If
                Else
                    CH_STATUS = 0
                End If
                'update db
                Dim tempList As Object() = New Object() {
                .GUID,
                EscapeString(.CashierLogin),
                EscapeString(SHA1(.CashierPassword)),
                Int(.Enabled),
                .CashierPermissions,
                MyJoin(.CashierGroups.ToArray, "||"),
                EscapeString(.CashierTel),
                EscapeString(.CashierEmail),
                EscapeString(.CashierFIO),
                EscapeString(.Comment),
                Int(.UseAPI_Engine),
                Int(.UseMikroREMOTE),
                DateToUNIXtime(.Created),
                EscapeString(.InitialColumnsParams),
                EscapeString(.PersonalParams),
                EscapeString(.AvailableFrom),
                .MasterGUID,
                .NetMasterGUID,
                CH_STATUS
                }

                If IsNothing(MyParams.CashiersList.Item(GIND).SQL_cashiers_list_Data) Or Forced Then
                Else
                    For dl As Integer = 0 To tempList.Length - 1
                        If MyParams.CashiersList.Item(GIND).SQL_cashiers_list_Data(dl) <> tempList(dl) Then
                            GoTo 1
                        End If
                    Next
                    Exit Sub
                End If
1:
                UI.Add(GIND)
                SQL_O.Add(tempList)

                SQL_A.Add("INSERT INTO `cashiers` (`guid`, `login`, `password`, `enabled`, `permission`, `linked_objects`, `tel`, `email`, `name`, `comment`, `use_talraren`, `use_mikroremote`, `created`, `columns`, `personal_params`, `availablefrom`,`parent_master`,`parent_net_master`,`access`) VALUES ('" & tempList(0) & "', '" & tempList(1) & "', '" & tempList(2) & "', '" & tempList(3) & "', '" & tempList(4) & "', '" & tempList(5) & "', '" & tempList(6) & "','" & tempList(7) & "','" & tempList(8) & "', '" & tempList(9) & "', '" & tempList(10) & "', '" & tempList(11) & "', '" & tempList(12) & "', '" & tempList(13) & "', '" & tempList(14) & "', '" & tempList(15) & "', " & tempList(16) & ", " & tempList(17) & "," & tempList(18) & ") " & "ON DUPLICATE KEY UPDATE " & vbCrLf &
                                 "                                 `guid` = VALUES(`guid`), " & vbCrLf &
                                 "                                 `login` = VALUES(`login`), " & vbCrLf &
                                 "                                 `password` = VALUES(`password`), " & vbCrLf &
                                 "                                 `enabled` = VALUES(`enabled`), " & vbCrLf &
                                 "                                 `permission` = VALUES(`permission`), " & vbCrLf &
                                 "                                 `linked_objects` = VALUES(`linked_objects`), " & vbCrLf &
                                 "                                 `tel` = VALUES(`tel`)," & vbCrLf &
                                 "                                 `email` = VALUES(`email`), " & vbCrLf &
                                 "                                 `name` = VALUES(`name`), " & vbCrLf &
                                 "                                 `comment` = VALUES(`comment`), " & vbCrLf &
                                 "                                 `use_talraren` = VALUES(`use_talraren`), " & vbCrLf &
                                 "                                 `use_mikroremote` = VALUES(`use_mikroremote`), " & vbCrLf &
                                 "                                 `created` = VALUES(`created`), " & vbCrLf &
                                 "                                 `columns` = VALUES(`columns`), " & vbCrLf &
                                 "                                 `personal_params` = VALUES(`personal_params`), " & vbCrLf &
                                 "                                 `availablefrom` = VALUES(`availablefrom`), " & vbCrLf &
                                 "                                 `parent_master` = VALUES(`parent_master`), " & vbCrLf &
                                 "                                 `parent_net_master` = VALUES(`parent_net_master`)," & vbCrLf &
                                 "                                 `access` = VALUES(`access`);")

            End With

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    Public Sub ExportServices2(SQLobj As SQL, Forced As Boolean)
        Try
            LastDBactivity = Now()
            If Not SQLobj.isConnected Then Exit Sub

            SQLobj.SQL_Status = ""

            Dim UniqueSQL As New List(Of String)

            Dim SQL_O As New List(Of Object)
            Dim UI As New List(Of Integer)


            If Forced Or NeedToUpdateServicesAndPools Then
                For i As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                    MakeServiceString(i, SQL_O, UI, UniqueSQL, False)

                    If MyParams.ClientServices(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.ClientServices(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.DelayedPays.Count - 1 To 0 Step -1
                    If MyParams.DelayedPays(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.DelayedPays(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.Turbos.Count - 1 To 0 Step -1
                    If MyParams.Turbos(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.Turbos(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.Reservings.Count - 1 To 0 Step -1
                    If MyParams.Reservings(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeServiceString2(MyParams.Reservings(i), UniqueSQL, False)
                    End If
                Next

                For i As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                    If MyParams.DHCPPools(i).NeedToSync Or NeedToUpdateServicesAndPools Then
                        MakeIPpoolString2(MyParams.DHCPPools(i), UniqueSQL, False)
                    End If
                Next
            End If

            If UniqueSQL.Count > 0 Then
                If NeedToUpdateServicesAndPools Then
                    NeedToUpdateServicesAndPools = False
                    SQLobj.ExecuteSQL("DELETE FROM `system_objects` WHERE `object_type` = 4;", False)
                End If
                Dim sb As New StringBuilder
                Dim startItem As Integer = 0
                Dim StartI As Integer = (MyParams.MAX_QUERY_SIZE \ 3)

                For s As Integer = 0 To UniqueSQL.Count - 1
                    Dim p As Integer = 0
                    Dim leee = StartI
                    For y As Integer = 0 To leee
                        p = s + y
                        If p >= UniqueSQL.Count Then
                            s = p
                            Exit For
                        End If
                        sb.Append(UniqueSQL(p) & NewLineConst)
                        If sb.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                    Next
                    SQLobj.ExecuteSQL(sb.ToString, False)
                    sb.Length = 0

                    s = p

                    startItem = s
                Next
                UniqueSQL.Clear()
                UniqueSQL = Nothing

                SQL_O.Clear()
                SQL_O = Nothing
                UI.Clear()
                UI = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeServiceString2(ByVal SVC As Object, ByRef SQL_A As List(Of String), Optional ByVal isTemplate As Boolean = False)
        Try
            Dim JSON As New MyJSONwriter

            With SVC
                JSON.AddParam("Name", .Name)
            End With
            JSON.EndObject(1)
            Dim JS As String = JSON.RedadToEnd

            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & SVC.GUID & ", '" & SVC.Name.Replace("\", "\\").Replace(ControlChars.Quote, "\" & ControlChars.Quote).Replace("'", "\'") & "',3,'" & JS.Replace("'", "\'") & "', '')" & " ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeIPpoolString2(ByVal IPpool As DHCPpool, ByRef SQL_A As List(Of String), Optional ByVal isTemplate As Boolean = False)
        Try

            Dim JSON As New MyJSONwriter

            With IPpool
                JSON.AddParam("Name", .Name, True)
                JSON.AddParam("IsWhitePool", .IsWhitePool)

                JSON.StartArray("IPrangeItems")
                For Each IPr As IPRange In IPpool.Ranges
                    JSON.StartObject()
                    JSON.AddParam("id", IPr.GUID)
                    JSON.AddParam("FirstIP", IPr.StartIP, True)
                    JSON.AddParam("LastIP", IPr.StopIP, True)
                    JSON.EndObject(1)
                Next
                JSON.EndArray()
            End With
            JSON.EndObject(1)
            Dim JS As String = JSON.RedadToEnd
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & IPpool.GUID & ", '" & IPpool.Name.Replace("\", "\\").Replace(ControlChars.Quote, "\" & ControlChars.Quote).Replace("'", "\'") & "',4,'" & JS.Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub MakeServiceString(ByVal GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional ByVal Forced As Boolean = False)
        Try
            With MyParams.ClientServices.Item(GIND)

                Dim sb As New System.Text.StringBuilder

                For p As Integer = 0 To .LinkedGUIDs.Count - 1
                    sb.Append(.LinkedGUIDs.Item(p) & "||")
                Next

                Dim D_ As String = .Name
                Dim TVhtml As String = ""

                If .ServiceType >= 10 Then
                    D_ &= EscapeString(If(MyParams.Activation.NoProblemTV, "", Strings_WEB.Item(1244)))

                    Select Case .ServiceType
                        Case Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                            If .Tag <> "0" Then
                                TVhtml = "<a href='channelslist.php?id=" & .GUID.ToString.Substring(6) & "&tvid=0'>" & String.Format(Strings_WEB.Item(1248), .Tag) & "</a>"
                            End If
                        Case Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV
                            If .Tag <> "0" Then
                                TVhtml = "<a href='channelslist.php?id=" & .GUID.ToString.Substring(6) & "&tvid=1'>" & String.Format(Strings_WEB.Item(1248), .Tag) & "</a>"
                            End If
                        Case Settings.CustomServiceInfo.ServiceTypeInfo.TV24h
                            If .Tag <> "0" Then
                                TVhtml = "<a href='channelslist.php?id=" & .GUID.ToString.Substring(6) & "&tvid=2'>" & String.Format(Strings_WEB.Item(1248), .Tag) & "</a>"
                            End If

                        Case Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY,
                        Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
                            TVhtml = ""
                    End Select

                End If

                Dim t_ As Integer = CInt(Int(.IsVisible))

                Dim SB2 As New System.Text.StringBuilder
                For p As Integer = .RootService2.Count - 1 To 0 Step -1
                    SB2.Append(.RootService2.Item(p) & ",")
                Next

                Dim test As Single = 0
                If .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth Then
                    Dim DaysNums As Integer = Date.DaysInMonth(Today.Year, Today.Month)
                    test = CSng(Math.Round(.PaySize / DaysNums, 2, MidpointRounding.AwayFromZero))
                Else
                    test = CSng(Math.Round(.PaySize, 2, MidpointRounding.AwayFromZero))
                End If

                Dim tempList As Object() = New Object() {
                EscapeString(D_),
                .GUID,
                test.ToString.Replace(",", "."),
                .PayAfterDay2,
                MyParams.ClientServices.Item(GIND).GetoutAfterPeriod,
                t_,
                .StartCost.ToString.Replace(",", "."),
                Int(MyParams.ClientServices.Item(GIND).IsOnetimeService),
                sb.ToString.TrimEnd("|"c),
                EscapeString(.Comment),
                .RootService,
                If(.ServiceType < 10, 0, .ServiceType - 9),
                SB2.ToString.TrimEnd(","c),
                EscapeString(TVhtml),
                GIND,
                .FeeAfterNpays,
                .StopCost.ToString.Replace(",", "."),
                Int(.CanOnlyDisable)
                }
                sb.Length = 0
                sb = Nothing

                If IsNothing(MyParams.ClientServices.Item(GIND).SQL_services_list_Data) Or Forced Then
                Else
                    For dl As Integer = 0 To tempList.Length - 1
                        If MyParams.ClientServices.Item(GIND).SQL_services_list_Data(dl) <> tempList(dl) Then
                            GoTo 1
                        End If
                    Next
                    Exit Sub
                End If
1:

                UI.Add(GIND)
                SQL_O.Add(tempList)

                SQL_A.Add("INSERT INTO `services` (`service_name`, `guid`, `paysize`, `payafterday`, `period`, `isvisible`, `startcost`, `one_time_service`, `linked_guids`, `comment`, `root_service`, `service_type`, `root_service2`, `tag`, `display_index`, `grace_period`, `stopcost`, `can_deactivate`) VALUES ('" & tempList(0) & "', '" & tempList(1) & "', '" & tempList(2) & "', '" & tempList(3) & "', '" & tempList(4) & "', '" & tempList(5) & "', '" & tempList(6) & "','" & tempList(7) & "','" & tempList(8) & "', '" & tempList(9) & "', '" & tempList(10) & "', '" & tempList(11) & "', '" & tempList(12) & "', '" & tempList(13) & "', '" & tempList(14) & "', '" & tempList(15) & "', " & tempList(16) & ", " & tempList(17) & ") " &
"ON DUPLICATE KEY UPDATE " &
"`service_name` = VALUES(`service_name`), " &
"`guid` = VALUES(`guid`), " &
"`paysize` = VALUES(`paysize`), " &
"`payafterday` = VALUES(`payafterday`), " &
"`period` = VALUES(`period`), " &
"`isvisible` = VALUES(`isvisible`), " &
"`startcost` = VALUES(`startcost`), " &
"`one_time_service` = VALUES(`one_time_service`), " &
"`linked_guids` = VALUES(`linked_guids`), " &
"`comment` = VALUES(`comment`), " &
"`root_service` = VALUES(`root_service`), " &
"`service_type` = VALUES(`service_type`), " &
"`root_service2` = VALUES(`root_service2`), " &
"`tag` = VALUES(`tag`), " &
"`display_index` = VALUES(`display_index`), " &
"`grace_period` = VALUES(`grace_period`), " &
"`stopcost` = VALUES(`stopcost`), " &
"`can_deactivate` = VALUES(`can_deactivate`);")

            End With

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
