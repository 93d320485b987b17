' Handles terminal "waiter" commands that look up or provision a subscriber's external TV-service
' accounts and answer over the Waiter_BG channel. Each handler gets a split command array: index 0
' is the command name, index 1 a request tag echoed in every reply, index 2 the subscriber's short
' GUID and index 3 the external account ID. Each handler requires a parent cashier with the
' EditClient permission and a matching User. It stores the external ID in User.Billing before any
' outside call. Replies are "WAITER" or "WAITER_BAD" fields joined by ChrW(1), and failures are
' logged and, in several handlers, also reported through SendToActionHub.
Imports System.ServiceModel
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Microsoft.VisualBasic.FileIO
Imports Renci.SshNet
Imports System.Web
Imports System.Security.AccessControl
Imports System.Xml.Serialization
Imports OpenPop.Mime
Imports OpenPop.Pop3
Imports System.Net.Mail

Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Waiter Commands"

    ''' <summary>
    ''' Serves both GET_TRINITY_DEVICES and GET_SWEET_DEVICES: the command name picks the service
    ''' type, which selects the partner ID, salt and billing field used. The reply payload is the
    ''' mac and uuid of each listed device. When the cashier is missing, lacks EditClient, or no
    ''' User matches, nothing is sent back at all.
    ''' </summary>
    Friend Sub Waiter_GET_TRINITY_DEVICES(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim URL As String = ""
        Dim json As String = ""
        Dim ParentCashierLogin As String = ""
        ' Starts as -1, so a command name other than the two below matches neither branch.
        Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
        If MyCommand(0) = "GET_TRINITY_DEVICES" Then
            ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY
        ElseIf MyCommand(0) = "GET_SWEET_DEVICES" Then
            ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
        End If
        ' Any service type other than TrinitY, including the -1 default, is labelled "Sweet" in
        ' action-hub reports.
        Dim ActionName As String = If(ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY, "trinity", "Sweet")
        Try
            Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    ' CLng throws on a non-numeric GUID field, which lands in the outer Catch and
                    ' produces a WAITER_BAD reply.
                    Dim User As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                    If Not IsNothing(User) Then
                        ' Captured early so the Catch block's action-hub report can name the
                        ' subscriber's login even if a later step fails.
                        ParentCashierLogin = User.Autorize.Login


                        If IsNumeric(MyCommand(3)) Then
                            ' requestid is a Long, so the hash and the query string both use its
                            ' ToString form and stay consistent; a drawn value such as "0012345"
                            ' would appear as 12345 in both.
                            Dim requestid As Long = GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                            Dim localid As Integer = User.Autorize.ShortGUID2

                            Dim hash As String = ""

                            If ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                                ' The external ID is written to the billing record before the
                                ' request, so it is kept even if the call or parsing fails.
                                User.Billing.TrinitY_UserID = MyCommand(3)
                                ' The signature is the lowercase MD5 of requestid, partner ID,
                                ' localid and salt concatenated with no separators, in that order;
                                ' localid is ShortGUID2, not the external ID from MyCommand(3).
                                hash = GenerateMD5_UTF8(requestid.ToString & MyParams.TrinitY_PartnerID & localid & MyParams.TrinitY_Salt).ToLower
                                URL = "https://partners.trinity-tv.net/partners/user/devicelist?requestid=" & requestid.ToString & "&partnerid=" & MyParams.TrinitY_PartnerID & "&localid=" & localid & "&hash=" & hash
                            ElseIf ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                                User.Billing.Sweet_UserID = MyCommand(3)
                                hash = GenerateMD5_UTF8(requestid.ToString & MyParams.Sweet_PartnerID & localid & MyParams.Sweet_Salt).ToLower
                                ' Same endpoint as the TrinitY branch; only the partner ID and
                                ' salt differ.
                                URL = "https://partners.trinity-tv.net/partners/user/devicelist?requestid=" & requestid.ToString & "&partnerid=" & MyParams.Sweet_PartnerID & "&localid=" & localid & "&hash=" & hash
                            End If

                            Dim Request = New MyWebClient
                            Try
                                ' Sets the process-wide protocol list, which affects every later
                                ' ServicePointManager connection; a failure here is ignored so the
                                ' download is still attempted.
                                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls
                            Catch ex As Exception
                            End Try
                            Try
                                ' 10000 is passed as the timeout argument; the Finally disposes
                                ' the client whether or not the download throws, and any exception
                                ' still reaches the outer Catch.
                                json = Request.DownloadMyString(URL, 10000)
                            Finally
                                Request.Dispose()
                                Request = Nothing
                            End Try

                            '{
                            'devices =
                            '[        
                            '    {
                            '        mac: "<mac>", 
                            '        uuid: "<uuid>", 
                            '        model: "<model>", 
                            '        serial: "<serial>"
                            '    }
                            ']
                            '}
                            Dim ResponceDict = JsonConvert.DeserializeObject(Of System.Collections.Generic.Dictionary(Of Object, Object))(json)
                            Dim sb As New System.Text.StringBuilder


                            ' Nested values come back from Newtonsoft as JToken objects, so
                            ' devices is iterated late-bound and each entry is indexed by key. A
                            ' response without a devices key yields a WAITER reply with an empty
                            ' payload; an empty response leaves ResponceDict as Nothing, so
                            ' ContainsKey throws into the Catch.
                            If ResponceDict.ContainsKey("devices") Then
                                For Each it In ResponceDict("devices")
                                    AddArgsToString(sb, it("mac"), it("uuid"))
                                Next
                            End If


                            ' Success reply: the tag from MyCommand(1), then the device fields
                            ' gathered by AddArgsToString.
                            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb.ToString, True)

                        Else
                            ' A non-numeric external ID is rejected before any billing change or
                            ' network call.
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                            SendToActionHub(ActionName, MyCommand(0), "Bad " & ActionName & " ID" & NewLineConst & "Usr: " & ParentCashierLogin)
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            ' Any exception, including a failed download or a malformed response, yields
            ' WAITER_BAD.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
            ErrorToLog(ex, "", True, False, False)

            ' The report carries whatever URL and raw response had been captured, so empty fields
            ' show the failure came before the request or the reply.
            SendToActionHub(ActionName, MyCommand(0), "URL: " & URL & NewLineConst & "Ret: " & json & NewLineConst & "Usr: " & ParentCashierLogin)
        End Try
    End Sub

    ''' <summary>
    ''' Stores ProstoTV_UserID and starts an AddProstoPlaylistBG worker for the subscriber. A
    ''' ProstoTV token is obtained first from the stored login and password; if that fails, nothing
    ''' is stored and WAITER_BAD is sent. A non-numeric external ID gets no reply.
    ''' </summary>
    Friend Sub Waiter_ADD_PROSTO_PLAYLIST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim User As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                    If Not IsNothing(User) Then

                        If IsNumeric(MyCommand(3)) Then
                            If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "") = True Then

                                User.Billing.ProstoTV_UserID = MyCommand(3)

                                Dim AddProstoPlaylistBG As New AddProstoPlaylistBG(User)
                                AddProstoPlaylistBG.Go()

                                ' WAITER is sent as soon as Go() returns; the handler reads no
                                ' result from the worker.
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1), True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                            End If
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            ' This error reply passes False as Send's last argument, unlike the other replies in
            ' this handler.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same checks, ordering and replies as Waiter_ADD_PROSTO_PLAYLIST, but starts
    ''' AddProstoCredentialsBG instead.
    ''' </summary>
    Friend Sub Waiter_ADD_PROSTO_DEVICES(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim User As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                    If Not IsNothing(User) Then

                        If IsNumeric(MyCommand(3)) Then
                            If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "") = True Then

                                User.Billing.ProstoTV_UserID = MyCommand(3)

                                Dim AddProstoCredentialsBG As New AddProstoCredentialsBG(User)
                                AddProstoCredentialsBG.Go()

                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1), True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                            End If
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the subscriber's playlists from the external API, sends each id and url to the
    ''' terminal, and mirrors them into User.Billing.ProstoPlaylist. Failures after the permission
    ''' check go to the action hub as well, except a non-numeric external ID, which only gets
    ''' WAITER_BAD.
    ''' </summary>
    Friend Sub Waiter_GET_PROSTO_PLAYLISTS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim URL As String = ""
        Dim json As String = ""
        Dim ParentCashierLogin As String = ""
        Try
            Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim User As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                    If Not IsNothing(User) Then

                        ParentCashierLogin = User.Autorize.Login

                        If IsNumeric(MyCommand(3)) Then
                            If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "") = True Then
                                ' Reads MyParams.ProstoTV_Token only after GetProstoTVtoken has
                                ' returned True.
                                Dim headers As String() = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}

                                User.Billing.ProstoTV_UserID = MyCommand(3)
                                ' The stored ProstoTV_UserID becomes the object path segment of
                                ' the request.
                                URL = "https://api.prosto.tv/v1/objects/" & User.Billing.ProstoTV_UserID & "/playlists"
                                json = POSTWebRequest(URL, "", headers, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                                '{
                                '    "id": <id>,
                                '    "url": "<url>"
                                '}
                                Dim ResponceDict = JsonConvert.DeserializeObject(Of System.Collections.Generic.Dictionary(Of Object, Object))(json)

                                Dim sb As New System.Text.StringBuilder
                                ' The cached list is synced by position: existing entries are
                                ' overwritten, extras are appended and leftovers are trimmed.
                                ' Example: 3 cached entries and 2 returned playlists overwrite
                                ' items 0 and 1, leave i = 2, and RemoveRange(2, 1) drops the
                                ' third. An empty array clears the list, while a response with no
                                ' playlists key leaves it untouched and sends an empty payload.
                                If ResponceDict.ContainsKey("playlists") Then
                                    Dim i As Integer = 0
                                    For Each it In ResponceDict("playlists")
                                        AddArgsToString(sb, it("id"), it("url"))
                                        If i >= User.Billing.ProstoPlaylist.Count Then
                                            User.Billing.ProstoPlaylist.Add(New User.BillingInfo.ProstoPlaylistInfo(it("id"), it("url")))
                                        Else
                                            User.Billing.ProstoPlaylist.Item(i).ID = it("id")
                                            User.Billing.ProstoPlaylist.Item(i).URL = it("url")
                                        End If
                                        i += 1
                                    Next
                                    If i < User.Billing.ProstoPlaylist.Count Then
                                        User.Billing.ProstoPlaylist.RemoveRange(i, User.Billing.ProstoPlaylist.Count - i)
                                    End If
                                End If

                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb.ToString, True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                                ' Reported with empty URL and Ret fields because no request has
                                ' been made at this point.
                                SendToActionHub("prosto_tv", "GET_PROSTO_PLAYLISTS", "URL: " & URL & NewLineConst & "Ret: " & json & NewLineConst & "Usr: " & ParentCashierLogin)
                            End If
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                        ' Reached when no User matches the GUID; login, URL and response are all
                        ' still empty in this report.
                        SendToActionHub("prosto_tv", "GET_PROSTO_PLAYLISTS", "URL: " & URL & NewLineConst & "Ret: " & json & NewLineConst & "Usr: " & ParentCashierLogin)
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False)
            ErrorToLog(ex, "", True, False, False)
            ' Unlike the other reports, the Catch puts ex.Message in the Ret field rather than the
            ' raw response.
            SendToActionHub("prosto_tv", "GET_PROSTO_PLAYLISTS", "URL: " & URL & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & ParentCashierLogin)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Waiter_GET_PROSTO_PLAYLISTS, but against the devices endpoint. Each returned
    ''' device's login and password go to the terminal, and id, login and password are mirrored by
    ''' position into User.Billing.ProstoUsers. Here a non-numeric external ID is also reported to
    ''' the action hub.
    ''' </summary>
    Friend Sub Waiter_GET_PROSTO_DEVICES(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim URL As String = ""
        Dim json As String = ""
        Dim ParentCashierLogin As String = ""
        Try
            Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim User As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                    If Not IsNothing(User) Then

                        ParentCashierLogin = User.Autorize.Login

                        If IsNumeric(MyCommand(3)) Then
                            If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "") = True Then
                                Dim headers As String() = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}

                                User.Billing.ProstoTV_UserID = MyCommand(3)
                                URL = "https://api.prosto.tv/v1/objects/" & User.Billing.ProstoTV_UserID & "/devices"
                                json = POSTWebRequest(URL, "", headers, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                                '{
                                '    "login": "<login>",
                                '    "password": "<password>"
                                '}
                                Dim ResponceDict = JsonConvert.DeserializeObject(Of System.Collections.Generic.Dictionary(Of Object, Object))(json)

                                Dim sb As New System.Text.StringBuilder
                                If ResponceDict.ContainsKey("devices") Then
                                    Dim i As Integer = 0
                                    For Each it In ResponceDict("devices")
                                        ' The payload carries only login and password; the id is
                                        ' kept solely in the cached ProstoUsers entries.
                                        AddArgsToString(sb, it("login"), it("password"))
                                        If i >= User.Billing.ProstoUsers.Count Then
                                            User.Billing.ProstoUsers.Add(New User.BillingInfo.ProstoUserInfo(it("id"), it("login"), it("password")))
                                        Else
                                            User.Billing.ProstoUsers.Item(i).ID = it("id")
                                            User.Billing.ProstoUsers.Item(i).Login = it("login")
                                            User.Billing.ProstoUsers.Item(i).Password = it("password")
                                        End If
                                        i += 1
                                    Next
                                    ' Trims cached accounts beyond those returned, so ProstoUsers
                                    ' ends with exactly as many entries as the devices array held.
                                    If i < User.Billing.ProstoUsers.Count Then
                                        User.Billing.ProstoUsers.RemoveRange(i, User.Billing.ProstoUsers.Count - i)
                                    End If
                                End If

                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & sb.ToString, True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                                SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst & "Ret: " & json & NewLineConst & "Usr: " & ParentCashierLogin)
                            End If

                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                            SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst & "Ret: " & json & NewLineConst & "Usr: " & ParentCashierLogin)
                        End If

                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                        SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst & "Ret: " & json & NewLineConst & "Usr: " & ParentCashierLogin)
                    End If

                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & ParentCashierLogin)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the subscriber's OmegaTVUserID, calls GetOmegaTVcode, then replies with whatever
    ''' User.Billing.OmegaTVactivationCode holds. Both the GUID and the external ID are checked as
    ''' numeric before the lookup, so text input gets WAITER_BAD without an exception.
    ''' </summary>
    Friend Sub Waiter_REFRESH_OMEGA_TV_CODE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    ' And evaluates both IsNumeric calls. A numeric value outside the Integer
                    ' range, such as 3000000000, still passes here, but CInt below then throws
                    ' OverflowException, which the Catch turns into WAITER_BAD.
                    If IsNumeric(MyCommand(2)) And IsNumeric(MyCommand(3)) Then
                        Dim User As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                        If Not IsNothing(User) Then
                            User.Billing.OmegaTVUserID = CInt(MyCommand(3))

                            GetOmegaTVcode(User, True, False)

                            ' The code is read from the billing record after the call, so if
                            ' GetOmegaTVcode leaves it unchanged, the previous code is sent.
                            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & User.Billing.OmegaTVactivationCode, True)
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Module
End Namespace
