Imports MySql.Data.MySqlClient

Namespace ZentaLia

    Partial Friend Class NewWeb

        Public Sub MakeCashierString(ByVal GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional ByVal Forced As Boolean = False)
            Try
                Dim mp As Settings.CashierInfo = MyParams.CashiersList(GIND)

                If mp.MasterGUID > 9999 Then
                    If mp.CashierLogin.Length = 0 Then
                        mp.CashierLogin = GetRandomString(6, MyParams.CharsToLogin)
                        mp.CashierPassword = GetRandomString(8, MyParams.CharsToLogin)
                    End If
                End If

                Dim cparamvals As Object() = {mp.GUID, EscapeString(mp.CashierLogin),
                                              EscapeString(mp.CashierPassword.SHA1()), Int(mp.Enabled),
                                              mp.CashierPermissions,
                                              Join(mp.CashierGroups.ToArray, "||"),
                                              EscapeString(mp.CashierTel), EscapeString(mp.CashierEmail),
                                              EscapeString(mp.CashierFIO),
                                              EscapeString(mp.Comment),
                                              Int(mp.UseAPI_Engine), Int(mp.UseMikroREMOTE),
                                              DateToUNIXtime(mp.Created),
                                              EscapeString(mp.InitialColumnsParams),
                                              EscapeString(mp.PersonalParams),
                                              EscapeString(mp.AvailableFrom), mp.MasterGUID, mp.NetMasterGUID}

                If IsNothing(MyParams.CashiersList(GIND).SQL_cashiers_list_Data) Or Forced Then
                Else
                    'compare
                    For i As Integer = 0 To cparamvals.Length - 1
                        If MyParams.CashiersList(GIND).SQL_cashiers_list_Data(i) <> cparamvals(i) Then Exit For
                        If i = cparamvals.Length - 1 Then Exit Sub
                    Next
                End If

                UI.Add(GIND)
                SQL_O.Add(cparamvals)
                SQL_A.Add("INSERT INTO `cashiers` (`guid`, `login`, `password`, `enabled`, `permission`, `linked_objects`, `tel`, `email`, `name`, `comment`, `use_talraren`, `use_mikroremote`, `created`, `columns`, `personal_params`, `availablefrom`,`parent_master`,`parent_net_master`) VALUES ('" &
                                        cparamvals(0) & "', '" &
                                        cparamvals(1) & "', '" &
                                        cparamvals(2) & "', '" &
                                        cparamvals(3) & "', '" &
                                        cparamvals(4) & "', '" &
                                        cparamvals(5) & "', '" &
                                        cparamvals(6) & "','" &
                                        cparamvals(7) & "','" &
                                        cparamvals(8) & "', '" &
                                        cparamvals(9) & "', '" &
                                        cparamvals(10) & "', '" &
                                        cparamvals(11) & "', '" &
                                        cparamvals(12) & "', '" &
                                        cparamvals(13) & "', '" &
                                        cparamvals(14) & "', '" &
                                        cparamvals(15) & "', " &
                                        cparamvals(16) & ", " &
                                        cparamvals(17) & ") " &
                                        "ON DUPLICATE KEY UPDATE " &
                                        "`guid` = VALUES(`guid`), " &
                                        "`login` = VALUES(`login`), " &
                                        "`password` = VALUES(`password`), " &
                                        "`enabled` = VALUES(`enabled`), " &
                                        "`permission` = VALUES(`permission`), " &
                                        "`linked_objects` = VALUES(`linked_objects`), " &
                                        "`tel` = VALUES(`tel`), " &
                                        "`email` = VALUES(`email`), " &
                                        "`name` = VALUES(`name`), " &
                                        "`comment` = VALUES(`comment`), " &
                                        "`use_talraren` = VALUES(`use_talraren`), " &
                                        "`use_mikroremote` = VALUES(`use_mikroremote`), " &
                                        "`created` = VALUES(`created`), " &
                                        "`columns` = VALUES(`columns`), " &
                                        "`personal_params` = VALUES(`personal_params`), " &
                                        "`availablefrom` = VALUES(`availablefrom`), " &
                                        "`parent_master` = VALUES(`parent_master`), " &
                                        "`parent_net_master` = VALUES(`parent_net_master`);")
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub


        Public Sub ExportServices2(ByVal SQLobj As SQL)   'по новой!

            Try
                LastDBactivity = Now
                If Not (SQLobj.isConnected) Then Exit Sub
                SQLobj.SQL_Status = ""
                Dim SQL_A As New List(Of String)

                Dim SQL_O As New List(Of Object)
                Dim UI As New List(Of Integer)

                For i As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                    MakeServiceString(i, SQL_O, UI, SQL_A, False)
                Next

                If SQL_A.Count > 0 Then
                    Dim SQL_Q As New System.Text.StringBuilder
                    Dim U As Integer = 0
                    Dim K As Integer = MyParams.MAX_QUERY_SIZE \ 3
                    Dim last_added As Integer
                    For i = 0 To SQL_A.Count - 1
                        last_added = 0
                        For m As Integer = 0 To K
                            last_added = i + m
                            If last_added >= SQL_A.Count Then
                                i = last_added
                                Exit For
                            End If
                            SQL_Q.Append(SQL_A(last_added) + NewLineConst)
                            If SQL_Q.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                        Next

                        SQLobj.ExecuteSQL(SQL_Q.ToString, False)
                        SQL_Q.Length = 0 : i = last_added

                        If SQLobj.SQL_Status = "ОК" Then
                            For j As Integer = U To Math.Min(i, SQL_A.Count - 1)
                                MyParams.ClientServices(UI(j)).SQL_services_list_Data = SQL_O(j)
                            Next
                        End If
                        U = i + 1
                    Next

                    SQL_A.Clear() : SQL_A = Nothing
                    SQL_O.Clear() : SQL_O = Nothing
                    UI.Clear() : UI = Nothing
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        End Sub

        Public Sub MakeServiceString(ByVal GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional ByVal Forced As Boolean = False)
            Try
                With MyParams.ClientServices(GIND)

                    Dim linked_guids As New System.Text.StringBuilder

                    For i As Integer = 0 To .LinkedGUIDs.Count - 1
                        linked_guids.Append(.LinkedGUIDs(i) & "||")
                    Next

                    Dim t_name As String = .Name
                    Dim t_service_url As String = ""
                    If .ServiceType >= 10 Then
                        t_name += EscapeString(If(MyParams.Activation.NoProblemTV, "", Strings_WEB(1244)))
                        Select Case .ServiceType
                            Case Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                                If .Tag <> "0" Then
                                    t_service_url = "<a href='channelslist.php?id=" + .GUID.ToString.Substring(6) + "&tvid=0'>" + String.Format(Strings_WEB(1248), .Tag) + "</a>"
                                End If
                            Case Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV
                                If .Tag <> "0" Then
                                    t_service_url = "<a href='channelslist.php?id=" + .GUID.ToString.Substring(6) + "&tvid=1'>" + String.Format(Strings_WEB(1248), .Tag) + "</a>"
                                End If

                            Case Settings.CustomServiceInfo.ServiceTypeInfo.TV24h
                                If .Tag <> "0" Then
                                    t_service_url = "<a href='channelslist.php?id=" + .GUID.ToString.Substring(6) + "&tvid=2'>" + String.Format(Strings_WEB(1248), .Tag) + "</a>"
                                End If
                            Case Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY,
                                 Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
                                t_service_url = ""
                        End Select
                    End If


                    Dim s_isvisible As Integer = Int(.IsVisible)


                    Dim root_service_2 As New Text.StringBuilder
                    For i = .RootService2.Count - 1 To 0 Step -1
                        root_service_2.Append(.RootService2(i) & ",")
                    Next

                    Dim pays As Single = 0
                    If .PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth Then
                        Dim days_in_month As Integer = DateTime.DaysInMonth(Today.Year, Today.Month)
                        pays = Math.Round(.PaySize / days_in_month, 2, MidpointRounding.AwayFromZero)
                    Else
                        pays = Math.Round(.PaySize, 2, MidpointRounding.AwayFromZero)
                    End If

                    Dim cparamvals As Object() = {EscapeString(t_name), .GUID, pays.ToString().Replace(",", "."), .PayAfterDay2,
                     MyParams.ClientServices(GIND).GetoutAfterPeriod, s_isvisible,
                     .StartCost.ToString().Replace(",", "."),
                     Int(MyParams.ClientServices(GIND).IsOnetimeService), linked_guids.ToString().TrimEnd("|"c),
                     EscapeString(.Comment), .RootService,
                     If(.ServiceType < 10, 0, .ServiceType - 9),
                     root_service_2.ToString().TrimEnd(","c), EscapeString(t_service_url), GIND, .FeeAfterNpays, .StopCost.ToString().Replace(",", "."), Int(.CanOnlyDisable)}

                    linked_guids.Length = 0
                    linked_guids = Nothing

                    If IsNothing(.SQL_services_list_Data) Or Forced Then
                    Else
                        'compare
                        For i As Integer = 0 To cparamvals.Length - 1
                            If .SQL_services_list_Data(i) <> cparamvals(i) Then Exit For
                            If i = cparamvals.Length - 1 Then Exit Sub
                        Next
                    End If

                    UI.Add(GIND)
                    SQL_O.Add(cparamvals)

                    SQL_A.Add("INSERT INTO `services` (`service_name`, `guid`, `paysize`, `payafterday`, `period`, `isvisible`, `startcost`, `one_time_service`, `linked_guids`, `comment`, `root_service`, `service_type`, `root_service2`, `tag`, `display_index`, `grace_period`, `stopcost`, `can_deactivate`) VALUES ('" &
                                            cparamvals(0) & "', '" &
                                            cparamvals(1) & "', '" &
                                            cparamvals(2) & "', '" &
                                            cparamvals(3) & "', '" &
                                            cparamvals(4) & "', '" &
                                            cparamvals(5) & "', '" &
                                            cparamvals(6) & "','" &
                                            cparamvals(7) & "','" &
                                            cparamvals(8) & "', '" &
                                            cparamvals(9) & "', '" &
                                            cparamvals(10) & "', '" &
                                            cparamvals(11) & "', '" &
                                            cparamvals(12) & "', '" &
                                            cparamvals(13) & "', '" &
                                            cparamvals(14) & "', '" &
                                            cparamvals(15) & "', " &
                                            cparamvals(16) & ", " &
                                            cparamvals(17) & ") " &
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




        Private Function NeedUpdWorkparams(ByVal PIND As Integer) As Boolean
            Try
                Dim newhash As Integer = WorkparamsArray(PIND, 1).GetHashCode
                Dim result As Boolean = newhash <> WorkparamsArray(PIND, 2)
                WorkparamsArray(PIND, 2) = newhash
                Return result
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return True
        End Function

        Public Sub ExportWorkparams2(ByVal SQLobj As SQL)   'по новой!

            Try
                LastDBactivity = Now
                If Not (SQLobj.isConnected) Then Exit Sub
                SQLobj.SQL_Status = ""
                Dim SQL_A As New List(Of String)

                Dim SQL_O As New List(Of Object)

                Dim st_sel As DateTime = Now
                For i As Integer = 0 To WorkparamsArray.GetLength(0) - 1
                    MakeWorkparamsString(i, SQL_O, SQL_A)
                Next
                Dim total_e As Single = CSng((Now - st_sel).TotalSeconds)

                If SQL_A.Count > 0 Then
                    ReDim Preserve MyParams.SQL_workparams_Data(SQL_O.Count - 1)
                    Dim SQL_Q As New System.Text.StringBuilder
                    Dim U As Integer = 0
                    Dim K As Integer = MyParams.MAX_QUERY_SIZE \ 3
                    Dim last_added As Integer
                    For i = 0 To SQL_A.Count - 1
                        last_added = 0
                        For m As Integer = 0 To K
                            last_added = i + m
                            If last_added >= SQL_A.Count Then
                                i = last_added
                                Exit For
                            End If
                            SQL_Q.Append(SQL_A(last_added) + NewLineConst)
                            If SQL_Q.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                        Next

                        SQLobj.ExecuteSQL(SQL_Q.ToString, False)
                        SQL_Q.Length = 0 : i = last_added

                        If SQLobj.SQL_Status = "ОК" Then
                            For j As Integer = U To Math.Min(i, SQL_A.Count - 1)
                                MyParams.SQL_workparams_Data(j) = SQL_O(j)
                            Next
                        End If
                        U = i + 1
                    Next
                    SQL_A.Clear() : SQL_A = Nothing : SQL_O.Clear() : SQL_O = Nothing
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        End Sub


    End Class
End Namespace
