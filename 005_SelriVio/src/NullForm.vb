''' <summary>
''' Acts as an invisible startup launcher: the load handler does all the work and then ends the
''' process, so the form is never used as a window. In network-install mode (/NET_INSTALL) it runs
''' the NetInstall dialog and launches the bitness-matching Run executable. Otherwise it makes sure
''' the process is elevated and .NET is present, then loads the installer XML config named on the
''' command line into shared globals through ReadInstallConfig and ReadConfigParam. Next comes
''' either first-start setup or, for deployments with 11 or more clients, an online licence check
''' followed by a version-date check. Only after these checks pass does it stop and update the
''' service.
''' </summary>
Class NullForm

    Private Sub NullForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The splash runs its own modal loop on a separate STA thread so the checks below can
            ' keep running on this thread; it is skipped when running under the SYSTEM account,
            ' where no user desktop is expected.
            If Not Security.Principal.WindowsIdentity.GetCurrent().IsSystem Then
                Dim splash As New LogoSplash
                Dim t As New Threading.Thread(New Threading.ThreadStart(Sub() splash.ShowDialog()))
                t.SetApartmentState(Threading.ApartmentState.STA)
                t.Start()
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Network-install mode is a separate path: it shows NetInstall, starts the runner from the
        ' parent folder and ends the process without reaching any of the checks below.
        If Command().ToUpper.Contains("/NET_INSTALL") Then
            Try
                ExecutablePath = My.Application.Info.DirectoryPath + "\"
                InitStrings()
                WinCore = New WinuxCore
                Dim nf = New NetInstall

                nf.AutoStart2 = True

                nf.ShowDialog()
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            Try
                Dim CurFile = ""

                ' IntPtr.Size is 8 only in a 64-bit process, so the 64-bit runner is chosen to
                ' match the current process.
                If IntPtr.Size = 8 Then
                    CurFile = ExecutablePath + "..\Run64.exe"
                    Shell(CurFile, AppWinStyle.NormalFocus, False, -1)
                Else
                    CurFile = ExecutablePath + "..\Run.exe"
                    Shell(CurFile, AppWinStyle.NormalFocus, False, -1)
                End If
            Catch ex As Exception
                Try
                    GetYesOrNo(ex.Message + vbCrLf + ex.StackTrace, "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                Catch ex1 As Exception
                    ErrorToLog(ex1, "", False, False, False)
                End Try
                ErrorToLog(ex, "", False, False, False)
            End Try
            End
        End If

        ' BaseName is used further down when no config file is passed, to relaunch the matching
        ' runner.
        If IntPtr.Size = 8 Then
            BaseName = "Run64.exe"
        Else
            BaseName = "Run.exe"
        End If


        Try
            ' A failure to add the firewall exception is only logged, so startup continues without
            ' it.
            Shell("netsh firewall add allowedprogram ""c:\ProgramData\EldaTor\bin\EldaTor.exe"" ""EldaTor"" ENABLE", AppWinStyle.Hide)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Try
            WinCore = New WinuxCore
            Dim identity = Security.Principal.WindowsIdentity.GetCurrent()
            Dim principal = New Security.Principal.WindowsPrincipal(identity)
            Dim isElevated = principal.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
            ' A non-administrator instance relaunches itself with the same arguments through the
            ' "runas" verb, which asks for elevation, and then ends; only the elevated copy
            ' continues past this point.
            If Not isElevated Then
                Dim psi = New ProcessStartInfo(Application.ExecutablePath)
                psi.Arguments = Command()
                psi.CreateNoWindow = False
                psi.RedirectStandardOutput = False
                psi.Verb = "runas"
                Process.Start(psi)

                End
            Else
                ' When .NET is missing, the user is prompted, .NET is installed and the main
                ' executable is started, and then this process ends; config loading never happens
                ' on this path.
                If Not WinCore.DetectNetCore("") Then
                    HideSplash = True
                    GetYesOrNo("Please install .Net!", "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                    ExecutablePath = My.Application.Info.DirectoryPath + "\"
                    InitStrings()

                    WinCore.InstallNet(True, False, Nothing)

                    Try
                        Shell(ExecutablePath + "..\EldaTor.exe", AppWinStyle.NormalFocus, False, -1)
                    Catch ex As Exception
                        GetYesOrNo(ex.Message + vbCrLf + ex.StackTrace, "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    End
                End If

                ' The whole command line, stripped of surrounding double quotes, is taken as the
                ' path of the installer config file.
                Dim ConfFile = Command.Trim(Chr(&H22))
                If Not IO.File.Exists(ConfFile) Then
                    ' An empty command line relaunches the runner if it exists next to the parent
                    ' folder. A non-empty path to a missing file, or a missing runner, shows the
                    ' not-found message and starts the service instead; all three cases end the
                    ' process.
                    If ConfFile.Length = 0 Then
                        If IO.File.Exists(My.Application.Info.DirectoryPath + "\..\" + BaseName) Then
                            Shell(My.Application.Info.DirectoryPath + "\..\" + BaseName, AppWinStyle.Hide)
                        Else
                            GoTo con1
                        End If
                    Else
con1:
                        GetYesOrNo("Installer config file not found!", "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                        Shell("NET START EldaTor", AppWinStyle.MinimizedFocus)
                    End If
                    End
                Else

                    ' The config is read before InitStrings, so the Language value it sets can be
                    ' used when the strings are loaded.
                    ReadInstallConfig(ConfFile)

                    InitStrings()
                    WinCore.CheckFilesHelth(My.Application.Info.DirectoryPath + "\..\web")
                End If
            End If

            If ThisIsFirstStart Then
                HideSplash = True
                WinCore.DoFirstStart()
            Else

                Dim ConfFile1 = ConfPath + "\EldaTor.xml"

                Try
                    If IO.File.Exists(ConfFile1) Then
                        Dim X As New Xml.XmlDocument

                        ' Only the head of the main config is parsed: lines are concatenated until
                        ' one contains "<Program ", and then a closing root tag is appended so the
                        ' fragment parses as XML without reading the rest of the file.
                        Dim SR = IO.File.OpenText(ConfFile1)
                        Dim T = ""
                        While Not T.Contains("<Program ")
                            T = T + SR.ReadLine
                        End While

                        T += "</EldaTor_config>"
                        SR.Close()
                        SR.Dispose()

                        X.LoadXml(T)

                        Dim MBConfig = X.SelectSingleNode("/EldaTor_config/Config")

                        Dim MBClients = ""

                        If Not IsNothing(MBConfig) Then
                            If Not IsNothing(MBConfig.Attributes.GetNamedItem("Clients")) Then
                                MBClients = MBConfig.Attributes.GetNamedItem("Clients").Value
                            End If
                        End If
                        ' The licence check below runs only when Clients is numeric and at least
                        ' 11; for example "25" goes on to the check, while "5", a missing
                        ' attribute, a missing file or a parse error all jump to fc1.
                        If IsNumeric(MBClients) Then
                            If MBClients < 11 Then GoTo fc1
                        Else
                            GoTo fc1
                        End If

                        X = Nothing

                    Else
                        GoTo fc1
                    End If
                Catch ex As Exception
                    GoTo fc1
                End Try
                Dim GotLic = False

                Dim MB_LIC As New List(Of String)

                Dim lic_nologic = False

                Try
                    ' Candidate keys come from the first line of the licence file and from the
                    ' "Key" lines of DevInfo.txt, uppercased and deduplicated through IndexOf.
                    Dim LicID As String = PreparePath(ConfPath + "\AutorizedID.lic")


                    If IO.File.Exists(LicID) Then
                        Dim il = IO.File.ReadAllLines(LicID)

                        MB_LIC.Add(il(0).Trim.ToUpper)
                    End If

                    Dim DevInfoTXT = PreparePath(ConfPath + "\DevInfo.txt")

                    If IO.File.Exists(DevInfoTXT) Then
                        Dim DL = IO.File.ReadAllLines(DevInfoTXT)

                        For Each DI In DL
                            ' The prefix is exactly 16 characters, so Remove(0, 16) leaves just
                            ' the key text.
                            If DI.StartsWith("Key         :   ") Then
                                Dim L = DI.Remove(0, 16)
                                If MB_LIC.IndexOf(L.ToUpper) < 0 Then
                                    MB_LIC.Add(L.ToUpper)
                                End If
                            End If
                        Next

                    End If

                    Try
                        Dim HE_test = System.Net.Dns.GetHostEntry(New Uri(My.Settings.LicenseServer).Host)
                    Catch ex As Exception
                    End Try

                    Dim ActResult = ""

                    Try
                        ' Under the SYSTEM account no request is sent and the later decision block
                        ' is also skipped. With no keys at all, GotLic is set so that the check
                        ' passes.
                        If Not Security.Principal.WindowsIdentity.GetCurrent().IsSystem Then
                            If MB_LIC.Count > 0 Then
                                Dim clnt = New MyWebClient
                                For Each KeyStr As String In MB_LIC
                                    ' "+" is percent-encoded because a literal plus in a query
                                    ' string is decoded as a space on the server side.
                                    Dim url As String = My.Settings.LicenseServer & "check_lic.php?id=" & KeyStr.Replace("+", "%2B") & "&filedate=" & DateToUNIXtime(MyParams.Magic_Date)
                                    Dim lpacket = clnt.DownloadMyString(url, 15000)
                                    ' The first key that gets the answer "1" stops the loop.
                                    ' Answers longer than 4 characters are logged for diagnosis,
                                    ' and any other answer just moves on to the next key.
                                    If lpacket = "1" Then
                                        GotLic = True
                                        Exit For
                                    ElseIf lpacket.Length > 4 Then
                                        WriteToLog("[dbg] Strange lpacket = " & lpacket)
                                    End If
                                Next
                            Else
                                GotLic = True
                            End If
                        End If
                    Catch ex As Exception
                        lic_nologic = True
                        ErrorToLog(ex, "", False, False, False)
                        ActResult = ex.Message
                    End Try

                    ' An explicit rejection (no network exception) shows Strings(1280), offers the
                    ' purchase page on OK and exits with code 9 without saving; with QUIET_START
                    ' set, it falls through instead.
                    If Not Security.Principal.WindowsIdentity.GetCurrent().IsSystem Then
                        If MB_LIC.Count > 0 Then
                            If Not GotLic Then
                                If Not lic_nologic Then
                                    If Not QUIET_START Then
                                        HideSplash = True

                                        If GetYesOrNo(Strings(1280), "", MsgBoxStyle.OkCancel, 10, False, DialogResult.OK) Then
                                            BuyUpdates()
                                        End If
                                        NO_SAVE_ON_THIS_EXIT = True
                                        Environment.Exit(9)
                                    End If
                                Else
                                    ' A network or server failure does not block outright: the
                                    ' user can choose OK to continue, while Cancel exits with code
                                    ' 9 without saving.
                                    WriteToLog(Strings(1454))
                                    If Not Security.Principal.WindowsIdentity.GetCurrent().IsSystem Then
                                        If Not GetYesOrNo(Strings(1454) + If(ActResult.Length > 4, vbCrLf + vbCrLf + ActResult, ""), "", vbOKCancel, -1, False, DialogResult.OK) Then
                                            NO_SAVE_ON_THIS_EXIT = True
                                            Environment.Exit(9)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

fc1:

                Try
                    ' The version file's $kassa_ver_int value must lie within 85000 of Magic_Date
                    ' converted by DateToUNIXtime; only a match jumps to cz1.
                    If IO.File.Exists(PreparePath(ExecutablePath + "web\version.php")) Then
                        Dim afile = IO.File.ReadAllLines(PreparePath(ExecutablePath + "web\version.php"), New System.Text.UTF8Encoding(False))
                        For r = 0 To afile.Length - 1
                            If afile(r).Trim().StartsWith("$kassa_ver_int") Then
                                Dim curl = afile(r).Trim()

                                curl = curl.Replace("$kassa_ver_int", "")

                                ' For example, the trimmed line "$kassa_ver_int = '12345';" loses
                                ' its name, Split takes " '12345';", and stripping quotes and the
                                ' semicolon leaves " 12345", which IsNumeric accepts.
                                curl = Split(curl, "=")(1).Replace("'", "").Replace(Chr(&H22), "").Replace(";", "")

                                Dim ut As Integer = CInt(DateToUNIXtime(MyParams.Magic_Date.ToUniversalTime))

                                If Not IsNumeric(curl) Then
                                    Exit For
                                End If

                                ' Worked case: ut = 1000000 with curl = 1050000 gives a difference
                                ' of 50000, which passes; curl = 1100000 gives 100000, which
                                ' leaves the loop and fails the check.
                                If Math.Abs(ut - CInt(curl)) < 85000 Then
                                    GoTo cz1
                                End If
                                Exit For
                            End If
                        Next
                    End If
                    ' Reaching this point means the file, the line or a numeric value was missing,
                    ' or the value was outside the window, so the process exits with code 9
                    ' without saving.
                    WriteToLog(Strings(1461))
                    GetYesOrNo(Strings(1461), "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                    NO_SAVE_ON_THIS_EXIT = True
                    Environment.Exit(9)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
cz1:
                ' The service is stopped before UpdateService runs, so the update does not happen
                ' while the service is running.
                Shell("NET STOP EldaTor", AppWinStyle.Hide)

                HideSplash = True
                WinCore.UpdateService(True, True)
            End If

        Catch ex As Exception
            Try
                GetYesOrNo(ex.Message + vbCrLf + ex.StackTrace, "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
            Catch ex1 As Exception
                ErrorToLog(ex1, "", False, False, False)
            End Try
            ErrorToLog(ex, "", False, False, False)
        End Try

        End
    End Sub

    ''' <summary>
    ''' Opens the purchase page, adding the uppercased licence-file text to the path when it is
    ''' longer than 10 characters; any failure is silently ignored.
    ''' </summary>
    Sub BuyUpdates()
        Try
            Dim ActResult = ""
            Dim LicID = (ConfPath + "\AutorizedID.lic").Replace("\\", "\")

            If IO.File.Exists(LicID) Then
                ActResult = IO.File.ReadAllText(LicID).ToUpper
            End If

            Dim Dev1 As New Process
            If ActResult.Length > 10 Then
                ' "+" is replaced with "PLS" so the key survives as a URL path segment.
                Dev1.StartInfo.FileName = "http://vendor.example/buy/77/" + ActResult.Replace("+", "PLS").ToUpper
            Else
                Dev1.StartInfo.FileName = "http://vendor.example/buy/"
            End If
            Dev1.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies attributes of the /SelriVioConfig root into the shared globals, one ReadConfigParam
    ''' call per setting. A missing root changes nothing, and a load error is logged, leaving any
    ''' values already set in place.
    ''' </summary>
    Sub ReadInstallConfig(CurFileToLoad As String)
        Try
            Dim X As New Xml.XmlDocument
            Try
                X.Load(CurFileToLoad)
                Dim PNotNull = Not IsNothing(X.SelectSingleNode("/SelriVioConfig"))
                If PNotNull Then

                    ReadConfigParam(X, "Language", MyParams.Language)
                    ReadConfigParam(X, "QUIET_START", QUIET_START)

                    ReadConfigParam(X, "CustomConfDir", CustomConfDir)
                    ReadConfigParam(X, "ConfPath", ConfPath)
                    ReadConfigParam(X, "WEBFolder", MyParams.WEBFolder)
                    ReadConfigParam(X, "ExecutablePath", ExecutablePath)
                    ReadConfigParam(X, "CurBadRemote", CurBadRemote)
                    ReadConfigParam(X, "ThisIsFirstStart", ThisIsFirstStart)

                    ReadConfigParam(X, "WEB_CapPort", MyParams.WEB_CapPort)
                    ReadConfigParam(X, "WEB_CapPort2", MyParams.WEB_CapPort2)

                    ReadConfigParam(X, "NO_SAVE_ON_THIS_EXIT", NO_SAVE_ON_THIS_EXIT)
                    ReadConfigParam(X, "INSTAL_SVC_ONLY", INSTAL_SVC_ONLY)
                    ReadConfigParam(X, "Magic_Date", MyParams.Magic_Date)

                    ReadConfigParam(X, "AutoUpdateWEB", MyParams.AutoUpdateWEB)
                    ReadConfigParam(X, "ConfigPathType", MyParams.ConfigPathType)

                    ReadConfigParam(X, "WEB_FTP_Login", MyParams.WEB_FTP_Login)
                    ReadConfigParam(X, "WEB_FTP_Pass", MyParams.WEB_FTP_Pass)
                    ReadConfigParam(X, "WEB_FTP_PassiveMode", MyParams.WEB_FTP_PassiveMode)

                    ReadConfigParam(X, "SFTP_Path", MyParams.SFTP_Path)

                    ReadConfigParam(X, "QUIET_START", QUIET_START)

                    If Not IsNothing(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem("InitDBSchema")) Then
                        ' The schema text is split on a semicolon followed by CRLF, so "A;" + CRLF
                        ' + "B" yields the two statements "A" and "B".
                        CREATE_DB_Q = Split(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem("InitDBSchema").Value, ";" + vbCr + vbLf)
                    End If

                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Because UpdParam is ByRef As Object, the caller's value is boxed on entry and the new value
    ''' is converted back to the caller's type on return. An absent attribute leaves the caller's
    ''' value unchanged.
    ''' </summary>
    Sub ReadConfigParam(X As Xml.XmlDocument, ParamName As String, ByRef UpdParam As Object)
        Try
            Dim PNotNull = Not IsNothing(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem(ParamName))
            If PNotNull Then
                ' A boxed DateTime means the target is a date, so the attribute is read as a
                ' binary Int64 and rebuilt with DateFromBinary; every other target receives the
                ' raw attribute string.
                If TypeOf UpdParam Is DateTime Then
                    UpdParam = DateFromBinary(CLng(X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem(ParamName).Value))
                Else
                    UpdParam = X.SelectSingleNode("/SelriVioConfig").Attributes.GetNamedItem(ParamName).Value
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
