' Runs an endless background loop that keeps a remote customer API in step with local users: it
' drains a queue of pending commands, pushes each user's last activity time, and reconciles
' balances and tariffs. On each pass after MyParams.Initialized is set, Go calls ProcessStack
' (only when the queue has entries and MyParams.NewUserSide is False), then CheckMoney and
' CheckActivity. Those two throttle themselves with timestamps kept in MyParams, hourly and every
' ten minutes. Every request is a GET to MyParams.UserSideAddress/api.php with the key in the
' query string, and HideKey masks that key before any URL is logged or reported.
Imports Newtonsoft.Json
Imports System.Net

Namespace ZentaLia
Public Class UserSide_BG
    ''' <summary>
    ''' Shared client, created lazily by Go, CheckActivity or CheckMoney. ProcessStack uses it
    ''' without its own null check, so it relies on Go having created it first.
    ''' </summary>
    Friend WC As MyWebClient

    ''' <summary>
    ''' Never returns. Any exception in a pass is logged and the loop simply starts the next pass,
    ''' so one failing request cannot stop the worker.
    ''' </summary>
    Friend Sub Go()
        Do
            Try
                If MyParams.Initialized Then
                    ' The queue is drained only when the feature is on, entries are pending and
                    ' NewUserSide is False. ProcessStack rechecks NewUserSide before each entry.
                    If MyParams.UseUserSide And MyParams.UserSide_Stack_Commands.Count > 0 And Not MyParams.NewUserSide Then
                        If IsNothing(WC) Then
                            WC = New MyWebClient
                        End If
                        ProcessStack()
                    End If
                    ' Runs on every pass whether or not the queue was processed; their own
                    ' timestamps decide whether any network work actually happens.
                    CheckMoney()
                    CheckActivity()
                End If
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try
            ' A 1 ms pause yields the CPU between passes instead of spinning.
            Threading.Thread.Sleep(1)
        Loop
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of the key with ***, e.g. "api.php?key=abc&amp;cat=x" with key
    ''' "abc" becomes "api.php?key=***&amp;cat=x". An empty text or key is returned unchanged, which
    ''' also keeps String.Replace from being called with an empty search value, which would throw.
    ''' </summary>
    Private Function HideKey(Text As String) As String
        If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(MyParams.UserSideKey) Then Return Text
        Return Text.Replace(MyParams.UserSideKey, "***")
    End Function

    ''' <summary>
    ''' At most once every ten minutes, sends each linked user's LastActiveTime to the remote API if
    ''' it changed since the previous run. tmpTime keeps the previous run's time, so on the first
    ''' run (MinValue) every linked user is sent.
    ''' </summary>
    Friend Sub CheckActivity()
        Try
            If MyParams.NewUserSide Then Return

            ' Works on a snapshot copy of UsersArray so the slow network loop does not iterate the
            ' shared array directly.
            Dim Usrs As New List(Of User)
            Usrs.AddRange(UsersArray)

            ' If the clock went backwards and the stored time lies in the future, the difference
            ' is negative; resetting to MinValue makes the next test pass at once instead of
            ' waiting for the clock to catch up.
            If (Now - MyParams.LastCheckActivityInUserSide).TotalSeconds < 0 Then MyParams.LastCheckActivityInUserSide = DateTime.MinValue

            ' Example: last run 12:00, now 12:11 gives 11 minutes, so it runs; at 12:09 it is
            ' skipped.
            If (Now - MyParams.LastCheckActivityInUserSide).TotalMinutes > 10 Then
                Dim tmpTime As DateTime = MyParams.LastCheckActivityInUserSide
                ' The timestamp advances before any request is sent, so a run that fails or is cut
                ' short still waits the full ten minutes before the next try.
                MyParams.LastCheckActivityInUserSide = Now

                Dim Errs As Integer = 0

                If IsNothing(WC) Then WC = New MyWebClient

                Try
                    ' Sets the process-wide allowed protocol flags before HTTPS requests; if the
                    ' runtime rejects the value the exception is ignored and the previous setting
                    ' stays.
                    ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType) Or CType(768, SecurityProtocolType) Or CType(3072, SecurityProtocolType) Or CType(192, SecurityProtocolType)
                Catch ex As Exception

                End Try

                For i As Integer = Usrs.Count - 1 To 0 Step -1
                    Dim U As User = Usrs.Item(i)
                    Dim Command As String = ""
                    Dim Ret As String = ""
                    Try
                        ' The user must have been active at least one second after the previous
                        ' run and be linked (-1 means no remote ID). Example: previous run
                        ' 12:00:00.0, activity 12:00:00.5 gives 0.5 s, so the user is skipped.
                        If (U.ActiveState.LastActiveTime - tmpTime).TotalSeconds >= 1 And U.Billing.UserSideID > -1 Then
                            Dim P As String = MyParams.UserSideAddress & "/api.php?key=" & MyParams.UserSideKey
                            Dim SQLCommand = String.Format("&cat=customer&subcat=edit&id={0}&date_activity_inet=", U.Billing.UserSideID) & U.ActiveState.LastActiveTime
                            Command = P & SQLCommand
                            If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)

                            ' A new client is made per request here instead of the shared WC. The
                            ' response is only logged; it is not parsed or checked for success.
                            Dim WC1 As New MyWebClient
                            Ret = WC1.DownloadMyString(Command, 10000)
                            If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                            Dim tmpStr As String = ""
                        End If
                    Catch ex As Exception
                        ' A failure affects only this user: it is counted, logged and reported
                        ' with the key masked, then the loop moves on.
                        ErrorToLog(ex)
                        Errs += 1
                        SendToActionHub("userside", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                        "URL: " & HideKey(Command) & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & U.Autorize.Login)
                    End Try

                    ' On the 51st failure the remaining users are skipped for this run; since the
                    ' timestamp already advanced, they are retried only after ten more minutes.
                    If Errs > 50 Then Exit For
                Next
            End If

            Usrs.Clear()
            Usrs = Nothing

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Hourly, for each linked user, fetches the remote customer record, compares its balance with
    ''' the local Money rounded to two places, and on a mismatch reassigns the billing and posts the
    ''' difference as a correction. It then checks that the remote current tariff matches the local
    ''' one.
    ''' </summary>
    Friend Sub CheckMoney()
        If MyParams.NewUserSide Then Return
        Dim Command As String = ""
        Dim Ret As String = ""
        Try
            ' While LastPingState is False the timestamp is not touched, so the hourly check runs
            ' as soon as the ping state becomes True again.
            If LastPingState Then
                If (Now - MyParams.LastCheckBalanceInUserSide).TotalSeconds < 0 Then MyParams.LastCheckBalanceInUserSide = DateTime.MinValue

                ' TotalHours > 1 means strictly more than sixty minutes since the last run.
                If (Now - MyParams.LastCheckBalanceInUserSide).TotalHours > 1 Then
                    MyParams.LastCheckBalanceInUserSide = Now

                    Dim Usrs As New List(Of User)
                    Usrs.AddRange(UsersArray)

                    If IsNothing(WC) Then WC = New MyWebClient
                    Dim Errs As Integer = 0

                    Try
                        ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType) Or CType(768, SecurityProtocolType) Or CType(3072, SecurityProtocolType) Or CType(192, SecurityProtocolType)
                    Catch ex As Exception

                    End Try

                    ' The base URL with key is built once per run and reused for every request
                    ' below.
                    Dim P As String = MyParams.UserSideAddress & "/api.php?key=" & MyParams.UserSideKey

                    For i As Integer = Usrs.Count - 1 To 0 Step -1
                        Dim U As User = Usrs.Item(i)
                        Try
                            If U.Billing.UserSideID > -1 Then
                                Command = P & "&cat=customer&subcat=get_data&customer_id=" & U.Billing.UserSideID
                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                Ret = WC.DownloadMyString(Command, 10000)
                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)

                                ' Nested values in the parsed dictionary are reached through late
                                ' binding, so a missing member or an unexpected shape throws and
                                ' is caught by the enclosing Try for this user.
                                If Not IsNothing(Ret) Then
                                    Dim j As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Ret)
                                    ' Both Result and Data must be present and Result must equal
                                    ' "OK"; any other reply leaves the user untouched.
                                    If j.ContainsKey("Result") And j.ContainsKey("Data") Then
                                        If j.Item("Result") = "OK" Then
                                            Try
                                                If j.Item("Data").ContainsKey("balance") Then
                                                    Dim b As String = j.Item("Data")("balance")
                                                    Dim bf As Single = 0
                                                    If Not IsNothing(b) Then
                                                        ' The separator swap and VB's implicit
                                                        ' string-to-Single conversion turn the remote text
                                                        ' into a number. Text that cannot be converted
                                                        ' throws, is logged at the inner catch, and the
                                                        ' tariff check below still runs.
                                                        bf = b.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        ' Both sides are rounded to two places AwayFromZero
                                                        ' before comparing, e.g. local 100 and remote "95.5"
                                                        ' differ, so a correction follows.
                                                        If Not Math.Round(U.Billing.Money, 2, MidpointRounding.AwayFromZero) = Math.Round(bf, 2, MidpointRounding.AwayFromZero) Then
                                                            Try
                                                                ' The customer is first reassigned to
                                                                ' MyParams.UserSideBillingID. A failure here is only
                                                                ' logged and reported; the balance correction is
                                                                ' still sent.
                                                                Command = P & "&cat=customer&subcat=change_billing&billing_id=" & MyParams.UserSideBillingID & "&customer_id=" & U.Billing.UserSideID
                                                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                                                Ret = WC.DownloadMyString(Command, 10000)
                                                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                                                Dim tmpStr As String = ""
                                                            Catch ex As Exception
                                                                ErrorToLog(ex)
                                                                SendToActionHub("userside", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                                                "URL: " & HideKey(Command) & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & U.Autorize.Login)
                                                            End Try
                                                            ' Dif is local minus remote, so local 100 and remote
                                                            ' 95.5 give 4.5, and local 90 with remote 95.5 gives
                                                            ' -5.5.
                                                            Dim Dif As Single = Math.Round(Math.Round(U.Billing.Money, 2, MidpointRounding.AwayFromZero) - Math.Round(bf, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                                                            ' The comma swap keeps a dot as the decimal
                                                            ' separator in the URL whatever the culture, and the
                                                            ' comment text is percent-escaped. The reply is not
                                                            ' checked.
                                                            Dim btext As String = P & String.Format("&cat=customer&subcat=change_balance&id={0}&amount={1}&comment={2}",
                                                            U.Billing.UserSideID, Math.Round(Dif, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."), Uri.EscapeDataString("Balance correction"))
                                                            Ret = WC.DownloadMyString(btext, 10000)
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                ErrorToLog(ex)
                                            End Try
                                            ' The tariff check applies only when the local tariff
                                            ' already has a remote ID.
                                            If U.Billing.Tarif.UserSideTariffID > -1 Then
                                                Try
                                                    If j.Item("Data").ContainsKey("tariff") Then
                                                        If j.Item("Data")("tariff").ContainsKey("current") Then
                                                            ' Only the first current entry with a numeric id
                                                            ' decides: if it differs from the local ID,
                                                            ' UpdateUserSideTariff pushes the local tariff, and
                                                            ' Exit For ensures at most one call per user.
                                                            Dim Tariffs = j.Item("Data")("tariff")("current").values
                                                            For Each Tf In Tariffs
                                                                If Tf.ContainsKey("id") Then
                                                                    If IsNumeric(Tf("id")) Then
                                                                        Dim id As Long = Tf("id")
                                                                        If Not id = U.Billing.Tarif.UserSideTariffID Then
                                                                            UpdateUserSideTariff(U.Billing.Tarif)
                                                                        End If
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex)
                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Any error in this user's block counts toward the limit of 50; beyond
                            ' it the rest of the users wait for the next hourly run.
                            ErrorToLog(ex)
                            Errs += 1
                            SendToActionHub("userside", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                            "URL: " & HideKey(Command) & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & U.Autorize.Login)
                        End Try

                        If Errs > 50 Then Exit For
                    Next

                    Usrs.Clear()
                    Usrs = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drains MyParams.UserSide_Stack_Commands from the front. Most command types send CommandText
    ''' appended to the base URL. UpdateIPInClient reconciles the customer's IP list instead. Add
    ''' and TariffAdd read the returned Id and run follow-up updates. Without the license flag the
    ''' whole queue is discarded.
    ''' </summary>
    Friend Sub ProcessStack()
        Try
            If MyParams.Activation.NoProblemSoft Then
                Try
                    ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType) Or CType(768, SecurityProtocolType) Or CType(3072, SecurityProtocolType) Or CType(192, SecurityProtocolType)
                Catch ex As Exception

                End Try
                ' Entries appended while draining are handled in the same call, because the loop
                ' only ends when the count reaches zero.
                Do Until MyParams.UserSide_Stack_Commands.Count = 0
                    Try
                        ' If NewUserSide becomes True mid-drain the method returns before the
                        ' removal step, leaving the current and remaining entries queued.
                        If MyParams.NewUserSide Then Return

                        ' Only peeks at the front entry; it is removed at EndProcessStack after
                        ' handling.
                        Dim c As Settings.UserSideCommandInfo = MyParams.UserSide_Stack_Commands(0)
                        Dim P As String = MyParams.UserSideAddress & "/api.php?key=" & MyParams.UserSideKey
                        Dim Command As String = P & c.CommandText
                        Dim Ret As String = ""


                        ' For every type except UpdateIPInClient the request is sent first; Add
                        ' and TariffAdd then parse this reply below.
                        If Not c.CommandType = Settings.UserSideCommandInfo.CommandTypeInfo.UpdateIPInClient Then
                            Ret = WC.DownloadMyString(Command, 10000)
                        Else
                            ' For this command type Parent is treated as a User. A Parent of
                            ' another type throws, is logged by the outer catch, and the entry is
                            ' dropped.
                            Dim U As User = c.Parent
                            ' An unlinked user (-1) sends nothing; the entry just goes to removal.
                            If U.Billing.UserSideID > -1 Then
                                Command = P & "&cat=customer&subcat=get_data&customer_id=" & U.Billing.UserSideID
                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                Ret = WC.DownloadMyString(Command, 10000)
                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                ' The current remote record is fetched first. Remote IPs still
                                ' present locally are kept, and the rest are deleted. Then local
                                ' IPs missing remotely are added and MACs are set.
                                Dim j As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Ret)

                                Try
                                    Dim ips_is_left As New List(Of String) 'ips is not deleted in userside
                                    If j.ContainsKey("Result") And j.ContainsKey("Data") Then
                                        If j.Item("Result") = "OK" Then
                                            Dim r = j.Item("Data")
                                            If r.ContainsKey("ip_mac") Then
                                                Dim ipmac = r("ip_mac")
                                                For Each ipm In ipmac.values
                                                    Dim ip_ As UInteger = ipm("ip")
                                                    Dim ip As String = ""
                                                    Dim bINT32 As Byte() = BitConverter.GetBytes(ip_)
                                                    Array.Reverse(bINT32)
                                                    ip = New IPAddress(bINT32).ToString
                                                    Dim mac As String = ipm("mac")
                                                    ' Nothing means the user no longer has this IP
                                                    ' locally, so it is deleted remotely; found IPs are
                                                    ' remembered in ips_is_left.
                                                    Dim _ipi = FindIndexCore.FindIPIndex2(U, ip)
                                                    If Not IsNothing(_ipi) Then
                                                        ips_is_left.Add(ip)
                                                    Else
                                                        Command = P & "&cat=customer&subcat=ip_delete&customer_id=" & U.Billing.UserSideID & "&value=" & ip
                                                        If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                                        Ret = WC.DownloadMyString(Command, 10000)
                                                        If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                                    End If
                                                Next
                                                Dim tmps As String = ""
                                            End If
                                        End If
                                    End If
                                    ' IndexOf is an exact string match, so a local IP counts as
                                    ' already present only if its text equals IPAddress.ToString's
                                    ' form of the remote value. Only entries with a valid IP are
                                    ' sent; the MAC is set after an add only when it is non-empty
                                    ' and valid.
                                    For _Index As Integer = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        Dim ipm As Settings.IP_MAC_Info = U.Autorize.IP_MAC(_Index)
                                        If ips_is_left.IndexOf(ipm.IP) < 0 And ipm.IsCorrectIP Then
                                            Command = P & "&cat=customer&subcat=ip_add&customer_id=" & U.Billing.UserSideID & "&value=" & INET_ATON(ipm)
                                            If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                            Ret = WC.DownloadMyString(Command, 10000)
                                            If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                            If ipm.MAC.Length > 0 And ipm.IsCorrectMAC And ipm.IsCorrectIP And ipm.IP.Length > 0 Then
                                                Command = P & "&cat=customer&subcat=set_mac_by_ip&ip=" & ipm.IP & "&mac=" & ipm.MAC
                                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                                Ret = WC.DownloadMyString(Command, 10000)
                                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                            End If
                                        Else
                                            If ipm.IsCorrectIP Then
                                                Command = P & "&cat=customer&subcat=set_mac_by_ip&ip=" & ipm.IP & "&mac=" & ipm.MAC
                                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(Command), False)
                                                Ret = WC.DownloadMyString(Command, 10000)
                                                If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                            End If
                                        End If
                                    Next
                                Catch ex As Exception
                                    ' Errors here are reported but not written with ErrorToLog,
                                    ' and the entry is still removed.
                                    SendToActionHub("userside", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                    "URL: " & HideKey(Command) & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & U.Autorize.Login)
                                End Try

                                Dim tmpStr As String = ""
                            End If
                            ' Skips the Add/TariffAdd handling and goes straight to removing the
                            ' entry.
                            GoTo EndProcessStack
                        End If

                        ' Requires Result and Id keys; Result's value is not compared. The ID must
                        ' be stored before the follow-up calls because each of them puts
                        ' U.Billing.UserSideID in its URL.
                        If c.CommandType = Settings.UserSideCommandInfo.CommandTypeInfo.Add Then 'Create user and get ID
                            Dim U As User = c.Parent

                            Dim j As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Ret)
                            If j.ContainsKey("Result") Then
                                If j.ContainsKey("Id") Then
                                    Try
                                        U.Billing.UserSideID = j.Item("Id")

                                        'Set Contract Option
                                        Dim btext As String = ""
                                        Try
                                            btext = P & "&cat=customer&subcat=change_billing&billing_id=" & MyParams.UserSideBillingID & "&customer_id=" & U.Billing.UserSideID
                                            If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Command = " & HideKey(btext), False)
                                            Ret = WC.DownloadMyString(btext, 10000)
                                            If MyParams.UseUserSideLogs Then WriteToLog("[dbg] Userside Ret = " & Ret, False)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                            SendToActionHub("userside", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                            "URL: " & HideKey(btext) & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & U.Autorize.Login)
                                        End Try
                                        ' Pushes the user's full data and then the local Money as
                                        ' the initial balance; any failure in this block is
                                        ' swallowed by the empty catch.
                                        UpdateUserInUserSide(U, False)
                                        UpdateUserSideMoney(U, U.Billing.Money, "Initial Balance")
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If


                        ElseIf c.CommandType = Settings.UserSideCommandInfo.CommandTypeInfo.TariffAdd Then 'Create tariff and get ID
                            ' Stores the new remote tariff ID, then re-sends every user whose
                            ' tariff GUID matches so their remote records refer to it.
                            Dim T As Settings.TarifInfo = c.Parent

                            Dim j As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Ret)
                            If j.ContainsKey("Result") Then
                                If j.ContainsKey("Id") Then
                                    T.UserSideTariffID = j.Item("Id")

                                    Dim Usrs As New List(Of User)
                                    Usrs.AddRange(UsersArray)

                                    For i As Integer = Usrs.Count - 1 To 0 Step -1
                                        Dim CurrentUser As User = Usrs.Item(i)
                                        If CurrentUser.Billing.Tarif.GUID = T.GUID Then
                                            UpdateUserInUserSide(CurrentUser, False)
                                        End If
                                    Next
                                    Usrs.Clear()
                                    Usrs = Nothing
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
EndProcessStack:
                    ' Every path that doesn't return, including caught exceptions that fall
                    ' through to this label, removes the entry, so a failing command is never
                    ' retried.
                    MyParams.UserSide_Stack_Commands.RemoveAt(0)
                    Threading.Thread.Sleep(1)
                Loop
            Else
                ' Without the license the queued commands are discarded rather than kept for
                ' later.
                MyParams.UserSide_Stack_Commands.Clear()
                WriteToLog("UserSide module license required! Changes will not be sent to the devices!", True)
            End If
        Catch ex As Exception
            ' An error outside the per-entry Try stops this drain; whatever remains queued is
            ' handled on a later pass of Go.
            ErrorToLog(ex, , False)
        End Try
    End Sub


End Class
End Namespace
