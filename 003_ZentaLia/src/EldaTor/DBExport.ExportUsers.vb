' Exports user data to the database on a throttled schedule. ExtractUserStates decides whether
' enough minutes have passed since LastExportUsers, shortening the interval as the user count
' grows, and then calls ExportUsers. ExportUsers first reads payment settings, then runs a fixed
' sequence of NW export steps. When TrafficMoneySaveInterval has elapsed, it also calls
' SendMoneyOfDay for every user and may update the web templates. Both methods catch every
' exception and log it, so a failed step ends that pass without reaching the caller.
Namespace ZentaLia

Partial Class DBExport

    Private LastExportUsers As Date
    Private NeedUpdateWEBtemplatesInDB As Boolean
    Friend Class BonusAddInfo
        Friend BonusAdd As Single = 0F
        Friend BonusVal As String = ""
        Public Sub New(BonusAdd_ As Single, BonusVal_ As String)
            BonusAdd = BonusAdd_
            BonusVal = BonusVal_
        End Sub
    End Class

#Disable Warning IDE1006 ' Стиль именования
    Public Sub ExtractUserStates(SQLobj As SQL, Optional ByVal IgnoreTime As Boolean = False)
#Enable Warning IDE1006 ' Стиль именования
        Try
            If IsNothing(SQLobj) Then Exit Sub
            LastDBactivity = Now
            ' The interval can only be lowered, never raised. For example, with 45000 users and
            ' DBsyncTime 12, the first test fails and the second sets 8. Below 10000 users the
            ' setting is left alone.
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
            ' On the first call LastExportUsers is still the default Date, so the elapsed minutes
            ' are huge and the export runs.
            If (Now - LastExportUsers).TotalMinutes < MyParams.DBsyncTime And Not IgnoreTime Then Exit Sub
            LastExportUsers = Now
            Me.IgnoreTime = False
            ExportUsers(SQLobj)
            ' Restamped after the export, so the next interval counts from when a long export
            ' finished.
            LastExportUsers = Now
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Public Sub ExportUsers(SQLobj As SQL)
        Dim T1 As Date
        Dim T2 As Single
        Try
            LastDBactivity = Now
            T1 = Now
            ReadLiqpays(SQLobj)
            ReadPaymentParams(SQLobj, False)
            ReadYandexes(SQLobj)
            NW.ExportUsers2(SQLobj)
            T2 = (Now - T1).TotalSeconds
            T1 = Now
            NW.ExportTrafficOfDay(SQLobj)
            T2 = (Now - T1).TotalSeconds
            T1 = Now
            NW.ExportAllstat2(SQLobj)
            T2 = (Now - T1).TotalSeconds
            T1 = Now
            NW.ExportTrafStat(SQLobj)
            T2 = (Now - T1).TotalSeconds
            T1 = Now
            NW.ExportCashiers2(SQLobj)
            T2 = (Now - T1).TotalSeconds
            T1 = Now
            NW.Export_Config(SQLobj)
            T2 = (Now - T1).TotalSeconds
            ' Users queued in UsersToCreate during the exports each get one SMS service check; the
            ' list is then cleared so none is checked twice.
            For xx As Integer = 0 To NW.UsersToCreate.Count - 1
                NW.UsersToCreate.Item(xx).Billing.CheckSMSService()
            Next
            NW.UsersToCreate.Clear()
            ' A LastSendMoneyOfDay later than tomorrow's midnight is reset to Nothing, which makes
            ' the interval test below pass at once.
            If (MyParams.LastSendMoneyOfDay - Today.AddDays(1)).TotalSeconds > 0 Then MyParams.LastSendMoneyOfDay = Nothing
            Dim NowTime As Date = Now
            ' Example: with an interval of 30, a last send at 10:00 and the time now 10:31, the
            ' money pass runs.
            If (NowTime - MyParams.LastSendMoneyOfDay).TotalMinutes >= MyParams.TrafficMoneySaveInterval Then
                MyParams.LastSendMoneyOfDay = NowTime
                ' Iterates over a snapshot copy of UsersArray in reverse rather than over the live
                ' collection.
                Dim ArrayASsort As New List(Of User)
                ArrayASsort.AddRange(UsersArray)
                For i As Integer = ArrayASsort.Count - 1 To 0 Step -1
                    Dim UUser As User = ArrayASsort(i)
                    SendMoneyOfDay(UUser)
                Next
                ArrayASsort.Clear()
                ArrayASsort = Nothing
                If NeedUpdateWEBtemplatesInDB Then
                    If SQLobj.isConnected Then
                        ' The flag is cleared before the update, so an update that throws is not
                        ' retried on a later pass.
                        NeedUpdateWEBtemplatesInDB = False
                        UpdateWEBtemplatesInDB()
                    End If
                End If
            End If
            ' Diagnose runs after every export pass, whether or not the money pass ran.
            NW.Diagnose(SQLobj)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
