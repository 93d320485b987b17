' Checks whether the deployed web files are unchanged by hashing each one and comparing the result
' with the expected hash stored in MyParams. IntegrityChecks reaches the web folder in one of
' three ways, chosen by ConfigPathType: directly on disk, over SFTP, or over FTP. The two remote
' CheckHash overloads download each file to a temporary local file and pass it to the local
' overload. The local overload is the only one that records a mismatch, which it does through the
' shared fields tmpIntegrityCheckFiled, IntegrityBadFile and LastIntgrityFileName. ChangeSecret
' rotates the web secret at most every 50 minutes, and Go2 is an endless background loop that runs
' the periodic network, host and service tasks.
Imports System.Net.NetworkInformation
Imports System.Threading
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' Runs one full integrity pass. The outcome is left in IntegrityCheckFiled and
    ''' IntegrityBadFile, and the web config is then written. An exception that reaches the outer
    ''' Catch is logged, and in that case the flag copy and WriteWEBConfig are skipped.
    ''' </summary>
    Public Sub IntegrityChecks()
        'Проверка хешей веб файлов
        Try
            ' Resets the per-run state. tmpIntegrityCheckFiled collects mismatches from every
            ' CheckHash call in this pass. LastIntgrityFileName is cleared so that direct-mode
            ' checks report the full local path instead of a name left over from an earlier remote
            ' pass.
            tmpIntegrityCheckFiled = False
            LastIntgrityFileName = ""
            ' The whole pass is skipped when checking is switched off or WEB_OLD_ALLERT is set,
            ' and in that case the config is not rewritten either.
            If MyParams.IntegrityCheck And Not MyParams.WEB_OLD_ALLERT Then
                ' Requiring a length above 1 means an empty or one-character folder setting checks
                ' nothing in direct mode, but the config is still written below.
                If MyParams.ConfigPathType = ConfigPathTypeInfo.Direct And MyParams.WEBFolder.Length > 1 Then
                    Dim tmpSlashAdd = ""
                    ' Adds a separator only when the folder does not already end in one. For
                    ' example, "C:\www" becomes "C:\www\index.php", while "C:\www\" and "C:\www/"
                    ' are used as they are.
                    If Not MyParams.WEBFolder.EndsWith("\") And Not MyParams.WEBFolder.EndsWith("/") Then tmpSlashAdd = "\"
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "index.php", MyParams.HASH_index)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "tinkoff2.php", MyParams.HASH_tinkoff2)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "gorod74_pay.php", MyParams.HASH_gorod74_pay)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "pay3.php", MyParams.HASH_pay3)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "robokassa.php", MyParams.HASH_robokassa)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "vivawallet.php", MyParams.HASH_vivawallet)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "pay2.php", MyParams.HASH_pay2)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "smallfunc.php", MyParams.HASH_smallfunc)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "func.php", MyParams.HASH_func)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "style.php", MyParams.HASH_style)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "version.php", MyParams.HASH_version)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "yamoney.php", MyParams.HASH_yamoney)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "yakassa.php", MyParams.HASH_yakassa)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "tinkoff.php", MyParams.HASH_tinkoff)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "smalldbcore.php", MyParams.HASH_smalldbcore)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "sbrf.php", MyParams.HASH_sbrf)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "qiwibox.php", MyParams.HASH_qiwibox)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "prodamus.php", MyParams.HASH_prodamus)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "privat24.php", MyParams.HASH_privat24)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "payplug.php", MyParams.HASH_payplug)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "payme.php", MyParams.HASH_payme)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "payhub.php", MyParams.HASH_payhub)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "payeer.php", MyParams.HASH_payeer)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "payanyway.php", MyParams.HASH_payanyway)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "osmp_qiwi.php", MyParams.HASH_osmp_qiwi)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "onpay.php", MyParams.HASH_onpay)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "modulbank.php", MyParams.HASH_modulbank)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "ipay.php", MyParams.HASH_ipay)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "gorod74.php", MyParams.HASH_gorod74)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "easypay.php", MyParams.HASH_easypay)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "clickuz.php", MyParams.HASH_clickuz)

                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "psbank.php", MyParams.HASH_psbank)

                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "mysql.php", MyParams.HASH_mysql)
                    ' Files in subfolders are given with backslash-separated relative paths, and
                    ' those paths are joined to the same base folder.
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\functions.php", MyParams.HASH_functions)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\default.php", MyParams.HASH_default)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\clear.php", MyParams.HASH_clear)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "plugins\speedtest\speedtest_worker.min.js", MyParams.HASH_speedtest_worker_min)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "plugins\speedtest\TweenMax.min.js", MyParams.HASH_TweenMax_min)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\templates\sn\js\chart.min.js", MyParams.HASH_chart_min)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\templates\sn\js\jquery.min.js", MyParams.HASH_jquery_min)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\templates\sn\js\minput.js", MyParams.HASH_minput)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "template\templates\sn\js\sn.js", MyParams.HASH_sn)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "kassa\template\js\core.js", MyParams.HASH_core)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "kassa\template\js\script.js", MyParams.HASH_script)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "getip.php", MyParams.HASH_getip)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "plugins\speedtest\getIP.php", MyParams.HASH_getip2)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "api.php", MyParams.HASH_api)
                    CheckHash(MyParams.WEBFolder + tmpSlashAdd + "kassa\api.php", MyParams.HASH_kassa_api)

                ElseIf MyParams.ConfigPathType = ConfigPathTypeInfo.SFTP Then
                    Dim myFTPAddress As String
                    myFTPAddress = MyParams.WEBFolder
                    If myFTPAddress.ToUpper.Contains("SFTP://") = False Then
                        myFTPAddress = "sftp://" + myFTPAddress
                    End If
                    ' The error flag is cleared here, but only the FTP branch sets it. An SFTP
                    ' failure instead propagates to the outer Catch.
                    MyParams.SaveWEBConfError = False

                    Dim tmpSubPath As String = ""
                    Dim tmpMainPath = Mid(myFTPAddress, 8)

                    Dim iix = InStr(tmpMainPath, "/")
                    Dim tmpHOST = ""
                    If iix > 0 Then
                        tmpHOST = Mid(myFTPAddress, 8, iix - 1)
                        tmpSubPath = Mid(tmpMainPath, iix).Trim.TrimEnd("/")
                    Else
                        tmpHOST = Mid(myFTPAddress, 8)
                    End If

                    Dim tmpPort As Integer = 22
                    ' A numeric part after the colon replaces the default port 22 and is stripped
                    ' from the host, so "host:2222" becomes host "host" on port 2222. A
                    ' non-numeric suffix leaves both the host string and port 22 unchanged.
                    Dim tmpArr() = tmpHOST.Split(":")
                    If tmpArr.Length > 1 Then
                        If IsNumeric(tmpArr(1)) Then
                            tmpPort = CInt(tmpArr(1))
                            tmpHOST = tmpArr(0)
                        End If
                    End If

                    Dim tmpSFTP_End_Path = MyParams.SFTP_Path
                    If tmpSubPath.Trim.Length > 1 Then
                        tmpSFTP_End_Path = tmpSubPath
                    End If
                    ' Using disposes the client, and so closes the connection, even when a
                    ' ChangeDirectory or download throws.
                    Using sftp = New Renci.SshNet.SftpClient(tmpHOST, tmpPort, MyParams.WEB_FTP_Login, MyParams.WEB_FTP_Pass)
                        sftp.Connect()

                        ' A single temporary file path, built from the system temp folder and a
                        ' random name, is reused for every file in this pass. Each CheckHash call
                        ' deletes the file after hashing it.
                        Dim tmpTempPath = System.IO.Path.GetTempPath
                        Dim tmpTemp2Path = GetRandomString(12, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Dim fullTmpTempPath = PreparePath(tmpTempPath) + tmpTemp2Path

                        sftp.ChangeDirectory(tmpSFTP_End_Path)
                        ' Stores the absolute directory the server resolved. The later
                        ' ChangeDirectory calls append subfolders to it, so they do not depend on
                        ' whatever directory was current before them, even if the configured path
                        ' was relative.
                        tmpSFTP_End_Path = sftp.WorkingDirectory
                        CheckHash(sftp, fullTmpTempPath, "index.php", MyParams.HASH_index)
                        CheckHash(sftp, fullTmpTempPath, "tinkoff2.php", MyParams.HASH_tinkoff2)
                        CheckHash(sftp, fullTmpTempPath, "gorod74_pay.php", MyParams.HASH_gorod74_pay)
                        CheckHash(sftp, fullTmpTempPath, "pay3.php", MyParams.HASH_pay3)
                        CheckHash(sftp, fullTmpTempPath, "robokassa.php", MyParams.HASH_robokassa)
                        CheckHash(sftp, fullTmpTempPath, "vivawallet.php", MyParams.HASH_vivawallet)
                        CheckHash(sftp, fullTmpTempPath, "pay2.php", MyParams.HASH_pay2)
                        CheckHash(sftp, fullTmpTempPath, "smallfunc.php", MyParams.HASH_smallfunc)
                        CheckHash(sftp, fullTmpTempPath, "func.php", MyParams.HASH_func)
                        CheckHash(sftp, fullTmpTempPath, "style.php", MyParams.HASH_style)
                        CheckHash(sftp, fullTmpTempPath, "version.php", MyParams.HASH_version)
                        CheckHash(sftp, fullTmpTempPath, "yamoney.php", MyParams.HASH_yamoney)
                        CheckHash(sftp, fullTmpTempPath, "yakassa.php", MyParams.HASH_yakassa)
                        CheckHash(sftp, fullTmpTempPath, "tinkoff.php", MyParams.HASH_tinkoff)
                        CheckHash(sftp, fullTmpTempPath, "smalldbcore.php", MyParams.HASH_smalldbcore)
                        CheckHash(sftp, fullTmpTempPath, "sbrf.php", MyParams.HASH_sbrf)
                        CheckHash(sftp, fullTmpTempPath, "qiwibox.php", MyParams.HASH_qiwibox)
                        CheckHash(sftp, fullTmpTempPath, "prodamus.php", MyParams.HASH_prodamus)
                        CheckHash(sftp, fullTmpTempPath, "privat24.php", MyParams.HASH_privat24)
                        CheckHash(sftp, fullTmpTempPath, "payplug.php", MyParams.HASH_payplug)
                        CheckHash(sftp, fullTmpTempPath, "payme.php", MyParams.HASH_payme)
                        CheckHash(sftp, fullTmpTempPath, "payhub.php", MyParams.HASH_payhub)
                        CheckHash(sftp, fullTmpTempPath, "payeer.php", MyParams.HASH_payeer)
                        CheckHash(sftp, fullTmpTempPath, "payanyway.php", MyParams.HASH_payanyway)
                        CheckHash(sftp, fullTmpTempPath, "osmp_qiwi.php", MyParams.HASH_osmp_qiwi)
                        CheckHash(sftp, fullTmpTempPath, "onpay.php", MyParams.HASH_onpay)
                        CheckHash(sftp, fullTmpTempPath, "modulbank.php", MyParams.HASH_modulbank)
                        CheckHash(sftp, fullTmpTempPath, "ipay.php", MyParams.HASH_ipay)
                        CheckHash(sftp, fullTmpTempPath, "gorod74.php", MyParams.HASH_gorod74)
                        CheckHash(sftp, fullTmpTempPath, "easypay.php", MyParams.HASH_easypay)
                        CheckHash(sftp, fullTmpTempPath, "psbank.php", MyParams.HASH_psbank)
                        CheckHash(sftp, fullTmpTempPath, "clickuz.php", MyParams.HASH_clickuz)

                        CheckHash(sftp, fullTmpTempPath, "getip.php", MyParams.HASH_getip)
                        CheckHash(sftp, fullTmpTempPath, "api.php", MyParams.HASH_api)
                        CheckHash(sftp, fullTmpTempPath, "mysql.php", MyParams.HASH_mysql)

                        ' The remaining files sit in subfolders of the web root, so the client
                        ' moves into each one in turn. A missing subfolder throws here and ends
                        ' the SFTP checks for this pass.
                        sftp.ChangeDirectory(tmpSFTP_End_Path + "/template")
                        CheckHash(sftp, fullTmpTempPath, "functions.php", MyParams.HASH_functions)
                        CheckHash(sftp, fullTmpTempPath, "default.php", MyParams.HASH_default)
                        CheckHash(sftp, fullTmpTempPath, "clear.php", MyParams.HASH_clear)

                        sftp.ChangeDirectory(tmpSFTP_End_Path + "/plugins/speedtest")
                        CheckHash(sftp, fullTmpTempPath, "speedtest_worker.min.js", MyParams.HASH_speedtest_worker_min)
                        CheckHash(sftp, fullTmpTempPath, "TweenMax.min.js", MyParams.HASH_TweenMax_min)
                        CheckHash(sftp, fullTmpTempPath, "getIP.php", MyParams.HASH_getip2)

                        sftp.ChangeDirectory(tmpSFTP_End_Path + "/template/templates/sn/js")
                        CheckHash(sftp, fullTmpTempPath, "chart.min.js", MyParams.HASH_chart_min)
                        CheckHash(sftp, fullTmpTempPath, "jquery.min.js", MyParams.HASH_jquery_min)
                        CheckHash(sftp, fullTmpTempPath, "minput.js", MyParams.HASH_minput)
                        CheckHash(sftp, fullTmpTempPath, "sn.js", MyParams.HASH_sn)

                        sftp.ChangeDirectory(tmpSFTP_End_Path + "/kassa/template/js")
                        CheckHash(sftp, fullTmpTempPath, "core.js", MyParams.HASH_core)
                        CheckHash(sftp, fullTmpTempPath, "script.js", MyParams.HASH_script)

                        sftp.ChangeDirectory(tmpSFTP_End_Path + "/kassa")
                        CheckHash(sftp, fullTmpTempPath, "api.php", MyParams.HASH_kassa_api)
                    End Using

                ElseIf MyParams.ConfigPathType = ConfigPathTypeInfo.FTP Then
                    Dim myFTPAddress As String
                    myFTPAddress = MyParams.WEBFolder
                    If myFTPAddress.ToUpper.Contains("FTP://") = False Then
                        myFTPAddress = "ftp://" + myFTPAddress
                    End If

                    Dim tmpSubPath As String = ""
                    Dim tmpMainPath = Mid(myFTPAddress, 7)

                    Dim iix = InStr(tmpMainPath, "/")
                    If iix > 0 Then
                        tmpSubPath = Mid(tmpMainPath, iix + 1).Trim.TrimEnd("/")
                    End If

                    Dim tmpHOST = ""
                    If tmpSubPath.Length > 0 Then
                        tmpHOST = Mid(tmpMainPath, 1, iix - 1)
                    Else
                        tmpHOST = tmpMainPath
                    End If

                    Dim myFtp As FTPclient = Nothing

                    Try
                        myFtp = New FTPclient(tmpHOST, MyParams.WEB_FTP_Login, MyParams.WEB_FTP_Pass)

                        Dim tmpTempPath = System.IO.Path.GetTempPath
                        Dim tmpTemp2Path = GetRandomString(12, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Dim fullTmpTempPath = PreparePath(tmpTempPath) + tmpTemp2Path


                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/index.php", MyParams.HASH_index)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/tinkoff2.php", MyParams.HASH_tinkoff2)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/gorod74_pay.php", MyParams.HASH_gorod74_pay)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/pay3.php", MyParams.HASH_pay3)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/robokassa.php", MyParams.HASH_robokassa)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/vivawallet.php", MyParams.HASH_vivawallet)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/pay2.php", MyParams.HASH_pay2)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/smallfunc.php", MyParams.HASH_smallfunc)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/func.php", MyParams.HASH_func)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/style.php", MyParams.HASH_style)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/version.php", MyParams.HASH_version)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/yamoney.php", MyParams.HASH_yamoney)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/yakassa.php", MyParams.HASH_yakassa)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/tinkoff.php", MyParams.HASH_tinkoff)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/smalldbcore.php", MyParams.HASH_smalldbcore)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/sbrf.php", MyParams.HASH_sbrf)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/qiwibox.php", MyParams.HASH_qiwibox)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/prodamus.php", MyParams.HASH_prodamus)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/privat24.php", MyParams.HASH_privat24)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/payplug.php", MyParams.HASH_payplug)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/payme.php", MyParams.HASH_payme)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/payhub.php", MyParams.HASH_payhub)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/payeer.php", MyParams.HASH_payeer)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/payanyway.php", MyParams.HASH_payanyway)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/osmp_qiwi.php", MyParams.HASH_osmp_qiwi)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/onpay.php", MyParams.HASH_onpay)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/modulbank.php", MyParams.HASH_modulbank)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/ipay.php", MyParams.HASH_ipay)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/gorod74.php", MyParams.HASH_gorod74)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/psbank.php", MyParams.HASH_psbank)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/easypay.php", MyParams.HASH_easypay)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/clickuz.php", MyParams.HASH_clickuz)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/mysql.php", MyParams.HASH_mysql)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/functions.php", MyParams.HASH_functions)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/default.php", MyParams.HASH_default)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/clear.php", MyParams.HASH_clear)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/plugins/speedtest/speedtest_worker.min.js", MyParams.HASH_speedtest_worker_min)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/plugins/speedtest/TweenMax.min.js", MyParams.HASH_TweenMax_min)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/templates/sn/js/chart.min.js", MyParams.HASH_chart_min)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/templates/sn/js/jquery.min.js", MyParams.HASH_jquery_min)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/templates/sn/js/minput.js", MyParams.HASH_minput)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/template/templates/sn/js/sn.js", MyParams.HASH_sn)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/kassa/template/js/core.js", MyParams.HASH_core)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/kassa/template/js/script.js", MyParams.HASH_script)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/getip.php", MyParams.HASH_getip)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/plugins/speedtest/getIP.php", MyParams.HASH_getip2)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/api.php", MyParams.HASH_api)
                        CheckHash(myFtp, fullTmpTempPath, tmpSubPath + "/kassa/api.php", MyParams.HASH_kassa_api)


                    Catch ex As Exception
                        ' Any failure while connecting or checking stops the remaining FTP checks.
                        ' It is flagged in SaveWEBConfError, and execution still continues to the
                        ' flag copy and the config write below.
                        MyParams.SaveWEBConfError = True
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' Copies this run's result into IntegrityCheckFiled, assigning it only when the
                ' value differs from the stored one.
                If tmpIntegrityCheckFiled <> IntegrityCheckFiled Then
                    IntegrityCheckFiled = tmpIntegrityCheckFiled
                End If

                ' Runs after every completed pass in any mode, whether or not a mismatch was
                ' found.
                WriteWEBConfig(True)

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hashes a local file's UTF-8 text with API_SHA1 and flags a mismatch against EtalonHash. An
    ''' empty file, an empty hash result, or any read error, such as a missing file, is not flagged.
    ''' A read error is only logged.
    ''' </summary>
    Friend Sub CheckHash(FilePath As String, EtalonHash As String)
        Try
            Dim tmpStr = System.IO.File.ReadAllText(PreparePath(FilePath), System.Text.Encoding.UTF8)
            If tmpStr.Length > 0 Then
                Dim res = API_SHA1(tmpStr)
                If res.Length > 0 Then
                    If res <> EtalonHash Then
                        ' The remote overloads set LastIntgrityFileName before calling here. A
                        ' remote mismatch therefore reports the remote file name, not the random
                        ' temporary path. Each mismatch overwrites IntegrityBadFile, so after the
                        ' pass it names the last bad file found.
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
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Downloads one file over FTP into the temporary path, hashes it through the local overload,
    ''' and then deletes the temporary copy.
    ''' </summary>
    Friend Sub CheckHash(myFtp As FTPclient, FilePath As String, FileName As String, EtalonHash As String)
        Try
            LastIntgrityFileName = FileName
            Try
                ' A failed download is logged but does not stop this check. If no file was
                ' written, the File.Exists test skips hashing, so the file counts as passing.
                myFtp.Download(FileName, FilePath, True)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try


            If System.IO.File.Exists(FilePath) Then
                CheckHash(FilePath, EtalonHash)
                ' Deleting the copy after each check lets the next file reuse the same temporary
                ' path.
                System.IO.File.Delete(FilePath)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads one file over SFTP into the temporary path, relative to the client's current
    ''' directory, and then hashes and deletes it like the FTP overload.
    ''' </summary>
    Friend Sub CheckHash(SFTP_Client As Renci.SshNet.SftpClient, FilePath As String, FileName As String, EtalonHash As String)
        Try
            LastIntgrityFileName = FileName
            ' File.Create creates or truncates the temporary file before the download. If the
            ' download fails, an empty file remains, and the local overload treats an empty file
            ' as passing.
            Using s = System.IO.File.Create(FilePath)
                Try
                    SFTP_Client.DownloadFile(FileName, s)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Using

            ' The Using block has already closed the stream at this point. That matters because
            ' File.Create opens the file without sharing, and reading it while still open would
            ' fail.
            If System.IO.File.Exists(FilePath) Then
                CheckHash(FilePath, EtalonHash)
                System.IO.File.Delete(FilePath)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the web secret with a new random value and queues it for storage. This only happens
    ''' after MyParams is initialized and more than 50 minutes after the last change. For example,
    ''' if the secret changed at 10:00, calls at 10:40 do nothing and the first call after 10:50
    ''' changes it.
    ''' </summary>
    Friend Sub ChangeSecret()
        Try
            If MyParams.Initialized Then
                If (Now - LastChangeSecret).TotalMinutes > 50 Then
                    LastChangeSecret = Now
                    MyParams.WEB_Secret = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    ' The statement inserts the WEB_SECRET row, or updates it when the key already
                    ' exists, so repeated rotations keep a single row. It is queued through
                    ' AddToSQLStack rather than run here.
                    AddToSQLStack("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('WEB_SECRET', '" + MyParams.WEB_Secret + "') ON DUPLICATE KEY UPDATE `param_name` = 'WEB_SECRET', `param_value` = '" + MyParams.WEB_Secret + "';", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Background loop. It starts the ProcessTV thread once, then repeats the periodic tasks every
    ''' pass. An exception from any step leaves the Do loop, and after logging, this method ends.
    ''' </summary>
    Private Sub Go2()
        Try
            Dim starttime As Date
            Dim runtime As Single = 0.0
            ' ProcessTV runs on its own named thread, so its work proceeds alongside this loop
            ' rather than between passes.
            Dim ProcessTVThread As New Thread(AddressOf ProcessTV)
            ProcessTVThread.Name = "ProcessTV"
            ProcessTVThread.Start()
            Do
                starttime = Now
                If Not NO_PING Then CheckPing()
                runtime = (Now - starttime).TotalSeconds 'Отладка
                ''Обработать сервисы
                If Not NO_CHECK_SERVICES Then CheckServices()

                starttime = Now

                ''Обработать записи HTTPS
                ProcessHTTPS()
                ''Обработать записи SpeedFields
                ProcessSpeedFields()
                ''Обработать рекламные сети
                If Not NO_PROCESS_AD Then ProcessADs()
                runtime = (Now - starttime).TotalSeconds 'Отладка

                starttime = Now
                ' Host resolving waits until more than 25 seconds have passed since BILLstartTime.
                If (Now - BILLstartTime).TotalSeconds > 25 Then CheckToResolveHosts()
                ' Bad hosts are reread when more than one minute has passed, for example from
                ' 12:00:00 to 12:01:05. They are also reread when the elapsed time is negative,
                ' which happens when the clock was set back, and when BG_Worker.IgnoreBadHostsTime
                ' forces it.
                If (Now - PrevCheckBadHosts).TotalMinutes > 1 Or (Now - PrevCheckBadHosts).TotalSeconds < 0 Or BG_Worker.IgnoreBadHostsTime Then
                    PrevCheckBadHosts = Now
                    If Not NO_READ_BAD_HOSTS Then ReadBadHosts()
                End If

                ' The good-host reread follows the same timing rules with its own timestamp and
                ' override. It is gated by the same NO_READ_BAD_HOSTS switch as the bad-host read.
                If (Now - PrevCheckGoodHosts).TotalMinutes > 1 Or (Now - PrevCheckGoodHosts).TotalSeconds < 0 Or BG_Worker.IgnoreGoodHostsTime Then
                    PrevCheckGoodHosts = Now
                    If Not NO_READ_BAD_HOSTS Then ReadGoodHosts()
                End If

                CheckResolveStack()
                CheckSlowMikroTiks()
                CheckApacheVersion()

                runtime = (Now - starttime).TotalSeconds 'Отладка

                ' Pauses about ten seconds after each pass. The real interval is this pause plus
                ' however long the pass took.
                Thread.Sleep(9999)
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
