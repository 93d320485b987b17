' Keeps per-router state for user groups and IP/MAC entries and turns changes in that state into
' queued router commands or SQL rows. Changing a group's SetRx or SetTx looks up the queue-tree ID
' stored for each synced router and queues a /queue/tree/set through AddToActionStack; those IDs
' sit in two lists keyed by router connection GUID and kept by the Get/Set helper pairs.
' IP_MAC_Info holds similar per-router lists, speed and traffic counters, and setters with side
' effects: a speed change stamps the parent's LastSpeedChanged, clearing PPP_Uptime can log an
' offline row, and a new caller ID can recheck PPP users and be logged. ProcessChangeIP saves a
' new address, refreshes address lists, then for each linked router adds drop-lan entries and
' queues removal of active PPP sessions. Router commands are built word by word with ReturnWithLen
' and end with a null char.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Text
Imports MO = MikroBILL.MyObjects
Namespace ZentaLia
Partial Class Settings

Partial Friend Class GroupInfo
    ''' <summary>
    ''' Download limit for the group; setting a new value pushes it to every router that already has
    ''' a download queue-tree entry for this group.
    ''' </summary>
    Public Property SetRx As Long
        Get
            Return _SetRx
        End Get
        Set(value As Long)
            ' Assigning the current value sends nothing; the field is still stored at the end even
            ' when no router received a command.
            If value <> _SetRx Then
                ' Routers with no connection, or whose first sync has not finished, are skipped
                ' and get the new limit only through a later sync.
                For i = (MyParams.MTikObjects.Count - 1) To 0 Step -1
                    Dim tt = MyParams.MTikObjects(i)
                    Dim con = tt.MyConnection
                    If IsNothing(con) = False Then
                        If con.FirstSyncProcessed = True Then
                            ' Tree IDs are keyed by the router connection's GUID, passed as the
                            ' TikName argument.
                            Dim id = GetDownloadTreeID(tt.MyConnection.GUID)
                            ' An empty ID means no queue-tree entry is known for this router, so
                            ' there is nothing to set.
                            If id.Length > 0 Then
                                Dim cmd As New Text.StringBuilder
                                ' Zero is not sent as zero but as a fixed max-limit of 100000000;
                                ' any other value is scaled, so 512 becomes 512 times
                                ' MyParams.Kbit_Size.
                                Dim setval As Long = If(value = 0, 100000000, value * MyParams.Kbit_Size)
                                cmd.Append(ReturnWithLen("/queue/tree/set"))
                                cmd.Append(ReturnWithLen("=max-limit=" & setval))
                                cmd.Append(ReturnWithLen("=numbers=" & id))
                                ' The null char goes only after the last word, closing the whole
                                ' command.
                                cmd.Append(ReturnWithLen("=parent=MikroBILL_Download") + vbNullChar)
                                ' A Change action with no target object: the command text carries
                                ' everything the router needs.
                                Dim action As New DelayedAction2(cmd, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, "")
                                AddToActionStack(action, MyParams.MTikObjects(i))
                            End If
                        End If
                    End If
                Next
            End If
            _SetRx = value
        End Set
    End Property
    ''' <summary>
    ''' Same flow as SetRx, but uses the upload tree ID and the MikroBILL_Upload parent.
    ''' </summary>
    Public Property SetTx As Long
        Get
            Return _SetTx
        End Get
        Set(value As Long)
            If value <> _SetTx Then
                For i = (MyParams.MTikObjects.Count - 1) To 0 Step -1
                    Dim tt = MyParams.MTikObjects(i)
                    Dim con = tt.MyConnection
                    If IsNothing(con) = False Then
                        If con.FirstSyncProcessed = True Then
                            Dim id = GetUploadTreeID(con.GUID)
                            If id.Length > 0 Then
                                Dim cmd As New Text.StringBuilder
                                Dim setval As Long = If(value = 0, 100000000, value * MyParams.Kbit_Size)
                                cmd.Append(ReturnWithLen("/queue/tree/set"))
                                cmd.Append(ReturnWithLen("=max-limit=" & setval))
                                cmd.Append(ReturnWithLen("=numbers=" & id))
                                cmd.Append(ReturnWithLen("=parent=MikroBILL_Upload") + vbNullChar)
                                Dim action As New DelayedAction2(cmd, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change, False, "")
                                AddToActionStack(action, MyParams.MTikObjects(i))
                            End If
                        End If
                    End If
                Next
            End If
            _SetTx = value
        End Set
    End Property
    ''' <summary>
    ''' Scans from the end, so with duplicate keys the last-added entry wins; returns an empty
    ''' string when the router has no entry.
    ''' </summary>
    Friend Function GetDownloadTreeID(ByVal TikName As Long) As String
        For i As Short = (DownloadTreeIDs.Count - 1) To 0 Step -1
            If DownloadTreeIDs(i).TikName = TikName Then
                Return DownloadTreeIDs(i).ID
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Updates the matching entry, or removes it when ID is empty; with no match a new entry is
    ''' appended, even if ID is empty, in which case GetDownloadTreeID still returns an empty
    ''' string.
    ''' </summary>
    Friend Sub SetDownloadTreeID(ByVal ID As String, ByVal TikName As Long)
        For i As Short = (DownloadTreeIDs.Count - 1) To 0 Step -1
            If DownloadTreeIDs(i).TikName = TikName Then
                If ID.Length > 0 Then
                    DownloadTreeIDs(i).ID = ID
                Else
                    DownloadTreeIDs.RemoveAt(i)
                End If
                Exit Sub
            End If
        Next
        DownloadTreeIDs.Add(New IDsAndTiks4(ID, TikName))
    End Sub
    ''' <summary>
    ''' Upload counterpart of GetDownloadTreeID, with the same last-match-wins and empty-string
    ''' rules.
    ''' </summary>
    Friend Function GetUploadTreeID(ByVal TikName As Long) As String
        For i As Short = (UploadTreeIDs.Count - 1) To 0 Step -1
            If UploadTreeIDs(i).TikName = TikName Then
                Return UploadTreeIDs(i).ID
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Upload counterpart of SetDownloadTreeID: empty ID removes, no match appends.
    ''' </summary>
    Friend Sub SetUploadTreeID(ByVal ID As String, ByVal TikName As Long)
        For i As Short = (UploadTreeIDs.Count - 1) To 0 Step -1
            If UploadTreeIDs(i).TikName = TikName Then
                If ID.Length > 0 Then
                    UploadTreeIDs(i).ID = ID
                Else
                    UploadTreeIDs.RemoveAt(i)
                End If

                Exit Sub
            End If
        Next
        UploadTreeIDs.Add(New IDsAndTiks4(ID, TikName))
    End Sub
    ''' <summary>
    ''' Runs the parameterless constructor first so all lists and defaults exist before the fields
    ''' are set.
    ''' </summary>
    Public Sub New(ByVal Name_ As String, ByVal GUID_ As Long, ByVal DefInterface_ As String, ByVal LinkedPoolGUID_ As Long, ByVal LinkedPoolGUID2_ As Long)
        Me.New()
        Me.Name = Name_
        ' A GUID below 10000 is not kept; a random 14-character string of digits is generated in
        ' its place.
        If GUID_ < 10000 Then
            _GUID = GetRandomString(14, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Else
            _GUID = GUID_
        End If
        DefInterface = DefInterface_
        LinkedPoolGUID = LinkedPoolGUID_
        LinkedPoolGUID2 = LinkedPoolGUID2_
    End Sub
    ''' <summary>
    ''' Empty texts, the reader's queue kinds, empty lists and limits: what the group reader and
    ''' writer, the client's SetGroup and the router sync use without a check.
    ''' </summary>
    Public Sub New()
        Name = ""
        DefInterface = "" : OutInterface2 = "" : _DHCP_Server = "" : ContractPreffix = "" : Information = ""
        TelnetOnCommands = "" : TelnetOffCommands = "" : PPPprofile = "" : PPPprofile2 = "" : LinkedQiwiBOX = ""
        UserManagerCustomer = "" : UserManagerProfile = "" : SQkind = "sfq" : TotalQueueType = "default-small"
        RADIUS_Attributes = New List(Of RADIUS_Attribute_Info)
        LinkedTiks = New List(Of Long)
        AutoAddRanges = New List(Of IPRange)
        DownloadTreeIDs = New List(Of IDsAndTiks4)
        UploadTreeIDs = New List(Of IDsAndTiks4)
        TimeBilling = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})
        MonthTrafLimits = New User.MonthLimits(0, Nothing, 0, 0, 0.0!, 0, 0, 8, False, 0, 0)
        DayTrafLimits = New User.DayLimits(0, Nothing, 0, 0, 0.0!, 0, 0, 8, False, 0, 0)
    End Sub
End Class
Partial Friend Class IP_MAC_Info
    ''' <summary>
    ''' Returns the stored flag for the router; no entry, or any exception (which is logged), yields
    ''' False.
    ''' </summary>
    Friend Function GetFindedPPP(ByVal TikName As Long) As Boolean
        Try
            For i As Short = (FindedPPPid.Count - 1) To 0 Step -1
                Dim tt = FindedPPPid(i)
                If IsNothing(tt) = False Then
                    If tt.TikName = TikName Then
                        Return tt.State
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Updates the existing flag for the router, otherwise appends a new entry; null items in the
    ''' list are skipped, not removed.
    ''' </summary>
    Friend Sub SetFindedPPP(ByVal State As Boolean, ByVal TikName As Long)
        Try
            Dim nn As IDsAndTiks5
            For i As Integer = FindedPPPid.Count - 1 To 0 Step -1
                Dim tt = FindedPPPid(i)
                If IsNothing(tt) = False Then
                    If tt.TikName = TikName Then
                        tt.State = State
                        Exit Sub
                    End If
                End If
            Next
            nn = New IDsAndTiks5(State, TikName)
            If IsNothing(nn) = False Then FindedPPPid.Add(nn)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the router has no entry or an exception occurs.
    ''' </summary>
    Friend Function GetInterfaceRecordID(ByVal TikName As Long) As String
        Try
            For i As Short = (InterfaceRecordIDs.Count - 1) To 0 Step -1
                Dim tt = InterfaceRecordIDs(i)
                If IsNothing(tt) = False Then
                    If tt.TikName = TikName Then Return tt.ID
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' On update, the default RecordIndex of -1 leaves the stored index unchanged; a new entry
    ''' stores the given index, -1 included.
    ''' </summary>
    Friend Sub SetInterfaceRecordID(ByVal ID As String, ByVal TikName As Long, Optional ByVal RecordIndex As Integer = -1)
        Try
            Dim nn As IDsAndTiks
            For i As Short = (InterfaceRecordIDs.Count - 1) To 0 Step -1
                Dim tt = InterfaceRecordIDs(i)
                If IsNothing(tt) = False Then
                    If tt.TikName = TikName Then
                        tt.ID = ID
                        If RecordIndex > -1 Then tt.Index = RecordIndex
                        Exit Sub
                    End If
                End If
            Next
            nn = New IDsAndTiks(ID, TikName, RecordIndex)
            If IsNothing(nn) = False Then
                InterfaceRecordIDs.Add(nn)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Property CreationDate As Date
    Friend ReadOnly Property RealIP As String
        Get
            Return _IP
        End Get
    End Property
    Private _CurRx As Integer
    Private _CurTx As Integer
    Friend PrevRx As Integer
    Friend PrevTx As Integer
    ''' <summary>
    ''' Parent must be set before the value changes, because the setter writes
    ''' Parent.Billing.LastSpeedChanged; equal values leave the timestamp alone.
    ''' </summary>
    Friend Property CurRx As Integer
        Get
            Return _CurRx
        End Get
        Set(value As Integer)
            If value <> _CurRx Then
                _CurRx = value
                Parent.Billing.LastSpeedChanged = Now
            End If
        End Set
    End Property
    Friend Property CurTx As Integer
        Get
            Return _CurTx
        End Get
        Set(value As Integer)
            If value <> _CurTx Then
                _CurTx = value
                Parent.Billing.LastSpeedChanged = Now
            End If
        End Set
    End Property
    Friend Property Traffic As Double
    Friend Property TrafficOut As Double
    ''' <summary>
    ''' Friend field, so code can write it directly and bypass the property.
    ''' </summary>
    Friend _CurDayTraffic As Double
    Friend Property CurDayTraffic As Double
        Get
            Return _CurDayTraffic
        End Get
        Set(value As Double)
            _CurDayTraffic = value
        End Set
    End Property
    Friend Property CurDayTrafficOut As Double
    Friend Property CurMonthTraffic As Double
    Friend Property CurMonthTrafficOut As Double
    Friend Property LastActiveTime As Date
        Get
            Return _LastActiveTime
        End Get
        Set(value As Date)
            _LastActiveTime = value
        End Set
    End Property
    ''' <summary>
    ''' Setting Date.MinValue over a non-empty uptime marks the end of a PPP session.
    ''' </summary>
    Friend Property PPP_Uptime As Date
        Get
            Return _PPP_Uptime
        End Get
        Set(value As Date)
            If value = Date.MinValue And _PPP_Uptime <> Date.MinValue Then
                If MyParams.SaveChangeOnOfflineStatus Then
                    ' The duration compares UTC now with the stored uptime, so the uptime is
                    ' expected in UTC; for example 10:00:00 to 10:05:30 UTC gives 330 seconds. The
                    ' row's own timestamp uses local time.
                    Dim secs As Integer = CInt((Now.ToUniversalTime - _PPP_Uptime).TotalSeconds)
                    AddToSQLStack("INSERT INTO `onoffline` VALUES ('" & Parent.Autorize.ShortGUID & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "', '0','" & EscapeString(Parent.Autorize.Login) & "', " & secs & ");", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                End If
            End If
            _PPP_Uptime = value
        End Set
    End Property
    Friend Property CallerID As String
        Get
            Return _CallerID
        End Get
        Set(value As String)
            ' Side effects run only after initialization and only for a non-empty value that
            ' differs from the current one; the field is assigned in every case. Once initialized,
            ' the value must not be Nothing, because its Length is read even when the comparison
            ' already fails.
            If MyParams.Initialized Then
                If _CallerID <> value And value.Length > 0 Then
                    If Parent.Billing.Tarif.UseCallerID Then
                        For i = (MyParams.MTikObjects.Count - 1) To 0 Step -1
                            Dim tt = MyParams.MTikObjects(i)
                            Dim con = tt.MyConnection
                            If IsNothing(con) = False Then
                                ' Rechecks the PPP user on each router the billing is linked to
                                ' through either LinkedToTik3 or LinkedToTik4.
                                If Parent.Billing.LinkedToTik3(con, False) Or Parent.Billing.LinkedToTik4(con, False) Then CheckPPPUserID(tt, False)
                            End If
                        Next
                    End If
                    If MyParams.UseCallerIDlogin Then AddToSQLStack(String.Format("INSERT INTO `users_caller_id` VALUES ({0},{1},{2},'{3}');", Parent.Autorize.ShortGUID, DateToUNIXtime(Now), Acc_index, EscapeString(value)), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                End If
            End If
            _CallerID = value
        End Set
    End Property
    Friend PPP_IP_INT As Integer
    Friend _IP_INT As Integer
    Friend Parent As User

    ''' <summary>
    ''' Does nothing before initialization, without a parent, or when the integer address is
    ''' unchanged; PrevIP_INT serves only that comparison.
    ''' </summary>
    Public Sub ProcessChangeIP(ByVal NewIP_INT As Integer, ByVal PrevIP_INT As Integer, ByVal PrevIP As String, ByVal NewIP_PoolGUID As Long)
        If MyParams.Initialized Then
            If IsNothing(Parent) Then Exit Sub
            If NewIP_INT = PrevIP_INT Then Exit Sub
            ' The second argument is True only when this entry is the first in the parent's IP_MAC
            ' list.
            SaveChangeIP(NewIP_INT, Parent.Autorize.IP_MAC.IndexOf(Me) = 0, NewIP_PoolGUID)
            RefreshAddressLists(False, False, False, False)
            For i = (MyParams.MTikObjects.Count - 1) To 0 Step -1
                Dim tt = MyParams.MTikObjects(i)
                Dim con = tt.MyConnection
                If IsNothing(con) = False Then
                    If Parent.Billing.LinkedToTik3(con, False) Then
                        ' Every IP/MAC entry of the parent is handled here, not just this one.
                        For j = (Parent.Autorize.IP_MAC.Count - 1) To 0 Step -1
                            Dim ipObj = Parent.Autorize.IP_MAC(j)
                            CheckDropLans(ipObj, tt)
                            ' Dial-in users are marked disconnected and lose their PPP IP, forcing
                            ' a new session with the new address.
                            If Parent.Autorize.DialIn Then
                                Parent.Billing.Connected = False
                                ipObj.Connected = False
                                ipObj.PPP_IP = ""
                            End If
                            Dim pppID = ipObj.GetPPPUsersID(tt.MyConnection.GUID)
                            ' Removal of an active PPP session is queued only when a PPP user ID
                            ' is known for this router.
                            If pppID.Length > 0 Then
                                Dim action As New DelayedAction2(Nothing, ipObj, DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                AddToActionStack(action, tt)
                            End If
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds the entry's IP_HALF to the MikroBill_All_Drop address list at most once per router,
    ''' only for a valid, non-white address with a positive IP_HALF_LONG.
    ''' </summary>
    Friend Sub CheckDropLans(ByVal IP_Obj As IP_MAC_Info, ByVal MTobj As MikroTikObjects)
        Try
            Dim con = MTobj.MyConnection
            If IsNothing(con) = False Then
                If IP_Obj.IsCorrectIP Then
                    If Not CheckIsWhiteIP(IP_Obj) Then
                        If IP_Obj.IP_HALF_LONG > 0 Then
                            If con.DropLans.IndexOf(IP_Obj.IP_HALF_LONG) < 0 Then
                                Dim cmd As New Text.StringBuilder
                                cmd.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                                cmd.Append(ReturnWithLen("=list=MikroBill_All_Drop"))
                                cmd.Append(ReturnWithLen("=comment=All Drop in " & IP_Obj.IP_HALF))
                                cmd.Append(ReturnWithLen("=address=" & IP_Obj.IP_HALF) + vbNullChar)
                                ' Goes straight into the router's DelayedActions list, not through
                                ' AddToActionStack.
                                MTobj.DelayedActions.Add(cmd)
                                ' Recording the value in DropLans makes later calls for the same
                                ' half-address skip it; the web config is written after each
                                ' addition.
                                con.DropLans.Add(IP_Obj.IP_HALF_LONG)
                                WriteWEBConfig(True)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class

End Class
End Namespace
