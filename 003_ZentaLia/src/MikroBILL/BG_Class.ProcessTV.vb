' Runs the billing core's background housekeeping. The endless loop in ProcessTV drains the
' delayed service queue, refreshes money rates and calls each enabled TV provider sync on its own
' timer. Separate timed routines check internet reachability, rebuild an ad-blocking address list
' with two firewall rules, and zero stale per-user speed readings. Each timed routine keeps a
' last-run timestamp, repairs it when the clock has moved backwards, and logs its own exceptions
' so the caller keeps running. The provider syncs turn provider base entries into client services
' and flag the service list for resending.
Imports System.Net
Imports System.Threading
Imports MikroBILL.Settings
Imports MikroBILL.Core_Base
Imports MikroBILL.User
Imports System.Security.AccessControl
Imports System.Net.NetworkInformation
Imports MikroBILL.WorkWithOmega.Module_Omega
Imports MikroBILL.WorkWith24h.Module_24h
Imports MikroBILL.WorkWithMegogo.Module_Megogo
Imports MikroBILL.WorkWithTrinity.Module_Trinity
Imports MikroBILL.WorkWithWink.Module_Wink
Imports MikroBILL.WorkWithION.Module_ION
Imports MikroBILL.WorkWithProsto.Module_Prosto
Imports MikroBILL.WorkWithSmotreshka.Module_Smotreshka
Imports MikroBILL.WorkWithSweet.Module_Sweet
Imports System.Runtime.ConstrainedExecution

Namespace ZentaLia
Partial Friend Class BG_Class

    ''' <summary>
    ''' Set by ParseADsHosts when any download or parse throws, and reset at the start of each
    ''' ad-list rebuild, so that ProcessADs can drop a rebuild when even one source failed.
    ''' </summary>
    Private ADsParseFailed As Boolean = False

    Friend Sub CheckPing()
        Try
            ' A last-ping time in the future, after the system clock moved back, would block the
            ' check indefinitely, so it is reset to force an immediate check.
            If (LastPingTime - Now).TotalSeconds > 0 Then LastPingTime = Date.MinValue
            If (Now - LastPingTime).TotalMinutes > 5 Then
                LastPingTime = Now
                Dim UdpPing As Boolean = False
                Try
                    Using W As New WebClient()
                        ' Any successful response counts as online; Exit Sub still disposes the
                        ' stream and client through the Using blocks.
                        Using s As IO.Stream = W.OpenRead("http://google.com/generate_204")
                            UdpPing = True
                            LastPingState = True
                            Exit Sub
                        End Using
                    End Using
                Catch ex As Exception

                End Try
                ' The fallbacks run only when the HTTP probe failed or threw, and each has its own
                ' Try so a failure of the first does not skip the second.
                If Not UdpPing Then
                    Try
                        UdpPing = PingTo("8.8.8.8", 3333)
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                End If
                Try
                    If Not UdpPing Then UdpPing = PingTo("ya.ru", 3333)
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                ' The state is stored only after all probes, so a failed run reports offline until
                ' the next check five minutes later.
                LastPingState = UdpPing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Friend Sub ProcessADs()
        Try
            If MyParams.StopAds Then
                ' The timestamp is written before any download, so a failed rebuild is not retried
                ' until the 12-hour window passes again.
                If (MyParams.LastADsDownload - Now).TotalSeconds > 0 Then MyParams.LastADsDownload = Date.MinValue
                If (Now - MyParams.LastADsDownload).TotalHours > 12 Then
                    MyParams.LastADsDownload = Now
                    Dim NewAdsFiltered As New List(Of String)
                    ADsParseFailed = False
                    ' Duplicates across the three sources are dropped by comparing string hash
                    ' codes, keeping the first occurrence in source order.
                    Dim IfHash As New List(Of Integer)
                    For Each nItem In ParseADsHosts("https://winhelp2002.mvps.org/hosts.txt")
                        Dim CH As Integer = nItem.GetHashCode
                        If IfHash.IndexOf(CH) < 0 Then
                            IfHash.Add(CH)
                            NewAdsFiltered.Add(nItem)
                        End If
                    Next

                    For Each nItem In ParseADsHosts("https://adaway.org/hosts.txt")
                        Dim CH As Integer = nItem.GetHashCode
                        If IfHash.IndexOf(CH) < 0 Then
                            IfHash.Add(CH)
                            NewAdsFiltered.Add(nItem)
                        End If
                    Next

                    For Each nItem In ParseADsHosts("https://pgl.yoyo.org/adservers/serverlist.php?hostformat=hosts&showintro=0&mimetype=plaintext")
                        Dim CH As Integer = nItem.GetHashCode
                        If IfHash.IndexOf(CH) < 0 Then
                            IfHash.Add(CH)
                            NewAdsFiltered.Add(nItem)
                        End If
                    Next

                    ' A partial list from a failed source is never published, and neither is an
                    ' empty one, so the existing list and rules stay as they are.
                    If ADsParseFailed OrElse NewAdsFiltered.Count = 0 Then Exit Sub
                    Dim Index As Integer = FindIndexCore.FindLanIndex("ADs_List")
                    Dim MyLan As Settings.LanListInfo = Nothing
                    ' The address list is created once and then only has its text and linked
                    ' devices replaced, which keeps its GUID stable for the deny rules that
                    ' reference it.
                    If Index < 0 Then
                        Dim LT As New List(Of Long)
                        LT.AddRange(MyParams.AdsMikroTiks)
                        MyLan = New Settings.LanListInfo("ADs_List", NewAdsFiltered.ToArray.MyJoin(NewLineConst), False, 0, 0, 0, 0, 0, LT, 0, 0, 0, 0, 0, 0)
                        WriteActionLog(Core_Base.InitiatorAction.LanListAdd, Core_Base.InitiatorType.Auto, 0, MyLan.GUID, 0, MyLan.Name, "", "")
                        MyParams.LansList.Add(MyLan)
                    Else
                        MyParams.LansList(Index).LanText = NewAdsFiltered.ToArray.MyJoin(NewLineConst)
                        MyParams.LansList(Index).LinkedToTik.Clear()
                        MyParams.LansList(Index).LinkedToTik.AddRange(MyParams.AdsMikroTiks)
                        MyLan = MyParams.LansList(Index)
                    End If

                    Dim DIndex As Integer = FindIndexCore.FindDenyIndex("ADs_Deny")
                    Dim MyDeny As Settings.DenyListInfo = Nothing
                    If DIndex < 0 Then
                        ' This rule uses the address list as its second target, and ADs_Deny2
                        ' below uses it as its first, so traffic is matched in both directions.
                        ' Existing rules are only re-enabled.
                        MyDeny = New Settings.DenyListInfo("", Settings.DenyListInfo.TargetType.AllAdr, CStr(MyLan.GUID), Settings.DenyListInfo.TargetType.AdrList, False, True, "", "", 77777007007, 6, New List(Of Long), "ADs_Deny", 2, False)
                        WriteActionLog(Core_Base.InitiatorAction.FirewallRuleAdd, Core_Base.InitiatorType.Auto, 0, MyDeny.GUID, 0, MyDeny.Name, "", "")
                        MyParams.DenyList.Add(MyDeny)
                    Else
                        MyParams.DenyList(DIndex).Enabled = True
                    End If

                    Dim DIndex2 As Integer = FindIndexCore.FindDenyIndex("ADs_Deny2")
                    Dim MyDeny2 As Settings.DenyListInfo = Nothing
                    If DIndex2 < 0 Then
                        MyDeny2 = New Settings.DenyListInfo(CStr(MyLan.GUID), Settings.DenyListInfo.TargetType.AdrList, "", Settings.DenyListInfo.TargetType.AllAdr, False, True, "", "", 77777007117, 6, New List(Of Long), "ADs_Deny2", 2, False)
                        WriteActionLog(Core_Base.InitiatorAction.FirewallRuleAdd, Core_Base.InitiatorType.Auto, 0, MyDeny2.GUID, 0, MyDeny2.Name, "", "")
                        MyParams.DenyList.Add(MyDeny2)
                    Else
                        MyParams.DenyList(DIndex2).Enabled = True
                    End If

                    For wlc = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        ' Every device gets an edit entry of name, name, text and GUID, queued for
                        ' it to apply on its next sync.
                        MyParams.MTikObjects(wlc).Mikro.LansListToEdit.Add({MyLan.Name, MyLan.Name, MyLan.LanText, CStr(MyLan.GUID)})
                    Next

                    NeedToResend_Lans = True
                    NeedToResend_Denys = True

                    For ikk = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        MyParams.MTikObjects(ikk).NeedToSync = True
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Downloads a hosts-format file and returns the host column. On any exception it flags
    ''' ADsParseFailed, reports the URL and error, and returns whatever was collected before the
    ''' failure.
    ''' </summary>
    Public Function ParseADsHosts(ByVal URL As String) As List(Of String)
        Dim Result As New List(Of String)
        Dim W As MyWebClient = Nothing
        Try
            W = New MyWebClient
            Try
                ' This sets the protocol for the whole process, not just this client.
                Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
            Catch ex As Exception
            End Try
            Dim FHosts As String = W.DownloadMyString(URL, 10000)
            ' Lines are split on LF and the Cr is removed by the token split, so CRLF and LF files
            ' both work. Comment lines and lines of eight characters or fewer are skipped.
            For Each nItem In Split(FHosts, vbLf)
                If Not nItem.StartsWith("#") Then
                    If nItem.Length > 8 Then
                        Dim Parts As String() = nItem.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                        If Parts.Length > 1 Then Result.Add(Parts(1).TrimEnd(vbCr))
                    End If
                End If
            Next
            W.Dispose()
            W = Nothing
        Catch ex As Exception
            ADsParseFailed = True
            If Not IsNothing(W) Then W.Dispose()
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("NoWay16", System.Reflection.MethodBase.GetCurrentMethod().Name, CStr("URL: " & URL & NewLineConst & "Ret: " & ex.Message))
        End Try
        Return Result
    End Function


    ''' <summary>
    ''' Every three minutes, resets the current receive and transmit speeds of speed-type fields to
    ''' zero when their last update is more than 180 seconds old, so idle users do not keep showing
    ''' their last speed.
    ''' </summary>
    Friend Sub ProcessSpeedFields()
        Try
            If (LastProcessSpeedFields - Now).TotalSeconds > 0 Then LastProcessSpeedFields = Date.MinValue
            If (Now - LastProcessSpeedFields).TotalMinutes > 3 Then
                LastProcessSpeedFields = Now
                If MyParams.FindedSpeedFields Then
                    Dim UsersHere As New List(Of User)
                    ' Works on a copy of UsersArray, so changes to that array during the scan do
                    ' not affect the loop.
                    UsersHere.AddRange(UsersArray)
                    For ugr = UsersHere.Count - 1 To 0 Step -1
                        ' An error on one user is logged and the scan moves on to the next user.
                        Try
                            With UsersHere(ugr)
                                For fdc = .PersonalInfo.Fields.Count - 1 To 0 Step -1
                                    With .PersonalInfo.Fields(fdc)
                                        If .FieldType = FieldTypeInfo.Speed Then
                                            If IsArray(.FieldValue) Then
                                                If Not IsNothing(.SpeedField) Then
                                                    If (Now - .SpeedField.RxDate).TotalSeconds > 180 Then .SpeedField.CurRx = 0
                                                    If (Now - .SpeedField.TxDate).TotalSeconds > 180 Then .SpeedField.CurTx = 0
                                                End If
                                            End If
                                        End If
                                    End With
                                Next
                            End With
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                    Next
                    UsersHere.Clear()
                    UsersHere = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs queued service jobs that are more than five seconds old, from the front of the queue,
    ''' and then removes every processed entry at once.
    ''' </summary>
    Friend Sub ProcessServiceStack()
#Region "ServiceStack"
        Try
            ' The count is taken once, so jobs queued during the scan wait for the next call.
            Dim stackcount As Integer = MyParams.WorkOfServices.Count - 1
            Dim LastIndex As Integer = -1
            If stackcount >= 0 Then
                For eeee = 0 To stackcount
                    If ExitInitialized Then Exit Sub
                    Dim ccc = MyParams.WorkOfServices(eeee)
                    If Not IsNothing(ccc) Then
                        ' The scan stops at the first job younger than five seconds, so later jobs
                        ' wait even if they are older themselves.
                        If (Now - ccc.Created).TotalSeconds > 5 Then
                            If Not ccc.Disabled Then
                                ccc.Go()
                                CleanlUp()
                            End If
                            ' Disabled jobs are counted as processed, so they are removed without
                            ' running.
                            LastIndex = eeee
                        Else
                            Exit For
                        End If
                    End If
                Next
                If LastIndex >= 0 Then
                    SyncLock MyParams.WorkOfServices
                        ' The removal covers indexes 0 through LastIndex. With LastIndex 2, three
                        ' entries go, including any Nothing entries among them.
                        MyParams.WorkOfServices.RemoveRange(0, LastIndex + 1)
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
#End Region
    End Sub

    ''' <summary>
    ''' Runs forever on its own thread. Each pass is guarded so that one failing sync does not end
    ''' the loop.
    ''' </summary>
    Friend Sub ProcessTV()
        While True
            Try
                ' Work starts once settings are initialized and either the money database is ready
                ' or five minutes have passed since startup.
                If MyParams.Initialized And (MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5) Then

                    ProcessServiceStack()

                    CheckMoneyRates()

                    If MyParams.UseSmotreshka Then
                        ' Unlike the other timers, a future timestamp is set to Now, so after a
                        ' clock jump the sync waits a full interval instead of running at once.
                        If (Now - MyParams.LastSmotreshkaRef).TotalSeconds < 0 Then MyParams.LastSmotreshkaRef = Now
                        If (Now - MyParams.LastSmotreshkaRef).TotalMinutes > 60 Then
                            MyParams.LastSmotreshkaRef = Now
                            ProcessSmotreshka()
                        End If
                    End If
                    If MyParams.UseOmegaTV Then
                        If (Now - MyParams.LastOmegaTVRef).TotalSeconds < 0 Then MyParams.LastOmegaTVRef = Now
                        If (Now - MyParams.LastOmegaTVRef).TotalMinutes > 60 Then
                            MyParams.LastOmegaTVRef = Now
                            ProcessOmegaTV()
                        End If
                    End If
                    If MyParams.Use24hTV Then
                        If (Now - MyParams.LastTV24hRef).TotalSeconds < 0 Then MyParams.LastTV24hRef = Now
                        If (Now - MyParams.LastTV24hRef).TotalMinutes > 60 Then
                            MyParams.LastTV24hRef = Now
                            ProcessTV24h()
                        End If
                    End If
                    If MyParams.UseTrinityTV Then
                        If (Now - MyParams.LastTrinityTVRef).TotalSeconds < 0 Then MyParams.LastTrinityTVRef = Now
                        If (Now - MyParams.LastTrinityTVRef).TotalMinutes > 60 Then
                            MyParams.LastTrinityTVRef = Now
                            ProcessTrinityTV()
                        End If
                    End If
                    If MyParams.UseSweetTV Then
                        If (Now - MyParams.LastSweetTVRef).TotalSeconds < 0 Then MyParams.LastSweetTVRef = Now
                        If (Now - MyParams.LastSweetTVRef).TotalMinutes > 60 Then
                            MyParams.LastSweetTVRef = Now
                            ProcessSweetTV()
                        End If
                    End If
                    If MyParams.UseProstoTV Then
                        If (Now - MyParams.LastProstoTVRef).TotalSeconds < 0 Then MyParams.LastProstoTVRef = Now
                        ' This provider and the two after it are refreshed every 360 minutes; the
                        ' others run every 60.
                        If (Now - MyParams.LastProstoTVRef).TotalMinutes > 360 Then
                            MyParams.LastProstoTVRef = Now
                            ProcessProstoTV()
                        End If
                    End If
                    If MyParams.UseMegogoTV Then
                        If (Now - MyParams.LastMegogoTVRef).TotalSeconds < 0 Then MyParams.LastMegogoTVRef = Now
                        If (Now - MyParams.LastMegogoTVRef).TotalMinutes > 60 Then
                            MyParams.LastMegogoTVRef = Now
                            ProcessMegogoTV()
                        End If
                    End If
                    If MyParams.UseIPTVPORTAL Then
                        If (Now - MyParams.LastIPTVPORTAL_TVRef).TotalSeconds < 0 Then MyParams.LastIPTVPORTAL_TVRef = Now
                        If (Now - MyParams.LastIPTVPORTAL_TVRef).TotalMinutes > 360 Then
                            MyParams.LastIPTVPORTAL_TVRef = Now
                            ProcessIPTVPORTAL()
                        End If
                    End If
                    If MyParams.UseWink Then
                        If (Now - MyParams.LastWink_TVRef).TotalSeconds < 0 Then MyParams.LastWink_TVRef = Now
                        If (Now - MyParams.LastWink_TVRef).TotalMinutes > 360 Then
                            MyParams.LastWink_TVRef = Now
                            ProcessWink()
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            ' The one-millisecond sleep yields the processor between passes of the loop.
            Thread.Sleep(1)
        End While
    End Sub

    ''' <summary>
    ''' Creates a client service for every base entry that has none yet, then flags the services for
    ''' resending when anything was added.
    ''' </summary>
    Friend Sub ProcessMegogoTV()
        Try
            Dim ChB As Boolean = False
            For q = 0 To MyParams.MegogoBase.Count - 1
                Dim MegogoItem As Settings.TrinitYBaseInfo = MyParams.MegogoBase(q)
                ' The service GUID is the fixed prefix followed by the first ten characters of the
                ' entry ID's 64-bit hash. A hash of 1234567890123 gives 1285051234567890, so the
                ' same entry always maps to the same service and is not created twice.
                Dim UDDoP = Core_Base.GetInt64HashCode(MegogoItem.ID).ToString.Substring(0, 10)
                Dim SeIndex = FindIndexCore.FindServiceIndexFromGUID(CLng("128505" & UDDoP))
                If IsNothing(SeIndex) Then
                    Dim Sei = FindIndexCore.FindServiceIndex("Megogo - " & MegogoItem.Name)
                    ' When the display name is already taken, an underscore and six random
                    ' characters are appended to keep names unique.
                    Dim SeiName As String = If(IsNothing(Sei), "", "_" & GetRandomString(6, MyParams.EtalonChars))
                    SeIndex = New Settings.CustomServiceInfo("Megogo - " & MegogoItem.Name & SeiName, 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, CLng("128505" & UDDoP), 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.Megogo, False, 0, 0, New List(Of Long))
                    WriteActionLog(Core_Base.InitiatorAction.ServiceAdd, Core_Base.InitiatorType.Auto, 0, SeIndex.GUID, 0, SeIndex.Name, "", "")
                    SeIndex.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    SeIndex.GetoutAfterPeriod = 0
                    SeIndex.Tag = MegogoItem.ID
                    MyParams.ClientServices.Add(SeIndex)
                    ChB = True
                End If
            Next
            If ChB Then
                ' The resend flag is set only when the service core object exists.
                If Not IsNothing(ServiceBG_Core.SVCc) Then NeedToResend_Services = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same GUID-per-entry rule as ProcessMegogoTV with its own prefix, but checks the
    ''' enable flag itself and sets the resend flag whenever services were added.
    ''' </summary>
    Friend Sub ProcessWink()
        Dim NewRef As String = ""
        Dim EPG_String As String = ""
        Dim Last_Channels_EPG As String = ""
        Dim StaticMenu() As String = {}
        Dim tv_group_categories_json As String = ""
        Try
            If Not MyParams.UseWink Then Exit Sub
            Dim ChB As Boolean = False
            For q = 0 To MyParams.Wink_Base.Count - 1
                Dim WinkItem As Settings.TrinitYBaseInfo = MyParams.Wink_Base(q)
                Dim UDDoP = Core_Base.GetInt64HashCode(WinkItem.ID).ToString.Substring(0, 10)
                Dim SeIndex = FindIndexCore.FindServiceIndexFromGUID(CLng("128509" & UDDoP))
                If IsNothing(SeIndex) Then
                    Dim Sei = FindIndexCore.FindServiceIndex("Wink - " & WinkItem.Name)
                    Dim SeiName As String = If(IsNothing(Sei), "", "_" & GetRandomString(6, MyParams.EtalonChars))
                    SeIndex = New Settings.CustomServiceInfo("Wink - " & WinkItem.Name & SeiName, 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, CLng("128509" & UDDoP), 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.Wink, False, 0, 0, New List(Of Long))
                    WriteActionLog(Core_Base.InitiatorAction.ServiceAdd, Core_Base.InitiatorType.Auto, 0, SeIndex.GUID, 0, SeIndex.Name, "", "")
                    SeIndex.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    SeIndex.Tag = WinkItem.ID
                    SeIndex.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(SeIndex)
                    ChB = True
                End If
            Next
            If ChB Then NeedToResend_Services = True
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            ' Errors are both logged and sent to the action hub with the method name and message.
            SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod().Name, CStr("URL: " & NewRef & NewLineConst & "Ret: " & ex.Message))
        End Try
    End Sub

End Class
End Namespace
