' Loads the program's whole in-memory configuration from an XML file, or reads users from the
' database when the file holds none or falls slightly behind it, and then runs start-up upgrades
' and starts background workers. ReadCFG tries candidate files in order and keeps the first that
' parses: the resolved file, then (only when no explicit path is passed) its temporary copy, a
' fixed backup, today's backup and up to 16 newest files in Backup. It then fills the collections
' in MyParams section by section through the SLC2 readers, each section inside its own Try, so a
' bad item or section is logged and the load goes on. Opt selects which sections are touched, and
' IsImport merges into the existing collections instead of replacing them, renaming clashing
' GUIDs, logins and client names. The Only* flags end the call at fixed points, and cfgVer and
' Core_Base.Ver drive one-off migrations for older files before Core_Base.Ver is set back to 999.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Friend Class SaveLoadCore

    ''' <summary>
    ''' Opt lists the sections to read, and Nothing means every ImportOptions value. A Conf longer
    ''' than 3 characters replaces the resolved path. Any non-empty Conf, even 1 to 3 characters
    ''' long, also turns off every fallback candidate. IsImport merges the file into what is already
    ''' loaded. OnlyConfig stops after settings, OnlyParams after cashiers, and OnlyConfLoad before
    ''' the database and user stage. CIND, when given, collects the GUIDs of the groups and tariffs
    ''' read here, and of the tariffs and groups that imported users belong to.
    ''' </summary>
    Friend Sub ReadCFG(Optional ByVal Conf As String = "", Optional ByVal IsImport As Boolean = False, Optional ByVal Opt As List(Of ImportOptions) = Nothing, Optional ByVal FullRead As Boolean = False, Optional ByVal OnlyConfig As Boolean = False, Optional ByVal OnlyParams As Boolean = False, Optional ByVal OnlyConfLoad As Boolean = False, Optional ByVal CIND As CashierInfo = Nothing)
        Dim myTarifInd As TarifInfo
        ' Stays 999 when the Config node has no CFGVersion2 attribute. In that case every "cfgVer
        ' < N" migration below is skipped, and after the load CheckAdminCashiers is called for it.
        Dim cfgVer As Integer = 999
        Dim cfgVer2 As String = ""
        ' Reset to 0 so no value from an earlier call stands as a version. It becomes 999 once a
        ' candidate file loads, and then the file's numeric CFGVersion if it has one.
        Core_Base.Ver = 0

        Try
            If IsWin Then
                ' On Windows only, a flag file under the all-users profile sets NeedToReinitHTTPS
                ' and is deleted at once. One flag file therefore triggers the request a single
                ' time, and any failure here is only logged.
                Dim FlagFile As String = Core_Unix.Environ("%allusersprofile%") & "\MikroBILL\REINIT_HTTPS"
                If System.IO.File.Exists(FlagFile) Then
                    NeedToReinitHTTPS = True
                    System.IO.File.Delete(FlagFile)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        With MyParams

            ' Nothing for Opt means every section. Enum.GetValues yields each ImportOptions value,
            ' so every later Opt.IndexOf check finds its option.
            If IsNothing(Opt) Then
                Opt = New List(Of ImportOptions)
                Opt.AddRange(System.Enum.GetValues(GetType(ImportOptions)))
            End If

            ' ConfPath is created up front, so the later existence checks and writes under it have
            ' a directory to work in.
            If Not Directory.Exists(ConfPath) Then
                Directory.CreateDirectory(ConfPath)
            End If

            Dim dtm As Date = Now

            .RefreshClientsLanBuffer = True

            MyParams.FirstLimitsCalculated = False
            If FullRead Then
                ' FullRead can only switch DB_To_Money_initialized on. A partial read leaves
                ' whatever value it already had.
                .DB_To_Money_initialized = True
            End If

            If IsImport Then
                FullWriteDBusers = True 'Поскольку мы добавляем юзверей из конфига, полная запись конфига в БД неизбежна
                OnThisRunFullWriteToDB = True
            End If
            ' SMS sending is held off for the whole load and switched back on only near the end of
            ' the full path. The early returns (no file, OnlyConfig, OnlyParams, OnlyConfLoad)
            ' leave it off.
            .NoSendSMS = True

            Global_Conf = Conf

            ' A marker file in ConfPath sets OUT_OF_MEMORY_ERROR and is logged. This method only
            ' reads the marker and never deletes it.
            OUT_OF_MEMORY_ERROR = IO.File.Exists(PreparePath(ConfPath & "\OUT_OF_MEMORY_ERROR"))
            If OUT_OF_MEMORY_ERROR Then WriteToLog("Detected out of memory on last MikroBILL run!", True)

            Dim rCONF As String = PreparePath(ConfPath & "\MikroBILL.xml")
            If ConfName.Length > 0 Then rCONF = PreparePath(ConfPath & "\" & ConfName)

            ' Path priority is the default file name, then ConfName if set, then Conf itself if it
            ' is longer than 3 characters. For example, ConfName "site.xml" with no Conf gives
            ' ConfPath\site.xml, while a Conf of "a.x" leaves that path as it is.
            If Conf.Length > 3 Then rCONF = Conf
            .ConfFile = rCONF
            Dim dtmFrFile As Date = Now
            ' IncorrectLoad is true whenever a save.mb file sits in ConfPath. This method only
            ' reads that flag and neither creates nor removes the file.
            MyParams.IncorrectLoad = IO.File.Exists(PreparePath(ConfPath & "\save.mb"))
            '###########read Config

            Dim rCONF_TMP As String
            ' For a ConfName of 4 or more characters, the temporary copy is ConfName plus "_tmp",
            ' used as given rather than joined to ConfPath. Shorter names fall back to the default
            ' temporary file in ConfPath.
            If ConfName.Length < 4 Then rCONF_TMP = PreparePath(ConfPath & "\MikroBILL.xml_tmp") Else rCONF_TMP = ConfName & "_tmp"
            Dim rCONF_BCK As String = PreparePath(ConfPath & "\MikroBILL.backup")
            Dim dtmR_CNF_BCK As String = rCONF_BCK
            ' The daily backup name joins day, month and year with dots, each unpadded, so a
            ' single-digit day or month gives a one-digit part in the file name.
            Dim rCONF_BCK2 As String = PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & ".xml")
            Dim paths As New List(Of String)
            ' Candidates are tried in list order: the resolved path first, then, only when no Conf
            ' was passed, the temporary copy, the fixed backup and today's backup. A file that
            ' does not exist is never added, so every entry existed when the list was built.
            If System.IO.File.Exists(rCONF) Then paths.Add(rCONF)
            If Conf.Length = 0 Then
                If System.IO.File.Exists(rCONF_TMP) Then paths.Add(rCONF_TMP)
                If System.IO.File.Exists(rCONF_BCK) Then paths.Add(rCONF_BCK)
                If System.IO.File.Exists(rCONF_BCK2) Then paths.Add(rCONF_BCK2)
            End If
            Dim xmlDoc As XmlDocument
            Dim tn As Integer
            Dim tmp As String = ""

            Try


                If Not IsWin Then
                    ' File systems outside Windows are case-sensitive. A backup folder spelled
                    ' with another casing is therefore renamed to "Backup" before it is searched,
                    ' and only when no "Backup" folder already exists. Rename errors are logged
                    ' and the load continues.
                    If System.IO.Directory.Exists(PreparePath(ConfPath & "\BackUP\")) And Not System.IO.Directory.Exists(PreparePath(ConfPath & "\Backup\")) Then
                        System.IO.Directory.Move(PreparePath(ConfPath & "\BackUP\"), PreparePath(ConfPath & "\Backup\"))
                    End If
                    If System.IO.Directory.Exists(PreparePath(ConfPath & "\BackUp\")) And Not System.IO.Directory.Exists(PreparePath(ConfPath & "\Backup\")) Then
                        System.IO.Directory.Move(PreparePath(ConfPath & "\BackUp\"), PreparePath(ConfPath & "\Backup\"))
                    End If
                End If

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' Files from the Backup folder join the candidates only when no Conf was passed. An
            ' explicit path therefore never falls back to older backups.
            If System.IO.Directory.Exists(PreparePath(ConfPath & "\Backup\")) And Conf.Length = 0 Then

                ' A failure while listing the folder is swallowed without logging, leaving only
                ' the candidates gathered before it.
                Try
                    Dim dirInfo As DirectoryInfo = New DirectoryInfo(PreparePath(ConfPath & "\Backup\"))
                    Dim Files() As FileInfo = dirInfo.GetFiles("*.xml")

                    ' Files are sorted oldest to newest by creation time and walked from the end,
                    ' so the newest come first. k is checked before each add and the loop leaves
                    ' once k exceeds 15, so at most 16 files are added: with 20 backups, the 16
                    ' newest join the list after the earlier candidates.
                    Dim FilesS() As FileInfo = Files.OrderBy(Function(p) p.CreationTime).ToArray()

                    Dim k As Integer = 0

                    For i = FilesS.Length - 1 To 0 Step -1
                        If k > 15 Then Exit For
                        k += 1
                        paths.Add(FilesS(i).FullName)
                    Next

                Catch ex As Exception

                End Try

            End If

            xmlDoc = New XmlDocument
            If Not IsImport Then
                ' On a normal load the tariffs and deny list are emptied before any file is
                ' parsed. An import leaves them in place so the file's entries can be merged in.
                If Opt.IndexOf(ImportOptions.Tariffs) > -1 Then .Tarifs.Clear()
                If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then .DenyList.Clear()
            End If

            tn = 0
            tmp = ""
            If paths.Count > 0 Then
                ' Each candidate is tried in turn. The first one that loads leaves through Exit
                ' Do, and any exception is logged and moves tn on to the next path. With an empty
                ' list the loop never runs and xmlDoc stays empty.
                Do
                    Try
                        Dim pt As String = paths(tn)

                        ' A full load parses the whole file. OnlyParams, OnlyConfLoad and
                        ' OnlyConfig parse only the file's header, which is far cheaper on large
                        ' files.
                        If Not OnlyParams And Not OnlyConfLoad And Not OnlyConfig Then

                            Dim allFL() As String = System.IO.File.ReadAllLines(paths(tn), New System.Text.UTF8Encoding)
                            If allFL.Count > 1 Then
                                If allFL(allFL.Count - 2) = "</Config>" Then
                                    WriteToLog("[dbg] Repair xml file!")
                                    allFL(allFL.Count - 2) = ""
                                    If allFL(2).Contains("CFGVersion") Then
                                        allFL(2) = allFL(2) & "</Config>"
                                        File.WriteAllLines(paths(tn), allFL, New System.Text.UTF8Encoding)
                                    End If
                                End If
                            End If

                            xmlDoc.Load(pt)

                        Else

                            Dim f As IO.StreamReader = IO.File.OpenText(paths(tn))
                            Dim tstr As String = ""
                            ' Header-only read: lines are joined without separators until the text
                            ' contains "<Program " or the file ends, and then the root closing tag
                            ' is appended. LoadXml succeeds only if that prefix plus the tag is
                            ' well-formed, for example when the Program element closes on the line
                            ' where it starts. Otherwise the exception moves the loop on to the
                            ' next candidate.
                            While Not tstr.Contains("<Program ") AndAlso Not f.EndOfStream
                                tstr &= f.ReadLine()
                            End While
                            tstr &= "</MikroBill_config>"
                            f.Close()
                            f.Dispose()
                            xmlDoc.LoadXml(tstr)

                        End If

                        ' Marks that a document is loaded. With Ver at 999, each If(Ver < 113,
                        ' ...) just below picks the path without the "Program/" step. The file's
                        ' real version is applied only after the loop.
                        Core_Base.Ver = 999
                        If Not OnlyParams Then
                            Dim CashierNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "Cashiers/CashierItem")
                            Dim TiksNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "TelnetConnections/TelnetItem")
                            Dim ScriptNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "Scripts/ScriptItem")
                            Dim TriggersNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/TriggersItems/TriggerItem")
                            Dim DHCPpollsNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/DHCPpools/DHCPpoolItem")
                            Dim DenyNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/LansDeny/DenyItem")
                            Dim LansNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Lans/LanItem")
                            Dim SMS_TemplatesNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SMSTemplates/SMSTemplateItem")
                            Dim ServicesNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/CustomServices/ServiceItem")
                            Dim TurboNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/TurbosItems/TurboItem")
                            Dim DelayedPaysNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/DelayedPaysItems/DelayedPayItem")
                            Dim ReservingNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/ReservingItems/ReservingItem")
                            Dim DiscountNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/PayDiscounts/DiscountItem")
                            Dim BonusNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/PayBonuses/BonusItem")
                            Dim MoneyAccountsNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/MoneyAccounts/MoneyAccountItem")
                            Dim GropNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/GroupsItems/GroupItem")
                            Dim TikNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "MikroTiks/MikroTikItem")
                            Dim SMSCardNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SMSCards/SMSCardItem")
                            Dim TicketMastersNods As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/TicketMasters/MasterItem")
                            Dim NetActivityMastersNods As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/NetActivityMasters/NetMasterItem")
                            Dim ShortcutsNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Shortcuts/ShortcutItem")
                            Dim StatusNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Statuses/StatusItem")
                            Dim ProfileNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Users/UserItem")
                        End If

                        ' Reached only when loading succeeded, so the first readable candidate
                        ' wins and later ones are never opened or repaired.
                        Exit Do

                    Catch ex As Exception
                        ErrorToLog(ex, , True)
                    End Try
                    tn += 1
                Loop While tn < paths.Count
            End If


            ' No document was loaded because no candidate file existed. The load starts from
            ' defaults, makes sure an administrator cashier exists, records the database status
            ' and returns without reading any section.
            If xmlDoc.InnerXml.Length = 0 Then
                ReadUpdateParams()
                .Initialized = True

                CheckFlowThreads()
                Dim b As New BG_FILL_DHCP
                ' DHCP filling runs on its own thread. ReadCFG does not wait for it, so it
                ' overlaps with the rest of start-up.
                Dim k As New Thread(AddressOf b.Go)
                k.Start()

                ' If a cashier with the default login and password is already present, creation is
                ' skipped by jumping to adminFound. A second such cashier is therefore never
                ' added.
                For i = 0 To MyParams.CashiersList.Count - 1
                    If MyParams.CashiersList(i).CashierLogin = "Admin" And MyParams.CashiersList(i).CashierPassword = "Admin" Then
                        GoTo adminFound
                    End If
                Next

                ' The new cashier gets access to every tariff and group held at this point, plus
                ' NullTarif and NullGroup. Every permission flag in the "||"-joined string is set
                ' to True.
                Dim tarifsAndGroups As New List(Of String)
                For Each trf In MyParams.Tarifs
                    tarifsAndGroups.Add(trf.GUID)
                Next
                tarifsAndGroups.Add(NullTarif.GUID)
                For Each grp In MyParams.Groups
                    tarifsAndGroups.Add(grp.GUID)
                Next
                tarifsAndGroups.Add(NullGroup.GUID)
                Dim nc As New CashierInfo("Admin", "Admin", "True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True", tarifsAndGroups, "", 0L, "", "", New List(Of ULong), New List(Of ULong), 0L, 0L, Nothing)
                AddStandartTools(nc)
                MyParams.CashiersList.Add(nc)
adminFound:
                AddDbgCashier()
                AddAdminCashier()
                Core_Base.Ver = 999
                ' The connection is opened here so its SQL_Status can be stored in
                ' ConnectDBerrorOnReadUsers, with a 15-second timeout.
                Dim sqlCon As New SQL("", False, False, False, True, False, False, False, True)
                sqlCon.Timeout = 15
                ConnectDBerrorOnReadUsers = sqlCon.SQL_Status
                ' IsImport is False on this path, so the service port is always initialized here
                ' with False.
                If Not IsImport Then InitServicePort(IsImport)
                MyParams.Initialized = True
                Exit Sub
            Else
                WriteToLog("Loaded file = " & rCONF)

                Try
                    If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Config")) Then
                        ' CFGVersion goes to cfgVer2 as text and later drives Core_Base.Ver.
                        ' CFGVersion2 is converted implicitly into the Integer cfgVer that the
                        ' readers and migrations below receive. A non-numeric CFGVersion2 throws,
                        ' the catch logs it, and the rest of this block's attributes are not read.
                        If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion")) Then cfgVer2 = xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion").Value
                        If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion2")) Then cfgVer = xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("CFGVersion2").Value
                        If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("FileVersion")) Then
                            .PrevMikroBILLver = xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("FileVersion").Value
                            Dim fv As String = xmlDoc.SelectSingleNode("/MikroBill_config/Config").Attributes.GetNamedItem("FileVersion").Value
                            ' FileVersion is split on dots, and its third part decides
                            ' NeedCheckFields: a third part of 3 or less sets it. A missing or
                            ' non-numeric third part is swallowed by the inner catch and leaves
                            ' the flag as it was.
                            Dim td() As String = fv.Split("."c)
                            Try
                                If CInt(td(2)) < 4 Then NeedCheckFields = True
                            Catch ex As Exception

                            End Try
                        End If
                        ' CardsDesignerInfo is read only when the Config node exists, because this
                        ' check sits inside that one.
                        If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Program")) Then
                            If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("CardsDesignerInfo")) Then
                                .CardsDesignerInfo = xmlDoc.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("CardsDesignerInfo").Value
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Dim SeriesComment As String
                Dim mn As SQL = Nothing

                ' An import keeps the cfgVersion already in MyParams. Only a normal load records
                ' the version of the file just read.
                If Not IsImport Then .cfgVersion = cfgVer2
                ' Ver becomes the file's numeric CFGVersion. A missing or non-numeric value leaves
                ' the 999 set when the file loaded.
                If IsNumeric(cfgVer2) Then Core_Base.Ver = CInt(cfgVer2)
                SLC2.Crp = Crp

                If Not IsNumeric(Core_Base.Ver) Then Core_Base.Ver = CType(9999, String)

                MyParams.LastCFG_Ver = cfgVer

                If IsImport Then
                    Try
                        ' Settings are read before everything else so the later sections can rely
                        ' on them. During an import a failure is logged and the load continues. On
                        ' a normal load there is no catch, so the exception leaves ReadCFG.
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then SLC2.GetParamsFromXML(xmlDoc, IsImport, cfgVer)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Else
                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then SLC2.GetParamsFromXML(xmlDoc, False, cfgVer)
                End If

                ' With OnlyConfig the call ends here, after settings. Cashiers and all later
                ' sections are left as they were.
                If OnlyConfig Then Exit Sub
                Try
                    If Not IsImport Then
                        ' A normal load replaces the cashier list. An import appends the file's
                        ' cashiers without any duplicate check.
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then .CashiersList.Clear()
                    End If
                    Dim CashierNods As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "Cashiers/CashierItem")
                    If Not IsNothing(CashierNods) Then
                        For Each curNode As XmlNode In CashierNods
                            Dim tmpCB As CashierInfo = SLC2.GetCashierFromXML(curNode, False, cfgVer)
                            If Not IsNothing(tmpCB) Then

                                Try
                                    If Not IsNothing(xmlDoc.SelectNodes("/MikroBill_config/Config")(0).Attributes.Item("FileVersion")) Then
                                        Dim fileVer As String = xmlDoc.SelectNodes("/MikroBill_config/Config")(0).Attributes.Item("FileVersion").Value
                                        ' If the file was saved by a different program build,
                                        ' element 133 of the cashier's "||"-separated
                                        ' PersonalParams is reset to "0". FileVersion is cut at
                                        ' its first space, then both versions are compared as
                                        ' digit strings with the dots removed. Lists with 133 or
                                        ' fewer elements are left alone. A file without a Config
                                        ' node throws here, the inner catch logs it, and the
                                        ' cashier is still added.
                                        Dim configTmpVer As String = fileVer.Split(" ")(0).Replace(".", "")
                                        Dim CurVer As String = System.Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString.Replace(".", "")
                                        If configTmpVer <> CurVer Then
                                            Dim pp() As String = Split(tmpCB.PersonalParams, "||")
                                            If pp.Length > 133 Then pp(133) = "0"
                                            tmpCB.PersonalParams = MyJoin(pp, "||")
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                MyParams.CashiersList.Add(tmpCB)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' OnlyParams stops after cashiers. It starts the flow threads and DHCP filling,
                ' restarts the remote server, resets Ver and marks the parameters initialized.
                If OnlyParams Then
                    CheckFlowThreads()
                    Dim b As New BG_FILL_DHCP
                    Dim k As New Thread(AddressOf b.Go)
                    k.Start()

                    RestartMikroREMOTEserver()
                    Core_Base.Ver = 999
                    MyParams.Initialized = True
                    Exit Sub
                Else
                    Try
                        ' This step is skipped for OnlyConfLoad. A normal load initializes the
                        ' service port, while an import only restarts the remote server. Errors
                        ' are logged.
                        If Not OnlyConfLoad Then
                            If Not IsImport Then
                                InitServicePort(IsImport)
                            Else
                                RestartMikroREMOTEserver()
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    ' TarifsForReserving is emptied before the sections are read. The Ver < 83
                    ' step further down reads it to enable reservations on tariffs.
                    TarifsForReserving.Clear()
                    If IsImport Then
                        ' An import without the Settings option jumps to xx12 and skips everything
                        ' up to the services. That covers telnet connections, scripts, triggers,
                        ' TI groups, the GUID lists, IP pools, deny rules, lans, SMS templates and
                        ' selling points, even when their own options are set.
                        If Not Opt.IndexOf(ImportOptions.Settings) > -1 Then GoTo xx12
                    End If

                    If Not .ServiceMode Then
                        ' Outside ServiceMode, a missing, non-numeric or "0" version is replaced
                        ' by 99999. That value fails every "Ver < N" check below, so the file is
                        ' treated as current.
                        If IsNothing(Core_Base.Ver) Then Core_Base.Ver = CType(99999, String)
                        If Not IsNumeric(Core_Base.Ver) Or Core_Base.Ver = "0" Then Core_Base.Ver = CType(99999, String)
                    End If


                    FirstTableNotExist = True

                    If Not IsImport Then
                        ' On a normal load these four lists are emptied here. Each is cleared
                        ' again just before its own section reads it.
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then .TicketsMasters.Clear()
                    End If
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then .NetActivityMasters.Clear()
                    End If
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then .PayBonuses.Clear()
                    End If
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then .TimelyPaymentDiscounts.Clear()
                    End If

                    If IsNothing(.PrevMikroBILLver) Then
                        .PrevMikroBILLver = ""
                    Else
                        ' Only the first three dot-separated parts are kept, so "a.b.c.d" becomes
                        ' "a.b.c". Values with three or fewer parts stay as they are.
                        Dim ss() As String = .PrevMikroBILLver.Split("."c)
                        If ss.Length > 2 Then
                            .PrevMikroBILLver = ss(0) & "." & ss(1) & "." & ss(2)
                        End If
                    End If

                    ' This holds only for a file whose version is exactly 4.
                    If Core_Base.Ver = CType("4", String) Then .AlertAboutSimpleQueues = True

                    SeriesComment = ""
                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then .SeriesComment.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Program")) Then
                                If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("SeriesComment")) Then
                                    SeriesComment = xmlDoc.SelectSingleNode("/MikroBill_config/Program").Attributes.GetNamedItem("SeriesComment").Value
                                    If SeriesComment.Length > 0 Then
                                        ' SeriesComment holds entries separated by "/\", each an
                                        ' id and a text separated by "||". For
                                        ' "5||first/\7||second", two entries are added: (5,
                                        ' "first") and (7, "second"). An entry without "||" is
                                        ' skipped, and a non-numeric id throws, keeping only the
                                        ' entries added before it.
                                        Dim ss() As String = Split(SeriesComment, "/\")
                                        For Each fi In ss
                                            Dim ts() As String = Split(fi, "||")
                                            If ts.Length > 1 Then
                                                .SeriesComment.Add(New SeriesCommentInfo(CLng(ts(0)), ts(1)))
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    SeriesComment = ""

                    'load telnet data
                    NeedDecrypt = False
                    OldTelnetConnections.Clear()

                    Try
                        ' Telnet connections are read only with the Routers option. A normal load
                        ' replaces them, while an import skips entries already in the list.
                        ' IndexOf uses the type's own equality, so what counts as a duplicate
                        ' depends on how TelnetConnectionInfo compares.
                        If Opt.IndexOf(ImportOptions.Routers) > -1 Then
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Routers) > -1 Then .MyTelnetConnections.Clear()
                            End If

                            Dim tikconns As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "TelnetConnections/TelnetItem")
                            If Not IsNothing(tikconns) Then
                                For Each tikcon As XmlNode In tikconns
                                    Try
                                        Dim tmpTC As TelnetConnectionInfo = SLC2.GetTelnetFromXML(tikcon, IsImport, cfgVer)
                                        If Not IsNothing(tmpTC) Then
                                            If IsImport Then
                                                If .MyTelnetConnections.IndexOf(tmpTC) > -1 Then
                                                    GoTo eee0
                                                End If
                                                If Not IsNothing(FindTelnetIndexFromGUID2(tmpTC.GUID)) Then
                                                    ' On import, a connection whose GUID is already used
                                                    ' gets a new one. The new value comes from
                                                    ' GetRandomString with length 15 and the ten digit
                                                    ' characters, passed through CLng. CLng drops any
                                                    ' leading zeros, so the number can have fewer digits
                                                    ' than the string.
                                                    tmpTC.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                                End If
                                            End If
                                            .MyTelnetConnections.Add(tmpTC)
eee0:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then .ConnectParams.Clear()
                    End If
                    OldTiksToTarifs.Clear()
                    OldTiksGUIDs.Clear()

                    SeriesComment = ""

                    If Opt.IndexOf(ImportOptions.Scripts) > -1 Then
                        Try
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Scripts) > -1 Then .ScriptsList.Clear()
                            End If

                            Dim scripts As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "Scripts/ScriptItem")
                            If Not IsNothing(scripts) Then
                                For Each script As XmlNode In scripts
                                    Try
                                        Dim tmpL As ScriptInfo = SLC2.GetScriptFromXML(script, IsImport)
                                        If Not IsNothing(tmpL) Then
                                            If IsImport Then
                                                If .ScriptsList.IndexOf(tmpL) > -1 Then
                                                    GoTo eee1
                                                End If
                                            End If
                                            ' Unlike telnet connections, scripts get a fresh GUID
                                            ' on any clash, during an import or a normal load. The
                                            ' jump to eee1 only skips the add for an import
                                            ' duplicate.
                                            If Not IsNothing(FindScriptFromGUID2(tmpL.GUID)) Then
                                                tmpL.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .ScriptsList.Add(tmpL)
                                        End If
eee1:
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Try
                            Dim trigs As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/TriggersItems/TriggerItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Scripts) > -1 Then .Triggers.Clear()
                            End If

                            ' Triggers are read with the import flag off and never checked for
                            ' duplicates. A trigger gets a fresh GUID only when
                            ' FindTriggerIndexFromGUID already finds its current one.
                            For i = 0 To trigs.Count - 1
                                Try
                                    Dim tmpT As TriggerInfo = SLC2.GetTriggerFromXML(trigs(i), False, cfgVer)
                                    If Not IsNothing(tmpT) Then
                                        If FindTriggerIndexFromGUID(tmpT.GUID) > -1 Then
                                            tmpT.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .Triggers.Add(tmpT)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If

                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then .TIConnectionInfo.GroupsToSync.Clear()
                            End If

                            ' Each GroupName value is appended as text. A failure adding one name
                            ' is ignored and the next node is tried.
                            Dim TIGroupsNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "TIGroupsToSync/TIGroupItem")
                            If Not IsNothing(TIGroupsNodes) Then
                                If TIGroupsNodes.Count > 0 Then
                                    For Each TIGroupsNode As XmlNode In TIGroupsNodes
                                        If Not IsNothing(TIGroupsNode.Attributes.GetNamedItem("GroupName").Value) Then
                                            Try
                                                .TIConnectionInfo.GroupsToSync.Add(TIGroupsNode.Attributes.GetNamedItem("GroupName").Value)
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    SeriesComment = ""

                    ' The GUID and hash lists are replaced on a normal load and extended on an
                    ' import. They are refilled from the file only when the Settings option is on.
                    If Not IsImport Then
                        .MoneyGUIDs.Clear()
                        .ActionsGUIDs.Clear()
                        .LastPaymentMailHashs.Clear()
                        .LastPaymentSmsHashs.Clear()
                    End If
                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling")) Then
                                ' Each attribute holds values joined by "||". An attribute of
                                ' "a||b" adds "a" and "b" to the list as separate strings.
                                If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MoneyGUIDs")) Then .MoneyGUIDs.AddRange(Split(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MoneyGUIDs").Value, "||"))
                                If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("ActionsGUIDs")) Then .ActionsGUIDs.AddRange(Split(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("ActionsGUIDs").Value, "||"))
                                If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MailMoneysGUIDs")) Then .LastPaymentMailHashs.AddRange(Split(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("MailMoneysGUIDs").Value, "||"))
                                If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("SmsMoneysGUIDs")) Then .LastPaymentSmsHashs.AddRange(Split(xmlDoc.SelectSingleNode("/MikroBill_config/LineBilling").Attributes.GetNamedItem("SmsMoneysGUIDs").Value, "||"))
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Opt.IndexOf(ImportOptions.IPpools) > -1 Then
                            SeriesComment = ""
                            Dim DHCPpollsNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/DHCPpools/DHCPpoolItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then .DHCPPools.Clear()
                            End If

                            If Not IsNothing(DHCPpollsNodes) Then
                                For Each DHCPpollNod As XmlNode In DHCPpollsNodes
                                    Try
                                        Dim DHCP_Pool_TMP As DHCPpool = SLC2.GetDHCPpoolFromXML(DHCPpollNod, IsImport, cfgVer)
                                        If Not IsNothing(DHCP_Pool_TMP) Then
                                            ' IP pools already present are skipped on import. In
                                            ' either mode, a pool whose GUID clashes with a loaded
                                            ' one is given a fresh number before it is added.
                                            If IsImport Then
                                                If .DHCPPools.IndexOf(DHCP_Pool_TMP) > -1 Then
                                                    GoTo eee3
                                                End If
                                            End If
                                            If Not IsNothing(FindDHCPPoolIndexFromGUID2(DHCP_Pool_TMP.GUID)) Then
                                                DHCP_Pool_TMP.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .DHCPPools.Add(DHCP_Pool_TMP)
                                        End If
eee3:
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then .DenyList.Clear()
                    End If

                    If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then
                        Try
                            If Not IsImport Then OldDenyToTiks.Clear()

                            Dim DenNods As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/LansDeny/DenyItem")
                            For i = 0 To DenNods.Count - 1
                                Try
                                    Dim tmpL5 As DenyListInfo = SLC2.GetDenyFromXML(DenNods(i), IsImport, cfgVer)
                                    If Not IsNothing(tmpL5) Then
                                        ' Deny rules from files before version 77 keep their GUIDs
                                        ' and skip duplicate checks, but two fixed GUIDs are left
                                        ' out. From version 77 on, an import skips rules already
                                        ' present, and any load renumbers a clashing GUID.
                                        If cfgVer < 77 Then
                                            If Not tmpL5.GUID = 77777007007 And Not tmpL5.GUID = 77777007117 Then .DenyList.Add(tmpL5)
                                        Else
                                            If IsImport Then
                                                If .DenyList.IndexOf(tmpL5) > -1 Then
                                                    Continue For
                                                End If
                                            End If
                                            If FindDenyIndex(tmpL5.GUID) > -1 Then
                                                tmpL5.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .DenyList.Add(tmpL5)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Dim whl As Integer
                        Try
                            SeriesComment = ""
                            Dim LansNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Lans/LanItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.LansAndFirewall) > -1 Then .LansList.Clear()
                            End If

                            whl = 1024

                            ' Lans are read only when the file has fewer than 1024 of them. With
                            ' 1023 all are read. With 1024 or more none are, and the list stays
                            ' cleared on a normal load or unchanged on an import.
                            If LansNodes.Count < whl Then
                                For i = 0 To LansNodes.Count - 1
                                    Try
                                        Dim tmpL4 As LanListInfo = SLC2.GetLanListFromXML(LansNodes(i), IsImport)
                                        If Not IsNothing(tmpL4) Then
                                            If FindLanIndexFromGUID(tmpL4.GUID) > -1 Then
                                                tmpL4.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .LansList.Add(tmpL4)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If

                            If cfgVer < 75 Then
                                Try
                                    ' Files before version 75 referred to lans by name in deny
                                    ' rules. Each such address is swapped for the lan's GUID, and
                                    ' a rule naming an unknown lan is removed. Walking backwards
                                    ' keeps the indexes of the rules not yet visited valid while
                                    ' rules are removed.
                                    For i = MyParams.DenyList.Count - 1 To 0 Step -1
                                        Dim c As DenyListInfo = MyParams.DenyList(i)
                                        If c.AtType = DenyListInfo.TargetType.AdrList Then
                                            Dim r As LanListInfo = FindLanIndex2(c.AtAddr)
                                            If Not IsNothing(r) Then
                                                c.AtAddr = r.GUID
                                            Else
                                                MyParams.DenyList.Remove(c)
                                            End If
                                        End If
                                        If c.ToType = DenyListInfo.TargetType.AdrList Then
                                            Dim r As LanListInfo = FindLanIndex2(c.ToAddr)
                                            If Not IsNothing(r) Then
                                                c.ToAddr = r.GUID
                                            Else
                                                MyParams.DenyList.Remove(c)
                                            End If
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            End If

                            ' Afterwards a lan named WhiteHosts always exists. It is created empty
                            ' when the file had none.
                            whl = FindLanIndex("WhiteHosts")
                            If whl < 0 Then .LansList.Add(New LanListInfo("WhiteHosts", "", False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0))
                            ' When Ver is below 85, every tariff and group held at this point is
                            ' queued in ObjectsToArchive. Tariffs and groups are read only further
                            ' down, so the queue reflects what was in memory before them.
                            If Ver < 85 Then
                                For Each trf In .Tarifs
                                    .ObjectsToArchive.Add(trf.GUID)
                                Next
                                For Each grp In .Groups
                                    .ObjectsToArchive.Add(grp.GUID)
                                Next
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If
                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then .SMS_Templates.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            ' TemplatesInitialized is reset whenever settings are read. Templates
                            ' come from the file only when Ver is below 94, and each node's
                            ' position becomes its id, so the third node gets id 2.
                            .TemplatesInitialized = False
                            If Ver < 94 Then
                                SeriesComment = ""
                                Dim stn As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SMSTemplates/SMSTemplateItem")
                                For i = 0 To stn.Count - 1
                                    If Not IsNothing(stn(i).Attributes.GetNamedItem("SMSTemplateText")) Then
                                        Try
                                            .SMS_Templates.Add(New SMS_TemplateInfo(i, stn(i).Attributes.GetNamedItem("SMSTemplateText").Value))
                                        Catch ex As Exception
                                            ErrorToLog(ex, , True)
                                        End Try
                                    End If
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    OldGroupGuids.Clear()

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then .SellingPoints.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            Dim oStore As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SellingPoints/SellingPoint")
                            For i = 0 To oStore.Count - 1
                                Try
                                    Dim tmpSS As SellingPointInfo = SLC2.GetSellingPointFromXML(oStore(i), IsImport)
                                    If Not IsNothing(tmpSS) Then
                                        ' Selling points are not checked for duplicates even on
                                        ' import. Only a GUID already in use is replaced with a
                                        ' fresh number.
                                        If FindSellingPointIndexFromGUID(tmpSS.GUID) > -1 Then
                                            tmpSS.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .SellingPoints.Add(tmpSS)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

' Imports without Settings resume here, and from this point services, groups, tariffs and routers
' are still read according to Opt.
xx12:

                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Services) > -1 Then .ClientServices.Clear()
                    End If

                    ' With the Services option, four lists are read the same way: services,
                    ' turbos, delayed pays and reservations. A normal load clears each first, an
                    ' import skips items already present, and a clashing GUID gets a fresh number.
                    If Opt.IndexOf(ImportOptions.Services) > -1 Then


                        Try
                            SeriesComment = ""
                            Dim oService As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/CustomServices/ServiceItem")
                            For i = 0 To oService.Count - 1
                                Try
                                    Dim tmpS4 As CustomServiceInfo = SLC2.GetServiceFromXML(oService(i), IsImport, cfgVer)
                                    If Not IsNothing(tmpS4) Then
                                        If IsImport Then
                                            If .ClientServices.IndexOf(tmpS4) > -1 Then
                                                Continue For
                                            End If
                                        End If
                                        If Not IsNothing(FindServiceIndexFromGUID(tmpS4.GUID)) Then
                                            tmpS4.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .ClientServices.Add(tmpS4)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Try
                            Dim oTurbo As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/TurbosItems/TurboItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Services) > -1 Then .Turbos.Clear()
                            End If

                            For i = 0 To oTurbo.Count - 1
                                Try
                                    Dim tmpTurbo As TurboInfo = SLC2.GetTurboFromXML(oTurbo(i), IsImport, cfgVer)
                                    If Not IsNothing(tmpTurbo) Then
                                        If IsImport Then
                                            If .Turbos.IndexOf(tmpTurbo) > -1 Then
                                                Continue For
                                            End If
                                        End If
                                        If Not IsNothing(FindTurboFromGUID(tmpTurbo.GUID)) Then
                                            tmpTurbo.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .Turbos.Add(tmpTurbo)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Try
                            Dim oDelayedPays As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/DelayedPaysItems/DelayedPayItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Services) > -1 Then .DelayedPays.Clear()
                            End If

                            For i = 0 To oDelayedPays.Count - 1
                                Try
                                    ' Delayed pays and reservations are read with the import flag
                                    ' off, even during an import. Only the duplicate check and
                                    ' GUID renumbering depend on IsImport.
                                    Dim tmpDelayedPay As DelayedFeeInfo = SLC2.GetDelayedPayFromXML(oDelayedPays(i), False)
                                    If Not IsNothing(tmpDelayedPay) Then
                                        If IsImport Then
                                            If .DelayedPays.IndexOf(tmpDelayedPay) > -1 Then
                                                Continue For
                                            End If
                                        End If
                                        If Not IsNothing(FindDelayedPayFromGUID(tmpDelayedPay.GUID)) Then
                                            tmpDelayedPay.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .DelayedPays.Add(tmpDelayedPay)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Try
                            Dim oRes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/ReservingItems/ReservingItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Services) > -1 Then .Reservings.Clear()
                            End If

                            For i = 0 To oRes.Count - 1
                                Try
                                    Dim th As ReservingInfo = SLC2.GetReservingFromXML(oRes(i), False)
                                    If Not IsNothing(th) Then
                                        If IsImport Then
                                            If .Reservings.IndexOf(th) > -1 Then
                                                Continue For
                                            End If
                                        End If
                                        If Not IsNothing(FindReservationFromGUID(th.GUID)) Then
                                            th.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .Reservings.Add(th)
                                    End If

                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If


                    ' Discounts, bonuses and money accounts are added exactly as read. There is no
                    ' duplicate check and no GUID renumbering, even on import.
                    If Opt.IndexOf(ImportOptions.Settings) > -1 Then

                        Try
                            Dim oDiscounts As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/PayDiscounts/DiscountItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then .TimelyPaymentDiscounts.Clear()
                            End If

                            For i = 0 To oDiscounts.Count - 1
                                Try
                                    Dim tmpDeleyedPay As TimelyPaymentDiscountInfo = SLC2.GetDiscountFromXML(oDiscounts(i), False)
                                    If Not IsNothing(tmpDeleyedPay) Then
                                        .TimelyPaymentDiscounts.Add(tmpDeleyedPay)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Try
                            Dim oBonuses As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/PayBonuses/BonusItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then .PayBonuses.Clear()
                            End If

                            For i = 0 To oBonuses.Count - 1
                                Try
                                    Dim tmpPayBonus As BonusInfo = SLC2.GetPayBonusFromXML(oBonuses(i), False)
                                    If Not IsNothing(tmpPayBonus) Then
                                        .PayBonuses.Add(tmpPayBonus)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Try
                            Dim oMoneyAccounts As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/MoneyAccounts/MoneyAccountItem")
                            If Not IsImport Then
                                If Opt.IndexOf(ImportOptions.Settings) > -1 Then .MoneyAccounts.Clear()
                            End If

                            For i = 0 To oMoneyAccounts.Count - 1
                                Try
                                    Dim tmpMA As MoneyAccountInfo = SLC2.GetMoneyAccountFromXML(oMoneyAccounts(i), False)
                                    If Not IsNothing(tmpMA) Then
                                        .MoneyAccounts.Add(tmpMA)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try


                    End If

                    If OnlyConfig Then
                        GoTo exx2
                    End If

                    'load unprocessed payments
                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            ' Queued SQL requests saved in the file are restored. Each node's
                            ' Query becomes a delayed request, and Infinite defaults to True when
                            ' the attribute is missing. A node without Query throws and is skipped
                            ' by the per-item catch.
                            Dim oStack As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SQL_STACK_Items/SQL_STACK_Item")
                            If Not IsImport Then .SQL_Delayed_Requests0.Clear()
                            If oStack.Count > 0 Then
                                For i = 0 To oStack.Count - 1
                                    Try
                                        Dim infinite As Boolean = True
                                        Dim Chandle As XmlNode = oStack.Item(i)
                                        If Not IsNothing(Chandle) Then
                                            If Not IsNothing(Chandle.Attributes.Item("Infinite")) Then infinite = CBool(Chandle.Attributes.Item("Infinite").Value)
                                            Dim tmpSS As New SQL_Delayed_RequestsInfo(Chandle.Attributes.Item("Query").Value, False, infinite, CStr(-1), PaymentTypeID.Unknown, Nothing, False)
                                            If Not IsNothing(tmpSS) Then
                                                .SQL_Delayed_Requests0.Add(tmpSS)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            ' Unprocessed payments are replaced on a normal load and appended on
                            ' an import, and only with the Settings option on.
                            Dim oLost As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/UnprocessedPayments/PaymentItem")
                            If Not IsImport Then .LostPayments.Clear()
                            If oLost.Count > 0 Then
                                For i = 0 To oLost.Count - 1
                                    Try
                                        Dim Chandle As XmlNode = oLost.Item(i)
                                        Dim tmpSS As PaymentInfo = SLC2.GetPaymentFromXML(Chandle, False)
                                        If Not IsNothing(tmpSS) Then
                                            .LostPayments.Add(tmpSS)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

exx2:

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Groups) > -1 Then .Groups.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Groups) > -1 Then
                            SeriesComment = ""
                            Dim GroupNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/GroupsItems/GroupItem")

                            For i = 0 To GroupNodes.Count - 1
                                Try
                                    Dim tmpGR As GroupInfo = SLC2.GetGroupFromXML(GroupNodes(i), IsImport, cfgVer)
                                    If Not IsNothing(tmpGR) Then
                                        If IsImport Then
                                            If .Groups.IndexOf(tmpGR) > -1 Then
                                                Continue For
                                            End If
                                        End If
                                        ' On import, a group already present is skipped, and a
                                        ' clashing GUID is renumbered in any mode. Each group
                                        ' added is also offered to CIND, and ProcessCashierGroups
                                        ' runs once after the loop so the cashier's access covers
                                        ' the new groups.
                                        If Not IsNothing(FindGroupIndexFromGUID(tmpGR.GUID)) Then
                                            tmpGR.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .Groups.Add(tmpGR)
                                        If Not IsNothing(CIND) Then CIND.CashierGroups.Add(tmpGR.GUID)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                            If Not IsNothing(CIND) Then CIND.ProcessCashierGroups()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    ' NullGroup always gets this fixed GUID once groups are read, whatever the
                    ' file held.
                    NullGroup.GUID = 877777777777

                    If Ver < 70 Then
                        OldTarifGuids = New List(Of String())
                    End If

                    TarifsToChangeList.Clear()
                    If Not IsImport Then
                        If Opt.IndexOf(ImportOptions.Tariffs) > -1 Then .Tarifs.Clear()
                    End If

                    Try
                        If Opt.IndexOf(ImportOptions.Tariffs) > -1 Then
                            ' Before version 25 tariffs were stored under Groups/GroupItem. Newer
                            ' files keep them under Tarifs/TarifItem.
                            Dim TarifNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 25, "Groups/GroupItem", "Tarifs/TarifItem"))
                            For i = 0 To TarifNodes.Count - 1
                                Try
                                    Dim tmpT3 As TarifInfo = SLC2.GetTarifFromXML(TarifNodes(i), IsImport, cfgVer)
                                    If Not IsNothing(tmpT3) Then
                                        If IsImport Then
                                            If .Tarifs.IndexOf(tmpT3) > -1 Then
                                                Continue For
                                            End If
                                        End If
                                        If Not IsNothing(FindTarifIndexFromGUID(tmpT3.GUID)) Then
                                            tmpT3.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .Tarifs.Add(tmpT3)
                                        ' As with groups, each tariff added is offered to CIND,
                                        ' whose groups are reprocessed once after the loop.
                                        If Not IsNothing(CIND) Then CIND.CashierGroups.Add(tmpT3.GUID)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                            If Not IsNothing(CIND) Then CIND.ProcessCashierGroups()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Opt.IndexOf(ImportOptions.Routers) > -1 Then
                            Dim TikNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/" & If(Core_Base.Ver < 113, "Program/", "") & "MikroTiks/MikroTikItem")
                            If Not IsNothing(TikNodes) Then
                                ' If the path chosen by version finds no routers, the older
                                ' "Program/" location is tried as well.
                                If TikNodes.Count = 0 Then TikNodes = xmlDoc.SelectNodes("/MikroBill_config/Program/MikroTiks/MikroTikItem")
                                For Each Tik As XmlNode In TikNodes
                                    Try
                                        Dim tmpT As Connection = SLC2.GetMikrotikFromXML(Tik, False, cfgVer)
                                        If Not IsNothing(tmpT) Then
                                            If IsImport Then
                                                If .ConnectParams.IndexOf(tmpT) > -1 Then
                                                    GoTo eee2
                                                End If
                                            End If
                                            If Not IsNothing(FindTikIndexFromGUID2(tmpT.GUID)) Then
                                                tmpT.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .ConnectParams.Add(tmpT)
                                        End If
eee2:
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next

                                ' For Ver below 104, entry i of OldDenyToTiks is resolved with
                                ' FindTikIndex, and that router's GUID is added to the LinkedToTik
                                ' list of deny rule i. The two lists are paired by position.
                                If Core_Base.Ver < 104 Then
                                    If Not IsNothing(OldDenyToTiks) Then
                                        For i = 0 To OldDenyToTiks.Count - 1
                                            Dim t As Integer = FindTikIndex(OldDenyToTiks(i), -1, True)
                                            If t > -1 Then
                                                .DenyList.Item(i).LinkedToTik.Add(.ConnectParams.Item(t).GUID)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        ' The validation worker is started once per process. StartedValidate2
                        ' stays set, so later calls skip this block. RemoteParams is assigned
                        ' before Start so the thread sees the loaded parameters, and
                        ' WinSetApartmentState asks for a single-threaded apartment.
                        If Not StartedValidate2 Then
                            StartedValidate2 = True
                            Dim cmdValidateCode3_Thread_ As New ThreadStart(AddressOf DevEngine.ValidateCode3)
                            Dim MyThread_ As New Thread(cmdValidateCode3_Thread_)
                            WinSetApartmentState(MyThread_, ApartmentState.STA)
                            DevEngine.RemoteParams = MyParams
                            MyThread_.Start()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ' Imports skip the old-format migrations below and resume at xx13.
                    If IsImport Then GoTo xx13

                    If Core_Base.Ver < 70 Then
                        OldTarifGuids.Add({"777777-777777-777777-7777777-77", "777777777777"})
                    End If

                    Try

                        ' For Ver below 83, each tariff listed in TarifsForReserving gets
                        ' reservations enabled and is linked to the last entry in Reservings.
                        If Core_Base.Ver < 83 Then
                            If Not IsNothing(TarifsForReserving) Then
                                For i = 0 To .Tarifs.Count - 1
                                    If TarifsForReserving.IndexOf(.Tarifs(i).GUID) > -1 Then
                                        .Tarifs(i).ReservingEnabled = True
                                        .Tarifs(i).LinkedReservation = .Reservings(.Reservings.Count - 1).GUID
                                    End If
                                Next
                            End If
                        End If

                        ' Routers from older files link tariffs by string id. Each link longer
                        ' than 10 characters is looked up in OldTarifGuids, whose pairs map an old
                        ' id (element 0) to a numeric GUID (element 1). The first match is added
                        ' to LinkedTarifs.
                        For i = 0 To .ConnectParams.Count - 1
                            If Not IsNothing(.ConnectParams(i).LinkedTarifs_old) And Not IsNothing(OldTarifGuids) Then
                                For j = 0 To .ConnectParams(i).LinkedTarifs_old.Count - 1
                                    For jj = 0 To OldTarifGuids.Count - 1
                                        If .ConnectParams(i).LinkedTarifs_old.Item(j).Length > 10 Then
                                            If .ConnectParams(i).LinkedTarifs_old.Item(j) = OldTarifGuids(jj)(0) Then
                                                .ConnectParams(i).LinkedTarifs.Add(CLng(OldTarifGuids(jj)(1)))
                                                Exit For
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Next

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

xx13:

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then .SMSCards.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            SeriesComment = ""
                            Dim SMSCardNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SMSCards/SMSCardItem")
                            For i = 0 To SMSCardNodes.Count - 1
                                Try
                                    Dim tmpSMScard As SMSCardsInfo = SLC2.GetSMScardFromXML(SMSCardNodes(i), IsImport)
                                    If Not IsNothing(tmpSMScard) Then
                                        If Not IsNothing(FindSMSCardIndexFromGUID(tmpSMScard.GUID)) Then
                                            tmpSMScard.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        .SMSCards.Add(tmpSMScard)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then .TicketsMasters.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then

                            Dim TicketMastersNod As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/TicketMasters/MasterItem")
                            If Not IsNothing(TicketMastersNod) Then
                                For Each TicketMasterNod As XmlNode In TicketMastersNod
                                    Try
                                        Dim tmpM As MasterInfo = SLC2.GetMasterFromXML(TicketMasterNod, IsImport, cfgVer)
                                        If Not IsNothing(tmpM) Then
                                            If IsImport Then
                                                If .TicketsMasters.IndexOf(tmpM) > -1 Then
                                                    GoTo eee4
                                                End If
                                            End If
                                            If FindMasterIndexFromGUID(tmpM.GUID) > -1 Then
                                                tmpM.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .TicketsMasters.Add(tmpM)
                                        End If
eee4:
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If


                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then .NetActivityMasters.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Cashiers) > -1 Then

                            Dim NetActivityMasterNod As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/NetActivityMasters/NetMasterItem")
                            If Not IsNothing(NetActivityMasterNod) Then
                                For Each TicketMasterNod As XmlNode In NetActivityMasterNod
                                    Try
                                        Dim tmpM As NetActivityMasterInfo = SLC2.GetNetActivityMasterFromXML(TicketMasterNod, IsImport)
                                        If Not IsNothing(tmpM) Then
                                            If IsImport Then
                                                If .NetActivityMasters.IndexOf(tmpM) > -1 Then
                                                    GoTo eee6
                                                End If
                                            End If
                                            .NetActivityMasters.Add(tmpM)
                                        End If
eee6:
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If


                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    Try
                        ' For Ver below 95, every service is linked to every tariff and group.
                        ' With 3 services, 4 tariffs and 2 groups, each service gains 6 links.
                        If Ver < 95 Then
                            For Each trf In .Tarifs
                                For i = 0 To .ClientServices.Count - 1
                                    .ClientServices(i).LinkedGUIDs.Add(trf.GUID)
                                Next
                            Next
                            For Each grp In .Groups
                                For i = 0 To .ClientServices.Count - 1
                                    .ClientServices(i).LinkedGUIDs.Add(grp.GUID)
                                Next
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    Dim IPandPool As Boolean = False
                    Dim losenId2 As Long = 0
                    Dim defaultnat As Boolean = False
                    Try
                        If Not IsImport Then .FieldsList.Clear()
                        'User fields
                        If cfgVer < 60 Then
                            ' Files before version 60 keep user fields in FieldsList, while newer
                            ' files load them into InitedFieldsList. In both cases a clashing GUID
                            ' gets a fresh number.
                            Dim tmpL2 As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Fields/FieldItem")
                            If Not IsNothing(tmpL2) Then
                                For Each fieldNode As XmlNode In tmpL2
                                    Try
                                        Dim TmpUFields As Fields = SLC2.GetFieldsFromXML(fieldNode, IsImport)
                                        If Not IsNothing(TmpUFields) Then
                                            If Not IsNothing(FindFields(TmpUFields.GUID)) Then
                                                TmpUFields.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .FieldsList.Add(TmpUFields)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If

                            ' Unless NoOldAddress is set, a text field named Address_Old is
                            ' created when missing. IPandPool and losenId2 remember it, so after
                            ' users load each user's address is copied into it.
                            Dim OldAddressField As Fields = FindFields2("Address_Old")
                            If Not MyParams.NoOldAddress Then
                                If IsNothing(OldAddressField) Then
                                    OldAddressField = New Fields(CLng(GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})), "Address_Old", Core_Base.FieldTypeInfo.TextValue, {})
                                    MyParams.FieldsList.Add(OldAddressField)
                                    IPandPool = True
                                    losenId2 = OldAddressField.GUID
                                End If
                            End If
                            UpdateFields(New SQL("", False, False, False, True, False, False, False, True) With {.Timeout = 15}, Nothing, 1, True)
                            ' Files before version 59 also set defaultnat. Once users are loaded,
                            ' that writes the Address_Old field through UpdateFields and copies
                            ' every user's address into it.
                            If cfgVer < 59 Then
                                defaultnat = True
                            End If
                        Else
                            Dim tmpL2 As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Fields/FieldItem")
                            If Not IsNothing(tmpL2) Then
                                For Each fieldNode As XmlNode In tmpL2
                                    Try
                                        Dim TmpUFields As Fields = SLC2.GetFieldsFromXML(fieldNode, IsImport)
                                        If Not IsNothing(TmpUFields) Then
                                            If Not IsNothing(FindFields(TmpUFields.GUID)) Then
                                                TmpUFields.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .InitedFieldsList.Add(TmpUFields)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Scripts) > -1 Then .Shortcuts.Clear()
                        End If

                        If Opt.IndexOf(ImportOptions.Scripts) > -1 Then
                            Dim Shortscutsnod As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Shortcuts/ShortcutItem")
                            If Not IsNothing(Shortscutsnod) Then
                                For Each Shortscutnod As XmlNode In Shortscutsnod
                                    Try
                                        Dim tmpShortscut As ShortcutInfo = SLC2.GetShortcutFromXML(Shortscutnod, IsImport)
                                        If Not IsNothing(tmpShortscut) Then
                                            If IsImport Then
                                                If .Shortcuts.IndexOf(tmpShortscut) > -1 Then
                                                    GoTo eee5
                                                End If
                                            End If
                                            If Not IsNothing(FindShortcuts(tmpShortscut.GUID)) Then
                                                tmpShortscut.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            End If
                                            .Shortcuts.Add(tmpShortscut)
                                        End If
eee5:
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    Try
                        Dim userStatusesNodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Statuses/StatusItem")
                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                                Try
                                    .UsersStatuses.Clear()
                                    ' A normal load with Settings resets the statuses to six
                                    ' built-in entries with fixed GUIDs and colours. Statuses from
                                    ' the file are appended after them, and a clashing GUID is
                                    ' renumbered. On import the built-ins are not re-added.
                                    .UsersStatuses.AddRange(New UsersStatusesInfo() {
                                               New UsersStatusesInfo(9999999999, Core_Base.Strings(1170), Color.FromArgb(255, 255, 255).ToArgb),
                                               New UsersStatusesInfo(1111111111, Core_Base.Strings(1161), Color.FromArgb(192, 192, 255).ToArgb),
                                               New UsersStatusesInfo(2222222222, Core_Base.Strings(1162), Color.FromArgb(255, 224, 192).ToArgb),
                                               New UsersStatusesInfo(3333333333, Core_Base.Strings(1163), Color.FromArgb(255, 192, 192).ToArgb),
                                               New UsersStatusesInfo(4444444444, Core_Base.Strings(1164), Color.FromArgb(224, 224, 224).ToArgb),
                                               New UsersStatusesInfo(5555555555, Core_Base.Strings(1165), Color.FromArgb(255, 255, 192).ToArgb)
                                        })
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            End If
                        End If
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            If Not IsNothing(userStatusesNodes) Then
                                For Each userStatusesNod As XmlNode In userStatusesNodes
                                    Try
                                        Dim tmpuserStatuses As UsersStatusesInfo = SLC2.GetStatusFromXML(userStatusesNod, IsImport)
                                        If Not IsNothing(tmpuserStatuses) Then
                                            If Not IsNothing(FindStatus(tmpuserStatuses.GUID)) Then tmpuserStatuses.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                            .UsersStatuses.Add(tmpuserStatuses)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    If Not IsImport Then
                        ' Only a normal load adds the archive entry here. Both kinds of load pass
                        ' the FindArchiveIndex check after the With block.
                        AddArchive()
                    End If


                    Try
                        ' BinaryData and SpeedTest are emptied on any normal load but refilled
                        ' only with the Settings option. Without it, a normal load leaves both
                        ' lists empty.
                        If Not IsImport Then .BinaryData.Clear()

                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            Dim BinaryDataNod As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/BinaryData/BinaryDataItem")
                            For i = 0 To BinaryDataNod.Count - 1
                                Try
                                    Dim bd As BinaryDataInfo = SLC2.GetBinaryDataFromXML(BinaryDataNod(i), IsImport)
                                    If Not IsNothing(bd) Then
                                        .BinaryData.Add(bd)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Not IsImport Then .SpeedTest.Clear()

                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            Dim BinaryDataNod As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SpeedTest/SpeedTestItem")
                            For i = 0 To BinaryDataNod.Count - 1
                                Try
                                    Dim bd As SpeedTestInfo = SLC2.GetSpeedTestFromXML(BinaryDataNod(i), IsImport)
                                    If Not IsNothing(bd) Then
                                        .SpeedTest.Add(bd)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    ' Each tariff's and group's user list is rebuilt from UsersArray by matching
                    ' GUIDs. Both loops walk backwards, so users are added in reverse array order.
                    If OnlyConfig Then
                        Try
                            For j = .Tarifs.Count - 1 To 0 Step -1
                                For i = Core_Base.UsersArray.Count - 1 To 0 Step -1
                                    If Core_Base.UsersArray(i).Billing.Tarif.GUID = .Tarifs(j).GUID Then .Tarifs(j).UsersFromTarif.Add(Core_Base.UsersArray(i))
                                Next
                            Next
                            For j = .Groups.Count - 1 To 0 Step -1
                                For i = Core_Base.UsersArray.Count - 1 To 0 Step -1
                                    If Core_Base.UsersArray(i).Billing.Group.GUID = .Groups(j).GUID Then .Groups(j).UsersFromGroup.Add(Core_Base.UsersArray(i))
                                Next
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If


                    ' OnlyConfLoad stops before any database work or user loading, and marks the
                    ' parameters initialized.
                    If OnlyConfLoad Then
                        Core_Base.Ver = 999
                        Core_Base.MyParams.Initialized = True
                        Exit Sub
                    End If

                    Dim remRD As XmlNodeList = Nothing

                    Dim DelLans As New List(Of Long)
                    Dim AddLans As New List(Of Long)

                    Try
                        ' WEBFolder is taken from the Apache attribute of UpdateItem when present.
                        ' The web-folder edits after the With block use it.
                        If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/UpdateConfig/UpdateItem")) Then
                            If Not IsNothing(xmlDoc.SelectSingleNode("/MikroBill_config/UpdateConfig/UpdateItem").Attributes.GetNamedItem("Apache")) Then
                                Core_Base.MyParams.WEBFolder = xmlDoc.SelectSingleNode("/MikroBill_config/UpdateConfig/UpdateItem").Attributes.GetNamedItem("Apache").Value
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        ' Before the first full initialization, group links to routers that no
                        ' longer resolve are dropped. Errors in this cleanup are ignored.
                        If Not Core_Base.MyParams.Initialized Then
                            For i = Core_Base.MyParams.Groups.Count - 1 To 0 Step -1
                                Dim cg As GroupInfo = Core_Base.MyParams.Groups(i)

                                For j = cg.LinkedTiks.Count - 1 To 0 Step -1
                                    Try
                                        Dim t As Long = cg.LinkedTiks(j)
                                        Dim tikConn As Connection = FindTikIndexFromGUID2(t)
                                        If IsNothing(tikConn) Then
                                            cg.LinkedTiks.RemoveAt(j)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Next

                            Next

                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        ' When the ADs_List lan exists, its router links are replaced with exactly
                        ' the entries in AdsMikroTiks.
                        Dim dLan As LanListInfo = FindLanIndex2("ADs_List")
                        If Not IsNothing(dLan) Then
                            dLan.LinkedToTik.Clear()
                            dLan.LinkedToTik.AddRange(Core_Base.MyParams.AdsMikroTiks)
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, , True)
                    End Try

                    Try
                        ' mn is created once here, with a 15-second timeout, and reused by the
                        ' later stages. If it is not connected, table creation and the payment
                        ' reads are skipped.
                        If IsNothing(mn) Then mn = New SQL("", False, False, False, True, False, False, False, True) With {.Timeout = 15}
                        If mn.isConnected Then

                            ' Traffic rows go into a table named per day: "trafflow2_" plus the
                            ' date in yyyy-MM-dd form. It is created if missing, on a separate
                            ' connection when UseOhterMySQL_NetFlow is set and through mn
                            ' otherwise.
                            MyParams.CurTable = "trafflow2_" & Today.ToString("yyyy-MM-dd")
                            Try

                                If MyParams.UseOhterMySQL_NetFlow Then
                                    Dim sql2 As New SQL("", False, False, False, True, False, True, False, True)
                                    sql2.Timeout = 15
                                    sql2.ExecuteSQL("CREATE TABLE IF NOT EXISTS`" & MyParams.CurTable & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;", True)
                                    sql2.ConnectionClose()
                                Else
                                    mn.ExecuteSQL("CREATE TABLE IF NOT EXISTS`" & MyParams.CurTable & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;", True)
                                End If

                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try


                            ' Payment and gateway settings come from the database. Stock is read
                            ' only from config version 60 on. Any error in this block is logged.
                            ReadYandexes(mn)
                            ReadLiqpays(mn)
                            ReadPaymentParams(mn, False)
                            If cfgVer >= 60 Then
                                ReadStock(mn, True)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        For i = Core_Base.MyParams.ClientServices.Count - 1 To 0 Step -1
                            Dim cService As CustomServiceInfo = Core_Base.MyParams.ClientServices(i)
                            ' Dangling router links are pruned only when a service holds more
                            ' links than there are routers plus one. With 3 routers, 5 links are
                            ' checked and pruned, while 4 are left as they are.
                            If cService.LinkedToTiks.Count > Core_Base.MyParams.ConnectParams.Count + 1 Then
                                For j = cService.LinkedToTiks.Count - 1 To 0 Step -1
                                    If IsNothing(FindTikIndexFromGUID2(cService.LinkedToTiks(j))) Then cService.LinkedToTiks.RemoveAt(j)
                                Next
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                    Try

                        ' With OnlyConfig, user loading is skipped and control jumps to End1.
                        If OnlyConfig Then GoTo End1

                        Try
                            If Not IsImport Then
                                ' A normal load empties the user and removed-user lists before it
                                ' checks the Clients option. Without Clients the users therefore
                                ' stay cleared.
                                UsersArray.Clear()
                                Core_Base.RemovedUsers.Clear()
                            End If
                            If Opt.IndexOf(ImportOptions.Clients) < 0 Then GoTo End1
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

                        Dim rmus As Boolean = False
                        Dim callBack As Boolean = False

                        If Core_Base.XML_TO_DB Then
                            .PrevXMLtext = tmp
                        End If

                        Dim uNds As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/Users/UserItem")

                        'if 1 - force restore from DB
                        If (.ConnectParams.Count = 0 And .Tarifs.Count < 2 And .Groups.Count = 0) Then

                            If IsNothing(mn) Then mn = New SQL("", False, False, False, True, False, False, False, True) With {.Timeout = 15}

                            Dim dbE As New DBExport

                            Dim tsin As List(Of Object()) = mn.ReadSQLQuery("SELECT `id`, `object_type` FROM `system_objects`;", False)
                            If Not IsNothing(tsin) Then
                                For Each tsi In tsin
                                    If tsi(1) = 2 Then
                                        If tsi(0) <> 777777777799 And tsi(0) <> 777777777788 And tsi(0) <> 777777777766 Then
                                            dbE.ReadDBobj(tsi(0), -1, mn, True)
                                        End If
                                    End If
                                Next
                            End If

                            If Not IsNothing(tsin) Then
                                For Each tsi In tsin
                                    If tsi(1) < 2 Then
                                        If tsi(0) <> 777777777799 And tsi(0) <> 777777777788 And tsi(0) <> 777777777766 Then dbE.ReadDBobj(tsi(0), -1, mn, True)
                                    End If
                                Next
                                WriteToLog("Data restored from DB!")
                            End If

                        End If

                        ' A file without user nodes sends the load to err_, which reads users from
                        ' the database instead.
                        If uNds.Count > 0 Then
                        Else
                            GoTo err_
                        End If

                        If IsNothing(mn) Then mn = New SQL("", False, False, False, True, False, False, False, True) With {.Timeout = 15}

                        If Not IsNothing(mn) Then
                            If Not mn.isConnected Then
                                WriteToLog("Can`t read data, no conection to DB! (" & mn.SQL_Status & ")")
                            End If
                        End If

                        If Not IsImport And Not callBack Then
                            callBack = True

                            ' With 200 or more users in the file, the database count of type-1
                            ' users is compared with it. If the database holds 1 to 10 more, users
                            ' are read from the database. For 1205 in the database and 1200 in the
                            ' file the difference is 5, so the database wins. A difference of 0,
                            ' or of 11 or more, keeps the file.
                            If Not uNds.Count < 200 Then
                                If mn.isConnected Then
                                    Dim tsi As List(Of Object()) = mn.ReadSQLQuery("SELECT count(*) FROM `users_list` WHERE `user_type` = 1;", False)
                                    Dim XMLcount As Integer = CInt(tsi(0)(0) - uNds.Count)
                                    If XMLcount > 0 And XMLcount <= 10 Then
                                        WriteToLog("[Dbg] Forced read users from DB")
                                        GoTo err_
                                    End If
                                End If
                            End If

                        End If

                        Dim xxx As Boolean = False

                        ' ReadedDBUsers is set before the file is read, so err_'s database loop
                        ' does not run when it is reached after this point.
                        .ReadedDBUsers = True

                        remRD = xmlDoc.SelectNodes("/MikroBill_config/RemovedUsers/UserItem")

                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Clients) > -1 Then Core_Base.RemovedUsers.Clear()
                        End If
                        ' Actions and router state syncing stay paused while users are rebuilt.
                        ' Both flags are cleared after End1.
                        TemporaruStopActions = True
                        MTstackF.TemporaryNoSyncStates = True

                        For i = 0 To remRD.Count - 1
                            Try
                                Dim usr As User = SLC2.GetUserFromXML(remRD.Item(i), True, cfgVer)

                                ' On import, a removed user whose client name or login is already
                                ' taken gets "_Import_" plus the current time appended. A
                                ' ShortGUID clash gets a fresh number.
                                If IsImport Then
                                    Dim idxU As User = FindUSRindex(usr.Autorize.Client, False, -1, False, -1)
                                    If Not IsNothing(idxU) Then
                                        usr.Autorize.Client = usr.Autorize.Client & "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                    End If
                                    Dim idxUU As User = FindUSRindex2(usr.Autorize.Login, Nothing, False, -1, False)
                                    If Not IsNothing(idxUU) Then
                                        usr.Autorize.Login = usr.Autorize.Login & "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                    End If

                                    If Not IsNothing(FindUSRindexFromShortGUID(usr.Autorize.ShortGUID, 0, Nothing, -1)) Then
                                        usr.Autorize.ShortGUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                    End If
                                End If

                                If Not IsNothing(usr) Then
                                    If IsImport Then
                                        ' CIND gains each imported user's tariff and group GUIDs
                                        ' that it lacks. xxx records that something was added.
                                        If Not IsNothing(CIND) Then
                                            If CIND.CashierGroups.IndexOf(usr.Billing.Tarif.GUID) < 0 Then
                                                CIND.CashierGroups.Add(usr.Billing.Tarif.GUID)
                                                xxx = True
                                            End If
                                            If CIND.CashierGroups.IndexOf(usr.Billing.Group.GUID) < 0 Then
                                                CIND.CashierGroups.Add(usr.Billing.Group.GUID)
                                                xxx = True
                                            End If
                                        End If
                                    End If
                                    Core_Base.RemovedUsers.Add(usr)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Next

                        Dim ReadUsers3 As New List(Of String)
                        Dim ChosenTarifs As New List(Of String)
                        Dim ChosenGroups As New List(Of User)


                        If Not IsImport Then
                            If Opt.IndexOf(ImportOptions.Clients) > -1 Then UsersArray.Clear()
                        End If
                        TemporaruStopActions = True
                        MTstackF.TemporaryNoSyncStates = True

                        If Not IsNothing(remRD) And Not IsNothing(uNds) Then

                            ' When both the users and removed-users lists are empty, rmus is set
                            ' and control goes to err_. ReadedDBUsers is already True by now, so
                            ' the database loop there does not run.
                            If uNds.Count = 0 And remRD.Count = 0 Then
                                rmus = True
                                GoTo err_ '!!!! Нет юзверей - нехер их читать - выходим!
                            End If

                        End If


                        Dim dtm2 As Date = Now
                        For i = 0 To uNds.Count - 1
                            Try
                                Dim usr As User = SLC2.GetUserFromXML(uNds.Item(i), False, cfgVer)

                                If Not IsNothing(usr) Then

                                    If IsImport Then
                                        Dim idxU As User = FindUSRindex(usr.Autorize.Client, False, -1, False, -1)
                                        If Not IsNothing(idxU) Then
                                            usr.Autorize.Client = usr.Autorize.Client & "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                        End If
                                        Dim idxUU As User = FindUSRindex2(usr.Autorize.Login, Nothing, False, -1, False)
                                        If Not IsNothing(idxUU) Then
                                            usr.Autorize.Login = usr.Autorize.Login & "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
                                        End If
                                        If Not IsNothing(FindUSRindexFromShortGUID(usr.Autorize.ShortGUID, 0, Nothing, -1)) Then
                                            usr.Autorize.ShortGUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                                        End If
                                        If Not IsNothing(CIND) Then
                                            If CIND.CashierGroups.IndexOf(usr.Billing.Tarif.GUID) < 0 Then
                                                CIND.CashierGroups.Add(usr.Billing.Tarif.GUID)
                                                xxx = True
                                            End If
                                            If CIND.CashierGroups.IndexOf(usr.Billing.Group.GUID) < 0 Then
                                                CIND.CashierGroups.Add(usr.Billing.Group.GUID)
                                                xxx = True
                                            End If
                                        End If
                                    End If

                                    ' Active users get RemovedDate = Date.MaxValue, so no removal
                                    ' date is ever reached for them.
                                    usr.Billing.RemovedDate = Date.MaxValue
                                    UsersArray.Add(usr)

                                End If

                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try
                        Next
                        Dim usersReadSec As Single = (Now - dtm2).TotalSeconds
                        DelLans.Clear()
                        AddLans.Clear()
                        DelLans = Nothing
                        AddLans = Nothing

                        If Not IsNothing(CIND) Then
                            CIND.ProcessCashierGroups()
                        End If

                        ' Users came from the file, so Initialized2 is set and the database loop
                        ' under err_ is jumped over.
                        MyParams.Initialized2 = True

                        GoTo End2

err_:

                        Try

                            Dim c As Integer = 0

                            ' The loop repeats until a database read succeeds. Each pass builds a
                            ' new connection with a 30-second timeout and drops it at the end, so
                            ' every retry reconnects.
                            While Not MyParams.ReadedDBUsers


                                If IsNothing(mn) Then mn = New SQL("", False, False, False, True, False, False, False, True) With {.Timeout = 30}

                                If Not IsNothing(mn) Then
                                    If Not mn.isConnected Then
                                        ConnectDBerrorOnReadUsers = mn.SQL_Status
                                        WriteToLog("Can`t read data, no conection to DB! (" & mn.SQL_Status & ")")

                                        c += 1


                                        ' Between retries the loop waits up to 301 steps of 100
                                        ' ms, about 30 seconds. Setting ReCheckDBconnection ends
                                        ' the wait early, and the flag is reset here.
                                        For qq = 0 To 300
                                            Thread.Sleep(100)
                                            If ReCheckDBconnection Then
                                                c = 0
                                                ReCheckDBconnection = False
                                                Exit For
                                            End If
                                        Next

                                    Else
                                        Dim tst As List(Of Object()) = mn.ReadSQLQuery("SELECT count(*) from `users_list`", False)

                                        Dim usrscounts As Integer = -1

                                        Try
                                            If Not IsNothing(tst) Then
                                                If tst.Count > 0 Then
                                                    If IsNumeric(tst(0)(0)) Then
                                                        usrscounts = CInt(tst(0)(0))
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, , , , True)
                                        End Try


                                        ' A status longer than 5 characters, or an unreadable
                                        ' count, is treated as a read error and the loop waits
                                        ' before retrying. A status shorter than 7 characters
                                        ' marks users as read, and that ends the loop after this
                                        ' pass.
                                        If mn.SQL_Status.Length > 5 Or usrscounts < 0 Then

                                            ConnectDBerrorOnReadUsers = mn.SQL_Status
                                            WriteToLog("Can`t read users list, DB read error! (" & mn.SQL_Status & ")", True)

                                            c += 1


                                            For qq = 0 To 300
                                                Thread.Sleep(100)
                                                If ReCheckDBconnection Then
                                                    c = 0
                                                    ReCheckDBconnection = False
                                                    Exit For
                                                End If
                                            Next


                                        End If

                                        If mn.SQL_Status.Length < 7 Then MyParams.ReadedDBUsers = True


                                        ' Users are fetched only when the count is positive. An
                                        ' empty users_list still ends the loop through
                                        ' ReadedDBUsers.
                                        If usrscounts > 0 Then GetDBUsers(mn, usrscounts, cfgVer)

                                        If mn.SQL_Status.Length < 7 Then ConnectDBerrorOnReadUsers = ""
                                    End If
                                Else
                                    ConnectDBerrorOnReadUsers = "Can`t read data, no conection to DB!"
                                    WriteToLog("Can`t read data, no conection to DB!", True)


                                    c += 1

                                    For qq = 0 To 300
                                        Thread.Sleep(100)
                                        If ReCheckDBconnection Then
                                            c = 0
                                            ReCheckDBconnection = False
                                            Exit For
                                        End If
                                    Next

                                End If

                                ' Clearing mn forces the next pass to build a fresh connection.
                                mn = Nothing

                            End While
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

End2:

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Dim FieldsAddress As Fields = FindFields2("Address_Old")

                    ' For files before version 59, the Address_Old field is written through
                    ' UpdateFields. Each user's address is then copied into it in the loop below.
                    If defaultnat Then UpdateFields(New SQL("", False, False, False, True, False, False, False, True) With {.Timeout = 15}, FieldsAddress, 1, True)

                    For i = 0 To UsersArray.Count - 1

                        Dim cU As User = UsersArray(i)
                        Dim strCon As String = cU.PersonalInfo.ContractWithoutPreffix

                        If Not IsNothing(FieldsAddress) Then
                            If defaultnat Then AddFieldValue(cU, FieldsAddress.GUID, cU.PersonalInfo.Address)
                        End If

                    Next
                    ' Files before version 80 set AddIPandPool.
                    If cfgVer < 80 Then AddIPandPool = True

End1:
                    Try
                        ' The moment of loading is recorded as the last save time.
                        SLC.LastSaveCFGTime = Now
                        Dim SMS_STACK_Nodes As XmlNodeList = xmlDoc.SelectNodes("/MikroBill_config/SMS_STACK_Items/SMS_STACK_Item")
                        Dim SMSStackScipIDs As New List(Of Long)
                        If Not IsImport Then .SMS_Stack.Clear()
                        If Opt.IndexOf(ImportOptions.Settings) > -1 Then
                            For i = 0 To SMS_STACK_Nodes.Count - 1
                                Try
                                    Dim tmpSMS As SMS_SEND_INFO = SLC2.Get_SMS_STACK_FromXML(SMS_STACK_Nodes(i), False)
                                    If Not IsNothing(tmpSMS) Then
                                        ' Queued SMS are deduplicated by GUID within the file. The
                                        ' first node with a given GUID is kept and later ones are
                                        ' skipped.
                                        If SMSStackScipIDs.IndexOf(tmpSMS.GUID) < 0 Then
                                            .SMS_Stack.Add(tmpSMS)
                                            SMSStackScipIDs.Add(tmpSMS.GUID)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, , True)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ' The pause set during user loading is lifted here. Paths that jumped to End1
                    ' reach this too.
                    TemporaruStopActions = False
                    MTstackF.TemporaryNoSyncStates = False
                    xmlDoc = Nothing
                    .MTikObjects.Clear()
                    Try
                        For i = 0 To .ConnectParams.Count - 1
                            Try
                                ' One router object set is rebuilt per connection, in
                                ' ConnectParams order, each holding three router objects for the
                                ' same GUID. A failure for one connection skips only that one.
                                ' Files before version 15 mark each set for a full clean.
                                Dim tmpo As New MikroTikObjects(New MikroTik(.ConnectParams(i).GUID), New MikroTik(.ConnectParams(i).GUID), New MikroTik(.ConnectParams(i).GUID), New MT_Controller(Nothing), New List(Of StringBuilder), .ConnectParams(i))
                                tmpo.Mikro.Parent = tmpo
                                If cfgVer < 15 Then tmpo.NeedFullClean = True
                                .MTikObjects.Add(tmpo)
                                .MTikObjects.Item(.MTikObjects.Count - 1).MTik.IamaFirstTik = True
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If .MTikObjects.Count > 0 Then
                            ' The first router object set is marked first again and given the
                            ' first connection.
                            .MTikObjects.Item(0).MTik.IamaFirstTik = True
                            If .ConnectParams.Count > 0 Then .MTikObjects.Item(0).MyConnection = .ConnectParams.Item(0)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ' If no SMS-type service exists, a default one is created and billed every
                    ' month. The jump to omndS skips creation as soon as one is found.
                    For i = 0 To .ClientServices.Count - 1
                        If .ClientServices(i).ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                            GoTo omndS
                        End If
                    Next
                    Try
                        Dim tsi As New List(Of Long)
                        tsi.Add(12211221122112)
                        Dim tmpS As New CustomServiceInfo(Core_Base.Strings(1035), 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, 0, 0, True, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.SMSservice, False, 0, 0, tsi)
                        tmpS.Comment = Core_Base.Strings(1151)
                        tmpS.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                        .ClientServices.Add(tmpS)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
omndS:

                    ' This repeats the same check for an email-type service, creating a monthly
                    ' default one when none exists.
                    For i = 0 To .ClientServices.Count - 1
                        If .ClientServices(i).ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Then
                            GoTo omnd2S
                        End If
                    Next
                    Try
                        Dim tsi As New List(Of Long)
                        tsi.Add(12211221122112)
                        Dim tmpS As New CustomServiceInfo(Core_Base.Strings(1148), 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, 0, 0, True, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.EmailService, False, 0, 0, tsi)
                        tmpS.Comment = Core_Base.Strings(1152)
                        tmpS.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                        .ClientServices.Add(tmpS)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
omnd2S:
                    ' The Address_Old field created for old files is filled here, copying each
                    ' loaded user's address into it.
                    If IPandPool Then
                        For i = UsersArray.Count - 1 To 0 Step -1
                            Dim u As User = UsersArray(i)
                            AddFieldValue(u, losenId2, u.PersonalInfo.Address)
                        Next
                    End If

                    Try
                        ' For version 60 and later, stock is read again on a background thread.
                        ' Naming the thread is wrapped in Try because a thread's name can be set
                        ' only once.
                        If cfgVer >= 60 Then

                            Dim v As New ReadStock2_BGclass(Nothing, False)
                            Dim stk As New Thread(AddressOf v.Go)
                            Try
                                stk.Name = "Stock_BG_reader"
                            Catch ex As Exception
                            End Try
                            stk.Start()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try

                        ' For files before version 72, the first SMS service and the first email
                        ' service are added to AutoAddServices when their auto flags are on.
                        If cfgVer < 72 Then
                            If MyParams.AutoSMSservice Then
                                For Each svc In MyParams.ClientServices
                                    If svc.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                                        MyParams.AutoAddServices.Add(svc.GUID)
                                        Exit For
                                    End If
                                Next
                            End If
                            If MyParams.AutoEmailService Then
                                For Each svc In MyParams.ClientServices
                                    If svc.ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Then
                                        MyParams.AutoAddServices.Add(svc.GUID)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, , True)
                    End Try

                    If Not MyParams.WriteLogs Then WriteToLog("Logging disabled.")
                    MyParams.RefreshClientsLanBuffer = True

                    Core_Base.AnalyseFlowPorts()
                    Dim tsp As Double = (Now - dtmFrFile).TotalMilliseconds

                    Try
                        ' For files before version 95, toponyms are read and their levels updated,
                        ' and tsp measures how long that took.
                        If cfgVer < 95 Then
                            dtmFrFile = Now
                            ReadToponyms(mn, False)
                            UpdToponymLevel(True)

                            tsp = (Now - dtmFrFile).TotalMilliseconds
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If Core_Base.NeedAutoAgentUpdate Then
                            SetAgentParams(True)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ' Saving and SMS sending are re-enabled only at the end of the full path.
                    ' LastReadCFG records when the load finished.
                    NoSave = False

                    .NoSendSMS = False
                    LastReadCFG = Now

                    Try
                        ' Router links to tariffs that no longer exist are removed, walking
                        ' backwards so removals keep the remaining indexes valid.
                        For i = 0 To .ConnectParams.Count - 1
                            For j = .ConnectParams.Item(i).LinkedTarifs.Count - 1 To 0 Step -1
                                If IsNothing(FindTarifIndexFromGUID(.ConnectParams.Item(i).LinkedTarifs.Item(j))) Then
                                    .ConnectParams.Item(i).LinkedTarifs.RemoveAt(j)
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        ' This runs when the agent is on and NO_AGENT is not set. If a connector
                        ' thread already exists, the current agent is flagged to restart and
                        ' replaced with a new AgentBG. Fresh connector and transport threads are
                        ' then started on it.
                        If .UseAgent And Not Core_Base.NO_AGENT Then
                            If Not IsNothing(Agent_Connector) Then
                                Agent.NeedToRestart = True
                                Agent.NeedToRestart2 = True
                                Agent = New AgentBG
                            End If

                            Agent_Connector = New Thread(AddressOf Agent.GoConector)
                            Try
                                Agent_Connector.Name = "Agent_connector"
                            Catch ex As Exception
                            End Try
                            Agent_Connector.Start()
                            Agent_Transport = New Thread(AddressOf Agent.GoTCPTransport)
                            Try
                                Agent_Transport.Name = "Agent_transport"
                            Catch ex As Exception
                            End Try
                            Agent_Transport.Start()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try

                        ' The mail worker is created only once. BG_Mailing stays set after the
                        ' first start, so later loads do not start a second POP3 thread.
                        If IsNothing(BG_Mailing) And .UseEmailPayment Then
                            BG_Mailing = New Mail_BG
                            POP3_Read_Thread = New Thread(AddressOf BG_Mailing.Go)
                            Try
                                POP3_Read_Thread.Name = "POP3_Reader"
                            Catch ex As Exception
                            End Try
                            POP3_Read_Thread.Start()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    Try

                        ' The SMS reader follows the same rule: one worker and one thread, started
                        ' only when SMS payments are enabled.
                        If IsNothing(BG_SMS_Read) And .UseSMSPayment Then
                            BG_SMS_Read = New SMS_BG_Read
                            BG_SMS_Read_Thread = New Thread(AddressOf BG_SMS_Read.Go)
                            Try
                                BG_SMS_Read_Thread.Name = "SMS_Reader"
                            Catch ex As Exception
                            End Try
                            BG_SMS_Read_Thread.Start()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Dim tsTotal As Double = (Now - dtm).TotalSeconds

                    '###########END read Config
                End If
            End If
        End With

        ' This is reached only on a full load, because the other paths return earlier. An archive
        ' tariff is added when FindArchiveIndex finds none.
        myTarifInd = FindArchiveIndex()
        If IsNothing(myTarifInd) Then
            AddArchive()
        End If


        If Not OnlyConfig And Not OnlyParams Then
            CheckFlowThreads()
        End If

        ' A DHCP filling thread is started on every full load, and ReadCFG does not wait for it.
        Dim fillDhcp As New BG_FILL_DHCP
        Dim fillDhcpThread As New Thread(AddressOf fillDhcp.Go)
        fillDhcpThread.Start()

        ' Files before version 16 get the admin cashier added. A file without CFGVersion2, which
        ' leaves cfgVer at 999, has its admin cashiers checked instead.
        If cfgVer < 16 Then
            AddAdminCashier()
        ElseIf cfgVer = 999 Then
            CheckAdminCashiers()
        End If

        ' Files before version 17 get the web server's config files adjusted, unless
        ' /FORCE_WEB_UPDATE is on the command line. Both paths come from the parent of WEBFolder:
        ' with a backslash delimiter, "C:\srv\www\" trims to "C:\srv\www", the last backslash is
        ' at position 7, and the file becomes "C:\srv\conf\httpd.conf".
        If cfgVer < 17 And Not Environment.CommandLine.ToUpper.Contains("/FORCE_WEB_UPDATE") Then
            Dim tmpWEBFolder As String = MyParams.WEBFolder.Trim.TrimEnd(CChar(PathDelemiter))
            Try
                If tmpWEBFolder.Length > 2 And Not MyParams.WEB_FTP Then
                    Dim ind As Integer = InStrRev(tmpWEBFolder, PathDelemiter)
                    If ind > 0 Then
                        tmpWEBFolder = Mid(tmpWEBFolder, 1, ind) & "conf\httpd.conf"
                        Dim allText() As String = System.IO.File.ReadAllLines(tmpWEBFolder, New UTF8Encoding)
                        For i = 0 To allText.Length - 1
                            If allText(i).Contains("mod_rewrite") Then
                                ' Only the first mod_rewrite line starting with "#" is
                                ' uncommented. The file is written, the web server service is
                                ' restarted once, and the loop stops.
                                If allText(i).Trim.Chars(0) = "#" Then
                                    allText(i) = allText(i).Trim.TrimStart("#"c)
                                    System.IO.File.WriteAllLines(tmpWEBFolder, allText, New UTF8Encoding)
                                    WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                                    WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                tmpWEBFolder = MyParams.WEBFolder.Trim.TrimEnd(CChar(PathDelemiter))
                If tmpWEBFolder.Length > 2 And Not MyParams.WEB_FTP And Not Environment.CommandLine.ToUpper.Contains("/FORCE_WEB_UPDATE") Then
                    Dim ind As Integer = InStrRev(tmpWEBFolder, PathDelemiter)
                    If ind > 0 Then
                        tmpWEBFolder = PreparePath(Mid(tmpWEBFolder, 1, ind) & "php5\php.ini")
                        Dim allText() As String = System.IO.File.ReadAllLines(tmpWEBFolder, New UTF8Encoding)
                        For i = 0 To allText.Length - 1
                            ' Spaces are removed before the prefix test, so "; extension =
                            ' php_mbstring.dll" also matches. The line is replaced with its
                            ' uncommented form, and the file is written and the service restarted
                            ' once.
                            If allText(i).Replace(" ", "").Trim.StartsWith(";extension=php_mbstring.dll") Then
                                allText(i) = "extension=php_mbstring.dll"
                                System.IO.File.WriteAllLines(tmpWEBFolder, allText, New UTF8Encoding)
                                WinShell("NET STOP Apache", AppWinStyle.Hide, True, -1)
                                WinShell("NET START Apache", AppWinStyle.Hide, True, -1)
                                Exit For
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If


        ' Files before version 77 get a StopAds service if none exists. It is visible only when
        ' StopAds is on, and in that case it is also linked to a fixed GUID.
        If cfgVer < 77 Then
            Dim ccStApps As CustomServiceInfo = Nothing

            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                If MyParams.ClientServices(i).ServiceType = CustomServiceInfo.ServiceTypeInfo.StopAds Then
                    ccStApps = MyParams.ClientServices(i)
                    Exit For
                End If
            Next

            If IsNothing(ccStApps) Then
                ccStApps = New CustomServiceInfo
                ccStApps.ServiceType = CustomServiceInfo.ServiceTypeInfo.StopAds
                ccStApps.GUID = CLng(Core_Base.GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
                ccStApps.IsVisible = MyParams.StopAds
                If MyParams.StopAds Then ccStApps.LinkedGUIDs.Add(12211221122112)
                ccStApps.Name = Core_Base.Strings(1663)
                MyParams.ClientServices.Add(ccStApps)
            End If

            ' With StopAds on, every user gets the service as a current one from now, with
            ' Date.MaxValue as its end. The users are walked over a copy of UsersArray.
            If MyParams.StopAds Then
                Dim ch3 As New List(Of User)
                ch3.AddRange(Core_Base.UsersArray)
                For i = ch3.Count - 1 To 0 Step -1
                    Dim cUU As User = ch3(i)
                    cUU.Billing.CurServices.Add(New CurServiceInfo(cUU, ccStApps.GUID, Now, "", 0, Now, "", Date.MaxValue))
                Next
                ch3.Clear()
                ch3 = Nothing
            End If

        End If

        CheckAdminCashiers()
        AddDbgCashier()
        If cfgVer < 30 Then EnableTrafficFlow()

        If cfgVer < 84 Then
            UpdateTelegramHooks()
        End If

        ' For files before version 85, every user's PaysCountInCurTariff is set to 1, walking a
        ' copy of the user list.
        If cfgVer < 85 Then
            Try
                Dim ch3 As New List(Of User)
                ch3.AddRange(Core_Base.UsersArray)
                For i = ch3.Count - 1 To 0 Step -1
                    Dim u As User = ch3(i)
                    u.Billing.PaysCountInCurTariff = 1
                Next
                ch3.Clear()
                ch3 = Nothing

            Catch exx As Exception
                ErrorToLog(exx, , True)
            End Try
        End If

        Try

            With MyParams.SMSInformer
                ' Each informer text array is passed to ProlonqArr with 7. The "3" variants also
                ' pass whether the file predates version 101, and CreateClientEmailText3 always
                ' passes False.
                ProlonqArr(.SMSInformerTextCash, 7)
                ProlonqArr(.SMSInformerTextCash2, 7)
                ProlonqArr(.SMSInformerAddCashText, 7)
                ProlonqArr(.SMSInformerAddCashText2, 7)
                ProlonqArr(.ChangeTelText, 7)
                ProlonqArr(.DelayedFeeSMSText, 7)
                ProlonqArr(.DelayedFeeSMSText2, 7)
                ProlonqArr(.DelayedFeeEndSMSText, 7)
                ProlonqArr(.DelayedFeeEndSMSText2, 7)
                ProlonqArr(.Signature, 7)
                ProlonqArr(.Signature2, 7)
                ProlonqArr(.RestorePassSMSText, 7)
                ProlonqArr(.RestorePassSMSText2, 7)
                ProlonqArr(.StartClientSMSText, 7)
                ProlonqArr(.StartClientSMSText2, 7)
                ProlonqArr(.StopClientSMSText, 7)
                ProlonqArr(.StopClientSMSText2, 7)
                ProlonqArr(.SMSInformerTextCash3, 7, cfgVer < 101)
                ProlonqArr(.SMSInformerAddCashText3, 7, cfgVer < 101)
                ProlonqArr(.DelayedFeeSMSText3, 7, cfgVer < 101)
                ProlonqArr(.DelayedFeeEndSMSText3, 7, cfgVer < 101)
                ProlonqArr(.RestorePassEmailText3, 7, cfgVer < 101)
                ProlonqArr(.StartClientSMSText3, 7, cfgVer < 101)
                ProlonqArr(.StopClientSMSText3, 7, cfgVer < 101)
                ProlonqArr(.CreateClientSMSText, 7)
                ProlonqArr(.CreateClientEmailText3, 7, False)
            End With
            ' Initialized is set inside this Try, after the calls above. An exception in any of
            ' them skips it and is only logged.
            MyParams.Initialized = True

            If cfgVer < 93 Then MyParams.NeedToProcessUserDates = True

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try

        ' Ver is set back to 999 once loading is done, so it no longer reflects the file's
        ' version.
        Core_Base.Ver = 999

        Try
            ' More than 30000 users turns on SlowScriptMode, and a FIX.001 marker in ConfPath is
            ' removed on every full load. Errors here are ignored.
            If UsersArray.Count > 30000 Then SlowScriptMode = True
            If System.IO.File.Exists(PreparePath(ConfPath & "\FIX.001")) Then System.IO.File.Delete(PreparePath(ConfPath & "\FIX.001"))
        Catch ex As Exception
        End Try

        ' Clearing recently_edited is queued on the SQL stack rather than run directly, and then
        ' user, tariff and group counts are logged.
        AddToSQLStack("DELETE FROM `recently_edited`", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
        WriteToLog($"Users: {UsersArray.Count}, Tariffs: {MyParams.Tarifs.Count}, Groups: {MyParams.Groups.Count}")

    End Sub

End Class
End Namespace
