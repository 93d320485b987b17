Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports OpenPop.Mime
Imports OpenPop.Mime.Header
Imports OpenPop.Pop3
Imports System.Net.Mail.MailMessage
Imports System.Net.Mime
Imports MikroBILL
Imports MikroBILL.Settings
Imports System.Media
Imports Newtonsoft.Json
Imports MikroBILL.Modules.DataBase_module.OtherLogs
Imports System.Drawing
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.Json.Serialization
Imports MikroBILL.Modules.Connection_module

Namespace ZentaLia
Partial Module PHP_Core
#Region "Client"
    Friend Sub PHP_Client_AutorizeInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Usr As User, SBG As ServiceBG, CIND As CashierInfo, client As TcpClient, Value As Dictionary(Of String, Object), PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        CMD_Level = 3
        Select Case Path(3).ToUpper()
            Case "NAME"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Autorize.Client, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim N As String = Value("value").ToString.ToUpper
                            Dim tmpusr As New List(Of User)(UsersArray)
                            Dim exists As Boolean = False
                            For x As Integer = tmpusr.Count - 1 To 0 Step -1
                                Dim otherUsr As User = tmpusr(x)
                                If otherUsr.Autorize.ShortGUID <> Usr.Autorize.ShortGUID Then
                                    If otherUsr.Autorize.ClientUP = N Then
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same name already exist!")
                                        exists = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not exists Then
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, Value("value"), "")
                                Usr.Autorize.Client = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                            End If
                            tmpusr.Clear()
                            tmpusr = Nothing
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                Else
                    Exit Select
                End If
            Case "AUTHORIZATION"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        Dim authvalue As Integer = -1
                        Dim listD As New List(Of String) From {"any", "async", "l2tp", "ovpn", "pppoe", "pptp", "sstp"}
                        Dim TypeIndex As Integer = listD.IndexOf(Usr.Autorize.DialInName)
                        If TypeIndex = -1 And Not Usr.Autorize.HotSpot Then
                            authvalue = 0
                        Else
                            If Usr.Autorize.HotSpot Then
                                authvalue = 1
                            Else
                                If TypeIndex > -1 Then
                                    authvalue = TypeIndex + 2
                                End If
                            End If
                        End If
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(authvalue, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                Select Case CInt(Value("value"))
                                    Case 0
                                        Usr.Autorize.DialInName = ""
                                        Usr.Autorize.DialIn = False
                                        Usr.Autorize.HotSpot = False
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 1
                                        Usr.Autorize.DialInName = ""
                                        Usr.Autorize.DialIn = False
                                        Usr.Autorize.HotSpot = True
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 2
                                        Usr.Autorize.DialInName = "any"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 3
                                        Usr.Autorize.DialInName = "async"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 4
                                        Usr.Autorize.DialInName = "l2tp"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 5
                                        Usr.Autorize.DialInName = "ovpn"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 6
                                        Usr.Autorize.DialInName = "pppoe"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 7
                                        Usr.Autorize.DialInName = "pptp"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case 8
                                        Usr.Autorize.DialInName = "sstp"
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Case Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Other, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Bad auth type!")
                                End Select
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                        End If
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                    End If
                    Exit Sub
                Else
                    Exit Select
                End If
            Case "ADDACCOUNT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim P() As Object = {"", "", "", "", ""}
                        If SBG.CheckPHPkeys(PHPterminl, 0, P, dict) Then
                            P(0) = P(0).trim() 'ip
                            P(1) = P(1).trim().Replace(":", "") 'mac
                            Dim tmpusr As New List(Of User)
                            If CheckIPCorrect(P(0)) Then
                                tmpusr = FindIndexCore.FindUsersFromIP(P(0))
                                If tmpusr.Count > 0 Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same IP address already exist!")
                                    Exit Sub
                                End If
                            Else
                                If P(0).ToString.Length > 0 Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Incorrect IP address!")
                                    Exit Sub
                                End If
                            End If
                            Dim CheckMac As Long = 0
                            Long.TryParse(P(1), NumberStyles.HexNumber, Nothing, CheckMac)
                            If CheckMac = 0 And P(1).ToString.Length > 0 Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Incorrect MAC address!")
                                Exit Sub
                            End If
                            If P(1).ToString.Length > 0 Then
                                tmpusr = FindIndexCore.FindUsersFromMAC(CheckMac, 0, Nothing, False, -1, False)
                                If tmpusr.Count > 0 Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same MAC address already exist!")
                                    Exit Sub
                                End If
                            End If
                            If Not IsNothing(FindIndexCore.FindUSRindex2(P(2), Nothing, False, -1, False)) Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same login already exist!")
                                Exit Sub
                            Else
                                If P(2).ToString.Length < 3 Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Incorrect login!")
                                    Exit Sub
                                End If
                            End If
                            Dim netident As New IP_MAC_Info(P(0), P(1), ConvertIPtoINT(P(0)), P(4), GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), Usr)
                            If Not IsNothing(netident) Then
                                preClientEditedNetIdent_Trigger(Usr)
                                netident.AdditionalCrendential.Login = P(2)
                                netident.AdditionalCrendential.Pass = P(3)
                                Dim ad As Boolean = CleanCrendentialAndAdd(netident)
                                If ad Then
                                    Usr.Autorize.IP_MAC.Add(netident)
                                    MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                    MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.GUID, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                End If
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                    End If
                    Exit Sub
                Else
                    Exit Select
                End If
            Case "ACCOUNTS"
                If Path(4).Length = 0 Then
                    If BasePathLevel - 1 <= CMD_Level Then
                        Dim Str As New StringBuilder
                        Str.Append("[")
                        For q As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim netident As IP_MAC_Info = Usr.Autorize.IP_MAC(q)
                            Str.Append(CStr(netident.GUID) & If(q > 0, ",", ""))
                        Next
                        Str.Append("]")
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Str.ToString, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Str.Clear()
                        Str = Nothing
                        Exit Sub
                    Else
                        Exit Select
                    End If
                Else
                    If IsNumeric(Path(4)) Then
                        Dim IDaddon As Long = Path(4)
                        For q As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim netident As IP_MAC_Info = Usr.Autorize.IP_MAC(q)
                            If netident.GUID = IDaddon Then
                                CMD_Level = 5
                                If BasePathLevel - 1 <= CMD_Level Then
                                    Select Case Path(5).ToUpper
                                        Case "COMMENT"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.Comment, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    netident.Comment = Value("value")
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "ISWHITEIP"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.IsWhiteIP, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If JsonConversionExtensions.IsBoolean(Value("value")) Then
                                                        netident.IsWhiteIP = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "CALLERID"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.CallerID, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    netident.CallerID = Value("value")
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "CREATIONDATE"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.CreationDate, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                            End If
                                        Case "CURDAYTRAFFIC"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.CurDayTraffic, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If IsNumeric(Value("value")) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        netident.CurDayTraffic = Value("value")
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "CURDAYTRAFFICOUT"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.CurDayTrafficOut, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If IsNumeric(Value("value")) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        netident.CurDayTrafficOut = Value("value")
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "CURMONTHTRAFFIC"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.CurMonthTraffic, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If IsNumeric(Value("value")) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        netident.CurMonthTraffic = Value("value")
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "CURMONTHTRAFFICOUT"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.CurMonthTrafficOut, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If IsNumeric(Value("value")) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        netident.CurMonthTrafficOut = Value("value")
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "IP"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.IP, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If CheckIPCorrect(Value("value")) Then
                                                        If Value("value") = netident.IP Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            Dim tmpusr As New List(Of User)
                                                            tmpusr = FindIndexCore.FindUsersFromIP(Value("value"))
                                                            If tmpusr.Count > 0 Then
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same IP address already exist!")
                                                            Else
                                                                preClientEditedNetIdent_Trigger(Usr)
                                                                netident.IP = Value("value")
                                                                MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                                                MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                            End If
                                                        End If
                                                    Else
                                                        If Value("value").ToString.Length > 0 Then
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Incorrect IP address!")
                                                        Else
                                                            netident.IP = ""
                                                            MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                                            MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        End If
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "MAC"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.MAC, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    Dim CheckMac As Long = 0
                                                    Value("value") = Value("value").trim().Replace(":", "")
                                                    Long.TryParse(Value("value"), NumberStyles.HexNumber, Nothing, CheckMac)
                                                    If CheckMac = 0 And Value("value").ToString.Length > 0 Then
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Incorrect MAC address!")
                                                    Else
                                                        If Value("value").ToString.Length > 0 Then
                                                            Dim tmpusr As New List(Of User)
                                                            tmpusr = FindIndexCore.FindUsersFromMAC(CheckMac, 0, Nothing, False, -1, False)
                                                            If tmpusr.Count > 0 Then
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same MAC address already exist!")
                                                            Else
                                                                preClientEditedNetIdent_Trigger(Usr)
                                                                netident.MAC = Value("value")
                                                                MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                                                MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                            End If
                                                        Else
                                                            preClientEditedNetIdent_Trigger(Usr)
                                                            netident.MAC = ""
                                                            MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                                            MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        End If
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "LOGIN" 'logpass
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(q > 0, netident.AdditionalCrendential.Login, Usr.Autorize.Login), JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If Not IsNothing(FindIndexCore.FindUSRindex2(Value("value"), Nothing, False, -1, False)) Then
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Client with same login already exist!")
                                                    Else
                                                        If Value("value").ToString.Length < 3 Then
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Credentials, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Incorrect login!")
                                                        Else
                                                            preClientEditedNetIdent_Trigger(Usr)
                                                            If q > 0 Then
                                                                netident.AdditionalCrendential.Login = Value("value")
                                                            Else
                                                                Usr.Autorize.Login = Value("value")
                                                            End If
                                                            MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                                            MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        End If
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "PASSWORD"
                                            If BasePathLevel - 1 <= CMD_Level Then
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(q > 0, netident.AdditionalCrendential.Pass, Usr.Autorize.Pass), JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                        preClientEditedNetIdent_Trigger(Usr)
                                                        If q > 0 Then
                                                            netident.AdditionalCrendential.Pass = Value("value")
                                                        Else
                                                            Usr.Autorize.Pass = Value("value")
                                                        End If
                                                        MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.NetIdent))
                                                        MyParams.TriggerActions.Add(New TriggerActionInfo(Usr, TriggerAction.Edited, False, True, False, False))
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                    End If
                                                End If
                                            Else
                                                GoTo UnknownPath
                                            End If
                                        Case "LASTACTIVETIME"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.LastActiveTime, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                            End If
                                        Case "PPP_IP"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.PPP_IP, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                            End If
                                        Case "TRAFFIC"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.Traffic, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If IsNumeric(Value("value")) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        netident.Traffic = Value("value")
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "TRAFFICOUT"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(netident.TrafficOut, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                    If IsNumeric(Value("value")) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        netident.TrafficOut = Value("value")
                                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                                End If
                                            End If
                                        Case "RENEWIP"
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                RenewClientIP(Usr, 0, q)
                                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                            End If
                                        Case "RENMOVE"
                                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                Usr.Autorize.IP_MAC.Remove(netident)
                                                netident.Dispose(0, False, False, True)
                                                If Usr.Autorize.IP_MAC.Count = 0 Then
                                                    Dim net_create As New IP_MAC_Info("", "", 0, "", GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), Usr)
                                                    If Not IsNothing(net_create) Then
                                                        Usr.Autorize.IP_MAC.Add(net_create)
                                                    End If
                                                End If
                                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), CIND.CashierLogin)
                                            End If
                                        Case "CHECKPING"
                                            Dim valid As Boolean
                                            Dim ans As String = GetPing(Usr, q, valid, 1024)
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ans, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), If(valid, ServiceBG.PHP_State.GoodAction, ServiceBG.PHP_State.UsrPingError)), False)
                                        Case Else
                                            GoTo UnknownPath
                                    End Select
                                    Exit Sub
                                Else
                                    Exit Select
                                End If
                            End If
                        Next
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Account not found!")
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "")
                    End If
                    Exit Sub
                End If
            Case Else
                Exit Select
        End Select
UnknownPath:
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, JsonConversionExtensions.MyJoin(Path.ToArray, ".").TrimEnd("."c), "Unknown path!")
    End Sub
#End Region


End Module
End Namespace
