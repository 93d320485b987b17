' Queries the update server over HTTP to set a numeric UpdateStatus and, when the server's main
' file says so, a localized news text in UpdateText. Go runs the check and then shows the result
' if ShowUpdateStatus is set. The check compares build stamps from the regular and beta channels
' with the local Magic_Date and GLOBAL_M values. Each network step logs its own failure and the
' method carries on; only an error outside those steps sets status 4.
Imports System.Net
Imports System.Reflection
Namespace ZentaLia
Class UPD
    ''' <summary>
    ''' Stays -1 when CustomConfDir skips the check; otherwise CheckUpdates ends with a value from 0
    ''' to 5.
    ''' </summary>
    Friend UpdateStatus As Integer = -1
    Friend Property UpdateText As String = ""

    ''' <summary>
    ''' Запуск проверки
    ''' </summary>
    Friend Sub Go()
        CheckUpdates()
        If ShowUpdateStatus Then ShowStatus()
    End Sub

    ''' <summary>
    ''' Old check updates status. Now use it to get updates texts.
    ''' </summary>
    Protected Friend Sub CheckUpdates()
        Try
            If CustomConfDir Then
                Exit Sub
            End If

            Dim Up As New MyWebClient
            Try
                ' Enables TLS 1.0 to 1.2 for the whole process before any download; a failure here
                ' is ignored.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Catch ex As Exception

            End Try

            Dim BetaUpdate_ = False

            Dim LArr() As String = {}
            Dim GetedVar As Integer = 0
            Dim LastBetaBuild As Long = 0

            ' Major, minor and build are joined without separators, so 1.2.345 becomes "12345"; it
            ' is sent as the channel parameter.
            Dim CURR_VER As String = Assembly.GetEntryAssembly.GetName.Version.Major & Assembly.GetEntryAssembly.GetName.Version.Minor & Assembly.GetEntryAssembly.GetName.Version.Build

            Dim Update_count_ = False ' обновление из файла

            'Основное обновление (Текст)
            Try
                ' The file is split on "||"; only its first field is used below.
                LArr = Split(Up.DownloadMyString(MyParams.UpdateServerURL & "files/main.upd", 10000), "||")
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try


            'Online updates check
            Try
                Dim GetedVars As Integer = 0

                If MyParams.EverydayUpdates Then
                    Dim UrlToget_ As String = MyParams.UpdateServerURL & "updates2.php?channel=" & CURR_VER & "&iswin=" & Int(IsWin)
                    ' CInt on a non-numeric reply throws, which is logged and leaves LastBetaBuild
                    ' unchanged.
                    GetedVars = CInt(Up.DownloadMyString(UrlToget_, 10000))
                    LastBetaBuild = GetedVars
                End If

                'Beta updates
                If MyParams.BetaUpdate Then
                    GetedVars = 0
                    GetedVars = CInt(Up.DownloadMyString(MyParams.UpdateServerURL & "updates2.php?ver=beta&channel=" & CURR_VER & "&iswin=" & Int(IsWin), 10000))

                    ' Beta answers count only when daily checks are on too: 0 falls back to the
                    ' regular channel, and a number above the regular one wins and sets
                    ' BetaUpdate_. With BetaUpdate alone, LastBetaBuild stays 0.
                    If IsNumeric(GetedVars) And MyParams.EverydayUpdates Then
                        If GetedVars = 0 Then
                            '##NOUPDATE##
                            GetedVars = CInt(Up.DownloadMyString(MyParams.UpdateServerURL & "updates2.php?channel=" & CURR_VER & "&iswin=" & Int(IsWin), 10000))
                            LastBetaBuild = GetedVars
                        Else
                            If GetedVars > LastBetaBuild Then
                                LastBetaBuild = GetedVars
                                BetaUpdate_ = True
                            End If
                        End If

                    End If

                End If

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

            If LastBetaBuild <> 0 Then
                Dim CurrDate As Integer = DateToUNIXtime(MyParams.Magic_Date)
                Try
                    ' GLOBAL_M is scaled by 86400 seconds per day and compared with the build
                    ' stamp, as is CurrDate on the DateToUNIXtime scale.
                    Dim GlobalM_ As Integer = GLOBAL_M * 86400

                    Dim UserCount_ = 0
                    UserCount_ = UsersArray.Count

                    ' Status 5 needs a stamp past GlobalM_ and more than ten users; Exit Try skips
                    ' the date test.
                    If GlobalM_ < LastBetaBuild And UserCount_ > 10 Then UpdateStatus = 5 : Exit Try
                    ' Status 3 unless the build is more than 180 seconds newer than Magic_Date.
                    ' Example: stamp 1000000 with CurrDate 999900 tests 999900 < 999820, false, so
                    ' 3; CurrDate 999000 leaves -1.
                    If Not (CurrDate < LastBetaBuild - (3 * 60)) Then
                        UpdateStatus = 3
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If


            Try
                ' The first field counts only when there are at least two fields and it is
                ' numeric.
                If LArr.Length > 1 Then
                    If IsNumeric(LArr(0)) Then
                        GetedVar = LArr(0)
                    End If
                End If

                ' Above 105, the news text in the user's language is fetched, any earlier status
                ' becomes 0, and the check ends.
                If GetedVar > 105 Then
                    If MyParams.Language = "Русский" Or MyParams.Language = "RUS" Then
                        UpdateText = Up.DownloadMyString(MyParams.UpdateServerURL & "files/news.upd", 10000)
                    Else
                        UpdateText = Up.DownloadMyString(MyParams.UpdateServerURL & "files/news_en.upd", 10000)
                    End If
                    UpdateStatus = 0
                    Exit Sub
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

            If LastBetaBuild <> 0 Then
                ' Keeps a 5 or 3 set above; otherwise 1 when the beta build won, 2 when not. No
                ' build stamp at all gives 3.
                If UpdateStatus = -1 Then
                    UpdateStatus = If(BetaUpdate_, 1, 2)
                End If
            Else
                UpdateStatus = 3
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            UpdateStatus = 4
        End Try
    End Sub


End Class
End Namespace
