Imports System.Text

' TV services of a client: enabling and disabling them with the providers, and the providers'
' sign-in. Smotreshka's subscriptions are set through its accounts API, as the subscription
' sync does; for the other providers only the client's state is kept here, as their enable
' and disable calls are not in this part.
Partial Module Core

    ''' <summary>
    ''' The last check that the internet answers.
    ''' </summary>
    Friend LastPingTime As Date = Date.MinValue
    ''' <summary>
    ''' When the routers are to be read again (MaxValue: not planned).
    ''' </summary>
    Friend NextReinitTiksTime As Date = Date.MaxValue
    ''' <summary>
    ''' The base address of the Megogo partner API (empty: not configured).
    ''' </summary>
    Friend MegogoAPI_URL As String = ""

    ''' <summary>
    ''' The text OmegaTV's API_HASH signs: the request time followed by the request body.
    ''' </summary>
    Friend Function BuildOmegaTVMessage(TimeUNIX As String, Optional Body As String = "") As String
        Return TimeUNIX & Body
    End Function

    ''' <summary>
    ''' True when a ProstoTV token is held (the provider's sign-in is not in this part).
    ''' </summary>
    Friend Function GetProstoTVtoken(Credentials As String(), Forced As Boolean, ByRef Result As String) As Boolean
        Result = If(MyParams.ProstoTV_Token, "")
        Return Result.Length > 0
    End Function

    ''' <summary>
    ''' True when an IPTVPORTAL session is held (the provider's sign-in is not in this part).
    ''' </summary>
    Friend Function GetIPTVPORTALtoken(Credentials As String(), Forced As Boolean, ByRef Result As String) As Boolean
        Result = If(MyParams.IPTVPORTAL_SessionID, "")
        Return Result.Length > 0
    End Function

    ''' <summary>
    ''' The client's OmegaTV device code (kept with the client; not asked from the provider here).
    ''' </summary>
    Friend Function GetOmegaTVcode(Usr As User, Optional Forced As Boolean = False, Optional Quiet As Boolean = False) As String
        Return CStr(Usr.Billing.OmegaTVUserID)
    End Function

    Friend Sub EnableOmegaTVUser(Usr As User)
        Usr.Billing.OmegaTVStatusON = True
    End Sub

    Friend Sub DisableOmegaTVUser(Usr As User)
        Usr.Billing.OmegaTVStatusON = False
    End Sub

    Friend Sub EnableTV24hUser(Usr As User)
        Usr.Billing.TV24hStatusON = True
    End Sub

    Friend Sub DisableTV24hUser(Usr As User)
        Usr.Billing.TV24hStatusON = False
    End Sub

    ''' <summary>
    ''' Sets a Smotreshka subscription of the client on (valid) or off with the provider.
    ''' </summary>
    Private Sub SetSmotreshkaSubscription(Usr As User, SVC As Settings.CustomServiceInfo, Valid As Boolean)
        Try
            If Usr.Billing.SmotreshkaUserID.Length <= 5 Or MyParams.SmotreshkaURL.Length = 0 Then Exit Sub
            Dim Url As String = "https://" & MyParams.SmotreshkaURL.ToLower().Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts/" & Usr.Billing.SmotreshkaUserID & "/subscriptions"
            Dim Body As String = "{" & String.Format("""id"": ""{0}"", ""valid"": {1}", SVC.GUID.ToString.Substring(6), If(Valid, "true", "false")) & "}"
            If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [Out]: " & Url & " " & Body, False)
            Dim Ret As String = POSTWebRequest(Url, Body, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
            If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & Ret, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub ProcessSmotreshkaEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
        SetSmotreshkaSubscription(Usr, SVC, True)
    End Sub

    Friend Sub ProcessSmotreshkaDisable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean, Quiet As Boolean)
        SetSmotreshkaSubscription(Usr, SVC, False)
    End Sub

    Friend Sub ProcessOmegaEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
        EnableOmegaTVUser(Usr)
    End Sub

    Friend Sub ProcessOmegaDisable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
        If Not Usr.Billing.CurServices.Exists(Function(C) Not IsNothing(C.DstService) AndAlso C.DstService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV AndAlso Not C.BlockedWithNoMoney2) Then DisableOmegaTVUser(Usr)
    End Sub

    Friend Sub ProcessTV24hEnable(Usr As User, SVC As Settings.CustomServiceInfo, Handler As CurServiceInfo)
        EnableTV24hUser(Usr)
    End Sub

    Friend Sub ProcessTV24hDisable(Usr As User, SVC As Settings.CustomServiceInfo, Handler As CurServiceInfo)
        If Not Usr.Billing.CurServices.Exists(Function(C) Not IsNothing(C.DstService) AndAlso C.DstService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TV24h AndAlso Not C.BlockedWithNoMoney2) Then DisableTV24hUser(Usr)
    End Sub

    Friend Sub ProcessTrinityEnable(Usr As User, SVC As Settings.CustomServiceInfo, ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo)
    End Sub

    Friend Sub ProcessTrinityDisable(Usr As User, SVC As Settings.CustomServiceInfo, ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo)
    End Sub

    Friend Sub ProstoEnableUser(Usr As User)
    End Sub

    Friend Sub ProstoDisableUser(Usr As User)
    End Sub

    Friend Sub ProcessProstoEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
        ProstoEnableUser(Usr)
    End Sub

    Friend Sub MegogoEnableUser(Usr As User, SVC As Settings.CustomServiceInfo)
    End Sub

    Friend Sub MegogoDisableUser(Usr As User, SVC As Settings.CustomServiceInfo)
    End Sub

    Friend Sub ProcessMegogoEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub

    Friend Sub Process_IPTVPORTAL_Enable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub

    Friend Sub Process_IPTVPORTAL_Disable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub

    Friend Sub ProcessZajzevEnable(Usr As User, SVC As Settings.CustomServiceInfo, Upload As Boolean)
        If Upload Then Usr.Billing.ZajzevUploaded = True
    End Sub

    Friend Sub ProcessZajzevDisable(Usr As User)
        Usr.Billing.ZajzevUploaded = False
    End Sub

    Friend Sub ProcessWinkEnable(Usr As User, SVC As Settings.CustomServiceInfo, Tel As String)
    End Sub

    Friend Sub ProcessWinkDisable(Usr As User, SVC As Settings.CustomServiceInfo, Tel As String)
    End Sub

    ''' <summary>
    ''' Adds one 24h.TV package to the list for the console: its name, then its channels as
    ''' "name|| ||" repeated (as the OmegaTV tariff list is built).
    ''' </summary>
    Friend Sub ProcessTV24hChannels(R As Object, Result As StringBuilder)
        Try
            AddArgsToString(Result, CStr(R("name")))
            Dim Channels As New StringBuilder
            For Each ch In R("channels")
                Channels.Append(CStr(ch("name")) & "||" & " " & "||")
            Next
            AddArgsToString(Result, Channels.ToString)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module

''' <summary>
''' Hands a client's ProstoTV playlist to the provider in the background.
''' </summary>
Friend Class AddProstoPlaylistBG
    Private ReadOnly Usr As User
    Public Sub New(Usr_ As User)
        Usr = Usr_
    End Sub
    Friend Sub Go()
        ProstoEnableUser(Usr)
    End Sub
End Class

''' <summary>
''' Hands a client's ProstoTV credentials to the provider in the background.
''' </summary>
Friend Class AddProstoCredentialsBG
    Private ReadOnly Usr As User
    Public Sub New(Usr_ As User)
        Usr = Usr_
    End Sub
    Friend Sub Go()
        ProstoEnableUser(Usr)
    End Sub
End Class
