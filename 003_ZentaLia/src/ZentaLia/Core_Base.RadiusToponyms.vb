Imports System.IO

' The server's writers of the day's money, the RADIUS records, the toponym levels, the web
' server's port and the routers' traffic flow.
Partial Module Core

#Region "SQL queue with values"
    ''' <summary>
    ''' AddToSQLStack for a statement whose values are given apart: @p0, @p1, … in the text stand
    ''' for Values(0), Values(1), …. The SQL worker runs it alone through ExecuteSQLparams.
    ''' </summary>
    Friend Sub AddToSQLStack(ByVal SQLtext As String, ByVal Values As Object(), Optional ByVal InfinityStack As Boolean = False, Optional ByVal LogToBusiness As String = "-1", Optional ByVal LogPaymentType As Settings.PaymentTypeID = Settings.PaymentTypeID.BusinessRU, Optional ByVal ReceiptObj As ReceiptObjectInfo = Nothing, Optional ByVal Priority As Boolean = False)
        Try
            If IsNothing(SQLtext) Then Exit Sub
            Dim R As New Settings.SQL_Delayed_RequestsInfo(SQLtext, False, InfinityStack, LogToBusiness, LogPaymentType, ReceiptObj, Priority)
            R.Values = Values
            SyncLock MyParams.SQL_Delayed_Requests0
                If Priority Then
                    MyParams.SQL_Delayed_Requests0.Insert(0, R)
                Else
                    MyParams.SQL_Delayed_Requests0.Add(R)
                End If
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Money of the day"
    ''' <summary>
    ''' Writes the client's row of `moneyofday` for the current day (DayTrafLimits.CurDayStart):
    ''' the fees charged that day (DayTrafLimits.CurDayMoney) and the money charged for traffic
    ''' (DayTrafLimits.CurDayFeeMoney, from ProcessMoney2). A row already there for that day is
    ''' overwritten.
    ''' </summary>
    Friend Sub SendMoneyOfDay(Usr As User)
        Try
            If IsNothing(Usr) OrElse IsNothing(Usr.DayTrafLimits) Then Exit Sub
            Dim Day As Date = Usr.DayTrafLimits.CurDayStart.Date
            If Day = Date.MinValue Then Day = Today
            AddToSQLStack("INSERT INTO `moneyofday` (`user_name`,`day`,`client_login`,`money`,`traf_money`) VALUES (@p0,@p1,@p2,@p3,@p4) ON DUPLICATE KEY UPDATE `client_login` = VALUES(`client_login`), `money` = VALUES(`money`), `traf_money` = VALUES(`traf_money`);",
                          New Object() {Usr.Autorize.ShortGUID, Day, Usr.Autorize.Login, Math.Round(Usr.DayTrafLimits.CurDayMoney, 2, MidpointRounding.AwayFromZero), Math.Round(Usr.DayTrafLimits.CurDayFeeMoney, 2, MidpointRounding.AwayFromZero)})
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "freeRADIUS"
    ''' <summary>
    ''' Queues a statement for the RADIUS database. RADIUS_BG_Class runs the queue only while the
    ''' licence check passes.
    ''' </summary>
    Private Sub AddToRADIUSStack(SQLtext As String, ParamArray Values() As Object)
        SyncLock MyParams.freeRADIUS_Stack_Commands
            MyParams.freeRADIUS_Stack_Commands.Add(New Settings.SQL_Delayed_RequestsInfo(SQLtext, Values))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes the client's check and reply attributes (radcheck, radreply) by its login.
    ''' </summary>
    Friend Sub ClearUserInRADIUS(Usr As User)
        Try
            If Not MyParams.UseFreeRADIUS OrElse IsNothing(Usr) Then Exit Sub
            AddToRADIUSStack("DELETE FROM `radcheck` WHERE `username` = @p0;", Usr.Autorize.Login)
            AddToRADIUSStack("DELETE FROM `radreply` WHERE `username` = @p0;", Usr.Autorize.Login)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the client anew: a dial-in client (every client with freeRADIUS_AlwaysPPP) gets its
    ''' password, its caller id when the tariff checks it, Reject while it is stopped, its first
    ''' address, its speed (SetRx/SetTx, kbit/s) and the RADIUS attributes of its tariff and group.
    ''' </summary>
    Friend Sub InsertUserToRADIUS(Usr As User)
        Try
            If Not MyParams.UseFreeRADIUS OrElse IsNothing(Usr) Then Exit Sub
            SyncLock MyParams.freeRADIUS_Stack_Commands
                ClearUserInRADIUS(Usr)
                If Not (Usr.Autorize.DialIn Or MyParams.freeRADIUS_AlwaysPPP) Then Exit Sub
                Dim Login As String = Usr.Autorize.Login
                Dim Check As String = "INSERT INTO `radcheck` (`username`,`attribute`,`op`,`value`) VALUES (@p0,@p1,@p2,@p3);"
                Dim Reply As String = "INSERT INTO `radreply` (`username`,`attribute`,`op`,`value`) VALUES (@p0,@p1,@p2,@p3);"
                AddToRADIUSStack(Check, Login, "Cleartext-Password", ":=", Usr.Autorize.Pass)
                If Usr.Billing.Tarif.UseCallerID And Usr.ActiveState.CallerID.Length > 0 Then AddToRADIUSStack(Check, Login, "Calling-Station-Id", "==", Usr.ActiveState.CallerID)
                If Not Usr.Billing.StatusON Then AddToRADIUSStack(Check, Login, "Auth-Type", ":=", "Reject")
                If Usr.Autorize.IP_MAC.Count > 0 AndAlso Usr.Autorize.IP_MAC(0).IsCorrectIP Then AddToRADIUSStack(Reply, Login, "Framed-IP-Address", "=", Usr.Autorize.IP_MAC(0).IP)
                If Usr.Billing.SetRx > 0 Or Usr.Billing.SetTx > 0 Then AddToRADIUSStack(Reply, Login, "Mikrotik-Rate-Limit", "=", Usr.Billing.SetRx & "k/" & Usr.Billing.SetTx & "k")
                For Each Attrs In {Usr.Billing.Tarif.RADIUS_Attributes, Usr.Billing.Group.RADIUS_Attributes}
                    If IsNothing(Attrs) Then Continue For
                    For Each A As Settings.RADIUS_Attribute_Info In Attrs
                        AddToRADIUSStack(Reply, Login, A.Name, "=", A.Value)
                    Next
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the client's state: Reject (Auth-Type) while it is stopped, none while it works.
    ''' </summary>
    Friend Sub UpdateUserStateInRADIUS(Usr As User)
        Try
            If Not MyParams.UseFreeRADIUS OrElse IsNothing(Usr) Then Exit Sub
            If Not (Usr.Autorize.DialIn Or MyParams.freeRADIUS_AlwaysPPP) Then Exit Sub
            SyncLock MyParams.freeRADIUS_Stack_Commands
                AddToRADIUSStack("DELETE FROM `radcheck` WHERE `username` = @p0 AND `attribute` = 'Auth-Type';", Usr.Autorize.Login)
                If Not Usr.Billing.StatusON Then AddToRADIUSStack("INSERT INTO `radcheck` (`username`,`attribute`,`op`,`value`) VALUES (@p0,'Auth-Type',':=','Reject');", Usr.Autorize.Login)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Toponyms"
    ''' <summary>
    ''' Sets each toponym's level (`type`) to its depth under the top (a toponym without parent is
    ''' level 0, its children 1, …) and writes the levels that changed. Readed: MyParams.Toponyms
    ''' has just been read; else it is read first.
    ''' </summary>
    Friend Sub UpdToponymLevel(Optional Readed As Boolean = False)
        Dim SQLobj As SQL = Nothing
        Try
            If Not Readed Or IsNothing(MyParams.Toponyms) Then ReadToponyms()
            If IsNothing(MyParams.Toponyms) Then Exit Sub
            NowUpdateToponyms = True
            SyncLock MyParams.Toponyms
                Dim ByID As New Dictionary(Of Long, Settings.ToponymsClass)
                For Each T In MyParams.Toponyms
                    ByID(T.id) = T
                Next
                For Each T In MyParams.Toponyms
                    Dim Level As Integer = 0
                    Dim P As Settings.ToponymsClass = Nothing
                    Dim Cur As Settings.ToponymsClass = T
                    ' The walk stops at the top, at a lost parent, or after as many steps as there
                    ' are toponyms (a loop of parents).
                    While Cur.Parent <> 0 AndAlso ByID.TryGetValue(Cur.Parent, P) AndAlso Level < ByID.Count
                        Level += 1
                        Cur = P
                    End While
                    T.Level = Level
                    If T.Level <> T.OrigLevel Then
                        If IsNothing(SQLobj) Then SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
                        SQLobj.ExecuteSQLparams("UPDATE `toponyms` SET `type` = @p0 WHERE `id` = @p1;", False, T.Level, T.id)
                        T.OrigLevel = T.Level
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            NowUpdateToponyms = False
            If Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the `parent` of the toponyms (new in the database, 0 for all) from the clients'
    ''' addresses: the toponym of each level lies under the one of the level above.
    ''' </summary>
    Friend Sub UpdateToponyms_()
        Dim SQLobj As SQL = Nothing
        Try
            ReadToponyms()
            If IsNothing(MyParams.Toponyms) Then Exit Sub
            NowUpdateToponyms = True
            Dim Parents As New Dictionary(Of Long, Long)
            For Each U As User In UsersArray.ToArray
                Dim Comps = U.PersonalInfo.AddressComponents
                For n As Integer = 1 To Comps.Length - 1
                    If Comps(n) > -1 And Comps(n - 1) > -1 And Not Parents.ContainsKey(Comps(n)) Then Parents(Comps(n)) = Comps(n - 1)
                Next
            Next
            SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            SyncLock MyParams.Toponyms
                For Each T In MyParams.Toponyms
                    If T.Parent = 0 AndAlso Parents.ContainsKey(T.id) Then
                        T.Parent = Parents(T.id)
                        SQLobj.ExecuteSQLparams("UPDATE `toponyms` SET `parent` = @p0 WHERE `id` = @p1;", False, T.Parent, T.id)
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            NowUpdateToponyms = False
            If Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
        End Try
    End Sub
#End Region

#Region "Web server and routers"
    ''' <summary>
    ''' Moves the web server's "Listen" line of the cabinet (Suffix "" the first, "2" the second;
    ''' both listen in the same file) from OldPort to NewPort in the Apache configuration (Windows: conf\httpd.conf beside the
    ''' web folder; else /etc/apache2/ports.conf) and, with Restart, restarts Apache.
    ''' </summary>
    Friend Sub ChangeHTTPconf(OldPort As Integer, NewPort As Integer, Suffix As String, Optional Restart As Boolean = True)
        Try
            Dim ConfPath As String = If(IsWin(), Path.Combine(Path.GetDirectoryName(MyParams.WEBFolder.TrimEnd("\"c, "/"c)), "conf", "httpd.conf"), "/etc/apache2/ports.conf")
            If File.Exists(ConfPath) Then
                Dim Lines As List(Of String) = File.ReadAllLines(ConfPath).ToList
                Dim Ind As Integer = Lines.FindIndex(Function(L) L.Trim = "Listen " & OldPort)
                If Ind > -1 Then
                    Lines(Ind) = "Listen " & NewPort
                ElseIf Lines.FindIndex(Function(L) L.Trim = "Listen " & NewPort) < 0 Then
                    Lines.Add("Listen " & NewPort)
                End If
                File.WriteAllLines(ConfPath, Lines)
            End If
            If Restart Then
                Core_Unix.WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                Core_Unix.WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives each router its own NetFlow port (one listener binds one port, CheckFlowThreads): a
    ''' router without a port or with the port of a router before it gets the first free one.
    ''' </summary>
    Friend Sub AnalyseFlowPorts()
        Try
            Dim Used As New List(Of Integer)
            For Each C As Settings.Connection In MyParams.ConnectParams.ToArray
                If C.FlowPort < 1 Or Used.Contains(C.FlowPort) Then
                    C.FlowPort = 0
                    C.FlowPort = GetFirstFreeFlowPort()
                End If
                Used.Add(C.FlowPort)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Has every router bring its traffic-flow (NetFlow) settings and target to this server.
    ''' </summary>
    Friend Sub EnableTrafficFlow()
        Try
            For Each MT As MikroTikObjects In MyParams.MTikObjects.ToArray
                If Not MT.ActionStack.Contains("CREATE_NETFLOW_TARGET") Then MT.ActionStack.Add("CREATE_NETFLOW_TARGET")
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

End Module
