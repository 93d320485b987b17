' Builds the PHP configuration of the web portal and cashier pages from Core_Base.MyParams and
' publishes it to the site folder. Go assembles config.php in a StringBuilder, together with two
' plugin_init.php files and an optional robots.txt. It stages each file as a temp file under
' Core_Base.ConfPath, then copies or uploads them directly, over FTP or over SFTP, according to
' ConfigPathType. After publishing it reads web.ver and the lng folder back to refresh
' MyParams.WEB_OLD_ALLERT and Core_Base.WEBLanguages. The shared NowWritingConfig flag and
' Event_WriteWEBconf keep runs apart, while MyError, SaveWEBConfError and WriteConfigErrorsCounter
' record failures.
#Disable Warning BC42016 ' Преобразование от "Single" к "Integer".
#Disable Warning BC42016 ' Преобразование от "Double" к "Integer".

Imports MikroBILL.Settings

Namespace ZentaLia
Partial Friend Class WebConfig_Writer
    ''' <summary>
    ''' Runs one full cycle in order: re-entry guard and wait, choice of production or test targets,
    ''' building and staging the plugin files, robots.txt and config.php, then publishing with at
    ''' most two attempts and reading back web.ver and the language list. Exceptions inside its Try
    ''' blocks are logged, not rethrown, and are reported through MyError, MyParams.SaveWEBConfError
    ''' and Core_Base.WriteConfigErrorsCounter. Except for the early return on re-entry, the Finally
    ''' at the end always clears NowWritingConfig and sets Event_WriteWEBconf.
    ''' </summary>
    <STAThread>
    Friend Sub Go()
        ' Anything not caught by an inner block ends generation or publishing here and is only
        ' logged. The activation flag, the counter block after this Try and the final reset of the
        ' shared flag still run.
        Try
            ' Re-entry guard: if another call is already writing, this one returns at once. The
            ' return happens before the Try that holds the Finally is entered, so the running
            ' call's flag and event are left alone.
            If Core_Base.NowWritingConfig = True Then Exit Sub
            Core_Base.NowWritingConfig = True
            ' Waits at most 999 ms for the event. The return value is ignored, so after a timeout
            ' writing goes ahead anyway. The Finally at the end sets the event again once this run
            ' is over.
            Core_Base.Event_WriteWEBconf.WaitOne(999)

            ' Cleared at the start of every run. It is later filled only from the FTP client's
            ' error text or an exception message, so an empty value afterwards means no such
            ' failure was recorded.
            Me.MyError = ""

            Dim Path2Host = Core_Base.MyParams.WEBFolder
            Dim FTP_Login = Core_Base.MyParams.WEB_FTP_Login
            Dim FTP_Password = Core_Base.MyParams.WEB_FTP_Pass
            Dim SFTPFolder = Core_Base.MyParams.SFTP_Path
            ' In test mode all four targets switch to the Test_ values together, so one run never
            ' pairs a test path with production credentials or the other way round.
            If IsTest Then
                Path2Host = Test_WEBFolder
                FTP_Login = Test_WEB_FTP_Login
                FTP_Password = Test_WEB_FTP_Pass
                SFTPFolder = Test_SFTPFolder
            End If


            ' The plugin list is read on demand the first time. While PluginsReaded stays True,
            ' later runs reuse Core_Base.PluginsList as it is.
            If Core_Base.PluginsReaded = False Then Core_Base.ReadPlugins()


            ' All generation and publishing happens only when the target path is longer than two
            ' characters. An empty, one-character or two-character path skips both, while the
            ' activation flag and the counter handling after the outer Try still run.
            If Path2Host.Length > 2 Then
                ' Two independent PHP files are built, one for the portal root and one for its
                ' kassa subfolder. Each always receives the opening and closing PHP tags, so with
                ' no plugins the result is still a valid, empty PHP file that replaces any earlier
                ' one.
                Dim plugin_initPHP As New Text.StringBuilder
                Dim plugin_initPHPkassa As New Text.StringBuilder
                plugin_initPHP.AppendLine("<?php")
                plugin_initPHPkassa.AppendLine("<?php")

                ' A plugin contributes its PHP_Command line only when it is enabled and the
                ' command is non-empty. WebPlugin entries go to the portal file, KassaPlugin
                ' entries go to the kassa file, and any other plugin type reaches neither. Lines
                ' keep the order of PluginsList.
                For Each W_Plugin In Core_Base.PluginsList
                    If W_Plugin.Enabled Then
                        If W_Plugin.PHP_Command.Length > 0 Then
                            If W_Plugin.PluginType = Core_Base.Plugin.PluginTypes.WebPlugin Then
                                plugin_initPHP.AppendLine(W_Plugin.PHP_Command)
                            ElseIf W_Plugin.PluginType = Core_Base.Plugin.PluginTypes.KassaPlugin Then
                                plugin_initPHPkassa.AppendLine(W_Plugin.PHP_Command)
                            End If
                        End If
                    End If
                Next
                plugin_initPHP.AppendLine("?>")
                plugin_initPHPkassa.AppendLine("?>")
                ' Temp copies sit in ConfPath with distinct suffixes, so the two plugin files
                ' never overwrite each other before publishing. The _MainWEB and _KassaWEB
                ' destinations are used only by the direct-copy branch; the FTP and SFTP branches
                ' build their remote names themselves.
                Dim plugin_initPHP_File = Core_Base.PreparePath(Core_Base.ConfPath & "\plugin_init.php0_tmp")
                Dim plugin_initPHPkassa_File = Core_Base.PreparePath(Core_Base.ConfPath & "\plugin_init.php1_tmp")
                Dim plugin_initPHP_File_MainWEB = Core_Base.PreparePath(Path2Host & "\plugin_init.php")
                Dim plugin_initPHPkassa_File_KassaWEB = Core_Base.PreparePath(Path2Host & "\kassa\plugin_init.php")
                ' Both robots paths stay empty unless NoWEBindex is set. Every publishing branch
                ' checks for an empty path or a missing file before it copies or uploads
                ' robots.txt.
                Dim plugin_Robots_File = ""
                Dim plugin_Robots_File_WEB = ""
                ' Set only when the portal plugin file cannot be written, so that a temp file left
                ' by an earlier run is not published as if it were current. The kassa plugin file
                ' has no such flag and is published whenever its temp file exists.
                Dim plugin_initPHP_File_Write_Error = False

                Try
                    ' UTF-8 without a byte-order mark. PHP sends any bytes in front of <?php to
                    ' the browser as output, so a mark there would come before any header() call
                    ' made by the scripts that include the file.
                    Dim UTF8wB As New Text.UTF8Encoding(False)
                    ' Append is False, so each run truncates the previous temp file and writes the
                    ' full text. A failure is logged and flagged instead of stopping the config
                    ' build.
                    Using plugin_initPHP_Writer As New IO.StreamWriter(plugin_initPHP_File, False, encoding:=UTF8wB)
                        plugin_initPHP_Writer.Write(plugin_initPHP.ToString)
                        plugin_initPHP_Writer.Close()
                    End Using
                Catch ex As Exception
                    plugin_initPHP_File_Write_Error = True
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try

                ' The kassa plugin file is written the same way. If this fails, the error is only
                ' logged, and the publishing step may still find an older temp file under this
                ' name.
                Try
                    Dim UTF8wB As New Text.UTF8Encoding(False)
                    Using plugin_initPHP_Writer As New IO.StreamWriter(plugin_initPHPkassa_File, False, encoding:=UTF8wB)
                        plugin_initPHP_Writer.Write(plugin_initPHPkassa.ToString)
                        plugin_initPHP_Writer.Close()
                    End Using
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' A robots.txt that forbids every path to every crawler is generated only
                    ' while web indexing is switched off. This method does not remove a robots.txt
                    ' already on the site when the option is later switched back on.
                    If Core_Base.MyParams.NoWEBindex Then
                        plugin_Robots_File = Core_Base.PreparePath(Core_Base.ConfPath & "\robots.txt_tmp")
                        plugin_Robots_File_WEB = Core_Base.PreparePath(Path2Host & "\robots.txt")
                        Dim UTF8wB As New Text.UTF8Encoding(False)
                        Using Robots_Writer As New IO.StreamWriter(plugin_Robots_File, False, encoding:=UTF8wB)
                            Robots_Writer.Write("User-agent: *" & vbNewLine & "Disallow: /")
                            Robots_Writer.Close()
                        End Using
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try

                ' config.php is staged as Config.php_tmp in ConfPath and deleted after publishing.
                ' The published name is lower-case config.php in the site root.
                Dim ConfWEB_tmp = Core_Base.PreparePath(Core_Base.ConfPath & "\Config.php_tmp")
                Dim ConfWEB = Core_Base.PreparePath(Path2Host & "\config.php")
                ' WebConf accumulates the whole PHP script, and the order of its sections matters
                ' on the PHP side. Plain settings come first, then translations, mysql.php and the
                ' admin's overrides. After those come the web-enabled check, the optional IP
                ' filter, the database connection, cashier loading and the integrity check.
                Dim WebConf As New Text.StringBuilder

                ' MyPar is a short local name for Core_Base.MyParams. The HTTP_Back normalization
                ' below assigns through it, and it is set to Nothing once the script text is
                ' complete.
                Dim MyPar = Core_Base.MyParams

                ' error_reporting(0) comes first so that later warnings stay hidden from visitors.
                ' When WEBDebug is set, a line near the end turns reporting and error display back
                ' on.
                WebConf.AppendLine("<?php")
                ' Text from Core_Base.Strings is placed after // and so only forms a PHP comment.
                ' It ends at the line break, so it cannot change what the script does as long as
                ' it holds no newline and no closing PHP tag.
                WebConf.AppendLine("  //" & Core_Base.Strings(909))
                WebConf.AppendLine("  error_reporting(0);")
                WebConf.AppendLine("")
                ' With MoveToHTTPS set, a request that arrived without HTTPS is answered with a
                ' 301 to the same host and URI over https, and the script exits. It has to stay
                ' near the top, before anything is printed, because header() cannot send headers
                ' after output has started.
                If Core_Base.MyParams.MoveToHTTPS Then WebConf.AppendLine("  if (empty($_SERVER['HTTPS']) || ($_SERVER['HTTPS'] === 'off')) {" & vbNewLine &
                                                                  "    $location = 'https://' . $_SERVER['HTTP_HOST'] . $_SERVER['REQUEST_URI'];" & vbNewLine &
                                                                  "    header('HTTP/1.1 301 Moved Permanently');" & vbNewLine &
                                                                  "    header('Location: ' . $location);" & vbNewLine &
                                                                  "    exit();" & vbNewLine &
                                                                  "}")
                ' Only whole hours of the machine's standard offset are used: BaseUtcOffset
                ' ignores daylight saving, and .Hours drops the minutes. Example: UTC+03:00 gives
                ' 3 × 3600 = 10800, while UTC+05:30 gives 5 × 3600 = 18000, half an hour short.
                Dim TimeZoneOffect = TimeZoneInfo.Local
                WebConf.AppendLine("  // " & Core_Base.Strings(1029))
                WebConf.AppendLine("  $TimeOffset = " & TimeZoneOffect.BaseUtcOffset.Hours * 3600 & ";")
                ' PHP looks up a zone name from the offset alone through timezone_name_from_abbr
                ' with isdst 0. The same seconds value as $TimeOffset replaces #VAR#.
                WebConf.AppendLine("  date_default_timezone_set(timezone_name_from_abbr('', #VAR#, 0));".Replace("#VAR#", CStr(TimeZoneOffect.BaseUtcOffset.Hours * 3600)))

                WebConf.AppendLine("")
                ' Replacing with the Boolean True inserts its text, so $UseWEB is always 'True'
                ' here. The check near the end of the script can only stop the site when the
                ' admin's additional configuration redefines $UseWEB, since that configuration is
                ' appended before the check.
                WebConf.AppendLine("  $UseWEB = '#L#';".Replace("#L#", True))
                WebConf.AppendLine("")
                ' Numbers and Boolean settings are inserted by their string form, without
                ' escaping. Text that lands inside single-quoted PHP literals, such as the address
                ' on the next line, is passed through Core_Base.EscapeString first.
                WebConf.AppendLine("  $PHP_API_Port = '#L#';".Replace("#L#", MyPar.PHP_API_Port))
                WebConf.AppendLine("  $TalraRen_IP = '#L#';".Replace("#L#", Core_Base.EscapeString(MyPar.TalraRen_IP)))

                ' Maps the service-language spellings to the three-letter codes written as
                ' $SVC_Language: 'ru-RU' gives 'rus', 'uk' gives 'ukr' and 'en-US' gives 'eng'.
                ' Any other value, say 'Deutsch', passes through unchanged. $Language and
                ' $Language_Kassa below take WEB_Language instead and are not mapped.
                Dim SVC_Language = MyPar.Language
                Select Case MyPar.Language
                    Case "RUS", "ru-RU", "Русский" : SVC_Language = "rus"
                    Case "Український", "Українська", "uk" : SVC_Language = "ukr"
                    Case "English", "en-US" : SVC_Language = "eng"
                End Select

                WebConf.AppendLine("")
                WebConf.AppendLine("  $Language = '#LNG#';".Replace("#LNG#", Core_Base.EscapeString(MyPar.WEB_Language)))
                WebConf.AppendLine("  $SVC_Language = '#LNG#';".Replace("#LNG#", Core_Base.EscapeString(SVC_Language)))
                WebConf.AppendLine("  $Language_Kassa = '#LNG#';".Replace("#LNG#", Core_Base.EscapeString(MyPar.WEB_Language)))
                ' A Boolean inside quotes arrives as 'True' or 'False'. The translation block at
                ' the end of the script compares $UserCanChangeLanguage with 'True' before it lets
                ' the language cookie choose the file.
                WebConf.AppendLine("  $UserCanChangeLanguage = '#LNG#';".Replace("#LNG#", MyPar.UserCanChangeWEBlanguage))
                ' Int turns a Boolean into a number, zero for False and non-zero for True, and the
                ' result is written without quotes. These variables are therefore PHP integers,
                ' unlike the quoted 'True'/'False' strings of other flags. Each PHP variable keeps
                ' one of the two forms throughout this file.
                WebConf.AppendLine("  $StockModule = #LNG#;".Replace("#LNG#", Int(MyPar.Activation.NoProblemStock)))
                WebConf.AppendLine("  $LockStockItemsToMasters = #LNG#;".Replace("#LNG#", Int(MyPar.LockStockItemsToMasters)))
                WebConf.AppendLine("  $GenerateIP = #LNG#;".Replace("#LNG#", Int(MyPar.BillParams.GenCrendalsIP)))
                WebConf.AppendLine("  $GenerateCredentials = #LNG#;".Replace("#LNG#", Int(MyPar.BillParams.GenCrendals)))
                WebConf.AppendLine("")

                WebConf.AppendLine("  // " & Core_Base.Strings(910))
                ' The logon options mix the two forms: four quoted Boolean texts, an escaped
                ' first-page name and the unquoted number $NoInternetWithoutOferta.
                WebConf.AppendLine("  $AutoLogonIfIPMatch = '#L#';".Replace("#L#", MyPar.AutoLogonIfIPMatch))
                WebConf.AppendLine("  $GetIPfromJava = '#L#';".Replace("#L#", MyPar.JavaIP))
                WebConf.AppendLine("  $SingleIPLogon = '#L#';".Replace("#L#", MyPar.SingleIPLogon))
                WebConf.AppendLine("  $ShowContractOnFirstLogon = '#L#';".Replace("#L#", MyPar.ShowContractOnFirstLogon))
                WebConf.AppendLine("  $FirstLogonPage = '#L#';".Replace("#L#", Core_Base.EscapeString(MyPar.FirstLogonPage)))

                WebConf.AppendLine("  $NoInternetWithoutOferta = #L#;".Replace("#L#", Int(MyPar.NoInternetWithoutOferta)))
                WebConf.AppendLine("")
                WebConf.AppendLine("  $use_agent = '#AG#';".Replace("#AG#", MyPar.UseAgent))
                ' $use_chaiser mirrors BillParams.EnableKassa as quoted text. The cashier list
                ' near the end is loaded from the database whatever its value.
                WebConf.AppendLine("  $use_chaiser = '#c#';".Replace("#c#", MyPar.BillParams.EnableKassa))
                WebConf.AppendLine("  $CashiersPreemptiveAuthorization = '#c#';".Replace("#c#", Int(MyPar.CashiersPreemptiveAuthorization)))
                WebConf.AppendLine("  $PortalName = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.PortalName)))

                If MyPar.HTTP_Back.ToUpper <> "HTTP://" And MyPar.HTTP_Back.ToUpper <> "HTTPS://" Then MyPar.HTTP_Back = MyPar.HTTP_Back.TrimEnd("/") & "/"
                If (Not (MyPar.HTTP_Back.ToLower.TrimStart.StartsWith("http://") Or MyPar.HTTP_Back.ToLower.TrimStart.StartsWith("https://"))) Then MyPar.HTTP_Back = ("http://" & MyPar.HTTP_Back).Replace("///", "//")

                WebConf.AppendLine("  $PortalAddress = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.HTTP_Back)))
                WebConf.AppendLine("  $Web1Cap = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.HTTP_Back.TrimEnd("/") & ":" & MyPar.WEB_CapPort & "/")))
                WebConf.AppendLine("  $Web2Cap = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.HTTP_Back.TrimEnd("/") & ":" & MyPar.WEB_CapPort2 & "/")))

                ' The password-restore and password-change switches are quoted Boolean texts in
                ' their plain string form.
                WebConf.AppendLine("  $WEB_Pass_Restore = '#VAR#';".Replace("#VAR#", MyPar.WEB_Pass_Restore))
                WebConf.AppendLine("  $WEB_Pass_Restore_Email = '#VAR#';".Replace("#VAR#", MyPar.WEB_Pass_Restore_Email))
                WebConf.AppendLine("  $SMS_RestoreWithoutLogin = '#VAR#';".Replace("#VAR#", MyPar.SMS_RestoreWithoutLogin))
                WebConf.AppendLine("  $UserCanChangePassword = '#VAR#';".Replace("#VAR#", MyPar.UserCanChangePassword))
                ' These three are unquoted. NoCaseSensitiveLogin and RocomendedSummOnInteger go
                ' through Int, while Kbit_Size is inserted by its own string form and so must read
                ' as a PHP number.
                WebConf.AppendLine("  $NoCaseSensitiveLogin = " & Int(MyPar.NoCaseSensitiveLogin) & ";")
                WebConf.AppendLine("  $Kbit_Size = " & MyPar.Kbit_Size & ";")
                WebConf.AppendLine("  $RocomendedSummOnInteger = " & Int(MyPar.RocomendedSummOnInteger) & ";")
                ' $CanFiscalize is the result of JsonConversionExtensions.IFcanFiscalze called
                ' with False, 0 and Nothing, turned into a number like the other Int flags.
                WebConf.AppendLine("  $CanFiscalize = " & Int(JsonConversionExtensions.IFcanFiscalze(False, 0F, Nothing)) & ";")

                WebConf.AppendLine("")
                WebConf.AppendLine("  $AutoRecheckUsersMobTel = #VAR#;".Replace("#VAR#", Int(MyPar.AutoRecheckUsersMobTel)))
                ' The recheck interval is inserted without quotes or Int, so it appears in the
                ' setting's plain string form.
                WebConf.AppendLine("  $AutoRecheckUsersMobTelInterval = #VAR#;".Replace("#VAR#", MyPar.AutoRecheckUsersMobTelInterval))

                WebConf.AppendLine("  $BookmarkMessage = #VAR#;".Replace("#VAR#", Int(MyPar.BookmarkMessage)))

                WebConf.AppendLine("")
                WebConf.AppendLine("  $AllowAutoCredit = '#VAR#';".Replace("#VAR#", MyPar.AllowAutoCredit))
                WebConf.AppendLine("  $ClientCanReadTickets = '#VAR#';".Replace("#VAR#", MyPar.ClientCanReadTickets))
                ' The three old-ticket times that follow are inserted without quotes, each in its
                ' setting's string form. The marking switch here is written through Int.
                WebConf.AppendLine("  $MarkOldTickets = #VAR#;".Replace("#VAR#", Int(MyPar.SelectOldTickets)))
                WebConf.AppendLine("  $OldTicketsRepairTime = #VAR#;".Replace("#VAR#", MyPar.OldTicketsRemontTime))
                WebConf.AppendLine("  $OldTicketsConnectTime = #VAR#;".Replace("#VAR#", MyPar.OldTicketsConnectTime))
                WebConf.AppendLine("  $OldTicketsOtherTime = #VAR#;".Replace("#VAR#", MyPar.OldTicketsOtherTime))
                ' OldTicketsVisible is read directly at indexes 0, 1 and 2, so it must hold at
                ' least three entries. A shorter array raises an exception that ends the whole run
                ' in the outer Catch before anything is published. The output is a PHP array of
                ' three numbers.
                WebConf.AppendLine("  $OldTicketsVisible = array(" & Int(Core_Base.MyParams.OldTicketsVisible(0)) & "," & Int(Core_Base.MyParams.OldTicketsVisible(1)) & "," & Int(Core_Base.MyParams.OldTicketsVisible(2)) & ");")

                WebConf.AppendLine("  $ClientCanChangeMAC = #VAR#;".Replace("#VAR#", Int(MyPar.ClientCanChangeMAC)))
                ' The payment-card and money-transfer switches are quoted Boolean texts
                ' concatenated directly.
                WebConf.AppendLine("  $EnablePayCards = '#VAR#';".Replace("#VAR#", MyPar.EnablePayCards))
                WebConf.AppendLine("  $sendmoney = '" & MyPar.CanSendMoney & "';")
                WebConf.AppendLine("  $sendmoney2 = '" & MyPar.CanSendMoney2 & "';")
                ' $curr is the escaped currency name. The same CurrencyName later becomes the
                ' suffix of cash-based discount and bonus values.
                WebConf.AppendLine("  $curr = '" & Core_Base.EscapeString(MyPar.CurrencyName) & "';")
                ' VAT is rounded to one decimal by Math.Round, which rounds halves to even: 19.96
                ' becomes 20 and 0.25 becomes 0.2.
                WebConf.AppendLine("  $VAT = " & Math.Round(MyPar.GlobalVAT, 1) & ";")
                WebConf.AppendLine("  $autoprintreceipt = '" & MyPar.AutoPrintReceipt & "';")
                WebConf.AppendLine("  $doublereceipt = '" & MyPar.DoubleReceipt & "';")

                ' The web-authorization group is written as quoted texts, except
                ' $WEB_AuthAddOnlyGrayIP, which is a quoted number from Int.
                WebConf.AppendLine("  $UseWebAuth = '" & MyPar.UseWEBAuth & "';")
                ' This is And of two Booleans, so $AutoWebAuth is 'True' only when both
                ' AutoWEBAuth and UseWEBAuth are set. Automatic web authorization is therefore
                ' never published while web authorization itself is off.
                WebConf.AppendLine("  $AutoWebAuth = '" & (MyPar.AutoWEBAuth And MyPar.UseWEBAuth) & "';")
                WebConf.AppendLine("  $WEB_AuthAddOnlyGrayIP = '" & Int(MyPar.WEB_AuthAddOnlyGrayIP) & "';")
                WebConf.AppendLine("  $HotSpotWebAuth = '" & MyPar.WhenLogonGotoHotspot & "';")
                WebConf.AppendLine("  $UseNewWEB = '" & MyPar.UseNewWEB & "';")
                ' The archive settings are written as quoted texts in their plain string form.
                WebConf.AppendLine("  $ToArchiveAfter = '" & MyPar.ToArchiveAfter & "';")
                WebConf.AppendLine("  $ArchiveWEBLogin = '" & MyPar.ArchiveWEBLogin & "';")
                WebConf.AppendLine("  $UseCardEnter = '" & MyPar.UseCardEnter & "';")
                ' Filled from UseCardEnter, the same setting as $UseCardEnter above, so the two
                ' PHP variables always hold the same value.
                WebConf.AppendLine("  $UseCardForCreateClient = '#AG#';".Replace("#AG#", MyPar.UseCardEnter))
                ' Each registration channel (card, SMS and e-mail) adds the same trio of quoted
                ' numbers: direct link only, full data required, and show the offer. SMS and
                ' e-mail also carry their own quoted enable text.
                WebConf.AppendLine("  $Card_RegistrOnlyDirectLink = '" & Int(MyPar.Card_RegistrOnlyDirectLink) & "';")
                WebConf.AppendLine("  $Card_RegistrFullData = '" & Int(MyPar.Card_RegistrFullData) & "';")
                WebConf.AppendLine("  $Card_RegistrShowOferta = '" & Int(MyPar.Card_RegistrShowOferta) & "';")
                WebConf.AppendLine("  $SMS_Registr = '" & MyPar.SMS_Registr & "';")
                WebConf.AppendLine("  $SMS_RegistrOnlyDirectLink = '" & Int(MyPar.SMS_RegistrOnlyDirectLink) & "';")
                WebConf.AppendLine("  $SMS_RegistrFullData = '" & Int(MyPar.SMS_RegistrFullData) & "';")
                WebConf.AppendLine("  $SMS_RegistrShowOferta = '" & Int(MyPar.SMS_RegistrShowOferta) & "';")
                WebConf.AppendLine("  $Email_Registr = '" & MyPar.Email_Registr & "';")
                WebConf.AppendLine("  $Email_RegistrOnlyDirectLink = '" & Int(MyPar.Email_RegistrOnlyDirectLink) & "';")
                WebConf.AppendLine("  $Email_RegistrFullData = '" & Int(MyPar.Email_RegistrFullData) & "';")
                WebConf.AppendLine("  $Email_RegistrShowOferta = '" & Int(MyPar.Email_RegistrShowOferta) & "';")
                ' CashFromUsersToMoneyAcc and the mask switches are unquoted numbers from Int.
                WebConf.AppendLine("  $CashFromUsersToMoneyAcc = " & Int(MyPar.CashFromUsersToMoneyAcc) & ";")
                WebConf.AppendLine("  $UseMaskedLogin = " & Int(MyPar.UseMaskedLogin) & ";")
                ' The login and telephone input masks come as pattern, placeholder and slot text,
                ' each escaped into a single-quoted string. Their Use flags are unquoted numbers.
                WebConf.AppendLine("  $LoginPattern = '" & Core_Base.EscapeString(MyPar.LoginPattern) & "';")
                WebConf.AppendLine("  $LoginPlaceholder = '" & Core_Base.EscapeString(MyPar.LoginPlaceholder) & "';")
                WebConf.AppendLine("  $LoginInputSlot = '" & Core_Base.EscapeString(MyPar.LoginInputSlot) & "';")
                WebConf.AppendLine("  $UseMaskedTel = " & Int(MyPar.UseMaskedTel) & ";")
                WebConf.AppendLine("  $TelPattern = '" & Core_Base.EscapeString(MyPar.TelPattern) & "';")
                WebConf.AppendLine("  $TelPlaceholder = '" & Core_Base.EscapeString(MyPar.TelPlaceholder) & "';")
                WebConf.AppendLine("  $TelInputSlot = '" & Core_Base.EscapeString(MyPar.TelInputSlot) & "';")
                WebConf.AppendLine("  $AutoGetOutFromArchive = " & Int(MyPar.AutoGetOutFromArchive) & ";")
                ' $AllLanguagesOneText is taken from the SMS informer settings rather than from
                ' the web settings.
                WebConf.AppendLine("  $AllLanguagesOneText = " & Int(MyPar.SMSInformer.AllLanguagesOneText) & ";")
                WebConf.AppendLine("  $ShowNews = '" & MyPar.ShowNews & "';")
                ' Turns the chosen default page into a relative URL for $CustomDefWEBpage. News
                ' falls back to index.php when ShowNews is off, so the portal never opens on a
                ' hidden page. Custom takes the admin's text as is. An enum value not listed
                ' leaves the string empty, giving $CustomDefWEBpage = ''.
                Dim DefWEBPage As String = ""
                Select Case MyPar.DefWEBPageID
                    Case DefWEBpageInfo.DefaultPage : DefWEBPage = "index.php"
                    Case DefWEBpageInfo.TariffsAndServices : DefWEBPage = "index.php?page=two"
                    Case DefWEBpageInfo.Payments : DefWEBPage = "index.php?page=four"
                    Case DefWEBpageInfo.Settings : DefWEBPage = "index.php?page=three"
                    Case DefWEBpageInfo.Help : DefWEBPage = "index.php?page=six"
                    Case DefWEBpageInfo.News
                        If MyPar.ShowNews Then
                            DefWEBPage = "news.php"
                        Else
                            DefWEBPage = "index.php"
                        End If
                    Case DefWEBpageInfo.Custom : DefWEBPage = CStr(MyPar.CustomDefWEBpage)
                End Select
                WebConf.AppendLine("  $CustomDefWEBpage = '" & Core_Base.EscapeString(DefWEBPage) & "';")
                ' $UsePHPeval is an unquoted number. $MikroBILL_Secret is escaped text like the
                ' other free-form values.
                WebConf.AppendLine("  $UsePHPeval = " & Int(MyPar.UsePHPeval) & ";")
                WebConf.AppendLine("  $MikroBILL_Secret = '" & Core_Base.EscapeString(MyPar.MikroBILL_Secret) & "';")
                WebConf.AppendLine("  $KashiersCanSeeMoneyStat = '" & MyPar.KashiersCanSeeMoneyStat & "';")
                WebConf.AppendLine("  $ClientContractLen = '" & MyPar.ClientContractLen & "';")
                ' Written as the text of a comparison: 'True' when GenLoginType is
                ' LoginEqContract, otherwise 'False'.
                WebConf.AppendLine("  $LoginEqContract = '" & CStr(MyPar.GenLoginType = Settings.LoginTypeInfo.LoginEqContract) & "';")
                ' Inserted with neither Int nor quotes, so a Boolean value appears as the bare
                ' word True or False, which PHP reads as its case-insensitive constants.
                WebConf.AppendLine("  $NoAccessWithoutPassport = " & MyPar.NoAccessWithoutPassport & ";")
                WebConf.AppendLine("  $SMS_Tel_Prefix = '" & Core_Base.EscapeString(MyPar.SMS_Tel_AddPrefix) & "';")
                WebConf.AppendLine("  $ShowTrafChart = " & Int(MyPar.ShowTrafChart) & ";")

                ' MapCenterCoords is kept only when it splits on ';' into exactly two parts that
                ' are both numeric after BadDecimalSeparator is replaced by GoodDecimalSeparator.
                ' The replacement serves only the test; the original text is what gets written.
                ' Example: '1;2;3' has three parts and '1;x' fails the numeric test, so both fall
                ' back to the built-in default pair.
                Dim MapCenterCoords_Arr2 = MyPar.MapCenterCoords.Split(";")
                Dim MapCenterCoords = MyPar.MapCenterCoords
                If MapCenterCoords_Arr2.Length = 2 Then
                    ' The valid case is the empty Then branch, which keeps the value. Only a
                    ' failed test reaches the Else and replaces it.
                    If IsNumeric(MapCenterCoords_Arr2(0).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)) And IsNumeric(MapCenterCoords_Arr2(1).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)) Then
                    Else
                        MapCenterCoords = "55.75492624024045;37.62019557141111"
                    End If
                Else
                    MapCenterCoords = "55.75492624024045;37.62019557141111"
                End If


                WebConf.AppendLine("")
                WebConf.AppendLine("  $UserCanChangeTarif = '" & MyPar.UserCanChangeTarif & "';")
                ' The login and password lengths are inserted unquoted as numbers. The tariff and
                ' first-start switches around them are quoted Boolean texts.
                WebConf.AppendLine("  $ClientLoginLen = " & MyPar.LoginLenght & ";")
                WebConf.AppendLine("  $ClientPassLen = " & MyPar.PassLenght & ";")
                WebConf.AppendLine("  $ClientCanStartAt1st = '" & MyPar.UserCanStartAt1st & "';")
                ' The footer text, the map key and the map center chosen above are escaped into
                ' single-quoted strings.
                WebConf.AppendLine("  $WEB_Basement = '" & Core_Base.EscapeString(MyPar.WEB_Basement) & "';")
                WebConf.AppendLine("  $YandexMapKey = '" & Core_Base.EscapeString(MyPar.YandexMapKey) & "';")
                WebConf.AppendLine("  $MapCenterCoords = '" & Core_Base.EscapeString(MapCenterCoords) & "';")

                '===========================================================
                WebConf.AppendLine("")
                ' Each TV service block writes the same three quoted Boolean texts: service
                ' enabled, client may activate it, and full name required. PHP receives 'True' or
                ' 'False' for each.
                WebConf.AppendLine("  // TV - Smotreshka")
                WebConf.AppendLine("  $UseTV = '#VAR#';".Replace("#VAR#", MyPar.UseSmotreshka))
                WebConf.AppendLine("  $ClientCanActivateTV = '#VAR#';".Replace("#VAR#", MyPar.Smotreshka_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName = '#VAR#';".Replace("#VAR#", MyPar.SmotreshkaNeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - Omega")
                WebConf.AppendLine("  $UseOmegaTV = '#VAR#';".Replace("#VAR#", MyPar.UseOmegaTV))
                WebConf.AppendLine("  $ClientCanActivateTV_Omega = '#VAR#';".Replace("#VAR#", MyPar.OmegaTV_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_Omega = '#VAR#';".Replace("#VAR#", MyPar.OmegaTVNeedFIO))
                ' Only this TV block also carries a private and a public key, each escaped into a
                ' single-quoted string.
                WebConf.AppendLine("  $OmegaTV_PrivateKey = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.OmegaTV_PrivateKey)))
                WebConf.AppendLine("  $OmegaTV_PublicKey = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.OmegaTV_PublicKey)))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - 24h")
                WebConf.AppendLine("  $Use24hTV = '#VAR#';".Replace("#VAR#", MyPar.Use24hTV))
                WebConf.AppendLine("  $ClientCanActivateTV_24h = '#VAR#';".Replace("#VAR#", MyPar.TV24h_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_24h = '#VAR#';".Replace("#VAR#", MyPar.TV24hNeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - TrinitY")
                WebConf.AppendLine("  $UseTrinitY = '#VAR#';".Replace("#VAR#", MyPar.UseTrinityTV))
                WebConf.AppendLine("  $ClientCanActivateTV_TrinitY = '#VAR#';".Replace("#VAR#", MyPar.TrinitY_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_TrinitY = '#VAR#';".Replace("#VAR#", MyPar.TrinityTVNeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - Sweet.TV")
                WebConf.AppendLine("  $UseSweetTV = '#VAR#';".Replace("#VAR#", MyPar.UseSweetTV))
                WebConf.AppendLine("  $ClientCanActivateTV_Sweet = '#VAR#';".Replace("#VAR#", MyPar.Sweet_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_Sweet = '#VAR#';".Replace("#VAR#", MyPar.SweetTVNeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - Wink")
                WebConf.AppendLine("  $UseWinkTV = '#VAR#';".Replace("#VAR#", MyPar.UseWink))
                WebConf.AppendLine("  $ClientCanActivateTV_Wink = '#VAR#';".Replace("#VAR#", MyPar.Wink_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_Wink = '#VAR#';".Replace("#VAR#", MyPar.Wink_NeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - Prosto")
                WebConf.AppendLine("  $UseProstoTV = '#VAR#';".Replace("#VAR#", MyPar.UseProstoTV))
                WebConf.AppendLine("  $ClientCanActivateTV_Prosto = '#VAR#';".Replace("#VAR#", MyPar.ProstoTV_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_Prosto = '#VAR#';".Replace("#VAR#", MyPar.ProstoTVNeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - Megogo")
                WebConf.AppendLine("  $UseMegogoTV = '#VAR#';".Replace("#VAR#", MyPar.UseMegogoTV))
                WebConf.AppendLine("  $ClientCanActivateTV_Megogo = '#VAR#';".Replace("#VAR#", MyPar.MegogoTV_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_Megogo = '#VAR#';".Replace("#VAR#", MyPar.MegogoTVNeedFIO))
                '===========================================================
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TV - IPTVPORTAL")
                WebConf.AppendLine("  $UseIPTVPORTAL = '#VAR#';".Replace("#VAR#", MyPar.UseIPTVPORTAL))
                WebConf.AppendLine("  $ClientCanActivateTV_IPTVPORTAL = '#VAR#';".Replace("#VAR#", MyPar.IPTVPORTAL_By_Client))
                WebConf.AppendLine("  $NoTVWithoutFullName_IPTVPORTAL = '#VAR#';".Replace("#VAR#", MyPar.IPTVPORTAL_NeedFIO))
                ' wl gathers whitelist lines for the web IP filter, since every provider's allowed
                ' addresses below are passed to Add_IP together with wl. It is written out only at
                ' the end and only when Use_WEB_IP_Filter is on; otherwise the collected lines are
                ' dropped.
                Dim wl As New List(Of String)

                WebConf.AppendLine("")
                ' The payment provider blocks share one shape: an enable flag, a title with a
                ' use-standard-title switch, credentials, a minimum payment and one or two
                ' commissions. Each also has an IP filter switch with its allowed-address array
                ' and, in many blocks, an array of linked object GUIDs. The fields differ per
                ' provider, so keep each PHP variable name unchanged when editing a block.
                WebConf.AppendLine("  // LiqPay")
                WebConf.AppendLine("  $EnablePayCreditCards = '#VAR#';".Replace("#VAR#", MyPar.EnablePayCreditCards))
                WebConf.AppendLine("  $LiqpayTitle = '" & Core_Base.EscapeString(MyPar.LiqpayTitle) & "';")
                WebConf.AppendLine("  $UseLiqPayStdTitle = " & Int(MyPar.UseLiqPayStdTitle) & ";")

                ' Rates and commissions are formatted in the current culture, and then a comma is
                ' swapped for a dot so PHP parses them as numbers: 27,5 becomes 27.5.
                WebConf.AppendLine("  $Money_RUB = " & MyPar.Money_RUR.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Money_USD = " & MyPar.Money_USD.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Money_EUR = " & MyPar.Money_EUR.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Money_UAH = " & MyPar.Money_UAH.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $LiqpayMinPlat = '" & MyPar.LiqpayMinPlat & "';")
                ' The iframe option is a double-quoted PHP string holding either the attribute
                ' text target='myiframe' or nothing. The single quotes inside need no escaping
                ' because the outer quotes are double.
                WebConf.AppendLine("  $LiqPay_PayInIframe = """ & If(MyPar.LiqPay_PayInIframe, "target='myiframe'", "") & """;")
                ' $LiqPay_NoCommision receives the quoted text of LiqPay_ProviderComission. The
                ' two commissions after it use the comma-to-dot conversion.
                WebConf.AppendLine("  $LiqPay_NoCommision = '#VAR#';".Replace("#VAR#", MyPar.LiqPay_ProviderComission))
                WebConf.AppendLine("  $LiqPay_Commission = " & MyPar.OnlinePayComm_LiqPay.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $LiqPay_Commission2 = " & MyPar.OnlinePayComm_LiqPay2.ToString.Replace(",", ".") & ";")

                Dim tmpStrBuild2 As New Text.StringBuilder
                WebConf.AppendLine("  $UseLiqPay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseLiqPayIPFilter))
                tmpStrBuild2.Append("  $LiqPay_allowed_ips = array(")
                ' Addresses of six characters or fewer are skipped. Seven is the length of the
                ' shortest dotted address: four single digits and three dots. Each kept address
                ' goes, escaped, into this provider's array and, through Add_IP, towards wl.
                For Each IP_Addr In MyPar.LiqPayAllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild2.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                ' TrimEnd removes the comma after the last element, so "array('A','B'," becomes
                ' "array('A','B'" and then gets ");". With no usable address the line is the valid
                ' empty array().
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                tmpStrBuild2.Clear()
                tmpStrBuild2.Append("  $LiqPay_allowed_objects = array(")
                ' Linked GUIDs are written bare, without quotes or escaping, so each must already
                ' be a valid PHP literal such as a number. The trailing comma is trimmed as for
                ' the addresses, and an empty list gives array().
                For Each GUID In MyPar.LiqPay_LinkedGUIDs
                    tmpStrBuild2.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")
                '=========================================Payeer
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Payeer")
                ' This block's enable flag is published under the name $EnablePayECash. The shop
                ' ID and key are escaped text.
                WebConf.AppendLine("  $EnablePayECash = '#VAR#';".Replace("#VAR#", MyPar.EnablePayWithPayeer))
                WebConf.AppendLine("  $PayeerTitle = '" & Core_Base.EscapeString(MyPar.PayeerTitle) & "';")
                WebConf.AppendLine("  $UsePayeerStdTitle = " & Int(MyPar.UsePayeerStdTitle) & ";")
                WebConf.AppendLine("  $Payeer_ShopID = '" & Core_Base.EscapeString(MyPar.PayeerShopID) & "';")
                WebConf.AppendLine("  $Payeer_ShopKey = '" & Core_Base.EscapeString(MyPar.PayeerShopKey) & "';")
                ' This block's iframe option is published under the generic name $UseIframe, taken
                ' from PayInIframe, unlike the prefixed iframe variables of other blocks.
                WebConf.AppendLine("  $UseIframe = """ & If(MyPar.PayInIframe, "target='myiframe'", "") & """;")
                WebConf.AppendLine("  $PayeerMinPlat = '" & MyPar.PayeerMinPlat & "';")
                WebConf.AppendLine("  $Payeer_Commission = " & MyPar.OnlinePayComm_Payeer.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Payeer_Commission2 = " & MyPar.OnlinePayComm_Payeer2.ToString.Replace(",", ".") & ";")

                ' A new builder replaces the old one here, where other blocks call Clear; either
                ' way the next array starts from an empty buffer.
                tmpStrBuild2 = New Text.StringBuilder
                WebConf.AppendLine("  $UsePayeer_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayeerIPFilter))
                tmpStrBuild2.Append("  $Payeer_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayeerAllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild2.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                tmpStrBuild2.Clear()
                tmpStrBuild2.Append("  $Payeer_allowed_objects = array(")
                For Each GUID In MyPar.Payeer_LinkedGUIDs
                    tmpStrBuild2.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")
                '=========================================Modulbank
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Modulbank")
                ' Besides the common fields, this block adds a receipts switch as an unquoted
                ' number, and its minimum payment is unquoted too.
                WebConf.AppendLine("  $EnableModulbank = '#VAR#';".Replace("#VAR#", MyPar.UseModulbank))
                WebConf.AppendLine("  $ModulbankTitle = '" & Core_Base.EscapeString(MyPar.ModulbankTitle) & "';")
                WebConf.AppendLine("  $UseModulbankStdTitle = " & Int(MyPar.UseModulbankStdTitle) & ";")
                WebConf.AppendLine("  $ModulbankUseReceipts = " & Int(MyPar.ModulbankUseReceipts) & ";")
                WebConf.AppendLine("  $ModulbankMinPlat = " & MyPar.Modulbank_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Modulbank_Commission = " & MyPar.OnlinePayComm_Modulbank.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Modulbank_Commission2 = " & MyPar.OnlinePayComm_Modulbank2.ToString.Replace(",", ".") & ";")

                tmpStrBuild2 = New Text.StringBuilder
                WebConf.AppendLine("  $UseModulbank_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseModulbankIPFilter))
                tmpStrBuild2.Append("  $Modulbank_allowed_ips = array(")
                For Each IP_Addr In MyPar.Modulbank_AllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild2.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                tmpStrBuild2.Clear()
                tmpStrBuild2.Append("  $Modulbank_allowed_objects = array(")
                For Each GUID In MyPar.Modulbank_LinkedGUIDs
                    tmpStrBuild2.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                '=========================================Compay
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Comepay")
                ' This block has one commission, no title or minimum and no linked-object array.
                ' Its addresses go through a builder of their own.
                WebConf.AppendLine("  $EnableComepay = '#VAR#';".Replace("#VAR#", MyPar.UseComepay))
                WebConf.AppendLine("  $ComepaySecrertWord = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.ComepaySecretWord)))

                WebConf.AppendLine("  $Compay_Commission = " & MyPar.OnlinePayComm_Compay.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $UseComepay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseComepayIPFilter))
                Dim ComepayAllowedIP = New Text.StringBuilder
                ComepayAllowedIP.Append("  $Comepay_allowed_ips = array(")
                For Each IP_Addr In MyPar.ComepayAllowedIP
                    If IP_Addr.Length > 6 Then
                        ComepayAllowedIP.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(ComepayAllowedIP.ToString.TrimEnd(",") & ");")
                '=========================================OnPay
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Onpay")
                ' The login, secret and e-mail are escaped text. The minimum payment further down
                ' is an unquoted number.
                WebConf.AppendLine("  $EnableOnpay = '#VAR#';".Replace("#VAR#", MyPar.UseOnpay))
                WebConf.AppendLine("  $OnpayTitle = '" & Core_Base.EscapeString(MyPar.OnpayTitle) & "';")
                WebConf.AppendLine("  $UseOnpayStdTitle = " & Int(MyPar.UseOnpayStdTitle) & ";")
                WebConf.AppendLine("  $OnpayLogin = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Onpay_Login)))
                WebConf.AppendLine("  $OnpaySecrertWord = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Onpay_SecretCode)))
                WebConf.AppendLine("  $OnpayEmail = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Onpay_Email)))
                ' ToString followed by ToLower writes this value in lower case, which for a
                ' Boolean gives 'true' or 'false', unlike the 'True'/'False' text of most quoted
                ' flags.
                WebConf.AppendLine("  $Onpay_ProviderComission = '#VAR#';".Replace("#VAR#", MyPar.Onpay_ProviderComission.ToString.ToLower))
                WebConf.AppendLine("  $Onpay_Commission = " & MyPar.OnlinePayComm_Onpay.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Onpay_Commission2 = " & MyPar.OnlinePayComm_Onpay2.ToString.Replace(",", ".") & ";")

                WebConf.AppendLine("  $Onpay_MinPlat = " & MyPar.Onpay_MinPlat.ToString.Replace(",", ".") & ";")
                tmpStrBuild2 = New Text.StringBuilder
                WebConf.AppendLine("  $UseOnpay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseOnpayIPFilter))
                tmpStrBuild2.Append("  $Onpay_allowed_ips = array(")
                For Each IP_Addr In MyPar.OnpayAllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild2.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                tmpStrBuild2.Clear()
                tmpStrBuild2.Append("  $OnPay_allowed_objects = array(")
                For Each GUID In MyPar.Onpay_LinkedGUIDs
                    tmpStrBuild2.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Payplug")
                ' Here the minimum payment is a quoted string rather than a number, and the iframe
                ' option again uses the double-quoted target attribute.
                WebConf.AppendLine("  $EnablePayplug = '#VAR#';".Replace("#VAR#", MyPar.UsePayplug))
                WebConf.AppendLine("  $PayPlugTitle = '" & Core_Base.EscapeString(MyPar.PayPlugTitle) & "';")
                WebConf.AppendLine("  $UsePayPlugStdTitle = " & Int(MyPar.UsePayPlugStdTitle) & ";")
                WebConf.AppendLine("  $PayPlug_Shop = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.PayPlug_Shop)))
                WebConf.AppendLine("  $PayPlug_KEY = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.PayPlug_KEY)))
                WebConf.AppendLine("  $PayplugMinPlat = '#VAR#';".Replace("#VAR#", MyPar.PayplugMinPlat))
                WebConf.AppendLine("  $PayPlug_PayInIframe = """ & If(MyPar.PayPlug_PayInIframe, "target='myiframe'", "") & """;")

                WebConf.AppendLine("  $PayPlug_Commission = " & MyPar.OnlinePayComm_PayPlug.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayPlug_Commission2 = " & MyPar.OnlinePayComm_PayPlug2.ToString.Replace(",", ".") & ";")
                tmpStrBuild2 = New Text.StringBuilder
                WebConf.AppendLine("  $UsePayPlug_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayPlugIPFilter))
                tmpStrBuild2.Append("  $PayPlug_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayPlugAllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild2.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                tmpStrBuild2.Clear()
                tmpStrBuild2.Append("  $PayPlug_allowed_objects = array(")
                For Each GUID In MyPar.PayPlug_LinkedGUIDs
                    tmpStrBuild2.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")
                '=========================================Яндекс деньги
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Yandex.Money")
                ' Besides the common fields, this block writes a quoted phone-payment switch and
                ' its own provider-commission text.
                WebConf.AppendLine("  $EnableYandexPay = '#VAR#';".Replace("#VAR#", MyPar.UseYa))
                WebConf.AppendLine("  $YandexTitle = '" & Core_Base.EscapeString(MyPar.YandexTitle) & "';")
                WebConf.AppendLine("  $UseYandexStdTitle = " & Int(MyPar.UseYandexStdTitle) & ";")
                WebConf.AppendLine("  $Yandex_NoCommision = '#VAR#';".Replace("#VAR#", MyPar.Ya_ProviderComission))
                WebConf.AppendLine("  $Yandex_Commission = " & MyPar.OnlinePayComm_Ya.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Yandex_Commission2 = " & MyPar.OnlinePayComm_Ya2.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Yandex_MinPlat = " & MyPar.Ya_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Yandex_PhonePay = '" & MyPar.Ya_PhonePay & "';")

                tmpStrBuild2 = New Text.StringBuilder
                WebConf.AppendLine("  $UseYandex_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseYandexIPFilter))
                tmpStrBuild2.Append("  $Yandex_allowed_ips = array(")
                For Each IP_Addr In MyPar.YandexAllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild2.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")

                tmpStrBuild2.Clear()
                tmpStrBuild2.Append("  $Yandex_allowed_objects = array(")
                For Each GUID In MyPar.YaMoney_LinkedGUIDs
                    tmpStrBuild2.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild2.ToString.TrimEnd(",") & ");")
                '=========================================Яндекс.Касса
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Yandex.Kassa")
                ' This block carries three commission values and a shop ID and key. Its arrays use
                ' a third builder, tmpStrBuild3.
                WebConf.AppendLine("  $EnableYandexKassaPay = '#VAR#';".Replace("#VAR#", MyPar.UseYaKassa))
                WebConf.AppendLine("  $YandexKassaTitle = '" & Core_Base.EscapeString(MyPar.YandexKassaTitle) & "';")
                WebConf.AppendLine("  $UseYandexKassaStdTitle = " & Int(MyPar.UseYandexKassaStdTitle) & ";")
                WebConf.AppendLine("  $YandexKassa_Commission = " & MyPar.OnlinePayComm_YaKassa.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $YandexKassa_Commission2 = " & MyPar.OnlinePayComm_YaKassa2.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $YandexKassa_Commission3 = " & MyPar.OnlinePayComm_YaKassa3.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $YaKassaShopID = '" & Core_Base.EscapeString(MyPar.YaKassaShopID) & "';")
                WebConf.AppendLine("  $YaKassaShopKey = '" & Core_Base.EscapeString(MyPar.YaKassaShopKey) & "';")

                Dim tmpStrBuild3 As New Text.StringBuilder
                WebConf.AppendLine("  $UseYandexKassa_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseYaKassaIPFilter))
                tmpStrBuild3.Append("  $YandexKassa_allowed_ips = array(")
                For Each IP_Addr In MyPar.YaKassaAllowedIP
                    If IP_Addr.Length > 6 Then
                        tmpStrBuild3.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(tmpStrBuild3.ToString.TrimEnd(",") & ");")

                tmpStrBuild3.Clear()
                tmpStrBuild3.Append("  $YandexKassa_allowed_objects = array(")
                For Each GUID In MyPar.YaKassa_LinkedGUIDs
                    tmpStrBuild3.Append(GUID & ",")
                Next
                WebConf.AppendLine(tmpStrBuild3.ToString.TrimEnd(",") & ");")


                '=========================================PayHUB
                WebConf.AppendLine("")
                WebConf.AppendLine("  // PayHUB")
                ' Here the enable flag is an unquoted number from Int rather than quoted Boolean
                ' text, so PHP sees an integer.
                WebConf.AppendLine("  $EnablePayHUB = " & Int(MyPar.UsePayHUB) & ";")
                WebConf.AppendLine("  $PayHUBTitle = '" & Core_Base.EscapeString(MyPar.PayHUBTitle) & "';")
                WebConf.AppendLine("  $UsePayHUBStdTitle = " & Int(MyPar.UsePayHUBStdTitle) & ";")
                WebConf.AppendLine("  $PayHUB_Commission = " & MyPar.OnlinePayComm_PayHUB.ToString.Replace(",", ".") & ";")

                WebConf.AppendLine("  $PayHUB_Commission2 = " & MyPar.OnlinePayComm_PayHUB2.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayHUBMinPlat = " & MyPar.PayHUBMinPlat.ToString.Replace(",", ".") & ";")

                Dim PayHUBIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePayHUB_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayHUBIPFilter))
                PayHUBIPFilter.Append("  $PayHUB_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayHUBAllowedIP
                    If IP_Addr.Length > 6 Then
                        PayHUBIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(PayHUBIPFilter.ToString.TrimEnd(",") & ");")

                PayHUBIPFilter.Clear()
                PayHUBIPFilter.Append("  $PayHUB_allowed_objects = array(")
                For Each GUID In MyPar.PayHUB_LinkedGUIDs
                    PayHUBIPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(PayHUBIPFilter.ToString.TrimEnd(",") & ");")

                '=========================================Краеплат
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Krasplat")
                ' Two secret words are written, both escaped. This block has no title, minimum or
                ' linked-object array.
                WebConf.AppendLine("  $EnableKrasplat = '#VAR#';".Replace("#VAR#", MyPar.UseKrasplat))
                WebConf.AppendLine("  $KrasplatSecretWord = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.KrasplatSecretWord)))
                WebConf.AppendLine("  $KrasplatSecretWord2 = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.KrasplatSecretWord2)))
                WebConf.AppendLine("  $Krasplat_Commission = " & MyPar.OnlinePayComm_Krasplat.ToString.Replace(",", ".") & ";")
                Dim KrasplatIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseKrasplat_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseKrasplatIPFilter))
                KrasplatIPFilter.Append("  $Krasplat_allowed_ips = array(")
                For Each IP_Addr In MyPar.KrasplatAllowedIP
                    If IP_Addr.Length > 6 Then
                        KrasplatIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(KrasplatIPFilter.ToString.TrimEnd(",") & ");")
                'krasplat.ru
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Gorod74")
                ' The login, password and service ID are escaped text. The block also writes a
                ' minimum payment, a title with its standard-title switch, an address filter and
                ' linked objects.
                WebConf.AppendLine("  $EnableGorod74 = '#VAR#';".Replace("#VAR#", MyPar.UseGorod74))
                WebConf.AppendLine("  $Gorod74Login = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Gorod74Login)))
                WebConf.AppendLine("  $Gorod74Password = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Gorod74Password)))
                WebConf.AppendLine("  $Gorod74ServiceID = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Gorod74ServiceID)))
                WebConf.AppendLine("  $Gorod74_Commission = " & MyPar.OnlinePayComm_Krasplat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Gorod74MinPlat = " & MyPar.Gorod74MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Gorod74Title = '" & Core_Base.EscapeString(Core_Base.EscapeString(MyPar.Gorod74Title)) & "';")
                WebConf.AppendLine("  $UseGorod74StdTitle = " & Int(MyPar.UseGorod74StdTitle) & ";")

                Dim Gorod74IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseGorod74_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseGorod74IPFilter))
                Gorod74IPFilter.Append("  $Gorod74_allowed_ips = array(")
                For Each IP_Addr In MyPar.Gorod74_AllowedIP
                    If IP_Addr.Length > 6 Then
                        Gorod74IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Gorod74IPFilter.ToString.TrimEnd(",") & ");")


                Gorod74IPFilter.Clear()
                Gorod74IPFilter.Append("  $Gorod74_allowed_objects = array(")
                For Each GUID In MyPar.Gorod74_LinkedGUIDs
                    Gorod74IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(Gorod74IPFilter.ToString.TrimEnd(",") & ");")

                '=========================================NonStop
                WebConf.AppendLine("")
                WebConf.AppendLine("  // NonStop")
                ' The secret word and service name are escaped. The commission is inserted
                ' unquoted through the template after the comma-to-dot swap.
                WebConf.AppendLine("  $Enable24NonStop = '#VAR#';".Replace("#VAR#", MyPar.UseNonStop))
                WebConf.AppendLine("  $NonStop24SecrertWord = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.NonStop_SecretCode)))
                WebConf.AppendLine("  $NonStop24Service = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.NonStop_Service)))
                WebConf.AppendLine("  $NonStop24_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_NonStop.ToString.Replace(",", ".")))
                Dim NonStopIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseNonStop_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseNonStopIPFilter))
                NonStopIPFilter.Append("  $NonStop_allowed_ips = array(")
                For Each IP_Addr In MyPar.NonStopAllowedIP
                    If IP_Addr.Length > 6 Then
                        NonStopIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(NonStopIPFilter.ToString.TrimEnd(",") & ");")

                '=========================================Citypay
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Citypay (payberry.ru, pbkiosk.ru)")
                ' Same layout as the previous block: enable text, escaped secret and service, an
                ' unquoted commission and an address filter.
                WebConf.AppendLine("  $EnableCitypay = '#VAR#';".Replace("#VAR#", MyPar.UseCitypay))
                WebConf.AppendLine("  $CitypaySecrertWord = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Citypay_SecretCode)))
                WebConf.AppendLine("  $CitypayService = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Citypay_Service)))

                WebConf.AppendLine("  $Citypay_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_Citypay.ToString.Replace(",", ".")))
                Dim CitypayIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseCitypay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseCityPayIPFilter))
                CitypayIPFilter.Append("  $Citypay_allowed_ips = array(")
                For Each IP_Addr In MyPar.CitypayAllowedIP
                    If IP_Addr.Length > 6 Then
                        CitypayIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(CitypayIPFilter.ToString.TrimEnd(",") & ");")

                '=========================================Сбербанк
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Sberbank")
                ' The test-mode switch is quoted text, and the username and password are escaped.
                ' The minimum and the two commissions are unquoted numbers.
                WebConf.AppendLine("  $EnableSberbank = '" & MyPar.UseSberbank & "';")
                WebConf.AppendLine("  $SberbankTitle = '" & Core_Base.EscapeString(MyPar.SberbankTitle) & "';")
                WebConf.AppendLine("  $UseSberbankStdTitle = " & Int(MyPar.UseSberbankStdTitle) & ";")
                WebConf.AppendLine("  $Sberbank_IsTest = '" & MyPar.Sberbank_IsTest & "';")
                WebConf.AppendLine("  $Sberbank_MinPlat = " & MyPar.Sberbank_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $SberbankUsername = '" & Core_Base.EscapeString(MyPar.SberbankUsername) & "';")
                WebConf.AppendLine("  $SberbankPassword = '" & Core_Base.EscapeString(MyPar.SberbankPassword) & "';")

                WebConf.AppendLine("  $Sberbank_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_Sberbank.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $Sberbank_Commission2 = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_Sberbank2.ToString.Replace(",", ".")))

                Dim SberbankIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseSberbank_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseSberbankIPFilter))
                SberbankIPFilter.Append("  $Sberbank_allowed_ips = array(")
                For Each IP_Addr In MyPar.SberbankAllowedIP
                    If IP_Addr.Length > 6 Then
                        SberbankIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(SberbankIPFilter.ToString.TrimEnd(",") & ");")

                SberbankIPFilter.Clear()
                SberbankIPFilter.Append("  $Sberbank_allowed_objects = array(")
                For Each GUID In MyPar.Sberbank_LinkedGUIDs
                    SberbankIPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(SberbankIPFilter.ToString.TrimEnd(",") & ");")

                'click.uz
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Click.uz")
                ' This block and the next two write their enable flag as an unquoted number. A
                ' title, a minimum and two commission lines follow the common shape.
                WebConf.AppendLine("  $EnableClick = " & Int(MyPar.UseClick) & ";")
                WebConf.AppendLine("  $ClickTitle = '" & Core_Base.EscapeString(MyPar.ClickTitle) & "';")
                WebConf.AppendLine("  $UseClickStdTitle = " & Int(MyPar.UseClickStdTitle) & ";")
                WebConf.AppendLine("  $Click_MinPlat = " & MyPar.Click_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Click_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_Click.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $Click_Commission2 = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_Click.ToString.Replace(",", ".")))

                Dim ClickIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseClick_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseClickIPFilter))
                ClickIPFilter.Append("  $Click_allowed_ips = array(")
                For Each IP_Addr In MyPar.ClickAllowedIP
                    If IP_Addr.Length > 6 Then
                        ClickIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(ClickIPFilter.ToString.TrimEnd(",") & ");")

                ClickIPFilter.Clear()
                ClickIPFilter.Append("  $Click_allowed_objects = array(")
                For Each GUID In MyPar.Click_LinkedGUIDs
                    ClickIPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(ClickIPFilter.ToString.TrimEnd(",") & ");")
                '----------------------------------------------------------------------------
                'Paycom.uz
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Paycom.uz")
                WebConf.AppendLine("  $EnablePayMe = " & Int(MyPar.UsePayMe) & ";")
                WebConf.AppendLine("  $PayMeTitle = '" & Core_Base.EscapeString(MyPar.PayMeTitle) & "';")
                WebConf.AppendLine("  $UsePayMeStdTitle = " & Int(MyPar.UsePayMeStdTitle) & ";")
                WebConf.AppendLine("  $PayMe_MinPlat = " & MyPar.PayMe_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayMe_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_PayMe.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $PayMe_Commission2 = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_PayMe.ToString.Replace(",", ".")))

                Dim PayMeIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePayMe_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayMeIPFilter))
                PayMeIPFilter.Append("  $PayMe_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayMeAllowedIP
                    If IP_Addr.Length > 6 Then
                        PayMeIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(PayMeIPFilter.ToString.TrimEnd(",") & ");")

                PayMeIPFilter.Clear()
                PayMeIPFilter.Append("  $PayMe_allowed_objects = array(")
                For Each GUID In MyPar.PayMe_LinkedGUIDs
                    PayMeIPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(PayMeIPFilter.ToString.TrimEnd(",") & ");")
                'iPay.ua
                WebConf.AppendLine("")
                WebConf.AppendLine("  // iPay.ua")
                WebConf.AppendLine("  $EnableiPay = " & Int(MyPar.UseiPay) & ";")
                WebConf.AppendLine("  $iPayTitle = '" & Core_Base.EscapeString(MyPar.iPayTitle) & "';")
                WebConf.AppendLine("  $UseiPayStdTitle = " & Int(MyPar.UseiPayStdTitle) & ";")
                WebConf.AppendLine("  $iPay_MinPlat = " & MyPar.iPay_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $iPay_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_iPay.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $iPay_Commission2 = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_iPay.ToString.Replace(",", ".")))


                Dim iPayIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseiPay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseiPayIPFilter))
                iPayIPFilter.Append("  $iPay_allowed_ips = array(")
                For Each IP_Addr In MyPar.iPayAllowedIP
                    If IP_Addr.Length > 6 Then
                        iPayIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(iPayIPFilter.ToString.TrimEnd(",") & ");")

                iPayIPFilter.Clear()
                iPayIPFilter.Append("  $iPay_allowed_objects = array(")
                For Each GUID In MyPar.iPay_LinkedGUIDs
                    iPayIPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(iPayIPFilter.ToString.TrimEnd(",") & ");")
                'Citypay.su
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Citypaysu (citypay.su)")
                ' This block writes only an enable text, an unquoted minimum payment and an
                ' address filter. The extra space after = in its array line makes no difference to
                ' PHP.
                WebConf.AppendLine("  $EnableCitypaySU = '#VAR#';".Replace("#VAR#", MyPar.UseCitypaySU))
                WebConf.AppendLine("  $CitypaySU_MinPlat = " & MyPar.CitypaySU_MinPlat.ToString.Replace(",", ".") & ";")

                Dim CitypaySUIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseCitypaySU_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseCityPaySUIPFilter))
                CitypaySUIPFilter.Append("  $CitypaySU_allowed_ips =  array(")
                For Each IP_Addr In MyPar.CitypaySUAllowedIP
                    If IP_Addr.Length > 6 Then
                        CitypaySUIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(CitypaySUIPFilter.ToString.TrimEnd(",") & ");")

                'KASService
                WebConf.AppendLine("")
                ' The next three blocks carry only an enable text and an address filter.
                WebConf.AppendLine("  // KASService")
                WebConf.AppendLine("  $EnableKASService = '#VAR#';".Replace("#VAR#", MyPar.UseKASService))
                Dim KASServiceIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseKASService_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseKASServiceIPFilter))
                KASServiceIPFilter.Append("  $KASService_allowed_ips = array(")
                For Each IP_Addr In MyPar.KASServiceAllowedIP
                    If IP_Addr.Length > 6 Then
                        KASServiceIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(KASServiceIPFilter.ToString.TrimEnd(",") & ");")
                'City24 (city-pay.com.ua)
                WebConf.AppendLine("")
                WebConf.AppendLine("  // City24 (city-pay.com.ua)")
                WebConf.AppendLine("  $EnableCity24 = '#VAR#';".Replace("#VAR#", MyPar.UseCity24))

                Dim City24IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseCity24_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseCity24IPFilter))
                City24IPFilter.Append("  $City24_allowed_ips = array(")
                For Each IP_Addr In MyPar.City24AllowedIP
                    If IP_Addr.Length > 6 Then
                        City24IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(City24IPFilter.ToString.TrimEnd(",") & ");")
                'LugaPay
                WebConf.AppendLine("")
                WebConf.AppendLine("  // LugaPay")
                WebConf.AppendLine("  $EnableLugaPay = '#VAR#';".Replace("#VAR#", MyPar.UseLugaPay))

                Dim LugaPayIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseLugaPay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseLugaPayIPFilter))
                LugaPayIPFilter.Append("  $LugaPay_allowed_ips = array(")
                For Each IP_Addr In MyPar.LugaPayAllowedIP
                    If IP_Addr.Length > 6 Then
                        LugaPayIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(LugaPayIPFilter.ToString.TrimEnd(",") & ");")
                'EasyPay.(easypay.ua)
                WebConf.AppendLine("")
                WebConf.AppendLine("  // EasyPay (easypay.ua)")
                ' The service ID and shop ID are escaped. The minimum payment, maximum payment and
                ' commission are unquoted numbers, and so are $EasyPayInWEB and the standard-title
                ' switch, both from Int.
                WebConf.AppendLine("  $EnableEasyPay = '#VAR#';".Replace("#VAR#", MyPar.UseEasypaySU))
                WebConf.AppendLine("  $EasyPay_ServiceID= '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.EasyPayServiceID)))
                WebConf.AppendLine("  $EasyPay_MinPlat = " & MyPar.EasyPay_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $EasyPay_MaxPlat = " & MyPar.EasyPay_MaxPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $EasyPay_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_EasypaySU.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $EasyPayInWEB = #VAR#;".Replace("#VAR#", Int(MyPar.EasyPayInWEB)))
                WebConf.AppendLine("  $EasyPayShopID = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.EasyPayShopID)))
                WebConf.AppendLine("  $UseEasyPayStdTitle = #VAR#;".Replace("#VAR#", CStr(Int(MyPar.UseEasyPayStdTitle))))
                WebConf.AppendLine("  $EasyPayTitle = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.EasyPayTitle)))


                Dim EasypayIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseEasypay_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseEasyPayIPFilter))
                EasypayIPFilter.Append("  $Easypay_allowed_ips = array(")
                For Each IP_Addr In MyPar.EasyPayAllowedIP
                    If IP_Addr.Length > 6 Then
                        EasypayIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(EasypayIPFilter.ToString.TrimEnd(",") & ");")
                'EasyPay.(easypay.am)
                WebConf.AppendLine("")
                WebConf.AppendLine("  // EasyPay (easypay.am)")
                ' The token and language code are escaped text, written beside the enable text and
                ' the unquoted commission.
                WebConf.AppendLine("  $EnableEasyPayAM = '#VAR#';".Replace("#VAR#", MyPar.UseEasypayAM))
                WebConf.AppendLine("  $EasyPayAM_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_EasypayAM.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $EasyPayAM_Token = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.EasyPayAM_Token)))
                WebConf.AppendLine("  $EasyPayAM_Language = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.EasyPayAM_Language)))

                Dim EasypayAMIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseEasypayAM_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseEasyPayAMIPFilter))
                EasypayAMIPFilter.Append("  $EasypayAM_allowed_ips = array(")
                For Each IP_Addr In MyPar.EasyPayAMAllowedIP
                    If IP_Addr.Length > 6 Then
                        EasypayAMIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(EasypayAMIPFilter.ToString.TrimEnd(",") & ");")
                'Sistema.ru
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Sistema.ru")
                ' This block, like the next two, writes an enable text, an unquoted commission, an
                ' optional token and an address filter.
                WebConf.AppendLine("  $EnableSistema = '#VAR#';".Replace("#VAR#", MyPar.UseSistema))
                WebConf.AppendLine("  $Sistema_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_Sistema.ToString.Replace(",", ".")))
                Dim SistemaIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseSistema_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseSistemaIPFilter))
                SistemaIPFilter.Append("  $Sistema_allowed_ips = array(")
                For Each IP_Addr In MyPar.SistemaAllowedIP
                    If IP_Addr.Length > 6 Then
                        SistemaIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(SistemaIPFilter.ToString.TrimEnd(",") & ");")
                'MobiDram
                WebConf.AppendLine("")
                WebConf.AppendLine("  // MobiDram")
                WebConf.AppendLine("  $EnableMobiDRAM = '#VAR#';".Replace("#VAR#", MyPar.UseMobiDRAM))
                WebConf.AppendLine("  $MobiDRAM_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_MobiDRAM.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $MobiDRAM_Token = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.MobiDRAM_Token)))

                Dim MobiDramIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseMobiDRAM_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseMobiDramIPFilter))
                MobiDramIPFilter.Append("  $MobiDRAM_allowed_ips = array(")
                For Each IP_Addr In MyPar.MobiDramAllowedIP
                    If IP_Addr.Length > 6 Then
                        MobiDramIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(MobiDramIPFilter.ToString.TrimEnd(",") & ");")
                'iDRAM
                WebConf.AppendLine("")
                WebConf.AppendLine("  // iDRAM")
                WebConf.AppendLine("  $UseiDRAM = '#VAR#';".Replace("#VAR#", MyPar.UseiDRAM))
                WebConf.AppendLine("  $iDRAM_Commission = #VAR#;".Replace("#VAR#", MyPar.OnlinePayComm_iDRAM.ToString.Replace(",", ".")))

                Dim iDramIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseiDRAM_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseiDRAMIPFilter))
                iDramIPFilter.Append("  $iDRAM_allowed_ips = array(")
                For Each IP_Addr In MyPar.iDRAMAllowedIP
                    If IP_Addr.Length > 6 Then
                        iDramIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(iDramIPFilter.ToString.TrimEnd(",") & ");")
                'Privat24 (privat24.ua)
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Privat24 (privat24.ua)")
                ' CStr writes the ident options as text, and the two IDs are inserted as they are.
                ' The token, title and service name pass through EscapeString.
                WebConf.AppendLine("  $EnablePrivat24 = '#VAR#';".Replace("#VAR#", MyPar.UsePrivat24))
                WebConf.AppendLine("  $Privat24InWEB = #VAR#;".Replace("#VAR#", Int(MyPar.Privat24InWEB)))
                WebConf.AppendLine("  $Privat24_Token = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Privat24_Token)))
                WebConf.AppendLine("  $Privat24_MinPlat = #VAR#;".Replace("#VAR#", MyPar.Privat24_MinPlat.ToString.Replace(",", ".")))
                WebConf.AppendLine("  $UsePrivat24StdTitle = " & Int(MyPar.UsePrivat24StdTitle) & ";")
                WebConf.AppendLine("  $Privat24Title = '" & Core_Base.EscapeString(MyPar.Privat24Title) & "';")
                WebConf.AppendLine("  $Privat24Comission = " & MyPar.OnlinePayComm_Privat24.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Privat24SearchOption = '#VAR#';".Replace("#VAR#", CStr(MyPar.PrivatIdentOptions)))
                WebConf.AppendLine("  $Privat24ServiceID = '#VAR#';".Replace("#VAR#", MyPar.Privat24ServiceID))
                WebConf.AppendLine("  $Privat24CompanyID = '#VAR#';".Replace("#VAR#", MyPar.Privat24CompanyID))
                WebConf.AppendLine("  $Privat24ServiceName = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Privat24ServiceName)))

                Dim Privat24IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePrivat24_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePrivat24IPFilter))
                Privat24IPFilter.Append("  $Privat24_allowed_ips = array(")
                For Each IP_Addr In MyPar.Privat24AllowedIP
                    If IP_Addr.Length > 6 Then
                        Privat24IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Privat24IPFilter.ToString.TrimEnd(",") & ");")
                '2click.mobile
                WebConf.AppendLine("")
                WebConf.AppendLine("  // 2Click.mobile")
                ' Same ID fields as the previous block, without amounts or a title.
                WebConf.AppendLine("  $EnableClick2 = '#VAR#';".Replace("#VAR#", MyPar.UseClick2))
                WebConf.AppendLine("  $Click2SearchOption = '#VAR#';".Replace("#VAR#", CStr(MyPar.Click2IdentOptions)))
                WebConf.AppendLine("  $Click2ServiceID = '#VAR#';".Replace("#VAR#", MyPar.Click2ServiceID))
                WebConf.AppendLine("  $Click2CompanyID = '#VAR#';".Replace("#VAR#", MyPar.Click2CompanyID))
                WebConf.AppendLine("  $Click2ServiceName = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.Click2ServiceName)))


                Dim Click2IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseClick2_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseClick2IPFilter))
                Click2IPFilter.Append("  $Click2_allowed_ips = array(")
                For Each IP_Addr In MyPar.Click2AllowedIP
                    If IP_Addr.Length > 6 Then
                        Click2IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Click2IPFilter.ToString.TrimEnd(",") & ");")
                'TelCell (tel-cell.am)
                WebConf.AppendLine("")
                WebConf.AppendLine("  // TelCell (tel-cell.am)")
                ' This block has only an enable text and an address filter.
                WebConf.AppendLine("  $EnableTelCell = '#VAR#';".Replace("#VAR#", MyPar.UseTelCell))

                Dim TelCellIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseTelCell_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseTelCellIPFilter))
                TelCellIPFilter.Append("  $TelCell_allowed_ips = array(")
                For Each IP_Addr In MyPar.TelCellAllowedIP
                    If IP_Addr.Length > 6 Then
                        TelCellIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(TelCellIPFilter.ToString.TrimEnd(",") & ");")
                'Pay.HayPost.Ru
                WebConf.AppendLine("")
                WebConf.AppendLine("  // HayPost")
                ' The token is escaped text; the rest follows the address-filter pattern.
                WebConf.AppendLine("  $EnableHayPost = '#VAR#';".Replace("#VAR#", MyPar.UseHayPost))
                WebConf.AppendLine("  $HayPostToken = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.HayPostToken)))

                Dim HayPostIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseHayPost_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseHayPostIPFilter))
                HayPostIPFilter.Append("  $HayPost_allowed_ips = array(")
                For Each IP_Addr In MyPar.HayPostAllowedIP
                    If IP_Addr.Length > 6 Then

                        HayPostIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(HayPostIPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")
                ' This group has no address filter. It writes a commission, the escaped purse, a
                ' box switch with its title, and the box's linked objects.
                WebConf.AppendLine("  // Qiwi")
                WebConf.AppendLine("  $Qiwi_Commission = " & MyPar.OnlinePayComm_QIWI.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $QiwiPurse = '" & Core_Base.EscapeString(MyPar.QiwiPurse) & "';")
                WebConf.AppendLine("  $UseQiwiBox = '" & MyPar.UseQiwiBox & "';")
                WebConf.AppendLine("  $QiwiBoxTitle = '" & Core_Base.EscapeString(MyPar.QiwiBoxTitle) & "';")
                WebConf.AppendLine("  $UseQiwiBoxStdTitle = " & Int(MyPar.UseQiwiBoxStdTitle) & ";")

                Dim Qiwi_allowed_objects As New Text.StringBuilder
                Qiwi_allowed_objects.Append("  $QiwiBox_allowed_objects = array(")
                For Each GUID In MyPar.QiwiBox_LinkedGUIDs
                    Qiwi_allowed_objects.Append(GUID & ",")
                Next
                WebConf.AppendLine(Qiwi_allowed_objects.ToString.TrimEnd(",") & ");")

                'OSMP ___________
                WebConf.AppendLine("")
                WebConf.AppendLine("  // OSMP QIWI")
                ' The provider ID is quoted as it is. The commission is unquoted after the
                ' comma-to-dot swap, and the filter feeds wl like the others.
                WebConf.AppendLine("  $UseOSMP_Qiwi = '" & MyPar.UseQiwi & "';")
                WebConf.AppendLine("  $OSMP_Qiwi_ProviderID = '" & MyPar.OSMP_Qiwi_ProviderID & "';")
                WebConf.AppendLine("  $OSMP_Qiwi_Commission = " & MyPar.OnlinePayComm_OSMP_Qiwi.ToString.Replace(",", ".") & ";")


                Dim OSMP_IPFilter_Qiwi As New Text.StringBuilder
                WebConf.AppendLine("  $UseOSMP_IPFilter_Qiwi = '#VAR#';".Replace("#VAR#", MyPar.UseOSMPIPFilter_Qiwi))
                OSMP_IPFilter_Qiwi.Append("  $OSMP_allowed_ips_Qiwi = array(")
                For Each IP_Addr In MyPar.OSMPAllowedIP_Qiwi
                    If IP_Addr.Length > 6 Then

                        OSMP_IPFilter_Qiwi.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(OSMP_IPFilter_Qiwi.ToString.TrimEnd(",") & ");")

                'OSMP ___________
                WebConf.AppendLine("")
                WebConf.AppendLine("  // OSMP")
                ' The next four blocks write only an enable text and an address filter under their
                ' own names.
                WebConf.AppendLine("  $UseOSMP = '" & MyPar.UseOSMP & "';")

                Dim OSMP_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseOSMP_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseOSMPIPFilter))
                OSMP_IPFilter.Append("  $OSMP_allowed_ips = array(")
                For Each IP_Addr In MyPar.OSMPAllowedIP
                    If IP_Addr.Length > 6 Then

                        OSMP_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(OSMP_IPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")
                WebConf.AppendLine("  // OSMP_SBRF")
                WebConf.AppendLine("  $UseOSMP_SBRF = '" & MyPar.UseOSMP_SBRF & "';")

                Dim OSMP_IPFilter_SBRF As New Text.StringBuilder
                WebConf.AppendLine("  $UseOSMP_SBRF_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseOSMPIPFilter_SBRF))
                OSMP_IPFilter_SBRF.Append("  $OSMP_SBRF_allowed_ips = array(")
                For Each IP_Addr In MyPar.OSMPAllowedIP_SBRF
                    If IP_Addr.Length > 6 Then

                        OSMP_IPFilter_SBRF.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(OSMP_IPFilter_SBRF.ToString.TrimEnd(",") & ");")
                'KaspiKZ
                WebConf.AppendLine("")
                WebConf.AppendLine("  // kaspi.kz")
                WebConf.AppendLine("  $UseKASPI = '" & MyPar.UseKASPI & "';")

                Dim KASPI_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseKASPI_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseKASPIIPFilter))
                KASPI_IPFilter.Append("  $KASPI_allowed_ips = array(")
                For Each IP_Addr In MyPar.KASPIAllowedIP
                    If IP_Addr.Length > 6 Then

                        KASPI_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(KASPI_IPFilter.ToString.TrimEnd(",") & ");")
                'rncb.ru
                WebConf.AppendLine("")
                WebConf.AppendLine("  // rncb.ru")
                WebConf.AppendLine("  $UseRNKB = '" & MyPar.UseRNKB & "';")


                Dim RNKB_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseRNKB_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseRNKBIPFilter))
                RNKB_IPFilter.Append("  $RNKB_allowed_ips = array(")
                For Each IP_Addr In MyPar.RNKBAllowedIP
                    If IP_Addr.Length > 6 Then
                        RNKB_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(RNKB_IPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")
                WebConf.AppendLine("  // psbank.ru")
                ' The minimum and commission are unquoted numbers and the title is escaped. Linked
                ' objects follow the address array, reusing the same builder after Clear.
                WebConf.AppendLine("  $UsePSB = '" & MyPar.UsePSB & "';")
                WebConf.AppendLine("  $PSB_MinPlat = " & MyPar.PSB_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PSB_Commission = " & MyPar.OnlinePayComm_PSB.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PSBTitle = '" & Core_Base.EscapeString(MyPar.PSBTitle) & "';")
                WebConf.AppendLine("  $UsePSBStdTitle = " & Int(MyPar.UsePSBStdTitle) & ";")

                Dim PSB_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePSB_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePSBIPFilter))
                PSB_IPFilter.Append("  $PSB_allowed_ips = array(")
                For Each IP_Addr In MyPar.PSBAllowedIP
                    If IP_Addr.Length > 6 Then
                        PSB_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(PSB_IPFilter.ToString.TrimEnd(",") & ");")

                PSB_IPFilter.Clear()

                PSB_IPFilter.Append("  $PSB_allowed_objects = array(")
                For Each GUID In MyPar.PSB_LinkedGUIDs
                    PSB_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(PSB_IPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")
                WebConf.AppendLine("  // alfabank.ru")
                ' Same layout as the previous block: quoted enable text, unquoted minimum and
                ' commission, escaped title, address filter and linked objects.
                WebConf.AppendLine("  $UseAlphabank = '" & MyPar.UseAlphabank & "';")
                WebConf.AppendLine("  $Alphabank_MinPlat = " & MyPar.Alphabank_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Alphabank_Commission = " & MyPar.OnlinePayComm_Alphabank.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $AlphabankTitle = '" & Core_Base.EscapeString(MyPar.AlphabankTitle) & "';")
                WebConf.AppendLine("  $UseAlphabankStdTitle = " & Int(MyPar.UseAlphabankStdTitle) & ";")


                Dim Alphabank_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseAlphabank_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseAlphabankIPFilter))
                Alphabank_IPFilter.Append("  $Alphabank_allowed_ips = array(")
                For Each IP_Addr In MyPar.AlphabankAllowedIP
                    If IP_Addr.Length > 6 Then
                        Alphabank_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Alphabank_IPFilter.ToString.TrimEnd(",") & ");")

                Alphabank_IPFilter.Clear()

                Alphabank_IPFilter.Append("  $Alphabank_allowed_objects = array(")
                For Each GUID In MyPar.Alphabank_LinkedGUIDs
                    Alphabank_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(Alphabank_IPFilter.ToString.TrimEnd(",") & ");")


                WebConf.AppendLine("")
                WebConf.AppendLine("  // payanyway.ru")
                ' Again the minimum, commission, title, address filter and linked-object layout,
                ' with one commission only.
                WebConf.AppendLine("  $UsePayAnyway = '" & MyPar.UsePayAnyway & "';")
                WebConf.AppendLine("  $PayAnyway_MinPlat = " & MyPar.PayAnyway_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayAnyway_Commission = " & MyPar.OnlinePayComm_PayAnyway.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayAnywayTitle = '" & Core_Base.EscapeString(MyPar.PayAnywayTitle) & "';")
                WebConf.AppendLine("  $UsePayAnywayStdTitle = " & Int(MyPar.UsePayAnywayStdTitle) & ";")

                Dim PayAnyway_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePayAnyway_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayAnywayIPFilter))
                PayAnyway_IPFilter.Append("  $PayAnyway_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayAnyway_AllowedIP
                    If IP_Addr.Length > 6 Then
                        PayAnyway_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(PayAnyway_IPFilter.ToString.TrimEnd(",") & ");")

                PayAnyway_IPFilter.Clear()

                PayAnyway_IPFilter.Append("  $PayAnyway_allowed_objects = array(")
                For Each GUID In MyPar.PayAnyway_LinkedGUIDs
                    PayAnyway_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(PayAnyway_IPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")
                WebConf.AppendLine("  // paykeeper.ru")
                ' Same layout as the two blocks before it, under this block's variable names.
                WebConf.AppendLine("  $UsePayKeeper = '" & MyPar.UsePayKeeper & "';")
                WebConf.AppendLine("  $PayKeeper_MinPlat = " & MyPar.PayKeeper_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayKeeper_Commission = " & MyPar.OnlinePayComm_PayKeeper.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $PayKeeperTitle = '" & Core_Base.EscapeString(MyPar.PayKeeperTitle) & "';")
                WebConf.AppendLine("  $UsePayKeeperStdTitle = " & Int(MyPar.UsePayKeeperStdTitle) & ";")

                Dim PayKeeper_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePayKeeper_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayKeeperIPFilter))
                PayKeeper_IPFilter.Append("  $PayKeeper_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayKeeper_AllowedIP
                    If IP_Addr.Length > 6 Then
                        PayKeeper_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(PayKeeper_IPFilter.ToString.TrimEnd(",") & ");")

                PayKeeper_IPFilter.Clear()

                PayKeeper_IPFilter.Append("  $PayKeeper_allowed_objects = array(")
                For Each GUID In MyPar.PayKeeper_LinkedGUIDs
                    PayKeeper_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(PayKeeper_IPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")
                WebConf.AppendLine("  // ROBOKASSA")
                ' The login and both passwords are escaped. The provider-commission switch is
                ' quoted text, and the two commissions are unquoted.
                WebConf.AppendLine("  $EnableROBOKASSA = '" & MyPar.Use_ROBOKASSA & "';")
                WebConf.AppendLine("  $ROBOKASSA_Title = '" & Core_Base.EscapeString(MyPar.ROBOKASSA_Title) & "';")
                WebConf.AppendLine("  $UseROBOKASSA_StdTitle = " & Int(MyPar.UseROBOKASSAStdTitle) & ";")
                WebConf.AppendLine("  $ROBOKASSA_Login = '" & Core_Base.EscapeString(MyPar.ROBOKASSA_Login) & "';")
                WebConf.AppendLine("  $ROBOKASSA_Password = '" & Core_Base.EscapeString(MyPar.ROBOKASSA_Password) & "';")
                WebConf.AppendLine("  $ROBOKASSA_Password2 = '" & Core_Base.EscapeString(MyPar.ROBOKASSA_Password2) & "';")
                WebConf.AppendLine("  $ROBOKASSA_Commission = " & MyPar.OnlinePayComm_ROBOKASSA.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $ROBOKASSA_Commission2 = " & MyPar.OnlinePayComm_ROBOKASSA2.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $ROBOKASSA_ProviderComission = '" & MyPar.ROBOKASSA_ProviderComission & "';")


                Dim ROBOKASSA_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseROBOKASSA_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.Use_ROBOKASSA_IPFilter))
                ROBOKASSA_IPFilter.Append("  $ROBOKASSA_allowed_ips = array(")
                For Each IP_Addr In MyPar.ROBOKASSA_AllowedIP
                    If IP_Addr.Length > 6 Then
                        ROBOKASSA_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(ROBOKASSA_IPFilter.ToString.TrimEnd(",") & ");")

                ROBOKASSA_IPFilter.Clear()

                ROBOKASSA_IPFilter.Append("  $ROBOKASSA_allowed_objects = array(")
                For Each GUID In MyPar.ROBOKASSA_LinkedGUIDs
                    ROBOKASSA_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(ROBOKASSA_IPFilter.ToString.TrimEnd(",") & ");")
                'Tinkoff ********************************************************************************************
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Tinkoff")
                ' The password and terminal ID are escaped. The two commissions and the minimum
                ' are unquoted numbers.
                WebConf.AppendLine("  $EnableTinkoff = '#VAR#';".Replace("#VAR#", MyPar.UseTinkoff))
                WebConf.AppendLine("  $TinkoffTitle = '" & Core_Base.EscapeString(MyPar.TinkoffTitle) & "';")
                WebConf.AppendLine("  $UseTinkoffStdTitle = " & Int(MyPar.UseTinkoffStdTitle) & ";")
                WebConf.AppendLine("  $Tinkoff_Password = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.TinkoffPassword)))
                WebConf.AppendLine("  $Tinkoff_TerminalID = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.TinkoffTerminalID)))
                WebConf.AppendLine("  $Tinkoff_Commission = " & MyPar.OnlinePayComm_Tinkoff.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Tinkoff_Commission2 = " & MyPar.OnlinePayComm_Tinkoff2.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Tinkoff_MinPlat = " & MyPar.TinkoffMinPlat.ToString.Replace(",", ".") & ";")

                Dim Tinkoff_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseTinkoff_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseTinkoffIPFilter))
                Tinkoff_IPFilter.Append("  $Tinkoff_allowed_ips = array(")
                For Each IP_Addr In MyPar.TinkoffAllowedIP
                    If IP_Addr.Length > 6 Then
                        Tinkoff_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Tinkoff_IPFilter.ToString.TrimEnd(",") & ");")

                Tinkoff_IPFilter.Clear()

                Tinkoff_IPFilter.Append("  $Tinkoff_allowed_objects = array(")
                For Each GUID In MyPar.Tinkoff_LinkedGUIDs
                    Tinkoff_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(Tinkoff_IPFilter.ToString.TrimEnd(",") & ");")
                'ckassa.ru
                WebConf.AppendLine("")
                WebConf.AppendLine("  // ckassa.ru")
                ' The next three blocks write an enable text, one unquoted commission and an
                ' address filter.
                WebConf.AppendLine("  $UseCkassa = '#VAR#';".Replace("#VAR#", MyPar.UseCkassa))
                WebConf.AppendLine("  $Ckassa_Commission = " & MyPar.OnlinePayComm_Ckassa.ToString.Replace(",", ".") & ";")
                Dim Ckassa_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseCkassa_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseCkassaIPFilter))
                Ckassa_IPFilter.Append("  $Ckassa_allowed_ips = array(")
                For Each IP_Addr In MyPar.CkassaAllowedIP
                    If IP_Addr.Length > 6 Then
                        Ckassa_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Ckassa_IPFilter.ToString.TrimEnd(",") & ");")
                'kassa24.kz
                WebConf.AppendLine("")
                WebConf.AppendLine("  // kassa24.kz")
                WebConf.AppendLine("  $UseKassa24 = '#VAR#';".Replace("#VAR#", MyPar.UseKassa24))
                WebConf.AppendLine("  $Kassa24_Commission = " & MyPar.OnlinePayComm_Kassa24.ToString.Replace(",", ".") & ";")
                Dim Kassa24_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseKassa24_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseKassa24IPFilter))
                Kassa24_IPFilter.Append("  $Kassa24_allowed_ips = array(")
                For Each IP_Addr In MyPar.Kassa24AllowedIP
                    If IP_Addr.Length > 6 Then
                        Kassa24_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Kassa24_IPFilter.ToString.TrimEnd(",") & ");")
                'gosbank.su
                WebConf.AppendLine("")
                WebConf.AppendLine("  // gosbank.su")
                WebConf.AppendLine("  $UseGosbankSU = '#VAR#';".Replace("#VAR#", MyPar.UseGosBankSU))
                WebConf.AppendLine("  $GosbankSU_Commission = " & MyPar.OnlinePayComm_GosBankSU.ToString.Replace(",", ".") & ";")
                Dim GosbankSU_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseGosbankSU_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseGosBankSU_IPFilter))
                GosbankSU_IPFilter.Append("  $GosbankSU_allowed_ips = array(")
                For Each IP_Addr In MyPar.GosBankSU_AllowedIP
                    If IP_Addr.Length > 6 Then
                        GosbankSU_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(GosbankSU_IPFilter.ToString.TrimEnd(",") & ");")
                'PayBerry
                WebConf.AppendLine("")
                WebConf.AppendLine("  // PayBerry")
                WebConf.AppendLine("  $UsePayBerry = '#VAR#';".Replace("#VAR#", MyPar.UsePayBerry))
                WebConf.AppendLine("  $PayBerry_Commission = " & MyPar.OnlinePayComm_PayBerry.ToString.Replace(",", ".") & ";")
                Dim PayBerry_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UsePayBerry_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UsePayBerry_IPFilter))
                PayBerry_IPFilter.Append("  $PayBerry_allowed_ips = array(")
                For Each IP_Addr In MyPar.PayBerry_AllowedIP
                    If IP_Addr.Length > 6 Then
                        PayBerry_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(PayBerry_IPFilter.ToString.TrimEnd(",") & ");")
                '=========================================Prodamus
                WebConf.AppendLine("")
                WebConf.AppendLine("  // prodamus.ru")
                ' A title and standard-title switch, two commissions, an address filter and linked
                ' objects.
                WebConf.AppendLine("  $UseProdamus = '#VAR#';".Replace("#VAR#", MyPar.UseProdamus))
                WebConf.AppendLine("  $ProdamusTitle = '" & Core_Base.EscapeString(MyPar.ProdamusTitle) & "';")
                WebConf.AppendLine("  $UseProdamusStdTitle = " & Int(MyPar.UseProdamusStdTitle) & ";")

                WebConf.AppendLine("  $Prodamus_Commission = " & MyPar.OnlinePayComm_Prodamus.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $Prodamus_Commission2 = " & MyPar.OnlinePayComm_Prodamus2.ToString.Replace(",", ".") & ";")
                Dim Prodamus_IPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseProdamus_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseProdamusIPFilter))
                Prodamus_IPFilter.Append("  $Prodamus_allowed_ips = array(")
                For Each IP_Addr In MyPar.ProdamusAllowedIP
                    If IP_Addr.Length > 6 Then
                        Prodamus_IPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(Prodamus_IPFilter.ToString.TrimEnd(",") & ");")
                Prodamus_IPFilter.Clear()
                Prodamus_IPFilter.Append("  $Prodamus_allowed_objects = array(")
                For Each GUID In MyPar.Prodamus_LinkedGUIDs
                    Prodamus_IPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(Prodamus_IPFilter.ToString.TrimEnd(",") & ");")

                'globalmoney
                WebConf.AppendLine("")
                WebConf.AppendLine("  // GlobalMoney")
                WebConf.AppendLine("  $UseGlobalMoney = '#VAR#';".Replace("#VAR#", MyPar.UseGlobalMoney))
                ' The service ID is trimmed before escaping, so spaces around it in the settings
                ' do not reach PHP. The minimum and maximum payment are unquoted numbers.
                WebConf.AppendLine("  $GlobalMoney_ServiceID = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.GlobalMoneyServiceID.Trim())))
                WebConf.AppendLine("  $GlobalMoney_Commission = " & MyPar.OnlinePayComm_GlobalMoney.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $GlobalMoney_MinPlat = " & MyPar.GlobalMoney_MinPlat.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $GlobalMoney_MaxPlat = " & MyPar.GlobalMoney_MaxPlat.ToString.Replace(",", ".") & ";")

                Dim GlobalMoneyIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseGlobalMoney_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseGlobalMoneyIPFilter))
                GlobalMoneyIPFilter.Append("  $GlobalMoney_allowed_ips = array(")
                For Each IP_Addr In MyPar.GlobalMoneyAllowedIP
                    If IP_Addr.Length > 6 Then
                        GlobalMoneyIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(GlobalMoneyIPFilter.ToString.TrimEnd(",") & ");")

                'VivaWallet
                WebConf.AppendLine("")
                WebConf.AppendLine("  // VivaWallet")
                WebConf.AppendLine("  $UseVivaWallet = '#VAR#';".Replace("#VAR#", MyPar.UseVivaWallet))
                WebConf.AppendLine("  $VivaWalletTitle = '" & Core_Base.EscapeString(MyPar.VivaWalletTitle) & "';")
                WebConf.AppendLine("  $UseVivaWalletStdTitle = " & Int(MyPar.UseVivaWalletStdTitle) & ";")
                WebConf.AppendLine("  $VivaWallet_Merchant = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.VivaWallet_Merchant)))
                WebConf.AppendLine("  $VivaWallet_Key = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.VivaWallet_Key)))
                WebConf.AppendLine("  $VivaWallet_Commission = " & MyPar.OnlinePayComm_VivaWallet.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $VivaWallet_Commission2 = " & MyPar.OnlinePayComm_VivaWallet2.ToString.Replace(",", ".") & ";")
                WebConf.AppendLine("  $VivaWallet_MinPlat = " & MyPar.VivaWalletMinPlat.ToString.Replace(",", ".") & ";")
                ' The source code is inserted without quotes or escaping, so its text must already
                ' be a valid PHP literal.
                WebConf.AppendLine("  $VivaWallet_SourceCode = #VAR#;".Replace("#VAR#", MyPar.VivaWallet_SourceCode))

                Dim VivaWalletIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseVivaWallet_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseVivaWalletIPFilter))
                VivaWalletIPFilter.Append("  $VivaWallet_allowed_ips = array(")
                For Each IP_Addr In MyPar.VivaWalletAllowedIP
                    If IP_Addr.Length > 6 Then
                        VivaWalletIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(VivaWalletIPFilter.ToString.TrimEnd(",") & ");")

                VivaWalletIPFilter.Clear()

                VivaWalletIPFilter.Append("  $VivaWallet_allowed_objects = array(")
                For Each GUID In MyPar.VivaWallet_LinkedGUIDs
                    VivaWalletIPFilter.Append(GUID & ",")
                Next
                WebConf.AppendLine(VivaWalletIPFilter.ToString.TrimEnd(",") & ");")


                WebConf.AppendLine("")
                ' $PaySite repeats the normalized HTTP_Back, the same value as $PortalAddress.
                WebConf.AppendLine("  $PaySite = '" & Core_Base.EscapeString(MyPar.HTTP_Back) & "';")
                WebConf.AppendLine("")

                ' Written only when SHOW_CHATRA is set; otherwise the three chat variables do not
                ' exist in config.php at all.
                If Core_Base.SHOW_CHATRA Then
                    WebConf.AppendLine("")
                    WebConf.AppendLine("  // Chatra.io")
                    WebConf.AppendLine("  $UseChatra = #VAR#;".Replace("#VAR#", Int(MyPar.UseChatra)))
                    WebConf.AppendLine("  $OpenChatraWindowOnHelpPage = #VAR#;".Replace("#VAR#", Int(MyPar.OpenChatraWindowOnHelpPage)))
                    WebConf.AppendLine("  $ChatraKEY = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.ChatraKEY)))
                End If


                ' An unquoted number from Int.
                WebConf.AppendLine("  $NetFlowWideStatForLAW = " & Int(MyPar.NetFlowWideStatForLAW) & ";")
                WebConf.AppendLine("")
                WebConf.AppendLine("  $UseAccidentMode = '" & Int(MyPar.UseAccidentMode) & "';")
                ' Line breaks (NewLineConst) in the accident text are replaced with <br> before
                ' escaping, so a multi-line message becomes one single-quoted PHP string of HTML.
                WebConf.AppendLine("  $AccidentInformation = '" & Core_Base.EscapeString(MyPar.AccidentInformation.Replace(Core_Base.NewLineConst, "<br>")) & "';")
                WebConf.AppendLine("")
                ' Each template file name is appended to $WEB_Templates. With no templates, this
                ' file never creates the array.
                For Each Template_Info As WEB_Template_Info In Core_Base.MyParams.WEB_Templates
                    WebConf.AppendLine("  $WEB_Templates[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(Template_Info.FileName)))
                Next

                WebConf.AppendLine("")
                WebConf.AppendLine("  // " & Core_Base.Strings(913)) 'Тикет-система настройки
                ' If True only opens a scope for Login_FIO; the block always runs.
                If True Then
                    Dim Login_FIO = ""
                    For Each W_Master As MasterInfo In MyPar.TicketsMasters
                        ' The display name is FIO2 when it holds more than spaces; otherwise it is
                        ' the master's login.
                        Login_FIO = If(W_Master.FIO2.Trim.Length > 0, W_Master.FIO2, W_Master.Login)
                        WebConf.AppendLine("  $TicketsMastersFIO[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(Login_FIO)))
                        ' The GUID is written unquoted, in step with the name on the previous
                        ' line, so index n of both arrays describes the same master.
                        WebConf.AppendLine("  $TicketsMastersGUID[]=#VAR#;".Replace("#VAR#", CStr(W_Master.GUID)))
                    Next
                End If

                ' With no masters, neither array exists, and the isset test then yields an empty
                ' $TicketsMasters instead of an undefined variable.
                WebConf.AppendLine("  if (isset($TicketsMastersFIO)) {")
                WebConf.AppendLine("  $TicketsMasters = array('TicketsMastersFIO'=>$TicketsMastersFIO, 'TicketsMastersGUID'=>$TicketsMastersGUID);")
                WebConf.AppendLine("} else {$TicketsMasters = array();}")
                WebConf.AppendLine("")
                WebConf.AppendLine("")
                WebConf.AppendLine("  $UseTicketsForUsers = #VAR#;".Replace("#VAR#", CStr(Int(MyPar.UseTicketsForUsers))))
                ' Both ticket arrays are created empty first, so they exist even when no ticket
                ' types are configured.
                WebConf.AppendLine("  $TicketsTypes=array();")
                WebConf.AppendLine("  $TicketsVisible=array();")
                For Each W_TicketTypeInfo As Settings.TicketsTypeInfo In MyPar.TicketsTypes
                    WebConf.AppendLine("  $TicketsTypes[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(W_TicketTypeInfo.Name)))
                    ' The visibility flag is turned into a number by Int, passed through
                    ' EscapeString as text and written unquoted.
                    WebConf.AppendLine("  $TicketsVisible[]=#VAR#;".Replace("#VAR#", Core_Base.EscapeString(Int(W_TicketTypeInfo.IsVisible))))
                Next
                WebConf.AppendLine("")
                WebConf.AppendLine("")

                ' The speed test switches are quoted numbers.
                WebConf.AppendLine("  $UseSpeedTest = '" & Int(MyPar.UseSpeedTest) & "';")
                WebConf.AppendLine("  $UseExtermalSpeedTest = '" & Int(MyPar.UseExtermalSpeedTest) & "';")

                ' Three arrays filled in step, one entry per configured test, so index n of each
                ' describes the same test.
                For Each W_SpeedTestInfo As Settings.SpeedTestInfo In MyPar.SpeedTest
                    WebConf.AppendLine("  $SpeedTestName[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(W_SpeedTestInfo.Name)))
                    WebConf.AppendLine("  $SpeedTestSize[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(CStr(W_SpeedTestInfo.SpeedTestSize))))
                    WebConf.AppendLine("  $SpeedTestURL[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(W_SpeedTestInfo.URL)))
                Next
                ' isset on the name array decides between the combined $SpeedTest array and an
                ' empty one.
                WebConf.AppendLine("  if (isset($SpeedTestName)) {")
                WebConf.AppendLine("    $SpeedTest = array('SpeedTestName'=>$SpeedTestName, 'SpeedTestSize'=>$SpeedTestSize,'SpeedTestURL'=>$SpeedTestURL);")
                WebConf.AppendLine("} else {$SpeedTest = array();}")
                WebConf.AppendLine("")
                WebConf.AppendLine("")

                ' $UseTelegram is non-zero only when both Telegram messages and the SMS informer
                ' are enabled; And gives False as soon as either is off.
                WebConf.AppendLine("  $UseTelegram = '" & Int(MyPar.UseTelegramMessages And MyPar.SMSInformer.UseSMSInformer) & "';")
                WebConf.AppendLine("  $TelegramTokens=array();")
                For Each _SMSCardInfo As SMSCardsInfo In MyPar.SMSCards
                    If _SMSCardInfo.CardType = Core_Base.SMScard.TelegramBot Then
                        ' Only TelegramBot cards whose ID is longer than ten characters produce a
                        ' token line; shorter IDs are skipped.
                        If _SMSCardInfo.ID.Length > 10 Then
                            WebConf.AppendLine("  $TelegramTokens[]='#VAR#';".Replace("#VAR#", Core_Base.EscapeString(_SMSCardInfo.ID)))
                        End If
                    End If
                Next
                Dim TelegramIPFilter As New Text.StringBuilder
                ' The Telegram allowed addresses follow the provider pattern and also feed wl.
                WebConf.AppendLine("  $UseTelegramIPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseTelegramIPFilter))
                TelegramIPFilter.Append("  $Telegram_allowed_ips = array(")
                For Each IP_Addr In MyPar.TelegramAllowedIP
                    If IP_Addr.Length > 6 Then
                        TelegramIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(TelegramIPFilter.ToString.TrimEnd(",") & ");")

                WebConf.AppendLine("")

                ' $UseUserSide needs both NewUserSide and the activation's NoProblemSoft; if
                ' either is False, the value is 0.
                WebConf.AppendLine("  $UseUserSide = " & Int(MyPar.NewUserSide And Core_Base.MyParams.Activation.NoProblemSoft) & ";")
                WebConf.AppendLine("  $UserSideKey = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(MyPar.UserSideKey)))
                WebConf.AppendLine("  $UserSideLogs = #VAR#;".Replace("#VAR#", Int(MyPar.UseUserSideLogs)))

                ' The cashier is found by its GUID. When none matches, an empty login and password
                ' are written, so the PHP variables always exist.
                Dim W_CashierInfo = FindIndexCore.FindCashierIndexFromGUID(MyPar.UserSideCashier)
                If Not IsNothing(W_CashierInfo) Then
                    WebConf.AppendLine("  $UserSideCashierLogin = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(W_CashierInfo.CashierLogin)))
                    WebConf.AppendLine("  $UserSideCashierPassword = '#VAR#';".Replace("#VAR#", Core_Base.EscapeString(W_CashierInfo.CashierPassword)))
                Else
                    WebConf.AppendLine("  $UserSideCashierLogin = '';")
                    WebConf.AppendLine("  $UserSideCashierPassword = '';")
                End If

                Dim UserSideIPFilter As New Text.StringBuilder
                WebConf.AppendLine("  $UseUserSide_IPFilter = '#VAR#';".Replace("#VAR#", MyPar.UseUserSideIPFilter))
                UserSideIPFilter.Append("  $UserSide_allowed_ips = array(")
                For Each IP_Addr In MyPar.UserSide_AllowedIP
                    If IP_Addr.Length > 6 Then
                        UserSideIPFilter.Append("'" & Core_Base.EscapeString(IP_Addr) & "',")
                        Add_IP("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(IP_Addr) & "';", wl)
                    End If
                Next
                WebConf.AppendLine(UserSideIPFilter.ToString.TrimEnd(",") & ");")
                WebConf.AppendLine("")

                WebConf.AppendLine("  // " & Core_Base.Strings(914)) 'Доп услуги настройка
                ' UseCustomServices2 is True only when services are enabled, the list is non-empty
                ' and at least one service is visible. The loop stops at the first visible one.
                ' Example: three services, all hidden, give False.
                Dim UseCustomServices2 = MyPar.EnableUseServices
                If MyPar.ClientServices.Count = 0 Then UseCustomServices2 = False
                If UseCustomServices2 Then
                    UseCustomServices2 = False
                    For i = 0 To MyPar.ClientServices.Count - 1
                        If MyPar.ClientServices(i).IsVisible Then
                            UseCustomServices2 = True
                            Exit For
                        End If
                    Next
                End If
                ' The raw switch and the computed value are written side by side, so PHP can tell
                ' services that are enabled apart from services that are enabled but have nothing
                ' visible.
                WebConf.AppendLine("  $UseCustomServices = '" & MyPar.EnableUseServices & "';")
                WebConf.AppendLine("  $UseCustomServices2 = '" & UseCustomServices2 & "';")
                WebConf.AppendLine("  $HideServicesList = '" & Int(MyPar.HideServicesList) & "';")


                WebConf.AppendLine("")
                WebConf.AppendLine("  //Discounts")
                ' Each discount adds one entry to three arrays filled in step. The isset test
                ' after the loop combines them or yields an empty array.
                WebConf.AppendLine("  $UseDiscounts = '" & MyPar.UseTimelyPaymentDiscount & "';")
                For Each TPD As Settings.TimelyPaymentDiscountInfo In MyPar.TimelyPaymentDiscounts
                    ' The suffix depends on the discount type: cash gives a space and the currency
                    ' name, percent gives '%', and any other type gives none. Example: step 5 as
                    ' cash in EUR gives '5 EUR', and step 10 as percent gives '10%'.
                    Dim LastSignDiscount As String = ""
                    Select Case TPD.DiscountType
                        Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromCash : LastSignDiscount = " " & MyPar.CurrencyName
                        Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent : LastSignDiscount = "%"
                    End Select


                    ' Linked GUIDs are joined with '||' after every item, the last one included:
                    ' GUIDs 5 and 7 give '5||7||', and no GUIDs give ''.
                    Dim linkedGUIDs As New Text.StringBuilder
                    For Each GUID In TPD.LinkedGUIDs
                        linkedGUIDs.Append(GUID & "||")
                    Next

                    WebConf.AppendLine("  $DiscountSize[]='#B#';".Replace("#B#", CStr(TPD.DiscountStepSize) & Core_Base.EscapeString(LastSignDiscount)))
                    ' Inserted without EscapeString; the joined text consists only of the GUIDs'
                    ' string forms and the separators.
                    WebConf.AppendLine("  $DiscountsLinkedGUIDs[]='#B#';".Replace("#B#", linkedGUIDs.ToString))

                    ' Recomputed from the same DiscountType, so the maximum size carries the same
                    ' suffix as the step size.
                    LastSignDiscount = ""
                    Select Case TPD.DiscountType
                        Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromCash : LastSignDiscount = " " & MyPar.CurrencyName
                        Case Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent : LastSignDiscount = "%"
                    End Select
                    WebConf.AppendLine("  $MaxDiscountSize[]='#B#';".Replace("#B#", CStr(TPD.DiscountMaxSize) & Core_Base.EscapeString(LastSignDiscount)))
                Next
                WebConf.AppendLine("  if (isset($DiscountSize)) {")
                WebConf.AppendLine("     $Discounts = array('DiscountSize'=>$DiscountSize, 'MaxDiscountSize'=>$MaxDiscountSize, 'DiscountsLinkedGUIDs'=>$DiscountsLinkedGUIDs); ")
                WebConf.AppendLine("  } else {$Discounts = array();}")
                WebConf.AppendLine("")

                WebConf.AppendLine("  //Bonuses")
                WebConf.AppendLine("  $UsePayBonus = '" & MyPar.UsePayBonus & "';")
                ' Bonuses follow the discount pattern: three arrays filled in step and combined
                ' after the loop.
                For Each PayBonus As Settings.BonusInfo In MyPar.PayBonuses
                    Dim LastSignBonus As String = ""
                    ' The threshold's suffix comes from BonusType, while the bonus size's suffix
                    ' below comes from the separate BonusSizeType. The two can therefore differ,
                    ' for example a '100 EUR' threshold with a '5%' bonus.
                    Select Case PayBonus.BonusType
                        Case Settings.BonusInfo.BonusTypeInfo.FromPaySize : LastSignBonus = " " & MyPar.CurrencyName
                        Case Settings.BonusInfo.BonusTypeInfo.FromPercent : LastSignBonus = "%"
                    End Select

                    Dim linkedGUIDs As New Text.StringBuilder
                    For Each GUID In PayBonus.LinkedGUIDs
                        linkedGUIDs.Append(GUID & "||")
                    Next

                    WebConf.AppendLine("  $BonusesAt[]='#B#';".Replace("#B#", CStr(PayBonus.PaySize) & Core_Base.EscapeString(LastSignBonus)))
                    WebConf.AppendLine("  $BonusesLinkedGUIDs[]='#B#';".Replace("#B#", linkedGUIDs.ToString))

                    LastSignBonus = ""
                    Select Case PayBonus.BonusSizeType
                        Case Settings.BonusInfo.BonusTypeInfo.FromPaySize : LastSignBonus = " " & MyPar.CurrencyName
                        Case Settings.BonusInfo.BonusTypeInfo.FromPercent : LastSignBonus = "%"
                    End Select
                    WebConf.AppendLine("  $BonusesSize[]='#B#';".Replace("#B#", CStr(PayBonus.BonusSize) & Core_Base.EscapeString(LastSignBonus)))
                Next
                WebConf.AppendLine("  if (isset($BonusesAt)) {")
                WebConf.AppendLine("     $Bonuses = array('PaySize'=>$BonusesAt, 'BonusSize'=>$BonusesSize, 'BonusesLinkedGUIDs'=>$BonusesLinkedGUIDs); ")
                WebConf.AppendLine("  } else {$Bonuses = array();}")
                WebConf.AppendLine("")
                WebConf.AppendLine("  //MikroTiks")
                Dim MTikObject As MikroTikObjects
                Dim MyConnection As Settings.Connection
                ' Walks MTikObjects from last to first, so the PHP arrays list them in reverse
                ' order. Objects without a connection are skipped entirely, which keeps all six
                ' arrays aligned.
                For i = Core_Base.MyParams.MTikObjects.Count - 1 To 0 Step -1
                    MTikObject = Core_Base.MyParams.MTikObjects(i)
                    MyConnection = MTikObject.MyConnection
                    If Not IsNothing(MyConnection) Then
                        WebConf.AppendLine("  $MT_GUID[]='#B#';".Replace("#B#", Core_Base.EscapeString(CStr(MyConnection.GUID))))
                        ' Only the first element of ConnectionArray is written as the address.
                        WebConf.AppendLine("  $MT_IP[]='#B#';".Replace("#B#", Core_Base.EscapeString(MyConnection.ConnectionArray(0))))
                        WebConf.AppendLine("  $MT_Login[]='#B#';".Replace("#B#", Core_Base.EscapeString(MyConnection.Login)))
                        WebConf.AppendLine("  $MT_Pass[]='#B#';".Replace("#B#", Core_Base.EscapeString(MyConnection.Pass)))
                        WebConf.AppendLine("  $MT_Port[]='#B#';".Replace("#B#", CStr(MyConnection.Port)))
                        ' Port and Enabled are quoted in their string form: the port as digits,
                        ' Enabled as 'True' or 'False'.
                        WebConf.AppendLine("  $MT_Enabled[]='#B#';".Replace("#B#", CStr(MyConnection.Enabled)))
                    End If
                Next
                ' isset on the address array picks the combined $MikroTiks array or an empty one.
                WebConf.AppendLine("  if (isset($MT_IP)) {")
                WebConf.AppendLine("     $MikroTiks = array('GUID'=>$MT_GUID, 'IP'=>$MT_IP, 'Login'=>$MT_Login, 'Pass'=>$MT_Pass, 'Port'=>$MT_Port, 'Enabled'=>$MT_Enabled); ")
                WebConf.AppendLine("  } else {$MikroTiks = array();}")
                WebConf.AppendLine("")
                WebConf.AppendLine("  //Required fields")
                ' $RequiredFields starts as an empty array, so it exists when no field is
                ' required.
                WebConf.AppendLine("  $RequiredFields = array();")


                For i = 0 To MyPar.RequiredFields.Count - 1
                    ' Numeric entries are field IDs and are written only when
                    ' FindIndexCore.FindFields finds that field, so IDs with no matching field are
                    ' dropped. Other entries are written unchecked. Example: '12' is kept only
                    ' while field 12 exists, while a name such as 'email' is always written.
                    If IsNumeric(MyPar.RequiredFields(i)) Then
                        Dim W_FieldInfo = FindIndexCore.FindFields(MyPar.RequiredFields(i))
                        If Not IsNothing(W_FieldInfo) Then
                            WebConf.AppendLine("  $RequiredFields[] = '#B#';".Replace("#B#", Core_Base.EscapeString(MyPar.RequiredFields(i))))
                        End If
                    Else
                        WebConf.AppendLine("  $RequiredFields[] = '#B#';".Replace("#B#", Core_Base.EscapeString(MyPar.RequiredFields(i))))
                    End If
                Next


                WebConf.AppendLine("")
                WebConf.AppendLine("  //MySQL")
                ' The database name, user and password are escaped into single-quoted strings for
                ' the PHP side.
                WebConf.AppendLine("  $mysql_db = '" & Core_Base.EscapeString(MyPar.MySQL_DB_Name) & "';")
                ' Only the first ';'-separated server is used, with ':port' appended when the port
                ' is numeric. Example: 'dbhost;spare' with port 3306 gives 'dbhost:3306', while a
                ' non-numeric port gives just 'dbhost'.
                WebConf.AppendLine("  $mysql_adr = '" & Core_Base.EscapeString(MyPar.MySQLSrv.Split(";")(0)) & CStr(If(IsNumeric(MyPar.MySQL_Port), ":" & CStr(MyPar.MySQL_Port), "")) & "';")
                WebConf.AppendLine("  $mysql_user = '" & Core_Base.EscapeString(MyPar.MySQL_Login) & "';")
                WebConf.AppendLine("  $mysql_pass = '" & Core_Base.EscapeString(MyPar.MySQL_Pass) & "';")

                WebConf.AppendLine("")

                ' The NetFlow database gets its own name, address, user and password, built the
                ' same way as the main ones.
                WebConf.AppendLine("  $mysql_flow_db = '" & Core_Base.EscapeString(MyPar.MySQL_DB_Name_NetFlow) & "';")
                WebConf.AppendLine("  $mysql_flow_adr = '" & Core_Base.EscapeString(MyPar.MySQLSrv_NetFlow.Split(";")(0)) & CStr(If(IsNumeric(MyPar.MySQL_Port_NetFlow), ":" & CStr(MyPar.MySQL_Port_NetFlow), "")) & "';")
                WebConf.AppendLine("  $mysql_flow_user = '" & Core_Base.EscapeString(MyPar.MySQL_Login_NetFlow) & "';")
                WebConf.AppendLine("  $mysql_flow_pass = '" & Core_Base.EscapeString(MyPar.MySQL_Pass_NetFlow) & "';")

                WebConf.AppendLine("")
                WebConf.AppendLine("  $UseOhterMySQL_NetFlow = '" & MyPar.UseOhterMySQL_NetFlow & "';")
                ' The allowed login characters are joined with no separator into one escaped
                ' string.
                WebConf.AppendLine("  $CredentialChars = '" & Core_Base.EscapeString(Join(MyPar.CharsToLogin, "")) & "';")

                WebConf.AppendLine("")
                WebConf.AppendLine("  // Translations")
                ' The language cookie overrides $Language only when users may change it. '..', '/'
                ' and '\' are removed from its value before it becomes part of the file name.
                WebConf.AppendLine("  if ((isset($_COOKIE['MikroBILL_WEB_Language'])) && ($UserCanChangeLanguage=='True')){")
                WebConf.AppendLine("    $Language=str_replace(array('..','/','\\'),'',$_COOKIE['MikroBILL_WEB_Language']);")
                WebConf.AppendLine("  }")
                ' Falls back to lng/rus.txt when no file exists for the chosen language.
                WebConf.AppendLine("  $FileName=dirname(__FILE__) . ""/lng/$Language.txt"";")
                WebConf.AppendLine("  if (!file_exists($FileName)) { $FileName=dirname(__FILE__) . ""/lng/rus.txt"";}")
                WebConf.AppendLine("  $file = fopen($FileName, 'r');")
                WebConf.AppendLine("")
                WebConf.AppendLine("  $strings=array();")
                ' Each line of the file, trimmed, becomes one entry of $strings, so an entry's
                ' index is its line number counted from zero. If fopen fails, the array stays
                ' empty.
                WebConf.AppendLine("  if ($file) {")
                WebConf.AppendLine("    while (($line = fgets($file)) !== false) {")
                WebConf.AppendLine("      $strings[]=trim($line);")
                WebConf.AppendLine("    }")
                WebConf.AppendLine("    fclose($file);")
                WebConf.AppendLine("  } ")
                WebConf.AppendLine("")

                ' For the kassa pages the cookie is honored without the $UserCanChangeLanguage
                ' check. The same characters are stripped, and rus.txt is again the fallback.
                WebConf.AppendLine("  if (isset($_COOKIE['MikroBILL_Kassa_Language'])){")
                WebConf.AppendLine("    $Language_Kassa=str_replace(array('..','/','\\'),'',$_COOKIE['MikroBILL_Kassa_Language']);")
                WebConf.AppendLine("  }")
                WebConf.AppendLine("  $FileName=dirname(__FILE__) . ""/kassa/lng/$Language_Kassa.txt"";")
                WebConf.AppendLine("  if (!file_exists($FileName)) { $FileName=dirname(__FILE__) . ""/kassa/lng/rus.txt"";}")
                WebConf.AppendLine("  $file = fopen($FileName, 'r');")
                WebConf.AppendLine("")
                ' $strings_kassa has to be loaded before the IP filter further down, because the
                ' filter's refusal message is entry 334 of this array.
                WebConf.AppendLine("  $strings_kassa=array();")
                WebConf.AppendLine("  if ($file) {")
                WebConf.AppendLine("    while (($line = fgets($file)) !== false) {")
                WebConf.AppendLine("      $strings_kassa[]=trim($line);")
                WebConf.AppendLine("    }")
                WebConf.AppendLine("    fclose($file);")
                WebConf.AppendLine("  } ")
                WebConf.AppendLine("")

                ' mysql.php is included before the admin's block, and that block comes after every
                ' generated setting. Any variable set there therefore overrides the value
                ' generated above.
                WebConf.AppendLine("  include ('mysql.php');")
                WebConf.AppendLine(vbNewLine & "  //Variable values are redefined here. Set them in the ""MySQL and WEB Options"" window.")
                WebConf.AppendLine("  // ----------------")
                ' AdditionalWEBconfig is inserted verbatim as PHP code between the two marker
                ' comments, without escaping.
                Dim stadditionalWEB As String = Core_Base.MyParams.AdditionalWEBconfig
                WebConf.AppendLine(stadditionalWEB)
                WebConf.AppendLine("  // ----------------" & vbNewLine & "  ")

                ' version.php is included after the overrides.
                WebConf.AppendLine("  include ('version.php');")
                WebConf.AppendLine("")
                ' WEBDebug re-enables reporting of all errors except deprecations and turns error
                ' display on, undoing the error_reporting(0) at the top.
                If Core_Base.MyParams.WEBDebug Then
                    WebConf.AppendLine("  error_reporting(E_ALL ^ E_DEPRECATED);" & vbNewLine & "  ini_set('display_errors', '1');")
                End If

                ' $UseWEB is compared with the text 'True'. Any other value, possible only through
                ' the admin's overrides, prints the message from Core_Base.Strings and stops every
                ' page.
                WebConf.AppendLine("  if ($UseWEB<>'True'){echo '<center><font color=""red""> <br><b>" & Core_Base.Strings(1251) & "</b></font>';exit();}")
                WebConf.AppendLine("")

                ' Emitted only when Use_WEB_IP_Filter is on. It fills $WEB_IP_Filter with the
                ' networks of users' addresses and the wl entries, and the generated loop refuses
                ' a client that matches none of them.
                If Core_Base.MyParams.Use_WEB_IP_Filter Then


                    Dim IPFilter As New Text.StringBuilder
                    ' Holds the numeric form of each network already written, so each network
                    ' appears once; IndexOf scans the list linearly.
                    Dim WEB_IP_Filter As New List(Of Long)

                    ' Users and their address entries are walked from last to first, and only
                    ' entries with IsCorrectIP count.
                    For i = Core_Base.UsersArray.Count - 1 To 0 Step -1
                        Dim W_User As User = Core_Base.UsersArray(i)
                        For j = W_User.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim w_ipinfo = W_User.Autorize.IP_MAC(j)
                            If w_ipinfo.IsCorrectIP Then
                                If Not w_ipinfo.IsRangeIP Then
                                    ' IP_HALF_LONG is the value checked against the list. The line
                                    ' itself uses Octets 0 to 2 followed by .0, so a.b.c.77 is
                                    ' written as a.b.c.0.
                                    If WEB_IP_Filter.IndexOf(w_ipinfo.IP_HALF_LONG) < 0 Then
                                        WEB_IP_Filter.Add(w_ipinfo.IP_HALF_LONG)
                                        IPFilter.Append("  $WEB_IP_Filter[] = '" & w_ipinfo.Octets(0) & "." & w_ipinfo.Octets(1) & "." & w_ipinfo.Octets(2) & ".0';" & System.Environment.NewLine)
                                    End If
                                Else
                                    ' A range entry contributes each address in AdditionalIPs2,
                                    ' each cut down to its network base.
                                    For l = w_ipinfo.AdditionalIPs2.Count - 1 To 0 Step -1
                                        ' Mid up to InStrRev keeps everything through the last
                                        ' dot, and a 0 is appended, so 'a.b.c.77' becomes
                                        ' 'a.b.c.0'. A string without a dot yields just '0'.
                                        Dim W_IP_Half = Mid(w_ipinfo.AdditionalIPs2.Item(l), 1, InStrRev(w_ipinfo.AdditionalIPs2.Item(l), ".")) & "0"
                                        ' Results of five characters or fewer, such as that lone
                                        ' '0', are skipped before conversion.
                                        If W_IP_Half.Length > 5 Then
                                            ' ConvertIPtoINT2 gives the numeric form compared
                                            ' against the list, so the same network reached
                                            ' through several users is written once.
                                            Dim w_ip_long = Core_Base.ConvertIPtoINT2(W_IP_Half)
                                            If WEB_IP_Filter.IndexOf(w_ip_long) < 0 Then
                                                WEB_IP_Filter.Add(w_ip_long)
                                                IPFilter.Append("  $WEB_IP_Filter[] = '" & W_IP_Half & "';" & System.Environment.NewLine)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next

                    Next
                    ' The server's own address and both capture-portal addresses are added when
                    ' longer than six characters. They go into wl, not into the numeric list used
                    ' above.
                    If Core_Base.MyParams.Server_IP.Length > 6 Then wl.Add("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(Core_Base.MyParams.Server_IP) & "';")
                    If Core_Base.MyParams.WEB_CapIP.Length > 6 Then wl.Add("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(Core_Base.MyParams.WEB_CapIP) & "';")
                    If Core_Base.MyParams.WEB_CapIP2.Length > 6 Then wl.Add("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(Core_Base.MyParams.WEB_CapIP2) & "';")

                    ' The administrator's white addresses follow the same length rule.
                    For i = 0 To MyPar.WEB_White_Addresses.Count - 1
                        Dim W_IP_Addr = MyPar.WEB_White_Addresses.Item(i)
                        If W_IP_Addr.Length > 6 Then wl.Add("  $WEB_IP_Filter[] = '" & Core_Base.EscapeString(W_IP_Addr) & "';")
                    Next

                    ' The addresses gathered in wl (gateway, server, portal and white-list
                    ' addresses) are written whenever there is at least one of them.
                    If wl.Count > 0 Then
                        IPFilter.AppendLine(Join(wl.ToArray, System.Environment.NewLine))
                    End If

                    ' The generated PHP includes getip.php, reads $LocalIP after it and fills
                    ' $WEB_IP_Filter with the lines built above. ExpandIP2 expands each entry up
                    ' to the same first three octets ending in .255, keeping last octets 1 to 254.
                    ' Entries without '/' are compared address by address with $LocalIP, and
                    ' entries with '/' go to ipCIDRCheck2: for a.b.c.0/24 the mask is ~255, so
                    ' a.b.c.77 matches. With no match, entry 334 of $strings_kassa is printed and
                    ' the script exits.
                    WebConf.AppendLine("  include 'getip.php';" & vbNewLine &
                                       "  " & vbNewLine &
                                       "  $WEB_IP_Filter = array();" & vbNewLine &
                                       IPFilter.ToString.TrimEnd(",") & vbNewLine & vbNewLine & "  $AccessGranted = false;" & vbNewLine & "  foreach ($WEB_IP_Filter as &$IP) {" & vbNewLine & "    $StartIP = $IP;" & vbNewLine & "    $IParr = explode('.',$IP);" & vbNewLine & "    $EndIP = $IParr[0].'.'.$IParr[1].'.'.$IParr[2].'.255';" & vbNewLine & "    $IParr=ExpandIP2($StartIP,$EndIP);" & vbNewLine & "    foreach ($IParr as &$CurIP) {" & vbNewLine & "      if (strpos($IP, '/')===false){" & vbNewLine &
                                       "		if (trim($CurIP)==$LocalIP){$AccessGranted = true; break 2;}" & vbNewLine & "	  } else {" & vbNewLine &
                                       "        if (ipCIDRCheck2($LocalIP, $IP)){$AccessGranted = true; break 2;}" & vbNewLine & "      }" & vbNewLine & "    }" & vbNewLine & "  }" & vbNewLine & vbNewLine &
                                       "  if (!$AccessGranted){" & vbNewLine &
                                       "    // 334 - Подключение с IP: %s запрещено!" & vbNewLine &
                                       "    echo (sprintf($strings_kassa[334],$LocalIP)); exit();" & vbNewLine &
                                       "  }" & vbNewLine & vbNewLine &
                                       "  function ipCIDRCheck2 ($IP, $CIDR) {" & vbNewLine & vbNewLine &
                                       "    try {" & vbNewLine &
                                       "		list ($net, $mask) = explode('/', $CIDR);" & vbNewLine &
                                       "    " & vbNewLine &
                                       "        $ip_net = ip2long ($net);" & vbNewLine &
                                       "        $ip_mask = ~((1 << (32 - $mask)) - 1);" & vbNewLine & vbNewLine &
                                       "        $ip_ip = ip2long ($IP);" & vbNewLine & vbNewLine &
                                       "        $ip_ip_net = $ip_ip & $ip_mask;" & vbNewLine &
                                       "        " & vbNewLine &
                                       "        return ($ip_ip_net == $ip_net);" & vbNewLine & vbNewLine &
                                       "	} catch (Exception $e) {" & vbNewLine &
                                       "	  echo( $e->getMessage());" & vbNewLine &
                                       "	}" & vbNewLine &
                                       "    " & vbNewLine &
                                       "  }" & vbNewLine &
                                       "  " & vbNewLine &
                                       "  function ExpandIP2($start_ip, $end_ip) " & vbNewLine &
                                       "{   " & vbNewLine & vbNewLine &
                                       "    try {" & vbNewLine &
                                       "		$quad1 = explode('.',$start_ip); " & vbNewLine &
                                       "        $quad2 = explode('.',$end_ip); " & vbNewLine &
                                       "        reset ($quad1); " & vbNewLine &
                                       "	" & vbNewLine &
                                       "	    foreach ($quad1 as $k => $v){" & vbNewLine &
                                       "		    $quad1[$k] = intval($v); " & vbNewLine &
                                       "            if ($quad1[$k] < 0 || $quad1[$k] > 255) return array(-2); " & vbNewLine &
                                       "	    }" & vbNewLine & vbNewLine &
                                       "        reset ($quad2); " & vbNewLine &
                                       "        foreach ($quad1 as $k => $v){" & vbNewLine &
                                       "            $quad2[$k] = intval($v); " & vbNewLine &
                                       "            if ($quad2[$k] < 0 || $quad2[$k] > 255) return array(-2); " & vbNewLine &
                                       "        }" & vbNewLine &
                                       "	" & vbNewLine &
                                       "        $startip_long = sprintf(""%u"",ip2long((int)$start_ip)); " & vbNewLine &
                                       "        $endip_long = sprintf(""%u"",ip2long((int)$end_ip)); " & vbNewLine &
                                       "        $ip = array(); " & vbNewLine &
                                       "        $k = 0; " & vbNewLine &
                                       "        for ($i = $startip_long; $i <= $endip_long; $i++) " & vbNewLine &
                                       "        { " & vbNewLine &
                                       "            $temp = long2ip((int)$i); " & vbNewLine &
                                       "            $thisQuad = explode('.',$temp); " & vbNewLine &
                                       "            if ($thisQuad[3] > 0 && $thisQuad[3] < 255) " & vbNewLine &
                                       "                $ip[$k++] = $temp; " & vbNewLine &
                                       "        } " & vbNewLine &
                                       "	" & vbNewLine &
                                       "        return $ip; " & vbNewLine &
                                       "	} catch (Exception $e) {" & vbNewLine &
                                       "	  echo( $e->getMessage());" & vbNewLine &
                                       "	}" & vbNewLine &
                                       "    " & vbNewLine &
                                       "}" & vbNewLine & vbNewLine)
                End If
                ' $CRYPTO_KEY_1 carries MyParams.DB_Key for the PHP side.
                WebConf.AppendLine("  //AES Key")
                WebConf.AppendLine("  $CRYPTO_KEY_1 = '" & MyPar.DB_Key & "';")
                WebConf.AppendLine("")
                ' The connection uses mysql_connect. On failure, die prints two messages from
                ' Core_Base.Strings and mysql_error(), so the catch only handles thrown
                ' exceptions.
                WebConf.AppendLine("  try {")
                WebConf.AppendLine("    $mysql = mysql_connect($mysql_adr,$mysql_user,$mysql_pass) or die(""<center><font color='red'> <br><b>" & Core_Base.Strings(916) & " <br> " & Core_Base.Strings(917) & " </b></font> <br><br><b> "" . mysql_error () . ""</b> "");")
                WebConf.AppendLine("    mysql_select_db($mysql_db, $mysql);")
                ' SET NAMES uses Core_Base.DBCharset, so the PHP connection exchanges text in that
                ' character set.
                WebConf.AppendLine("    mysql_query('SET NAMEs " & Core_Base.DBCharset & ";');")
                WebConf.AppendLine("  } catch (Exception $e) {echo 'MySQL connection error: ',  $e->getMessage(); exit();}")
                WebConf.AppendLine("")
                WebConf.AppendLine("  // Fields")
                ' Loads the main fields whose field_type is below 13, ordered by pos, into four
                ' arrays filled in step; each data_array is split on '||' into an array. isset on
                ' the GUID array then builds $Fields or an empty array.
                WebConf.AppendLine("  $mysqlQueryResult = mysql_query('SELECT * FROM `fields` WHERE `main` = 1 and `field_type` < 13 ORDER BY `pos` ASC;', $mysql);")
                WebConf.AppendLine("  while ($arrRow = mysql_fetch_assoc($mysqlQueryResult)){")
                WebConf.AppendLine("    $field_guids[]=$arrRow['id'];")
                WebConf.AppendLine("    $field_names[]=$arrRow['field_name'];")
                WebConf.AppendLine("    $field_types[]=$arrRow['field_type'];")
                WebConf.AppendLine("    $data_arrays[]=explode('||',$arrRow['data_array']);")
                WebConf.AppendLine("  }")
                WebConf.AppendLine("  if (isset($field_guids)) {")
                WebConf.AppendLine("    $Fields = array('Field_GUID'=>$field_guids, 'Field_Name'=>$field_names, 'Field_Type'=>$field_types, 'ParentArray'=>$data_arrays);")
                WebConf.AppendLine("} else {$Fields = array();}")
                WebConf.AppendLine("")
                ' $WEB_SECRET is the workparams value named WEB_SECRET, or '' when no such row
                ' exists.
                WebConf.AppendLine("  $mysqlQueryResult = mysql_query('SELECT `param_value` FROM `workparams` WHERE `param_name` = \'WEB_SECRET\';', $mysql);")
                WebConf.AppendLine("  if (mysql_num_rows($mysqlQueryResult)>0){")
                WebConf.AppendLine("    $row = mysql_fetch_array($mysqlQueryResult);")
                WebConf.AppendLine("    $WEB_SECRET = $row[0];}else{$WEB_SECRET = '';}")
                WebConf.AppendLine("")
                WebConf.AppendLine("  // " & Core_Base.Strings(911)) 'Кассиры
                ' Enabled cashiers are read into arrays filled in step, one entry per row, and
                ' later combined into $chaisers.
                WebConf.AppendLine("  $mysqlQueryResult = mysql_query('SELECT * FROM `cashiers` WHERE `enabled`=1;', $mysql);")
                WebConf.AppendLine("  while ($arrRow = mysql_fetch_assoc($mysqlQueryResult)){")
                WebConf.AppendLine("    $chaisers_guids[]=$arrRow['guid'];")
                WebConf.AppendLine("    $chaisers_names[]=$arrRow['login'];")
                WebConf.AppendLine("    $chaisers_passwords[]=$arrRow['password'];")
                WebConf.AppendLine("    $chaisers_permissions[]=$arrRow['permission'];")
                WebConf.AppendLine("    $chaisers_groups[]=$arrRow['linked_objects'];")
                WebConf.AppendLine("    $chaisers_fios[]=$arrRow['name'];")
                WebConf.AppendLine("    $availablefrom[]=$arrRow['availablefrom'];")
                WebConf.AppendLine("    $parent_master[]=$arrRow['parent_master'];")
                WebConf.AppendLine("    $parent_net_master[]=$arrRow['parent_net_master'];")
                ' If a row has an access column below 1 and the session belongs to an authorized
                ' cashier with this row's guid, the session's cashier fields are cleared and
                ' chaiserauth is set to false. That cashier is therefore signed out on the next
                ' page that loads config.php. The literal ends with the brace that closes the
                ' while loop opened above.
                WebConf.AppendLine("
    if (isset($arrRow['access'])){
        if ($arrRow['access']<1){
            if ((isset($_SESSION['chaiserauth']))&&(isset($_SESSION['chaiserguid']))){
                if ($_SESSION['chaiserauth']==true){
                    if ($arrRow['guid']==$_SESSION['chaiserguid']){
                        $_SESSION['chaisergroups'] = '';
                        $_SESSION['chaiserfio'] =  '';
                        $_SESSION['chaiserguid'] = '';
                        $_SESSION['parent_master'] = 0;
                        $_SESSION['chaiserauth'] = false;	
                    }
                }
            }
        }
    }
  }
")
                ' isset on the login array picks the combined $chaisers array or an empty one.
                WebConf.AppendLine("  if (isset($chaisers_names)) {")
                WebConf.AppendLine("     $chaisers = array('login'=>$chaisers_names, 'password'=>$chaisers_passwords, 'fio'=>$chaisers_fios, 'permissions'=>$chaisers_permissions, 'groups'=>$chaisers_groups, 'guid'=>$chaisers_guids, 'availablefrom'=>$availablefrom, 'parent_master'=>$parent_master, 'parent_net_master'=>$parent_net_master); ")
                WebConf.AppendLine("  } else {$chaisers = array();}")
                WebConf.AppendLine()
                WebConf.AppendLine()


                ' Names of functions to be added to disable_functions at run time.
                WebConf.AppendLine("  // Disable PHP functions")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'phpinfo';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'system';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'passthru';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'cmd';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'show_source';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'shell_exec';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'exec';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'popen';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'proc_open';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'parse_ini_file';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'goto';")
                WebConf.AppendLine("  $FunctionsToDisable[] = 'touch';")
                WebConf.AppendLine()
                ' Reads the current disable_functions list, removes spaces, splits it on commas,
                ' appends each listed name not yet present and writes the list back with ini_set.
                ' Example: 'exec, system' becomes exec and system, and the missing names are added
                ' after them.
                WebConf.AppendLine("  $Dis_func = explode(',',str_replace(' ','',ini_get('disable_functions')));")
                WebConf.AppendLine("  foreach($FunctionsToDisable as &$FuncName) {")
                WebConf.AppendLine("     if (array_search($FuncName, $Dis_func) === False) {")
                WebConf.AppendLine("         $Dis_func[] = $FuncName;")
                WebConf.AppendLine("     }")
                WebConf.AppendLine("  }")
                WebConf.AppendLine("  ini_set('disable_functions', implode(',',$Dis_func));")
                ' The integrity block is emitted only when IntegrityCheck is on. Its scanner part
                ' also needs EvristicAnaliz, while the failure message below depends only on
                ' IntegrityCheckFiled.
                If Core_Base.MyParams.IntegrityCheck Then

                    If Core_Base.MyParams.EvristicAnaliz Then

                        WebConf.AppendLine("  ")
                        WebConf.AppendLine("  //Integrity check")
                        ' $fn is a list of byte sequences spelled with chr(). A file is deleted
                        ' when its content, lower-cased with spaces removed, contains any of them
                        ' after the first byte.
                        WebConf.AppendLine("  $fn=array(chr(103).chr(111).chr(116).chr(111).chr(32),")
                        WebConf.AppendLine("  			Chr(116).chr(111).chr(117).chr(99).chr(104).chr(40),")
                        WebConf.AppendLine("  			Chr(64).chr(103).chr(111).chr(116).chr(111).chr(32),")
                        WebConf.AppendLine("  			Chr(64).chr(116).chr(111).chr(117).chr(99).chr(104).chr(40),")
                        WebConf.AppendLine("  			Chr(105).chr(110).chr(105).chr(95).chr(115).chr(101).chr(116).chr(40).chr(34).chr(108).chr(111).chr(103).chr(95).chr(101).chr(114).chr(114).chr(111).chr(114).chr(115).chr(34).chr(44).chr(48).chr(41),")
                        WebConf.AppendLine("  			Chr(105).chr(110).chr(105).chr(95).chr(115).chr(101).chr(116).chr(40).chr(34).chr(101).chr(114).chr(114).chr(111).chr(114).chr(95).chr(108).chr(111).chr(103).chr(34).chr(44).chr(110).chr(117).chr(108).chr(108).chr(41),")
                        WebConf.AppendLine("  			Chr(105).chr(110).chr(105).chr(95).chr(115).chr(101).chr(116).chr(40).chr(34).chr(108).chr(111).chr(103).chr(95).chr(101).chr(114).chr(114).chr(111).chr(114).chr(115).chr(34).chr(44).chr(102).chr(97).chr(108).chr(115).chr(101).chr(41));")
                        WebConf.AppendLine("  ")
                        ' $ft pairs each allowed extension with the leading byte signatures its
                        ' files may start with. Entries with array('') accept any content, because
                        ' an empty prefix equals substr(data, 0, 0) for every file.
                        WebConf.AppendLine("  $ft = array(array('htaccess',array('')),")
                        WebConf.AppendLine("              Array('php',array('')),")
                        WebConf.AppendLine("              Array('txt',array('')),")
                        WebConf.AppendLine("              Array('htm',array('')),")
                        WebConf.AppendLine("              Array('html',array('')),")
                        WebConf.AppendLine("              Array('js',array('')),")
                        WebConf.AppendLine("              Array('css',array('')),")
                        WebConf.AppendLine("              Array('ver',array('')),")
                        WebConf.AppendLine("              Array('jpg',array(""\xFF\xD8\xFF\xE0"")),")
                        WebConf.AppendLine("              Array('gif',array(""\x47\x49\x46\x38"")),")
                        WebConf.AppendLine("              Array('ico',array(""\x00\x00\x01\x00"")),")
                        WebConf.AppendLine("              Array('exe',array(""\x4D\x5A"")),")
                        WebConf.AppendLine("              Array('zip',array(""\x50\x4B"")),")
                        WebConf.AppendLine("              Array('rar',array(""\x52\x61\x72\x21\x1A\x07"")),")
                        WebConf.AppendLine("              Array('png',array(""\x89\x50\x4E\x47\x0D\x0A\x1A\x0A"")),")
                        WebConf.AppendLine("              Array('7z',array(""\x37\x7A\xBC\xAF\x27\x1C"")),")
                        WebConf.AppendLine("              Array('tar',array(""\x75\x73\x74\x61\x72"")),")
                        WebConf.AppendLine("              Array('gz',array(""\x1F\x8B"")),")
                        WebConf.AppendLine("              Array('xml',array(""\x3C\x3F\x78\x6D\x6C\x20"")),")
                        WebConf.AppendLine("              Array('svg',array(""\x3C\x3F\x78\x6D\x6C\x20"",""\x3C\x73\x76\x67\x20"")),")
                        WebConf.AppendLine("              Array('woff',array(""\x77\x4F\x46\x46\x00"")),")
                        WebConf.AppendLine("              Array('woff2',array(""\x77\x4F\x46\x32\x00"")),")
                        WebConf.AppendLine("              Array('ttf',array(""\x00\x01\x00\x00\x00"")),")
                        WebConf.AppendLine("              );")
                        WebConf.AppendLine("  ")
                        ' Raises the run-time limit for every request while this block is present,
                        ' since the call sits outside the refresh test.
                        WebConf.AppendLine("  set_time_limit(999);")
                        WebConf.AppendLine("  ")
                        ' The scan is considered only when workparams holds INTEGRITY_REFRESH =
                        ' '1', which the program sets each time it writes this config.
                        WebConf.AppendLine("  $mysqlQueryResult = mysql_query('SELECT * FROM `workparams` WHERE `param_name`=""INTEGRITY_REFRESH"" and `param_value` = ""1"";', $mysql);")
                        WebConf.AppendLine("  if (mysql_num_rows($mysqlQueryResult)>0){")
                        ' The flag is reset to '0' first, so a refresh is used up by the first
                        ' request that reaches this point, whether or not that request then scans.
                        WebConf.AppendLine("    mysql_query(""INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('INTEGRITY_REFRESH', '0') ON DUPLICATE KEY UPDATE `param_name` = 'INTEGRITY_REFRESH', `param_value` = '0';"", $mysql);")
                        ' The scan starts only from requests whose call stack contains a file path
                        ' with one of these names after its first character.
                        WebConf.AppendLine("    $PayScripts=array('clickuz','easypay','gorod74','modulbank','onpay','osmp','pay2','pay3',")
                        WebConf.AppendLine("    'payeer','payhub','payme','payplug','privat24','prodamus','robokassa','sbrf','tinkoff',")
                        WebConf.AppendLine("    'vivawallet','yakassa','yamoney','liqpay','functions');")
                        WebConf.AppendLine("  ")
                        ' $FunctionsToDisable2 lists text that image files must not contain;
                        ' read_folder applies it to image extensions only.
                        WebConf.AppendLine("    $trace=debug_backtrace();" & vbNewLine & vbNewLine &
                                           "    $FunctionsToDisable2[] = '$_SERVER';" & vbNewLine &
                                           "	$FunctionsToDisable2[] = 'phpinfo';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'passthru';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'cmd';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'show_source';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'shell_exec';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'exec';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'popen';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'proc_open';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'parse_ini_file';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'goto';" & vbNewLine &
                                           "    $FunctionsToDisable2[] = 'touch';" & vbNewLine & vbNewLine)
                        WebConf.AppendLine("  ")
                        ' Each stack frame's 'file' entry is checked against $PayScripts. On the
                        ' first match read_folder('./') scans the current folder, and break 3
                        ' leaves all three loops, so at most one scan runs per request.
                        WebConf.AppendLine("    foreach($trace AS $f) {")
                        WebConf.AppendLine("  ")
                        WebConf.AppendLine("      foreach($f as $k => $v) {")
                        WebConf.AppendLine("  	    if ($k == 'file') {")
                        WebConf.AppendLine("  ")
                        WebConf.AppendLine("  		  foreach($PayScripts as &$ScriptName) {")
                        WebConf.AppendLine("  			  if (strpos(strtolower($v),$ScriptName) > 0) {")
                        WebConf.AppendLine("  				  read_folder('./');")
                        WebConf.AppendLine("  				  break 3;")
                        WebConf.AppendLine("  			  }")
                        WebConf.AppendLine("  		  }")
                        WebConf.AppendLine("  ")
                        WebConf.AppendLine("  	    }")
                        WebConf.AppendLine("      }")
                        WebConf.AppendLine("    }")
                        WebConf.AppendLine("  }")
                        WebConf.AppendLine("  ")
                        WebConf.AppendLine("  ")
                        ' read_folder walks $folder recursively, skipping '.' and '..', and reads
                        ' the shared tables through global.
                        WebConf.AppendLine("  function read_folder($folder) {")
                        WebConf.AppendLine("    global $fn, $ft, $FunctionsToDisable2;")
                        WebConf.AppendLine("    $files = scandir($folder);")
                        WebConf.AppendLine("    foreach($files as $file) {")
                        WebConf.AppendLine("      If ($file == '.' || $file == '..') continue;")
                        WebConf.AppendLine("      $fullfilename = $folder . '/' . $file;")
                        WebConf.AppendLine("      If (is_dir($fullfilename)) {")
                        WebConf.AppendLine("        read_folder($fullfilename);}")
                        WebConf.AppendLine("      else {")
                        ' For each file, a match of any $fn entry logs and deletes it. The
                        ' extension must also be listed in $ft and the first bytes must equal one
                        ' of its signatures; otherwise the file is logged and deleted. Files that
                        ' pass and have an image extension are also deleted when their raw content
                        ' contains any $FunctionsToDisable2 entry after the first byte. Example: a
                        ' .json file is removed because json is not in $ft.
                        WebConf.AppendLine("
			$FileDataBinary=file_get_contents($fullfilename);
			$FileData= str_replace(' ','',strtolower($FileDataBinary));
			$ext = strtolower(pathinfo($fullfilename, PATHINFO_EXTENSION));

        	foreach($fn as &$s) {
                if (strpos($FileData,$s) > 0) {LogIntegrity($fullfilename);unlink($fullfilename);break;}
            }

			$ExtFinded = false;
			$HeaderFinded = false;
			foreach ($ft as &$f) {
				
				if ($f[0]==$ext){
					$ExtFinded = true;
					
					foreach ($f[1] as &$h) {
						if ($h==substr($FileDataBinary, 0, strlen($h))){$HeaderFinded = true;}
					}
						
				}
			}
			
			if ((!$ExtFinded)||(!$HeaderFinded)){
				LogIntegrity($fullfilename);unlink($fullfilename);
			} else {
				if (($ext=='jpg')||($ext=='gif')||($ext=='ico')||($ext=='png')||($ext=='svg')){
					foreach($FunctionsToDisable2 as &$FTD) {
						if (strpos($FileDataBinary,$FTD) > 0) {LogIntegrity($fullfilename);unlink($fullfilename);break;}
					}
				}
			}
")
                        WebConf.AppendLine("      }")
                        WebConf.AppendLine("    }")
                        WebConf.AppendLine("  }")
                        WebConf.AppendLine("  ")
                        ' LogIntegrity appends the current date and time and the deleted file's
                        ' name to IntegrityCheck.txt in the current folder.
                        WebConf.AppendLine("  function LogIntegrity($FileName) {")
                        WebConf.AppendLine("    $fp = fopen('IntegrityCheck.txt', 'a');")
                        WebConf.AppendLine("    fputs($fp, ""\n\nDate = "".date('d.m.y H:i:s').""\n"");")
                        WebConf.AppendLine("    fputs($fp, 'Deleted file:   '. $FileName .""\n"");")
                        WebConf.AppendLine("  }")
                    End If

                    ' When Core_Base.IntegrityCheckFiled is set, every page that includes
                    ' config.php prints the failure text and stops.
                    If Core_Base.IntegrityCheckFiled Then
                        WebConf.AppendLine("  ")
                        WebConf.AppendLine(" echo ('Integrity check failed!');")
                        WebConf.AppendLine(" exit();")
                    End If
                End If

                ' The closing tag is appended without a line break, so no trailing newline follows
                ' it in config.php.
                WebConf.Append("?>")


                ' Only the local alias is cleared; Core_Base.MyParams itself stays in use below.
                MyPar = Nothing
                ' Sets INTEGRITY_REFRESH to '1' through Core_Base.AddToSQLStack. This is the value
                ' the generated script checks and then resets to '0', so each new config arms one
                ' scan.
                Core_Base.AddToSQLStack("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('INTEGRITY_REFRESH', '1') ON DUPLICATE KEY UPDATE `param_name` = 'INTEGRITY_REFRESH', `param_value` = '1';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                ' The whole script is written to the temp file without a byte-order mark. A
                ' failure is logged and counted, and publishing below then works with whatever
                ' temp file exists.
                Try
                    Dim UTF8wB As New Text.UTF8Encoding(False)
                    Using WEBConf_tmp As New IO.StreamWriter(ConfWEB_tmp, False, encoding:=UTF8wB)
                        WEBConf_tmp.Write(WebConf.ToString)
                        WEBConf_tmp.Close()
                    End Using
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                    Core_Base.WriteConfigErrorsCounter += 1
                End Try
                ' Trimmed once before the loop, so both attempts see the same path.
                Path2Host = Path2Host.Trim

                ' Allows one retry: the first failure caught by the loop's Catch runs the body
                ' again, and the second one exits.
                Dim RetryOnce As Boolean = True
                Do
                    Try


                        ' Direct mode copies the temp files into the site folder, overwriting the
                        ' live ones.
                        If ConfigPathType = ConfigPathTypeInfo.Direct Then
                            Try
                                ' The config is copied first. Any copy failure in this group sets
                                ' SaveWEBConfError and skips the remaining copies of the group.
                                IO.File.Copy(ConfWEB_tmp, ConfWEB, True)
                                ' The portal plugin file is copied only when this run wrote it
                                ' successfully. The kassa plugin and robots.txt need only an
                                ' existing temp file.
                                If plugin_initPHP_File_Write_Error = False Then
                                    If IO.File.Exists(plugin_initPHP_File) Then
                                        IO.File.Copy(plugin_initPHP_File, plugin_initPHP_File_MainWEB, True)
                                    End If
                                End If
                                If IO.File.Exists(plugin_initPHPkassa_File) Then
                                    IO.File.Copy(plugin_initPHPkassa_File, plugin_initPHPkassa_File_KassaWEB, True)
                                End If

                                If plugin_Robots_File.Length > 0 Then
                                    If IO.File.Exists(plugin_Robots_File) Then
                                        IO.File.Copy(plugin_Robots_File, plugin_Robots_File_WEB, True)
                                    End If
                                End If

                                ' Reached only when every copy above succeeded.
                                Core_Base.MyParams.SaveWEBConfError = False
                            Catch ex As Exception
                                Core_Base.MyParams.SaveWEBConfError = True
                                Core_Base.ErrorToLog(ex, "", True, False, False)
                            End Try
                            ' web.ver in the site root decides WEB_OLD_ALLERT. Its first line must
                            ' be numeric and equal to 3 to clear the alert; a missing file, a
                            ' non-numeric line or any other number sets it.
                            Try
                                If IO.File.Exists(Core_Base.PreparePath(Path2Host & "\web.ver")) Then
                                    ' ReadAllLines(...)(0) throws on an empty file. The Catch logs
                                    ' it, and WEB_OLD_ALLERT keeps its previous value.
                                    Dim WebVersion = IO.File.ReadAllLines(Core_Base.PreparePath(Path2Host & "\web.ver"))(0)
                                    Core_Base.FullLog("Finded WEB version: '" & WebVersion & "'.")
                                    If Not IsNothing(WebVersion) Then
                                        If IsNumeric(WebVersion) Then
                                            If CInt(WebVersion) <> 3 Then
                                                Core_Base.MyParams.WEB_OLD_ALLERT = True
                                            Else
                                                Core_Base.MyParams.WEB_OLD_ALLERT = False
                                            End If
                                        Else
                                            Core_Base.MyParams.WEB_OLD_ALLERT = True
                                        End If
                                    Else
                                        Core_Base.MyParams.WEB_OLD_ALLERT = True
                                    End If
                                Else
                                    Core_Base.MyParams.WEB_OLD_ALLERT = True
                                End If

                            Catch ex As Exception
                                Core_Base.ErrorToLog(ex, "", True, False, False)
                            End Try

                            ' Rebuilds Core_Base.WEBLanguages from the *.txt files in lng, using
                            ' each file name without its extension. The list is cleared only when
                            ' the folder exists, and errors here are ignored.
                            Try
                                If IO.Directory.Exists(Core_Base.PreparePath(Path2Host & "\lng\")) Then
                                    Dim AllFolders As New List(Of String)
                                    AllFolders.AddRange(IO.Directory.GetFiles(Core_Base.PreparePath(Path2Host & "\lng\"), "*.txt"))

                                    Core_Base.WEBLanguages.Clear()
                                    For Each foldername In AllFolders
                                        foldername = IO.Path.GetFileName(foldername)
                                        foldername = IO.Path.GetFileNameWithoutExtension(foldername)
                                        ' rus, eng, ukr and hay are left out, compared
                                        ' case-insensitively, so 'deu.txt' would add 'deu'. The
                                        ' FTP and SFTP branches below leave out only rus and eng.
                                        If foldername.ToLower() <> "rus" And foldername.ToLower() <> "eng" And foldername.ToLower() <> "ukr" And foldername.ToLower() <> "hay" Then Core_Base.WEBLanguages.Add(foldername)
                                    Next
                                End If
                            Catch ex As Exception

                            End Try
                        ElseIf ConfigPathType = ConfigPathTypeInfo.FTP Then
                            Dim FTPRootDir As String = ""
                            If Not Path2Host.ToUpper.Contains("FTP://") Then Path2Host = "ftp://" & Path2Host

                            Dim WSecondPath = Mid(Path2Host, 7)
                            Dim slashpos = InStr(WSecondPath, "/")
                            If slashpos > 0 Then FTPRootDir = Mid(WSecondPath, slashpos + 1).Trim.TrimEnd("/")
                            Dim FTP_Path = ""
                            If FTPRootDir.Length > 0 Then
                                FTP_Path = Path2Host.Replace(FTPRootDir, "")
                            Else
                                FTP_Path = Path2Host
                            End If

                            Dim W_FTPclient As FTPclient = Nothing

                            Try
                                ' The client gets the server address and the chosen login, and
                                ' config.php is uploaded under the root with the passive-mode
                                ' setting. A failure here skips the remaining uploads and sets the
                                ' error state in the Catch.
                                W_FTPclient = New FTPclient(FTP_Path, FTP_Login, FTP_Password)
                                W_FTPclient.Upload(ConfWEB_tmp.TrimEnd("/"), FTPRootDir & "/config.php", Core_Base.MyParams.WEB_FTP_PassiveMode)

                                ' The plugin and robots uploads each have their own Try with an
                                ' empty Catch, so a failure there neither stops the run nor is
                                ' logged.
                                Try
                                    If Not plugin_initPHP_File_Write_Error Then
                                        If IO.File.Exists(plugin_initPHP_File) Then
                                            W_FTPclient.Upload(plugin_initPHP_File.TrimEnd("/"), FTPRootDir & "/plugin_init.php", Core_Base.MyParams.WEB_FTP_PassiveMode)
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                                Try
                                    If plugin_Robots_File.Length > 0 Then
                                        If IO.File.Exists(plugin_Robots_File) Then
                                            W_FTPclient.Upload(plugin_Robots_File.TrimEnd("/"), FTPRootDir & "/robots.txt", Core_Base.MyParams.WEB_FTP_PassiveMode)
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try

                                ' MyError takes the client's ErrText after the main uploads; the
                                ' kassa plugin upload that follows is not reflected in it.
                                Me.MyError = W_FTPclient.ErrText
                                Try
                                    If IO.File.Exists(plugin_initPHPkassa_File) Then W_FTPclient.Upload(plugin_initPHPkassa_File.TrimEnd("/"), FTPRootDir & "/kassa/plugin_init.php", Core_Base.MyParams.WEB_FTP_PassiveMode)
                                Catch ex As Exception

                                End Try
                                ' Cleared once the uploads above have returned without an
                                ' exception.
                                Core_Base.MyParams.SaveWEBConfError = False
                            Catch ex As Exception
                                Me.MyError = ex.Message
                                Core_Base.MyParams.SaveWEBConfError = True
                                Core_Base.ErrorToLog(ex, "", False, False, False)
                            End Try

                            ' The local web.ver copy is deleted before downloading, so an old copy
                            ' cannot stand in for the site's current file.
                            Try
                                If IO.File.Exists(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver")) Then
                                    IO.File.Delete(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver"))
                                End If
                            Catch ex As Exception

                            End Try
                            Try
                                ' If the download fails, no local web.ver exists, and the check
                                ' below sets WEB_OLD_ALLERT.
                                W_FTPclient.Download(FTPRootDir & "/web.ver", Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver"), True)
                            Catch ex As Exception
                            End Try

                            Dim AllFolders As List(Of String) = Nothing
                            Try
                                ' WEBLanguages is replaced only when the listing call returns; an
                                ' exception leaves the previous list.
                                AllFolders = W_FTPclient.ListDirectory(FTPRootDir & "/lng/")
                                Core_Base.WEBLanguages.Clear()
                                If Not IsNothing(AllFolders) Then
                                    For Each foldername In AllFolders
                                        foldername = IO.Path.GetFileNameWithoutExtension(foldername)
                                        ' Only rus and eng are excluded here, by name without
                                        ' extension.
                                        If foldername.ToLower() <> "rus" And foldername.ToLower() <> "eng" Then Core_Base.WEBLanguages.Add(foldername)
                                    Next
                                End If
                            Catch ex As Exception
                            End Try

                            ' The same version rule as the direct branch, applied to the
                            ' downloaded copy in ConfPath.
                            Try
                                If IO.File.Exists(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver")) Then
                                    Dim WebVersion = IO.File.ReadAllLines(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver"))(0)
                                    Core_Base.FullLog("Finded WEB version: '" & WebVersion & "'.")
                                    If Not IsNothing(WebVersion) Then
                                        If IsNumeric(WebVersion) Then
                                            If CInt(WebVersion) <> 3 Then
                                                Core_Base.MyParams.WEB_OLD_ALLERT = True
                                            Else
                                                Core_Base.MyParams.WEB_OLD_ALLERT = False
                                            End If
                                        Else
                                            Core_Base.MyParams.WEB_OLD_ALLERT = True
                                        End If
                                    Else
                                        Core_Base.MyParams.WEB_OLD_ALLERT = True
                                    End If
                                Else
                                    Core_Base.MyParams.WEB_OLD_ALLERT = True
                                End If
                            Catch ex As Exception
                                Core_Base.ErrorToLog(ex, "", True, False, False)
                            End Try

                        Else
                            'SFTP
                            If Not Path2Host.ToUpper.Contains("SFTP://") Then Path2Host = "sftp://" & Path2Host
                            ' SFTP mode: the error flag is cleared before connecting. A failure to
                            ' connect, change directory or upload config.php is not caught inside
                            ' this branch; it reaches the loop's Catch, which sets the flag again
                            ' and retries once.
                            Core_Base.MyParams.SaveWEBConfError = False

                            Dim WSecondPath = Mid(Path2Host, 8)
                            Dim slashpos = InStr(WSecondPath, "/")
                            Dim sFTPRootDir As String = ""
                            Dim sFTPip As String = ""

                            If slashpos > 0 Then
                                sFTPip = Mid(Path2Host, 8, slashpos - 1)
                                sFTPRootDir = Mid(WSecondPath, slashpos).Trim.TrimEnd("/")
                            Else
                                sFTPip = Mid(Path2Host, 8)
                            End If
                            ' 22 is the standard SSH port, used unless the host part carries a
                            ' numeric ':port'. 'host:2222' gives host 'host' and port 2222, while
                            ' a non-numeric suffix leaves both unchanged.
                            Dim sFTP_Port As Integer = 22

                            Dim W_sFTP_Parts = sFTPip.Split(":")
                            If W_sFTP_Parts.Length > 1 Then
                                If IsNumeric(W_sFTP_Parts(1)) Then
                                    sFTP_Port = CInt(W_sFTP_Parts(1))
                                    sFTPip = W_sFTP_Parts(0)
                                End If
                            End If

                            If sFTPRootDir.Trim.Length > 1 Then SFTPFolder = sFTPRootDir

                            ' The Using block disposes the SFTP client at its end, even when an
                            ' upload throws.
                            Using SFTP As New Renci.SshNet.SftpClient(sFTPip, sFTP_Port, FTP_Login, FTP_Password)
                                SFTP.Connect()
                                ' All later uploads use names relative to the working directory,
                                ' so this change must come first.
                                SFTP.ChangeDirectory(SFTPFolder)
                                ' config.php is uploaded from the temp file without an inner Try.
                                Using ConfigPHPfile As New IO.FileStream(ConfWEB_tmp.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                    SFTP.UploadFile(ConfigPHPfile, "config.php")
                                End Using

                                Try
                                    ' With robots disabled the path is empty, and File.Exists
                                    ' returns False for it, so nothing is uploaded.
                                    If IO.File.Exists(plugin_Robots_File) Then
                                        Using ConfigPHPfile As New IO.FileStream(plugin_Robots_File.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                            SFTP.UploadFile(ConfigPHPfile, "robots.txt")
                                        End Using
                                    End If
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex, "", False, False, False)
                                End Try

                                Try
                                    ' The same rule as elsewhere: the portal plugin file is
                                    ' uploaded only if this run wrote it.
                                    If Not plugin_initPHP_File_Write_Error Then
                                        If IO.File.Exists(plugin_initPHP_File) Then
                                            Using plugin_initFile As New IO.FileStream(plugin_initPHP_File.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                                SFTP.UploadFile(plugin_initFile, "plugin_init.php")
                                            End Using
                                        End If
                                    End If
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex, "", False, False, False)
                                End Try
                                Try
                                    ' The kassa plugin goes into the kassa subfolder, and the
                                    ' working directory stays there until the web.ver step changes
                                    ' back.
                                    SFTP.ChangeDirectory(SFTPFolder & "/kassa")
                                    If IO.File.Exists(plugin_initPHPkassa_File) Then
                                        Using plugin_initfileKassa As New IO.FileStream(plugin_initPHPkassa_File.TrimEnd("/"), IO.FileMode.Open, IO.FileAccess.ReadWrite)
                                            SFTP.UploadFile(plugin_initfileKassa, "plugin_init.php")
                                        End Using
                                    End If
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex, "", False, False, False)
                                End Try

                                Try
                                    ' Deleting the local copy first keeps an old file from
                                    ' standing in for the site's current one.
                                    If IO.File.Exists(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver")) Then
                                        IO.File.Delete(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver"))
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    ' Back to the site root, since the previous step left the
                                    ' kassa folder as the working directory.
                                    SFTP.ChangeDirectory(SFTPFolder)
                                    ' File.Create makes an empty local file before the download,
                                    ' so a failed download leaves an empty web.ver.
                                    ' ReadAllLines(...)(0) then throws in the check below, which
                                    ' logs it and keeps the previous WEB_OLD_ALLERT.
                                    Using webverfile As System.IO.FileStream = System.IO.File.Create(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver"))
                                        SFTP.DownloadFile("web.ver", webverfile)
                                    End Using
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex, "", True, False, False)
                                End Try

                                Dim AllFolders As List(Of Renci.SshNet.Sftp.SftpFile) = Nothing
                                Try
                                    ' WEBLanguages is rebuilt only when the remote lng folder
                                    ' exists.
                                    If SFTP.Exists(SFTPFolder & "/lng/") Then
                                        SFTP.ChangeDirectory(SFTPFolder & "/lng/")
                                        AllFolders = SFTP.ListDirectory(SFTPFolder & "/lng/")
                                        Core_Base.WEBLanguages.Clear()
                                        If Not IsNothing(AllFolders) Then
                                            For Each foldername In AllFolders
                                                ' Names are lower-cased and dots are trimmed from
                                                ' both ends, so '.' and '..' become empty and are
                                                ' skipped by the length test, while 'DEU.txt' gives
                                                ' 'deu'.
                                                Dim LanguageName = IO.Path.GetFileNameWithoutExtension(foldername.Name.Trim("."c).ToLower)
                                                If LanguageName.Length > 0 Then
                                                    If LanguageName <> "rus" And LanguageName <> "eng" Then Core_Base.WEBLanguages.Add(LanguageName)
                                                End If
                                            Next
                                        End If
                                    End If
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex, "", True, False, False)
                                End Try

                                Try
                                    ' The same version rule as the other branches, applied to the
                                    ' downloaded file.
                                    If IO.File.Exists(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver")) Then
                                        Dim WebVersion = IO.File.ReadAllLines(Core_Base.PreparePath(Core_Base.ConfPath & "\web.ver"))(0)
                                        If Not IsNothing(WebVersion) Then
                                            If IsNumeric(WebVersion) Then
                                                If CInt(WebVersion) <> 3 Then
                                                    Core_Base.MyParams.WEB_OLD_ALLERT = True
                                                Else
                                                    Core_Base.MyParams.WEB_OLD_ALLERT = False
                                                End If
                                            Else
                                                Core_Base.MyParams.WEB_OLD_ALLERT = True
                                            End If
                                        Else
                                            Core_Base.MyParams.WEB_OLD_ALLERT = True
                                        End If
                                    Else
                                        Core_Base.MyParams.WEB_OLD_ALLERT = True
                                    End If

                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex, "", True, False, False)
                                End Try
                            End Using

                        End If
                        ' Leaves the loop after a completed attempt, whatever the inner steps
                        ' logged.
                        Exit Do
                    Catch ex As Exception
                        ' An error that escapes a branch is counted, flagged, stored in MyError
                        ' and logged.
                        Core_Base.WriteConfigErrorsCounter += 1
                        Core_Base.MyParams.SaveWEBConfError = True
                        MyError = ex.Message
                        Core_Base.ErrorToLog(ex, "", True, False, False)
                        ' The first such failure repeats the whole branch once; the second one
                        ' ends the loop.
                        If RetryOnce Then
                            RetryOnce = False
                            Continue Do
                        End If
                        Exit Do
                    End Try
                Loop
                Try
                    ' Only the config temp file is removed. The plugin and robots temp files stay
                    ' in ConfPath and are overwritten on the next run.
                    IO.File.Delete(ConfWEB_tmp)
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Try
            ' When ServiceBG_Core.SVCc exists, NeedToResend_Activation is set after every run,
            ' whether or not anything was published.
            If Not IsNothing(ServiceBG_Core.SVCc) Then
                Core_Base.NeedToResend_Activation = True
            End If
        Catch ex As Exception
        End Try

        Try
            ' Applies when IntegrityCheck is on, JsonConversionExtensions.IsNewYearTime(False)
            ' returns True and more than three write errors have been counted. In that case,
            ' direct mode stops the Apache service through Core_Unix.WinShell, and in every mode a
            ' mail with text from Core_Base.Strings is sent to MailInfo.SrvAcc.
            If Core_Base.MyParams.IntegrityCheck Then
                If JsonConversionExtensions.IsNewYearTime(False) Then
                    If Core_Base.WriteConfigErrorsCounter > 3 Then
                        If ConfigPathType = ConfigPathTypeInfo.Direct Then
                            Core_Unix.WinShell("NET STOP Apache", vbHide, False, -1)
                        End If
                        Dim mailer As New Mail(Core_Base.MyParams.MailInfo.SrvAcc, Core_Base.Strings(1799), Nothing)
                        mailer.SendMail()
                    End If
                End If
            End If
            ' The error counter is cleared at the end of every run, unless an exception is raised
            ' earlier in this block.
            Core_Base.WriteConfigErrorsCounter = 0
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        Finally
            ' Runs on every path after the re-entry test. It clears the busy flag and sets the
            ' event that another caller may be waiting on in its WaitOne.
            Core_Base.NowWritingConfig = False
            Core_Base.Event_WriteWEBconf.Set()
        End Try


    End Sub

End Class
End Namespace
