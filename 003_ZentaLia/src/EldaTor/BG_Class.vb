' Renews the HTTPS certificate for the host in MyParams.HTTP_Back and supervises device polling
' speed. ProcessHTTPS decides when to renew: after 30 days, or when a first probe of the HTTPS
' address throws. It then starts _ProcessHTTPS_WinACME on a new thread, or calls InitHTTPS for the
' OpenSSL type. The renewal thread runs in a fixed order: look up the host's punycode form, switch
' off MoveToHTTPS and the devices' "EldaTor WEB-CAP2" NAT rules, issue with wacs on Windows or
' acme.sh elsewhere, check the certificate files and call InitHTTPS, then undo the earlier
' changes. CheckSlowMikroTiks reinitializes devices that have stopped sending data and flags
' devices whose cycle time is far above the average. The timestamps in MyParams and the
' CheckedHTTPS flag are shared between these calls.
#Region "Imports"

Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Text
Imports System.Math
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports Microsoft.VisualBasic
Imports EldaTor.Settings
Imports System.ServiceModel
Imports Newtonsoft.Json
Imports MySqlConnector

#End Region

Namespace ZentaLia
Partial Class BG_Class
    ''' <summary>
    ''' ProcessHTTPS sets this when it starts a scheduled renewal or runs its reachability probe,
    ''' and skips the probe while it is True.
    ''' </summary>
    Friend CheckedHTTPS As Boolean

    ''' <summary>
    ''' Runs on a worker thread started by ProcessHTTPS. MyHost is used for the validation target,
    ''' the wacs or acme.sh arguments and every certificate file name, so after the lookup those
    ''' names use the converted form.
    ''' </summary>
    Friend Sub _ProcessHTTPS_WinACME()
        Try
            ' Uri throws if HTTP_Back is not an absolute URI; the outer Catch then logs it, and
            ' nothing below runs.
            Dim MyURI As New Uri(MyParams.HTTP_Back)
            Dim MyHost As String = MyURI.Host
            Dim ConvertedHost As Boolean = False

            Try
                ' A failure here is only logged, and the issue step still runs.
                If Not IO.Directory.Exists(PreparePath(ConfPath & "\WinACME")) Then IO.Directory.CreateDirectory(PreparePath(ConfPath & "\WinACME"))
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Try
                Dim wc As New MyWebClient
                ' Asks the server named in HTTP_Back for the punycode form of its own host,
                ' passing EldaTor_Secret in the query string.
                Dim URL As String = "https://" & MyHost & "/api.php?action=GET_PUNYCODE&value=" & Uri.EscapeDataString(MyHost) & "&secret=" & MyParams.EldaTor_Secret
                ' The certificate callback is process-wide. It is replaced only around this one
                ' download and restored in Finally, even when the download throws.
                Dim PrevCallback As System.Net.Security.RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
                ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptAllCertifications
                Dim Ret As String
                Try
                    Ret = wc.DownloadMyString(URL, 10000)
                Finally
                    ServicePointManager.ServerCertificateValidationCallback = PrevCallback
                End Try
                wc.Dispose()
                wc = Nothing
                ' A reply is accepted only if it has 1 to 74 characters and Uri.CheckHostName
                ' recognizes it. A reply of 80 characters, or a Nothing reply (Length throws and
                ' the Catch logs it), leaves MyHost unchanged.
                If Ret.Length > 0 And Ret.Length < 75 And Uri.CheckHostName(Ret) <> UriHostNameType.Unknown Then
                    MyHost = Ret
                    ConvertedHost = True
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

            ' The second lookup is tried only when the first one threw or its reply was rejected.
            ' Its reply passes the same checks, and the default certificate validation stays in
            ' place.
            If Not ConvertedHost Then
                Try
                    Dim wc As New MyWebClient
                    Dim URL As String = "https://punycode.example/getpuny.php?value=" & Uri.EscapeDataString(MyHost)
                    Dim Ret As String = wc.DownloadMyString(URL, 10000)
                    wc.Dispose()
                    wc = Nothing
                    If Ret.Length > 0 And Ret.Length < 75 And Uri.CheckHostName(Ret) <> UriHostNameType.Unknown Then
                        MyHost = Ret
                        ConvertedHost = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            End If

            ' Holds the device connections whose NAT rule this method switched off. They stay open
            ' so the re-enable pass below can reuse them.
            Dim DisabledMT As New List(Of MikroTik)
            Dim CertDirectory As String = ""

            ' The original flag is kept in a local, so the setting and the web config are restored
            ' after issuing only if they were on before.
            Dim MoveToHTTPS As Boolean = MyParams.MoveToHTTPS
            If MoveToHTTPS Then
                MyParams.MoveToHTTPS = False
                WriteWEBConfig(False)
            End If

            'disable cloud if is set
            Try
                If MyParams.NoMoneyToWEB2 Then
                    ' Only enabled connections are used. A failed login closes the connection, and
                    ' the Connected check below then skips it.
                    For ij As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        Dim zp As Connection = MyParams.ConnectParams(ij)
                        If Not zp.Enabled Then Continue For
                        Dim xdx As New Mikrotik(zp.GUID)
                        xdx.ParentGUID = zp.GUID
                        If Not IsNothing(xdx.ConnectToMikroTik(False)) Then
                            If Not xdx.Login(zp.Login, zp.Pass, False, False) Then
                                xdx.Close()
                            End If
                        End If
                        If xdx.Connected Then
                            Dim MTFC As List(Of String)
                            SyncLock xdx.NetworkLock
                                ' The query asks only for the id and disabled properties of NAT
                                ' rules with this exact comment. The words are sent under
                                ' NetworkLock so other senders on the same connection cannot
                                ' interleave with them; the reply is read after the lock is
                                ' released.
                                xdx.Send("/ip/firewall/nat/print", False)
                                xdx.Send("=.proplist=.id,disabled", False)
                                xdx.Send("?=comment=EldaTor WEB-CAP2", True)
                            End SyncLock
                            MTFC = xdx.ReadToEnd(False, 0L, False, False)
                            If MTFC.Count > 0 Then
                                ' Only the first matching rule is parsed. Its ID goes into Tag so
                                ' the re-enable pass can address the same rule.
                                Dim MTRI1 As MTRI = MTstackF.FindParams(MTFC(0), Nothing)
                                If Not MTRI1.Disabled Then
                                    DisabledMT.Add(xdx)
                                    xdx.Tag = MTRI1.ID
                                    SyncLock xdx.NetworkLock
                                        xdx.Send("/ip/firewall/nat/set", False)
                                        xdx.Send("=numbers=" & MTRI1.ID, False)
                                        xdx.Send("=disabled=yes", True)
                                    End SyncLock
                                    ' Reads and discards the reply to the set command so it is not
                                    ' left pending on the connection.
                                    xdx.ReadToEnd(False, 0L, False, False)
                                End If
                            End If
                            ' Connections with nothing switched off are closed at once; the ones
                            ' kept stay open for the re-enable pass.
                            If Not DisabledMT.Contains(xdx) Then xdx.Close()
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            If IsWin Then
                Try
                    CertDirectory = PreparePath(ConfPath & "\WinACME\Cert")
                    If Not IO.Directory.Exists(CertDirectory) Then MkDir(CertDirectory)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' Any running wacs process is killed first so it cannot hold the console or
                    ' the output files. Each failed kill is logged on its own, and the loop goes
                    ' on.
                    Dim prc() As Process = Process.GetProcessesByName("wacs")
                    If Not IsNothing(prc) Then
                        If prc.Length > 0 Then
                            For ij As Integer = 0 To prc.Length - 1
                                Try
                                    prc(ij).Kill()
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try


                Dim Cmd As String

                ' The trailing path delimiter is trimmed from WEBFolder. Otherwise the quoted
                ' argument would end in a backslash right before the closing quote, and Windows
                ' argument parsing would treat that quote as literal. The PEM files go into
                ' CertDirectory.
                Cmd = " --target manual --host """ & MyHost & """ --validation filesystem --webroot " & """" & MyParams.WEBFolder.TrimEnd(PathDelemiter) & """" & " --store pemfiles --pemfilespath """ & CertDirectory & """"

                WriteToLog("ACME: " & Cmd, False)

                Dim InvokeCmd As New ProcessConsole(PreparePath(ConfPath & "\WinACME\wacs.exe"), Cmd)


                InvokeCmd.Start()
                Dim StartTime As Date = Now
                Dim Key1Entered As Boolean = False
                Dim Key2Entered As Boolean = False

                Dim YN1 As Integer = 0
                Dim Cmd_tmp As String = ""

                ' The loop answers "y" once to each interactive prompt it recognizes. It kills
                ' wacs after 75 seconds, or as soon as the success line appears. Any exception
                ' inside is swallowed, and the file check below decides the result.
                Try
                    Dim T1 As Date = Now
                    Do Until InvokeCmd._process.HasExited
                        If Not Key1Entered Then
                            If InvokeCmd._output.ToString.ToLower.Contains("open in default application?") Then
                                InvokeCmd._process.StandardInput.WriteLine("y")
                                Key1Entered = True
                            End If
                        End If
                        If Not Key2Entered Then
                            If InvokeCmd._output.ToString.ToLower.Contains("do you agree with the terms?") Then
                                InvokeCmd._process.StandardInput.WriteLine("y")
                                Key2Entered = True
                            End If
                        End If
                        If (Now - StartTime).TotalSeconds > 75 Then
                            Try
                                If Not InvokeCmd._process.HasExited Then
                                    WriteToLog("ACME Thread State = " & CInt(InvokeCmd._process.Threads(0).ThreadState), False)
                                    InvokeCmd._process.Kill()
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                            Exit Do
                        End If
                        ' Both conditions are evaluated. The success text must appear, and the
                        ' buffered output must end with "created" at the moment of polling.
                        If InvokeCmd._output.ToString.Contains("Certificate [Manual] ") And InvokeCmd._output.ToString.EndsWith("created") Then
                            Try
                                InvokeCmd._process.Kill()
                            Catch
                            End Try
                            Exit Do
                        End If

                        ' After 35 seconds an empty line is sent whenever 5 seconds have passed
                        ' since T1. T1 is set at loop start, so the first Enter follows right
                        ' after 35 s, then about 40, 45 and so on until the 75 s limit.
                        If (Now - StartTime).TotalSeconds > 35 Then
                            If (Now - T1).TotalSeconds > 5 Then
                                T1 = Now
                                InvokeCmd._process.StandardInput.WriteLine("")
                            End If
                        End If

                        Thread.Sleep(1)
                    Loop
                Catch
                End Try
                WriteToLog("ACME Ret: " & NewLineConst & InvokeCmd.OutputData.ToString, False)

                ' Success is judged only by these three files, named after MyHost, not by the exit
                ' code or the output text.
                Dim file1 As String = PreparePath(CertDirectory & "\" & MyHost & "-chain-only.pem")
                Dim file2 As String = PreparePath(CertDirectory & "\" & MyHost & "-crt.pem")
                Dim file3 As String = PreparePath(CertDirectory & "\" & MyHost & "-key.pem")

                If File.Exists(file1) And File.Exists(file2) And File.Exists(file3) Then
                    WriteToLog("ACME cert created!", False)
                    WaitALittle(1, False)
                    InitHTTPS(True)


                Else
                    WriteToLog("ACME certificate creation error: " & NewLineConst & file1 & NewLineConst & file2 & NewLineConst & file3, False)
                    ' The failure is reported with the tag "winacme1", the method name and the
                    ' captured console output.
                    SendToActionHub("winacme1",
                                       MethodBase.GetCurrentMethod.Name,
                                       "ACME certificate creation error!" & NewLineConst & "Ret: " & InvokeCmd._output)

                End If
            Else
                Try
                    Dim Cmd As String = ""
                    Dim UnixRet As String = ""

                    ' The three acme.sh steps run in order: upgrade the script, register the
                    ' account for EmailsForACME, then force-issue the certificate for MyHost with
                    ' webroot validation in WEBFolder. Only the last step's output decides what is
                    ' logged and reported.
                    Cmd = "/root/.acme.sh/acme.sh --upgrade"
                    WriteToLog("[dbg] ACME cmd: " & Cmd, False)
                    UnixRet = UnixShell(Cmd, True, False)
                    WriteToLog("[dbg] ACME Ret: " & UnixRet, False)

                    Cmd = "/root/.acme.sh/acme.sh --register-account -m " & MyParams.EmailsForACME
                    WriteToLog("[dbg] ACME cmd: " & Cmd, False)
                    UnixRet = UnixShell(Cmd, True, False)
                    WriteToLog("[dbg] ACME Ret: " & UnixRet, False)

                    Cmd = "/root/.acme.sh/acme.sh --force --issue -d " & MyHost & " --webroot " & PreparePath(MyParams.WEBFolder.TrimEnd(PathDelemiter) & " --log")
                    WriteToLog("[dbg] ACME cmd: " & Cmd, False)
                    UnixRet = UnixShell(Cmd, True, False)

                    WriteToLog("ACME Ret: " & NewLineConst & UnixRet, False)

                    ' This is the default folder for MyHost. The scan below can replace it with a
                    ' newer folder whose name starts with the host.
                    CertDirectory = PreparePath("/root/.acme.sh/" & MyHost)
                    'here we will check new folder name after Acme.sh update
                    Dim CertificateAcmePath As String = ""

                    ' Each folder whose name starts with MyHost is judged by the LastWriteTime of
                    ' its first file, and the newest one wins. NewDir starts as DateTime.MinValue,
                    ' so any file beats it. For example, if "host_ecc" holds a file written later
                    ' than the one in "host", "host_ecc" is chosen. Empty folders are skipped.
                    Dim AllCerts() As String = System.IO.Directory.GetDirectories("/root/.acme.sh/", MyHost & "*")
                    Dim NewDir As DateTime = Nothing
                    For Each SingleCert In AllCerts
                        Dim CertFiles = System.IO.Directory.GetFiles(SingleCert)
                        If CertFiles.Length > 0 Then
                            Dim FI1 As New FileInfo(CertFiles(0))
                            If FI1.LastWriteTime > NewDir Then
                                NewDir = FI1.LastWriteTime
                                CertificateAcmePath = Path.GetDirectoryName(CertFiles(0))
                            End If
                        End If
                    Next

                    If CertificateAcmePath.Length > 0 Then
                        CertDirectory = CertificateAcmePath
                    Else
                        ' The "_ecc" suffix is tried only when the scan found no folder with
                        ' files.
                        If Directory.Exists(CertDirectory & "_ecc") Then CertDirectory = CertDirectory & "_ecc"
                    End If
                    WriteToLog("ACME cert path: " & CertDirectory, False)

                    Dim cp1 As String = CertDirectory & "/fullchain.cer"
                    Dim cp2 As String = CertDirectory & "/" & MyHost & ".cer"
                    Dim cp3 As String = CertDirectory & "/" & MyHost & ".key"

                    ' cp1 to cp3 are the full chain, the host certificate and the key, in the
                    ' names acme.sh writes.
                    If File.Exists(cp1) And File.Exists(cp2) And File.Exists(cp3) Then
                        WriteToLog("WinACME cert created!", False)

                        Try
                            ' The files are copied under the same names the Windows branch
                            ' produces, so both platforms leave the same layout in the WinACME
                            ' cert folder.
                            CertDirectory = PreparePath(ConfPath & "\WinACME\cert")
                            If Not IO.Directory.Exists(CertDirectory) Then MkDir(CertDirectory)
                            System.IO.File.Copy(cp1, CertDirectory & "/" & MyHost & "-chain-only.pem", True)
                            System.IO.File.Copy(cp2, CertDirectory & "/" & MyHost & "-crt.pem", True)
                            System.IO.File.Copy(cp3, CertDirectory & "/" & MyHost & "-key.pem", True)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        Try
                            ' A second copy under fixed eldator.* names goes into ConfPath\cert.
                            ' Existing files are overwritten.
                            CertDirectory = PreparePath(ConfPath & "\cert")
                            If Not IO.Directory.Exists(CertDirectory) Then MkDir(CertDirectory)
                            System.IO.File.Copy(cp1, CertDirectory & "/eldator.chain", True)
                            System.IO.File.Copy(cp2, CertDirectory & "/eldator.crt", True)
                            System.IO.File.Copy(cp3, CertDirectory & "/eldator.key", True)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try

                        WaitALittle(1, False)
                        InitHTTPS(True)
                    Else
                        WriteToLog("ACME certificate creation Error: " & NewLineConst & cp1 & NewLineConst & cp2 & NewLineConst & cp3, False)

                        SendToActionHub("winacme1",
                                            MethodBase.GetCurrentMethod.Name,
                                            "ACME certificate creation error!" & NewLineConst & "Ret: " & UnixRet)
                    End If


                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
            'enable cloud
            Try
                ' Reverse of the disable pass: each rule whose ID was stored in Tag is set back to
                ' disabled=no. Connections that dropped during issuing are reconnected through
                ' ParentConnection first. A connection that still fails is skipped, and its rule
                ' stays disabled.
                If MyParams.NoMoneyToWEB2 Then
                    For ij As Integer = DisabledMT.Count - 1 To 0 Step -1
                        Dim xdx As Mikrotik = DisabledMT(ij)
                        If IsNothing(xdx.Tag) OrElse xdx.Tag.ToString.Length < 1 Then Continue For
                        If Not xdx.Connected Then
                            Dim zp As Connection = xdx.ParentConnection
                            If Not IsNothing(zp) Then
                                If Not IsNothing(xdx.ConnectToMikroTik(False)) Then
                                    If Not xdx.Login(zp.Login, zp.Pass, False, False) Then
                                        xdx.Close()
                                    End If
                                End If
                            End If
                        End If
                        If xdx.Connected Then
                            SyncLock xdx.NetworkLock
                                xdx.Send("/ip/firewall/nat/set", False)
                                xdx.Send("=numbers=" & xdx.Tag, False)
                                xdx.Send("=disabled=no", True)
                            End SyncLock
                            xdx.ReadToEnd(False, 0L, False, False)
                            ' Every connection that reaches this point is closed after the reply
                            ' is read, since nothing later uses it.
                            xdx.Close()
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            If Not IO.Directory.Exists(PreparePath(ConfPath & "\docker-task")) Then
                IO.Directory.CreateDirectory(PreparePath(ConfPath & "\docker-task"))
            End If

            If Not IO.Directory.Exists(PreparePath(ConfPath & "\docker-task\nginx")) Then
                IO.Directory.CreateDirectory(PreparePath(ConfPath & "\docker-task\nginx"))
            End If

            ' VB converts True to -1, so Int writes "-1" when the certificate type is not HTTP and
            ' "0" when it is. This happens whether or not issuing succeeded.
            IO.File.WriteAllText(PreparePath(ConfPath & "\docker-task\nginx\USE_HTTPS"), Int(MyParams.HTTPS_CertType <> HTTPS_CertTypeInfo.HTTP), New System.Text.UTF8Encoding())


            ' Restores the MoveToHTTPS setting that was switched off before issuing, and rewrites
            ' the web config with it.
            If MoveToHTTPS Then
                MyParams.MoveToHTTPS = True
                WriteWEBConfig(True)
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each call can start a renewal in three ways: the 30-day LastCheckHTTPS timer, a one-time
    ''' probe of the HTTPS address, or the separate 30-day WinACME timer. Starting a renewal thread
    ''' sets LastWinACMErefresh to Now, so the last block does not start a second thread in the same
    ''' call.
    ''' </summary>
    Friend Sub ProcessHTTPS()
        Try
            If MyParams.Initialized Then
                ' When 30 days have passed, this sets CheckedHTTPS and so skips the probe below in
                ' the same call.
                If (Now - MyParams.LastCheckHTTPS).TotalDays > 30 Then
                    CheckedHTTPS = True
                    MyParams.LastCheckHTTPS = Now
                    If MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.WinACME Then
                        MyParams.LastWinACMErefresh = Now
                        Dim TMain As New Threading.Thread(AddressOf _ProcessHTTPS_WinACME)
                        TMain.Start()
                    ElseIf MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.OpenSSL Then
                        InitHTTPS(True)
                    End If
                End If

                If Not CheckedHTTPS Then
                    ' The probe runs only for certificate type values 0 to 2 and an https address.
                    ' Any exception from the download, such as an unreachable host or a timeout,
                    ' triggers the same renewal as the 30-day timer.
                    If MyParams.HTTPS_CertType >= 0 And MyParams.HTTPS_CertType < 3 And MyParams.HTTP_Back.ToLower.StartsWith("https://") Then
                        CheckedHTTPS = True
                        Dim wc As New MyWebClient
                        Dim PrevCallback As System.Net.Security.RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
                        Try
                            ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptAllCertifications
                            wc.DownloadMyString(MyParams.HTTP_Back, 10000)
                        Catch ex As Exception
                            Try
                                MyParams.LastCheckHTTPS = Now
                                If MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.WinACME Then
                                    MyParams.LastWinACMErefresh = Now
                                    Dim TMain As New Threading.Thread(AddressOf _ProcessHTTPS_WinACME)
                                    TMain.Start()
                                ElseIf MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.OpenSSL Then
                                    InitHTTPS(True)
                                End If
                            Catch ex2 As Exception
                                ErrorToLog(ex2, "", False, False, False)
                            End Try
                        Finally
                            ServicePointManager.ServerCertificateValidationCallback = PrevCallback
                        End Try
                        wc.Dispose()
                        wc = Nothing
                    End If
                End If
            End If

            If MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.WinACME Then
                ' A negative span means the clock moved back past the stored time. Resetting to
                ' MinValue makes the 30-day test below true at once.
                If (Now - MyParams.LastWinACMErefresh).TotalSeconds < 0 Then MyParams.LastWinACMErefresh = DateTime.MinValue
                If (Now - MyParams.LastWinACMErefresh).TotalDays > 30 Then
                    Dim MyURI As New Uri(MyParams.HTTP_Back)
                    Dim MyHost As String = MyURI.Host

                    ' A host of two characters or fewer does not start the renewal, and the
                    ' timestamp is left unchanged.
                    If MyHost.Length > 2 Then
                        MyParams.LastWinACMErefresh = Now
                        Dim TMain As New Threading.Thread(AddressOf _ProcessHTTPS_WinACME)
                        TMain.Start()
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs in two phases. First it reinitializes device objects whose data is stale. Then, when
    ''' enough connections have cycle data, it sets or clears SlowMode by comparing each
    ''' connection's average cycle interval with the overall mean.
    ''' </summary>
    Friend Sub CheckSlowMikroTiks()
        Try
            If Not MyParams.Initialized Then Exit Sub

            Try
                For ij As Integer = MT_ThreadController.Count - 1 To 0 Step -1
                    Dim Zq As MT_ControllerObject = MT_ThreadController(ij)
                    For ii As Integer = Zq.MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                        Dim OBJ1 As MikroTikObjects = Zq.MT_Base_Obj.MT_Objs(ii)
                        Dim MikroTikSettings As Connection = OBJ1.MyConnection
                        If Not IsNothing(MikroTikSettings) Then
                            ' Staleness compares minutes times 3 with RefreshTime / 1000. With
                            ' RefreshTime 60000, the limit is 60, so a device is reinitialized
                            ' after more than 20 minutes without data.
                            If (Now - OBJ1.MTik.LastDataRecieved).TotalMinutes * 3 > MyParams.RefreshTime / 1000 Then
                                If OBJ1.MTik.LogedIn And MikroTikSettings.Enabled Then
                                    WriteToLog("[DBG_2.0.12] - MT_Base Reinit: " & MikroTikSettings.IP, False)
                                    ReFillMikroTiks(MikroTikSettings.GUID, TikActionInfo.[Edit])
                                End If
                            End If
                        Else
                            ' An object with no Connection is reinitialized by its ParentGUID,
                            ' with no login or enabled check.
                            WriteToLog("[DBG_2.0.12] - MT_Base Reinit2!", False)
                            ReFillMikroTiks(OBJ1.MTik.ParentGUID, TikActionInfo.[Edit])
                        End If
                    Next
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            ' The slow-device check is skipped when there are no more connections than
            ' Get_THREADS_CPU_COUNT(1) returns.
            If MyParams.ConnectParams.Count <= Get_THREADS_CPU_COUNT(1) Then Exit Sub
            Dim AVG As Double = 0
            Dim Counter As Long = 0
            For ij As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim OBJ As MikroTikObjects = MyParams.MTikObjects(ij)
                Dim Mtik As Connection = OBJ.MyConnection
                If Not IsNothing(Mtik) Then
                    ' TMP = -1 marks a connection with no usable average; fewer than 5 samples
                    ' also leave it at -1.
                    Mtik.TMP = -1
                    If Mtik.Enabled Then
                        Dim VL As Long = 0
                        Dim CycleCount As Integer = Mtik.CycleIntervals.Count
                        If CycleCount >= 5 Then
                            For iij As Integer = CycleCount - 1 To 0 Step -1
                                VL += Mtik.CycleIntervals(iij)
                            Next
                            ' "/" gives a Double, which is rounded back into the Long. For
                            ' example, intervals 10, 11, 10, 12 and 10 sum to 53, and 53 / 5 =
                            ' 10.6 is stored as 11.
                            VL /= CycleCount
                            Mtik.TMP = VL
                            AVG += VL
                            Counter += 1
                        End If
                    End If
                End If
            Next
            ' Double division by a zero Counter gives NaN rather than an exception.
            AVG /= Counter
            If Counter <= Get_THREADS_CPU_COUNT(1) Then Exit Sub
            Dim lc As Integer = 0
            For ij As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim OBJ As MikroTikObjects = MyParams.MTikObjects(ij)
                Dim Mtik As Connection = OBJ.MyConnection
                If Not IsNothing(Mtik) Then
                    If Mtik.Enabled And Mtik.TMP > -1 Then
                        ' The thresholds give hysteresis. With AVG 100, TMP 450 gives r 4.5 and
                        ' sets SlowMode. A later TMP of 200 gives r 2, and SlowMode stays set. TMP
                        ' 140 gives r 1.4 and clears it. An AVG below 1 leaves every flag as it
                        ' is.
                        If AVG >= 1 Then
                            Dim r As Single = Mtik.TMP / AVG
                            If r > 4 Then
                                Mtik.SlowMode = True
                            ElseIf r < 1.5 Then
                                Mtik.SlowMode = False
                            End If
                            If Mtik.SlowMode Then lc += 1
                        End If
                    End If
                End If
            Next
            Dim q1 As String = ""
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Class
End Namespace
