' Builds the PHP configuration loaded by the web portal and by its kassa subfolder, then delivers
' it to the portal folder. Go renders two plugin init scripts, an optional robots.txt and a large
' config.php from MyParams into temporary files under ConfPath. It then copies them locally,
' uploads them over FTP, or uploads them over SFTP, depending on ConfigPathType. After delivery it
' reads the portal's web.ver to set MyParams.WEB_OLD_ALLERT and refreshes Core_Base.WEBLanguages
' from the portal's lng folder. NowWritingConfig and Event_WriteWEBconf are shared with callers: a
' call made while a run is in progress returns at once, and the event is set again when a run
' finishes. Delivery is attempted at most twice, and the config temp file is deleted afterwards.
Imports System.Text
Imports ZentaLia.Core_Base
Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Namespace ZentaLia
Partial Class WebConfig_Writer
    <STAThread>
    Friend Sub Go()
        Try
            ' Re-entry guard: while another run holds NowWritingConfig, this call leaves at once.
            ' Because Exit Sub also skips the release code at the end of the method, the run
            ' already in progress keeps ownership of both the flag and the event.
            If NowWritingConfig Then Exit Sub
            NowWritingConfig = True
            ' Waits up to 999 ms for Event_WriteWEBconf. The result of the wait is ignored, so a
            ' timeout does not cancel the write; the event is set again in the release block at
            ' the end of Go.
            Event_WriteWEBconf.WaitOne(999)
            ' MyError is cleared for each run. Only the FTP branch and the outer delivery handler
            ' assign it, so a successful direct copy or SFTP upload leaves it empty.
            MyError = ""
            ' a, b and c start as the production web folder, FTP login and FTP password. In direct
            ' mode only a is used, as a local folder path; b and c matter only to the FTP and SFTP
            ' branches.
            Dim a As String = MyParams.WEBFolder
            Dim b As String = MyParams.WEB_FTP_Login
            Dim c As String = MyParams.WEB_FTP_Pass
            Dim sftp_path As String = MyParams.SFTP_Path

            ' In test mode all four delivery targets, including the SFTP folder, are swapped for
            ' their Test_ counterparts, so a test run writes to the test folder with the test
            ' credentials.
            If IsTest Then
                a = Test_WEBFolder
                b = Test_WEB_FTP_Login
                c = Test_WEB_FTP_Pass
                sftp_path = Test_SFTPFolder
            End If

            ' A folder value of two characters or fewer counts as unset. Nothing is generated or
            ' delivered, but control still reaches the release block at the end, so the flag is
            ' cleared and the event is set.
            If a.Length > 2 Then
                ' Two separate scripts are built: PhpInits for the portal root and PhpKassaInits
                ' for the kassa subfolder. Each gets the PHP open and close tags even when no
                ' plugin contributes a line, so an empty but valid script is delivered.
                Dim PhpInits As New StringBuilder
                Dim PhpKassaInits As New StringBuilder
                PhpInits.AppendLine("<?php")
                PhpKassaInits.AppendLine("<?php")

                ' A plugin contributes only if it is enabled and its PHP_Command is non-empty. The
                ' command text is appended verbatim as its own line, and plugins whose type is
                ' neither WebPlugin nor KassaPlugin are skipped.
                For Each P In PluginsList
                    If P.Enabled Then
                        If P.PHP_Command.Length > 0 Then
                            If P.PluginType = Plugin.PluginTypes.WebPlugin Then
                                PhpInits.AppendLine(P.PHP_Command)
                            ElseIf P.PluginType = Plugin.PluginTypes.KassaPlugin Then
                                PhpKassaInits.AppendLine(P.PHP_Command)
                            End If
                        End If
                    End If
                Next

                PhpInits.AppendLine("?>")
                PhpKassaInits.AppendLine("?>")

                ' Every generated file is first written under ConfPath with a _tmp-style name and
                ' only later copied or uploaded to its target under a. pathkass1 and pathkass2 are
                ' the direct-mode destinations for the root and kassa plugin scripts.
                Dim PhpTmp0 = PreparePath(ConfPath & "\plugin_init.php0_tmp")
                Dim PhpTmp1 = PreparePath(ConfPath & "\plugin_init.php1_tmp")
                Dim pathkass1 = PreparePath(a & "\plugin_init.php")
                Dim pathkass2 = PreparePath(a & "\kassa\plugin_init.php")

                ' Both robots paths stay empty unless NoWEBindex is set. The direct and FTP
                ' delivery code tests RobotsTXT1.Length before touching the file.
                Dim RobotsTXT1 = ""
                Dim RobotsTXT2 = ""

                Dim encoding2 As Encoding
                Try
                    ' UTF8Encoding(False) writes no byte order mark. A BOM placed before the PHP
                    ' open tag would be sent to the browser as output before any header the script
                    ' sets.
                    encoding2 = New UTF8Encoding(False)
                    Using sw As New IO.StreamWriter(PhpTmp0, False, encoding2)
                        sw.Write(PhpInits.ToString)
                        sw.Close()
                    End Using
                Catch ex As Exception
                    ' A failed write is only logged. The delivery code checks IO.File.Exists on
                    ' each plugin temp file before sending it, so a plugin script that could not
                    ' be written is skipped there instead of stopping the run.
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    encoding2 = New UTF8Encoding(False)
                    Using sw As New IO.StreamWriter(PhpTmp1, False, encoding2)
                        sw.Write(PhpKassaInits.ToString)
                        sw.Close()
                    End Using
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' robots.txt is produced only while NoWEBindex is set, and its two lines block
                    ' every path for every user agent. RobotsTXT2 is the direct-mode destination
                    ' for this file.
                    If MyParams.NoWEBindex Then
                        RobotsTXT1 = PreparePath(ConfPath & "\robots.txt_tmp")
                        RobotsTXT2 = PreparePath(a & "\robots.txt")

                        Dim robotsEncoding As Encoding
                        robotsEncoding = New UTF8Encoding(False)
                        Using sw As New IO.StreamWriter(RobotsTXT1, False, robotsEncoding)
                            sw.Write("User-agent: *" & vbCrLf & "Disallow: /")
                            sw.Close()
                        End Using
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' config.php is written to PathTMP first. Path___ is its direct-mode destination
                ' in the portal folder.
                Dim PathTMP = PreparePath(ConfPath & "\Config.php_tmp")

                Dim Path___ = PreparePath(a & "\config.php")

                ' SOBJ collects the whole of config.php. A Boolean setting that is concatenated,
                ' or passed to Replace, turns into the text True or False, so PHP receives it as a
                ' string; the 'True' comparisons generated further down depend on this.
                Dim SOBJ As New StringBuilder

                ' Inside this With block a leading dot refers to MyParams. The few lines that name
                ' MyParams explicitly reach the same object.
                With MyParams
                    SOBJ.AppendLine("<?php")
                    ' Strings(n) pulls localized text from the program's string table. In this
                    ' method it supplies PHP comment lines and the messages the generated code
                    ' prints.
                    SOBJ.AppendLine("  //" & Strings(909))
                    ' error_reporting(0) silences PHP errors by default. When WEBDebug is set,
                    ' error output is switched back on later, after the includes.
                    SOBJ.AppendLine("  error_reporting(0);")
                    SOBJ.AppendLine("")
                    ' Only the whole-hour part of the local base UTC offset is used, and daylight
                    ' saving is not applied. For UTC+5:30, Hours is 5, so both $TimeOffset and the
                    ' value passed to timezone_name_from_abbr are 18000; for UTC-3 both are
                    ' -10800.
                    Dim dtn = TimeZoneInfo.Local
                    SOBJ.AppendLine("  // " & Strings(1029))
                    SOBJ.AppendLine("  $TimeOffset = " & CStr(dtn.BaseUtcOffset.Hours * 3600) & ";")
                    ' timezone_name_from_abbr with an empty abbreviation makes PHP choose a zone
                    ' name from the offset in seconds. The third argument 0 asks for a zone
                    ' without daylight saving.
                    SOBJ.AppendLine("  date_default_timezone_set(timezone_name_from_abbr('', #VAR#, 0));".Replace("#VAR#", CStr(dtn.BaseUtcOffset.Hours * 3600)))
                    SOBJ.AppendLine("")

                    ' $UseWEB ends up as 'True' or 'False'. The check generated after the includes
                    ' stops the portal with a message whenever it is not exactly 'True'.
                    SOBJ.AppendLine("  $UseWEB = '#L#';".Replace("#L#", CStr(.BillParams.UseWEB)))
                    SOBJ.AppendLine("")

                    SOBJ.AppendLine("  $PHP_API_Port = '#L#';".Replace("#L#", .PHP_API_Port))
                    ' String settings go through EscapeString before being placed inside
                    ' single-quoted PHP literals. Settings inserted without it are placed exactly
                    ' in their string form.
                    SOBJ.AppendLine("  $TalraRen_IP = '#L#';".Replace("#L#", EscapeString(.TalraRen_IP)))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $Language = '#LNG#';".Replace("#LNG#", EscapeString(.WEB_Language)))
                    ' $Language and $Language_Kassa both start from WEB_Language. The translation
                    ' block near the end of the file lets a cookie override each of them
                    ' separately.
                    SOBJ.AppendLine("  $Language_Kassa = '#LNG#';".Replace("#LNG#", EscapeString(.WEB_Language)))
                    SOBJ.AppendLine("  $UserCanChangeLanguage = '#LNG#';".Replace("#LNG#", .UserCanChangeWEBlanguage))


                    ' Values written without quotes pass through Int, so PHP receives a bare
                    ' number instead of the words True or False.
                    SOBJ.AppendLine("  $StockModule = #LNG#;".Replace("#LNG#", Int(.Activation.NoProblemStock)))
                    SOBJ.AppendLine("  $LockStockItemsToMasters = #LNG#;".Replace("#LNG#", Int(.LockStockItemsToMasters)))

                    SOBJ.AppendLine("  $GenerateIP = #LNG#;".Replace("#LNG#", Int(.BillParams.GenCrendalsIP)))
                    SOBJ.AppendLine("  $GenerateCredentials = #LNG#;".Replace("#LNG#", Int(.BillParams.GenCrendals)))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // " & Strings(910))
                    SOBJ.AppendLine("  $AutoLogonIfIPMatch = '#L#';".Replace("#L#", .AutoLogonIfIPMatch))
                    SOBJ.AppendLine("  $GetIPfromJava = '#L#';".Replace("#L#", .JavaIP))
                    SOBJ.AppendLine("  $SingleIPLogon = '#L#';".Replace("#L#", .SingleIPLogon))
                    SOBJ.AppendLine("  $ShowContractOnFirstLogon = '#L#';".Replace("#L#", .ShowContractOnFirstLogon))
                    SOBJ.AppendLine("  $FirstLogonPage = '#L#';".Replace("#L#", EscapeString(.FirstLogonPage)))
                    SOBJ.AppendLine("  $NoInternetWithoutOferta = #L#;".Replace("#L#", Int(.NoInternetWithoutOferta)))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $use_agent = '#AG#';".Replace("#AG#", .UseAgent))
                    SOBJ.AppendLine("  $use_chaiser = '#c#';".Replace("#c#", .BillParams.EnableKassa))
                    SOBJ.AppendLine("  $CashiersPreemptiveAuthorization = '#c#';".Replace("#c#", Int(.CashiersPreemptiveAuthorization)))
                    SOBJ.AppendLine("  $PortalName = '#VAR#';".Replace("#VAR#", EscapeString(.PortalName)))

                    ' HTTP_Back is normalised in place on MyParams, so the change outlives this
                    ' run. Unless the value is exactly a bare scheme, trailing slashes collapse to
                    ' exactly one: 'host//' becomes 'host/'.
                    If .HTTP_Back.ToUpper <> "HTTP://" And .HTTP_Back.ToUpper <> "HTTPS://" Then .HTTP_Back = .HTTP_Back.TrimEnd("/") & "/"

                    If Not .HTTP_Back.ToLower.TrimStart().StartsWith("http://") And Not .HTTP_Back.ToLower.TrimStart().StartsWith("https://") Then .HTTP_Back = ("http://" & .HTTP_Back).Replace("///", "//")

                    ' $PortalAddress, and $PaySite further down, take HTTP_Back after both
                    ' normalisation steps above.
                    SOBJ.AppendLine("  $PortalAddress = '#VAR#';".Replace("#VAR#", EscapeString(.HTTP_Back)))

                    SOBJ.AppendLine("  $Web1Cap = '#VAR#';".Replace("#VAR#", EscapeString(.HTTP_Back.TrimEnd("/") & ":" & .WEB_CapPort & "/")))
                    SOBJ.AppendLine("  $Web2Cap = '#VAR#';".Replace("#VAR#", EscapeString(.HTTP_Back.TrimEnd("/") & ":" & .WEB_CapPort2 & "/")))
                    SOBJ.AppendLine("  $WEB_Pass_Restore = '#VAR#';".Replace("#VAR#", .WEB_Pass_Restore))
                    SOBJ.AppendLine("  $WEB_Pass_Restore_Email = '#VAR#';".Replace("#VAR#", .WEB_Pass_Restore_Email))
                    SOBJ.AppendLine("  $SMS_RestoreWithoutLogin = '#VAR#';".Replace("#VAR#", .SMS_RestoreWithoutLogin))
                    SOBJ.AppendLine("  $UserCanChangePassword = '#VAR#';".Replace("#VAR#", .UserCanChangePassword))

                    SOBJ.AppendLine("  $NoCaseSensitiveLogin = " & Int(.NoCaseSensitiveLogin) & ";")
                    ' Kbit_Size is written without quotes, so its string form becomes a bare PHP
                    ' expression.
                    SOBJ.AppendLine("  $Kbit_Size = " & .Kbit_Size & ";")

                    SOBJ.AppendLine("  $RocomendedSummOnInteger = " & Int(.RocomendedSummOnInteger) & ";")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $AutoRecheckUsersMobTel = #VAR#;".Replace("#VAR#", Int(.AutoRecheckUsersMobTel)))
                    SOBJ.AppendLine("  $AutoRecheckUsersMobTelInterval = #VAR#;".Replace("#VAR#", .AutoRecheckUsersMobTelInterval))
                    SOBJ.AppendLine("  $BookmarkMessage = #VAR#;".Replace("#VAR#", Int(.BookmarkMessage)))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $AllowAutoCredit = '#VAR#';".Replace("#VAR#", .AllowAutoCredit))
                    SOBJ.AppendLine("  $ClientCanReadTickets = '#VAR#';".Replace("#VAR#", .ClientCanReadTickets))
                    SOBJ.AppendLine("  $MarkOldTickets = #VAR#;".Replace("#VAR#", Int(.SelectOldTickets)))
                    SOBJ.AppendLine("  $OldTicketsRepairTime = #VAR#;".Replace("#VAR#", .OldTicketsRemontTime))
                    SOBJ.AppendLine("  $OldTicketsConnectTime = #VAR#;".Replace("#VAR#", .OldTicketsConnectTime))
                    SOBJ.AppendLine("  $OldTicketsOtherTime = #VAR#;".Replace("#VAR#", .OldTicketsOtherTime))
                    ' OldTicketsVisible is read at indexes 0, 1 and 2, so the setting must hold at
                    ' least three entries. They become a three-element PHP array of Int values.
                    SOBJ.AppendLine("  $OldTicketsVisible = array(" & Int(MyParams.OldTicketsVisible(0)) & "," & Int(MyParams.OldTicketsVisible(1)) & "," & Int(MyParams.OldTicketsVisible(2)) & ");")
                    SOBJ.AppendLine("  $ClientCanChangeMAC = #VAR#;".Replace("#VAR#", Int(.ClientCanChangeMAC)))
                    SOBJ.AppendLine("  $EnablePayCards = '#VAR#';".Replace("#VAR#", .EnablePayCards))

                    SOBJ.AppendLine("  $sendmoney = '" & .CanSendMoney & "';")
                    SOBJ.AppendLine("  $sendmoney2 = '" & .CanSendMoney2 & "';")

                    SOBJ.AppendLine("  $curr = '" & EscapeString(.CurrencyName) & "';")
                    SOBJ.AppendLine("  $VAT = " & Math.Round(.GlobalVAT, 1) & ";")
                    SOBJ.AppendLine("  $autoprintreceipt = '" & .AutoPrintReceipt & "';")
                    SOBJ.AppendLine("  $doublereceipt = '" & .DoubleReceipt & "';")
                    SOBJ.AppendLine("  $UseWebAuth = '" & .UseWEBAuth & "';")
                    ' $AutoWebAuth is True only when both AutoWEBAuth and UseWEBAuth are set, so
                    ' automatic web authorization never appears enabled while web authorization
                    ' itself is off.
                    SOBJ.AppendLine("  $AutoWebAuth = '" & (.AutoWEBAuth And .UseWEBAuth) & "';")

                    SOBJ.AppendLine("  $WEB_AuthAddOnlyGrayIP = '" & Int(.WEB_AuthAddOnlyGrayIP) & "';")

                    SOBJ.AppendLine("  $HotSpotWebAuth = '" & .WhenLogonGotoHotspot & "';")

                    SOBJ.AppendLine("  $UseNewWEB = '" & .UseNewWEB & "';")

                    SOBJ.AppendLine("  $ToArchiveAfter = '" & .ToArchiveAfter & "';")
                    SOBJ.AppendLine("  $ArchiveWEBLogin = '" & .ArchiveWEBLogin & "';")

                    SOBJ.AppendLine("  $UseCardEnter = '" & .UseCardEnter & "';")
                    ' $UseCardForCreateClient repeats UseCardEnter; no separate setting stands
                    ' behind it.
                    SOBJ.AppendLine("  $UseCardForCreateClient = '#AG#';".Replace("#AG#", .UseCardEnter))
                    SOBJ.AppendLine("  $Card_RegistrOnlyDirectLink = '" & Int(.Card_RegistrOnlyDirectLink) & "';")
                    SOBJ.AppendLine("  $Card_RegistrFullData = '" & Int(.Card_RegistrFullData) & "';")
                    SOBJ.AppendLine("  $Card_RegistrShowOferta = '" & Int(.Card_RegistrShowOferta) & "';")
                    SOBJ.AppendLine("  $SMS_Registr = '" & .SMS_Registr & "';")
                    SOBJ.AppendLine("  $SMS_RegistrOnlyDirectLink = '" & Int(.SMS_RegistrOnlyDirectLink) & "';")
                    SOBJ.AppendLine("  $SMS_RegistrFullData = '" & Int(.SMS_RegistrFullData) & "';")
                    SOBJ.AppendLine("  $SMS_RegistrShowOferta = '" & Int(.SMS_RegistrShowOferta) & "';")
                    SOBJ.AppendLine("  $Email_Registr = '" & .Email_Registr & "';")
                    SOBJ.AppendLine("  $Email_RegistrOnlyDirectLink = '" & Int(.Email_RegistrOnlyDirectLink) & "';")
                    SOBJ.AppendLine("  $Email_RegistrFullData = '" & Int(.Email_RegistrFullData) & "';")
                    SOBJ.AppendLine("  $Email_RegistrShowOferta = '" & Int(.Email_RegistrShowOferta) & "';")
                    SOBJ.AppendLine("  $CashFromUsersToMoneyAcc = " & Int(.CashFromUsersToMoneyAcc) & ";")

                    SOBJ.AppendLine("  $UseMaskedLogin = " & Int(.UseMaskedLogin) & ";")
                    SOBJ.AppendLine("  $LoginPattern = '" & EscapeString(.LoginPattern) & "';")
                    SOBJ.AppendLine("  $LoginPlaceholder = '" & EscapeString(.LoginPlaceholder) & "';")
                    SOBJ.AppendLine("  $LoginInputSlot = '" & EscapeString(.LoginInputSlot) & "';")

                    SOBJ.AppendLine("  $UseMaskedTel = " & Int(.UseMaskedTel) & ";")
                    SOBJ.AppendLine("  $TelPattern = '" & EscapeString(.TelPattern) & "';")
                    SOBJ.AppendLine("  $TelPlaceholder = '" & EscapeString(.TelPlaceholder) & "';")
                    SOBJ.AppendLine("  $TelInputSlot = '" & EscapeString(.TelInputSlot) & "';")

                    SOBJ.AppendLine("  $ShowNews = '" & .ShowNews & "';")

                    ' DP turns DefWEBPageID into the portal start page. An ID that matches no case
                    ' leaves DP empty, and the News case gives news.php only while ShowNews is on,
                    ' otherwise index.php.
                    Dim DP As String = ""
                    Select Case .DefWEBPageID
                        Case Settings.DefWEBpageInfo.DefaultPage
                            DP = "index.php"
                        Case Settings.DefWEBpageInfo.TariffsAndServices
                            DP = "index.php?page=two"
                        Case Settings.DefWEBpageInfo.Payments
                            DP = "index.php?page=four"
                        Case Settings.DefWEBpageInfo.Settings
                            DP = "index.php?page=three"
                        Case Settings.DefWEBpageInfo.Help
                            DP = "index.php?page=six"
                        Case Settings.DefWEBpageInfo.News
                            If .ShowNews Then DP = "news.php" Else DP = "index.php"
                        Case Settings.DefWEBpageInfo.Custom
                            ' For the Custom choice the stored CustomDefWEBpage text is used
                            ' verbatim. It is escaped only when it is written into the PHP line
                            ' below.
                            DP = .CustomDefWEBpage
                    End Select
                    SOBJ.AppendLine("  $CustomDefWEBpage = '" & EscapeString(DP) & "';")

                    SOBJ.AppendLine("  $UsePHPeval = " & Int(.UsePHPeval) & ";")

                    SOBJ.AppendLine("  $MikroBILL_Secret = '" & EscapeString(.MikroBILL_Secret) & "';")

                    SOBJ.AppendLine("  $KashiersCanSeeMoneyStat = '" & .KashiersCanSeeMoneyStat & "';")

                    SOBJ.AppendLine("  $ClientContractLen = '" & .ClientContractLen & "';")
                    SOBJ.AppendLine("  $LoginEqContract = '" & .LoginEqContract & "';")

                    SOBJ.AppendLine("  $SMS_Tel_Prefix = '" & EscapeString(.SMS_Tel_AddPrefix) & "';")
                    SOBJ.AppendLine("  $ShowTrafChart = " & Int(.ShowTrafChart) & ";")

                    ' MapCenterCoords is accepted only as exactly two ';'-separated parts that are
                    ' both numeric. Each part is tested after BadDecimalSeparator is swapped for
                    ' GoodDecimalSeparator. '10;20' passes, while '10' or '10;20;30' fall back to
                    ' the fixed default pair.
                    Dim MapCenterCoords = MyParams.MapCenterCoords.Split(";")

                    Dim MapCenterCoords2 = MyParams.MapCenterCoords

                    ' If the value passes, it is written exactly as stored, without the separator
                    ' swap used for the test.
                    If (MapCenterCoords.Length = 2 AndAlso (IsNumeric(MapCenterCoords(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And IsNumeric(MapCenterCoords(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)))) = False Then
                        MapCenterCoords2 = "55.75492624024045;37.62019557141111"
                    End If

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $UserCanChangeTarif = '" & .UserCanChangeTarif & "';")
                    ' Login and password lengths are written without quotes, so PHP reads them as
                    ' numbers.
                    SOBJ.AppendLine("  $ClientLoginLen = " & .LoginLenght & ";")
                    SOBJ.AppendLine("  $ClientPassLen = " & .PassLenght & ";")
                    SOBJ.AppendLine("  $ClientCanStartAt1st = '" & .UserCanStartAt1st & "';")
                    SOBJ.AppendLine("  $WEB_Basement = '" & EscapeString(.WEB_Basement) & "';")


                    SOBJ.AppendLine("  $YandexMapKey = '" & EscapeString(.YandexMapKey) & "';")
                    SOBJ.AppendLine("  $MapCenterCoords = '" & EscapeString(MapCenterCoords2) & "';")

                    SOBJ.AppendLine("")
                    ' Every TV block below writes three parallel values from its own settings: the
                    ' use flag, the _By_Client flag and the NeedFIO flag. All three are inserted
                    ' without escaping.
                    SOBJ.AppendLine("  // TV - Smotreshka")
                    SOBJ.AppendLine("  $UseTV = '#VAR#';".Replace("#VAR#", .UseSmotreshka))
                    SOBJ.AppendLine("  $ClientCanActivateTV = '#VAR#';".Replace("#VAR#", .Smotreshka_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName = '#VAR#';".Replace("#VAR#", .SmotreshkaNeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - Omega")
                    SOBJ.AppendLine("  $UseOmegaTV = '#VAR#';".Replace("#VAR#", .UseOmegaTV))
                    SOBJ.AppendLine("  $ClientCanActivateTV_Omega = '#VAR#';".Replace("#VAR#", .OmegaTV_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_Omega = '#VAR#';".Replace("#VAR#", .OmegaTVNeedFIO))
                    ' In this block only the two key settings go through EscapeString.
                    SOBJ.AppendLine("  $OmegaTV_PrivateKey = '#VAR#';".Replace("#VAR#", EscapeString(.OmegaTV_PrivateKey)))
                    SOBJ.AppendLine("  $OmegaTV_PublicKey = '#VAR#';".Replace("#VAR#", EscapeString(.OmegaTV_PublicKey)))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - 24h")
                    SOBJ.AppendLine("  $Use24hTV = '#VAR#';".Replace("#VAR#", .Use24hTV))
                    SOBJ.AppendLine("  $ClientCanActivateTV_24h = '#VAR#';".Replace("#VAR#", .TV24h_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_24h = '#VAR#';".Replace("#VAR#", .TV24hNeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - TrinitY")
                    SOBJ.AppendLine("  $UseTrinitY = '#VAR#';".Replace("#VAR#", .UseTrinityTV))
                    SOBJ.AppendLine("  $ClientCanActivateTV_TrinitY = '#VAR#';".Replace("#VAR#", .TrinitY_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_TrinitY = '#VAR#';".Replace("#VAR#", .TrinityTVNeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - Sweet.TV")
                    SOBJ.AppendLine("  $UseSweetTV = '#VAR#';".Replace("#VAR#", .UseSweetTV))
                    SOBJ.AppendLine("  $ClientCanActivateTV_Sweet = '#VAR#';".Replace("#VAR#", .Sweet_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_Sweet = '#VAR#';".Replace("#VAR#", .SweetTVNeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - Wink")
                    SOBJ.AppendLine("  $UseWinkTV = '#VAR#';".Replace("#VAR#", .UseWink))
                    SOBJ.AppendLine("  $ClientCanActivateTV_Wink = '#VAR#';".Replace("#VAR#", .Wink_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_Wink = '#VAR#';".Replace("#VAR#", .Wink_NeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - Prosto")
                    SOBJ.AppendLine("  $UseProstoTV = '#VAR#';".Replace("#VAR#", .UseProstoTV))
                    SOBJ.AppendLine("  $ClientCanActivateTV_Prosto = '#VAR#';".Replace("#VAR#", .ProstoTV_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_Prosto = '#VAR#';".Replace("#VAR#", .ProstoTVNeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - Megogo")
                    SOBJ.AppendLine("  $UseMegogoTV = '#VAR#';".Replace("#VAR#", .UseMegogoTV))
                    SOBJ.AppendLine("  $ClientCanActivateTV_Megogo = '#VAR#';".Replace("#VAR#", .MegogoTV_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_Megogo = '#VAR#';".Replace("#VAR#", .MegogoTVNeedFIO))

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TV - IPTVPORTAL")
                    SOBJ.AppendLine("  $UseIPTVPORTAL = '#VAR#';".Replace("#VAR#", .UseIPTVPORTAL))
                    SOBJ.AppendLine("  $ClientCanActivateTV_IPTVPORTAL = '#VAR#';".Replace("#VAR#", .IPTVPORTAL_By_Client))
                    SOBJ.AppendLine("  $NoTVWithoutFullName_IPTVPORTAL = '#VAR#';".Replace("#VAR#", .IPTVPORTAL_NeedFIO))

                    ' WEB_IP_Filter_Objects receives, through Add_IP, a filter line for each
                    ' provider address accepted in the blocks below. Server and white-list
                    ' addresses are added later, and the list reaches config.php only when
                    ' Use_WEB_IP_Filter is on.
                    Dim WEB_IP_Filter_Objects As New List(Of String)
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // LiqPay")
                    SOBJ.AppendLine("  $EnablePayCreditCards = '#VAR#';".Replace("#VAR#", .EnablePayCreditCards))
                    SOBJ.AppendLine("  $LiqpayTitle = '" & EscapeString(.LiqpayTitle) & "';")
                    SOBJ.AppendLine("  $UseLiqPayStdTitle = " & Int(.UseLiqPayStdTitle) & ";")
                    ' Rates are turned into text in the current culture, and a comma is then
                    ' replaced with a dot, so PHP gets a number literal: in a culture that writes
                    ' 27,5 the output is 27.5.
                    SOBJ.AppendLine("  $Money_RUB = " & .Money_RUR.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Money_USD = " & .Money_USD.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Money_EUR = " & .Money_EUR.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Money_UAH = " & .Money_UAH.ToString.Replace(",", ".") & ";")

                    SOBJ.AppendLine("  $LiqpayMinPlat = '" & .LiqpayMinPlat & "';")
                    ' The iframe setting becomes a double-quoted PHP string that holds either
                    ' target='myiframe' or nothing.
                    SOBJ.AppendLine("  $LiqPay_PayInIframe = " & Chr(34) & If(.LiqPay_PayInIframe, "target='myiframe'", "") & Chr(34) & ";")
                    SOBJ.AppendLine("  $LiqPay_NoCommision = '#VAR#';".Replace("#VAR#", .LiqPay_ProviderComission))
                    SOBJ.AppendLine("  $LiqPay_Commission = " & .OnlinePayComm_LiqPay.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $LiqPay_Commission2 = " & .OnlinePayComm_LiqPay2.ToString.Replace(",", ".") & ";")

                    Dim Is4 As New StringBuilder
                    SOBJ.AppendLine("  $UseLiqPay_IPFilter = '#VAR#';".Replace("#VAR#", .UseLiqPayIPFilter))
                    Is4.Append("  $LiqPay_allowed_ips = array(")
                    For Each LiqMikrotiks In .LiqPayAllowedIP
                        If LiqMikrotiks.Length > 6 Then Is4.Append("'" & EscapeString(LiqMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(LiqMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    ' TrimEnd removes the comma left after the last item, so two entries give
                    ' array('a','b') and an empty list gives array().
                    SOBJ.AppendLine(Is4.ToString.TrimEnd(",") & ");")
                    ' The same builder is cleared and reused for the linked-object list, so
                    ' nothing from the IP line leaks into it.
                    Is4.Clear()

                    Is4.Append("  $LiqPay_allowed_objects = array(")
                    For Each LiqMikrotiks In .LiqPay_LinkedGUIDs
                        ' Linked GUIDs are appended without quotes or escaping, so PHP sees them
                        ' as bare literals: with items 5 and 7 the line becomes array(5,7).
                        Is4.Append(LiqMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is4.ToString.TrimEnd(",") & ");")


                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Payeer")
                    SOBJ.AppendLine("  $EnablePayECash = '#VAR#';".Replace("#VAR#", .EnablePayWithPayeer))
                    SOBJ.AppendLine("  $PayeerTitle = '" & EscapeString(.PayeerTitle) & "';")

                    SOBJ.AppendLine("  $UsePayeerStdTitle = " & Int(.UsePayeerStdTitle) & ";")
                    SOBJ.AppendLine("  $Payeer_ShopID = '" & EscapeString(.PayeerShopID) & "';")
                    SOBJ.AppendLine("  $Payeer_ShopKey = '" & EscapeString(.PayeerShopKey) & "';")
                    ' Same pattern as the iframe value above: either target='myiframe' inside
                    ' double quotes, or an empty string.
                    SOBJ.AppendLine("  $UseIframe = " & Chr(34) & If(.PayInIframe, "target='myiframe'", "") & Chr(34) & ";")
                    SOBJ.AppendLine("  $PayeerMinPlat = '" & CStr(.PayeerMinPlat) & "';")
                    SOBJ.AppendLine("  $Payeer_Commission = " & .OnlinePayComm_Payeer.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Payeer_Commission2 = " & .OnlinePayComm_Payeer2.ToString.Replace(",", ".") & ";")

                    ' Is1 goes through the same two phases as the previous builder: first the
                    ' allowed IP array, then, after Clear, the bare linked-object array.
                    Dim Is1 As New StringBuilder
                    SOBJ.AppendLine("  $UsePayeer_IPFilter = '#VAR#';".Replace("#VAR#", .UsePayeerIPFilter))
                    Is1.Append("  $Payeer_allowed_ips = array(")
                    For Each PayeerMikrotiks In .PayeerAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is1.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is1.ToString.TrimEnd(",") & ");")
                    Is1.Clear()

                    Is1.Append("  $Payeer_allowed_objects = array(")
                    For Each PayeerMikrotiks In .Payeer_LinkedGUIDs
                        Is1.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is1.ToString.TrimEnd(",") & ");")
                    SOBJ.AppendLine("")

                    SOBJ.AppendLine("  // Modulbank")
                    SOBJ.AppendLine("  $EnableModulbank = '#VAR#';".Replace("#VAR#", .UseModulbank))
                    SOBJ.AppendLine("  $ModulbankTitle = '" & EscapeString(.ModulbankTitle) & "';")
                    SOBJ.AppendLine("  $UseModulbankStdTitle = " & Int(.UseModulbankStdTitle) & ";")
                    SOBJ.AppendLine("  $ModulbankUseReceipts = " & Int(.ModulbankUseReceipts) & ";")
                    ' The minimum payment gets the same comma-to-dot conversion as the rates and
                    ' is written unquoted, unlike the quoted minimums of some earlier providers.
                    SOBJ.AppendLine("  $ModulbankMinPlat = " & .Modulbank_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Modulbank_Commission = " & .OnlinePayComm_Modulbank.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Modulbank_Commission2 = " & .OnlinePayComm_Modulbank2.ToString.Replace(",", ".") & ";")
                    ' IsModulbank follows the shared pattern: filtered, escaped IPs that also feed
                    ' Add_IP, then unquoted linked GUIDs.
                    Dim IsModulbank As New StringBuilder
                    SOBJ.AppendLine("  $UseModulbank_IPFilter = '#VAR#';".Replace("#VAR#", .UseModulbankIPFilter))
                    IsModulbank.Append("  $Modulbank_allowed_ips = array(")
                    For Each PayeerMikrotiks In .Modulbank_AllowedIP
                        If PayeerMikrotiks.Length > 6 Then IsModulbank.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(IsModulbank.ToString.TrimEnd(",") & ");")
                    IsModulbank.Clear()
                    IsModulbank.Append("  $Modulbank_allowed_objects = array(")
                    For Each PayeerMikrotiks In .Modulbank_LinkedGUIDs
                        IsModulbank.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(IsModulbank.ToString.TrimEnd(",") & ");")
                    SOBJ.AppendLine("")

                    ' This provider writes only an allowed IP array, with no linked-object list,
                    ' so PHP code that expects a $..._allowed_objects variable will not find one
                    ' for it.
                    SOBJ.AppendLine("  // Comepay")
                    SOBJ.AppendLine("  $EnableComepay = '#VAR#';".Replace("#VAR#", .UseComepay))
                    SOBJ.AppendLine("  $ComepaySecrertWord = '#VAR#';".Replace("#VAR#", EscapeString(.ComepaySecretWord)))
                    SOBJ.AppendLine("  $Compay_Commission = " & .OnlinePayComm_Compay.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $UseComepay_IPFilter = '#VAR#';".Replace("#VAR#", .UseComepayIPFilter))

                    Dim Is17 As New StringBuilder
                    Is17.Append("  $Comepay_allowed_ips = array(")
                    For Each ComepayMikrotiks In .ComepayAllowedIP
                        If ComepayMikrotiks.Length > 6 Then Is17.Append("'" & EscapeString(ComepayMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(ComepayMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is17.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Onpay")
                    SOBJ.AppendLine("  $EnableOnpay = '#VAR#';".Replace("#VAR#", .UseOnpay))
                    SOBJ.AppendLine("  $OnpayTitle = '" & EscapeString(.OnpayTitle) & "';")
                    SOBJ.AppendLine("  $UseOnpayStdTitle = " & Int(.UseOnpayStdTitle) & ";")
                    SOBJ.AppendLine("  $OnpayLogin = '#VAR#';".Replace("#VAR#", EscapeString(.Onpay_Login)))
                    SOBJ.AppendLine("  $OnpaySecrertWord = '#VAR#';".Replace("#VAR#", EscapeString(.Onpay_SecretCode)))
                    SOBJ.AppendLine("  $OnpayVerifyAddress = '#VAR#';".Replace("#VAR#", EscapeString(.Onpay_VerifyAddress)))
                    SOBJ.AppendLine("  $OnpayEmail = '#VAR#';".Replace("#VAR#", EscapeString(.Onpay_Email)))
                    ' This flag is lower-cased before insertion, so PHP code comparing it must
                    ' expect lower-case text rather than the capitalised form the other flags
                    ' keep.
                    SOBJ.AppendLine("  $Onpay_ProviderComission = '#VAR#';".Replace("#VAR#", .Onpay_ProviderComission.ToString.ToLower))
                    SOBJ.AppendLine("  $Onpay_Commission = " & .OnlinePayComm_Onpay.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Onpay_Commission2 = " & .OnlinePayComm_Onpay2.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Onpay_MinPlat = " & .Onpay_MinPlat.ToString.Replace(",", ".") & ";")

                    Dim Is15 As New StringBuilder
                    SOBJ.AppendLine("  $UseOnpay_IPFilter = '#VAR#';".Replace("#VAR#", .UseOnpayIPFilter))
                    Is15.Append("  $Onpay_allowed_ips = array(")
                    For Each OnPayMikrotiks In .OnpayAllowedIP
                        If OnPayMikrotiks.Length > 6 Then Is15.Append("'" & EscapeString(OnPayMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(OnPayMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is15.ToString.TrimEnd(",") & ");")
                    Is15.Clear()
                    ' This variable is spelled $OnPay_ while the rest of the block uses $Onpay_.
                    ' PHP variable names are case-sensitive, so readers of this list must use this
                    ' exact spelling.
                    Is15.Append("  $OnPay_allowed_objects = array(")
                    For Each OnPayMikrotiks In .Onpay_LinkedGUIDs
                        Is15.Append(OnPayMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is15.ToString.TrimEnd(",") & ");")


                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Payplug")
                    SOBJ.AppendLine("  $EnablePayplug = '#VAR#';".Replace("#VAR#", .UsePayplug))


                    SOBJ.AppendLine("  $PayPlugTitle = '" & EscapeString(.PayPlugTitle) & "';")
                    SOBJ.AppendLine("  $UsePayPlugStdTitle = " & Int(.UsePayPlugStdTitle) & ";")
                    SOBJ.AppendLine("  $PayPlug_Shop = '#VAR#';".Replace("#VAR#", EscapeString(.PayPlug_Shop)))
                    SOBJ.AppendLine("  $PayPlug_KEY = '#VAR#';".Replace("#VAR#", EscapeString(.PayPlug_KEY)))
                    SOBJ.AppendLine("  $PayplugMinPlat = '#VAR#';".Replace("#VAR#", .PayplugMinPlat))
                    SOBJ.AppendLine("  $PayPlug_PayInIframe = " & Chr(34) & If(.PayPlug_PayInIframe, "target='myiframe'", "") & Chr(34) & ";")
                    SOBJ.AppendLine("  $PayPlug_Commission = " & .OnlinePayComm_PayPlug.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $PayPlug_Commission2 = " & .OnlinePayComm_PayPlug2.ToString.Replace(",", ".") & ";")

                    ' Is16 repeats the two-phase list pattern for this provider: an IP array
                    ' first, then its linked objects.
                    Dim Is16 As New StringBuilder
                    SOBJ.AppendLine("  $UsePayPlug_IPFilter = '#VAR#';".Replace("#VAR#", .UsePayPlugIPFilter))
                    Is16.Append("  $PayPlug_allowed_ips = array(")
                    For Each PayPlugMikrotiks In .PayPlugAllowedIP
                        If PayPlugMikrotiks.Length > 6 Then Is16.Append("'" & EscapeString(PayPlugMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayPlugMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is16.ToString.TrimEnd(",") & ");")
                    Is16.Clear()
                    Is16.Append("  $PayPlug_allowed_objects = array(")
                    For Each PayPlugMikrotiks In .PayPlug_LinkedGUIDs
                        Is16.Append(PayPlugMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is16.ToString.TrimEnd(",") & ");")



                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Yandex.Money")
                    SOBJ.AppendLine("  $EnableYandexPay = '#VAR#';".Replace("#VAR#", .UseYa))
                    SOBJ.AppendLine("  $YandexTitle = '" & EscapeString(.YandexTitle) & "';")
                    SOBJ.AppendLine("  $UseYandexStdTitle = " & Int(.UseYandexStdTitle) & ";")
                    SOBJ.AppendLine("  $Yandex_NoCommision = '#VAR#';".Replace("#VAR#", .Ya_ProviderComission))
                    SOBJ.AppendLine("  $Yandex_Commission = " & .OnlinePayComm_Ya.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Yandex_Commission2 = " & .OnlinePayComm_Ya2.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Yandex_MinPlat = " & .Ya_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Yandex_PhonePay = '" & .Ya_PhonePay & "';")

                    ' Is7 builds this provider's IP list and then, after Clear, its linked-object
                    ' list, both ending through TrimEnd so an empty source yields array().
                    Dim Is7 As New StringBuilder
                    SOBJ.AppendLine("  $UseYandex_IPFilter = '#VAR#';".Replace("#VAR#", .UseYandexIPFilter))
                    Is7.Append("  $Yandex_allowed_ips = array(")
                    For Each PayeerMikrotiks In .YandexAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is7.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is7.ToString.TrimEnd(",") & ");")
                    Is7.Clear()
                    Is7.Append("  $Yandex_allowed_objects = array(")
                    For Each PayeerMikrotiks In .YaMoney_LinkedGUIDs
                        Is7.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is7.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Yandex.Kassa")
                    SOBJ.AppendLine("  $EnableYandexKassaPay = '#VAR#';".Replace("#VAR#", .UseYaKassa))
                    SOBJ.AppendLine("  $YandexKassaTitle = '" & EscapeString(.YandexKassaTitle) & "';")
                    SOBJ.AppendLine("  $UseYandexKassaStdTitle = " & Int(.UseYandexKassaStdTitle) & ";")
                    SOBJ.AppendLine("  $YandexKassa_Commission = " & .OnlinePayComm_YaKassa.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $YandexKassa_Commission2 = " & .OnlinePayComm_YaKassa2.ToString.Replace(",", ".") & ";")
                    ' This provider carries a third commission value in addition to the usual two.
                    SOBJ.AppendLine("  $YandexKassa_Commission3 = " & .OnlinePayComm_YaKassa3.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $YaKassaShopID = '" & EscapeString(.YaKassaShopID) & "';")
                    SOBJ.AppendLine("  $YaKassaShopKey = '" & EscapeString(.YaKassaShopKey) & "';")

                    ' Is8 applies the same filtered IP list and bare GUID list pattern to this
                    ' provider's settings.
                    Dim Is8 As New StringBuilder
                    SOBJ.AppendLine("  $UseYandexKassa_IPFilter = '#VAR#';".Replace("#VAR#", .UseYaKassaIPFilter))
                    Is8.Append("  $YandexKassa_allowed_ips = array(")
                    For Each PayeerMikrotiks In .YaKassaAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is8.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is8.ToString.TrimEnd(",") & ");")
                    Is8.Clear()
                    Is8.Append("  $YandexKassa_allowed_objects = array(")
                    For Each PayeerMikrotiks In .YaKassa_LinkedGUIDs
                        Is8.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is8.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // PayHUB")
                    ' The enable flag here goes through Int and is written unquoted, while most
                    ' providers above write theirs as quoted text.
                    SOBJ.AppendLine("  $EnablePayHUB = #VAR#;".Replace("#VAR#", Int(.UsePayHUB)))
                    SOBJ.AppendLine("  $PayHUBTitle = '" & EscapeString(.PayHUBTitle) & "';")
                    SOBJ.AppendLine("  $UsePayHUBStdTitle = " & Int(.UsePayHUBStdTitle) & ";")
                    SOBJ.AppendLine("  $PayHUB_Commission = " & .OnlinePayComm_PayHUB.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $PayHUB_Commission2 = " & .OnlinePayComm_PayHUB2.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $PayHUBMinPlat = " & .PayHUBMinPlat.ToString.Replace(",", ".") & ";")

                    ' Is5 follows the shared pattern; every IP it accepts is also handed to Add_IP
                    ' for the web filter.
                    Dim Is5 As New StringBuilder
                    SOBJ.AppendLine("  $UsePayHUB_IPFilter = '#VAR#';".Replace("#VAR#", .UsePayHUBIPFilter))
                    Is5.Append("  $PayHUB_allowed_ips = array(")
                    For Each PayHUBMikrotiks In .PayHUBAllowedIP
                        If PayHUBMikrotiks.Length > 6 Then Is5.Append("'" & EscapeString(PayHUBMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayHUBMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is5.ToString.TrimEnd(",") & ");")
                    Is5.Clear()
                    Is5.Append("  $PayHUB_allowed_objects = array(")
                    For Each PayHUBMikrotiks In .PayHUB_LinkedGUIDs
                        Is5.Append(PayHUBMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is5.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Krasplat")
                    SOBJ.AppendLine("  $EnableKrasplat = '#VAR#';".Replace("#VAR#", .UseKrasplat))
                    SOBJ.AppendLine("  $KrasplatSecretWord = '#VAR#';".Replace("#VAR#", EscapeString(.KrasplatSecretWord)))
                    SOBJ.AppendLine("  $KrasplatSecretWord2 = '#VAR#';".Replace("#VAR#", EscapeString(.KrasplatSecretWord2)))
                    SOBJ.AppendLine("  $Krasplat_Commission = " & .OnlinePayComm_Krasplat.ToString.Replace(",", ".") & ";")

                    ' Is6 builds only an IP list; this provider has no linked-object array.
                    Dim Is6 As New StringBuilder
                    SOBJ.AppendLine("  $UseKrasplat_IPFilter = '#VAR#';".Replace("#VAR#", .UseKrasplatIPFilter))
                    Is6.Append("  $Krasplat_allowed_ips = array(")
                    For Each PayeerMikrotiks In .KrasplatAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is6.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is6.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Gorod74")
                    SOBJ.AppendLine("  $EnableGorod74 = '#VAR#';".Replace("#VAR#", .UseGorod74))
                    SOBJ.AppendLine("  $Gorod74Login = '#VAR#';".Replace("#VAR#", EscapeString(.Gorod74Login)))
                    SOBJ.AppendLine("  $Gorod74Password = '#VAR#';".Replace("#VAR#", EscapeString(.Gorod74Password)))
                    SOBJ.AppendLine("  $Gorod74ServiceID = '#VAR#';".Replace("#VAR#", EscapeString(.Gorod74ServiceID)))
                    SOBJ.AppendLine("  $Gorod74_Commission = " & .OnlinePayComm_Krasplat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Gorod74MinPlat = " & .Gorod74MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Gorod74Title = '" & EscapeString(.Gorod74Title) & "';")
                    SOBJ.AppendLine("  $UseGorod74StdTitle = " & Int(.UseGorod74StdTitle) & ";")

                    ' Is11 builds the IP list, then is cleared and reused for the linked GUIDs.
                    Dim Is11 As New StringBuilder
                    SOBJ.AppendLine("  $UseGorod74_IPFilter = '#VAR#';".Replace("#VAR#", .UseGorod74IPFilter))
                    Is11.Append("  $Gorod74_allowed_ips = array(")
                    For Each PayeerMikrotiks In .Gorod74_AllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is11.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is11.ToString.TrimEnd(",") & ");")

                    Is11.Clear()
                    Is11.Append("  $Gorod74_allowed_objects = array(")
                    For Each PayeerMikrotiks In .Gorod74_LinkedGUIDs
                        Is11.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is11.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // NonStop")
                    SOBJ.AppendLine("  $Enable24NonStop = '#VAR#';".Replace("#VAR#", .UseNonStop))
                    SOBJ.AppendLine("  $NonStop24SecrertWord = '#VAR#';".Replace("#VAR#", EscapeString(.NonStop_SecretCode)))
                    SOBJ.AppendLine("  $NonStop24Service = '#VAR#';".Replace("#VAR#", EscapeString(.NonStop_Service)))
                    ' The commission is placed through a #VAR# Replace rather than concatenation,
                    ' but the text is the same comma-to-dot converted number.
                    SOBJ.AppendLine("  $NonStop24_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_NonStop.ToString.Replace(",", ".")))

                    ' Is13 writes only an IP list for this provider.
                    Dim Is13 As New StringBuilder

                    SOBJ.AppendLine("  $UseNonStop_IPFilter = '#VAR#';".Replace("#VAR#", .UseNonStopIPFilter))
                    Is13.Append("  $NonStop_allowed_ips = array(")
                    For Each PayeerMikrotiks In .NonStopAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is13.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is13.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Citypay (payberry.ru, pbkiosk.ru)")
                    SOBJ.AppendLine("  $EnableCitypay = '#VAR#';".Replace("#VAR#", .UseCitypay))
                    SOBJ.AppendLine("  $CitypaySecrertWord = '#VAR#';".Replace("#VAR#", EscapeString(.Citypay_SecretCode)))
                    SOBJ.AppendLine("  $CitypayService = '#VAR#';".Replace("#VAR#", EscapeString(.Citypay_Service)))
                    SOBJ.AppendLine("  $Citypay_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_Citypay.ToString.Replace(",", ".")))

                    SOBJ.AppendLine("  $UseCitypay_IPFilter = '#VAR#';".Replace("#VAR#", .UseCityPayIPFilter))
                    ' Is14 follows the IP-only pattern: no linked-object array is produced for
                    ' this provider.
                    Dim Is14 As New StringBuilder
                    Is14.Append("  $Citypay_allowed_ips = array(")
                    For Each PayeerMikrotiks In .CitypayAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is14.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is14.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Sberbank")
                    ' The enable and test flags are concatenated directly, so they appear as
                    ' 'True' or 'False' inside the quotes.
                    SOBJ.AppendLine("  $EnableSberbank = '" & .UseSberbank & "';")
                    SOBJ.AppendLine("  $SberbankTitle = '" & EscapeString(.SberbankTitle) & "';")
                    SOBJ.AppendLine("  $UseSberbankStdTitle = " & Int(.UseSberbankStdTitle) & ";")
                    SOBJ.AppendLine("  $Sberbank_IsTest = '" & .Sberbank_IsTest & "';")
                    SOBJ.AppendLine("  $Sberbank_MinPlat = " & .Sberbank_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $SberbankUsername = '" & EscapeString(.SberbankUsername) & "';")
                    SOBJ.AppendLine("  $SberbankPassword = '" & EscapeString(.SberbankPassword) & "';")
                    SOBJ.AppendLine("  $Sberbank_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_Sberbank.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $Sberbank_Commission2 = #VAR#;".Replace("#VAR#", .OnlinePayComm_Sberbank2.ToString.Replace(",", ".")))

                    SOBJ.AppendLine("  $UseSberbank_IPFilter = '#VAR#';".Replace("#VAR#", .UseSberbankIPFilter))
                    ' Is3 produces the allowed IP array and then the linked-object array for this
                    ' provider.
                    Dim Is3 As New StringBuilder
                    Is3.Append("  $Sberbank_allowed_ips = array(")
                    For Each PayeerMikrotiks In .SberbankAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is3.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is3.ToString.TrimEnd(",") & ");")
                    Is3.Clear()
                    Is3.Append("  $Sberbank_allowed_objects = array(")
                    For Each PayeerMikrotiks In .Sberbank_LinkedGUIDs
                        Is3.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is3.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Click.uz")
                    ' The enable flag goes through Int and is written unquoted.
                    SOBJ.AppendLine("  $EnableClick = " & Int(.UseClick) & ";")
                    SOBJ.AppendLine("  $ClickTitle = '" & EscapeString(.ClickTitle) & "';")
                    SOBJ.AppendLine("  $UseClickStdTitle = " & Int(.UseClickStdTitle) & ";")
                    SOBJ.AppendLine("  $Click_MinPlat = " & .Click_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Click_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_Click.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $Click_Commission2 = #VAR#;".Replace("#VAR#", .OnlinePayComm_Click.ToString.Replace(",", ".")))

                    SOBJ.AppendLine("  $UseClick_IPFilter = '#VAR#';".Replace("#VAR#", .UseClickIPFilter))
                    ' Is9 repeats the two-phase list pattern.
                    Dim Is9 As New StringBuilder
                    Is9.Append("  $Click_allowed_ips = array(")
                    For Each PayeerMikrotiks In .ClickAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is9.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is9.ToString.TrimEnd(",") & ");")
                    Is9.Clear()
                    Is9.Append("  $Click_allowed_objects = array(")
                    For Each PayeerMikrotiks In .Click_LinkedGUIDs
                        Is9.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is9.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Paycom.uz")
                    ' As in the block above, the enable flag is an unquoted Int value.
                    SOBJ.AppendLine("  $EnablePayMe = " & Int(.UsePayMe) & ";")
                    SOBJ.AppendLine("  $PayMeTitle = '" & EscapeString(.PayMeTitle) & "';")
                    SOBJ.AppendLine("  $UsePayMeStdTitle = " & Int(.UsePayMeStdTitle) & ";")
                    SOBJ.AppendLine("  $PayMe_MinPlat = " & .PayMe_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $PayMe_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_PayMe.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $PayMe_Commission2 = #VAR#;".Replace("#VAR#", .OnlinePayComm_PayMe.ToString.Replace(",", ".")))

                    SOBJ.AppendLine("  $UsePayMe_IPFilter = '#VAR#';".Replace("#VAR#", .UsePayMeIPFilter))
                    ' Is10 builds this provider's IP list and its linked GUID list.
                    Dim Is10 As New StringBuilder
                    Is10.Append("  $PayMe_allowed_ips = array(")
                    For Each PayeerMikrotiks In .PayMeAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is10.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is10.ToString.TrimEnd(",") & ");")
                    Is10.Clear()
                    Is10.Append("  $PayMe_allowed_objects = array(")
                    For Each PayeerMikrotiks In .PayMe_LinkedGUIDs
                        Is10.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is10.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // iPay.ua")
                    SOBJ.AppendLine("  $EnableiPay = " & Int(.UseiPay) & ";")
                    SOBJ.AppendLine("  $iPayTitle = '" & EscapeString(.iPayTitle) & "';")
                    SOBJ.AppendLine("  $UseiPayStdTitle = " & Int(.UseiPayStdTitle) & ";")
                    SOBJ.AppendLine("  $iPay_MinPlat = " & .iPay_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $iPay_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_iPay.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $iPay_Commission2 = #VAR#;".Replace("#VAR#", .OnlinePayComm_iPay.ToString.Replace(",", ".")))

                    SOBJ.AppendLine("  $UseiPay_IPFilter = '#VAR#';".Replace("#VAR#", .UseiPayIPFilter))
                    ' Is12 builds this provider's IP list and its linked GUID list.
                    Dim Is12 As New StringBuilder
                    Is12.Append("  $iPay_allowed_ips = array(")
                    For Each PayeerMikrotiks In .iPayAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is12.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is12.ToString.TrimEnd(",") & ");")
                    Is12.Clear()
                    Is12.Append("  $iPay_allowed_objects = array(")
                    For Each PayeerMikrotiks In .iPay_LinkedGUIDs
                        Is12.Append(PayeerMikrotiks & ",")
                    Next
                    SOBJ.AppendLine(Is12.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Citypaysu (citypay.su)")
                    SOBJ.AppendLine("  $EnableCitypaySU = '#VAR#';".Replace("#VAR#", .UseCitypaySU))
                    SOBJ.AppendLine("  $CitypaySU_MinPlat = " & .CitypaySU_MinPlat.ToString.Replace(",", ".") & ";")

                    SOBJ.AppendLine("  $UseCitypaySU_IPFilter = '#VAR#';".Replace("#VAR#", .UseCityPaySUIPFilter))
                    Dim Is18 As New StringBuilder
                    ' The array prefix is assembled from two literals and carries one extra space,
                    ' which PHP ignores.
                    Is18.Append("  $CitypaySU_allowed_ips = " & " array(")
                    For Each PayeerMikrotiks In .CitypaySUAllowedIP
                        If PayeerMikrotiks.Length > 6 Then Is18.Append("'" & EscapeString(PayeerMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(PayeerMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is18.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // KASService")
                    SOBJ.AppendLine("  $EnableKASService = '#VAR#';".Replace("#VAR#", .UseKASService))

                    SOBJ.AppendLine("  $UseKASService_IPFilter = '#VAR#';".Replace("#VAR#", .UseKASServiceIPFilter))
                    ' Is20 writes only an IP list.
                    Dim Is20 As New StringBuilder
                    Is20.Append("  $KASService_allowed_ips = array(")
                    For Each KASServiceMikrotiks In .KASServiceAllowedIP
                        If KASServiceMikrotiks.Length > 6 Then Is20.Append("'" & EscapeString(KASServiceMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(KASServiceMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is20.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // City24 (city-pay.com.ua)")
                    SOBJ.AppendLine("  $EnableCity24 = '#VAR#';".Replace("#VAR#", .UseCity24))

                    SOBJ.AppendLine("  $UseCity24_IPFilter = '#VAR#';".Replace("#VAR#", .UseCity24IPFilter))
                    ' ISCity24 writes only an IP list.
                    Dim ISCity24 As New StringBuilder
                    ISCity24.Append("  $City24_allowed_ips = array(")
                    For Each Element In .City24AllowedIP
                        If Element.Length > 6 Then ISCity24.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISCity24.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // LugaPay")
                    SOBJ.AppendLine("  $EnableLugaPay = '#VAR#';".Replace("#VAR#", .UseLugaPay))

                    SOBJ.AppendLine("  $UseLugaPay_IPFilter = '#VAR#';".Replace("#VAR#", .UseLugaPayIPFilter))
                    ' Is21 writes only an IP list.
                    Dim Is21 As New StringBuilder
                    Is21.Append("  $LugaPay_allowed_ips = array(")
                    For Each LugaPaySource In .LugaPayAllowedIP
                        If LugaPaySource.Length > 6 Then Is21.Append("'" & EscapeString(LugaPaySource) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(LugaPaySource) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is21.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // EasyPay (easypay.ua)")
                    ' This block carries both minimum and maximum payment limits, each written as
                    ' a dot-decimal number.
                    SOBJ.AppendLine("  $EnableEasyPay = '#VAR#';".Replace("#VAR#", .UseEasypaySU))
                    SOBJ.AppendLine("  $EasyPay_ServiceID= '#VAR#';".Replace("#VAR#", EscapeString(.EasyPayServiceID)))
                    SOBJ.AppendLine("  $EasyPay_MinPlat = " & .EasyPay_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $EasyPay_MaxPlat = " & .EasyPay_MaxPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $EasyPay_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_EasypaySU.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $EasyPayInWEB = #VAR#;".Replace("#VAR#", Int(.EasyPayInWEB)))
                    SOBJ.AppendLine("  $EasyPayShopID = '#VAR#';".Replace("#VAR#", EscapeString(.EasyPayShopID)))
                    SOBJ.AppendLine("  $UseEasyPayStdTitle = #VAR#;".Replace("#VAR#", Int(.UseEasyPayStdTitle)))
                    SOBJ.AppendLine("  $EasyPayTitle = '#VAR#';".Replace("#VAR#", EscapeString(.EasyPayTitle)))

                    ' ISEasy writes only an IP list, using the same six-character threshold.
                    Dim ISEasy As New StringBuilder
                    SOBJ.AppendLine("  $UseEasypay_IPFilter = '#VAR#';".Replace("#VAR#", .UseEasyPayIPFilter))
                    ISEasy.Append("  $Easypay_allowed_ips = array(")
                    For Each Element In .EasyPayAllowedIP
                        If Element.Length > 6 Then ISEasy.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISEasy.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // EasyPay (easypay.am)")
                    SOBJ.AppendLine("  $EnableEasyPayAM = '#VAR#';".Replace("#VAR#", .UseEasypayAM))
                    SOBJ.AppendLine("  $EasyPayAM_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_EasypayAM.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $EasyPayAM_Token = '#VAR#';".Replace("#VAR#", EscapeString(.EasyPayAM_Token)))

                    ' ISEasyAM writes only an IP list.
                    Dim ISEasyAM As New StringBuilder
                    SOBJ.AppendLine("  $UseEasypayAM_IPFilter = '#VAR#';".Replace("#VAR#", .UseEasyPayAMIPFilter))
                    ISEasyAM.Append("  $EasypayAM_allowed_ips = array(")
                    For Each Element In .EasyPayAMAllowedIP
                        If Element.Length > 6 Then ISEasyAM.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISEasyAM.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Sistema.ru")
                    SOBJ.AppendLine("  $EnableSistema = '#VAR#';".Replace("#VAR#", .UseSistema))
                    SOBJ.AppendLine("  $Sistema_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_Sistema.ToString.Replace(",", ".")))

                    ' ISSistema writes only an IP list.
                    Dim ISSistema As New StringBuilder
                    SOBJ.AppendLine("  $UseSistema_IPFilter = '#VAR#';".Replace("#VAR#", .UseSistemaIPFilter))
                    ISSistema.Append("  $Sistema_allowed_ips = array(")
                    For Each Element In .SistemaAllowedIP
                        If Element.Length > 6 Then ISSistema.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISSistema.ToString.TrimEnd(",") & ");")


                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // MobiDram")
                    SOBJ.AppendLine("  $EnableMobiDRAM = '#VAR#';".Replace("#VAR#", .UseMobiDRAM))
                    SOBJ.AppendLine("  $MobiDRAM_Commission = #VAR#;".Replace("#VAR#", .OnlinePayComm_MobiDRAM.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $MobiDRAM_Token = '#VAR#';".Replace("#VAR#", EscapeString(.MobiDRAM_Token)))

                    ' ISMobiDRAM writes only an IP list.
                    Dim ISMobiDRAM As New StringBuilder
                    SOBJ.AppendLine("  $UseMobiDRAM_IPFilter = '#VAR#';".Replace("#VAR#", .UseMobiDramIPFilter))
                    ISMobiDRAM.Append("  $MobiDRAM_allowed_ips = array(")
                    For Each Element In .MobiDramAllowedIP
                        If Element.Length > 6 Then ISMobiDRAM.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISMobiDRAM.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Privat24 (privat24.ua)")
                    SOBJ.AppendLine("  $EnablePrivat24 = '#VAR#';".Replace("#VAR#", .UsePrivat24))
                    SOBJ.AppendLine("  $Privat24InWEB = #VAR#;".Replace("#VAR#", Int(.Privat24InWEB)))

                    SOBJ.AppendLine("  $Privat24_Token = '#VAR#';".Replace("#VAR#", EscapeString(.Privat24_Token)))
                    SOBJ.AppendLine("  $Privat24_MinPlat = #VAR#;".Replace("#VAR#", .Privat24_MinPlat.ToString.Replace(",", ".")))
                    SOBJ.AppendLine("  $UsePrivat24StdTitle = " & Int(.UsePrivat24StdTitle) & ";")
                    SOBJ.AppendLine("  $Privat24Title = '" & EscapeString(.Privat24Title) & "';")
                    SOBJ.AppendLine("  $Privat24Comission = " & .OnlinePayComm_Privat24.ToString.Replace(",", ".") & ";")
                    ' The search option, service ID and company ID are inserted without escaping;
                    ' only the service name goes through EscapeString.
                    SOBJ.AppendLine("  $Privat24SearchOption = '#VAR#';".Replace("#VAR#", .PrivatIdentOptions))
                    SOBJ.AppendLine("  $Privat24ServiceID = '#VAR#';".Replace("#VAR#", .Privat24ServiceID))
                    SOBJ.AppendLine("  $Privat24CompanyID = '#VAR#';".Replace("#VAR#", .Privat24CompanyID))
                    SOBJ.AppendLine("  $Privat24ServiceName = '#VAR#';".Replace("#VAR#", EscapeString(.Privat24ServiceName)))

                    ' ISPrivat24 writes only an IP list.
                    Dim ISPrivat24 As New StringBuilder
                    SOBJ.AppendLine("  $UsePrivat24_IPFilter = '#VAR#';".Replace("#VAR#", .UsePrivat24IPFilter))
                    ISPrivat24.Append("  $Privat24_allowed_ips = array(")
                    For Each Element In .Privat24AllowedIP
                        If Element.Length > 6 Then ISPrivat24.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISPrivat24.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // 2Click.mobile")
                    SOBJ.AppendLine("  $EnableClick2 = '#VAR#';".Replace("#VAR#", .UseClick2))

                    ' As in the block above, only the service name is escaped; the other
                    ' identifiers are placed as stored.
                    SOBJ.AppendLine("  $Click2SearchOption = '#VAR#';".Replace("#VAR#", .Click2IdentOptions))
                    SOBJ.AppendLine("  $Click2ServiceID = '#VAR#';".Replace("#VAR#", .Click2ServiceID))
                    SOBJ.AppendLine("  $Click2CompanyID = '#VAR#';".Replace("#VAR#", .Click2CompanyID))
                    SOBJ.AppendLine("  $Click2ServiceName = '#VAR#';".Replace("#VAR#", EscapeString(.Click2ServiceName)))

                    ' ISClick2 writes only an IP list.
                    Dim ISClick2 As New StringBuilder
                    SOBJ.AppendLine("  $UseClick2_IPFilter = '#VAR#';".Replace("#VAR#", .UseClick2IPFilter))
                    ISClick2.Append("  $Click2_allowed_ips = array(")
                    For Each Element In .Click2AllowedIP
                        If Element.Length > 6 Then ISClick2.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISClick2.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // TelCell (tel-cell.am)")
                    SOBJ.AppendLine("  $EnableTelCell = '#VAR#';".Replace("#VAR#", .UseTelCell))

                    ' ISTelcell writes only an IP list.
                    Dim ISTelcell As New StringBuilder
                    SOBJ.AppendLine("  $UseTelCell_IPFilter = '#VAR#';".Replace("#VAR#", .UseTelCellIPFilter))
                    ISTelcell.Append("  $TelCell_allowed_ips = array(")
                    For Each Element In .TelCellAllowedIP
                        If Element.Length > 6 Then ISTelcell.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISTelcell.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // HayPost")
                    SOBJ.AppendLine("  $EnableHayPost = '#VAR#';".Replace("#VAR#", .UseHayPost))
                    SOBJ.AppendLine("  $HayPostToken = '#VAR#';".Replace("#VAR#", EscapeString(.HayPostToken)))

                    ' ISHayPost writes only an IP list.
                    Dim ISHayPost As New StringBuilder
                    SOBJ.AppendLine("  $UseHayPost_IPFilter = '#VAR#';".Replace("#VAR#", .UseHayPostIPFilter))
                    ISHayPost.Append("  $HayPost_allowed_ips = array(")
                    For Each Element In .HayPostAllowedIP
                        If Element.Length > 6 Then ISHayPost.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISHayPost.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Qiwi")
                    SOBJ.AppendLine("  $Qiwi_Commission = " & .OnlinePayComm_QIWI.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $QiwiPurse = '" & EscapeString(.QiwiPurse) & "';")
                    SOBJ.AppendLine("  $UseQiwiBox = '" & .UseQiwiBox & "';")
                    SOBJ.AppendLine("  $QiwiBoxTitle = '" & EscapeString(.QiwiBoxTitle) & "';")
                    SOBJ.AppendLine("  $UseQiwiBoxStdTitle = " & Int(.UseQiwiBoxStdTitle) & ";")

                    ' This block writes a linked-object list but no allowed IP array.
                    Dim ISQIWIQiwiBox As New StringBuilder
                    ISQIWIQiwiBox.Append("  $QiwiBox_allowed_objects = array(")
                    For Each Element In .QiwiBox_LinkedGUIDs
                        ISQIWIQiwiBox.Append(Element & ",")
                    Next
                    SOBJ.AppendLine(ISQIWIQiwiBox.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // OSMP QIWI")
                    SOBJ.AppendLine("  $UseOSMP_Qiwi = '" & .UseQiwi & "';")
                    SOBJ.AppendLine("  $OSMP_Qiwi_ProviderID = '" & .OSMP_Qiwi_ProviderID & "';")
                    SOBJ.AppendLine("  $OSMP_Qiwi_Commission = " & .OnlinePayComm_OSMP_Qiwi.ToString.Replace(",", ".") & ";")

                    ' The three OSMP blocks that follow write separate flags and separate IP
                    ' arrays, and all three feed the same shared web filter through Add_IP.
                    Dim ISOSMPQiwi As New StringBuilder
                    SOBJ.AppendLine("  $UseOSMP_IPFilter_Qiwi = '#VAR#';".Replace("#VAR#", .UseOSMPIPFilter_Qiwi))
                    ISOSMPQiwi.Append("  $OSMP_allowed_ips_Qiwi = array(")
                    For Each Element In .OSMPAllowedIP_Qiwi
                        If Element.Length > 6 Then ISOSMPQiwi.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISOSMPQiwi.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // OSMP")
                    SOBJ.AppendLine("  $UseOSMP = '" & .UseOSMP & "';")

                    Dim ISOSMP As New StringBuilder
                    SOBJ.AppendLine("  $UseOSMP_IPFilter = '#VAR#';".Replace("#VAR#", .UseOSMPIPFilter))
                    ISOSMP.Append("  $OSMP_allowed_ips = array(")
                    For Each Element In .OSMPAllowedIP
                        If Element.Length > 6 Then ISOSMP.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISOSMP.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // OSMP_SBRF")
                    SOBJ.AppendLine("  $UseOSMP_SBRF = '" & .UseOSMP_SBRF & "';")

                    Dim ISOSMP_SBRF As New StringBuilder
                    SOBJ.AppendLine("  $UseOSMP_SBRF_IPFilter = '#VAR#';".Replace("#VAR#", .UseOSMPIPFilter_SBRF))
                    ISOSMP_SBRF.Append("  $OSMP_SBRF_allowed_ips = array(")
                    For Each Element In .OSMPAllowedIP_SBRF
                        If Element.Length > 6 Then ISOSMP_SBRF.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISOSMP_SBRF.ToString.TrimEnd(",") & ");")


                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // kaspi.kz")
                    SOBJ.AppendLine("  $UseKASPI = '" & .UseKASPI & "';")

                    ' ISKASPIKZ writes only an IP list.
                    Dim ISKASPIKZ As New StringBuilder
                    SOBJ.AppendLine("  $UseKASPI_IPFilter = '#VAR#';".Replace("#VAR#", .UseKASPIIPFilter))
                    ISKASPIKZ.Append("  $KASPI_allowed_ips = array(")
                    For Each Element In .KASPIAllowedIP
                        If Element.Length > 6 Then ISKASPIKZ.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISKASPIKZ.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // ROBOKASSA")
                    SOBJ.AppendLine("  $EnableROBOKASSA = '" & .Use_ROBOKASSA & "';")
                    SOBJ.AppendLine("  $ROBOKASSA_Title = '" & EscapeString(.ROBOKASSA_Title) & "';")
                    SOBJ.AppendLine("  $UseROBOKASSA_StdTitle = " & Int(.UseROBOKASSAStdTitle) & ";")
                    SOBJ.AppendLine("  $ROBOKASSA_Login = '" & EscapeString(.ROBOKASSA_Login) & "';")
                    SOBJ.AppendLine("  $ROBOKASSA_Password = '" & EscapeString(.ROBOKASSA_Password) & "';")
                    SOBJ.AppendLine("  $ROBOKASSA_Password2 = '" & EscapeString(.ROBOKASSA_Password2) & "';")
                    SOBJ.AppendLine("  $ROBOKASSA_Commission = " & .OnlinePayComm_ROBOKASSA.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $ROBOKASSA_Commission2 = " & .OnlinePayComm_ROBOKASSA2.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $ROBOKASSA_ProviderComission = '" & .ROBOKASSA_ProviderComission & "';")

                    ' The IP list is written first; the builder is then cleared for the linked
                    ' objects.
                    Dim ISROBOKASSA As New StringBuilder
                    SOBJ.AppendLine("  $UseROBOKASSA_IPFilter = '#VAR#';".Replace("#VAR#", .Use_ROBOKASSA_IPFilter))
                    ISROBOKASSA.Append("  $ROBOKASSA_allowed_ips = array(")
                    For Each Element In .ROBOKASSA_AllowedIP
                        If Element.Length > 6 Then ISROBOKASSA.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISROBOKASSA.ToString.TrimEnd(",") & ");")

                    ISROBOKASSA.Clear()
                    ISROBOKASSA.Append("  $ROBOKASSA_allowed_objects = array(")
                    For Each Element In .ROBOKASSA_LinkedGUIDs
                        ' Here each linked GUID is converted explicitly with CStr; the output has
                        ' the same bare, unquoted form as the other lists.
                        ISROBOKASSA.Append(CStr(Element) & ",")
                    Next
                    SOBJ.AppendLine(ISROBOKASSA.ToString.TrimEnd(",") & ");")


                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Tinkoff")
                    SOBJ.AppendLine("  $EnableTinkoff = '#VAR#';".Replace("#VAR#", .UseTinkoff))
                    SOBJ.AppendLine("  $TinkoffTitle = '" & EscapeString(.TinkoffTitle) & "';")
                    SOBJ.AppendLine("  $UseTinkoffStdTitle = " & Int(.UseTinkoffStdTitle) & ";")
                    SOBJ.AppendLine("  $Tinkoff_Password = '#VAR#';".Replace("#VAR#", EscapeString(.TinkoffPassword)))
                    SOBJ.AppendLine("  $Tinkoff_TerminalID = '#VAR#';".Replace("#VAR#", EscapeString(.TinkoffTerminalID)))

                    SOBJ.AppendLine("  $Tinkoff_Commission = " & .OnlinePayComm_Tinkoff.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Tinkoff_Commission2 = " & .OnlinePayComm_Tinkoff2.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Tinkoff_MinPlat = " & .TinkoffMinPlat.ToString.Replace(",", ".") & ";")

                    ' ISTinkoff repeats the two-phase list pattern.
                    Dim ISTinkoff As New StringBuilder
                    SOBJ.AppendLine("  $UseTinkoff_IPFilter = '#VAR#';".Replace("#VAR#", .UseTinkoffIPFilter))
                    ISTinkoff.Append("  $Tinkoff_allowed_ips = array(")
                    For Each Element In .TinkoffAllowedIP
                        If Element.Length > 6 Then ISTinkoff.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISTinkoff.ToString.TrimEnd(",") & ");")

                    ISTinkoff.Clear()
                    ISTinkoff.Append("  $Tinkoff_allowed_objects = array(")
                    For Each Element In .Tinkoff_LinkedGUIDs
                        ISTinkoff.Append(Element & ",")
                    Next
                    SOBJ.AppendLine(ISTinkoff.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // ckassa.ru")
                    SOBJ.AppendLine("  $UseCkassa = '#VAR#';".Replace("#VAR#", .UseCkassa))

                    SOBJ.AppendLine("  $Ckassa_Commission = " & .OnlinePayComm_Ckassa.ToString.Replace(",", ".") & ";")

                    ' ISCkassa writes only an IP list.
                    Dim ISCkassa As New StringBuilder
                    SOBJ.AppendLine("  $UseCkassa_IPFilter = '#VAR#';".Replace("#VAR#", .UseCkassaIPFilter))
                    ISCkassa.Append("  $Ckassa_allowed_ips = array(")
                    For Each Element In .CkassaAllowedIP
                        If Element.Length > 6 Then ISCkassa.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISCkassa.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // kassa24.kz")
                    SOBJ.AppendLine("  $UseKassa24 = '#VAR#';".Replace("#VAR#", .UseKassa24))
                    SOBJ.AppendLine("  $Kassa24_Commission = " & .OnlinePayComm_Kassa24.ToString.Replace(",", ".") & ";")

                    ' ISKassa24 writes only an IP list.
                    Dim ISKassa24 As New StringBuilder
                    SOBJ.AppendLine("  $UseKassa24_IPFilter = '#VAR#';".Replace("#VAR#", .UseKassa24IPFilter))
                    ISKassa24.Append("  $Kassa24_allowed_ips = array(")
                    For Each Element In .Kassa24AllowedIP
                        If Element.Length > 6 Then ISKassa24.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISKassa24.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // gosbank.su")
                    SOBJ.AppendLine("  $UseGosbankSU = '#VAR#';".Replace("#VAR#", .UseGosBankSU))
                    SOBJ.AppendLine("  $GosbankSU_Commission = " & .OnlinePayComm_GosBankSU.ToString.Replace(",", ".") & ";")

                    ' ISGosbank writes only an IP list.
                    Dim ISGosbank As New StringBuilder
                    SOBJ.AppendLine("  $UseGosbankSU_IPFilter = '#VAR#';".Replace("#VAR#", .UseGosBankSU_IPFilter))
                    ISGosbank.Append("  $GosbankSU_allowed_ips = array(")
                    For Each Element In .GosBankSU_AllowedIP
                        If Element.Length > 6 Then ISGosbank.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISGosbank.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // PayBerry")
                    SOBJ.AppendLine("  $UsePayBerry = '#VAR#';".Replace("#VAR#", .UsePayBerry))
                    SOBJ.AppendLine("  $PayBerry_Commission = " & .OnlinePayComm_PayBerry.ToString.Replace(",", ".") & ";")

                    ' ISPayBerry writes only an IP list.
                    Dim ISPayBerry As New StringBuilder
                    SOBJ.AppendLine("  $UsePayBerry_IPFilter = '#VAR#';".Replace("#VAR#", .UsePayBerry_IPFilter))
                    ISPayBerry.Append("  $PayBerry_allowed_ips = array(")
                    For Each Element In .PayBerry_AllowedIP
                        If Element.Length > 6 Then ISPayBerry.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISPayBerry.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // prodamus.ru")
                    SOBJ.AppendLine("  $UseProdamus = '#VAR#';".Replace("#VAR#", .UseProdamus))
                    SOBJ.AppendLine("  $ProdamusTitle = '" & EscapeString(.ProdamusTitle) & "';")
                    SOBJ.AppendLine("  $UseProdamusStdTitle = " & Int(.UseProdamusStdTitle) & ";")
                    SOBJ.AppendLine("  $Prodamus_Commission = " & .OnlinePayComm_Prodamus.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $Prodamus_Commission2 = " & .OnlinePayComm_Prodamus2.ToString.Replace(",", ".") & ";")

                    ' ISProdamus builds the IP list and then the linked GUID list.
                    Dim ISProdamus As New StringBuilder
                    SOBJ.AppendLine("  $UseProdamus_IPFilter = '#VAR#';".Replace("#VAR#", .UseProdamusIPFilter))
                    ISProdamus.Append("  $Prodamus_allowed_ips = array(")
                    For Each Element In .ProdamusAllowedIP
                        If Element.Length > 6 Then ISProdamus.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISProdamus.ToString.TrimEnd(",") & ");")

                    ISProdamus.Clear()
                    ISProdamus.Append("  $Prodamus_allowed_objects = array(")
                    For Each Element In .Prodamus_LinkedGUIDs
                        ISProdamus.Append(Element & ",")
                    Next
                    SOBJ.AppendLine(ISProdamus.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // GlobalMoney")
                    SOBJ.AppendLine("  $UseGlobalMoney = '#VAR#';".Replace("#VAR#", .UseGlobalMoney))
                    ' The service ID is trimmed before it is escaped, so stray spaces around it do
                    ' not reach PHP.
                    SOBJ.AppendLine("  $GlobalMoney_ServiceID = '#VAR#';".Replace("#VAR#", EscapeString(.GlobalMoneyServiceID.Trim)))
                    SOBJ.AppendLine("  $GlobalMoney_Commission = " & .OnlinePayComm_GlobalMoney.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $GlobalMoney_MinPlat = " & .GlobalMoney_MinPlat.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $GlobalMoney_MaxPlat = " & .GlobalMoney_MaxPlat.ToString.Replace(",", ".") & ";")

                    ' ISGlobalMoney writes only an IP list.
                    Dim ISGlobalMoney As New StringBuilder
                    SOBJ.AppendLine("  $UseGlobalMoney_IPFilter = '#VAR#';".Replace("#VAR#", .UseGlobalMoneyIPFilter))
                    ISGlobalMoney.Append("  $GlobalMoney_allowed_ips = array(")
                    For Each Element In .GlobalMoneyAllowedIP
                        If Element.Length > 6 Then ISGlobalMoney.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISGlobalMoney.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // VivaWallet")
                    SOBJ.AppendLine("  $UseVivaWallet = '#VAR#';".Replace("#VAR#", .UseVivaWallet))
                    SOBJ.AppendLine("  $VivaWalletTitle = '" & EscapeString(.VivaWalletTitle) & "';")
                    SOBJ.AppendLine("  $UseVivaWalletStdTitle = " & Int(.UseVivaWalletStdTitle) & ";")
                    SOBJ.AppendLine("  $VivaWallet_Merchant = '#VAR#';".Replace("#VAR#", EscapeString(.VivaWallet_Merchant)))
                    SOBJ.AppendLine("  $VivaWallet_Key = '#VAR#';".Replace("#VAR#", EscapeString(.VivaWallet_Key)))

                    SOBJ.AppendLine("  $VivaWallet_Commission = " & .OnlinePayComm_VivaWallet.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $VivaWallet_Commission2 = " & .OnlinePayComm_VivaWallet2.ToString.Replace(",", ".") & ";")
                    SOBJ.AppendLine("  $VivaWallet_MinPlat = " & .VivaWalletMinPlat.ToString.Replace(",", ".") & ";")
                    ' The source code value is placed without quotes, so its stored text becomes a
                    ' bare PHP expression.
                    SOBJ.AppendLine("  $VivaWallet_SourceCode = #VAR#;".Replace("#VAR#", .VivaWallet_SourceCode))

                    ' ISVivaWallet builds the IP list and then the linked GUID list.
                    Dim ISVivaWallet As New StringBuilder
                    SOBJ.AppendLine("  $UseVivaWallet_IPFilter = '#VAR#';".Replace("#VAR#", .UseVivaWalletIPFilter))
                    ISVivaWallet.Append("  $VivaWallet_allowed_ips = array(")
                    For Each Element In .VivaWalletAllowedIP
                        If Element.Length > 6 Then ISVivaWallet.Append("'" & EscapeString(Element) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(Element) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(ISVivaWallet.ToString.TrimEnd(",") & ");")

                    ISVivaWallet.Clear()
                    ISVivaWallet.Append("  $VivaWallet_allowed_objects = array(")
                    For Each Element In .VivaWallet_LinkedGUIDs
                        ISVivaWallet.Append(Element & ",")
                    Next
                    SOBJ.AppendLine(ISVivaWallet.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    ' $PaySite holds the same normalised HTTP_Back as $PortalAddress.
                    SOBJ.AppendLine("  $PaySite = '" & EscapeString(.HTTP_Back) & "';")

                    SOBJ.AppendLine("")


                    ' When SHOW_CHATRA is off, the whole block is left out, so these three PHP
                    ' variables are not defined at all rather than set to empty values.
                    If SHOW_CHATRA Then
                        SOBJ.AppendLine("")
                        SOBJ.AppendLine("  // Chatra.io")
                        SOBJ.AppendLine("  $UseChatra = #VAR#;".Replace("#VAR#", Int(.UseChatra)))
                        SOBJ.AppendLine("  $OpenChatraWindowOnHelpPage = #VAR#;".Replace("#VAR#", Int(.OpenChatraWindowOnHelpPage)))
                        SOBJ.AppendLine("  $ChatraKEY = '#VAR#';".Replace("#VAR#", EscapeString(.ChatraKEY)))
                    End If


                    SOBJ.AppendLine("  $NetFlowWideStatForLAW = " & Int(.NetFlowWideStatForLAW) & ";")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $UseAccidentMode = '" & Int(.UseAccidentMode) & "';")
                    ' Line breaks (NewLineConst) in the accident text become <br> before escaping,
                    ' so a multi-line message fits into a one-line PHP literal and renders as
                    ' separate lines in HTML.
                    SOBJ.AppendLine("  $AccidentInformation = '" & EscapeString(.AccidentInformation.Replace(NewLineConst, "<br>")) & "';")
                    SOBJ.AppendLine("")

                    ' Each template adds one entry to $WEB_Templates. With no templates the
                    ' variable is never created.
                    For Each TMPL In MyParams.WEB_Templates
                        SOBJ.AppendLine("  $WEB_Templates[]='#VAR#';".Replace("#VAR#", EscapeString(TMPL.FileName)))
                    Next
                    SOBJ.AppendLine("")

                    'Масторы Заявок
                    SOBJ.AppendLine("  // " & Strings(913))
                    For Each Master In .TicketsMasters
                        ' A master whose FIO2 is blank or only spaces is listed under its Login
                        ' instead, so no entry is written with an empty name.
                        Dim FIO As String = If(Master.FIO2.Trim.Length > 0, Master.FIO2, Master.Login)
                        SOBJ.AppendLine("  $TicketsMastersFIO[]='#VAR#';".Replace("#VAR#", EscapeString(FIO)))
                        ' The GUID is written without quotes, so each entry reaches PHP as a bare
                        ' literal.
                        SOBJ.AppendLine("  $TicketsMastersGUID[]=#VAR#;".Replace("#VAR#", Master.GUID))
                    Next
                    ' The isset guard makes $TicketsMasters an empty array when no master was
                    ' written; otherwise it pairs the name and GUID arrays, which grow one item
                    ' per master in the same order.
                    SOBJ.AppendLine("  if (isset($TicketsMastersFIO)) {")
                    SOBJ.AppendLine("  $TicketsMasters = array('TicketsMastersFIO'=>$TicketsMastersFIO, 'TicketsMastersGUID'=>$TicketsMastersGUID);")
                    SOBJ.AppendLine("} else {$TicketsMasters = array();}")
                    SOBJ.AppendLine("")


                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $UseTicketsForUsers = #VAR#;".Replace("#VAR#", Int(MyParams.UseTicketsForUsers)))
                    'Понятие - Тип заявки
                    SOBJ.AppendLine("  $TicketsTypes=array();")
                    ' Both arrays are created empty up front, so they exist even when no ticket
                    ' type is defined; the loop then fills them in parallel, one name and one
                    ' visibility value per type.
                    SOBJ.AppendLine("  $TicketsVisible=array();")
                    For Each TType In .TicketsTypes
                        SOBJ.AppendLine("  $TicketsTypes[]='#VAR#';".Replace("#VAR#", EscapeString(TType.Name)))
                        SOBJ.AppendLine("  $TicketsVisible[]=#VAR#;".Replace("#VAR#", EscapeString(Int(TType.IsVisible))))
                    Next

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("")
                    'Speed Test
                    SOBJ.AppendLine("  $UseSpeedTest = '" & Int(.UseSpeedTest) & "';")
                    SOBJ.AppendLine("  $UseExtermalSpeedTest = '" & Int(.UseExtermalSpeedTest) & "';")
                    ' Each speed-test entry adds matching items to three parallel arrays; the
                    ' isset guard after the loop turns them into $SpeedTest, or an empty array
                    ' when there are none.
                    For Each Element In .SpeedTest
                        SOBJ.AppendLine("  $SpeedTestName[]='#VAR#';".Replace("#VAR#", EscapeString(Element.Name)))
                        SOBJ.AppendLine("  $SpeedTestSize[]='#VAR#';".Replace("#VAR#", EscapeString(CInt(Element.SpeedTestSize))))
                        SOBJ.AppendLine("  $SpeedTestURL[]='#VAR#';".Replace("#VAR#", EscapeString(Element.URL)))
                    Next
                    SOBJ.AppendLine("  if (isset($SpeedTestName)) {")
                    SOBJ.AppendLine("    $SpeedTest = array('SpeedTestName'=>$SpeedTestName, 'SpeedTestSize'=>$SpeedTestSize,'SpeedTestURL'=>$SpeedTestURL);")
                    SOBJ.AppendLine("} else {$SpeedTest = array();}")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("")
                    ' $UseTelegram is on only when both the message option and the SMS informer
                    ' are enabled.
                    SOBJ.AppendLine("  $UseTelegram = '" & Int(.UseTelegramMessages And .SMSInformer.UseSMSInformer) & "';")
                    SOBJ.AppendLine("  $TelegramTokens=array();")
                    For Each Element As SMSCardsInfo In .SMSCards
                        If Element.CardType = SMScard.TelegramBot Then
                            ' Only Telegram-bot cards whose ID is longer than ten characters are
                            ' written; shorter IDs are skipped without any message.
                            If Element.ID.Length > 10 Then
                                SOBJ.AppendLine("  $TelegramTokens[]='#VAR#';".Replace("#VAR#", EscapeString(Element.ID)))
                            End If
                        End If

                    Next
                    ' Is24 writes the allowed IP array for this channel and feeds each accepted
                    ' address to the shared filter.
                    Dim Is24 As New StringBuilder
                    SOBJ.AppendLine("  $UseTelegramIPFilter = '#VAR#';".Replace("#VAR#", .UseTelegramIPFilter))
                    Is24.Append("  $Telegram_allowed_ips = array(")
                    For Each TMikrotiks In .TelegramAllowedIP
                        If TMikrotiks.Length > 6 Then Is24.Append("'" & EscapeString(TMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(TMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is24.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    ' $UseUserSide requires both NewUserSide and the NoProblemSoft activation
                    ' flag.
                    SOBJ.AppendLine("  $UseUserSide = " & Int(.NewUserSide And MyParams.Activation.NoProblemSoft) & ";")
                    SOBJ.AppendLine("  $UserSideKey = '#VAR#';".Replace("#VAR#", EscapeString(.UserSideKey)))
                    SOBJ.AppendLine("  $UserSideLogs = #VAR#;".Replace("#VAR#", Int(.UseUserSideLogs)))
                    ' The cashier is looked up by the GUID stored in UserSideCashier. If no
                    ' cashier is found, both credential variables are still written as empty
                    ' strings, so the PHP side can read them without an isset check.
                    Dim SideCashier = FindCashierIndexFromGUID(.UserSideCashier)
                    If IsNothing(SideCashier) = False Then
                        SOBJ.AppendLine("  $UserSideCashierLogin = '#VAR#';".Replace("#VAR#", EscapeString(SideCashier.CashierLogin)))
                        SOBJ.AppendLine("  $UserSideCashierPassword = '#VAR#';".Replace("#VAR#", EscapeString(SideCashier.CashierPassword)))
                    Else
                        SOBJ.AppendLine("  $UserSideCashierLogin = '';")
                        SOBJ.AppendLine("  $UserSideCashierPassword = '';")
                    End If

                    ' Is27 writes the allowed IP array for this integration and feeds each
                    ' accepted address to the shared filter.
                    Dim Is27 As New StringBuilder
                    SOBJ.AppendLine("  $UseUserSide_IPFilter = '#VAR#';".Replace("#VAR#", .UseUserSideIPFilter))
                    Is27.Append("  $UserSide_allowed_ips = array(")
                    For Each TMikrotiks In .UserSide_AllowedIP
                        If TMikrotiks.Length > 6 Then Is27.Append("'" & EscapeString(TMikrotiks) & "',") : Add_IP("  $WEB_IP_Filter[] = '" & EscapeString(TMikrotiks) & "';", WEB_IP_Filter_Objects)
                    Next
                    SOBJ.AppendLine(Is27.ToString.TrimEnd(",") & ");")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // " & Strings(914))
                    ' $UseCustomServices2 is true only when services are enabled, at least one
                    ' client service exists, and at least one of them is visible.
                    Dim UseCustomServices2 As Boolean = .EnableUseServices
                    If MyParams.ClientServices.Count = 0 Then UseCustomServices2 = False
                    If UseCustomServices2 Then
                        For KL1 = 0 To MyParams.ClientServices.Count - 1
                            ' Finding a visible service jumps past the line that would clear the
                            ' flag. If the loop ends without a visible service, the flag becomes
                            ' False.
                            If MyParams.ClientServices(KL1).IsVisible = True Then GoTo L4567
                        Next
                        UseCustomServices2 = False
                    End If
L4567:
                    ' The raw setting and the derived value are both written, so PHP can tell
                    ' "enabled" apart from "enabled with something to show".
                    SOBJ.AppendLine("  $UseCustomServices = '" & .EnableUseServices & "';")
                    SOBJ.AppendLine("  $UseCustomServices2 = '" & UseCustomServices2 & "';")
                    SOBJ.AppendLine("  $HideServicesList = '" & Int(.HideServicesList) & "';")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  //Discounts")
                    SOBJ.AppendLine("  $UseDiscounts = '" & .UseTimelyPaymentDiscount & "';")
                    For Each Element In .TimelyPaymentDiscounts
                        ' The suffix depends on DiscountType: the currency name after a space for
                        ' FromCash, '%' for FromPercent, and nothing for any other type.
                        Dim Ed As String = ""
                        Select Case Element.DiscountType
                            Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromCash
                                Ed = " " & MyParams.CurrencyName
                            Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent
                                Ed = "%"
                        End Select
                        Dim tmp = New StringBuilder
                        For Each ElementLG In Element.LinkedGUIDs
                            ' GUIDs are joined with '||', and a trailing '||' stays after the last
                            ' one: GUIDs 5 and 7 give '5||7||', and a discount with no linked
                            ' objects gives ''.
                            tmp.Append(CStr(ElementLG) & "||")
                        Next
                        ' With FromPercent and a step size of 10 this line writes '10%'; the same
                        ' step size with FromCash writes the number followed by a space and the
                        ' currency name.
                        SOBJ.AppendLine("  $DiscountSize[]='#B#';".Replace("#B#", Element.DiscountStepSize & EscapeString(Ed)))
                        SOBJ.AppendLine("  $DiscountsLinkedGUIDs[]='#B#';".Replace("#B#", tmp.ToString))

                        ' The maximum size gets its suffix from the same DiscountType as the step
                        ' size.
                        Ed = ""
                        Select Case Element.DiscountType
                            Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromCash
                                Ed = " " & MyParams.CurrencyName
                            Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent
                                Ed = "%"
                        End Select
                        SOBJ.AppendLine("  $MaxDiscountSize[]='#B#';".Replace("#B#", Element.DiscountMaxSize & EscapeString(Ed)))
                    Next
                    ' The isset guard gives an empty $Discounts when no discount was written;
                    ' otherwise the three arrays line up by index, one entry per discount.
                    SOBJ.AppendLine("  if (isset($DiscountSize)) {")
                    SOBJ.AppendLine("     $Discounts = array('DiscountSize'=>$DiscountSize, 'MaxDiscountSize'=>$MaxDiscountSize, 'DiscountsLinkedGUIDs'=>$DiscountsLinkedGUIDs); ")
                    SOBJ.AppendLine("  } else {$Discounts = array();}")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  //Bonuses")
                    SOBJ.AppendLine("  $UsePayBonus = '" & .UsePayBonus & "';")
                    For Each Element In .PayBonuses
                        Dim Ed As String = ""
                        ' BonusType sets the suffix on the pay threshold, and BonusSizeType sets
                        ' the suffix on the bonus amount, so the two values of one bonus can use
                        ' different units: PaySize 500 with FromPaySize and BonusSize 10 with
                        ' FromPercent give '500 <currency>' and '10%'.
                        Select Case Element.BonusType
                            Case Settings.BonusInfo.BonusTypeInfo.FromPaySize
                                Ed = " " & MyParams.CurrencyName
                            Case Settings.BonusInfo.BonusTypeInfo.FromPercent
                                Ed = "%"
                        End Select
                        Dim tmp = New StringBuilder
                        For Each ElementLG In Element.LinkedGUIDs
                            tmp.Append(CStr(ElementLG) & "||")
                        Next
                        SOBJ.AppendLine("  $BonusesAt[]='#B#';".Replace("#B#", Element.PaySize & EscapeString(Ed)))
                        SOBJ.AppendLine("  $BonusesLinkedGUIDs[]='#B#';".Replace("#B#", tmp.ToString))
                        Ed = ""
                        Select Case Element.BonusSizeType
                            Case Settings.BonusInfo.BonusTypeInfo.FromPaySize
                                Ed = " " & MyParams.CurrencyName
                            Case Settings.BonusInfo.BonusTypeInfo.FromPercent
                                Ed = "%"
                        End Select
                        SOBJ.AppendLine("  $BonusesSize[]='#B#';".Replace("#B#", Element.BonusSize & EscapeString(Ed)))
                    Next
                    ' As with discounts, $Bonuses is empty unless at least one bonus was written,
                    ' and its three arrays line up by index.
                    SOBJ.AppendLine("  if (isset($BonusesAt)) {")
                    SOBJ.AppendLine("     $Bonuses = array('PaySize'=>$BonusesAt, 'BonusSize'=>$BonusesSize, 'BonusesLinkedGUIDs'=>$BonusesLinkedGUIDs); ")
                    SOBJ.AppendLine("  } else {$Bonuses = array();}")
                    SOBJ.AppendLine("")

                    'MikroTiks
                    SOBJ.AppendLine("  //MikroTiks")
                    ' The loop runs from the last MTikObjects entry to the first, so the PHP
                    ' arrays list the routers in reverse order. Entries without a MyConnection are
                    ' skipped entirely, which keeps the six parallel arrays the same length.
                    For I = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim MTU = MyParams.MTikObjects(I)
                        Dim MikroTik = MTU.MyConnection
                        If IsNothing(MikroTik) = False Then
                            SOBJ.AppendLine("  $MT_GUID[]='#B#';".Replace("#B#", EscapeString(MikroTik.GUID)))
                            ' Only the first element of ConnectionArray is written as the address.
                            SOBJ.AppendLine("  $MT_IP[]='#B#';".Replace("#B#", EscapeString(MikroTik.ConnectionArray(0))))
                            SOBJ.AppendLine("  $MT_Login[]='#B#';".Replace("#B#", EscapeString(MikroTik.Login)))
                            SOBJ.AppendLine("  $MT_Pass[]='#B#';".Replace("#B#", EscapeString(MikroTik.Pass)))
                            SOBJ.AppendLine("  $MT_Port[]='#B#';".Replace("#B#", CStr(MikroTik.Port)))
                            SOBJ.AppendLine("  $MT_Enabled[]='#B#';".Replace("#B#", CStr(MikroTik.Enabled)))
                        End If
                    Next
                    SOBJ.AppendLine("  if (isset($MT_IP)) {")
                    SOBJ.AppendLine("     $MikroTiks = array('GUID'=>$MT_GUID, 'IP'=>$MT_IP, 'Login'=>$MT_Login, 'Pass'=>$MT_Pass, 'Port'=>$MT_Port, 'Enabled'=>$MT_Enabled); ")
                    SOBJ.AppendLine("  } else {$MikroTiks = array();}")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  //Required fields")
                    SOBJ.AppendLine("  $RequiredFields = array();")
                    ' A numeric entry is written only if FindFields finds a field with that ID,
                    ' which drops references to fields that no longer exist; a non-numeric entry
                    ' is written as is.
                    For kl11 = 0 To MyParams.RequiredFields.Count - 1
                        If IsNumeric(MyParams.RequiredFields(kl11)) Then
                            Dim SFF = FindFields(CLng(MyParams.RequiredFields(kl11)))
                            If Not IsNothing(SFF) Then
                                SOBJ.AppendLine("  $RequiredFields[] = '#B#';".Replace("#B#", EscapeString(MyParams.RequiredFields(kl11))))
                            End If
                        Else
                            SOBJ.AppendLine("  $RequiredFields[] = '#B#';".Replace("#B#", EscapeString(MyParams.RequiredFields(kl11))))
                        End If
                    Next
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  //MySQL")
                    SOBJ.AppendLine("  $mysql_db = '" & EscapeString(.MySQL_DB_Name) & "';")
                    ' Only the part of MySQLSrv before the first ';' is used as the host, and the
                    ' port is added only when it is numeric: 'db1;db2' with port '3307' becomes
                    ' 'db1:3307', and with an empty port just 'db1'.
                    SOBJ.AppendLine("  $mysql_adr = '" & EscapeString(.MySQLSrv.Split(";")(0)) & If(IsNumeric(.MySQL_Port), ":" & .MySQL_Port, "") & "';")
                    SOBJ.AppendLine("  $mysql_user = '" & EscapeString(.MySQL_Login) & "';")
                    SOBJ.AppendLine("  $mysql_pass = '" & EscapeString(.MySQL_Pass) & "';")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $mysql_flow_db = '" & EscapeString(.MySQL_DB_Name_NetFlow) & "';")
                    ' The NetFlow connection is derived the same way from its own server and port
                    ' settings.
                    SOBJ.AppendLine("  $mysql_flow_adr = '" & EscapeString(.MySQLSrv_NetFlow.Split(";")(0)) & If(IsNumeric(.MySQL_Port_NetFlow), ":" & .MySQL_Port_NetFlow, "") & "';")
                    SOBJ.AppendLine("  $mysql_flow_user = '" & EscapeString(.MySQL_Login_NetFlow) & "';")
                    SOBJ.AppendLine("  $mysql_flow_pass = '" & EscapeString(.MySQL_Pass_NetFlow) & "';")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $UseOhterMySQL_NetFlow = '" & .UseOhterMySQL_NetFlow & "';")
                    ' CharsToLogin is joined with no separator into one string of allowed
                    ' characters.
                    SOBJ.AppendLine("  $CredentialChars = '" & EscapeString(Join(.CharsToLogin, "")) & "';")

                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Translations")
                    ' The portal language cookie is honoured only when $UserCanChangeLanguage is
                    ' 'True'. Its value has '..', '/' and backslash removed before it is used in a
                    ' file path, so it cannot point outside the lng folder.
                    SOBJ.AppendLine("  if ((isset($_COOKIE['MikroBILL_WEB_Language'])) && ($UserCanChangeLanguage=='True')){")
                    SOBJ.AppendLine("    $Language=str_replace(array('..','/','\\'),'',$_COOKIE['MikroBILL_WEB_Language']);")
                    SOBJ.AppendLine("  }")
                    SOBJ.AppendLine("  $FileName=dirname(__FILE__) . ""/lng/$Language.txt"";")
                    ' A language without a file falls back to rus.txt. If that file cannot be
                    ' opened either, $strings stays an empty array.
                    SOBJ.AppendLine("  if (!file_exists($FileName)) { $FileName=dirname(__FILE__) . ""/lng/rus.txt"";}")
                    SOBJ.AppendLine("  $file = fopen($FileName, 'r');")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $strings=array();")
                    SOBJ.AppendLine("  if ($file) {")
                    SOBJ.AppendLine("    while (($line = fgets($file)) !== false) {")
                    SOBJ.AppendLine("      $strings[]=trim($line);")
                    SOBJ.AppendLine("    }")
                    SOBJ.AppendLine("    fclose($file);")
                    SOBJ.AppendLine("  } ")
                    SOBJ.AppendLine("")
                    ' The kassa language cookie is honoured without the UserCanChangeLanguage
                    ' check, after the same character stripping.
                    SOBJ.AppendLine("  if (isset($_COOKIE['MikroBILL_Kassa_Language'])){")
                    SOBJ.AppendLine("    $Language_Kassa=str_replace(array('..','/','\\'),'',$_COOKIE['MikroBILL_Kassa_Language']);")
                    SOBJ.AppendLine("  }")
                    SOBJ.AppendLine("  $FileName=dirname(__FILE__) . ""/kassa/lng/$Language_Kassa.txt"";")
                    SOBJ.AppendLine("  if (!file_exists($FileName)) { $FileName=dirname(__FILE__) . ""/kassa/lng/rus.txt"";}")
                    SOBJ.AppendLine("  $file = fopen($FileName, 'r');")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  $strings_kassa=array();")
                    SOBJ.AppendLine("  if ($file) {")
                    SOBJ.AppendLine("    while (($line = fgets($file)) !== false) {")
                    SOBJ.AppendLine("      $strings_kassa[]=trim($line);")
                    SOBJ.AppendLine("    }")
                    SOBJ.AppendLine("    fclose($file);")
                    SOBJ.AppendLine("  } ")
                    SOBJ.AppendLine("")
                    ' With IntegrityCheck off, config.php includes config2.php; with it on, it
                    ' includes mysql.php.
                    If MyParams.IntegrityCheck = False Then
                        SOBJ.AppendLine("  //" & Strings(915))
                        SOBJ.AppendLine("  include ('config2.php');")
                        SOBJ.AppendLine("")
                    Else
                        SOBJ.AppendLine("  include ('mysql.php');")
                        SOBJ.AppendLine("")
                    End If


                    SOBJ.AppendLine("  include ('version.php');")
                    SOBJ.AppendLine("")
                    ' Debug output is switched on only after the includes above have run; an error
                    ' raised inside them still falls under error_reporting(0).
                    If MyParams.WEBDebug Then SOBJ.AppendLine("  error_reporting(E_ALL ^ E_DEPRECATED);" & vbCrLf & "  ini_set('display_errors', '1');")

                    ' This check runs after the includes and before the IP filter and the database
                    ' connection, so a disabled portal stops before touching MySQL.
                    SOBJ.AppendLine("  if ($UseWEB<>'True'){echo '<center><font color=""red""> <br><b>" & Strings(1251) & "</b></font>';exit();}")
                    SOBJ.AppendLine("")
                    ' The IP filter block is emitted only when Use_WEB_IP_Filter is on. Without
                    ' it, WEB_IP_Filter_Objects is built but never written.
                    If MyParams.Use_WEB_IP_Filter Then
                        Dim ISWEBIPFilter As New StringBuilder
                        Dim ISSearchWEBIPFilter As New List(Of Long)
                        ' Every user address is reduced to its /24 network. ISSearchWEBIPFilter
                        ' holds the numeric keys already written, so each network appears once.
                        ' IndexOf on a List is a linear search, which makes this step slower as
                        ' the number of user addresses grows.
                        For l = UsersArray.Count - 1 To 0 Step -1
                            Dim CorrentUser = UsersArray(l)
                            For l2 = CorrentUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim CorrentIP = CorrentUser.Autorize.IP_MAC(l2)
                                If CorrentIP.IsCorrectIP Then
                                    If CorrentIP.IsRangeIP = False Then
                                        ' For a single address, IP_HALF_LONG serves as the
                                        ' duplicate key, and the line written is the first three
                                        ' octets followed by .0.
                                        If ISSearchWEBIPFilter.IndexOf(CorrentIP.IP_HALF_LONG) < 0 Then
                                            ISSearchWEBIPFilter.Add(CorrentIP.IP_HALF_LONG)
                                            ISWEBIPFilter.Append("  $WEB_IP_Filter[] = '" & CorrentIP.Octets(0) & "." & CorrentIP.Octets(1) & "." & CorrentIP.Octets(2) & ".0';" & Environment.NewLine)
                                        End If
                                    Else
                                        ' For a range, each address in AdditionalIPs2 is reduced
                                        ' to its network and checked against the same key list, so
                                        ' a range that covers several /24 blocks yields one line
                                        ' per block.
                                        For L3 = CorrentIP.AdditionalIPs2.Count - 1 To 0 Step -1
                                            Dim IPSub = CorrentIP.AdditionalIPs2(L3)
                                            Dim SubStr As String = Mid(IPSub, 1, InStrRev(IPSub, ".")) & "0"
                                            If SubStr.Length > 5 Then
                                                Dim LongStr = ConvertIPtoINT2(SubStr)
                                                If ISSearchWEBIPFilter.IndexOf(LongStr) < 0 Then
                                                    ISSearchWEBIPFilter.Add(LongStr)
                                                    ISWEBIPFilter.Append("  $WEB_IP_Filter[] = '" & SubStr & "';" & Environment.NewLine)
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        Next

                        ' The server address, both Cap addresses and every white-list entry longer
                        ' than six characters are added to the provider entries already collected.
                        If MyParams.Server_IP.Length > 6 Then WEB_IP_Filter_Objects.Add("  $WEB_IP_Filter[] = '" & EscapeString(MyParams.Server_IP) & "';")
                        If MyParams.WEB_CapIP.Length > 6 Then WEB_IP_Filter_Objects.Add("  $WEB_IP_Filter[] = '" & EscapeString(MyParams.WEB_CapIP) & "';")
                        If MyParams.WEB_CapIP2.Length > 6 Then WEB_IP_Filter_Objects.Add("  $WEB_IP_Filter[] = '" & EscapeString(MyParams.WEB_CapIP2) & "';")

                        For l5 = 0 To .WEB_White_Addresses.Count - 1
                            Dim IP = .WEB_White_Addresses(l5)
                            If IP.Length > 6 Then WEB_IP_Filter_Objects.Add("  $WEB_IP_Filter[] = '" & EscapeString(IP) & "';")
                        Next

                        ' The collected provider and white-list lines are appended after the user
                        ' networks.
                        If WEB_IP_Filter_Objects.Count > 0 Then
                            ISWEBIPFilter.AppendLine(Join(WEB_IP_Filter_Objects.ToArray, Environment.NewLine))
                        End If

                        SOBJ.AppendLine("  include 'getip.php';" & vbCrLf & "  " & vbCrLf &
                                        "  $WEB_IP_Filter = array();" & vbCrLf &
                                        ISWEBIPFilter.ToString.TrimEnd(",") & vbCrLf & vbCrLf &
                                        "  $AccessGranted = false;" & vbCrLf &
                                        "  foreach ($WEB_IP_Filter as &$IP) {" & vbCrLf &
                                        "    $StartIP = $IP;" & vbCrLf &
                                        "    $IParr = explode('.',$IP);" & vbCrLf &
                                        "    $EndIP = $IParr[0].'.'.$IParr[1].'.'.$IParr[2].'.255';" & vbCrLf &
                                        "    $IParr=ExpandIP2($StartIP,$EndIP);" & vbCrLf &
                                        "    foreach ($IParr as &$CurIP) {" & vbCrLf &
                                        "      if (strpos($IP, '/')===false){" & vbCrLf &
                                        vbTab & vbTab & "if (trim($CurIP)==$LocalIP){$AccessGranted = true; break 2;}" & vbCrLf &
                                        vbTab & "  } else {" & vbCrLf &
                                        "        if (ipCIDRCheck2($LocalIP, $IP)){$AccessGranted = true; break 2;}" & vbCrLf &
                                        "      }" & vbCrLf &
                                        "    }" & vbCrLf &
                                        "  }" & vbCrLf & vbCrLf &
                                        "  if (!$AccessGranted){" & vbCrLf &
                                        "    // 334 - Подключение с IP: %s запрещено!" & vbCrLf &
                                        "    echo (sprintf($strings_kassa[334],$LocalIP)); exit();" & vbCrLf &
                                        "  }" & vbCrLf & vbCrLf &
                                        "  function ipCIDRCheck2 ($IP, $CIDR) {" & vbCrLf &
                                        "    list ($net, $mask) = explode('/', $CIDR);" & vbCrLf &
                                        "    " & vbCrLf &
                                        "    $ip_net = ip2long ($net);" & vbCrLf &
                                        "    $ip_mask = ~((1 << (32 - $mask)) - 1);" & vbCrLf & vbCrLf &
                                        "    $ip_ip = ip2long ($IP);" & vbCrLf & vbCrLf &
                                        "    $ip_ip_net = $ip_ip & $ip_mask;" & vbCrLf & vbCrLf &
                                        "    return ($ip_ip_net == $ip_net);" & vbCrLf &
                                        "  }" & vbCrLf &
                                        "  " & vbCrLf &
                                        "  function ExpandIP2($start_ip, $end_ip) " & vbCrLf &
                                        "{ " & vbCrLf &
                                        "    $quad1 = explode('.',$start_ip); " & vbCrLf &
                                        "    $quad2 = explode('.',$end_ip); " & vbCrLf &
                                        "    reset ($quad1); " & vbCrLf & vbTab & vbCrLf &
                                        vbTab & "foreach ($quad1 as $k => $v){" & vbCrLf &
                                        vbTab & vbTab & "$quad1[$k] = intval($v); " & vbCrLf &
                                        "        if ($quad1[$k] < 0 || $quad1[$k] > 255) return array(-2); " & vbCrLf &
                                        vbTab & "}" & vbCrLf & vbCrLf &
                                        "    reset ($quad2); " & vbCrLf &
                                        "    foreach ($quad1 as $k => $v){" & vbCrLf &
                                        "        $quad2[$k] = intval($v); " & vbCrLf &
                                        "        if ($quad2[$k] < 0 || $quad2[$k] > 255) return array(-2); " & vbCrLf &
                                        "    }" & vbCrLf & vbTab & vbCrLf &
                                        "    $startip_long = sprintf(""%u"",ip2long($start_ip)); " & vbCrLf &
                                        "    $endip_long = sprintf(""%u"",ip2long($end_ip)); " & vbCrLf &
                                        "    $ip = array(); " & vbCrLf &
                                        "    $k = 0; " & vbCrLf &
                                        "    for ($i = $startip_long; $i <= $endip_long; $i++) " & vbCrLf &
                                        "    { " & vbCrLf &
                                        "        $temp = long2ip($i); " & vbCrLf &
                                        "        $thisQuad = explode('.',$temp); " & vbCrLf &
                                        "        if ($thisQuad[3] > 0 && $thisQuad[3] < 255) " & vbCrLf &
                                        "            $ip[$k++] = $temp; " & vbCrLf &
                                        "    } " & vbCrLf & vbTab & vbCrLf &
                                        "    return $ip; " & vbCrLf &
                                        "}" & vbCrLf & vbCrLf)
                    End If

                    ' DB_Key is concatenated without EscapeString.
                    SOBJ.AppendLine("  //AES Key")
                    SOBJ.AppendLine("  $CRYPTO_KEY_1 = '" & .DB_Key & "';")

                    SOBJ.AppendLine("")
                    ' The die() message is built from two localized strings plus mysql_error(), so
                    ' a connection failure shows both the localized text and the driver's error.
                    SOBJ.AppendLine("  $mysql = mysql_connect($mysql_adr,$mysql_user,$mysql_pass) or die(""<center><font color='red'> <br><b>" & Strings(916) & " <br> " & Strings(917) & " </b></font> <br><br><b> "" . mysql_error () . ""</b> "");")
                    SOBJ.AppendLine("  mysql_select_db($mysql_db, $mysql);")
                    ' SET NAMES uses DBCharset, so portal queries use the same connection charset
                    ' the program uses.
                    SOBJ.AppendLine("  mysql_query('SET NAMEs " & DBCharset & ";');")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // Fields")
                    ' Only main fields with field_type below 13 are loaded, ordered by pos.
                    ' data_array is split on '||', the same separator this method uses for linked
                    ' GUIDs.
                    SOBJ.AppendLine("  $mysqlQueryResult = mysql_query('SELECT * FROM `fields` WHERE `main` = 1 and `field_type` < 13 ORDER BY `pos` ASC;', $mysql);")
                    SOBJ.AppendLine("  while ($arrRow = mysql_fetch_assoc($mysqlQueryResult)){")
                    SOBJ.AppendLine("    $field_guids[]=$arrRow['id'];")
                    SOBJ.AppendLine("    $field_names[]=$arrRow['field_name'];")
                    SOBJ.AppendLine("    $field_types[]=$arrRow['field_type'];")
                    SOBJ.AppendLine("    $data_arrays[]=explode('||',$arrRow['data_array']);")
                    SOBJ.AppendLine("  }")
                    SOBJ.AppendLine("  if (isset($field_guids)) {")
                    SOBJ.AppendLine("    $Fields = array('Field_GUID'=>$field_guids, 'Field_Name'=>$field_names, 'Field_Type'=>$field_types, 'ParentArray'=>$data_arrays);")
                    SOBJ.AppendLine("} else {$Fields = array();}")
                    SOBJ.AppendLine("")
                    ' WEB_SECRET is read from workparams on every request; a missing row gives an
                    ' empty string.
                    SOBJ.AppendLine("  $mysqlQueryResult = mysql_query('SELECT `param_value` FROM `workparams` WHERE `param_name` = \'WEB_SECRET\';', $mysql);")
                    SOBJ.AppendLine("  if (mysql_num_rows($mysqlQueryResult)>0){")
                    SOBJ.AppendLine("    $row = mysql_fetch_array($mysqlQueryResult);")
                    SOBJ.AppendLine("    $WEB_SECRET = $row[0];}else{$WEB_SECRET = '';}")
                    SOBJ.AppendLine("")
                    SOBJ.AppendLine("  // " & Strings(911))
                    ' Only enabled cashiers are loaded, into nine parallel arrays that the isset
                    ' guard combines into $chaisers, or an empty array when none exist.
                    SOBJ.AppendLine("  $mysqlQueryResult = mysql_query('SELECT * FROM `cashiers` WHERE `enabled`=1;', $mysql);")
                    SOBJ.AppendLine("  while ($arrRow = mysql_fetch_assoc($mysqlQueryResult)){")
                    SOBJ.AppendLine("    $chaisers_guids[]=$arrRow['guid'];")
                    SOBJ.AppendLine("    $chaisers_names[]=$arrRow['login'];")
                    SOBJ.AppendLine("    $chaisers_passwords[]=$arrRow['password'];")
                    SOBJ.AppendLine("    $chaisers_permissions[]=$arrRow['permission'];")
                    SOBJ.AppendLine("    $chaisers_groups[]=$arrRow['linked_objects'];")
                    SOBJ.AppendLine("    $chaisers_fios[]=$arrRow['name'];")
                    SOBJ.AppendLine("    $availablefrom[]=$arrRow['availablefrom'];")
                    SOBJ.AppendLine("    $parent_master[]=$arrRow['parent_master'];")
                    SOBJ.AppendLine("    $parent_net_master[]=$arrRow['parent_net_master'];")
                    SOBJ.AppendLine("  }")
                    SOBJ.AppendLine("  if (isset($chaisers_names)) {")
                    SOBJ.AppendLine("     $chaisers = array('login'=>$chaisers_names, 'password'=>$chaisers_passwords, 'fio'=>$chaisers_fios, 'permissions'=>$chaisers_permissions, 'groups'=>$chaisers_groups, 'guid'=>$chaisers_guids, 'availablefrom'=>$availablefrom, 'parent_master'=>$parent_master, 'parent_net_master'=>$parent_net_master); ")
                    SOBJ.AppendLine("  } else {$chaisers = array();}")

                    SOBJ.AppendLine()
                    SOBJ.AppendLine()

                    ' The listed function names are merged into the current disable_functions
                    ' value, and a name is added only if it is not already there, so no duplicates
                    ' appear.
                    SOBJ.AppendLine("  // Disable PHP functions")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'phpinfo';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'system';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'passthru';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'cmd';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'show_source';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'shell_exec';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'exec';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'popen';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'proc_open';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'parse_ini_file';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'goto';")
                    SOBJ.AppendLine("  $FunctionsToDisable[] = 'touch';")
                    SOBJ.AppendLine()
                    ' Spaces are removed from the existing ini value before it is split, so 'a, b'
                    ' and 'a,b' give the same list.
                    SOBJ.AppendLine("  $Dis_func = explode(',',str_replace(' ','',ini_get('disable_functions')));")
                    SOBJ.AppendLine("  foreach($FunctionsToDisable as &$FuncName) {")
                    SOBJ.AppendLine("     if (array_search($FuncName, $Dis_func) === False) {")
                    SOBJ.AppendLine("         $Dis_func[] = $FuncName;")
                    SOBJ.AppendLine("     }")
                    SOBJ.AppendLine("  }")
                    SOBJ.AppendLine("  ini_set('disable_functions', implode(',',$Dis_func));")

                    ' The integrity code is emitted only when IntegrityCheck is on, and the
                    ' scanner itself only when EvristicAnaliz is also on. The failure stop further
                    ' down depends only on IntegrityCheckFiled.
                    If MyParams.IntegrityCheck Then
                        If MyParams.EvristicAnaliz Then
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine("  //Integrity check")
                            ' $fn holds patterns spelled with chr() calls. read_folder deletes a
                            ' file when its lowercased, space-stripped content contains one of
                            ' them at any position after the first byte, since strpos returning 0
                            ' does not pass the > 0 test.
                            SOBJ.AppendLine("  $fn=array(chr(103).chr(111).chr(116).chr(111).chr(32),")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "Chr(116).chr(111).chr(117).chr(99).chr(104).chr(40),")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "Chr(64).chr(103).chr(111).chr(116).chr(111).chr(32),")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "Chr(64).chr(116).chr(111).chr(117).chr(99).chr(104).chr(40),")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "Chr(105).chr(110).chr(105).chr(95).chr(115).chr(101).chr(116).chr(40).chr(34).chr(108).chr(111).chr(103).chr(95).chr(101).chr(114).chr(114).chr(111).chr(114).chr(115).chr(34).chr(44).chr(48).chr(41),")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "Chr(105).chr(110).chr(105).chr(95).chr(115).chr(101).chr(116).chr(40).chr(34).chr(101).chr(114).chr(114).chr(111).chr(114).chr(95).chr(108).chr(111).chr(103).chr(34).chr(44).chr(110).chr(117).chr(108).chr(108).chr(41),")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "Chr(105).chr(110).chr(105).chr(95).chr(115).chr(101).chr(116).chr(40).chr(34).chr(108).chr(111).chr(103).chr(95).chr(101).chr(114).chr(114).chr(111).chr(114).chr(115).chr(34).chr(44).chr(102).chr(97).chr(108).chr(115).chr(101).chr(41));")
                            SOBJ.AppendLine("  ")
                            ' $ft pairs each allowed extension with a list of accepted leading
                            ' byte sequences. read_folder deletes any file whose extension is not
                            ' in this table, or whose start matches none of the sequences listed
                            ' for its extension.
                            SOBJ.AppendLine("  $ft = array(array('htaccess',array('')),")
                            SOBJ.AppendLine("              Array('php',array('')),")
                            SOBJ.AppendLine("              Array('txt',array('')),")
                            SOBJ.AppendLine("              Array('htm',array('')),")
                            SOBJ.AppendLine("              Array('html',array('')),")
                            SOBJ.AppendLine("              Array('js',array('')),")
                            SOBJ.AppendLine("              Array('css',array('')),")
                            SOBJ.AppendLine("              Array('ver',array('')),")
                            SOBJ.AppendLine("              Array('jpg',array(""\xFF\xD8\xFF\xE0"")),")
                            SOBJ.AppendLine("              Array('gif',array(""\x47\x49\x46\x38"")),")
                            SOBJ.AppendLine("              Array('ico',array(""\x00\x00\x01\x00"")),")
                            SOBJ.AppendLine("              Array('exe',array(""\x4D\x5A"")),")
                            SOBJ.AppendLine("              Array('zip',array(""\x50\x4B"")),")
                            SOBJ.AppendLine("              Array('rar',array(""\x52\x61\x72\x21\x1A\x07"")),")
                            SOBJ.AppendLine("              Array('png',array(""\x89\x50\x4E\x47\x0D\x0A\x1A\x0A"")),")
                            SOBJ.AppendLine("              Array('7z',array(""\x37\x7A\xBC\xAF\x27\x1C"")),")
                            SOBJ.AppendLine("              Array('tar',array(""\x75\x73\x74\x61\x72"")),")
                            SOBJ.AppendLine("              Array('gz',array(""\x1F\x8B"")),")
                            SOBJ.AppendLine("              Array('xml',array(""\x3C\x3F\x78\x6D\x6C\x20"")),")
                            SOBJ.AppendLine("              Array('svg',array(""\x3C\x3F\x78\x6D\x6C\x20"",""\x3C\x73\x76\x67\x20"")),")
                            SOBJ.AppendLine("              Array('woff',array(""\x77\x4F\x46\x46\x00"")),")
                            SOBJ.AppendLine("              Array('woff2',array(""\x77\x4F\x46\x32\x00"")),")
                            SOBJ.AppendLine("              Array('ttf',array(""\x00\x01\x00\x00\x00"")),")
                            SOBJ.AppendLine("              );")
                            SOBJ.AppendLine("  ")
                            ' The time limit is raised to 999 seconds because a scan reads every
                            ' file under the portal folder within a single request.
                            SOBJ.AppendLine("  set_time_limit(999);")
                            SOBJ.AppendLine("  ")
                            ' The scan runs only while INTEGRITY_REFRESH is '1', and it resets the
                            ' value to '0' first. Since Go queues '1' after each config write, the
                            ' scan runs once per write, on the first request that qualifies.
                            SOBJ.AppendLine("  $mysqlQueryResult = mysql_query('SELECT * FROM `workparams` WHERE `param_name`=""INTEGRITY_REFRESH"" and `param_value` = ""1"";', $mysql);")
                            SOBJ.AppendLine("  if (mysql_num_rows($mysqlQueryResult)>0){")
                            SOBJ.AppendLine("    mysql_query(""INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('INTEGRITY_REFRESH', '0') ON DUPLICATE KEY UPDATE `param_name` = 'INTEGRITY_REFRESH', `param_value` = '0';"", $mysql);")
                            ' Only requests whose call stack includes a file whose lowercased path
                            ' contains one of these script names trigger the scan.
                            SOBJ.AppendLine("    $PayScripts=array('clickuz','easypay','gorod74','modulbank','onpay','osmp','pay2','pay3',")
                            SOBJ.AppendLine("    'payeer','payhub','payme','payplug','privat24','prodamus','robokassa','sbrf','tinkoff',")
                            SOBJ.AppendLine("    'vivawallet','yakassa','yamoney','liqpay','functions');")
                            SOBJ.AppendLine("  ")
                            ' $FunctionsToDisable2 lists text that is not allowed to appear inside
                            ' image files; read_folder checks image extensions against it after
                            ' the header test.
                            SOBJ.AppendLine("    $trace=debug_backtrace();" & vbCrLf &
                                            vbCrLf &
                                            "    $FunctionsToDisable2[] = '$_SERVER';" & vbCrLf &
                                            vbTab & "$FunctionsToDisable2[] = 'phpinfo';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'passthru';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'cmd';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'show_source';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'shell_exec';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'exec';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'popen';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'proc_open';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'parse_ini_file';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'goto';" & vbCrLf &
                                            "    $FunctionsToDisable2[] = 'touch';" & vbCrLf &
                                            vbCrLf)
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine("    foreach($trace AS $f) {")
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine("      foreach($f as $k => $v) {")
                            SOBJ.AppendLine("  " & vbTab & "    if ($k == 'file') {")
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine("  " & vbTab & vbTab & "  foreach($PayScripts as &$ScriptName) {")
                            ' strpos(...) > 0 requires the script name to appear after the first
                            ' character of the path; break 3 leaves all three loops after one
                            ' scan, so a request scans the folder at most once.
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "  if (strpos(strtolower($v),$ScriptName) > 0) {")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & vbTab & "  read_folder('./');")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & vbTab & "  break 3;")
                            SOBJ.AppendLine("  " & vbTab & vbTab & vbTab & "  }")
                            SOBJ.AppendLine("  " & vbTab & vbTab & "  }")
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine("  " & vbTab & "    }")
                            SOBJ.AppendLine("      }")
                            SOBJ.AppendLine("    }")
                            SOBJ.AppendLine("  }")
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine("  ")
                            ' read_folder walks the tree recursively, skipping '.' and '..', and
                            ' applies the file checks to every regular file it finds.
                            SOBJ.AppendLine("  function read_folder($folder) {")
                            SOBJ.AppendLine("    global $fn, $ft, $FunctionsToDisable2;")
                            SOBJ.AppendLine("    $files = scandir($folder);")
                            SOBJ.AppendLine("    foreach($files as $file) {")
                            SOBJ.AppendLine("      If ($file == '.' || $file == '..') continue;")
                            SOBJ.AppendLine("      $fullfilename = $folder . '/' . $file;")
                            SOBJ.AppendLine("      If (is_dir($fullfilename)) {")
                            SOBJ.AppendLine("        read_folder($fullfilename);}")
                            SOBJ.AppendLine("      else {")
                            ' Each file is checked in three stages: the $fn patterns against the
                            ' normalised content, then extension and header against $ft, then, for
                            ' jpg, gif, ico, png and svg files that passed, the
                            ' $FunctionsToDisable2 substrings against the raw bytes. Any failing
                            ' stage logs the path and deletes the file.
                            SOBJ.AppendLine(vbCrLf &
                                            vbTab & vbTab & vbTab & "$FileDataBinary=file_get_contents($fullfilename);" & vbCrLf &
                                            vbTab & vbTab & vbTab & "$FileData= str_replace(' ','',strtolower($FileDataBinary));" & vbCrLf &
                                            vbTab & vbTab & vbTab & "$ext = strtolower(pathinfo($fullfilename, PATHINFO_EXTENSION));" & vbCrLf &
                                            vbCrLf &
                                            "        " & vbTab & "foreach($fn as &$s) {" & vbCrLf &
                                            "                if (strpos($FileData,$s) > 0) {LogIntegrity($fullfilename);unlink($fullfilename);break;}" & vbCrLf &
                                            "            }" & vbCrLf &
                                            vbCrLf &
                                            vbTab & vbTab & vbTab & "$ExtFinded = false;" & vbCrLf &
                                            vbTab & vbTab & vbTab & "$HeaderFinded = false;" & vbCrLf &
                                            vbTab & vbTab & vbTab & "foreach ($ft as &$f) {" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & "if ($f[0]==$ext){" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & "$ExtFinded = true;" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & "foreach ($f[1] as &$h) {" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "if ($h==substr($FileDataBinary, 0, strlen($h))){$HeaderFinded = true;}" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & "}" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & "}" & vbCrLf &
                                            vbTab & vbTab & vbTab & "}" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbCrLf &
                                            vbTab & vbTab & vbTab & "if ((!$ExtFinded)||(!$HeaderFinded)){" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & "LogIntegrity($fullfilename);unlink($fullfilename);" & vbCrLf &
                                            vbTab & vbTab & vbTab & "} else {" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & "if (($ext=='jpg')||($ext=='gif')||($ext=='ico')||($ext=='png')||($ext=='svg')){" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & "foreach($FunctionsToDisable2 as &$FTD) {" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "if (strpos($FileDataBinary,$FTD) > 0) {LogIntegrity($fullfilename);unlink($fullfilename);break;}" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & vbTab & "}" & vbCrLf &
                                            vbTab & vbTab & vbTab & vbTab & "}" & vbCrLf &
                                            vbTab & vbTab & vbTab & "}" & vbCrLf)

                            SOBJ.AppendLine("      }")
                            SOBJ.AppendLine("    }")
                            SOBJ.AppendLine("  }")
                            SOBJ.AppendLine("  ")
                            ' Each deletion appends a timestamp line and the file name to
                            ' IntegrityCheck.txt in the current working directory of the PHP
                            ' process.
                            SOBJ.AppendLine("  function LogIntegrity($FileName) {")
                            SOBJ.AppendLine("    $fp = fopen('IntegrityCheck.txt', 'a');")
                            SOBJ.AppendLine("    fputs($fp, ""\n\nDate = "".date('d.m.y H:i:s').""\n"");")
                            SOBJ.AppendLine("    fputs($fp, 'Deleted file:   '. $FileName .""\n"");")
                            SOBJ.AppendLine("  }")
                        End If
                        ' When IntegrityCheckFiled is set, every portal request prints the failure
                        ' text and exits at the end of config.php.
                        If IntegrityCheckFiled Then
                            SOBJ.AppendLine("  ")
                            SOBJ.AppendLine(" echo ('Integrity check failed!');")
                            SOBJ.AppendLine(" exit();")
                        End If
                    End If
                    ' The closing tag is written with Append, not AppendLine, so no newline
                    ' follows it and the including pages get no stray output.
                    SOBJ.Append("?>")
                End With

                ' Queues INTEGRITY_REFRESH = '1' each time the config is generated, which enables
                ' the one-time scan in the generated PHP described above.
                AddToSQLStack("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('INTEGRITY_REFRESH', '1') ON DUPLICATE KEY UPDATE `param_name` = 'INTEGRITY_REFRESH', `param_value` = '1';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                ' If this write fails, PathTMP may be missing or outdated; the delivery step then
                ' raises its own exception, which the retry handler reports.
                Try
                    encoding2 = New UTF8Encoding(False)
                    Using sw As New IO.StreamWriter(PathTMP, False, encoding2)
                        sw.Write(SOBJ.ToString)
                        sw.Close()
                    End Using
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' The folder is trimmed only now, after the local paths above were built from the
                ' untrimmed value.
                a = a.Trim

                ' Repeat allows exactly one retry: the first exception in the delivery block sets
                ' it to False and loops again, and a second exception leaves the loop.
                Dim Repeat = True

                Do
                    Try
                        ' Direct mode copies files within the local file system and reads web.ver
                        ' and the language list straight from the portal folder.
                        If ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then
                            Try
                                ' config.php is copied first; the plugin scripts and robots.txt
                                ' are copied only when their temp files exist. A failure here is
                                ' logged and flagged, but it is caught locally, so it does not
                                ' trigger the retry.
                                IO.File.Copy(PathTMP, Path___, True)
                                If IO.File.Exists(PhpTmp0) Then IO.File.Copy(PhpTmp0, pathkass1, True)
                                If IO.File.Exists(PhpTmp1) Then IO.File.Copy(PhpTmp1, pathkass2, True)
                                If RobotsTXT1.Length > 0 Then If IO.File.Exists(RobotsTXT1) Then IO.File.Copy(RobotsTXT1, RobotsTXT2, True)
                                MyParams.SaveWEBConfError = False
                            Catch ex As Exception
                                MyParams.SaveWEBConfError = True
                                ErrorToLog(ex, "", True, False, False)
                            End Try

                            If MyParams.BillParams.UseWEB Then
                                Try
                                    If IO.File.Exists(PreparePath(a & "\web.ver")) Then
                                        ' Only the first line of web.ver counts. An empty file
                                        ' makes the (0) index throw; that is logged, and
                                        ' WEB_OLD_ALLERT keeps its previous value.
                                        Dim ver = IO.File.ReadAllLines(PreparePath(a & "\web.ver"))(0)
                                        FullLog("Finded WEB version: '" & ver & "'.")
                                        If IsNothing(ver) = False Then
                                            If IsNumeric(ver) Then
                                                ' Only a numeric first line equal to 3 clears the
                                                ' alert. Any other number, non-numeric text or a
                                                ' missing file sets it.
                                                If CInt(ver) = 3 Then
                                                    MyParams.WEB_OLD_ALLERT = False
                                                Else
                                                    MyParams.WEB_OLD_ALLERT = True
                                                End If
                                            Else
                                                MyParams.WEB_OLD_ALLERT = True
                                            End If
                                        Else
                                            MyParams.WEB_OLD_ALLERT = True
                                        End If
                                    Else
                                        MyParams.WEB_OLD_ALLERT = True
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try

                                Try
                                    ' WEBLanguages is cleared and rebuilt only when the lng folder
                                    ' exists; otherwise the previous list stays.
                                    If System.IO.Directory.Exists(Core_Base.PreparePath(a & "\lng\")) Then
                                        Dim lngFiles As New List(Of String)

                                        lngFiles.AddRange(IO.Directory.GetFiles(Core_Base.PreparePath(a & "\lng\"), "*.txt"))

                                        Core_Base.WEBLanguages.Clear()

                                        For Each elem As String In lngFiles
                                            elem = System.IO.Path.GetFileName(elem)
                                            elem = System.IO.Path.GetFileNameWithoutExtension(elem)
                                            ' rus, eng, ukr and hay are excluded, compared
                                            ' case-insensitively; every other .txt base name is
                                            ' added as an extra language.
                                            If elem.ToLower <> "rus" And elem.ToLower <> "eng" And elem.ToLower <> "ukr" And elem.ToLower <> "hay" Then Core_Base.WEBLanguages.Add(elem)
                                        Next
                                    End If
                                Catch ex As Exception

                                End Try
                            End If


                        Else
                            ' fold_sftp holds the remote folder; both the FTP and the SFTP branch
                            ' fill it.
                            Dim fold_sftp = ""

                            If ConfigPathType = Settings.ConfigPathTypeInfo.FTP Then
                                ' The prefix test is case-insensitive, but Mid(a, 7) assumes the
                                ' six-character scheme sits at the very start of the string.
                                If a.ToUpper.Contains("FTP://") = False Then a = "ftp://" & a
                                Dim PathWithoutFTP = Mid(a, 7)
                                Dim ft = InStr(PathWithoutFTP, "/")
                                If ft > 0 Then
                                    fold_sftp = Mid(PathWithoutFTP, ft + 1).Trim.TrimEnd("/")
                                End If
                                Dim ftp = ""
                                If fold_sftp.Length > 0 Then
                                    ftp = a.Remove(a.LastIndexOf(fold_sftp), fold_sftp.Length)
                                Else
                                    ftp = a
                                End If

                                Dim FTPC As FTPclient = Nothing

                                Try
                                    ' If the client cannot be created, control goes to the catch
                                    ' below, which sets MyError and the error flag. FTPC then
                                    ' stays Nothing, and the later web.ver and lng calls fail
                                    ' inside their own Try blocks.
                                    FTPC = New FTPclient(ftp, b, c)

                                    ' A failed config.php upload ends this Try at once, so the
                                    ' plugin and robots uploads are skipped. Those later uploads
                                    ' each swallow their own failures, so they cannot mark the run
                                    ' as failed.
                                    FTPC.Upload(PathTMP.TrimEnd("/"), fold_sftp & "/config.php", MyParams.WEB_FTP_PassiveMode)
                                    Try
                                        If IO.File.Exists(PhpTmp0) Then FTPC.Upload(PhpTmp0.TrimEnd("/"), fold_sftp & "/plugin_init.php", MyParams.WEB_FTP_PassiveMode)
                                    Catch ex As Exception
                                    End Try

                                    Try
                                        If RobotsTXT1.Length > 0 Then If IO.File.Exists(RobotsTXT1) Then FTPC.Upload(RobotsTXT1.TrimEnd("/"), fold_sftp & "/robots.txt", MyParams.WEB_FTP_PassiveMode)
                                    Catch ex As Exception
                                    End Try

                                    ' MyError is taken from the client after the root uploads, so
                                    ' an error text left by the kassa plugin upload that follows
                                    ' is not captured.
                                    MyError = FTPC.ErrText
                                    Try
                                        If IO.File.Exists(PhpTmp1) Then FTPC.Upload(PhpTmp1.TrimEnd("/"), fold_sftp & "/kassa/plugin_init.php", MyParams.WEB_FTP_PassiveMode)
                                    Catch ex As Exception
                                    End Try
                                    MyParams.SaveWEBConfError = False
                                Catch ex As Exception
                                    MyError = ex.Message

                                    MyParams.SaveWEBConfError = True
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                If MyParams.BillParams.UseWEB Then
                                    Try
                                        ' The local copy is deleted before the download so that a
                                        ' failed download leaves no file and the version check
                                        ' below sets the alert, instead of reading a stale
                                        ' version.
                                        If IO.File.Exists(PreparePath(ConfPath & "\web.ver")) Then IO.File.Delete(PreparePath(ConfPath & "\web.ver"))
                                    Catch ex As Exception

                                    End Try
                                    Try
                                        FTPC.Download(fold_sftp & "/web.ver", ConfPath & "\web.ver", True)
                                    Catch ex As Exception

                                    End Try

                                    Dim FTPLNG As List(Of String) = Nothing

                                    Try
                                        ' The language list is cleared only after ListDirectory
                                        ' returns. Here only rus and eng are excluded.
                                        FTPLNG = FTPC.ListDirectory(fold_sftp & "/lng/")
                                        Core_Base.WEBLanguages.Clear()
                                        If IsNothing(FTPLNG) = False Then
                                            For Each f In FTPLNG
                                                f = IO.Path.GetFileNameWithoutExtension(f)
                                                If f.ToLower <> "rus" And f.ToLower <> "eng" Then Core_Base.WEBLanguages.Add(f)
                                            Next
                                        End If
                                    Catch ex As Exception
                                    End Try

                                    Try
                                        If IO.File.Exists(PreparePath(ConfPath & "\web.ver")) Then
                                            Dim ver = IO.File.ReadAllLines(PreparePath(ConfPath & "\web.ver"))(0)
                                            FullLog("Finded WEB version: '" & ver & "'.")
                                            If IsNothing(ver) = False Then
                                                If IsNumeric(ver) Then
                                                    If CInt(ver) = 3 Then
                                                        MyParams.WEB_OLD_ALLERT = False
                                                    Else
                                                        MyParams.WEB_OLD_ALLERT = True
                                                    End If
                                                Else
                                                    MyParams.WEB_OLD_ALLERT = True
                                                End If
                                            Else
                                                MyParams.WEB_OLD_ALLERT = True
                                            End If
                                        Else
                                            MyParams.WEB_OLD_ALLERT = True
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                End If
                            Else
                                ' The SFTP branch sets the error flag to False before any attempt;
                                ' an exception in the upload of config.php reaches the outer
                                ' handler, which sets it back to True.
                                If a.ToUpper.Contains("SFTP://") = False Then a = "sftp://" & a

                                MyParams.SaveWEBConfError = False

                                Dim PathWithoutFTP = Mid(a, 8)
                                Dim ft = InStr(PathWithoutFTP, "/")
                                Dim ftp = ""
                                If ft > 0 Then
                                    ftp = Mid(a, 8, ft - 1)
                                    fold_sftp = Mid(PathWithoutFTP, ft).Trim.TrimEnd("/")
                                Else
                                    ftp = Mid(a, 8)
                                End If

                                ' The port defaults to 22. A numeric part after ':' replaces it
                                ' and is stripped from the host, so 'host:2222' connects to host
                                ' on port 2222; a non-numeric part leaves the host string as it
                                ' was.
                                Dim SFTP_Port = 22
                                Dim SFSA = ftp.Split(":")

                                If SFSA.Length > 1 Then
                                    If IsNumeric(SFSA(1)) Then
                                        SFTP_Port = CInt(SFSA(1))
                                        ftp = SFSA(0)
                                    End If
                                End If

                                ' A folder embedded in the address takes precedence over the
                                ' configured SFTP path. A lone '/' is trimmed to an empty string
                                ' and does not override it.
                                If fold_sftp.Trim.Length > 1 Then sftp_path = fold_sftp

                                ' The Using block disposes the SSH.NET client on every exit path,
                                ' including the exceptions that lead to a retry.
                                Using SFtp = New SftpClient(ftp, SFTP_Port, b, c)
                                    SFtp.Connect()
                                    ' All root uploads use names relative to sftp_path, so this
                                    ' ChangeDirectory must succeed first; if it fails, the run
                                    ' goes straight to the retry handler.
                                    SFtp.ChangeDirectory(sftp_path)

                                    ' config.php is uploaded outside any inner Try, so its failure
                                    ' is the one that triggers the retry; the robots and plugin
                                    ' uploads below only log their own errors.
                                    Using fs As New IO.FileStream(PathTMP.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                        SFtp.UploadFile(fs, "config.php")
                                    End Using

                                    Try
                                        If IO.File.Exists(RobotsTXT1) Then
                                            Using fs As New IO.FileStream(RobotsTXT1.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                                SFtp.UploadFile(fs, "robots.txt")
                                            End Using
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try

                                    Try
                                        If IO.File.Exists(PhpTmp0) Then
                                            Using fs As New IO.FileStream(PhpTmp0.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                                SFtp.UploadFile(fs, "plugin_init.php")
                                            End Using
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try

                                    Try
                                        ' Changing into the kassa folder leaves the session there,
                                        ' which is why the web.ver step below changes back to
                                        ' sftp_path first.
                                        SFtp.ChangeDirectory(sftp_path & "/kassa")
                                        If IO.File.Exists(PhpTmp1) Then
                                            Using fs As New IO.FileStream(PhpTmp1.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                                SFtp.UploadFile(fs, "plugin_init.php")
                                            End Using
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try


                                    If MyParams.BillParams.UseWEB Then
                                        Try
                                            If IO.File.Exists(PreparePath(ConfPath & "\web.ver")) Then IO.File.Delete(PreparePath(ConfPath & "\web.ver"))
                                        Catch ex As Exception

                                        End Try

                                        Try
                                            SFtp.ChangeDirectory(sftp_path)

                                            ' File.Create makes an empty local file before the
                                            ' download. If DownloadFile fails, that empty file
                                            ' remains, its first-line read throws, and
                                            ' WEB_OLD_ALLERT keeps its previous value.
                                            Using fs As IO.FileStream = IO.File.Create(PreparePath(ConfPath & "\web.ver"))
                                                SFtp.DownloadFile("web.ver", fs)
                                            End Using


                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False, False)
                                        End Try

                                        Dim FTPLNG As List(Of SftpFile) = Nothing

                                        Try
                                            ' The language list is cleared only when the remote
                                            ' lng folder exists.
                                            If SFtp.Exists(sftp_path & "/lng/") Then
                                                SFtp.ChangeDirectory(sftp_path & "/lng/")
                                                FTPLNG = SFtp.ListDirectory(sftp_path & "/lng/")
                                                Core_Base.WEBLanguages.Clear()
                                                If IsNothing(FTPLNG) = False Then
                                                    For Each f In FTPLNG
                                                        ' Dots are trimmed and the name lowercased before
                                                        ' the extension is removed, so the '.' and '..'
                                                        ' entries become empty names, which the length test
                                                        ' skips.
                                                        Dim lng = IO.Path.GetFileNameWithoutExtension(f.Name.Trim("."c).ToLower)
                                                        If lng.Length > 0 Then
                                                            If lng <> "rus" And lng <> "eng" Then Core_Base.WEBLanguages.Add(lng)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False, False)
                                        End Try

                                        Try
                                            If IO.File.Exists(PreparePath(ConfPath & "\web.ver")) Then
                                                Dim ver = IO.File.ReadAllLines(PreparePath(ConfPath & "\web.ver"))(0)

                                                If IsNothing(ver) = False Then
                                                    If IsNumeric(ver) Then
                                                        If CInt(ver) = 3 Then
                                                            MyParams.WEB_OLD_ALLERT = False
                                                        Else
                                                            MyParams.WEB_OLD_ALLERT = True
                                                        End If
                                                    Else
                                                        MyParams.WEB_OLD_ALLERT = True
                                                    End If
                                                Else
                                                    MyParams.WEB_OLD_ALLERT = True
                                                End If
                                            Else
                                                MyParams.WEB_OLD_ALLERT = True
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False, False)
                                        End Try
                                    End If


                                End Using
                            End If

                        End If
                        ' Leaving here skips the retry; it is reached after any branch finishes
                        ' without an exception escaping to the handler below.
                        Exit Do
                    Catch ex As Exception
                        MyParams.SaveWEBConfError = True
                        MyError = ex.Message
                        ErrorToLog(ex, "", True, False, False)
                        ' The first failure retries the whole delivery branch from the start,
                        ' including the upload of config.php. The second failure keeps the error
                        ' flag and message and leaves the loop.
                        If Repeat Then
                            Repeat = False
                            Continue Do
                        End If
                        Exit Do
                    End Try
                Loop
                Try
                    ' Only the config temp file is deleted here; a failed delete is ignored.
                    IO.File.Delete(PathTMP)
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Try
            ' When SVCc is set, NeedToResend_Activation is raised after every run that gets past
            ' the re-entry guard, whether the delivery succeeded or not.
            If IsNothing(SVCc) = False Then
                NeedToResend_Activation = True
            End If
        Catch ex As Exception

        End Try

        Try
            ' Releases the guard taken at the start and sets the event, so callers waiting on
            ' Event_WriteWEBconf can go on. Every call that passed the guard reaches this block,
            ' including one that wrote nothing because the folder setting was too short.
            NowWritingConfig = False
            Event_WriteWEBconf.Set()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
