' Runs a polling loop over router objects. Each cycle calls every object's Mikro.Go, and if any
' reports work, Wait pads the cycle to at least RefreshTime while calling DoWork every 100 ms.
' DoWork syncs objects flagged NeedToSync and runs their delayed actions. Errors are logged per
' object, so one failing object does not stop the others.
Namespace ZentaLia
Class MT_Base
    Friend MT_Objs As New List(Of MikroTikObjects)
    Friend StopThisThread As Boolean = False
    Friend LastEndCycle As Date = Now
    Friend Sub Go()

        Do
            Try
                Dim MyBeginCycle As Date = Now
                Dim IsActionNeed As Boolean = False
                For K As Integer = MT_Objs.Count - 1 To 0 Step -1
                    Try
                        If ExitInitialized Then Exit Sub
                        Dim MT As MikroTikObjects = MT_Objs(K)
                        ' Or does not short-circuit, so Go still runs on every object after one
                        ' returns True.
                        IsActionNeed = IsActionNeed Or MT.Mikro.Go()
                        Dim connection As Settings.Connection = MT.MyConnection
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                Next
                If IsActionNeed Then
                    Dim ReInit As Boolean = False
                    Dim GoodTime As Boolean = False
                    Wait(MyBeginCycle, ReInit, GoodTime)
                    If GoodTime Then MyBeginCycle = Now
                End If
                LastEndCycle = Now
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Try
                ' The stop flag is checked only here, once per cycle, so stopping can take a full
                ' Wait period.
                If StopThisThread Then Exit Do
                Threading.Thread.Sleep(100)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Loop

    End Sub
    Public Sub Wait(ByVal T1 As Date, ByRef ReInitAll As Boolean, ByRef GoodTime As Boolean)
        Try
            Dim flag As Double = 0
            ' RefreshTime is held to at least 10000 ms, and the change is written back to the
            ' shared parameters.
            If MyParams.RefreshTime < 10000 Then MyParams.RefreshTime = 10000
            Dim ww As Integer = CInt((Now - T1).TotalMilliseconds)
            ' A negative elapsed time, such as after a clock change, counts as 99999 ms, so no
            ' padding is added when RefreshTime is below that.
            If ww < 0 Then ww = 99999
            If ww < MyParams.RefreshTime Then
                flag = MyParams.RefreshTime - (Now - T1).TotalMilliseconds
            End If
            GoodTime = True
            ' With RefreshTime 10000 and 3000 ms elapsed, flag is about 7000 and S is 69, giving
            ' 70 sleeps of 100 ms. S is capped at 999, which is about 100 s.
            Dim S As Integer = CInt(flag \ 100 - 1)
            If S > 999 Then S = 999
            For index As Integer = 0 To S
                Threading.Thread.Sleep(100)
                If flag > MyParams.RefreshTime Then Exit For
                DoWork(ReInitAll)
            Next
            ' DoWork still runs once even when no time is left to wait.
            Threading.Thread.Sleep(100)
            DoWork(ReInitAll)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub DoWork(ByRef ReInitAll As Boolean)
        Try
            If OUT_OF_MEMORY_ERROR Then Return
            For j As Integer = MT_Objs.Count - 1 To 0 Step -1
                Try
                    If TemporaryStopNetworkAction Then Exit For
                    Dim MT As MikroTikObjects = MT_Objs(j)
                    Dim Router As Settings.Connection = MT.MyConnection
                    If Not IsNothing(Router) Then
                        If MT.NeedToSync Then
                            ' Parent and the sync back-reference are set before Go, so the
                            ' controller has them during the sync.
                            MT.Mikro.Parent = MT
                            MT.MT_Sync.Back_MT_Controller = MT.Mikro
                            MT.Mikro.Go()
                        End If
                        MT.DelayedActionsObj.Go(MT_Objs(j).MyConnection)
                    Else
                        WriteToLog("Bad router ID!", False)
                        ' Tells the caller to rebuild the object list because this object has no
                        ' connection.
                        ReInitAll = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
End Class
End Namespace
