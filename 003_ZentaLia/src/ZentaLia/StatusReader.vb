' Performs periodic status upkeep over the in-memory user list. Go runs three passes in a fixed
' order, and only once parameters are initialized. CheckONStatuses recomputes each user's on/off
' state and billing day counters, SyncActionStack copies queued actions to every MTik object, and
' AutoAddToGroup assigns groups by IP range. Between calls the class keeps the time of the last
' group pass and a first-run flag, which the status pass clears when it finishes. Database changes
' are not executed here; they are queued through AddToSQLStack.
Namespace ZentaLia
    Class StatusReader
        ''' <summary>
        ''' Starts as Nothing, the minimum date, so the first AutoAddToGroup call always passes the
        ''' 30-second check.
        ''' </summary>
        Private PrevAddToGroups As Date = Nothing
        ''' <summary>
        ''' True only during the first CheckONStatuses pass; each user's ChangeStateNoCreateAction
        ''' is set from it.
        ''' </summary>
        Private FirstRun As Boolean = True
        Sub New()

        End Sub
        Friend Sub Go()
            On Error Resume Next
            If MyParams.Initialized Then
                CheckONStatuses()
                SyncActionStack()
                AutoAddToGroup()
            End If
        End Sub
        Friend Sub AutoAddToGroup()
            On Error Resume Next

            ' Limits the group pass to once per 30 seconds; the timestamp is updated before the
            ' work starts.
            Dim Span2 As TimeSpan = Now - PrevAddToGroups
            If Span2.TotalSeconds < 30.0 Then Exit Sub
            PrevAddToGroups = Now

            ' Every IP of every user is tested against every auto-add range of every group. Each
            ' match overwrites Billing.Group, so when several groups match, the last matching
            ' group in MyParams.Groups wins.
            For CurrUserNum As Integer = 0 To UsersArray.Count - 1
                For CurrentIPIndex As Integer = 0 To UsersArray(CurrUserNum).Autorize.IP_MAC.Count - 1
                    Dim CurrIP As String = ""
                    CurrIP = UsersArray(CurrUserNum).Autorize.IP_MAC(CurrentIPIndex).IP

                    For Each GroupObj As Settings.GroupInfo In MyParams.Groups
                        For Each IPRange As IPRange In GroupObj.AutoAddRanges
                            If GroupObj.AutoAdd And GroupObj.Name.Length > 0 And GroupObj.AddOnlyOnCreate = False Then
                                If IPRange.StartIP.Length > 6 And IPRange.StopIP.Length > 6 Then


                                    Dim SIParr() As String = Split(IPRange.StartIP, ".")
                                    Dim StartIPi As Long = 0

                                    If SIParr.Length >= 4 Then
                                        StartIPi = CDbl(SIParr(0)) * 16777216 + CDbl(SIParr(1)) * 65536 + CDbl(SIParr(2)) * 256 + CDbl(SIParr(3))
                                        SIParr = Split(IPRange.StopIP, ".")
                                        Dim StopIPi As Long = 0
                                        If SIParr.Length >= 4 Then
                                            StopIPi = CDbl(SIParr(0)) * 16777216 + CDbl(SIParr(1)) * 65536 + CDbl(SIParr(2)) * 256 + CDbl(SIParr(3))

                                            Dim CUIP As String() = Split(CurrIP, ".")
                                            Dim CIPNum As Long = 0

                                            ' This Continue For moves on to the next IPRange, the
                                            ' innermost loop.
                                            If CUIP.Length < 4 Then Continue For
                                            ' Only the fourth part of the user's IP is tested with
                                            ' IsNumeric before conversion.
                                            If IsNumeric(CUIP(3)) Then
                                                CIPNum = CDbl(CUIP(0)) * 16777216 + CDbl(CUIP(1)) * 65536 + CDbl(CUIP(2)) * 256 + CDbl(CUIP(3))

                                                ' The range is inclusive at both ends.
                                                If CIPNum >= StartIPi And CIPNum <= StopIPi Then
                                                    UsersArray(CurrUserNum).Billing.Group = GroupObj
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            Next
        End Sub
        Friend Sub CheckONStatuses()
            On Error Resume Next
            ' Block tariffs are looked up once per connect param before the user loop, indexed by
            ' param index, so the per-user scan reads from this array.
            Dim BlockTarifInfoA() As Settings.TarifInfo
            ReDim BlockTarifInfoA(MyParams.ConnectParams.Count - 1)
            For ParamIndex As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                BlockTarifInfoA(ParamIndex) = FindBlockTarif(ParamIndex)
            Next

            Dim StatusON As Boolean
            Dim UserStopDate As Date
            Dim UserStartDate As Date
            Dim EndDate As Date = Now.AddYears(333)
            For CurrUserNum As Integer = UsersArray.Count - 1 To 0 Step -1
                Dim CurrUser As User = UsersArray(CurrUserNum)
                ProcessStopDate(CurrUser)

                CurrUser.Billing.ChangeStateNoCreateAction = FirstRun
                ' -999999 marks a credit not yet seen; the first time, the value is only stored
                ' and no row is written.
                If CurrUser.Billing.PrevMyCredit = -999999 Then
                    CurrUser.Billing.PrevMyCredit = CurrUser.Billing.MyCredit
                Else
                    ' Compares the credit rounded to two decimals, away from zero. For example,
                    ' 10.001 and 10.004 both give 10.00, so no row is written, while 10.005 gives
                    ' 10.01 and counts as a change.
                    If Math.Round(CurrUser.Billing.MyCredit, 2, MidpointRounding.AwayFromZero) <> Math.Round(CurrUser.Billing.PrevMyCredit, 2, MidpointRounding.AwayFromZero) Then
                        Dim MyCreditStr As String = ""
                        ' The comma is replaced so the value is written with a dot whatever the
                        ' culture's decimal separator.
                        MyCreditStr = CStr(Math.Round(CurrUser.Billing.MyCredit, 2, MidpointRounding.AwayFromZero)).Replace(",", ".")
                        ' Queues a moneys row with cash 0 and action id 97, carrying the new
                        ' credit, the current balance and the tariff GUID, timed 3 seconds ahead
                        ' of now. Backslashes and single quotes in the currency name and login are
                        ' escaped first. PrevMyCredit is then updated so the same change is logged
                        ' once.
                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES (" & "'" & CurrUser.Autorize.ShortGUID & "','" & DateToUNIXtime(Now.AddSeconds(3)) & "', '0','" & MyParams.CurrencyName.Replace("\", "\\").Replace("'", "\'") & "','" & String.Format(Strings(1194), MyCreditStr) & " " & MyParams.CurrencyName.Replace("\", "\\").Replace("'", "\'") & "','" & CStr(Math.Round(CurrUser.Billing.Money, 2, MidpointRounding.AwayFromZero)).Replace(",", ".") & "','" & Replace(Replace(CurrUser.Autorize.Login, "\", "\\"), "'", "\'") & "',97, '" & CurrUser.Billing.Tarif.GUID & "', 0, '0','',0);", True)
                        CurrUser.Billing.PrevMyCredit = CurrUser.Billing.MyCredit
                    End If
                End If
                ' TIUser accounts skip all remaining steps for this pass unless TISyncDirection is
                ' set.
                If CurrUser.Billing.TIUser And Not MyParams.BillParams.TISyncDirection Then
                    Continue For
                End If
                Dim BlockTarifInfo As Settings.TarifInfo

                ' The scan stops at the first linked connect param with AfterPayGetOutFromBlockTariff
                ' set whose block tariff the user is on, or that has no block tariff.
                For ParamIndex As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    If MyParams.ConnectParams(ParamIndex).AfterPayGetOutFromBlockTariff Then
                        If CurrUser.Billing.LinkedToTik2(ParamIndex, False) Then
                            BlockTarifInfo = BlockTarifInfoA(ParamIndex)
                            If IsNothing(BlockTarifInfo) = False Then
                                If CurrUser.Billing.Tarif.GUID = BlockTarifInfo.GUID Then
                                    Dim NewTarif As Settings.TarifInfo
                                    Dim PersonalFee As Single

                                    ' The user returns to the tariff stored in _PrevTarifGUID only
                                    ' if it differs from the current one and Money minus the
                                    ' personal fee exceeds -MyCredit. For example, Money 20, fee
                                    ' 30 and credit 15 give -10 > -15, so the user switches; with
                                    ' credit 5, -10 > -5 fails and the user stays.
                                    NewTarif = FindTarifIndexFromGUID(CurrUser.Billing._PrevTarifGUID)
                                    If IsNothing(NewTarif) = False Then
                                        PersonalFee = GetPersonalFeeSize(CurrUser, NewTarif)(0)
                                        If NewTarif.GUID <> CurrUser.Billing.Tarif.GUID Then
                                            If CurrUser.Billing.Money - PersonalFee > -CurrUser.Billing.MyCredit Then
                                                ' The initiator code 2 is set before SetTarif is
                                                ' called.
                                                CurrUser.Billing.ChangeTariffInitiator = 2
                                                CurrUser.Billing.SetTarif(NewTarif.Name, False, False)
                                                Exit For
                                            End If
                                        End If
                                    End If
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        End If
                    End If
                Next
                UserStopDate = Today.AddYears(333)
                UserStartDate = Today.AddYears(-333)

                EndDate = Today.AddYears(333)
                If IsDate(CurrUser.Autorize.Date1) Then UserStartDate = CurrUser.Autorize.Date1
                If IsDate(CurrUser.Autorize.Date2) Then UserStopDate = CurrUser.Autorize.Date2

                ' Element (1) of the GetUserStatusON_NEW result is taken as the raw on/off status.
                StatusON = BillingCore.GetUserStatusON_NEW(UsersArray(CurrUserNum), Now)(1)
                Dim BlockWithoutAgent As Boolean = False
                ' A group with a name takes precedence over the tariff for the BlockWithoutAgent
                ' setting.
                If CurrUser.Billing.Group.Name.Length > 0 Then
                    BlockWithoutAgent = CurrUser.Billing.Group.BlockWithoutAgent
                ElseIf CurrUser.Billing.Tarif.Name.Length > 0 Then
                    BlockWithoutAgent = CurrUser.Billing.Tarif.BlockWithoutAgent
                End If
                CurrUser.Billing.StatusON2 = StatusON
                ' StatusON2 keeps the raw status; StatusON is forced False when BlockWithoutAgent
                ' applies and no agent is connected.
                CurrUser.Billing.StatusON = IIf(CurrUser.ActiveState.ConnectedAgent = False And BlockWithoutAgent, False, StatusON)
                If Not MyParams.Initialized Then Continue For
                If Not CurrUser.Billing.StatusON Then
                    ' A StopedDate in the future is pulled back to now, and the user skips the day
                    ' counters and the message hand-off for this pass.
                    If CurrUser.Billing.StopedDate > Now Then
                        CurrUser.Billing.StopedDate = Now
                        Continue For
                    End If
                    ' CurrMonthOnNegativeBallance holds the last day already counted, and each new
                    ' day adds the gap. For example, a date 3 days back adds 3 and moves to today.
                    ' Nothing is set to yesterday first, so the count grows by 1. A future date
                    ' resets the count to 0.
                    If CurrUser.Billing.CurrMonthOnNegativeBallance < Today Then
                        If CurrUser.Billing.CurrMonthOnNegativeBallance = Nothing Then CurrUser.Billing.CurrMonthOnNegativeBallance = Today.AddDays(-1)
                        Dim Span2 As TimeSpan = Today - CurrUser.Billing.CurrMonthOnNegativeBallance
                        Dim SpanDays As Integer = CInt(Span2.TotalDays)
                        If SpanDays > 0 Then
                            CurrUser.Billing.DaysInLastMonthWithNegativeBallance += SpanDays
                        End If
                        CurrUser.Billing.CurrMonthOnNegativeBallance = Today
                    ElseIf CurrUser.Billing.CurrMonthOnNegativeBallance > Today Then
                        CurrUser.Billing.CurrMonthOnNegativeBallance = Today
                        CurrUser.Billing.DaysInLastMonthWithNegativeBallance = 0
                    End If
                    ' The same day counting applies to reservations, but only when
                    ' ReservingParentGUID exceeds 10000; a future date resets the date but not the
                    ' count.
                    If CurrUser.Billing.ReservingParentGUID > 10000 Then
                        If CurrUser.Billing.CurrMonthOnReservation < Today Then
                            If CurrUser.Billing.CurrMonthOnReservation = Nothing Then CurrUser.Billing.CurrMonthOnReservation = Today.AddDays(-1)
                            CurrUser.Billing.DaysInLastMonthWithReservation += (Today - CurrUser.Billing.CurrMonthOnReservation).TotalDays
                            CurrUser.Billing.CurrMonthOnReservation = Today
                        ElseIf CurrUser.Billing.CurrMonthOnReservation > Today Then
                            CurrUser.Billing.CurrMonthOnReservation = Today
                        End If
                    End If
                Else
                    ' While the user is on, both marker dates follow today, so a later off period
                    ' is counted from that day.
                    CurrUser.Billing.CurrMonthOnNegativeBallance = Today
                    CurrUser.Billing.CurrMonthOnReservation = Today
                End If
                ' Pending messages go to the connected agent client with the same ShortGUID, and
                ' the list is cleared so they are not sent twice. With no such client, they stay
                ' queued for a later pass.
                If CurrUser.ActiveState.MSGtoSend.Count > 0 Then
                    For CI As Integer = 0 To Agent.ConnectedClients.Count - 1
                        If Agent.ConnectedClients(CI).Usr.Autorize.ShortGUID = CurrUser.Autorize.ShortGUID Then
                            Agent.ConnectedClients(CI).MSGtoSend.AddRange(CurrUser.ActiveState.MSGtoSend)
                            CurrUser.ActiveState.MSGtoSend.Clear()
                        End If
                    Next
                End If
            Next
            ' Walks backward so RemoveAt does not shift unvisited entries. Removed users are kept
            ' for 30 days after RemovedDate, then a delete from users_list is queued and the entry
            ' is dropped. A future RemovedDate is first pulled back to now.
            For RemoveUserIndex As Integer = MyParams.RemovedUsers.Count - 1 To 0 Step -1
                If MyParams.RemovedUsers(RemoveUserIndex).Billing.RemovedDate > Now Then
                    MyParams.RemovedUsers(RemoveUserIndex).Billing.RemovedDate = Now
                End If
                Dim Span2 As TimeSpan = Now - MyParams.RemovedUsers(RemoveUserIndex).Billing.RemovedDate
                If Span2.TotalDays > 30.0 Then
                    AddToSQLStack("DELETE from `users_list` WHERE `shortguid`=" & MyParams.RemovedUsers(RemoveUserIndex).Autorize.ShortGUID & ";", True)
                    MyParams.RemovedUsers.RemoveAt(RemoveUserIndex)
                End If
            Next
            ' Both flags are cleared only after the whole pass, so every user in the first pass
            ' sees FirstRun as True.
            FirstRun = False
            GlobalFirstRun = False
        End Sub
        <STAThread()> _
        Friend Sub SyncActionStack()
            On Error Resume Next
            If MyParams.ActionStack.Count > 0 Then
                ' Works on a snapshot and then removes exactly that many entries from the front,
                ' so actions appended meanwhile stay queued for the next call. The snapshot is
                ' removed even when there are no MTik objects.
                Dim ActionStackCopy As New List(Of String)
                ActionStackCopy.AddRange(MyParams.ActionStack)
                Dim RemoveIpCash As Boolean = False
                For MI As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    For AI As Integer = 0 To ActionStackCopy.Count - 1
                        ' "REFRESH_IP_CASH=" is not broadcast to all MTik objects.
                        If ActionStackCopy(AI) <> "REFRESH_IP_CASH=" Then
                            MyParams.MTikObjects(MI).ActionStack.Add(ActionStackCopy(AI))
                        Else
                            RemoveIpCash = True
                        End If

                    Next
                Next
                MyParams.ActionStack.RemoveRange(0, ActionStackCopy.Count)
                If RemoveIpCash Then
                    ' The refresh goes only to the first object with LastConnectState set,
                    ' scanning from the last index; if none is connected, it is dropped.
                    For MI As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        If MyParams.MTikObjects(MI).LastConnectState Then
                            MyParams.MTikObjects(MI).ActionStack.Add("REFRESH_IP_CASH=")
                            Exit For
                        End If
                    Next
                End If
                ActionStackCopy.Clear()
                ActionStackCopy = Nothing
            End If
        End Sub
    End Class
End Namespace
