Imports System.Net.Mail
Imports System.Runtime.CompilerServices

Namespace ZentaLia
Partial Friend Class BG_Class

    Friend Sub CheckApacheVersion()
        Try
            If MyParams.NeedToInformAboutOldApache Then
                If MyParams.HTTP_Back.Length > 4 Then
                    ' While the old-server warning is on, the host is checked again every 3
                    ' minutes, so the warning clears soon after the web server is upgraded.
                    If (Now - LastCheckApacheVer).TotalMinutes > 3 Then
                        LastCheckApacheVer = Now
                        GoTo Lc
                    End If
                End If
            End If
            ' Otherwise a check only runs when one was requested. With no request or a short
            ' back-end address, the warning is cleared.
            If MyParams.HTTP_Back.Length > 4 And MyParams.NeedToCheckApacheVersion Then
            Else
                GoTo Lr
            End If
Lc:
            ' Reset first so a requested check runs only once, even if the download below throws.
            MyParams.NeedToCheckApacheVersion = False


            Dim MyWebClient As New MyWebClient()
            Dim RequestHTML = MyWebClient.DownloadMyString(MyParams.HTTP_Back & "/myinfo.php?secret=" & MyParams.MikroBILL_Secret, 10000).ToUpper()
            Dim IndexOf = InStr(RequestHTML, "APACHE/")
            If IndexOf > 0 Then
                Dim IndexOf2 = InStr(IndexOf, RequestHTML, " ")
                If IndexOf2 > 0 Then
                    ' The version runs up to the next space, with the dots removed. For example,
                    ' "APACHE/2.4.57 (WIN64)" gives "2457" and then "24", which is not old.
                    ' "APACHE/2.2.34 " gives "22", which is below 24 and raises the warning.
                    Dim ApVer = Mid(RequestHTML, IndexOf + 7, IndexOf2 - IndexOf - 7).Replace(".", "")
                    If ApVer.Length > 1 Then
                        Dim X1 = Mid(ApVer, 1, 2)
                        If IsNumeric(X1) Then
                            If CInt(X1) < 24 Then
                                MyParams.NeedToInformAboutOldApache = True
                            Else
                                MyParams.NeedToInformAboutOldApache = False
                                Return
                            End If
                        End If
                    End If
                End If
            Else
                MyParams.NeedToInformAboutOldApache = False
            End If
            Return
Lr:
            MyParams.NeedToInformAboutOldApache = False
        Catch ex As Exception
            ErrorToLog(ex, Environment.NewLine & "Check default HTTP host error! Now set: " & MyParams.HTTP_Back & Environment.NewLine & "Check host or update WEB files!", False, False, False)
            ' If the info page cannot be read, the local server is restarted in the hope that it
            ' recovers.
            RestartWinAache()
        End Try
    End Sub
    Friend Sub RestartWinAache()
        Try
            If IsWin Then
                If CInt(MyParams.HTTPS_CertType) < 3 Then
                    Try
                        WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                    Catch : End Try
                    Try
                        WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
                    Catch : End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub CheckDirectMessages()
        Try
            ' Runs at most every 100 minutes, and only for a licensed installation.
            If (Now - LastCheckDirectMessages).TotalMinutes > 100 And MyParams.LicenseChehecked Then
                LastCheckDirectMessages = Now
                For i = DirectMessages.Count - 1 To 0 Step -1
                    Dim NewMessage = DirectMessages(i)
                    If NewMessage.Loaded Then Continue For
                    Dim MyWeb As New MyWebClient With {.Encoding = New System.Text.UTF8Encoding}
                    ' Only a hash of the secret is sent to the vendor, never the secret itself.
                    Dim DLAddr = "https://vendor-messages.example/direct_messages.php?id=" & System.Uri.EscapeDataString(NewMessage.ID) & "&uniq=" & System.Uri.EscapeDataString(NewMessage.UNIQ_to_read) & "&secret=" & System.Uri.EscapeDataString(GetInt64HashCode(MyParams.MikroBILL_Secret))
                    Dim RestAns = MyWeb.DownloadMyString(DLAddr, 10000)
                    Try
                        If RestAns.StartsWith("START_MESSAGE=") Then
                            Dim MSG = Split(RestAns, Chr(1))
                            If MSG.Length >= 6 Then
                                NewMessage.Title = MSG(1)
                                NewMessage.Message = MSG(2)
                                NewMessage.OK_URL = MSG(3)
                                NewMessage.Cancel_URL = MSG(4)
                                NewMessage.AddPersonalID = MSG(5)
                                NewMessage.OnlyForAdmins = MSG(6)
                                NewMessage.OK_Text = MSG(7)
                                NewMessage.Cancel_Text = MSG(8)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    ' A message is marked loaded even when the reply is malformed, so each message
                    ' is fetched at most once. A failed download throws to the outer handler
                    ' before this line, so that message is tried again on a later pass.
                    NewMessage.Loaded = True
                    MyWeb.Dispose()
                    MyWeb = Nothing
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    Private Sub ClearLogs() 'Очищаем базу от старых записей
        Try
            With MyParams
                If .Initialized Then
                    If .SaveSpeeds Then
                        ' Intervals are in months, and the purge runs once more than interval × 30
                        ' days have passed. For example, 3 months purges after more than 90 days
                        ' and drops rows older than today minus 3 months. An interval of 0 purges
                        ' each day and drops everything before today.
                        If (Today - .DropSaveSpeedsInterval).TotalDays > .SaveSpeedsInterval * 30 Then
                            ' The stamp is set before queuing, so a purge that fails is not
                            ' retried until the interval has passed again.
                            .DropSaveSpeedsInterval = Now
                            AddToSQLStack("DELETE FROM `trafstat` WHERE `traftime` BETWEEN '" & Today.AddMonths(-.SaveSpeedsInterval).ToString("yyyy-MM-dd HH:mm:ss") & "' and '" & "2099-1-1" & "';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .SaveChangeOnOfflineStatus Then
                        If (Today - .DropSaveChangeOnOfflineStatusInterval).TotalDays > .SaveChangeOnOfflineStatusInterval * 30 Then
                            .DropSaveChangeOnOfflineStatusInterval = Now
                            ' These tables store Unix time, so the cutoff is converted. trafstat
                            ' above compares a date string instead.
                            AddToSQLStack("DELETE FROM `logons` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(-.SaveChangeOnOfflineStatusInterval)) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .SavePPP_IPs Then
                        If (Today - .DropSavePPP_IPsInterval).TotalDays > .SavePPP_IPsInterval * 30 Then
                            .DropSavePPP_IPsInterval = Now
                            AddToSQLStack("DELETE FROM `users_ip` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(-.SavePPP_IPsInterval)) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .SaveTrafOfDay Then
                        If (Today - .DropSaveTrafOfDayInterval).TotalDays > .SaveTrafOfDayInterval * 30 Then
                            .DropSaveTrafOfDayInterval = Now
                            AddToSQLStack("DELETE FROM `trafofday` WHERE `day` < " & DateToUNIXtime(Today.AddMonths(-.SaveTrafOfDayInterval)) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .ActionsLog Then
                        If (Today - .DropActionsLogInterval).TotalDays > .ActionsLogInterval * 30 Then
                            .DropActionsLogInterval = Now
                            AddToSQLStack("DELETE FROM `actionslog2` WHERE `timeval` < " & DateToUNIXtime(Today.AddMonths(-.ActionsLogInterval)) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .UseCallerIDlogin Then
                        If (Today - .DropUseCallerIDloginInterval).TotalDays > .UseCallerIDloginInterval * 30 Then
                            .DropUseCallerIDloginInterval = Now
                            AddToSQLStack("DELETE FROM `users_caller_id` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(-.UseCallerIDloginInterval)) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
