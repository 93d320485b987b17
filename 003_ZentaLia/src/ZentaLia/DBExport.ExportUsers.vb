' ExtractUserStates throttles a periodic export: it tightens the sync interval as the user count
' grows, and runs ExportUsers only once that interval has passed or IgnoreTime is set. ExportUsers
' reads payment settings, runs a fixed chain of NW export steps, checks the SMS service for queued
' new users, and, at most once per TrafficMoneySaveInterval, calls SendMoneyOfDay for every user
' before NW.Diagnose. Both methods log and swallow exceptions. LastExportUsers and
' MyParams.LastSendMoneyOfDay are the timestamps that gate repetition.
Namespace ZentaLia
Partial Class DBExport

    Friend Class BonusAddInfo
        Friend BonusAdd As Single = 0
        Friend BonusVal As String = ""
        Sub New(BonusAdd_ As Single, BonusVal_ As String)
            BonusAdd = BonusAdd_
            BonusVal = BonusVal_

        End Sub

    End Class

    Public Sub ExtractUserStates(ByVal SQLobj As SQL, Optional IgnoreTime As Boolean = False)
        Try
            If IsNothing(SQLobj) Then Return
            LastDBactivity = Now
            ' These branches only lower DBsyncTime and never raise it. For example, 45000 users
            ' with DBsyncTime 12 fail the first test but match the second, giving 8.
            If UsersArray.Count >= 50000 And MyParams.DBsyncTime > 10 Then
                MyParams.DBsyncTime = 10
            ElseIf UsersArray.Count >= 40000 And MyParams.DBsyncTime > 8 Then
                MyParams.DBsyncTime = 8
            ElseIf UsersArray.Count >= 30000 And MyParams.DBsyncTime > 7 Then
                MyParams.DBsyncTime = 7
            ElseIf UsersArray.Count >= 20000 And MyParams.DBsyncTime > 6 Then
                MyParams.DBsyncTime = 6
            ElseIf UsersArray.Count >= 10000 And MyParams.DBsyncTime > 5 Then
                MyParams.DBsyncTime = 5
            End If

            ' Passing IgnoreTime as True skips the interval check entirely.
            If (Now - LastExportUsers).TotalMinutes < MyParams.DBsyncTime And IgnoreTime = False Then Exit Sub
            LastExportUsers = Now
            Me.IgnoreTime = False
            ExportUsers(SQLobj)
            ' This is set again after the export, so the next interval is counted from when the
            ' export finished.
            LastExportUsers = Now
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Public Sub ExportUsers(ByVal SQLobj As SQL)
        Try
            LastDBactivity = Now
            Dim D As Date = Now
            ReadLiqpays(SQLobj)
            ReadPaymentParams(SQLobj, False)
            ReadYandexes(SQLobj)
            NW.ExportUsers2(SQLobj)
            Dim TotalSecs As Single = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportTrafficOfDay(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportTarifs2(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportGroups2(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportConnections2(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportServices2(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportAllstat2(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            D = Now
            NW.ExportTrafStat(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)
            D = Now

            NW.ExportCashiers2(SQLobj)
            TotalSecs = CSng((Now - D).TotalSeconds)

            ' New users get their SMS service checked only after all exports have run, and
            ' clearing the list afterwards stops them from being checked again.
            For i = 0 To NW.UsersToCreate.Count - 1
                NW.UsersToCreate(i).Billing.CheckSMSService()
            Next
            NW.UsersToCreate.Clear()

            ' A stored time later than tomorrow's midnight resets to Nothing, the minimum date, so
            ' the interval check below passes.
            If (MyParams.LastSendMoneyOfDay - Today.AddDays(1)).TotalSeconds > 0 Then MyParams.LastSendMoneyOfDay = Nothing
            Dim NOW1 = Now
            ' When the interval has not passed, money sending is skipped but Diagnose still runs.
            If (NOW1 - MyParams.LastSendMoneyOfDay).TotalMinutes < MyParams.TrafficMoneySaveInterval Then GoTo ShowBaseParams
            MyParams.LastSendMoneyOfDay = NOW1
            Dim arr As New List(Of User)
            ' The loop walks a copied list, so changes to UsersArray during SendMoneyOfDay do not
            ' change which users are visited.
            arr.AddRange(UsersArray)
            For i = arr.Count - 1 To 0 Step -1
                Dim User As User = arr(i)
                SendMoneyOfDay(User)
            Next
            arr.Clear()
            arr = Nothing


ShowBaseParams:
            NW.Diagnose(SQLobj)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub


End Class
End Namespace
