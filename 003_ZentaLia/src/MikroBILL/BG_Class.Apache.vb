' Fetches the back-end host's info page, reads the Apache version from the reply and sets a flag
' when the version is below 2.4. While that warning is pending, the check repeats at most every
' three minutes. Otherwise it runs once each time the check flag is raised. Any failure is logged,
' and the Apache service is restarted on Windows.
Imports System.Net.Mail
Imports System.Runtime.CompilerServices

Namespace ZentaLia
Partial Friend Class BG_Class
    Friend Sub CheckApacheVersion()
        Try
            If MyParams.NeedToInformAboutOldApache Then
                If MyParams.HTTP_Back.Length > 4 Then
                    ' A pending warning is re-checked only after more than three minutes, so
                    ' repeated calls don't flood the host.
                    If (Now - LastCheckApacheVer).TotalMinutes > 3 Then
                        LastCheckApacheVer = Now
                        GoTo Lc
                    End If
                End If
            End If
            If MyParams.HTTP_Back.Length > 4 And MyParams.NeedToCheckApacheVersion Then
            Else
                GoTo Lr
            End If
Lc:
            ' The flag is cleared before the request, so a failing request is not retried on every
            ' call.
            MyParams.NeedToCheckApacheVersion = False


            Dim MyWebClient As New MyWebClient()
            Dim RequestHTML = MyWebClient.DownloadMyString(MyParams.HTTP_Back & "/myinfo.php?secret=" & MyParams.MikroBILL_Secret, 10000).ToUpper()
            Dim IndexOf = InStr(RequestHTML, "APACHE/")
            If IndexOf > 0 Then
                ' If no space follows the version text, both flags are left as they are.
                Dim IndexOf2 = InStr(IndexOf, RequestHTML, " ")
                If IndexOf2 > 0 Then
                    ' Example: "APACHE/2.4.57 (WIN64)" gives "2457", so X1 is "24", which is not
                    ' old. "2.2.34" gives "22", which sets the warning.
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
                ' A reply with no Apache signature clears the warning.
                MyParams.NeedToInformAboutOldApache = False
            End If
            Return
Lr:
            MyParams.NeedToInformAboutOldApache = False
        Catch ex As Exception
            ErrorToLog(ex, Environment.NewLine & "Check default HTTP host error! Now set: " & MyParams.HTTP_Back & Environment.NewLine & "Check host or update WEB files!", False, False, False)
            RestartWinAache()
        End Try
    End Sub
    Friend Sub RestartWinAache()
        Try
            If IsWin Then
                ' The restart is skipped when HTTPS_CertType is 3 or more. Stop and start each
                ' swallow their own errors, so start still runs if stop fails.
                If CInt(MyParams.HTTPS_CertType) < 3 Then
                    Try
                        Core_Win.WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                    Catch : End Try
                    Try
                        Core_Win.WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
                    Catch : End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
