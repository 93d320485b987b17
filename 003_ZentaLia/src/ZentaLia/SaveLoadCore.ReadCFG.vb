' Saves and reads the program configuration held in Core_Base.MyParams. SaveCFG stamps the save
' time and passes every flag to WaitSaveCFG, unless saving is switched off and no external file is
' given. ReadCFG tries a ranked list of candidate XML files: the chosen file, its temporary and
' backup copies, today's dated backup and the newest dated backups. It keeps the first one that
' loads, then fills the shared lists section by section through the SLC2 parsers. Each section is
' gated by an ImportOptions entry; a normal read empties the list first, while an import merges
' into it, skipping equal items and drawing fresh GUIDs on clashes. It then takes clients from the
' file or the database, applies migrations keyed to the file's version attributes, rebuilds router
' objects and starts background threads, resetting the shared Ver to 999 on each normal exit.
Imports System.Management
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports System.IO
Imports System.Threading
Imports Renci.SshNet
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Security
Imports Newtonsoft.Json
Imports System.Drawing.Imaging

Namespace ZentaLia
    Partial Friend Class SaveLoadCore
        ''' <summary>
        ''' Starts a save. With ExtFile given, Global_Conf is pointed at that file and both
        ''' GLOBAL_NO_SAVE checks are skipped, so a write to an external file still goes ahead while
        ''' saving is switched off. Without ExtFile, ExitAfterSave first marks ExitInitialized.
        ''' Then, when GLOBAL_NO_SAVE is set, the process ends with exit code 9 if an exit was asked
        ''' for, or the call simply returns. All five arguments reach WaitSaveCFG unchanged. Any
        ''' exception is logged and not rethrown, so callers never see a failed save as an
        ''' exception.
        ''' </summary>
        Public Sub SaveCFG(Optional ForceUpd As Boolean = False, Optional ExitAfterSave As Boolean = False, Optional RestartAfterSave As Boolean = False, Optional StopServiceAfterExit As Boolean = False, Optional ExtFile As String = "")
            Try
                If ExtFile.Length > 0 Then
                    Global_Conf = ExtFile
                Else
                    ' ExitInitialized is raised before the no-save checks, so it is set even on
                    ' the path that ends the process or returns early.
                    If ExitAfterSave = True Then
                        ExitInitialized = True
                    End If
                    ' With saving off and an exit asked for, the process ends here with code 9.
                    ' The plain return on the next line would otherwise skip the exit request
                    ' entirely.
                    If ExitAfterSave = True And GLOBAL_NO_SAVE Then Environment.Exit(9)
                    If GLOBAL_NO_SAVE Then Exit Sub
                End If

                ' LastSaveCFGTime is stamped before WaitSaveCFG runs, so it records when the save
                ' was requested, even if the write later throws.
                LastSaveCFGTime = Now

                WaitSaveCFG(ForceUpd, ExitAfterSave, RestartAfterSave, StopServiceAfterExit, ExtFile)

            Catch ex As Exception
    			' Every failure inside SaveCFG, including one raised by WaitSaveCFG, ends up here
    			' and is only logged.
    			ErrorToLog(ex, "", False, False, False)
    		End Try
        End Sub

        ''' <summary>
        ''' Loads the configuration into Core_Base.MyParams. Conf names a file to read instead of
        ''' the default. IsImport merges into current data, renaming clashing client names and
        ''' logins and redrawing clashing GUIDs. Opt limits the sections touched, and Nothing means
        ''' all. OnlyParams stops after settings and cashiers. OnlyConfLoad stops before the
        ''' database and clients. OnlyConfig keeps the clients already in memory. FullRead keeps
        ''' clients from being taken from the database. CIND, when given, receives the GUIDs of
        ''' imported tariffs and groups, and of each imported client's tariff and group, in its
        ''' CashierGroups list.
        ''' </summary>
        Friend Sub ReadCFG(Optional Conf As String = "", Optional IsImport As Boolean = False, Optional Opt As List(Of ImportOptions) = Nothing, Optional FullRead As Boolean = False, Optional OnlyConfig As Boolean = False, Optional OnlyParams As Boolean = False, Optional OnlyConfLoad As Boolean = False, Optional CIND As Settings.CashierInfo = Nothing)
            ' 999 stands for a file without a CFGVersion2 attribute. Every "Prg_ver < N" migration
            ' below is then skipped, and near the end the "= 999" case runs CheckAdminCashiers.
            Dim Prg_ver As Integer = 999
            Dim Prg_verString As String = ""
            ' Ver is shared state that many section readers compare against. It stays 0 until a
            ' numeric CFGVersion is parsed, and it is set back to 999 on each normal exit of this
            ' method.
            Ver = 0
            Dim FirstTar As Settings.TarifInfo
            Dim Fill_Dhcp As BG_FILL_DHCP
            Dim Fill_Dhcp_Trds As Thread
            ' A local alias of Core_Base.MyParams. Later lines use both names for the same object,
            ' and clearing this alias near the end leaves Core_Base.MyParams untouched.
            Dim MyParams As Settings = Core_Base.MyParams
            ' With no options given, Opt is filled with every ImportOptions value. Every
            ' "Opt.IndexOf(...) > -1" gate below then passes, and the read covers all sections.
            If IsNothing(Opt) Then
                Opt = New List(Of ImportOptions)
                Opt.AddRange(CType([Enum].GetValues(GetType(ImportOptions)), IEnumerable(Of ImportOptions)))
            End If

            ' ConfPath must exist before files in it are probed, the Backup directory is renamed
            ' or a dated backup is listed.
            If Directory.Exists(ConfPath) = False Then Directory.CreateDirectory(ConfPath)

            Dim Timer = Now
            Dim Timer2 As Date

            MyParams.RefreshClientsLanBuffer = True
            Core_Base.MyParams.FirstLimitsCalculated = False

            ' FullRead sets DB_To_Money_initialized here. It also takes part in the UsersFromDB
            ' test further down, where it forces clients to come from the file.
            If FullRead Then MyParams.DB_To_Money_initialized = True
            ' Only an import sets the two full-write flags. A normal read leaves them as they were
            ' before the call.
            If IsImport Then
                FullWriteDBusers = True
                OnThisRunFullWriteToDB = True
            End If
            ' SMS sending stays off for the whole read. It is switched back on only after clients,
            ' services and routers are in place near the end. An exception that leaves ReadCFG
            ' early leaves it off.
            MyParams.NoSendSMS = True

            ' Global_Conf takes Conf even when Conf is empty, so after a default read it holds an
            ' empty string.
            Global_Conf = Conf


            ' File choice: the default XML file in ConfPath, replaced by ConfName when one is set,
            ' replaced in turn by Conf when it is longer than 3 characters. A Conf of 1 to 3
            ' characters keeps the default file. Being non-empty, it still turns off every backup
            ' fallback below.
            Dim ConfFile As String = PreparePath(ConfPath & "\MikroBILL.xml")
            If ConfName.Length > 0 Then ConfFile = PreparePath(ConfPath & "\" & ConfName)
            If Conf.Length > 3 Then ConfFile = Conf

            MyParams.ConfFile = ConfFile

            Timer2 = Now
            ' IncorrectLoad reflects only whether a save.mb file exists in ConfPath at the moment
            ' of reading.
            Core_Base.MyParams.IncorrectLoad = File.Exists(PreparePath(ConfPath & "\save.mb"))


            ' The temporary copy normally sits beside the default file. With a ConfName of 4 or
            ' more characters it is ConfName plus "_tmp", used as given rather than joined to
            ' ConfPath.
            Dim ConfFileTemp As String = If(ConfName.Length < 4, PreparePath(ConfPath & "\MikroBILL.xml_tmp"), ConfName & "_tmp")
            Dim ConfFileBackup As String = PreparePath(ConfPath & "\MikroBILL.backup")
            ' Today's dated backup is named from the day, month and year joined by dots, with no
            ' leading zeros, plus ".xml", inside ConfPath's Backup directory.
            Dim TodayBackup As String = PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & ".xml")

            ' Candidates in the order they are tried: the chosen file first. Then, only for a
            ' default read (Conf empty), come the temporary copy, the backup copy, today's dated
            ' backup and the newest files in the Backup directory. Only files that exist at this
            ' moment are listed.
            Dim BackupList As New List(Of String)
            If File.Exists(ConfFile) Then BackupList.Add(ConfFile)
            If Conf.Length = 0 Then
                If File.Exists(ConfFileTemp) Then BackupList.Add(ConfFileTemp)
                If File.Exists(ConfFileBackup) Then BackupList.Add(ConfFileBackup)
                If File.Exists(TodayBackup) Then BackupList.Add(TodayBackup)
            End If


            Dim ConfFile1 As XmlDocument
            Dim I As Integer
            Dim ConfTxt As String
            Try
                ' On systems other than Windows, file names are case-sensitive, so a directory
                ' spelled BackUP or BackUp would not be found as Backup. It is renamed only when
                ' no Backup directory exists yet, so an existing Backup directory is not
                ' overwritten. A failed rename is logged and the read continues.
                If Not IsWin Then
                    If Directory.Exists(PreparePath(ConfPath & "\BackUP\")) And Not Directory.Exists(PreparePath(ConfPath & "\Backup\")) Then
                        Directory.Move(PreparePath(ConfPath & "\BackUP\"), PreparePath(ConfPath & "\Backup\"))
                    End If
                    If Directory.Exists(PreparePath(ConfPath & "\BackUp\")) And Not Directory.Exists(PreparePath(ConfPath & "\Backup\")) Then
                        Directory.Move(PreparePath(ConfPath & "\BackUp\"), PreparePath(ConfPath & "\Backup\"))
                    End If
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            ' Adds dated backups newest first. The files are sorted by creation time ascending and
            ' walked from the end. FileCount is tested before it is raised, so at most 16 files
            ' are taken (counts 0 to 15). Any error here is swallowed, and the list keeps whatever
            ' it already held.
            If Directory.Exists(PreparePath(ConfPath & "\Backup\")) And Conf.Length = 0 Then
                Try
                    Dim BackUpDir As New DirectoryInfo(PreparePath(ConfPath & "\Backup\"))
                    Dim BackUpFiles() = BackUpDir.GetFiles("*.xml").OrderBy(Function(p) p.CreationTime).ToArray
                    Dim FileCount = 0

                    For F = BackUpFiles.Length - 1 To 0 Step -1
                        If FileCount > 15 Then Exit For
                        FileCount += 1
                        BackupList.Add(BackUpFiles(F).FullName)
                    Next
                Catch
                End Try
            End If
            ' One XmlDocument is created and reused for every candidate. Its InnerXml decides
            ' below whether the first-run branch or the loaded-file branch runs.
            ConfFile1 = New XmlDocument
            ' On a normal read, tariffs and the deny list are emptied before any file is parsed.
            ' Both are emptied again in their own sections further down.
            If Not IsImport Then
                If Opt.IndexOf(ImportOptions.Tariffs) > -1 Then MyParams.Tarifs.Clear()
                If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then MyParams.DenyList.Clear()
            End If

            I = 0
            ConfTxt = ""
            If BackupList.Count > 0 Then
Load_config:
                Try
                    Dim Bf As String = BackupList(I)
                    Dim Str1() As String = File.ReadAllLines(BackupList(I), New UTF8Encoding)
                    ' The lines are read as UTF-8 only for the repair check below. The XML itself
                    ' is then loaded from the path, so only a rewrite on disk changes what gets
                    ' parsed.
                    If Str1.Count > 1 Then
                        ' Repair of one damaged layout: when the next-to-last line is exactly
                        ' "</Config>", that line is blanked. If the line at index 2 holds
                        ' CFGVersion, the closing tag is appended to it and the file is written
                        ' back. Example: lines [declaration, root open, "<Config CFGVersion=...>",
                        ' ..., "</Config>", root close] become the same lines with "</Config>"
                        ' appended to index 2 and the later copy emptied.
                        If Str1(Str1.Count - 2) = "</Config>" Then
                            WriteToLog("[dbg] Repair xml file!", False)
                            Str1(Str1.Count - 2) = ""
                            If Str1(2).Contains("CFGVersion") Then
                                Str1(2) = Str1(2) & "</Config>"
                                File.WriteAllLines(BackupList(I), Str1, New UTF8Encoding)
                            End If
                        End If
                    End If
                    ' Bf is the same path as BackupList(I). A parse error throws into the Catch
                    ' and moves on to the next candidate.
                    ConfFile1.Load(Bf)
                    ' Ver is 999 while this candidate is checked, so the "Ver < 113" choices in
                    ' the queries that follow take the current layout. An exception from any of
                    ' these queries also counts as a failed load.
                    Ver = 999
                    Dim CashNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "Cashiers/CashierItem")
                    Dim TelnetNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "TelnetConnections/TelnetItem")
                    Dim ScriptNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "Scripts/ScriptItem")
                    Dim TrigNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/TriggersItems/TriggerItem")
                    Dim DHCPNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/DHCPpools/DHCPpoolItem")
                    Dim DenyNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/LansDeny/DenyItem")
                    Dim LanNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Lans/LanItem")
                    Dim SMSnodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SMSTemplates/SMSTemplateItem")
                    Dim ServiceNode As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/CustomServices/ServiceItem")
                    Dim TurboNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/TurbosItems/TurboItem")
                    Dim DelayPayNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/DelayedPaysItems/DelayedPayItem")
                    Dim ReservingNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/ReservingItems/ReservingItem")
                    Dim PayDiscounts As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/PayDiscounts/DiscountItem")
                    Dim Paybonuses As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/PayBonuses/BonusItem")
                    Dim MoneyAccounts As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/MoneyAccounts/MoneyAccountItem")
                    Dim GroupsTR As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/GroupsItems/GroupItem")
                    Dim MikroTiks As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "MikroTiks/MikroTikItem")
                    Dim SMSCards As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SMSCards/SMSCardItem")
                    Dim MasterTickets As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/TicketMasters/MasterItem")
                    Dim NetMaster As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/NetActivityMasters/NetMasterItem")
                    Dim Shortcuts As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Shortcuts/ShortcutItem")
                    Dim Status As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Statuses/StatusItem")
                    Dim Users As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Users/UserItem")
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                    ' A failed candidate is skipped, not retried. The loop ends only when a load
                    ' succeeds or the list is exhausted.
                    GoTo Next_conf
                End Try
                GoTo Conf_chk
Next_conf:
                I += 1
                If I < BackupList.Count Then GoTo Load_config
Conf_chk:
            End If


            ' No content means no candidate loaded, so the program starts from defaults. It is
            ' marked initialized, flow threads are checked and a DHCP filler thread is started. A
            ' default administrator cashier is added unless one with the default login and
            ' password already exists.
            If ConfFile1.InnerXml.Length = 0 Then
                MyParams.Initialized = True
                CheckFlowThreads()
                Fill_Dhcp = New BG_FILL_DHCP
                Fill_Dhcp_Trds = New Thread(AddressOf Fill_Dhcp.Go)
                Fill_Dhcp_Trds.Start()

                ' The search stops at the first cashier with the default credentials. The jump
                ' skips creation, so repeated first-run starts do not add that cashier twice.
                For NC = 0 To Core_Base.MyParams.CashiersList.Count - 1
                    If Core_Base.MyParams.CashiersList(NC).CashierLogin = "Admin" And Core_Base.MyParams.CashiersList(NC).CashierPassword = "Admin" Then
                        GoTo Creating_default_tariffs
                    End If
                Next
                ' The new cashier's allowed list holds every known tariff and group GUID, plus
                ' NullTarif's and NullGroup's, all as strings. It can therefore reach every tariff
                ' and group present at this point.
                Dim ArrCUR As New List(Of String)

                For Each Trf In Core_Base.MyParams.Tarifs
                    ArrCUR.Add(CStr(Trf.GUID))
                Next
                ArrCUR.Add(CStr(NullTarif.GUID))

                For Each Grp In Core_Base.MyParams.Groups
                    ArrCUR.Add(CStr(Grp.GUID))
                Next
                ArrCUR.Add(CStr(NullGroup.GUID))

                ' Every flag in the "||"-separated permission string is True. The standard tools
                ' are attached before the cashier is added to the list.
                Dim CINF As New Settings.CashierInfo("Admin", "Admin", "True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True", ArrCUR, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
                AddStandartTools(CINF)
                Core_Base.MyParams.CashiersList.Add(CINF)
Creating_default_tariffs:
                ' Both helpers run on every first-run start, whether or not the cashier above was
                ' created.
                AddDbgCashier()

                AddAdminCashier()
                ' Ver is put back to 999, as on every other normal exit.
                Ver = 999

                ' A database connection with timeout 15 is opened here only to store its status in
                ' ConnectDBerrorOnReadUsers. The client-reading code further down sets that same
                ' field.
                Dim TIc As SQL = New SQL("", False, False, False, True, False, False, False, True, False, 15)
                TIc.Timeout = 15
                ConnectDBerrorOnReadUsers = TIc.SQL_Status

                ' On a first run the service port is started here, since the start in the
                ' loaded-file branch is never reached. An import leaves it alone.
                If IsImport = False Then InitServicePort(IsImport)

            Else
                ' From here the loaded document is read section by section. Most sections sit in
                ' their own Try, so a failure is logged and the following sections still run.
                WriteToLog("Loaded file = " & ConfFile, False)
                Try
                    ' Three version values come from the Config node. CFGVersion becomes
                    ' Prg_verString and, when numeric, Ver. CFGVersion2 becomes Prg_ver.
                    ' FileVersion is stored for later use. A missing attribute leaves the default:
                    ' Ver 0 and Prg_ver 999.
                    If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Config")) Then
                        If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion")) Then
                            Prg_verString = ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion").Value
                        End If
                        If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion2")) Then
                            Prg_ver = CInt(ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion2").Value)
                        End If
                        If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("FileVersion")) Then
                            MyParams.PrevMikroBILLver = ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("FileVersion").Value
                            Dim PrevMikroBILLver As String = ConfFile1.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("FileVersion").Value
                            ' NeedCheckFields is set when the third dot-separated part of
                            ' FileVersion is below 4. Example: "5.2.3" gives part "3"; 3 < 4, so
                            ' it is set. A value with fewer than three parts, or a non-numeric
                            ' third part, throws inside the empty Catch and leaves the flag
                            ' unchanged.
                            Dim PrevMBVers() As String = PrevMikroBILLver.Split("."c)
                            Try
                                If CInt(PrevMBVers(2)) < 4 Then NeedCheckFields = True
                            Catch : End Try
                        End If
                        ' CardsDesignerInfo is copied from the Program node only when that node
                        ' and its attribute are both present. Otherwise the current value stays.
                        If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Program")) Then
                            If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("CardsDesignerInfo")) Then
                                MyParams.CardsDesignerInfo = ConfFile1.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("CardsDesignerInfo").Value
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Dim SQLD As SQL = Nothing

                ' Only a normal read records the file's CFGVersion as the current configuration
                ' version. An import leaves the running value.
                If Not IsImport Then MyParams.cfgVersion = Prg_verString

                ' A non-numeric or missing CFGVersion leaves Ver at 0 here. In the settings block
                ' below, a read outside service mode turns 0 into 99999, which makes every "Ver <
                ' N" step skip.
                If IsNumeric(Prg_verString) Then Ver = CInt(Prg_verString)

                ' The SLC2 parsers use this instance's Crp, so it is handed over before the first
                ' of them runs.
                SLC2.Crp = Crp
                If Not IsNumeric(Ver) Then Ver = CInt(CStr(9999))

                Dim OldXMLtoDBopt As Boolean = XML_TO_DB

                ' Settings are parsed first, and only when Settings is among the options. On an
                ' import a failure is logged and the read goes on. On a normal read the call has
                ' no Try of its own here, so an exception from it leaves ReadCFG.
                If IsImport Then

                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then SLC2.GetParamsFromXML(ConfFile1, IsImport, Prg_ver)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try


                Else

                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then SLC2.GetParamsFromXML(ConfFile1, False, Prg_ver)
                End If


                ''Реквизиты кассиров
                Try
                    ' Cashiers: only a normal read with the Cashiers option empties the list. The
                    ' CashierItem nodes are then read whatever Opt holds, so on an import they are
                    ' appended.
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then MyParams.CashiersList.Clear()
                    End If
                    ' Files below config version 113 keep cashiers under a Program node. The same
                    ' "Ver < 113" switch picks the path for telnet connections, scripts, TI groups
                    ' and routers.
                    Dim CashNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "Cashiers/CashierItem")
                    If Not IsNothing(CashNodes) Then
                        For Each xnode As XmlNode In CashNodes
                            Dim CINF = SLC2.GetCashierFromXML(xnode, False, Prg_ver)
                            If Not IsNothing(CINF) Then
                                Try
                                    If Not IsNothing(ConfFile1.SelectNodes("/MikroBill_config/Config")(0).Attributes("FileVersion")) Then
                                        Dim PrvVers As String = ConfFile1.SelectNodes("/MikroBill_config/Config")(0).Attributes("FileVersion").Value
                                        Dim PrevMBVerStr As String = PrvVers.Split(" "c)(0).Replace(".", "")
                                        Dim CurMBVerStr As String = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString.Replace(".", "")
                                        If PrevMBVerStr <> CurMBVerStr Then
                                            Dim PrevP As String() = Split(CINF.PersonalParams, "||")
                                            If PrevP.Length > 133 Then PrevP(133) = "0"
                                            CINF.PersonalParams = Join(PrevP, "||")
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                ' The cashier is added even when the version check above threw,
                                ' since that error is caught on its own.
                                Core_Base.MyParams.CashiersList.Add(CINF)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' The cashier groups, written after the cashiers (SaveCFG_BG).
                Try
                    ' Only a normal read with the Cashiers option empties the cashier groups.
                    ' Their nodes are then loaded in every case, with each parsed group added as
                    ' it comes.
                    If Not IsImport AndAlso Opt.IndexOf(ImportOptions.Cashiers) > -1 Then MyParams.CashierGroups.Clear()
                    For Each xnode As XmlNode In ConfFile1.SelectNodes("/MikroBill_config/CashierGroups/CashierGroupItem")
                        Dim CGroup = SLC2.GetCashierGroupFromXML(xnode, IsImport, Prg_ver)
                        If Not IsNothing(CGroup) Then MyParams.CashierGroups.Add(CGroup)
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' OnlyParams stops after settings and cashiers. The flow threads are checked, a
                ' DHCP filler thread is started, the remote server is restarted and Ver goes back
                ' to 999.
                If OnlyParams Then
                    CheckFlowThreads()
                    Fill_Dhcp = New BG_FILL_DHCP
                    Fill_Dhcp_Trds = New Thread(AddressOf Fill_Dhcp.Go)
                    Fill_Dhcp_Trds.Start()
                    RestartMikroREMOTEserver()

                    Ver = 999
                    Exit Sub
                End If
                Try
                    ' A normal load starts the service port (a server running ends first), while an
                    ' import restarts the remote server: the running one ends and a new one starts.
                    ' OnlyConfLoad does neither.
                    If Not OnlyConfLoad Then
                        If Not IsImport Then
                            InitServicePort(IsImport)
                        Else
                            RestartMikroREMOTEserver()
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' TarifsForReserving is emptied before the remaining parsers run. Its contents are
                ' read at the "Ver < 83" step, which switches reservations on for the listed
                ' tariffs.
                TarifsForReserving.Clear()

                Dim AttrValue As String

                ' Settings-level block: it runs on every normal read, and on an import only when
                ' Settings is among the options.
                If Not IsImport OrElse Opt.IndexOf(ImportOptions.Settings) > -1 Then

                    ' Outside service mode, a Ver of 0 (no numeric CFGVersion) becomes 99999, so
                    ' the file is treated as newest. In service mode 0 is kept, and every "Ver <
                    ' N" migration below applies.
                    If MyParams.ServiceMode = False Then
                        If IsNothing(Ver) Then Ver = CInt(CStr(99999))
                        If IsNumeric(Ver) = False Or Ver = CDbl("0") Then Ver = CInt(CStr(99999))
                    End If

                    FirstTableNotExist = True

                    ' Ticket masters, net-activity masters, pay bonuses and timely-payment
                    ' discounts are emptied early here on a normal read. Each is emptied again in
                    ' its own section further down.
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then MyParams.TicketsMasters.Clear()
                    End If
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then MyParams.NetActivityMasters.Clear()
                    End If
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.PayBonuses.Clear()
                    End If
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.TimelyPaymentDiscounts.Clear()
                    End If

                    If IsNothing(MyParams.PrevMikroBILLver) Then
                        MyParams.PrevMikroBILLver = ""
                    Else
                        Dim PrevVerParts() As String = MyParams.PrevMikroBILLver.Split("."c)
                        If PrevVerParts.Length > 2 Then MyParams.PrevMikroBILLver = PrevVerParts(0) & "." & PrevVerParts(1) & "." & PrevVerParts(2)
                    End If
                    ' A file whose config version is exactly 4 raises AlertAboutSimpleQueues.
                    If Ver = CDbl("4") Then MyParams.AlertAboutSimpleQueues = True

                    AttrValue = ""
                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.SeriesComment.Clear()
                        End If
                        ' SeriesComment is one attribute of items separated by "/\", each a number
                        ' and a text separated by "||". Example: "12||first/\15||second" gives
                        ' (12, "first") and (15, "second"). An item without "||" is skipped. A
                        ' non-numeric number throws and ends the whole loop, keeping the entries
                        ' added before it.
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Program")) Then
                                If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("SeriesComment")) Then
                                    AttrValue = ConfFile1.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("SeriesComment").Value
                                    If AttrValue.Length > 0 Then
                                        Dim SeriesItems() As String = Split(AttrValue, "/\")
                                        For Each SeriesItem As String In SeriesItems
                                            Dim SeriesParts() As String = Split(SeriesItem, "||")
                                            If SeriesParts.Length > 1 Then MyParams.SeriesComment.Add(New Settings.SeriesCommentInfo(CLng(SeriesParts(0)), SeriesParts(1)))
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    AttrValue = ""
                    ' NeedDecrypt and OldTelnetConnections are reset before the telnet parser
                    ' runs, so each read starts from the same state.
                    NeedDecrypt = False
                    OldTelnetConnections.Clear()
                    Try
                        ' Telnet connections load under the Routers option. On an import, an item
                        ' already present is skipped (found through the list's IndexOf, so by the
                        ' type's own equality). An imported item whose GUID is taken gets a new
                        ' random 15-digit GUID. A normal read adds items as parsed. A 15-digit
                        ' number always fits in a Long, whose largest value has 19 digits.
                        If Opt.IndexOf(ImportOptions.Routers) > -1 Then
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Routers) > -1 Then MyParams.MyTelnetConnections.Clear()
                            End If
                            Dim TelnetNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "TelnetConnections/TelnetItem")
                            If Not IsNothing(TelnetNodes) Then
                                For Each xnode As XmlNode In TelnetNodes
                                    Try
                                        Dim TelnetItem As Settings.TelnetConnectionInfo = SLC2.GetTelnetFromXML(xnode, IsImport, Prg_ver)
                                        If Not IsNothing(TelnetItem) Then
                                            If IsImport Then
                                                ' The label sits inside the If, so the GoTo skips
                                                ' only the Add. The same pattern recurs for each
                                                ' later "Next..." or "..._SKIP" label.
                                                If MyParams.MyTelnetConnections.IndexOf(TelnetItem) > -1 Then GoTo NextTelnet
                                                If Not IsNothing(FindIndexCore.FindTelnetIndexFromGUID2(TelnetItem.GUID)) Then TelnetItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                            End If
                                            MyParams.MyTelnetConnections.Add(TelnetItem)
NextTelnet:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    ' On a normal read, router connections are emptied here under the Settings
                    ' option and filled later under Routers. With Routers but without Settings,
                    ' the loaded routers are appended to the existing list.
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.ConnectParams.Clear()
                    End If
                    ' Both router-related lists are emptied before routers and tariffs are parsed,
                    ' whatever the options.
                    OldTiksToTarifs.Clear()
                    OldTiksGUIDs.Clear()
                    AttrValue = ""
                    ' Scripts and triggers load under the Scripts option. For scripts, an import
                    ' first skips an item equal to one present. Then, on both kinds of read, a
                    ' GUID already in use is replaced with a new one.
                    If Opt.IndexOf(ImportOptions.Scripts) > -1 Then
                        Try
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Scripts) > -1 Then MyParams.ScriptsList.Clear()
                            End If
                            Dim ScriptNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "Scripts/ScriptItem")
                            If Not IsNothing(ScriptNodes) Then
                                For Each xnode As XmlNode In ScriptNodes
                                    Try
                                        Dim ScriptItem As ScriptInfo = SLC2.GetScriptFromXML(xnode, IsImport)
                                        If Not IsNothing(ScriptItem) Then
                                            If IsImport Then
                                                If MyParams.ScriptsList.IndexOf(ScriptItem) > -1 Then GoTo NextScript
                                            End If
                                            If Not IsNothing(FindIndexCore.FindScriptFromGUID2(ScriptItem.GUID)) Then ScriptItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                            MyParams.ScriptsList.Add(ScriptItem)
NextScript:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                Next
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        Try
                            Dim TrigNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/TriggersItems/TriggerItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Scripts) > -1 Then MyParams.Triggers.Clear()
                            End If
                            ' Triggers are parsed with the import flag False even on an import,
                            ' and have no duplicate skip. Only a GUID clash is handled, by drawing
                            ' a new GUID.
                            For TR = 0 To TrigNodes.Count - 1
                                Try
                                    Dim TriggerItem As Settings.TriggerInfo = SLC2.GetTriggerFromXML(TrigNodes(TR), False, Prg_ver)
                                    If Not IsNothing(TriggerItem) Then
                                        If FindIndexCore.FindTriggerIndexFromGUID(TriggerItem.GUID) > -1 Then TriggerItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        MyParams.Triggers.Add(TriggerItem)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                    Try
                        ' TI sync groups load under Settings: each item's GroupName is appended as
                        ' text, after the list is emptied on a normal read. A failed Add is
                        ' ignored.
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.TIConnectionInfo.GroupsToSync.Clear()
                            End If
                            Dim TIGroupNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "TIGroupsToSync/TIGroupItem")
                            If Not IsNothing(TIGroupNodes) Then
                                If TIGroupNodes.Count > 0 Then
                                    For Each xnode As XmlNode In TIGroupNodes
                                        If Not IsNothing(xnode.Attributes.GetNamedItem("GroupName").Value) Then
                                            Try
                                                MyParams.TIConnectionInfo.GroupsToSync.Add(xnode.Attributes.GetNamedItem("GroupName").Value)
                                            Catch
                                            End Try
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    AttrValue = ""
                    ' These four lists are emptied on every normal read regardless of Opt, and
                    ' refilled only when Settings is selected. On an import they are extended
                    ' instead.
                    If Not IsImport Then
                        MyParams.MoneyGUIDs.Clear()
                        MyParams.ActionsGUIDs.Clear()
                        MyParams.LastPaymentMailHashs.Clear()
                        MyParams.LastPaymentSmsHashs.Clear()
                    End If
                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling")) Then
                                ' Each attribute holds values joined by "||". Splitting "a||b||c"
                                ' appends three entries, while an empty attribute appends one
                                ' empty string.
                                If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MoneyGUIDs")) Then MyParams.MoneyGUIDs.AddRange(Split(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MoneyGUIDs").Value, "||"))
                                If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("ActionsGUIDs")) Then MyParams.ActionsGUIDs.AddRange(Split(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("ActionsGUIDs").Value, "||"))
                                If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MailMoneysGUIDs")) Then MyParams.LastPaymentMailHashs.AddRange(Split(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MailMoneysGUIDs").Value, "||"))
                                If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("SmsMoneysGUIDs")) Then MyParams.LastPaymentSmsHashs.AddRange(Split(ConfFile1.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("SmsMoneysGUIDs").Value, "||"))
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    Try
                        ' DHCP pools load under the IPpools option. A normal read empties the list
                        ' only when Settings is also selected. GUID clashes get a new GUID on both
                        ' kinds of read.
                        If Opt.IndexOf(ImportOptions.IPpools) > -1 Then
                            AttrValue = ""
                            Dim DHCPNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/DHCPpools/DHCPpoolItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.DHCPPools.Clear()
                            End If
                            If Not IsNothing(DHCPNodes) Then
                                For Each xnode As XmlNode In DHCPNodes
                                    Try
                                        Dim PoolItem As DHCPpool = SLC2.GetDHCPpoolFromXML(xnode, IsImport, Prg_ver)
                                        If Not IsNothing(PoolItem) Then
                                            If IsImport Then
                                                If MyParams.DHCPPools.IndexOf(PoolItem) > -1 Then GoTo NextPool
                                            End If
                                            If Not IsNothing(FindIndexCore.FindDHCPPoolIndexFromGUID2(PoolItem.GUID)) Then PoolItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                            MyParams.DHCPPools.Add(PoolItem)
NextPool:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    ' The deny list is emptied again here. On a normal read it was already emptied
                    ' before the file was parsed.
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then MyParams.DenyList.Clear()
                    End If
                    If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then
                        Try
                            ' OldDenyToTiks is emptied on a normal read before deny items are
                            ' parsed. At the "Ver < 104" step it is paired, entry by entry, with
                            ' DenyList.
                            If Not IsImport Then OldDenyToTiks.Clear()
                            Dim DenyNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/LansDeny/DenyItem")
                            For DN = 0 To DenyNodes.Count - 1
                                Try
                                    Dim DenyItem As Settings.DenyListInfo = SLC2.GetDenyFromXML(DenyNodes(DN), IsImport, Prg_ver)
                                    If Not IsNothing(DenyItem) Then
                                        ' Files with CFGVersion2 below 77 drop two fixed deny-item
                                        ' GUIDs and skip the duplicate and GUID checks. Newer
                                        ' files get the same import skip and GUID redraw as other
                                        ' sections.
                                        If Prg_ver < 77 Then
                                            If DenyItem.GUID <> 77777007007 And DenyItem.GUID <> 77777007117 Then MyParams.DenyList.Add(DenyItem)
                                        Else
                                            If IsImport Then
                                                If MyParams.DenyList.IndexOf(DenyItem) > -1 Then GoTo NextDeny
                                            End If
                                            If FindIndexCore.FindDenyIndex(DenyItem.GUID) > -1 Then DenyItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                            MyParams.DenyList.Add(DenyItem)
NextDeny:
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        Try
                            AttrValue = ""
                            Dim LanNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Lans/LanItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then MyParams.LansList.Clear()
                            End If
                            ' With 1024 or more LanItem nodes, none of them is loaded: the limit
                            ' applies to the whole section, not per item. Example: 1023 nodes all
                            ' load, while 1024 nodes load nothing.
                            Dim MaxLans As Integer = 1024
                            Dim WhiteHostsIndex As Integer
                            If LanNodes.Count < MaxLans Then
                                For LN = 0 To LanNodes.Count - 1
                                    Try
                                        Dim LanItem As Settings.LanListInfo
                                        Dim LanTiks As List(Of Long) = Nothing
                                        LanItem = SLC2.GetLanListFromXML(LanNodes(LN), IsImport, LanTiks)
                                        If Not IsNothing(LanItem) Then
                                            ' LAN GUID clashes are redrawn on both kinds of read,
                                            ' and there is no import duplicate skip here.
                                            If FindIndexCore.FindLanIndexFromGUID(LanItem.GUID) > -1 Then LanItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                            MyParams.LansList.Add(LanItem)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                Next
                            End If
                            ' Files with CFGVersion2 below 75 refer to address lists by name in
                            ' deny items. Each such reference is replaced by the matching LAN's
                            ' GUID, and an item whose list is not found is removed. The walk runs
                            ' backward, so a removal does not shift the entries still to be
                            ' visited.
                            If Prg_ver < 75 Then
                                Try
                                    For DN = Core_Base.MyParams.DenyList.Count - 1 To 0 Step -1
                                        Dim DenyItem As Settings.DenyListInfo = Core_Base.MyParams.DenyList(DN)
                                        If DenyItem.AtType = Settings.DenyListInfo.TargetType.AdrList Then
                                            Dim AtLan As Settings.LanListInfo = FindIndexCore.FindLanIndex2(DenyItem.AtAddr)
                                            If Not IsNothing(AtLan) Then
                                                DenyItem.AtAddr = CStr(AtLan.GUID)
                                            Else
                                                Core_Base.MyParams.DenyList.Remove(DenyItem)
                                            End If
                                        End If
                                        If DenyItem.ToType = Settings.DenyListInfo.TargetType.AdrList Then
                                            Dim ToLan As Settings.LanListInfo = FindIndexCore.FindLanIndex2(DenyItem.ToAddr)
                                            If Not IsNothing(ToLan) Then
                                                DenyItem.ToAddr = CStr(ToLan.GUID)
                                            Else
                                                Core_Base.MyParams.DenyList.Remove(DenyItem)
                                            End If
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                            ' After this section runs, a LAN named WhiteHosts is present: when the
                            ' file has none, an empty one is created.
                            WhiteHostsIndex = FindIndexCore.FindLanIndex("WhiteHosts")
                            If WhiteHostsIndex < 0 Then MyParams.LansList.Add(New Settings.LanListInfo("WhiteHosts", "", False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0))
                            ' Below config version 85, the GUID of every tariff and group the
                            ' lists hold at this point is queued in ObjectsToArchive. The tariffs
                            ' and groups of this file are parsed later.
                            If Ver < 85 Then
                                For Each Trf In MyParams.Tarifs
                                    MyParams.ObjectsToArchive.Add(Trf.GUID)
                                Next
                                For Each Grp In MyParams.Groups
                                    MyParams.ObjectsToArchive.Add(Grp.GUID)
                                Next
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.SMS_Templates.Clear()
                        End If
                        ' Under Settings, TemplatesInitialized is cleared. SMS templates are taken
                        ' from the file only below config version 94, each numbered by its node
                        ' index. A node without SMSTemplateText is skipped, but its index is still
                        ' used up.
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            MyParams.TemplatesInitialized = False
                            If Ver < 94 Then
                                AttrValue = ""
                                Dim SMSnodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SMSTemplates/SMSTemplateItem")
                                For SN = 0 To SMSnodes.Count - 1
                                    If Not IsNothing(SMSnodes(SN).Attributes.GetNamedItem("SMSTemplateText")) Then
                                        Try
                                            MyParams.SMS_Templates.Add(New Settings.SMS_TemplateInfo(SN, SMSnodes(SN).Attributes.GetNamedItem("SMSTemplateText").Value))
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False, False)
                                        End Try
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    ' Selling points load under Settings without an import duplicate skip. A GUID
                    ' clash only draws a new GUID.
                    OldGroupGuids.Clear()
                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.SellingPoints.Clear()
                        End If
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            Dim SellingNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SellingPoints/SellingPoint")
                            For SP = 0 To SellingNodes.Count - 1
                                Try
                                    Dim SellingItem As Settings.SellingPointInfo = SLC2.GetSellingPointFromXML(SellingNodes(SP), IsImport)
                                    If Not IsNothing(SellingItem) Then
                                        If FindIndexCore.FindSellingPointIndexFromGUID(SellingItem.GUID) > -1 Then SellingItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        MyParams.SellingPoints.Add(SellingItem)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' Services block, under the Services option: custom services, turbos, delayed
                ' payments and reservations. On a normal read each list is emptied first; on an
                ' import items are merged with the IndexOf skip and the GUID redraw.
                If Not IsImport Then
                    If Opt.IndexOf(ImportOptions.Services) > -1 Then MyParams.ClientServices.Clear()
                End If
                If Opt.IndexOf(ImportOptions.Services) > -1 Then
                    Try
                        AttrValue = ""
                        Dim ServiceNode As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/CustomServices/ServiceItem")
                        For SV = 0 To ServiceNode.Count - 1
                            Try
                                Dim ServiceItem As Settings.CustomServiceInfo = SLC2.GetServiceFromXML(ServiceNode(SV), IsImport, Prg_ver)
                                If Not IsNothing(ServiceItem) Then
                                    If IsImport Then
                                        If MyParams.ClientServices.IndexOf(ServiceItem) > -1 Then GoTo NextService
                                    End If
                                    If Not IsNothing(FindIndexCore.FindServiceIndexFromGUID(ServiceItem.GUID)) Then ServiceItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.ClientServices.Add(ServiceItem)
NextService:
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        Dim TurboNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/TurbosItems/TurboItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Services) > -1 Then MyParams.Turbos.Clear()
                        End If
                        For TB = 0 To TurboNodes.Count - 1
                            Try
                                Dim TurboItem As Settings.TurboInfo = SLC2.GetTurboFromXML(TurboNodes(TB), IsImport, Prg_ver)
                                If Not IsNothing(TurboItem) Then
                                    If IsImport Then
                                        If MyParams.Turbos.IndexOf(TurboItem) > -1 Then GoTo NextTurbo
                                    End If
                                    If Not IsNothing(FindIndexCore.FindTurboFromGUID(TurboItem.GUID)) Then TurboItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.Turbos.Add(TurboItem)
NextTurbo:
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        Dim DelayPayNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/DelayedPaysItems/DelayedPayItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Services) > -1 Then MyParams.DelayedPays.Clear()
                        End If
                        For DP = 0 To DelayPayNodes.Count - 1
                            Try
                                ' Delayed payments and reservations are parsed with the import
                                ' flag False even during an import. Their merging still follows
                                ' IsImport.
                                Dim DelayItem As Settings.DelayedFeeInfo = SLC2.GetDelayedPayFromXML(DelayPayNodes(DP), False)
                                If Not IsNothing(DelayItem) Then
                                    If IsImport Then
                                        If MyParams.DelayedPays.IndexOf(DelayItem) > -1 Then GoTo NextDelayedPay
                                    End If
                                    If Not IsNothing(FindIndexCore.FindDelayedPayFromGUID(DelayItem.GUID)) Then DelayItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.DelayedPays.Add(DelayItem)
NextDelayedPay:
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        Dim ReservingNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/ReservingItems/ReservingItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Services) > -1 Then MyParams.Reservings.Clear()
                        End If
                        For RV = 0 To ReservingNodes.Count - 1
                            Try
                                Dim ReservingItem As Settings.ReservingInfo = SLC2.GetReservingFromXML(ReservingNodes(RV), False)
                                If Not IsNothing(ReservingItem) Then
                                    If IsImport Then
                                        If MyParams.Reservings.IndexOf(ReservingItem) > -1 Then GoTo NextReserving
                                    End If
                                    If Not IsNothing(FindIndexCore.FindReservationFromGUID(ReservingItem.GUID)) Then ReservingItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.Reservings.Add(ReservingItem)
NextReserving:
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' Timely-payment discounts, pay bonuses and money accounts load under Settings,
                ' with no duplicate or GUID checks. On an import they are simply appended.
                If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                    Try
                        Dim PayDiscounts As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/PayDiscounts/DiscountItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.TimelyPaymentDiscounts.Clear()
                        End If
                        For DS = 0 To PayDiscounts.Count - 1
                            Try
                                Dim DiscountItem As Settings.TimelyPaymentDiscountInfo = SLC2.GetDiscountFromXML(PayDiscounts(DS), False)
                                If Not IsNothing(DiscountItem) Then MyParams.TimelyPaymentDiscounts.Add(DiscountItem)
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        Dim Paybonuses As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/PayBonuses/BonusItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.PayBonuses.Clear()
                        End If
                        For BN = 0 To Paybonuses.Count - 1
                            Try
                                Dim BonusItem As Settings.BonusInfo = SLC2.GetPayBonusFromXML(Paybonuses(BN), False)
                                If Not IsNothing(BonusItem) Then MyParams.PayBonuses.Add(BonusItem)
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        Dim MoneyAccounts As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/MoneyAccounts/MoneyAccountItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.MoneyAccounts.Clear()
                        End If
                        For MA = 0 To MoneyAccounts.Count - 1
                            Try
                                Dim AccountItem As Settings.MoneyAccountInfo = SLC2.GetMoneyAccountFromXML(MoneyAccounts(MA), False)
                                If Not IsNothing(AccountItem) Then MyParams.MoneyAccounts.Add(AccountItem)
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' Delayed SQL requests are restored unless OnlyConfig is set. Each item has a
                ' Query, an optional Infinite flag that defaults to True, and Value children. A
                ' Value with a Type attribute is converted to that .NET type with the invariant
                ' culture; one without stays a string. Example: a Value typed "System.Int32" with
                ' text "42" becomes the integer 42.
                If Not OnlyConfig Then
                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            Dim SQLStackNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SQL_STACK_Items/SQL_STACK_Item")
                            If Not IsImport Then MyParams.SQL_Delayed_Requests0.Clear()
                            If SQLStackNodes.Count > 0 Then
                                For SQ = 0 To SQLStackNodes.Count - 1
                                    Try
                                        Dim Infinite As Boolean = True
                                        Dim StackNode As XmlNode = SQLStackNodes.Item(SQ)
                                        If Not IsNothing(StackNode) Then
                                            If Not IsNothing(StackNode.Attributes("Infinite").Value) Then Infinite = CBool(StackNode.Attributes("Infinite").Value)
                                            Dim StackItem As New Settings.SQL_Delayed_RequestsInfo(StackNode.Attributes("Query").Value, False, Infinite, CStr(-1), Settings.PaymentTypeID.Unknown, Nothing, False)
                                            Dim ValueNodes As XmlNodeList = StackNode.SelectNodes("Value")
                                            ' For an unknown type name, Type.GetType returns
                                            ' Nothing and ChangeType then throws. Text that does
                                            ' not parse as the type also throws. Either way that
                                            ' one item is logged and skipped.
                                            If ValueNodes.Count > 0 Then StackItem.Values = (From N As XmlNode In ValueNodes Select If(IsNothing(N.Attributes("Type")), CObj(N.InnerText), Convert.ChangeType(N.InnerText, Type.GetType(N.Attributes("Type").Value), Globalization.CultureInfo.InvariantCulture))).ToArray
                                            If Not IsNothing(StackItem) Then MyParams.SQL_Delayed_Requests0.Add(StackItem)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' Groups: a normal read empties them under the Groups option. Each loaded group's
                ' GUID is also added to CIND's allowed list, and CIND recomputes its groups once
                ' after the loop.
                Try
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Groups) > -1 Then MyParams.Groups.Clear()
                    End If
                    If Opt.IndexOf(ImportOptions.Groups) > -1 Then
                        AttrValue = ""
                        Dim GroupsTR As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/GroupsItems/GroupItem")
                        For GR = 0 To GroupsTR.Count - 1
                            Try
                                Dim GroupItem As Settings.GroupInfo
                                Dim GroupFlags() As Boolean = Nothing
                                GroupItem = SLC2.GetGroupFromXML(GroupsTR(GR), IsImport, Prg_ver, GroupFlags)
                                If Not IsNothing(GroupItem) Then
                                    If IsImport Then
                                        If MyParams.Groups.IndexOf(GroupItem) > -1 Then GoTo NextGroup
                                    End If
                                    If Not IsNothing(FindIndexCore.FindGroupIndexFromGUID(GroupItem.GUID)) Then GroupItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.Groups.Add(GroupItem)
                                    If Not IsNothing(CIND) Then CIND.CashierGroups.Add(CStr(GroupItem.GUID))
NextGroup:
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                        If Not IsNothing(CIND) Then CIND.ProcessCashierGroups()
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' NullGroup gets its fixed GUID here, whatever the file held, before tariffs are
                ' parsed.
                NullGroup.GUID = 877777777777
                ' Below config version 70, a fresh OldTarifGuids list is started. After the
                ' routers load, the link step reads it as (old, new) pairs.
                If Ver < 70 Then OldTarifGuids = New List(Of String())
                TarifsToChangeList.Clear()
                If Not IsImport Then
                    If Opt.IndexOf(ImportOptions.Tariffs) > -1 Then MyParams.Tarifs.Clear()
                End If
                Try
                    If Opt.IndexOf(ImportOptions.Tariffs) > -1 Then
                        ' Below config version 25, tariffs were stored as Groups/GroupItem nodes,
                        ' so that path is read instead of Tarifs/TarifItem.
                        Dim TarifNodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 25, "Groups/GroupItem", "Tarifs/TarifItem"))
                        For TF = 0 To TarifNodes.Count - 1
                            Try
                                Dim TarifItem As Settings.TarifInfo = SLC2.GetTarifFromXML(TarifNodes(TF), IsImport, Prg_ver)
                                If Not IsNothing(TarifItem) Then
                                    If IsImport Then
                                        If MyParams.Tarifs.IndexOf(TarifItem) > -1 Then GoTo NextTarif
                                    End If
                                    If Not IsNothing(FindIndexCore.FindTarifIndexFromGUID(TarifItem.GUID)) Then TarifItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.Tarifs.Add(TarifItem)
                                    ' Like groups, each loaded tariff is added to CIND's allowed
                                    ' list, which is recomputed once after the loop.
                                    If Not IsNothing(CIND) Then CIND.CashierGroups.Add(CStr(TarifItem.GUID))
NextTarif:
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                        If Not IsNothing(CIND) Then CIND.ProcessCashierGroups()
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' Routers load under the Routers option. When the current path yields no
                    ' nodes, the Program/ path is tried as well, so routers still stored under
                    ' Program load even at Ver 113 or above.
                    If Opt.IndexOf(ImportOptions.Routers) > -1 Then
                        Dim MikroTiks As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/" & If(Ver < 113, "Program/", "") & "MikroTiks/MikroTikItem")
                        If Not IsNothing(MikroTiks) Then
                            If MikroTiks.Count = 0 Then MikroTiks = ConfFile1.SelectNodes("/MikroBill_config/Program/MikroTiks/MikroTikItem")
                            For Each xnode As XmlNode In MikroTiks
                                Try
                                    Dim TikItem As Settings.Connection = SLC2.GetMikrotikFromXML(xnode, False, Prg_ver)
                                    If Not IsNothing(TikItem) Then
                                        If IsImport Then
                                            If MyParams.ConnectParams.IndexOf(TikItem) > -1 Then GoTo NextTik
                                        End If
                                        If Not IsNothing(FindIndexCore.FindTikIndexFromGUID2(TikItem.GUID)) Then TikItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        MyParams.ConnectParams.Add(TikItem)
NextTik:
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                            ' Below config version 104, each OldDenyToTiks entry names a router.
                            ' When that router is found, its GUID is linked to the deny item at
                            ' the same index, so the two lists must stay in step entry for entry.
                            If Ver < 104 Then
                                If Not IsNothing(OldDenyToTiks) Then
                                    For OD = 0 To OldDenyToTiks.Count - 1
                                        Dim TikIndex As Integer = FindIndexCore.FindTikIndex(OldDenyToTiks(OD), -1, True)
                                        If TikIndex > -1 Then MyParams.DenyList(OD).LinkedToTik.Add(MyParams.ConnectParams(TikIndex).GUID)
                                    Next
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                If Not IsImport Then
                    ' Normal reads only. Below version 70, one fixed old-to-new tariff pair is
                    ' added to OldTarifGuids before routers are relinked.
                    If Ver < 70 Then OldTarifGuids.Add(New String() {"777777-777777-777777-7777777-77", "777777777777"})
                    Try
                        ' Below version 83, tariffs listed in TarifsForReserving get reservations
                        ' switched on and are linked to the last reservation in the list. With no
                        ' reservations loaded, the index is -1, and the Catch ends this step.
                        If Ver < 83 Then
                            If Not IsNothing(TarifsForReserving) Then
                                For TF = 0 To MyParams.Tarifs.Count - 1
                                    If TarifsForReserving.IndexOf(MyParams.Tarifs(TF).GUID) > -1 Then
                                        MyParams.Tarifs(TF).ReservingEnabled = True
                                        MyParams.Tarifs(TF).LinkedReservation = MyParams.Reservings(MyParams.Reservings.Count - 1).GUID
                                    End If
                                Next
                            End If
                        End If
                        ' Routers keep old tariff links as strings. Each one longer than 10
                        ' characters is looked up in OldTarifGuids as (old, new), and on the first
                        ' match the new value is added to LinkedTarifs as a Long. Example: a link
                        ' equal to a pair's first string adds that pair's second string,
                        ' converted.
                        For CP = 0 To MyParams.ConnectParams.Count - 1
                            If Not IsNothing(MyParams.ConnectParams(CP).LinkedTarifs_old) And Not IsNothing(OldTarifGuids) Then
                                For LT = 0 To MyParams.ConnectParams(CP).LinkedTarifs_old.Count - 1
                                    For OT = 0 To OldTarifGuids.Count - 1
                                        If MyParams.ConnectParams(CP).LinkedTarifs_old(LT).Length > 10 Then
                                            If MyParams.ConnectParams(CP).LinkedTarifs_old(LT) = OldTarifGuids(OT)(0) Then
                                                MyParams.ConnectParams(CP).LinkedTarifs.Add(CLng(OldTarifGuids(OT)(1)))
                                                Exit For
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' SMS cards load under Settings after being emptied on a normal read. A GUID clash
                ' draws a new GUID.
                Try
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then MyParams.SMSCards.Clear()
                    End If
                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                        AttrValue = ""
                        Dim SMSCards As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SMSCards/SMSCardItem")
                        For SC = 0 To SMSCards.Count - 1
                            Try
                                Dim CardItem As SMSCardsInfo = SLC2.GetSMScardFromXML(SMSCards(SC), IsImport)
                                If Not IsNothing(CardItem) Then
                                    If Not IsNothing(FindIndexCore.FindSMSCardIndexFromGUID(CardItem.GUID)) Then CardItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    MyParams.SMSCards.Add(CardItem)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ''MasterTickets
                Try
                    ' Ticket masters load under Cashiers. FindMasterIndexFromGUID returns an
                    ' index, so any value above -1 counts as a clash and draws a new GUID.
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then MyParams.TicketsMasters.Clear()
                    End If
                    If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then
                        Dim TICKETSs_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/TicketMasters/MasterItem")
                        If Not IsNothing(TICKETSs_Nodes) Then
                            For Each xnode As XmlNode In TICKETSs_Nodes
                                Try
                                    Dim CIDX As Settings.MasterInfo
                                    Dim Res As Boolean = False
                                    CIDX = SLC2.GetMasterFromXML(xnode, IsImport, Prg_ver, Res)
                                    If Not IsNothing(CIDX) Then
                                        If IsImport Then
                                            If MyParams.TicketsMasters.IndexOf(CIDX) > -1 Then GoTo TICKETS_SKIP
                                        End If
                                        If FindIndexCore.FindMasterIndexFromGUID(CIDX.GUID) > -1 Then CIDX.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        MyParams.TicketsMasters.Add(CIDX)
TICKETS_SKIP:
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ''Network activity masters
                Try
                    ' Net-activity masters follow the same pattern, with the import duplicate skip
                    ' but no GUID check.
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then MyParams.NetActivityMasters.Clear()
                    End If
                    If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then
                        Dim NetMasters_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/NetActivityMasters/NetMasterItem")
                        If Not IsNothing(NetMasters_Nodes) Then
                            For Each xnode As XmlNode In NetMasters_Nodes
                                Try
                                    Dim CIDX As Settings.NetActivityMasterInfo = SLC2.GetNetActivityMasterFromXML(xnode, IsImport)
                                    If Not IsNothing(CIDX) Then
                                        If IsImport Then
                                            If MyParams.NetActivityMasters.IndexOf(CIDX) > -1 Then GoTo Network_SKIP
                                        End If
                                        MyParams.NetActivityMasters.Add(CIDX)
Network_SKIP:
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' Below version 95, every service is linked to every tariff and every group.
                    ' Example: 3 services with 2 tariffs and 1 group add 3 × 3 = 9 links.
                    If Ver < 95 Then
                        For Each Trf In MyParams.Tarifs
                            For AddG = 0 To MyParams.ClientServices.Count - 1
                                MyParams.ClientServices(AddG).LinkedGUIDs.Add(Trf.GUID)
                            Next
                        Next
                        For Each Grp In MyParams.Groups
                            For AddG = 0 To MyParams.ClientServices.Count - 1
                                MyParams.ClientServices(AddG).LinkedGUIDs.Add(Grp.GUID)
                            Next
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' HaveField and HaveFieldGUID record an Address_Old field created in this step.
                ' NeedWriteField asks for the address copy once clients have loaded.
                Dim HaveField As Boolean = False
                Dim HaveFieldGUID As Long = 0
                Dim NeedWriteField As Boolean = False
                Try
                    ' Fields: below CFGVersion2 60 they go into FieldsList, and an Address_Old
                    ' field is ensured. From 60 on they go into InitedFieldsList, and FieldsList
                    ' stays as emptied on a normal read.
                    If Not IsImport Then MyParams.FieldsList.Clear()
                    If Prg_ver < 60 Then
                        Dim Fields_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Fields/FieldItem")
                        Dim CoreField As Settings.Fields
                        If Not IsNothing(Fields_Nodes) Then
                            For Each xnode As XmlNode In Fields_Nodes
                                Try
                                    Dim SR As Settings.Fields = SLC2.GetFieldsFromXML(xnode, IsImport)
                                    If Not IsNothing(SR) Then
                                        If Not IsNothing(FindIndexCore.FindFields(SR.GUID)) Then SR.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        MyParams.FieldsList.Add(SR)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If

                        CoreField = FindIndexCore.FindFields2("Address_Old")


                        ' Unless NoOldAddress is set, an Address_Old text field is created when
                        ' missing. Its GUID is kept so each client's address can be copied into it
                        ' after clients load.
                        If Core_Base.MyParams.NoOldAddress = False Then
                            If IsNothing(CoreField) Then
                                CoreField = New Settings.Fields(CLng(GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)), "Address_Old", FieldTypeInfo.TextValue, New String() {})
                                Core_Base.MyParams.FieldsList.Add(CoreField)
                                HaveField = True
                                HaveFieldGUID = CoreField.GUID
                            End If
                        End If
                        ' UpdateFields gets a fresh database connection with timeout 15. Below
                        ' CFGVersion2 59 the address copy is also requested.
                        UpdateFields(New SQL("", False, False, False, True, False, False, False, True, False, 15) With {.Timeout = 15}, Nothing, 1, True)

                        If Prg_ver < 59 Then
                            NeedWriteField = True
                        End If
                    Else
                        Dim Fields_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Fields/FieldItem")
                        If Not IsNothing(Fields_Nodes) Then
                            For Each xnode As XmlNode In Fields_Nodes
                                Try
                                    Dim SR As Settings.Fields = SLC2.GetFieldsFromXML(xnode, IsImport)
                                    If Not IsNothing(SR) Then
                                        If Not IsNothing(FindIndexCore.FindFields(SR.GUID)) Then SR.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        MyParams.InitedFieldsList.Add(SR)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' Shortcuts load under the Scripts option, with the usual import skip and GUID
                ' redraw.
                Try
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Scripts) > -1 Then MyParams.Shortcuts.Clear()
                    End If
                    If Opt.IndexOf(ImportOptions.Scripts) > -1 Then
                        Dim Shorcuts_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Shortcuts/ShortcutItem")
                        If Not IsNothing(Shorcuts_Nodes) Then
                            For Each xnode As XmlNode In Shorcuts_Nodes
                                Try
                                    Dim ShortcutItem As Settings.ShortcutInfo = SLC2.GetShortcutFromXML(xnode, IsImport)
                                    If Not IsNothing(ShortcutItem) Then
                                        If IsImport Then
                                            If MyParams.Shortcuts.IndexOf(ShortcutItem) > -1 Then GoTo NextShortcut
                                        End If

                                        If Not IsNothing(FindIndexCore.FindShortcuts(ShortcutItem.GUID)) Then
                                            ShortcutItem.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        End If
                                        MyParams.Shortcuts.Add(ShortcutItem)
NextShortcut:

                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ''Загружаем статусы
                Try
                    ' Statuses: a normal read with Settings starts from six built-in statuses with
                    ' fixed GUIDs, localized names and colours, then adds the file's. A file
                    ' status whose GUID matches one already present gets a new GUID, so a built-in
                    ' is not replaced. Example: a stored status with GUID 1111111111 is kept under
                    ' a fresh random GUID.
                    Dim SSK = ConfFile1.SelectNodes("/MikroBill_config/Statuses/StatusItem")
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            Try
                                MyParams.UsersStatuses.Clear()
                                MyParams.UsersStatuses.AddRange(
                                New Settings.UsersStatusesInfo() _
                                                       {New Settings.UsersStatusesInfo(9999999999, Core_Base.Strings(1170), Color.FromArgb(255, 255, 255).ToArgb),
                                                       New Settings.UsersStatusesInfo(1111111111, Core_Base.Strings(1161), Color.FromArgb(192, 192, 255).ToArgb),
                                                       New Settings.UsersStatusesInfo(2222222222, Core_Base.Strings(1162), Color.FromArgb(255, 224, 192).ToArgb),
                                                       New Settings.UsersStatusesInfo(3333333333, Core_Base.Strings(1163), Color.FromArgb(255, 192, 192).ToArgb),
                                                       New Settings.UsersStatusesInfo(4444444444, Core_Base.Strings(1164), Color.FromArgb(224, 224, 224).ToArgb),
                                                       New Settings.UsersStatusesInfo(5555555555, Core_Base.Strings(1165), Color.FromArgb(255, 255, 192).ToArgb)})
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                    End If
                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                        If Not IsNothing(SSK) Then
                            For Each XnodeItem As XmlNode In SSK
                                Try
                                    Dim SS As Settings.UsersStatusesInfo = SLC2.GetStatusFromXML(XnodeItem, IsImport)
                                    If Not IsNothing(SS) Then
                                        If Not IsNothing(FindIndexCore.FindStatus(SS.GUID)) Then
                                            SS.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                        End If
                                        MyParams.UsersStatuses.Add(SS)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try

                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' On a normal read, the archive entry is ensured here, before binary data and
                ' speed tests load. It is checked again near the end.
                If Not IsImport Then AddArchive()
                Try
                    ' Binary data and speed-test entries are emptied on every normal read
                    ' regardless of Opt, and loaded only under Settings.
                    If Not IsImport Then MyParams.BinaryData.Clear()

                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                        Dim BD_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/BinaryData/BinaryDataItem")
                        For I2 = 0 To BD_Nodes.Count - 1
                            Try
                                Dim RES As Settings.BinaryDataInfo = SLC2.GetBinaryDataFromXML(BD_Nodes(I2), IsImport)
                                If Not IsNothing(RES) Then MyParams.BinaryData.Add(RES)
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try

                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    If Not IsImport Then MyParams.SpeedTest.Clear()

                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                        Dim SpTest_Nodes As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SpeedTest/SpeedTestItem")
                        For I2 = 0 To SpTest_Nodes.Count - 1
                            Try
                                Dim RES As Settings.SpeedTestInfo = SLC2.GetSpeedTestFromXML(SpTest_Nodes(I2), IsImport)
                                If Not IsNothing(RES) Then MyParams.SpeedTest.Add(RES)
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try

                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' OnlyConfig skips client loading below, so UsersArray still holds the clients
                ' already in memory. The per-tariff and per-group client lists of the freshly
                ' loaded tariffs and groups are rebuilt from it by matching GUIDs.
                If OnlyConfig Then
                    Try
                        For I2 = MyParams.Tarifs.Count - 1 To 0 Step -1
                            For I3 = UsersArray.Count - 1 To 0 Step -1
                                If UsersArray(I3).Billing.Tarif.GUID = MyParams.Tarifs(I2).GUID Then
                                    MyParams.Tarifs(I2).UsersFromTarif.Add(UsersArray(I3))
                                End If
                            Next
                        Next
                        For I2 = MyParams.Groups.Count - 1 To 0 Step -1
                            For I3 = UsersArray.Count - 1 To 0 Step -1
                                If UsersArray(I3).Billing.Group.GUID = MyParams.Groups(I2).GUID Then
                                    MyParams.Groups(I2).UsersFromGroup.Add(UsersArray(I3))
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

                ' OnlyConfLoad stops after the configuration lists, before the web folder,
                ' database, clients, router objects and background threads.
                If OnlyConfLoad Then
                    Ver = 999
                    Exit Sub
                End If

                Dim U As Integer
                Dim RemovedUseItem As XmlNodeList = Nothing

                Dim FilledRemovedGUIDs As New List(Of Long)
                Dim FilledRemovedShortGUIDs As New List(Of Long)

                ' The web folder path comes from the Apache attribute of the update item, when
                ' both are present. The web-server edits further down rely on it.
                Try
                    If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/UpdateConfig/UpdateItem")) Then
                        If Not IsNothing(ConfFile1.SelectSingleNode("/MikroBill_config/UpdateConfig/UpdateItem").Attributes.GetNamedItem("Apache")) Then
                            Core_Base.MyParams.WEBFolder = ConfFile1.SelectSingleNode("/MikroBill_config/UpdateConfig/UpdateItem").Attributes.GetNamedItem("Apache").Value
                        End If

                    End If
                Catch ex2 As Exception
                    ErrorToLog(ex2, "", False, False, False)
                End Try

                Try
                    ' Before the program is initialized, each group's router links are pruned of
                    ' GUIDs that match no loaded router. The walk runs backward, so RemoveAt does
                    ' not skip entries. Errors here are ignored.
                    If Not Core_Base.MyParams.Initialized Then

                        For I4 = Core_Base.MyParams.Groups.Count - 1 To 0 Step -1
                            Dim CurGrp As Settings.GroupInfo = Core_Base.MyParams.Groups(I4)
                            For I5 = CurGrp.LinkedTiks.Count - 1 To 0 Step -1
                                Try
                                    Dim Guid As Long = CurGrp.LinkedTiks(I5)
                                    Dim Tik As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(Guid)
                                    If IsNothing(Tik) Then
                                        CurGrp.LinkedTiks.RemoveAt(I5)
                                    End If
                                Catch ex1 As Exception
                                End Try
                            Next
                        Next
                    End If
                Catch ex2 As Exception
                End Try

                Try
                    ' When a LAN named ADs_List exists, its router links are replaced by exactly
                    ' the routers in AdsMikroTiks, whatever the file held.
                    Dim ADLST As Settings.LanListInfo = FindIndexCore.FindLanIndex2("ADs_List")
                    If Not IsNothing(ADLST) Then
                        ADLST.LinkedToTik.Clear()
                        ADLST.LinkedToTik.AddRange(Core_Base.MyParams.AdsMikroTiks)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try

                Try
                    ' SQLD is opened once here and reused for payment parameters and, later, for
                    ' clients. It is closed near the end.
                    If IsNothing(SQLD) Then SQLD = New SQL("", False, False, False, True, False, False, False, True, False, 15) With {.Timeout = 15}
                    If SQLD.isConnected Then
                        ' One traffic table per day, named "trafflow2_" followed by yyyy-MM-dd. It
                        ' is created here if missing, on the separate NetFlow database when
                        ' UseOhterMySQL_NetFlow is set.
                        Core_Base.MyParams.CurTable = "trafflow2_" & Today.ToString("yyyy-MM-dd")
                        Try
                            If Core_Base.MyParams.UseOhterMySQL_NetFlow Then
                                Dim SQ As New SQL("", False, False, False, True, False, True, False, True, False, 15) With {.Timeout = 15}
                                SQ.ExecuteSQL("CREATE TABLE IF NOT EXISTS`" & Core_Base.MyParams.CurTable & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;", True)
                                SQ.ConnectionClose()
                            Else
                                SQLD.ExecuteSQL("CREATE TABLE IF NOT EXISTS`" & Core_Base.MyParams.CurTable & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;", True)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        ' With a connection, ReadYandexes, ReadLiqpays and ReadPaymentParams run
                        ' in that order. ReadStock runs only when CFGVersion2 is 60 or more.
                        ReadYandexes(SQLD)
                        ReadLiqpays(SQLD)
                        ReadPaymentParams(SQLD, False)
                        If Not Prg_ver < 60 Then ReadStock(SQLD, True)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' A service is pruned only when it links to more routers than the loaded count
                    ' plus one. Then every link to an unknown router GUID is removed. Example:
                    ' with 2 routers, 4 links exceed 3 and are checked; 3 links are left as they
                    ' are.
                    For I4 = Core_Base.MyParams.ClientServices.Count - 1 To 0 Step -1
                        Dim SCS As Settings.CustomServiceInfo = Core_Base.MyParams.ClientServices(I4)
                        If SCS.LinkedToTiks.Count > Core_Base.MyParams.ConnectParams.Count + 1 Then
                            For I5 = SCS.LinkedToTiks.Count - 1 To 0 Step -1
                                If IsNothing(FindIndexCore.FindTikIndexFromGUID2(SCS.LinkedToTiks(I5))) Then
                                    SCS.LinkedToTiks.RemoveAt(I5)
                                End If
                            Next
                        End If
                    Next
                Catch ex As Exception
                End Try

                Try
                    ' OnlyConfig skips clients entirely and jumps to the SMS stack. Otherwise a
                    ' normal read empties both client lists, and without the Clients option no
                    ' clients are read at all.
                    If OnlyConfig Then GoTo OnlyConfCheckLine
                    Try
                        If Not IsImport Then
                            UsersArray.Clear()
                            RemovedUsers.Clear()
                        End If
                        If Opt.IndexOf(ImportOptions.Clients) < 0 Then GoTo OnlyConfCheckLine
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try


                    Dim EmptyUsersConfig As Boolean = False
                    If XML_TO_DB Then MyParams.PrevXMLtext = ConfTxt
                    Dim UserOptNode As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/Users/UserItem")
                    If IsNothing(SQLD) Then SQLD = New SQL("", False, False, False, True, False, False, False, True, False, 15) With {.Timeout = 15}
                    ' Users are taken from the database instead of the XML only when all of these
                    ' hold: the file has no UserItem nodes or the database holds clients (a client's
                    ' add, edit or removal is written there at once, the file's copy only at a save),
                    ' XML_TO_DB is on, NO_XML_TO_DB is off, this is not an import or a FullRead, no
                    ' ConfName is set, and Ver is at least 142.
                    ' The database is asked for its clients only where the flags let it be read.
                    Dim UsersFromDB As Boolean = Not (Not XML_TO_DB Or IsImport Or FullRead Or ConfName.Length > 0 Or Ver < 142 Or NO_XML_TO_DB)
                    ' The count query runs only when clients may come from the database, the file
                    ' has UserItem nodes and the connection is up; otherwise DBUsers is Nothing.
                    ' Example: with UsersFromDB true, 500 UserItem nodes and a count of 120, the
                    ' code jumps to the database path. A count of 0, or no connection, reads the
                    ' 500 from the file.
                    Dim DBUsers = If(UsersFromDB AndAlso UserOptNode.Count > 0 AndAlso SQLD.isConnected, SQLD.ReadSQLQuery("SELECT count(*) FROM `users_list`", False), Nothing)
                    If UsersFromDB AndAlso (UserOptNode.Count = 0 OrElse Not IsNothing(DBUsers) AndAlso DBUsers.Count > 0 AndAlso Val(DBUsers(0)(0)) > 0) Then GoTo ReadUsersFromDB
                    ' Reaching here means the file is the source. A missing connection is only
                    ' recorded and logged, and the file read goes on.
                    If Not IsNothing(SQLD) Then
                        If SQLD.isConnected = False Then
                            ConnectDBerrorOnReadUsers = SQLD.SQL_Status
                            WriteToLog("Can`t read data, no conection to DB! (" & SQLD.SQL_Status & ")", False)
                        End If
                    End If

                    Dim FoundUSR As Boolean = False
                    ' ReadedDBUsers is set now. A later jump into the database loop, in the
                    ' empty-config case, finds it true and runs no pass.
                    MyParams.ReadedDBUsers = True
                    ' Removed clients are read first, parsed with the removed flag True. On an
                    ' import, a client name or login already in use gets "_Import_" and a
                    ' timestamp appended, and a taken ShortGUID is redrawn.
                    RemovedUseItem = ConfFile1.SelectNodes("/MikroBill_config/RemovedUsers/UserItem")
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Clients) > -1 Then RemovedUsers.Clear()
                    End If

                    ' Actions and router state sync are held off while clients load. Both flags
                    ' are cleared after the SMS stack, which every path past this point reaches.
                    TemporaruStopActions = True
                    MTstackF.TemporaryNoSyncStates = True

                    For U = 0 To RemovedUseItem.Count - 1
                        Try
                            Dim NewUSR = SLC2.GetUserFromXML(RemovedUseItem.Item(U), True, Prg_ver)
                            If IsImport Then
                                Dim FndUSRidx = FindIndexCore.FindUSRindex(NewUSR.Autorize.Client, False, -1, False)
                                If Not IsNothing(FndUSRidx) Then
                                    NewUSR.Autorize.Client &= "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                End If
                                Dim FndUSRidx2 = FindIndexCore.FindUSRindex2(NewUSR.Autorize.Login, Nothing, False)
                                If Not IsNothing(FndUSRidx2) Then
                                    NewUSR.Autorize.Login &= "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")

                                End If
                                Dim UsrNum As Integer = -1
                                If Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(NewUSR.Autorize.ShortGUID, 0, Nothing, UsrNum)) Then
                                    NewUSR.Autorize.ShortGUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                End If
                            End If

                            If Not IsNothing(NewUSR) Then
                                If IsImport = True Then
                                    ' On an import, CIND gains each removed client's tariff and
                                    ' group GUID when missing. FoundUSR records that something was
                                    ' added.
                                    If Not IsNothing(CIND) Then
                                        If CIND.CashierGroups.IndexOf(CStr(NewUSR.Billing.Tarif.GUID)) < 0 Then
                                            CIND.CashierGroups.Add(CStr(NewUSR.Billing.Tarif.GUID))
                                            FoundUSR = True
                                        End If
                                        If CIND.CashierGroups.IndexOf(CStr(NewUSR.Billing.Group.GUID)) < 0 Then
                                            CIND.CashierGroups.Add(CStr(NewUSR.Billing.Group.GUID))
                                            FoundUSR = True
                                        End If
                                    End If
                                End If
                                ' Removed clients are kept once per ShortGUID, and a later
                                ' duplicate is dropped.
                                If FilledRemovedShortGUIDs.IndexOf(NewUSR.Autorize.ShortGUID) < 0 Then
                                    FilledRemovedShortGUIDs.Add(NewUSR.Autorize.ShortGUID)
                                    RemovedUsers.Add(NewUSR)
                                Else
                                    Dim CIGUID As String = ""
                                End If
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)

                        End Try

                    Next
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Clients) > -1 Then UsersArray.Clear()
                    End If
                    TemporaruStopActions = True
                    MTstackF.TemporaryNoSyncStates = True

                    If Not IsNothing(RemovedUseItem) Then
                        If Not IsNothing(UserOptNode) Then
                            ' With neither clients nor removed clients in the file,
                            ' EmptyUsersConfig is set and the jump skips the client loop, the CIND
                            ' processing and Initialized2.
                            If UserOptNode.Count = 0 And RemovedUseItem.Count = 0 Then
                                EmptyUsersConfig = True
                                GoTo ConfigWithoutUsersFound
                            End If
                        End If

                    End If

                    Dim TimeReadUsers = Now
                    'Read all users
                    For U = 0 To UserOptNode.Count - 1
                        Try
                            ' Active clients get the same import renaming, ShortGUID redraw and
                            ' CIND updates as removed ones. RemovedDate is set to Date.MaxValue.
                            ' They are not checked for duplicate ShortGUIDs.
                            Dim newUSR As User = SLC2.GetUserFromXML(UserOptNode.Item(U), False, Prg_ver)
                            If Not IsNothing(newUSR) Then
                                If IsImport Then
                                    Dim FndUSRidx = FindIndexCore.FindUSRindex(newUSR.Autorize.Client, False, -1, False)
                                    If Not IsNothing(FndUSRidx) Then
                                        newUSR.Autorize.Client &= "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                    End If
                                    FndUSRidx = FindIndexCore.FindUSRindex2(newUSR.Autorize.Login, Nothing, False)
                                    If Not IsNothing(FndUSRidx) Then
                                        newUSR.Autorize.Login &= "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                    End If
                                    Dim UsrNum As Integer = -1
                                    If Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(newUSR.Autorize.ShortGUID, 0, Nothing, UsrNum)) Then
                                        newUSR.Autorize.ShortGUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                                    End If
                                    If Not IsNothing(CIND) Then
                                        If CIND.CashierGroups.IndexOf(CStr(newUSR.Billing.Tarif.GUID)) < 0 Then
                                            CIND.CashierGroups.Add(CStr(newUSR.Billing.Tarif.GUID))
                                            FoundUSR = True
                                        End If
                                        If CIND.CashierGroups.IndexOf(CStr(newUSR.Billing.Group.GUID)) < 0 Then
                                            CIND.CashierGroups.Add(CStr(newUSR.Billing.Group.GUID))
                                            FoundUSR = True
                                        End If

                                    End If
                                End If
                                newUSR.Billing.RemovedDate = Date.MaxValue

                                UsersArray.Add(newUSR)
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' Every 1000th client (U = 0, 1000, 2000, ...) lets the window message
                        ' loop run during long reads.
                        If U Mod 1000 = 0 Then Core_Win.WinDoEvents()
                    Next
                    Dim TimeReadUsersE = CSng((Now - TimeReadUsers).TotalSeconds)


                    FilledRemovedGUIDs.Clear()
                    FilledRemovedShortGUIDs.Clear()
                    FilledRemovedGUIDs = Nothing
                    FilledRemovedShortGUIDs = Nothing

                    If Not IsNothing(CIND) Then
                        CIND.ProcessCashierGroups()
                    End If
                    ' Initialized2 is set only on the file path. The database path and the
                    ' empty-config jump leave it as it was.
                    Core_Base.MyParams.Initialized2 = True

                    GoTo UsersReaded
ReadUsersFromDB:
ConfigWithoutUsersFound:
                    ' Database path: repeats until ReadedDBUsers is true. A pass with no
                    ' connection, no count or a status longer than 5 characters logs an error and
                    ' waits up to 301 × 100 ms, about 30 seconds. The wait ends early when
                    ' ReCheckDBconnection is raised, and that flag is cleared. SQLD is set to
                    ' Nothing at the end of every pass, so the next pass opens a fresh connection.
                    Try
                        Dim cntT As Integer = 0
                        Do Until Core_Base.MyParams.ReadedDBUsers
                            If IsNothing(SQLD) Then SQLD = New SQL("", False, False, False, True, False, False, False, True, False, 15) With {.Timeout = 15}

                            If Not IsNothing(SQLD) Then
                                If Not SQLD.isConnected Then
                                    ConnectDBerrorOnReadUsers = SQLD.SQL_Status
                                    WriteToLog("Can`t read data, no conection to DB! (" & SQLD.SQL_Status & ")", False)
                                    cntT += 1
                                    For T1 = 0 To 300
                                        Thread.Sleep(100)
                                        If ReCheckDBconnection Then
                                            cntT = 0
                                            ReCheckDBconnection = False
                                            Exit For
                                        End If
                                    Next
                                Else
                                    Dim ReadRemoved = SQLD.ReadSQLQuery("SELECT count(*) from `users_list`", False)
                                    Dim ExistingCNT As Integer = -1
                                    Try
                                        If Not IsNothing(ReadRemoved) Then
                                            If ReadRemoved.Count > 0 Then
                                                If IsNumeric(ReadRemoved(0)(0)) Then
                                                    ExistingCNT = CInt(ReadRemoved(0)(0))
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, True)
                                    End Try

                                    If SQLD.SQL_Status.Length > 5 Or ExistingCNT < 0 Then
                                        ConnectDBerrorOnReadUsers = SQLD.SQL_Status
                                        WriteToLog("Can`t read users list, DB read error! (" & SQLD.SQL_Status & ")", True)
                                        cntT += 1
                                        For T1 = 0 To 300
                                            Thread.Sleep(100)
                                            If ReCheckDBconnection Then
                                                cntT = 0
                                                ReCheckDBconnection = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    ' A status of 6 characters or fewer counts as success.
                                    ' ReadedDBUsers is set, which ends the loop, and clients are
                                    ' fetched only when the count is above 0. Example: status ""
                                    ' with count 0 ends the loop with no clients loaded. A status
                                    ' of exactly 6 characters is logged and waited on above (6 >
                                    ' 5), yet still ends the loop here.
                                    If SQLD.SQL_Status.Length < 7 Then MyParams.ReadedDBUsers = True
                                    If ExistingCNT > 0 Then GetDBUsers(SQLD, ExistingCNT, Prg_ver)
                                    If SQLD.SQL_Status.Length < 7 Then ConnectDBerrorOnReadUsers = ""
                                End If
                            Else
                                ConnectDBerrorOnReadUsers = "Can`t read data, no conection to DB!"
                                WriteToLog("Can`t read data, no conection to DB!", True)
                                cntT += 1
                                For T1 = 0 To 300
                                    Thread.Sleep(100)
                                    If ReCheckDBconnection Then
                                        cntT = 0
                                        ReCheckDBconnection = False
                                        Exit For
                                    End If
                                Next
                            End If
                            SQLD = Nothing
                        Loop

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
UsersReaded:
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' After clients load, the Address_Old field is looked up again. When the address
                ' copy was requested, the field is updated and each client's Address is stored in
                ' it.
                Dim FndDenyID As Settings.Fields = FindIndexCore.FindFields2("Address_Old")

                If NeedWriteField Then
                    UpdateFields(New SQL("", False, False, False, True, False, False, False, True, False, 15) With {.Timeout = 15}, FndDenyID, 1, True)
                End If
                For U2 = 0 To UsersArray.Count - 1
                    Dim CUR = UsersArray(U2)
                    Dim Addr = CUR.PersonalInfo.ContractWithoutPreffix
                    If Not IsNothing(FndDenyID) Then
                        If NeedWriteField Then AddFieldValue(CUR, FndDenyID.GUID, CUR.PersonalInfo.Address)
                    End If
                Next
                ' Below CFGVersion2 80, AddIPandPool is raised.
                If Prg_ver < 80 Then
                    AddIPandPool = True
                End If

OnlyConfCheckLine:

                Try
                    SLC.LastSaveCFGTime = Now

                    ' The SMS stack is emptied on a normal read and loaded under Settings. An item
                    ' repeating a GUID already taken is dropped. Example: three items with GUIDs
                    ' 5, 7 and 5 load two.
                    Dim SMS_Node As XmlNodeList = ConfFile1.SelectNodes("/MikroBill_config/SMS_STACK_Items/SMS_STACK_Item")
                    Dim SMStack_CIDs As New List(Of Long)

                    If Not IsImport Then MyParams.SMS_Stack.Clear()

                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                        For C = 0 To SMS_Node.Count - 1
                            Try
                                Dim SMSCW As Settings.SMS_SEND_INFO = SLC2.Get_SMS_STACK_FromXML(SMS_Node(C), False)

                                If Not IsNothing(SMSCW) Then
                                    If SMStack_CIDs.IndexOf(SMSCW.GUID) < 0 Then
                                        MyParams.SMS_Stack.Add(SMSCW)
                                        SMStack_CIDs.Add(SMSCW.GUID)
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' Actions and sync are re-enabled and the document is released. OnlyConfig reads,
                ' which jump past the client code, also pass these lines.
                TemporaruStopActions = False
                MTstackF.TemporaryNoSyncStates = False
                ConfFile1 = Nothing

                ' Router objects are rebuilt from scratch, one per connection. Each holds three
                ' objects made from the connection's GUID, a controller, an empty builder list and
                ' the connection itself, and its first object's Parent points back to the holder.
                ' IamaFirstTik is set on each one as it is added.
                MyParams.MTikObjects.Clear()

                Try
                    For C = 0 To MyParams.ConnectParams.Count - 1
                        Try
                            Dim AA As MikroTikObjects
                            AA = New MikroTikObjects(New MikroTik(MyParams.ConnectParams(C).GUID), New MikroTik(MyParams.ConnectParams(C).GUID), New MikroTik(MyParams.ConnectParams(C).GUID), New MT_Controller(Nothing), New List(Of StringBuilder), MyParams.ConnectParams(C))
                            AA.Mikro.Parent = AA
                            ' Files with CFGVersion2 below 15 ask every router object for a full
                            ' clean.
                            If Prg_ver < 15 Then AA.NeedFullClean = True
                            MyParams.MTikObjects.Add(AA)
                            MyParams.MTikObjects(MyParams.MTikObjects.Count - 1).MTik.IamaFirstTik = True
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' The first router object is always tied to the first connection. The background
                ' loop's next pass hands the routers to their threads (ReFillMikroTiks).
                Try
                    If MyParams.MTikObjects.Count > 0 Then
                        MyParams.MTikObjects(0).MTik.IamaFirstTik = True
                        If MyParams.ConnectParams.Count > 0 Then
                            MyParams.MTikObjects(0).MyConnection = MyParams.ConnectParams(0)
                        End If
                    End If
                    NextReinitTiksTime = Now
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' An SMS service is created only when none exists. The loop jumps past the
                ' creation at the first service of that type.
                For A1 = 0 To MyParams.ClientServices.Count - 1
                    If MyParams.ClientServices(A1).ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SMSservice Then GoTo SMSServiceCreated
                Next
                Try
                    Dim CServ As New List(Of Long)
                    CServ.Add(12211221122112)
                    ' The new service is linked to one fixed GUID, gets localized name and comment
                    ' strings, and has its second payment period set to Everymonth.
                    Dim SMSserv = New Settings.CustomServiceInfo(Core_Base.Strings(1035), 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, 0, 0, True, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.SMSservice, False, 0, 0, CServ)
                    SMSserv.Comment = Core_Base.Strings(1151)
                    SMSserv.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    MyParams.ClientServices.Add(SMSserv)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
SMSServiceCreated:
                ' The same check and creation run for an e-mail service. Since both are added only
                ' when missing, repeated reads do not duplicate them.
                For A1 = 0 To MyParams.ClientServices.Count - 1
                    If MyParams.ClientServices(A1).ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.EmailService Then GoTo EmailServiceCreated
                Next
                Try
                    Dim CServ As New List(Of Long)
                    CServ.Add(12211221122112)
                    Dim SMSserv = New Settings.CustomServiceInfo(Core_Base.Strings(1148), 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, 0, 0, True, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.EmailService, False, 0, 0, CServ)
                    SMSserv.Comment = Core_Base.Strings(1152)
                    SMSserv.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    MyParams.ClientServices.Add(SMSserv)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
EmailServiceCreated:
                ' When the Address_Old field was just created in the fields step, each client's
                ' address is stored in it.
                If HaveField Then

                    For A3 = UsersArray.Count - 1 To 0 Step -1
                        Dim CurUSR = UsersArray(A3)
                        AddFieldValue(CurUSR, HaveFieldGUID, CurUSR.PersonalInfo.Address)
                    Next

                End If

                Try
                    ' From CFGVersion2 60 on, stock is also parsed on a background thread named
                    ' Stock_BG_reader. Naming is wrapped separately, so a failure there does not
                    ' stop the start.
                    If Not Prg_ver < 60 Then
                        Dim NewStockParsing As New ReadStock2_BGclass(Nothing, False)
                        Dim NewStockParsingThrd As New Thread(AddressOf NewStockParsing.Go)
                        Try
                            NewStockParsingThrd.Name = "Stock_BG_reader"
                        Catch : End Try
                        NewStockParsingThrd.Start()
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Try
                    ' Below CFGVersion2 72, the first SMS service and the first e-mail service are
                    ' put on AutoAddServices when their auto flags are set.
                    If Prg_ver < 72 Then
                        If Core_Base.MyParams.AutoSMSservice Then
                            For Each Serv In Core_Base.MyParams.ClientServices
                                If Serv.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                                    Core_Base.MyParams.AutoAddServices.Add(Serv.GUID)
                                    Exit For
                                End If
                            Next
                        End If
                        If Core_Base.MyParams.AutoEmailService Then

                            For Each Serv In Core_Base.MyParams.ClientServices
                                If Serv.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.EmailService Then
                                    Core_Base.MyParams.AutoAddServices.Add(Serv.GUID)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try

                If Not Core_Base.MyParams.WriteLogs Then WriteToLog("Logging disabled.", False)
                ' The client LAN buffer refresh is requested again now that LANs and clients are
                ' loaded, and flow ports are analysed after it.
                Core_Base.MyParams.RefreshClientsLanBuffer = True
                AnalyseFlowPorts()

                Dim Timer4 As Double = (Now - Timer2).TotalMilliseconds

                Try
                    ' Below CFGVersion2 95, toponyms are read with SQLD as it stands. On the
                    ' database client path, SQLD is Nothing after that loop.
                    If Prg_ver < 95 Then
                        Timer2 = Now
                        ReadToponyms(SQLD, False)
                        UpdToponymLevel(True)
                        Timer4 = (Now - Timer2).TotalMilliseconds
                        Dim CurTimer As String = ""
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    If NeedAutoAgentUpdate Then SetAgentParams(True)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' The web config is written. Then saving and SMS sending, held off since the
                ' start, are allowed again, and LastReadCFG is stamped.
                WriteWEBConfig()

                NoSave = False
                MyParams.NoSendSMS = False
                LastReadCFG = Now
                ' Each router's tariff links are pruned of GUIDs that match no loaded tariff. The
                ' walk runs backward, so RemoveAt does not skip entries.
                Try
                    For C = 0 To MyParams.ConnectParams.Count - 1
                        For R = MyParams.ConnectParams(C).LinkedTarifs.Count - 1 To 0 Step -1
                            Dim LT As Long = MyParams.ConnectParams(C).LinkedTarifs(R)
                            Dim GGf = FindIndexCore.FindTarifIndexFromGUID(LT)
                            If IsNothing(GGf) Then
                                MyParams.ConnectParams(C).LinkedTarifs.RemoveAt(R)
                            End If
                        Next
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try


                Try
                    ' The agents' server starts once: a later read (an import, a restore) leaves the
                    ' running one, whose listener holds the agents' port.
                    If MyParams.UseAgent And NO_AGENT = False And IsNothing(Agent_Connector) Then
                        Agent_Connector = New Thread(AddressOf Agent.GoConector)
                        Try
                            Agent_Connector.Name = "Agent_connector"
                        Catch
                        End Try
                        Agent_Connector.Start()
                        Agent_Transport = New Thread(AddressOf Agent.GoTCPTransport)
                        Try
                            Agent_Transport.Name = "Agent_transport"
                        Catch
                        End Try
                        Agent_Transport.Start()
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' The mail reader starts once: only when its payment option is on and no
                    ' reader object exists yet. A repeated read leaves a running one alone.
                    If BG_Mailing Is Nothing And MyParams.UseEmailPayment Then
                        BG_Mailing = New Mail_BG
                        POP3_Read_Thread = New Thread(AddressOf BG_Mailing.Go)
                        Try
                            POP3_Read_Thread.Name = "POP3_Reader"
                        Catch
                        End Try
                        POP3_Read_Thread.Start()
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' The SMS reader follows the same rule as the mail reader, keyed to
                    ' UseSMSPayment and BG_SMS_Read.
                    If BG_SMS_Read Is Nothing And MyParams.UseSMSPayment Then
                        BG_SMS_Read = New SMS_BG_Read
                        BG_SMS_Read_Thread = New Thread(AddressOf BG_SMS_Read.Go)
                        Try
                            BG_SMS_Read_Thread.Name = "SMS_Reader"
                        Catch
                        End Try
                        BG_SMS_Read_Thread.Start()
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Dim TimeDelay As Double = (Now - Timer).TotalSeconds
                Try
                    ' The shared connection is closed once all database work of the read is done.
                    ' A failure to close is only logged.
                    If Not IsNothing(SQLD) Then SQLD.ConnectionClose()
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' Only the local alias is cleared. Everything after this uses Core_Base.MyParams
                ' directly.
                MyParams = Nothing
                ' An archive entry is added when none is found, even on an import, which skipped
                ' the earlier AddArchive.
                FirstTar = FindIndexCore.FindArchiveIndex()

                If IsNothing(FirstTar) Then AddArchive()

                ' Flow threads are checked and a new DHCP filler thread is started, as on the
                ' other exits of this method.
                CheckFlowThreads()
                Fill_Dhcp = New BG_FILL_DHCP
                Fill_Dhcp_Trds = New Thread(AddressOf Fill_Dhcp.Go)
                Fill_Dhcp_Trds.Start()
                ' Assigning RefreshTime to itself has an effect only through the property's
                ' setter.
                Core_Base.MyParams.RefreshTime = Core_Base.MyParams.RefreshTime

                ' Below CFGVersion2 16 the admin cashier is added. A file without CFGVersion2
                ' (Prg_ver 999) has the admin cashiers checked. Both cases are followed by an
                ' unconditional CheckAdminCashiers a few steps later.
                If Prg_ver < 16 Then
                    AddAdminCashier()
                ElseIf Prg_ver = 999 Then
                    CheckAdminCashiers()
                End If
                ' Below CFGVersion2 17, without /FORCE_WEB_UPDATE and when the web folder is not
                ' reached over FTP, the web server's configuration beside the web folder is
                ' edited. Example with a backslash delimiter: "C:\srv\htdocs\" is trimmed to
                ' "C:\srv\htdocs". The last backslash is at position 7, so the file is
                ' "C:\srv\conf\httpd.conf".
                If Prg_ver < 17 And Not Environment.CommandLine.ToUpper.Contains("/FORCE_WEB_UPDATE") Then
                    Dim Apache_Folder As String = Core_Base.MyParams.WEBFolder.Trim.TrimEnd(CChar(PathDelemiter))
                    Try

                        If Apache_Folder.Length > 2 And Not Core_Base.MyParams.WEB_FTP Then
                            Dim ch As Integer = InStrRev(Apache_Folder, PathDelemiter)
                            If ch > 0 Then
                                Dim NewF As String = Mid(Apache_Folder, 1, ch) & "conf\httpd.conf"
                                Dim ApacheConf() As String = File.ReadAllLines(NewF, New UTF8Encoding)
                                For A = 0 To ApacheConf.Length - 1
                                    ' Only the first line mentioning mod_rewrite that starts with
                                    ' "#" is uncommented. The file is rewritten and the service
                                    ' stopped and started; later lines are not examined.
                                    If ApacheConf(A).Contains("mod_rewrite") Then
                                        If ApacheConf(A).Trim.Chars(0) = "#" Then
                                            ApacheConf(A) = ApacheConf(A).Trim.TrimStart("#"c)
                                            File.WriteAllLines(NewF, ApacheConf, New UTF8Encoding)
                                            Core_Win.WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                                            Core_Win.WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    Try

                        Apache_Folder = Core_Base.MyParams.WEBFolder.Trim.TrimEnd(CChar(PathDelemiter))
                        If Apache_Folder.Length > 2 And Not Core_Base.MyParams.WEB_FTP And Not Environment.CommandLine.ToUpper.Contains("/FORCE_WEB_UPDATE") Then
                            Dim ch As Integer = InStrRev(Apache_Folder, PathDelemiter)
                            If ch > 0 Then
                                Dim NewF As String = PreparePath(Mid(Apache_Folder, 1, ch) & "php5\php.ini")
                                Dim ApacheConf() As String = File.ReadAllLines(NewF, New UTF8Encoding)
                                For A = 0 To ApacheConf.Length - 1
                                    ' A commented mbstring extension line, compared with spaces
                                    ' removed, is replaced by the active form. The same rewrite
                                    ' and service restart follow, and the search stops there.
                                    If ApacheConf(A).Replace(" ", "").Trim.StartsWith(";extension=php_mbstring.dll") Then
                                        ApacheConf(A) = "extension=php_mbstring.dll"
                                        File.WriteAllLines(NewF, ApacheConf, New UTF8Encoding)
                                        Core_Win.WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                                        Core_Win.WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
                ' Below CFGVersion2 77, a StopAds service is ensured, searched from the end of the
                ' list. A new one gets a random GUID and takes its visibility from the StopAds
                ' setting; when that setting is on, it is also linked to the fixed GUID.
                If Prg_ver < 77 Then
                    Dim FoundBasovServ As Settings.CustomServiceInfo = Nothing
                    For C = Core_Base.MyParams.ClientServices.Count - 1 To 0 Step -1
                        If Core_Base.MyParams.ClientServices(C).ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.StopAds Then
                            FoundBasovServ = Core_Base.MyParams.ClientServices(C)
                            Exit For
                        End If
                    Next
                    If IsNothing(FoundBasovServ) Then


                        FoundBasovServ = New Settings.CustomServiceInfo
                        FoundBasovServ.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.StopAds
                        FoundBasovServ.GUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                        FoundBasovServ.IsVisible = Core_Base.MyParams.StopAds
                        If Core_Base.MyParams.StopAds Then
                            FoundBasovServ.LinkedGUIDs.Add(12211221122112)
                        End If
                        FoundBasovServ.Name = Core_Base.Strings(1663)
                        Core_Base.MyParams.ClientServices.Add(FoundBasovServ)
                    End If
                    ' With StopAds on, every client gets a CurServiceInfo for that service dated
                    ' now. The clients are walked in a copy of UsersArray.
                    If Core_Base.MyParams.StopAds Then
                        Dim CurUSRS As New List(Of User)
                        CurUSRS.AddRange(UsersArray)
                        For U = CurUSRS.Count - 1 To 0 Step -1
                            Dim cUSR As User = CurUSRS(U)
                            cUSR.Billing.CurServices.Add(New CurServiceInfo(cUSR, FoundBasovServ.GUID, Now, "", 0, Now, "", Date.MaxValue))
                        Next
                        CurUSRS.Clear()
                        CurUSRS = Nothing
                    End If
                End If
                ' The file's CFGVersion2 is kept as LastCFG_Ver, or 999 when the attribute was
                ' absent.
                Core_Base.MyParams.LastCFG_Ver = Prg_ver
                CheckAdminCashiers()
                AddDbgCashier()
                ' Below 30, traffic flow is enabled; below 84, UpdateTelegramHooks runs; below 85,
                ' each client's PaysCountInCurTariff is set to 1.
                If Prg_ver < 30 Then
                    EnableTrafficFlow()
                End If
                If Prg_ver < 84 Then UpdateTelegramHooks()
                If Prg_ver < 85 Then
                    Try
                        Dim CurUSRS As New List(Of User)
                        CurUSRS.AddRange(UsersArray)
                        For U = CurUSRS.Count - 1 To 0 Step -1
                            Dim cUSR As User = CurUSRS(U)
                            cUSR.Billing.PaysCountInCurTariff = 1
                        Next
                        CurUSRS.Clear()
                        CurUSRS = Nothing
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try

                End If
                Try
                    ' Initialized is set here, at the end of a full read, after clients and
                    ' routers exist. Below CFGVersion2 93, client dates are marked for processing.
                    Core_Base.MyParams.Initialized = True
                    If Prg_ver < 93 Then
                        Core_Base.MyParams.NeedToProcessUserDates = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                ' Ver returns to 999 for the rest of the program.
                Ver = 999
                Try
                    ' More than 30000 clients switches on SlowScriptMode. A FIX.001 file in
                    ' ConfPath is deleted, and errors here are ignored.
                    If UsersArray.Count > 30000 Then
                        SlowScriptMode = True
                    End If
                    If File.Exists(PreparePath(ConfPath & "\FIX.001")) Then
                        File.Delete(PreparePath(ConfPath & "\FIX.001"))
                    End If
                Catch ex As Exception

                End Try

                ' The recently_edited table is emptied through the delayed SQL stack rather than
                ' by a direct query.
                AddToSQLStack("DELETE FROM `recently_edited`", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

            End If

        End Sub


    End Class
End Namespace
