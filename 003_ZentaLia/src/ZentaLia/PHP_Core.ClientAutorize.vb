Imports System.Net.Sockets
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Module PHP_Core
    Friend Sub PHP_Client_AutorizeInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Usr As User, SBG As ServiceBG, CIND As Settings.CashierInfo, client As TcpClient, Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        CMD_Level = 3
        Select Case Path(3).ToUpper
            Case "NAME"
                If BasePathLevel - 1 > CMD_Level Then GoTo Incorrect_Path
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Autorize.Client, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim CName As String = Value("value").ToString.ToUpper
                        Dim UsersList As New List(Of User)
                        UsersList.AddRange(UsersArray)
                        For i = UsersList.Count - 1 To 0 Step -1
                            Dim Us = UsersList.Item(i)
                            If Us.Autorize.ShortGUID <> Usr.Autorize.ShortGUID Then
                                If Us.Autorize.ClientUP = CName Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same name already exist!")
                                    GoTo Pass_I
                                End If
                            End If
                        Next
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, CType(Value("value"), String), "")
                        Usr.Autorize.Client = CType(Value("value"), String)
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
Pass_I:
                        UsersList.Clear()
                        UsersList = Nothing
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "AUTHORIZATION"
                If BasePathLevel - 1 > CMD_Level Then GoTo Incorrect_Path
                If IsNothing(Value) Then
                    Dim Aut As Integer = -1
                    Dim LS As New List(Of String) From {"any", "async", "l2tp", "ovpn", "pppoe", "pptp", "sstp"}
                    Dim Indexof As Integer = LS.IndexOf(Usr.Autorize.DialInName)
                    If Indexof = -1 And Usr.Autorize.HotSpot = False Then
                        Aut = 0
                    ElseIf Usr.Autorize.HotSpot = True Then
                        Aut = 1
                    ElseIf Indexof > -1 Then
                        Aut = Indexof + 2
                    End If
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Aut, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim TP As Integer = Value("value")
                            If TP >= 2 And TP <= 8 Then Usr.Autorize.HotSpot = False
                            Select Case TP
                                Case 0
                                    Usr.Autorize.DialInName = ""
                                    Usr.Autorize.DialIn = False
                                    Usr.Autorize.HotSpot = False
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 1
                                    Usr.Autorize.DialInName = ""
                                    Usr.Autorize.DialIn = False
                                    Usr.Autorize.HotSpot = True
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 2
                                    Usr.Autorize.DialInName = "any"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 3
                                    Usr.Autorize.DialInName = "async"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 4
                                    Usr.Autorize.DialInName = "l2tp"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 5
                                    Usr.Autorize.DialInName = "ovpn"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 6
                                    Usr.Autorize.DialInName = "pppoe"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 7
                                    Usr.Autorize.DialInName = "pptp"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case 8
                                    Usr.Autorize.DialInName = "sstp"
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                Case Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Other, String.Join(".", Path.ToArray()).TrimEnd("."), "Bad auth type!")
                            End Select
                            If TP >= 0 And TP <= 8 Then WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                    End If
                End If
            Case "ADDACCOUNT"
                If BasePathLevel - 1 > CMD_Level Then GoTo Incorrect_Path

                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    Dim Params() As Object = {"", "", "", "", ""}
                    Dim Sucses As Boolean = SBG.CheckPHPkeys(PHPterminl, 0, Params, dict)
                    If Sucses Then
                        Params(0) = Params(0).trim
                        Params(1) = Params(1).trim.Replace(":", "")

                        Dim SearchUs As New List(Of User)

                        If CheckIPCorrect(Params(0)) Then
                            SearchUs = FindIndexCore.FindUsersFromIP(Params(0))
                            If SearchUs.Count > 0 Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same IP address already exist!")
                                GoTo Pass_all
                            End If
                        Else
                            If Params(0).ToString.Length > 0 Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Incorrect IP address!")
                                GoTo Pass_all
                            End If
                        End If
                        Dim MAC As Long = 0
                        Long.TryParse(Params(1), Globalization.NumberStyles.HexNumber, Nothing, MAC)
                        If MAC = 0 And Params(1).ToString.Length > 0 Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Incorrect MAC address!")
                            GoTo Pass_all
                        ElseIf Params(1).ToString.Length > 0 Then
                            SearchUs = FindIndexCore.FindUsersFromMAC(MAC)
                            If SearchUs.Count > 0 Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same MAC address already exist!")
                                GoTo Pass_all
                            End If
                        End If
                        If FindIndexCore.FindUSRindex2(Params(2)) IsNot Nothing Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same login already exist!")
                            GoTo Pass_all
                        ElseIf Params(2).ToString.Length < 3 Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Incorrect login!")
                            GoTo Pass_all
                        End If
                        Dim IPNMAC As Settings.IP_MAC_Info = New Settings.IP_MAC_Info(Params(0), Params(1), ConvertIPtoINT(Params(0)), Params(4), GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), Usr)
                        If Not IsNothing(IPNMAC) Then
                            preClientEditedNetIdent_Trigger(Usr)
                            IPNMAC.AdditionalCrendential.Login = Params(2)
                            IPNMAC.AdditionalCrendential.Pass = Params(3)

                            Usr.Autorize.IP_MAC.Add(IPNMAC)
                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                        End If
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                    End If
Pass_all:
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                End If
            Case "ACCOUNTS"
                If Path(4).Length = 0 Then
                    If BasePathLevel - 1 > CMD_Level Then GoTo Incorrect_Path
                    Dim Sb As New Text.StringBuilder
                    Sb.Append("[")
                    For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IPMAC As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                        Sb.Append(IPMAC.GUID & If(i > 0, ",", ""))
                    Next
                    Sb.Append("]")
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Sb.ToString, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                    Sb.Clear()
                    Sb = Nothing
                Else
                    If IsNumeric(Path(4)) Then
                        Dim ACC_GUID As Long = Path(4)
                        For UsIPMAC_i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim IPMAC As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(UsIPMAC_i)
                            If IPMAC.GUID = ACC_GUID Then
                                CMD_Level = 5
                                If BasePathLevel - 1 > CMD_Level Then GoTo Incorrect_Path
                                Select Case Path(5).ToUpper
                                    Case "COMMENT"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.Comment, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                IPMAC.Comment = CType(Value("value"), String)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "CREATIONDATE"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.CreationDate, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, String.Join(".", Path.ToArray()).TrimEnd("."))
                                        End If
                                    Case "CURDAYTRAFFIC"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.CurDayTraffic, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If IsNumeric(Value("value")) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    IPMAC.CurDayTraffic = CType(Value("value"), Double)
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "CURDAYTRAFFICOUT"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.CurDayTrafficOut, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If IsNumeric(Value("value")) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    IPMAC.CurDayTrafficOut = CType(Value("value"), Double)
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "CURMONTHTRAFFIC"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.CurMonthTraffic, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If IsNumeric(Value("value")) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    IPMAC.CurMonthTraffic = CType(Value("value"), Double)
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "CURMONTHTRAFFICOUT"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.CurMonthTrafficOut, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If IsNumeric(Value("value")) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    IPMAC.CurMonthTrafficOut = CType(Value("value"), Double)
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "IP"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.IP, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If CheckIPCorrect(Value("value")) Then
                                                    If Value("value") = IPMAC.IP Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        GoTo cont_ch_ip
                                                    End If
                                                    Dim SearchUs As New List(Of User)
                                                    SearchUs = FindIndexCore.FindUsersFromIP(Value("value"))
                                                    If SearchUs.Count > 0 Then
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same IP address already exist!")
                                                        GoTo cont_ch_ip
                                                    End If
                                                    preClientEditedNetIdent_Trigger(Usr)
                                                    IPMAC.IP = Value("value")
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    If Value("value").ToString.Length > 0 Then
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Incorrect IP address!")
                                                        GoTo cont_ch_ip
                                                    End If
                                                    IPMAC.IP = ""
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
cont_ch_ip:
                                    Case "MAC"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.MAC, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                Dim MAC As Long = 0
                                                Value("value") = Value("value").trim.Replace(":", "")
                                                Long.TryParse(Value("value"), Globalization.NumberStyles.HexNumber, Nothing, MAC)
                                                If MAC = 0 And Value("value").ToString.Length > 0 Then
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Incorrect MAC address!")
                                                    GoTo cont_ch_MAC
                                                End If
                                                If Value("value").ToString.Length > 0 Then
                                                    If MAC = IPMAC.MAC_INT Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        GoTo cont_ch_MAC
                                                    End If
                                                    Dim SearchUs As New List(Of User)
                                                    SearchUs = FindIndexCore.FindUsersFromMAC(MAC)
                                                    If SearchUs.Count > 0 Then
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same MAC address already exist!")
                                                        GoTo cont_ch_MAC
                                                    End If
                                                    preClientEditedNetIdent_Trigger(Usr)
                                                    IPMAC.MAC = Value("value")
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    preClientEditedNetIdent_Trigger(Usr)
                                                    IPMAC.MAC = ""
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
cont_ch_MAC:
                                    Case "LOGIN"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(UsIPMAC_i > 0, IPMAC.AdditionalCrendential.Login, Usr.Autorize.Login), String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If FindIndexCore.FindUSRindex2(Value("value")) IsNot Nothing Then
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Client with same login already exist!")
                                                    GoTo cont_ch_Login
                                                ElseIf Value("value").ToString.Length < 3 Then
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, String.Join(".", Path.ToArray()).TrimEnd("."), "Incorrect login!")
                                                    GoTo cont_ch_Login
                                                End If
                                                preClientEditedNetIdent_Trigger(Usr)
                                                If UsIPMAC_i > 0 Then
                                                    IPMAC.AdditionalCrendential.Login = Value("value")
                                                Else
                                                    Usr.Autorize.Login = Value("value")
                                                End If
                                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
cont_ch_Login:
                                    Case "PASSWORD"
                                        If BasePathLevel - 1 > CMD_Level Then GoTo Incorrect_Path
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(UsIPMAC_i > 0, IPMAC.AdditionalCrendential.Pass, Usr.Autorize.Pass), String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                preClientEditedNetIdent_Trigger(Usr)
                                                If UsIPMAC_i > 0 Then
                                                    IPMAC.AdditionalCrendential.Pass = Value("value")
                                                Else
                                                    Usr.Autorize.Pass = Value("value")
                                                End If
                                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.NetIdent))
                                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(Usr, Settings.TriggerAction.Edited, False, True, False, False))
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "LASTACTIVETIME"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.LastActiveTime, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, String.Join(".", Path.ToArray()).TrimEnd("."))
                                        End If
                                    Case "PPP_IP"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.PPP_IP, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, String.Join(".", Path.ToArray()).TrimEnd("."))
                                        End If
                                    Case "TRAFFIC"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.Traffic, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If IsNumeric(Value("value")) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    IPMAC.Traffic = CType(Value("value"), Double)
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "TRAFFICOUT"
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPMAC.TrafficOut, String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                If IsNumeric(Value("value")) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    IPMAC.TrafficOut = CType(Value("value"), Double)
                                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                                                End If
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "RENEWIP"
                                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                            RenewClientIP(Usr, , UsIPMAC_i)
                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                        End If
                                    Case "RENMOVE"
                                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", String.Join(".", Path.ToArray()).TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                            Usr.Autorize.IP_MAC.Remove(IPMAC)
                                            IPMAC.Dispose()
                                            If Usr.Autorize.IP_MAC.Count = 0 Then
                                                Dim Pars As New Settings.IP_MAC_Info("", "", Nothing, "", GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), Usr)
                                                If Not IsNothing(Pars) Then Usr.Autorize.IP_MAC.Add(Pars)
                                            End If
                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, String.Join(".", Path.ToArray()).TrimEnd("."), CIND.CashierLogin)
                                        End If
                                    Case "CHECKPING"
                                        Dim IsError As Boolean = False
                                        Dim message As String = GetPing(Usr, UsIPMAC_i, IsError)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(message, String.Join(".", Path.ToArray()).TrimEnd("."), If(IsError = False, ServiceBG.PHP_State.GoodAction, ServiceBG.PHP_State.Other_Critical)))
                                    Case Else
                                        GoTo Incorrect_Path
                                End Select
                                GoTo Pass_Acc
                            End If
                        Next
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, String.Join(".", Path.ToArray()).TrimEnd("."), "Account not found!")
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, String.Join(".", Path.ToArray()).TrimEnd("."))
                    End If
Pass_Acc:
                End If
            Case Else
                GoTo Incorrect_Path
        End Select
        Exit Sub
Incorrect_Path:
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, String.Join(".", Path.ToArray()).TrimEnd("."), "Unknown path!")
    End Sub
End Module
End Namespace
