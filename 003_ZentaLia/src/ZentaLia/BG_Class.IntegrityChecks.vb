' Checks the web front-end files of the site against stored reference values, reading them from a
' local folder or downloading each one to a temporary file over SFTP or FTP. IntegrityChecks picks
' the access route from the configured path type and sends the same fixed list of files through
' one of three CheckHash overloads. The two remote overloads record the bare file name, download
' the file and pass the local copy to the path overload, which compares the API_SHA1 result with
' the expected value. Mismatches land in shared fields that IntegrityChecks resets first and
' publishes at the end, before WriteWEBConfig. ChangeSecret rotates the web secret at most every
' 50 minutes, and Go2 is an endless background loop of host, service and ping housekeeping.
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.Mail
Imports System.Reflection.Emit
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Renci.SshNet

Namespace ZentaLia
Partial Class BG_Class

    Sub IntegrityChecks()
        Try
            ' Per-run state is reset here because CheckHash only ever sets the temporary flag to
            ' True, so one old mismatch would otherwise carry over. Clearing LastIntgrityFileName
            ' makes the direct route report full local paths instead of a name left over from an
            ' earlier remote run.
            tmpIntegrityCheckFiled = False
            LastIntgrityFileName = ""
            ' Nothing, including WriteWEBConfig, runs unless checks are enabled and WEB_OLD_ALLERT
            ' is False.
            If MyParams.IntegrityCheck = True And MyParams.WEB_OLD_ALLERT = False Then
                ' The direct route needs WEBFolder to be longer than one character. A shorter
                ' value skips every branch, but the flag is still published and the config is
                ' still written below.
                If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct And MyParams.WEBFolder.Length > 1 Then
                    Dim divider As String = ""
                    ' A backslash is added only when the folder ends in neither separator. For
                    ' example, "C:\www" becomes "C:\www\index.php", while "C:\www\" and "C:\www/"
                    ' are used as they are.
                    If Not _
                        MyParams.WEBFolder.EndsWith("\") And Not MyParams.WEBFolder.EndsWith("/") Then divider = "\"
                    CheckHash(MyParams.WEBFolder & divider & "index.php", MyParams.HASH_index)
                    CheckHash(MyParams.WEBFolder & divider & "tinkoff2.php", MyParams.HASH_tinkoff2)
                    CheckHash(MyParams.WEBFolder & divider & "gorod74_pay.php", MyParams.HASH_gorod74_pay)
                    CheckHash(MyParams.WEBFolder & divider & "pay3.php", MyParams.HASH_pay3)
                    CheckHash(MyParams.WEBFolder & divider & "robokassa.php", MyParams.HASH_robokassa)
                    CheckHash(MyParams.WEBFolder & divider & "vivawallet.php", MyParams.HASH_vivawallet)
                    CheckHash(MyParams.WEBFolder & divider & "pay2.php", MyParams.HASH_pay2)
                    CheckHash(MyParams.WEBFolder & divider & "smallfunc.php", MyParams.HASH_smallfunc)
                    CheckHash(MyParams.WEBFolder & divider & "func.php", MyParams.HASH_func)
                    CheckHash(MyParams.WEBFolder & divider & "style.php", MyParams.HASH_style)
                    CheckHash(MyParams.WEBFolder & divider & "version.php", MyParams.HASH_version)
                    CheckHash(MyParams.WEBFolder & divider & "yamoney.php", MyParams.HASH_yamoney)
                    CheckHash(MyParams.WEBFolder & divider & "yakassa.php", MyParams.HASH_yakassa)
                    CheckHash(MyParams.WEBFolder & divider & "tinkoff.php", MyParams.HASH_tinkoff)
                    CheckHash(MyParams.WEBFolder & divider & "smalldbcore.php", MyParams.HASH_smalldbcore)
                    CheckHash(MyParams.WEBFolder & divider & "sbrf.php", MyParams.HASH_sbrf)
                    CheckHash(MyParams.WEBFolder & divider & "qiwibox.php", MyParams.HASH_qiwibox)
                    CheckHash(MyParams.WEBFolder & divider & "prodamus.php", MyParams.HASH_prodamus)
                    CheckHash(MyParams.WEBFolder & divider & "privat24.php", MyParams.HASH_privat24)
                    CheckHash(MyParams.WEBFolder & divider & "payplug.php", MyParams.HASH_payplug)
                    CheckHash(MyParams.WEBFolder & divider & "payme.php", MyParams.HASH_payme)
                    CheckHash(MyParams.WEBFolder & divider & "payhub.php", MyParams.HASH_payhub)
                    CheckHash(MyParams.WEBFolder & divider & "payeer.php", MyParams.HASH_payeer)
                    CheckHash(MyParams.WEBFolder & divider & "osmp_qiwi.php", MyParams.HASH_osmp_qiwi)
                    CheckHash(MyParams.WEBFolder & divider & "onpay.php", MyParams.HASH_onpay)
                    CheckHash(MyParams.WEBFolder & divider & "modulbank.php", MyParams.HASH_modulbank)
                    CheckHash(MyParams.WEBFolder & divider & "ipay.php", MyParams.HASH_ipay)
                    CheckHash(MyParams.WEBFolder & divider & "gorod74.php", MyParams.HASH_gorod74)
                    CheckHash(MyParams.WEBFolder & divider & "easypay.php", MyParams.HASH_easypay)
                    CheckHash(MyParams.WEBFolder & divider & "clickuz.php", MyParams.HASH_clickuz)
                    CheckHash(MyParams.WEBFolder & divider & "mysql.php", MyParams.HASH_mysql)
                    ' Subfolder paths on this route use backslashes, while both remote routes
                    ' build them with forward slashes.
                    CheckHash(MyParams.WEBFolder & divider & "template\functions.php", MyParams.HASH_functions)
                    CheckHash(MyParams.WEBFolder & divider & "template\default.php", MyParams.HASH_default)
                    CheckHash(MyParams.WEBFolder & divider & "template\clear.php", MyParams.HASH_clear)
                    CheckHash(MyParams.WEBFolder & divider & "plugins\speedtest\speedtest_worker.min.js",
                              MyParams.HASH_speedtest_worker_min)
                    CheckHash(MyParams.WEBFolder & divider & "plugins\speedtest\TweenMax.min.js",
                              MyParams.HASH_TweenMax_min)
                    CheckHash(MyParams.WEBFolder & divider & "template\templates\sn\js\chart.min.js",
                              MyParams.HASH_chart_min)
                    CheckHash(MyParams.WEBFolder & divider & "template\templates\sn\js\jquery.min.js",
                              MyParams.HASH_jquery_min)
                    CheckHash(MyParams.WEBFolder & divider & "template\templates\sn\js\minput.js",
                              MyParams.HASH_minput)
                    CheckHash(MyParams.WEBFolder & divider & "template\templates\sn\js\sn.js", MyParams.HASH_sn)
                    CheckHash(MyParams.WEBFolder & divider & "kassa\template\js\core.js", MyParams.HASH_core)
                    CheckHash(MyParams.WEBFolder & divider & "kassa\template\js\script.js", MyParams.HASH_script)
                    CheckHash(MyParams.WEBFolder & divider & "getip.php", MyParams.HASH_getip)
                    CheckHash(MyParams.WEBFolder & divider & "plugins\speedtest\getIP.php", MyParams.HASH_getip2)
                    CheckHash(MyParams.WEBFolder & divider & "api.php", MyParams.HASH_api)
                    CheckHash(MyParams.WEBFolder & divider & "kassa\api.php", MyParams.HASH_kassa_api)
                ElseIf MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.SFTP Then

                    Dim srv As String = MyParams.WEBFolder

                    If Not srv.ToUpper.Contains("SFTP://") Then srv = "sftp://" & srv

                    MyParams.SaveWEBConfError = False
                    Dim PathAfter As String = ""
                    ' CheckSRV is everything after the scheme. WorkPath is the 1-based position of
                    ' its first slash, or 0 when there is none.
                    Dim CheckSRV As String = Mid(srv, 8)
                    Dim WorkPath As Integer = InStr(CheckSRV, "/", CompareMethod.Binary)

                    Dim SFTPServer As String = ""
                    If WorkPath > 0 Then

                        SFTPServer = Mid(srv, 8, WorkPath - 1)

                        ' Unlike the FTP route, the leading slash is kept. For the same example,
                        ' "/var/www/" is trimmed to "/var/www", an absolute remote directory.
                        PathAfter = Mid(CheckSRV, WorkPath).Trim.TrimEnd("/")
                    Else
                        SFTPServer = Mid(srv, 8)
                    End If

                    Dim Port As Integer = 22


                    ' "host:2222" splits into Port 2222 and SFTPServer "host". A non-numeric part
                    ' after the colon leaves port 22 and leaves the name unsplit.
                    Dim tmpA = SFTPServer.Split(":")
                    If tmpA.Length > 1 Then
                        If IsNumeric(tmpA(1)) Then
                            Port = tmpA(1)
                            SFTPServer = tmpA(0)
                        End If

                    End If

                    Dim SFTP_Path As String = MyParams.SFTP_Path

                    ' A path taken from the URL overrides the configured SFTP_Path. A URL ending
                    ' in a bare slash trims to an empty PathAfter, so the configured path is used.
                    If (PathAfter.Trim.Length > 1) Then
                        SFTP_Path = PathAfter
                    End If

                    ' Using disposes the client even when a step throws. A failure in Connect or
                    ' ChangeDirectory jumps to the outer Catch, which skips the rest of the list,
                    ' the flag update and WriteWEBConfig.
                    Using MyClient As New SftpClient(SFTPServer, Port, MyParams.WEB_FTP_Login, MyParams.WEB_FTP_Pass)
                        MyClient.Connect()

                        Dim TempFolder As String = Path.GetTempPath()
                        Dim RNDFolder As String = GetRandomString(12, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        ' The random name from GetRandomString (length 12, digits) is one
                        ' temporary file path. Each check reuses it, and each check deletes it
                        ' afterwards.
                        Dim WorkFolder As String = PreparePath(TempFolder) & RNDFolder

                        MyClient.ChangeDirectory(SFTP_Path)
                        ' The directory is resolved to an absolute one so that every later
                        ' ChangeDirectory can append "/template" and similar parts, even if
                        ' SFTP_Path was relative.
                        SFTP_Path = MyClient.WorkingDirectory

                        ' Root-level files are fetched by bare name relative to the current
                        ' directory, so they must all come before the first ChangeDirectory into a
                        ' subfolder.
                        CheckHash(MyClient, WorkFolder, "index.php", MyParams.HASH_index)
                        CheckHash(MyClient, WorkFolder, "tinkoff2.php", MyParams.HASH_tinkoff2)
                        CheckHash(MyClient, WorkFolder, "gorod74_pay.php", MyParams.HASH_gorod74_pay)
                        CheckHash(MyClient, WorkFolder, "pay3.php", MyParams.HASH_pay3)
                        CheckHash(MyClient, WorkFolder, "robokassa.php", MyParams.HASH_robokassa)
                        CheckHash(MyClient, WorkFolder, "vivawallet.php", MyParams.HASH_vivawallet)
                        CheckHash(MyClient, WorkFolder, "pay2.php", MyParams.HASH_pay2)
                        CheckHash(MyClient, WorkFolder, "smallfunc.php", MyParams.HASH_smallfunc)
                        CheckHash(MyClient, WorkFolder, "func.php", MyParams.HASH_func)
                        CheckHash(MyClient, WorkFolder, "style.php", MyParams.HASH_style)
                        CheckHash(MyClient, WorkFolder, "version.php", MyParams.HASH_version)
                        CheckHash(MyClient, WorkFolder, "yamoney.php", MyParams.HASH_yamoney)
                        CheckHash(MyClient, WorkFolder, "yakassa.php", MyParams.HASH_yakassa)
                        CheckHash(MyClient, WorkFolder, "tinkoff.php", MyParams.HASH_tinkoff)
                        CheckHash(MyClient, WorkFolder, "smalldbcore.php", MyParams.HASH_smalldbcore)
                        CheckHash(MyClient, WorkFolder, "sbrf.php", MyParams.HASH_sbrf)
                        CheckHash(MyClient, WorkFolder, "qiwibox.php", MyParams.HASH_qiwibox)
                        CheckHash(MyClient, WorkFolder, "prodamus.php", MyParams.HASH_prodamus)
                        CheckHash(MyClient, WorkFolder, "privat24.php", MyParams.HASH_privat24)
                        CheckHash(MyClient, WorkFolder, "payplug.php", MyParams.HASH_payplug)
                        CheckHash(MyClient, WorkFolder, "payme.php", MyParams.HASH_payme)
                        CheckHash(MyClient, WorkFolder, "payhub.php", MyParams.HASH_payhub)
                        CheckHash(MyClient, WorkFolder, "payeer.php", MyParams.HASH_payeer)
                        CheckHash(MyClient, WorkFolder, "osmp_qiwi.php", MyParams.HASH_osmp_qiwi)
                        CheckHash(MyClient, WorkFolder, "onpay.php", MyParams.HASH_onpay)
                        CheckHash(MyClient, WorkFolder, "modulbank.php", MyParams.HASH_modulbank)
                        CheckHash(MyClient, WorkFolder, "ipay.php", MyParams.HASH_ipay)
                        CheckHash(MyClient, WorkFolder, "gorod74.php", MyParams.HASH_gorod74)
                        CheckHash(MyClient, WorkFolder, "easypay.php", MyParams.HASH_easypay)
                        CheckHash(MyClient, WorkFolder, "clickuz.php", MyParams.HASH_clickuz)
                        CheckHash(MyClient, WorkFolder, "getip.php", MyParams.HASH_getip)
                        CheckHash(MyClient, WorkFolder, "api.php", MyParams.HASH_api)

                        CheckHash(MyClient, WorkFolder, "mysql.php", MyParams.HASH_mysql)
                        ' Each subfolder is entered from the absolute root, so these blocks do not
                        ' depend on one another. Each file, however, must follow the
                        ' ChangeDirectory of its own folder.
                        MyClient.ChangeDirectory(SFTP_Path & "/template")
                        CheckHash(MyClient, WorkFolder, "functions.php", MyParams.HASH_functions)
                        CheckHash(MyClient, WorkFolder, "default.php", MyParams.HASH_default)
                        CheckHash(MyClient, WorkFolder, "clear.php", MyParams.HASH_clear)

                        MyClient.ChangeDirectory(SFTP_Path & "/plugins/speedtest")
                        CheckHash(MyClient, WorkFolder, "speedtest_worker.min.js", MyParams.HASH_speedtest_worker_min)
                        CheckHash(MyClient, WorkFolder, "TweenMax.min.js", MyParams.HASH_TweenMax_min)
                        CheckHash(MyClient, WorkFolder, "getIP.php", MyParams.HASH_getip2)

                        MyClient.ChangeDirectory(SFTP_Path & "/template/templates/sn/js")
                        CheckHash(MyClient, WorkFolder, "chart.min.js", MyParams.HASH_chart_min)
                        CheckHash(MyClient, WorkFolder, "jquery.min.js", MyParams.HASH_jquery_min)
                        CheckHash(MyClient, WorkFolder, "minput.js", MyParams.HASH_minput)
                        CheckHash(MyClient, WorkFolder, "sn.js", MyParams.HASH_sn)


                        MyClient.ChangeDirectory(SFTP_Path & "/kassa/template/js")
                        CheckHash(MyClient, WorkFolder, "core.js", MyParams.HASH_core)
                        CheckHash(MyClient, WorkFolder, "script.js", MyParams.HASH_script)

                        MyClient.ChangeDirectory(SFTP_Path & "/kassa")
                        ' A mismatch here is reported as the bare "api.php", the same name the
                        ' root-level api.php produces.
                        CheckHash(MyClient, WorkFolder, "api.php", MyParams.HASH_kassa_api)

                    End Using
                ElseIf MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.FTP Then

                    Dim srv As String = MyParams.WEBFolder

                    If Not srv.ToUpper.Contains("FTP://") Then srv = "ftp://" & srv


                    Dim CheckSRV As String = Mid(srv, 7)
                    Dim WorkPath As Integer = InStr(CheckSRV, "/", CompareMethod.Binary)

                    Dim PathAfter As String = ""
                    If WorkPath > 0 Then
                        PathAfter = Mid(CheckSRV, WorkPath + 1).Trim.TrimEnd("/")
                    End If
                    Dim FTPServer As String = ""
                    ' With no path after the host, all of CheckSRV becomes the server name, so
                    ' "host/" is passed exactly as given.
                    If PathAfter.Length > 0 Then
                        ' Example: "host/www/" gives the part before the first slash, "host".
                        FTPServer = Mid(CheckSRV, 1, WorkPath - 1)
                    Else
                        FTPServer = CheckSRV
                    End If
                    Dim FTPClinet As FTPclient = Nothing
                    ' Any failure creating the client or during the checks sets SaveWEBConfError
                    ' and is logged here. Unlike the SFTP route, control then still reaches the
                    ' flag update and WriteWEBConfig.
                    Try
                        FTPClinet = New FTPclient(FTPServer, MyParams.WEB_FTP_Login, MyParams.WEB_FTP_Pass)

                        Dim TempFolder As String = Path.GetTempPath()
                        Dim RNDFolder As String = GetRandomString(12, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Dim WorkFolder As String = PreparePath(TempFolder) & RNDFolder

                        ' Remote names are PathAfter & "/name". With an empty PathAfter they
                        ' become root paths such as "/index.php".
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/index.php", MyParams.HASH_index)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/tinkoff2.php", MyParams.HASH_tinkoff2)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/gorod74_pay.php", MyParams.HASH_gorod74_pay)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/pay3.php", MyParams.HASH_pay3)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/robokassa.php", MyParams.HASH_robokassa)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/vivawallet.php", MyParams.HASH_vivawallet)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/pay2.php", MyParams.HASH_pay2)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/smallfunc.php", MyParams.HASH_smallfunc)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/func.php", MyParams.HASH_func)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/style.php", MyParams.HASH_style)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/version.php", MyParams.HASH_version)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/yamoney.php", MyParams.HASH_yamoney)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/yakassa.php", MyParams.HASH_yakassa)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/tinkoff.php", MyParams.HASH_tinkoff)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/smalldbcore.php", MyParams.HASH_smalldbcore)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/sbrf.php", MyParams.HASH_sbrf)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/qiwibox.php", MyParams.HASH_qiwibox)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/prodamus.php", MyParams.HASH_prodamus)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/privat24.php", MyParams.HASH_privat24)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/payplug.php", MyParams.HASH_payplug)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/payme.php", MyParams.HASH_payme)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/payhub.php", MyParams.HASH_payhub)

                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/payeer.php", MyParams.HASH_payeer)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/osmp_qiwi.php", MyParams.HASH_osmp_qiwi)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/onpay.php", MyParams.HASH_onpay)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/modulbank.php", MyParams.HASH_modulbank)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/ipay.php", MyParams.HASH_ipay)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/gorod74.php", MyParams.HASH_gorod74)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/easypay.php", MyParams.HASH_easypay)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/clickuz.php", MyParams.HASH_clickuz)

                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/mysql.php", MyParams.HASH_mysql)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/functions.php",
                                  MyParams.HASH_functions)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/default.php", MyParams.HASH_default)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/clear.php", MyParams.HASH_clear)

                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/plugins/speedtest/speedtest_worker.min.js",
                                  MyParams.HASH_speedtest_worker_min)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/plugins/speedtest/TweenMax.min.js",
                                  MyParams.HASH_TweenMax_min)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/templates/sn/js/chart.min.js",
                                  MyParams.HASH_chart_min)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/templates/sn/js/jquery.min.js",
                                  MyParams.HASH_jquery_min)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/templates/sn/js/minput.js",
                                  MyParams.HASH_minput)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/template/templates/sn/js/sn.js", MyParams.HASH_sn)


                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/kassa/template/js/core.js", MyParams.HASH_core)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/kassa/template/js/script.js",
                                  MyParams.HASH_script)

                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/getip.php", MyParams.HASH_getip)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/plugins/speedtest/getIP.php", MyParams.HASH_getip2)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/api.php", MyParams.HASH_api)
                        CheckHash(FTPClinet, WorkFolder, PathAfter & "/kassa/api.php", MyParams.HASH_kassa_api)


                    Catch ex As Exception
                        MyParams.SaveWEBConfError = True
                        ErrorToLog(ex, "", False, False, False)
                    End Try


                End If

                ' After this, IntegrityCheckFiled always holds this run's result. A run that
                ' checked nothing, or matched every file, sets it to False.
                If tmpIntegrityCheckFiled <> IntegrityCheckFiled Then
                    IntegrityCheckFiled = tmpIntegrityCheckFiled
                End If
                ' The web config is written after every enabled run, including one where the FTP
                ' connection failed.
                WriteWEBConfig()
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the whole file as UTF-8 text and passes it as a one-element array to API_SHA1. It then
    ''' compares the returned string with EtalonHash using plain string equality.
    ''' </summary>
    Friend Sub CheckHash(FilePath As String, EtalonHash As String)
        Try

            Dim myctent As String = File.ReadAllText(PreparePath(FilePath), New UTF8Encoding)
            ' An empty file, or an empty API_SHA1 result, is skipped and does not count as a
            ' mismatch.
            If myctent.Length > 0 Then

                Dim mysha As String = API_SHA1({myctent})

                If mysha.Length > 0 Then
                    If Not mysha = EtalonHash Then
                        ' The remote overloads set LastIntgrityFileName before calling in, because
                        ' FilePath there is only the random temp path; the direct route leaves it
                        ' empty, so the full path is reported. Each mismatch overwrites
                        ' IntegrityBadFile, so only the last one remains.
                        If LastIntgrityFileName.Length > 0 Then
                            IntegrityBadFile = LastIntgrityFileName
                        Else
                            IntegrityBadFile = FilePath
                        End If
                        tmpIntegrityCheckFiled = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' A read error, such as a file missing on the direct route, is only logged. The file
            ' is not counted as a mismatch.
            ErrorToLog(ex, "", False, False, False)

        End Try

    End Sub

    ''' <summary>
    ''' FilePath is the local temporary target and FileName is the remote path. A failed download is
    ''' logged and does not stop the comparison step below.
    ''' </summary>
    Friend Sub CheckHash(ByVal myFtp As FTPclient, FilePath As String, FileName As String, EtalonHash As String)
        Try
            LastIntgrityFileName = FileName
            Try

                myFtp.Download(FileName, FilePath, True)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)

            End Try
            ' Only a local copy that actually exists is compared. It is deleted straight away so
            ' the next file can reuse the same temporary path.
            If IO.File.Exists(FilePath) Then
                CheckHash(FilePath, EtalonHash)
                IO.File.Delete(FilePath)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the FTP overload, except the download goes into a stream this method opens
    ''' itself.
    ''' </summary>
    Friend Sub CheckHash(ByVal SFTP_Client As SftpClient, FilePath As String, FileName As String, EtalonHash As String)
        Try
            LastIntgrityFileName = FileName
            ' File.Create creates or truncates the temp file before the download, so a failed
            ' download leaves an empty file, which the path overload skips. The Using block closes
            ' the stream before the read-back below, which could not open the file while this
            ' exclusive write handle is still open.
            Using fileStream As FileStream = File.Create(FilePath)
                Try
                    SFTP_Client.DownloadFile(FileName, fileStream, Nothing)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)

                End Try
            End Using
            If File.Exists(FilePath) Then
                CheckHash(FilePath, EtalonHash)
                File.Delete(FilePath)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try
    End Sub

    ''' <summary>
    ''' Runs only after initialization and at most once per 50 minutes. It makes a new secret with
    ''' GetRandomString(15, digits), keeps it in MyParams and queues the database write through
    ''' AddToSQLStack.
    ''' </summary>
    Friend Sub ChangeSecret()
        Try
            If MyParams.Initialized = True Then
                If (Now - LastChangeSecret).TotalMinutes > 50 Then

                    ' The timestamp is set before the secret changes, so an exception in the queue
                    ' call still holds off the next rotation for 50 minutes.
                    LastChangeSecret = Now

                    MyParams.WEB_Secret = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    ' ON DUPLICATE KEY UPDATE turns the insert into an update when the key already
                    ' exists, so each rotation can reuse this one statement.
                    AddToSQLStack(
                        "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('WEB_SECRET', '" &
                        MyParams.WEB_Secret & "') ON DUPLICATE KEY UPDATE `param_name` = 'WEB_SECRET', `param_value` = '" &
                        MyParams.WEB_Secret & "';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try

    End Sub

    ''' <summary>
    ''' Starts ProcessTV once on its own named thread, then repeats the housekeeping steps forever;
    ''' each NO_* flag turns one step off. The Try sits outside the While, so any exception from a
    ''' step ends the loop for good.
    ''' </summary>
    Private Sub Go2()
        Try
            Dim checkt As Date

            Dim checkper As Single = 0

            Dim ProcessWorker As New Thread(AddressOf ProcessTV)
            ProcessWorker.Name = "ProcessTV"
            ProcessWorker.Start()

            While True

                checkt = Now

                If NO_PING = False Then CheckPing()

                checkper = (Now - checkt).TotalSeconds
                If NO_CHECK_SERVICES = False Then CheckServices()
                checkt = Now

                ProcessHTTPS()

                ProcessSpeedFields()

                If NO_PROCESS_AD = False Then ProcessADs()

                checkper = (Now - checkt).TotalSeconds
                checkt = Now

                ' Host resolution waits until 25 seconds have passed since BILLstartTime.
                If (Now - BILLstartTime).TotalSeconds > 25 Then CheckToResolveHosts()


                ' The bad-host list is reread at most about once a minute. A negative elapsed
                ' time, meaning the clock moved back, or IgnoreBadHostsTime forces a reread at
                ' once.
                If (Now - PrevCheckBadHosts).TotalMinutes > 1 Or (Now - PrevCheckBadHosts).TotalSeconds < 0 Or _
                    BG_Worker.IgnoreBadHostsTime = True Then
                    PrevCheckBadHosts = Now

                    If NO_READ_BAD_HOSTS = False Then ReadBadHosts()

                End If

                ' Same timing rule as the bad-host list, and it is also switched off by
                ' NO_READ_BAD_HOSTS.
                If (Now - PrevCheckGoodHosts).TotalMinutes > 1 Or (Now - PrevCheckGoodHosts).TotalSeconds < 0 Or _
                    BG_Worker.IgnoreGoodHostsTime = True Then
                    PrevCheckGoodHosts = Now

                    If NO_READ_BAD_HOSTS = False Then ReadGoodHosts()
                End If
                CheckResolveStack()

                CheckSlowMikroTiks()

                ' Each pass sleeps 9999 ms on top of the time its steps take, so the real period
                ' is a little over ten seconds.
                Thread.Sleep(9999)

            End While

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

End Class
End Namespace
