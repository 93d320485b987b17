' Server-side command handlers that read and write the administrator settings for several TV
' service integrations in the shared MyParams object. Each handler first requires a non-null
' cashier holding the Administration permission. The SET handlers read positional fields from the
' command array into MyParams and rebuild the matching name/ID base list. Most also renumber
' service GUIDs across every user's current services and scheduled payments, then reset the
' provider's last-refresh time and call WriteWEBConfig(True). The GET handlers send the stored
' values back as a SET command, followed by a WAITER reply carrying the request token from
' MyCommand(1).
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Field layout: 1 enable flag, 2 host, 3 by-client flag, 4 FIO flag, 5 logs flag, 6 base list,
    ''' 7 service remap list, 8 login, 9 password. Nothing is sent back to the terminal, whether it
    ''' succeeds or fails. If an index is missing or CBool gets text it cannot convert, the fields
    ''' already assigned keep their new values and WriteWEBConfig is not reached.
    ''' </summary>
    Friend Sub Service_SET_TV_IPTVPORTAL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Snd As New Text.StringBuilder
                    With MyParams
                        ' CBool accepts "True"/"False" or numeric text, where any non-zero number
                        ' gives True.
                        .UseIPTVPORTAL = CBool(MyCommand(1)) : .IPTVPORTAL_Host = MyCommand(2)
                        .IPTVPORTAL_By_Client = CBool(MyCommand(3)) : .IPTVPORTAL_NeedFIO = CBool(MyCommand(4)) : .IPTVPORTAL_Logs = CBool(MyCommand(5))
                        ' The list is cleared before parsing, so the command replaces the whole
                        ' stored base rather than merging into it.
                        .IPTVPORTAL_Base.Clear()
                        ' Entries have the form "Name~ID" joined by "^". For "News~5^Sport~x^",
                        ' News is added; Sport is skipped because its ID is not numeric; the
                        ' trailing empty entry has no "~" and is skipped.
                        Dim Arr() As String = MyCommand(6).Split("^"c)
                        For Each Line In Arr
                            Dim WT() As String = Line.Split("~"c)
                            If WT.Length > 1 Then
                                If IsNumeric(WT(1)) Then
                                    Dim MTB As New Settings.TrinitYBaseInfo(WT(0), WT(1))
                                    If Not IsNothing(MTB) Then MyParams.IPTVPORTAL_Base.Add(MTB)
                                End If
                            End If
                        Next
                        .IPTVPORTAL_Login = MyCommand(8) : .IPTVPORTAL_Password = MyCommand(9)
                        ' Each remap entry is "old~new" in numbers. Both parts get the fixed text
                        ' prefix before CLng, so "12~40" looks up 12850712 and moves it to
                        ' 12850740. Entries with a non-numeric part or no "~" are ignored.
                        Dim ArrSRV() As String = MyCommand(7).Split("^"c)
                        For Each LineSRV In ArrSRV
                            Dim MTB() As String = LineSRV.Split("~"c)
                            If MTB.Length > 1 Then
                                If IsNumeric(MTB(0)) And IsNumeric(MTB(1)) Then
                                    Dim CI As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng("128507" & MTB(0)))
                                    If Not IsNothing(CI) Then
                                        ' The old GUID is captured before CI.GUID is overwritten
                                        ' below, so users still pointing at the old value can be
                                        ' matched.
                                        Dim DstGUID As Int64 = CI.GUID
                                        Dim NewGUID As Int64 = CLng("128507" & MTB(1))
                                        ' Every user is scanned. Any current service or scheduled
                                        ' payment whose DstGUID equals the old GUID is repointed,
                                        ' so billing links stay attached to the renumbered
                                        ' service. Null entries are skipped.
                                        For Cx As Integer = UsersArray.Count - 1 To 0 Step -1
                                            With UsersArray(Cx)
                                                For i As Integer = .Billing.CurServices.Count - 1 To 0 Step -1
                                                    Dim CS As CurServiceInfo = .Billing.CurServices(i)
                                                    If Not IsNothing(CS) Then
                                                        If CS.DstGUID = DstGUID Then CS.DstGUID = NewGUID
                                                    End If
                                                Next
                                                For i As Integer = .Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                    Dim SP As User.BillingInfo.ScheduledPayingInfo = .Billing.ScheduledPaying(i)
                                                    If Not IsNothing(SP) Then
                                                        If SP.DstGUID = DstGUID Then SP.DstGUID = NewGUID
                                                    End If
                                                Next
                                            End With
                                        Next
                                        ' The service's own GUID is changed only after all user
                                        ' references are moved.
                                        CI.GUID = NewGUID
                                    End If
                                End If
                            End If
                        Next
                        ' Setting the last refresh time to the earliest possible date makes any
                        ' later comparison against it see the oldest possible time.
                        .LastIPTVPORTAL_TVRef = Date.MinValue
                        ' Called once, after all fields, the base list and the remaps have been
                        ' applied.
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception : ErrorToLog(ex, "", True, False, False) : End Try
    End Sub


    ''' <summary>
    ''' Same flow as the IPTVPORTAL setter, but remap GUIDs use the prefix "128509". Fields 10 and
    ''' 11 carry the partner region and partner ID, and the base list entries are not checked for a
    ''' numeric ID.
    ''' </summary>
    Friend Sub Service_SET_TV_WINK_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Snd As New Text.StringBuilder
                    With MyParams
                        .UseWink = CBool(MyCommand(1)) : .Wink_URL = MyCommand(2)
                        ' The base list is cleared here, before parsing, so the command fully
                        ' replaces it.
                        .Wink_By_Client = CBool(MyCommand(3)) : .Wink_NeedFIO = CBool(MyCommand(4)) : .Wink_Logs = CBool(MyCommand(5)) : .Wink_Base.Clear()
                        Dim Arr() As String = MyCommand(6).Split("^"c)
                        For Each Line In Arr
                            Dim WT() As String = Line.Split("~"c)
                            If WT.Length > 1 Then
                                ' Unlike the other setters, any entry containing "~" is added, so
                                ' "Sport~x" is stored with its text ID.
                                Dim MTB As New Settings.TrinitYBaseInfo(WT(0), WT(1))
                                If Not IsNothing(MTB) Then MyParams.Wink_Base.Add(MTB)
                            End If
                        Next
                        ' Login, password and partner fields sit after the remap list, at indexes
                        ' 8 to 11, while the remap list itself is read from index 7 below.
                        .Wink_User = MyCommand(8) : .Wink_Pass = MyCommand(9) : .Wink_PartnerRegionId = MyCommand(10) : .Wink_PartnerID = MyCommand(11)
                        Dim ArrSRV() As String = MyCommand(7).Split("^"c)
                        For Each LineSRV In ArrSRV
                            Dim MTB() As String = LineSRV.Split("~"c)
                            If MTB.Length > 1 Then
                                If IsNumeric(MTB(0)) And IsNumeric(MTB(1)) Then
                                    ' Example: "3~9" looks up 1285093 and renumbers it to 1285099.
                                    Dim CI As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng("128509" & MTB(0)))
                                    If Not IsNothing(CI) Then
                                        Dim DstGUID As Int64 = CI.GUID
                                        Dim NewGUID As Int64 = CLng("128509" & MTB(1))
                                        For Cx As Integer = UsersArray.Count - 1 To 0 Step -1
                                            With UsersArray(Cx)
                                                For i As Integer = .Billing.CurServices.Count - 1 To 0 Step -1
                                                    Dim CS As CurServiceInfo = .Billing.CurServices(i)
                                                    If Not IsNothing(CS) Then
                                                        If CS.DstGUID = DstGUID Then CS.DstGUID = NewGUID
                                                    End If
                                                Next
                                                For i As Integer = .Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                    Dim SP As User.BillingInfo.ScheduledPayingInfo = .Billing.ScheduledPaying(i)
                                                    If Not IsNothing(SP) Then
                                                        If SP.DstGUID = DstGUID Then SP.DstGUID = NewGUID
                                                    End If
                                                Next
                                            End With
                                        Next
                                        CI.GUID = NewGUID
                                    End If
                                End If
                            End If
                        Next
                        ' Resetting the Wink refresh time works the same way as the IPTVPORTAL
                        ' reset above.
                        .LastWink_TVRef = Date.MinValue
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception : ErrorToLog(ex, "", True, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Replies only when the cashier has Administration permission; otherwise nothing is sent. The
    ''' Prosto fields go out in this order: enable, login, password, by-client, FIO, base list,
    ''' logs.
    ''' </summary>
    Friend Sub Service_GET_TV_PROSTO_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Snd As New Text.StringBuilder
                    With MyParams
                        Dim ProstoBase As New Text.StringBuilder
                        ' Each base entry is written as "Name~ID^", leaving a trailing "^". When a
                        ' setter splits this text, the final empty piece has no "~" and is
                        ' dropped.
                        For i As Integer = 0 To .ProstoBase.Count - 1
                            With .ProstoBase(i)
                                ProstoBase.Append(.Name & "~" & .ID & "^")
                            End With
                        Next
                        AddArgsToString(Snd, {Int(.UseProstoTV), .ProstoTV_Login, .ProstoTV_Password, Int(.ProstoTV_By_Client), Int(.ProstoTVNeedFIO), ProstoBase.ToString, Int(.Prosto_Logs)})
                        SBG.Send(ConnectedTerminal, "SET_TV_PROSTO_PARAMS", {Snd.ToString})
                        ' MyCommand(1) is the caller's token, echoed back so the terminal can
                        ' match this reply to its request.
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                    End With
                End If
            End If
        Catch ex As Exception : SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}) : ErrorToLog(ex, "", False, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Field layout: 1 enable, 2 login, 3 password, 4 by-client, 5 FIO, 6 base list, 7 service
    ''' remap list, 8 logs. Remapped GUIDs use the prefix "128504".
    ''' </summary>
    Friend Sub Service_SET_TV_PROSTO_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Snd As New Text.StringBuilder
                    With MyParams
                        ' Failures are only logged and no WAITER reply is sent, so the terminal
                        ' gets no error notice from this handler.
                        .UseProstoTV = CBool(MyCommand(1)) : .ProstoTV_Login = MyCommand(2) : .ProstoTV_Password = MyCommand(3)
                        .ProstoTV_By_Client = CBool(MyCommand(4)) : .ProstoTVNeedFIO = CBool(MyCommand(5)) : .Prosto_Logs = CBool(MyCommand(8))
                        MyParams.ProstoBase.Clear()
                        Dim Arr() As String = MyCommand(6).Split("^"c)
                        For Each Line In Arr
                            Dim WT() As String = Line.Split("~"c)
                            If WT.Length > 1 Then
                                ' Base entries whose ID is not numeric are dropped.
                                If IsNumeric(WT(1)) Then
                                    Dim MTB As New Settings.TrinitYBaseInfo(WT(0), WT(1))
                                    If Not IsNothing(MTB) Then MyParams.ProstoBase.Add(MTB)
                                End If
                            End If
                        Next
                        Dim ArrSRV() As String = MyCommand(7).Split("^"c)
                        For Each LineSRV In ArrSRV
                            Dim MTB() As String = LineSRV.Split("~"c)
                            If MTB.Length > 1 Then
                                If IsNumeric(MTB(0)) And IsNumeric(MTB(1)) Then
                                    ' Example: "7~8" looks up 1285047 and renumbers it to 1285048.
                                    Dim CI As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng("128504" & MTB(0)))
                                    If Not IsNothing(CI) Then
                                        Dim DstGUID As Int64 = CI.GUID
                                        Dim NewGUID As Int64 = CLng("128504" & MTB(1))
                                        For Cx As Integer = UsersArray.Count - 1 To 0 Step -1
                                            With UsersArray(Cx)
                                                For i As Integer = .Billing.CurServices.Count - 1 To 0 Step -1
                                                    Dim CS As CurServiceInfo = .Billing.CurServices(i)
                                                    If Not IsNothing(CS) Then
                                                        If CS.DstGUID = DstGUID Then CS.DstGUID = NewGUID
                                                    End If
                                                Next
                                                For i As Integer = .Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                    Dim SP As User.BillingInfo.ScheduledPayingInfo = .Billing.ScheduledPaying(i)
                                                    If Not IsNothing(SP) Then
                                                        If SP.DstGUID = DstGUID Then SP.DstGUID = NewGUID
                                                    End If
                                                Next
                                            End With
                                        Next
                                        CI.GUID = NewGUID
                                    End If
                                End If
                            End If
                        Next
                        ' Resetting the Prosto refresh time works the same way as the IPTVPORTAL
                        ' reset above.
                        .LastProstoTVRef = Date.MinValue
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception : ErrorToLog(ex, "", True, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Fields: 1 enable, 2 token, 3 by-client, 4 FIO, 5 login option (an integer), 6 logs. There is
    ''' no base list or GUID remap for this provider.
    ''' </summary>
    Friend Sub Service_SET_TV_24H_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Snd As New Text.StringBuilder
                    With MyParams
                        ' This must be evaluated before Use24hTV is overwritten on the next line.
                        ' The refresh flag becomes True only when the enable value changes; for
                        ' example, stored True with command "False" gives Not (True = False),
                        ' which is True.
                        MyParams.Refresh_TV24h_Services = Not (.Use24hTV = CBool(MyCommand(1)))
                        .Use24hTV = CBool(MyCommand(1)) : .TV24h_Token = MyCommand(2)
                        .TV24h_By_Client = CBool(MyCommand(3)) : .TV24hNeedFIO = CBool(MyCommand(4)) : .TV24hLoginOption = CInt(MyCommand(5)) : .Logs24hTV = CBool(MyCommand(6))
                        ' Clearing both MD5 values and the refresh time means none of the
                        ' previously stored fingerprints survive the settings change.
                        .LastTV24hRef = Date.MinValue : .TV24hChannelsMD5 = "" : .TV24hSubscriptionsMD5 = ""
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception : ErrorToLog(ex, "", True, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Requests a refresh without changing any settings. It sets the refresh flag and resets the
    ''' last refresh time, and sends nothing back.
    ''' </summary>
    Friend Sub Service_REFRESH_TV_24H_CHANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.Refresh_TV24h_Services = True : MyParams.LastTV24hRef = Date.MinValue
                End If
            End If
        Catch ex As Exception : ErrorToLog(ex, "", True, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Sends the 24h settings in the same order the setter reads them, with the login option as
    ''' plain text.
    ''' </summary>
    Friend Sub Service_GET_TV_24H_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Snd As New Text.StringBuilder
                    With MyParams
                        AddArgsToString(Snd, {Int(.Use24hTV), .TV24h_Token, Int(.TV24h_By_Client), Int(.TV24hNeedFIO), CStr(.TV24hLoginOption), Int(.Logs24hTV)})
                        SBG.Send(ConnectedTerminal, "SET_TV_24H_PARAMS", {Snd.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                    End With
                End If
            End If
        Catch ex As Exception : SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}) : ErrorToLog(ex, "", True, False, False) : End Try
    End Sub

End Module
End Namespace
