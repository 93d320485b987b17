Imports System.Threading
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Namespace ZentaLia
Partial Class BG_Class
#Region "CheckDirectMessages"
    Friend Sub CheckDirectMessages()
        Try
            If (Now - LastCheckDirectMessages).TotalMinutes <= 100 Then Exit Sub
            LastCheckDirectMessages = Now
            Dim cnt_m = DirectMessages.Count - 1
            For k = cnt_m To 0 Step -1
                Dim tm = DirectMessages(k)
                If tm.Loaded Then Continue For
                Dim wc As MyWebClient = New MyWebClient With {
                    .Encoding = New System.Text.UTF8Encoding
                    }
                    Dim url As String = "https://updates.example/direct_messages.php?id=" & Uri.EscapeUriString(tm.ID) &
    "&uniq=" & Uri.EscapeUriString(tm.UNIQ_to_read) &
    "&secret=" & Uri.EscapeUriString(CStr(GetInt64HashCode(MyParams.EldaTor_Secret)))
                Dim ss = wc.DownloadMyString(url, 10000)
                Try
                    If ss.StartsWith("START_MESSAGE=") Then
                        Dim sparams = Split(ss, Chr(1))
                        If sparams.Length >= 6 Then
                            tm.Title = sparams(1)
                            tm.Message = sparams(2)
                            tm.OK_URL = sparams(3)
                            tm.Cancel_URL = sparams(4)
                            tm.AddPersonalID = sparams(5)
                            If sparams.Length > 6 Then tm.OnlyForAdmins = sparams(6)
                            If sparams.Length > 7 Then tm.OK_Text = sparams(7)
                            If sparams.Length > 8 Then tm.Cancel_Text = sparams(8)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                tm.Loaded = True
                wc.Dispose()
                wc = Nothing
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region
#Region "Clear Logs"
    Private Sub ClearLogs()
        Try
            With MyParams
                If .Initialized Then
                    If .SaveSpeeds Then
                        If (Today - .DropSaveSpeedsInterval).TotalDays > (.SaveSpeedsInterval * 30) Then
                            .DropSaveSpeedsInterval = Now
                            Dim DropFrom = Today
                            DropFrom = DropFrom.AddMonths(-.SaveSpeedsInterval)
                            AddToSQLStack("DELETE FROM `trafstat` WHERE `traftime` < '" _
                                          & DropFrom.ToString("yyyy-MM-dd HH:mm:ss") _
                                          & "';" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .SaveChangeOnOfflineStatus Then
                        If (Today - .DropSaveChangeOnOfflineStatusInterval).TotalDays > (.SaveChangeOnOfflineStatusInterval * 30) Then
                            .DropSaveChangeOnOfflineStatusInterval = Now
                            Dim DropFrom = Today
                            DropFrom = DropFrom.AddMonths(-.SaveChangeOnOfflineStatusInterval)
                            AddToSQLStack("DELETE FROM `logons` WHERE `actiondate` < " &
                                          DateToUNIXtime(DropFrom) & ";" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .SavePPP_IPs Then
                        If (Today - .DropSavePPP_IPsInterval).TotalDays > (.SavePPP_IPsInterval * 30) Then
                            .DropSavePPP_IPsInterval = Now
                            Dim DropFrom = Today
                            DropFrom = DropFrom.AddMonths(-.SavePPP_IPsInterval)
                            AddToSQLStack("DELETE FROM `users_ip` WHERE `actiondate` < " &
                                          DateToUNIXtime(DropFrom) & ";" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .SaveTrafOfDay Then
                        If (Today - .DropSaveTrafOfDayInterval).TotalDays > (.SaveTrafOfDayInterval * 30) Then
                            .DropSaveTrafOfDayInterval = Now
                            Dim DropFrom = Today
                            DropFrom = DropFrom.AddMonths(-.SaveTrafOfDayInterval)
                            AddToSQLStack("DELETE FROM `trafofday` WHERE `day` < " &
                                          DateToUNIXtime(DropFrom) & ";" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .ActionsLog Then
                        If (Today - .DropActionsLogInterval).TotalDays > (.ActionsLogInterval * 30) Then
                            .DropActionsLogInterval = Now
                            Dim DropFrom = Today
                            DropFrom = DropFrom.AddMonths(-.ActionsLogInterval)
                            AddToSQLStack("DELETE FROM `actionslog2` WHERE `timeval` < " &
                                          DateToUNIXtime(DropFrom) & ";" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                    If .UseCallerIDlogin Then
                        If (Today - .DropUseCallerIDloginInterval).TotalDays > (.UseCallerIDloginInterval * 30) Then
                            .DropUseCallerIDloginInterval = Now
                            Dim DropFrom = Today
                            DropFrom = DropFrom.AddMonths(-.UseCallerIDloginInterval)
                            AddToSQLStack("DELETE FROM `users_caller_id` WHERE `actiondate` < " &
                                          DateToUNIXtime(DropFrom) & ";" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region
#Region "HTTPs"
    Friend Sub _ProcessHTTPS_WinACME()

        Try
            Dim tURL As New Uri(MyParams.HTTP_Back)

            Dim cDOMAIN As String = tURL.Host


            Dim DomainOK As Boolean = False
            Try

                Dim client As New MyWebClient
                Dim url As String = "https://" & cDOMAIN & "/api.php?action=GET_PUNYCODE&value=" & Uri.EscapeDataString(cDOMAIN) & "&secret=" & MyParams.EldaTor_Secret

                Dim prevCallback As RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
                ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf AcceptAllCertifications)

                Dim xnew As String
                Try
                    xnew = client.DownloadMyString(url, 10000)
                Finally
                    ServicePointManager.ServerCertificateValidationCallback = prevCallback
                End Try
                client.Dispose()
                client = Nothing
                If xnew.Length > 0 And xnew.Length < 75 And Uri.CheckHostName(xnew) = UriHostNameType.Dns Then
                    cDOMAIN = xnew
                    DomainOK = True
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

            If Not DomainOK Then
                Try

                    Dim client As New MyWebClient
                    Dim url As String = "http://updates.example/getpuny.php?value=" & Uri.EscapeDataString(cDOMAIN)
                    Dim xnew As String = client.DownloadMyString(url, 10000)
                    client.Dispose()
                    client = Nothing
                    If xnew.Length > 0 And xnew.Length < 75 And Uri.CheckHostName(xnew) = UriHostNameType.Dns Then
                        cDOMAIN = xnew
                        DomainOK = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            End If


            Dim SuspendedWEB_CAPconns As New List(Of MikroTik)
            Dim ret As String = ""
            Try
                'IP/Firewall/Nat
                If MyParams.NoMoneyToWEB2 Then
                    For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        With MyParams.ConnectParams(i)
                            If Not .Enabled Then Continue For
                            Dim tmt As New MikroTik(.GUID)
                            tmt.ParentGUID = .GUID
                            If Not IsNothing(tmt.ConnectToMikroTik(False)) Then
                                If Not tmt.Login(.Login, .Pass, False, False) Then tmt.Close()
                            End If
                            If tmt.Connected Then
                                tmt.Send("/ip/firewall/nat/print", False)
                                tmt.Send("=.proplist=.id,disabled", False)
                                tmt.Send("?=comment=EldaTor WEB-CAP2", True)
                                Dim xdata = tmt.ReadToEnd(False, 0, False, False)
                                If xdata.Count > 0 Then
                                    Dim mtri = MTstackF.FindParams(xdata(0), Nothing)
                                    If Not mtri.Disabled Then
                                        SuspendedWEB_CAPconns.Add(tmt)
                                        tmt.Tag = mtri.ID
                                        tmt.Send("/ip/firewall/nat/set", False)
                                        tmt.Send("=numbers=" & mtri.ID, False)
                                        tmt.Send("=disabled=yes", True)
                                        tmt.ReadToEnd(False, 0, False, False)
                                    End If
                                End If
                                If Not SuspendedWEB_CAPconns.Contains(tmt) Then tmt.Close()
                            End If
                        End With
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try


            If IsWin Then
                Try
                    ret = PreparePath(ConfPath & "\WinACME\Cert")
                    If Not IO.Directory.Exists(ret) Then MkDir(ret)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    Dim ExistingACMEs = Process.GetProcessesByName("wacs")
                    If Not IsNothing(ExistingACMEs) Then
                        If ExistingACMEs.Length > 0 Then
                            For i = 0 To ExistingACMEs.Length - 1
                                Try
                                    ExistingACMEs(i).Kill()
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try

                Dim strings As String = " --target manual --host """ & cDOMAIN &
                    """ --validation filesystem --webroot """ &
                    MyParams.WEBFolder.TrimEnd(CChar(PathDelemiter)) &
                    """ --store pemfiles --pemfilespath """ & ret & """"

                WriteToLog("ACME: " & strings, False)

                Dim Processor = New ProcessConsole(PreparePath(ConfPath & "\WinACME\wacs.exe"), strings)
                Processor.Start()
                Dim StartTime As Date = Now
                Dim isTermAgreed As Boolean = False
                Dim isPageOpen As Boolean = False
                Dim __prevoutput As Integer = 0
                Dim __prevoutputstring As String = ""
                Try
                    Do Until Processor._process.HasExited
                        If Not isPageOpen Then
                            If Processor._output.ToString.ToLower.Contains("open in default application?") Then
                                Processor._process.StandardInput.WriteLine("y")
                                isPageOpen = True
                            End If
                        End If
                        If Not isTermAgreed Then
                            If Processor._output.ToString.ToLower.Contains("do you agree with the terms?") Then
                                Processor._process.StandardInput.WriteLine("y")
                                isTermAgreed = True
                            End If
                        End If
                        If (Now - StartTime).TotalSeconds > 60 Then
                            Try
                                If Not Processor._process.HasExited Then
                                    WriteToLog("ACME Thread State = " & Processor._process.Threads(0).ThreadState, False)
                                    Processor._process.Kill()
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                            Exit Do
                        Else
                            If Processor._output.ToString.Contains("Certificate [Manual] ") And Processor._output.ToString.EndsWith("created") Then
                                Try
                                    Processor._process.Kill()
                                Catch ex As Exception
                                End Try
                                Exit Do
                            End If
                        End If
                        Thread.Sleep(1)
                        WinDoEvents()
                    Loop
                Catch ex As Exception
                End Try
                WriteToLog("ACME Ret: " & NewLineConst & Processor.OutputData.ToString, False)
                Dim cbc As String = PreparePath(ret & "\" & cDOMAIN & "-chain-only.pem")
                Dim cbf As String = PreparePath(ret & "\" & cDOMAIN & "-crt.pem")
                Dim cbk As String = PreparePath(ret & "\" & cDOMAIN & "-key.pem")
                If IO.File.Exists(cbc) And IO.File.Exists(cbf) And IO.File.Exists(cbk) Then
                    WriteToLog("ACME cert created!", False)
                    Core_Win.WaitALittle(1, False)
                    InitHTTPS(True)
                Else
                    WriteToLog("ACME certificate creation error: " & NewLineConst &
                               cbc & NewLineConst &
                               cbf & NewLineConst &
                               cbk, False)
                    SendToActionHub("winacme1", Reflection.MethodBase.GetCurrentMethod().Name, "ACME certificate creation error!" & NewLineConst & "Ret: " & Processor._output)
                End If

            Else
                Try
                    WriteToLog("[dbg] ACME#6", False)
                    ret = PreparePath("/root/.acme.sh/" & cDOMAIN)
                    Dim ret2 = Core_Win.UnixShell("acme.sh --issue -d " & cDOMAIN & " --webroot " & PreparePath(MyParams.WEBFolder.TrimEnd(CChar(PathDelemiter))))
                    WriteToLog("ACME Ret: " & NewLineConst & ret2, False)
                    Dim c1 As String = ret & "/fullchain.cer"
                    Dim c2 As String = ret & "/" & cDOMAIN & ".cer"
                    Dim c3 As String = ret & "/" & cDOMAIN & ".key"
                    If IO.File.Exists(c1) And IO.File.Exists(c2) And IO.File.Exists(c3) Then
                        WriteToLog("WinACME cert created!", False)
                        Try
                            ret = PreparePath(ConfPath & "\WinACME\cert")
                            If Not IO.Directory.Exists(ret) Then MkDir(ret)
                            IO.File.Copy(c1, ret & "/" & cDOMAIN & "-chain-only.pem", True)
                            IO.File.Copy(c2, ret & "/" & cDOMAIN & "-crt.pem", True)
                            IO.File.Copy(c3, ret & "/" & cDOMAIN & "-key.pem", True)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        Core_Win.WaitALittle(1, False)
                        InitHTTPS(True)
                    Else
                        WriteToLog("ACME certificate creation Error: " & NewLineConst & c1 & NewLineConst & c2 & NewLineConst & c3, False)
                        SendToActionHub("winacme1", Reflection.MethodBase.GetCurrentMethod().Name, "ACME certificate creation error!" & NewLineConst & "Ret: " & ret2)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If

            Try
                If MyParams.NoMoneyToWEB2 Then
                    For i = SuspendedWEB_CAPconns.Count - 1 To 0 Step -1
                        With SuspendedWEB_CAPconns(i)
                            If IsNothing(.Tag) OrElse .Tag.ToString.Length <= 0 Then Continue For
                            If Not .Connected Then
                                Dim pr = .ParentConnection
                                If Not IsNothing(pr) Then
                                    If Not IsNothing(.ConnectToMikroTik(False)) Then
                                        If Not .Login(pr.Login, pr.Pass, False, False) Then .Close()
                                    End If
                                End If
                            End If
                            If .Connected Then
                                .Send("/ip/firewall/nat/set", False)
                                .Send("=numbers=" & .Tag, False)
                                .Send("=disabled=no", True)
                                .ReadToEnd(False, 0, False, False)
                                .Close()
                            End If
                        End With
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub
    Friend Sub ProcessHTTPS()
        Try
            If MyParams.Initialized Then
                If (Now - MyParams.LastCheckHTTPS).TotalDays > 30 Then
                    CheckedHTTPS = True
                    MyParams.LastCheckHTTPS = Now
                    If MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.WinACME Then
                        _ProcessHTTPS_WinACME()
                    ElseIf MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.OpenSSL Then
                        InitHTTPS(True)
                    End If
                End If
                If Not CheckedHTTPS Then
                    If MyParams.HTTPS_CertType >= 0 And
                        MyParams.HTTPS_CertType < 3 And
                        MyParams.HTTP_Back.ToLower.StartsWith("https://") Then
                        CheckedHTTPS = True
                        Dim wc As New MyWebClient
                        Dim prevCallback As RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback
                        Try
                            ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(AddressOf AcceptAllCertifications)
                            wc.DownloadMyString(MyParams.HTTP_Back, 10000)
                        Catch ex As Exception
                            Try
                                MyParams.LastCheckHTTPS = Now
                                If MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.WinACME Then
                                    _ProcessHTTPS_WinACME()
                                ElseIf MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.OpenSSL Then
                                    InitHTTPS(True)
                                End If
                            Catch ex2 As Exception
                                ErrorToLog(ex2, "", False, False, False)
                            End Try
                        Finally
                            ServicePointManager.ServerCertificateValidationCallback = prevCallback
                        End Try
                        wc.Dispose()
                        wc = Nothing
                    End If
                End If
            End If
            If MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.WinACME Then
                If (Now - MyParams.LastWinACMErefresh).TotalSeconds < 0 Then MyParams.LastWinACMErefresh = Nothing
                If (Now - MyParams.LastWinACMErefresh).TotalDays > 30 Then
                    Dim tURL As New Uri(MyParams.HTTP_Back)
                    Dim cDOMAIN As String = tURL.Host
                    If cDOMAIN.Length > 2 Then
                        MyParams.LastWinACMErefresh = Now
                        Dim bgthread = New Thread(New ThreadStart(AddressOf _ProcessHTTPS_WinACME))
                        bgthread.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region
#Region "Check Slow MikroTiks"
    Friend Sub CheckSlowMikroTiks()
        Try
            'проверяем появление тормозных микротиков
            If Not MyParams.Initialized Then Exit Sub
            If Not MyParams.ConnectParams.Count > Get_THREADS_CPU_COUNT(1) Then Exit Sub
            Dim LoadPercent As Double = 0
            Dim MTClales As Long = 0
            Dim c = MyParams.MTikObjects.Count - 1
            For i = c To 0 Step -1
                Dim tmo = MyParams.MTikObjects(i)
                Dim C2 As Settings.Connection = tmo.MyConnection
                If Not IsNothing(C2) Then
                    C2.TMP = -1
                    If C2.Enabled Then
                        Dim cyc As Long = 0
                        Dim cnt = C2.CycleIntervals.Count
                        If cnt >= 5 Then
                            For n = cnt - 1 To 0 Step -1
                                cyc += C2.CycleIntervals(n)
                            Next
                            cyc = cyc / cnt
                            C2.TMP = cyc
                            LoadPercent += cyc
                            MTClales += 1
                        End If
                    End If
                End If
            Next
            LoadPercent = LoadPercent / MTClales
            If MTClales > Get_THREADS_CPU_COUNT(1) Then
                Dim cnt As Integer = 0
                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim tmo = MyParams.MTikObjects(i)
                    Dim C2 As Settings.Connection = tmo.MyConnection
                    If Not IsNothing(C2) Then
                        If C2.Enabled And C2.TMP > -1 Then
                            If LoadPercent >= 1 Then
                                Dim ttt = CSng(C2.TMP / LoadPercent)
                                If ttt >= 3 Then
                                    C2.SlowMode = True
                                ElseIf ttt <= 1.5 Then
                                    C2.SlowMode = False
                                End If
                                If C2.SlowMode Then cnt += 1
                            End If
                        End If
                    End If
                Next
                Dim str = ""
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region
End Class
End Namespace
