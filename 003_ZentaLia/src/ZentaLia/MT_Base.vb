' Runs an endless polling loop over the router objects in MT_Objs until StopThisThread is set or
' ExitInitialized is seen. Each cycle calls every router's Mikro.Go and reloads routers that lack
' connection settings or whose data is older than 25 minutes. If any Go returned True, it then
' waits out the refresh interval in Wait. Wait keeps calling DoWork every 100 ms, so syncs and
' delayed actions run during the pause, and DoWork flags a full reload when a router has no
' connection settings.
Namespace ZentaLia
Class MT_Base
    Friend MT_Objs As List(Of MikroTikObjects)
    Public Sub New()
        MT_Objs = New List(Of MikroTikObjects)
    End Sub
    Friend StopThisThread As Boolean = False
    Friend LastEndCycle As Date = Now
    Friend Sub Go()
    Again:
        Try
            Dim MainWaitTime As Date = Now
            Dim NeedWait As Boolean = False
            For i = MT_Objs.Count - 1 To 0 Step -1
                Try
                    If ExitInitialized Then Exit Sub
                    Dim M_B As MikroTikObjects = MT_Objs(i)
                    NeedWait = NeedWait Or M_B.Mikro.Go
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try
            Next
            For i = MT_Objs.Count - 1 To 0 Step -1
                Dim M_B As MikroTikObjects = MT_Objs(i)
                Dim ConnParams As Settings.Connection = M_B.MyConnection
                If Not IsNothing(ConnParams) Then
                    ' A logged-in, enabled router silent for over 25 minutes is reloaded by its
                    ' GUID. A router without connection settings triggers a reload with 0.
                    If (Now - M_B.MTik.LastDataRecieved).TotalMinutes > 25 Then
                        If M_B.MTik.LogedIn And ConnParams.Enabled Then
                            ReFillMikroTiks(ConnParams.GUID, TikActionInfo.Edit)
                        End If
                    End If
                Else
                    ReFillMikroTiks(0, TikActionInfo.Edit)
                End If
            Next
                If MT_Objs.Count > 0 And NeedWait Then
                    Dim fInitAllMT_Objs As Boolean = False
                    Dim fRefreshTime As Boolean = False
                    ' Wait reports through ByRef flags, and a flag raised by DoWork leads to a
                    ' full reload.
                    Wait(MainWaitTime, fInitAllMT_Objs, fRefreshTime)
                    If fInitAllMT_Objs Then ReFillMikroTiks(0, TikActionInfo.Edit)
                    If fRefreshTime Then MainWaitTime = Now
                End If
            LastEndCycle = Now
        Catch ex As Exception

            ErrorToLog(ex, , True)
        End Try
        If StopThisThread Then Exit Sub
        Threading.Thread.Sleep(100)
        GoTo Again
    End Sub
    Public Sub Wait(T1 As Date, ByRef ReInitAll As Boolean, ByRef GoodTime As Boolean)
        Try
            Dim ShouldWait As Double = 0
            ' The floor is written to the shared MyParams, so other readers see 10000 as well.
            If MyParams.RefreshTime < 10000 Then MyParams.RefreshTime = 10000 'не чаще раза в 10 сек
            Dim msecDiff As Integer = CInt((Now - T1).TotalMilliseconds)
            ' A negative difference, as when the clock moves back, counts as long elapsed, so no
            ' wait happens.
            If msecDiff < 0 Then msecDiff = 99999
            If msecDiff < MyParams.RefreshTime Then ShouldWait = MyParams.RefreshTime - (Now - T1).TotalMilliseconds
            GoodTime = True
            ' With RefreshTime 10000 and 3000 ms elapsed, ShouldWait is 7000 and LoopCount is 69,
            ' giving 70 steps of a 100 ms sleep plus DoWork. The cap of 999 bounds the loop at
            ' 1000 steps. DoWork time adds to each step.
            Dim LoopCount As Integer = (ShouldWait \ 100) - 1
            If LoopCount > 999 Then LoopCount = 999
            For i = 0 To LoopCount
                Threading.Thread.Sleep(100)
                If ShouldWait > MyParams.RefreshTime Then Exit For
                DoWork(ReInitAll)
            Next


            ' Runs even when no wait was needed, so DoWork happens at least once per call.
            Threading.Thread.Sleep(100)
            DoWork(ReInitAll)
        Catch ex As Exception
            ErrorToLog(ex, , False)
        End Try
    End Sub

    Public Sub DoWork(ByRef ReInitAll As Boolean)
        Try
            ' Each router has its own Try, so one failing router does not stop the rest.
            ' TemporaryStopNetworkAction ends the pass early.
            For i = MT_Objs.Count - 1 To 0 Step -1
                Try
                    If TemporaryStopNetworkAction Then Exit For
                    Dim MT As MikroTikObjects = MT_Objs(i)
                    Dim ConnParams As Settings.Connection = MT.MyConnection
                    If Not IsNothing(ConnParams) Then
                        If MT.NeedToSync Then
                            ' The parent and back-link are set before each sync, so Mikro.Go runs
                            ' wired to this router.
                            MT.Mikro.Parent = MT
                            MT.MT_Sync.Back_MT_Controller = MT.Mikro
                            MT.Mikro.Go()
                        End If
                        MT.DelayedActionsObj.Go(MT_Objs(i).MyConnection)
                    Else
                        WriteToLog("Bad router ID!")
                        ReInitAll = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
