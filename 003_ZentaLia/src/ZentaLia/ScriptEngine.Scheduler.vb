Namespace ZentaLia
Partial Friend Class ScriptEngine

    ''' <summary>
    ''' Thread entry of the scripts monitor (Script_BG): a ProcessScripts pass every second until
    ''' BreakScript is set.
    ''' </summary>
    Friend Sub Go()
        Do
            Try
                ProcessScripts(Now)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Threading.Thread.Sleep(1000)
        Loop Until BreakScript
    End Sub

    ''' <summary>
    ''' One pass of the monitor: the triggers queued on MyParams.TriggerStack, the scripts queued by
    ''' Core.RunScript (MyParams.ScriptsStack), then the scheduled scripts that are due. Each runs
    ''' on a thread of its own.
    ''' </summary>
    Friend Sub ProcessScripts(CurTime As Date)
        ProcessTriggersStack()
        If Not IsNothing(MyParams.ScriptsStack) Then
            Dim Queued As List(Of Settings.TriggerStackInfo)
            SyncLock MyParams.ScriptsStack
                Queued = New List(Of Settings.TriggerStackInfo)(MyParams.ScriptsStack)
                MyParams.ScriptsStack.Clear()
            End SyncLock
            For Each Item As Settings.TriggerStackInfo In Queued
                If IsNothing(Item) Then Continue For
                Dim SI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(Item.TriggerGUID)
                If Not IsNothing(SI) Then StartScript(SI, Item.Usr, CurTime)
            Next
        End If

        If Not IsNothing(MyParams.ScriptsList) Then
            For i As Integer = MyParams.ScriptsList.Count - 1 To 0 Step -1
                Dim SI As ScriptInfo = MyParams.ScriptsList(i)
                If IsNothing(SI) OrElse IsNothing(SI.Sheduler) Then Continue For
                If IsDue(SI.Sheduler, SI.LastRun, CurTime) Then StartScript(SI, Nothing, CurTime)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A schedule is due when it is on, the day of the month (Days(day - 1)) and the hour
    ''' (Hours(hour)) are marked, and Period minutes have passed since the last run.
    ''' </summary>
    Private Shared Function IsDue(Sheduler As ScriptInfo.SheduleParams, LastRun As Date, CurTime As Date) As Boolean
        If Not Sheduler.Enabled Then Return False
        If IsNothing(Sheduler.Days) OrElse IsNothing(Sheduler.Hours) Then Return False
        If CurTime.Day > Sheduler.Days.Length OrElse CurTime.Hour >= Sheduler.Hours.Length Then Return False
        If Not Sheduler.Days(CurTime.Day - 1) OrElse Not Sheduler.Hours(CurTime.Hour) Then Return False
        Return (CurTime - LastRun).TotalMinutes >= Sheduler.Period
    End Function

    ''' <summary>
    ''' Counts the run and starts the script on a thread of its own; for a client, with his login
    ''' in CLIENTEXT.
    ''' </summary>
    Private Shared Sub StartScript(SI As ScriptInfo, Usr As User, CurTime As Date)
        SI.LastRun = CurTime
        SI.RunsCount += 1
        Dim SE As New ScriptEngine(SI.Text.Replace(vbLf, ";"), CStr(SI.GUID))
        If Not IsNothing(Usr) Then
            SE.Variables.Add(New VariablesInfo("CLIENTEXT", Usr.Autorize.Login))
            SE.NoScanVariables = True
        End If
        Dim th As New Threading.Thread(AddressOf SE.GO_Sub)
        th.Name = "Script_" & SI.GUID
        th.Start()
    End Sub

End Class
End Namespace
