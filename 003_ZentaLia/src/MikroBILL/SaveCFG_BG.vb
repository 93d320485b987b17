' Serializes the program's whole in-memory configuration, and usually its client list, into an
' indented UTF-8 XML document built in a MemoryStream. It then writes that document to disk
' through a "_tmp" file and renames, keeping the previous file as "_old". Depending on schedules
' and flags, the same pass can also do three other things: send client records to a database in
' batched SQL, copy the saved file into a Backup folder under a three-hour slot name, and start a
' low-priority thread for folder, FTP, email or database backups. GO runs one save on the caller's
' thread, while GO2 loops forever and triggers saves on request or after an interval that grows
' with the client count. The shared NowSaving flag and the save.mb marker file keep saves from
' overlapping, and the exit flags make a save end by stopping the program.
Imports System.Xml
Imports MySqlConnector
Imports System.IO
Imports System.Threading

Namespace ZentaLia
Class SaveCFG_BG
    ''' <summary>
    ''' When non-empty, this names the output file in place of MyParams.ConfFile and bypasses the
    ''' NoSave and FTP-config early returns. It also makes SaveMe take the branch that writes users
    ''' into the XML.
    ''' </summary>
    Friend ExtFile As String = ""
    ''' <summary>
    ''' A request flag polled by GO2. It is cleared only after SaveMe returns, so the request is
    ''' served by exactly that one save.
    ''' </summary>
    Friend SaveNow As Boolean = False
    ''' <summary>
    ''' When True, the backup actions after a successful save are skipped. It is reset to False at
    ''' AfterCloseSvc3, so it affects only one backup-eligible save.
    ''' </summary>
    Friend NoDBbackup As Boolean = False
    ''' <summary>
    ''' Makes the folder, email and FTP schedule checks count as due regardless of the time of day,
    ''' and forces users into the XML. The database backup check does not look at it.
    ''' </summary>
    Friend Property ForceBackUP As Boolean = False
    ''' <summary>
    ''' Handed unchanged to the BackupsMailing object that runs the backup actions.
    ''' </summary>
    Friend ForceBackUPName As String = ""

    ''' <summary>
    ''' Runs one save synchronously. If another save holds NowSaving, SaveMe waits inside until that
    ''' save finishes.
    ''' </summary>
    Public Sub GO()
        SaveMe()
    End Sub

    ''' <summary>
    ''' Meant to run on its own thread. Each iteration either serves an explicit SaveNow request or
    ''' checks whether the periodic interval has passed, and any exception is logged so the loop
    ''' never ends.
    ''' </summary>
    Public Sub GO2()
        While (True)
            Try
                If SaveNow Then
                    ' The timestamp is set before the save as well as after it, so the periodic
                    ' check below sees a fresh time even during a long save. The later value makes
                    ' the next interval count from the end of the save.
                    SLC.LastSaveCFGTime = Now
                    SaveMe()
                    SLC.LastSaveCFGTime = Now
                    SaveNow = False
                Else
                    ' The interval scales with the client count. For example, 45000 users gives 12
                    ' minutes, 70000 gives 15, and exactly 30000 keeps the default 10, because
                    ' that bound is exclusive.
                    Dim maxtime As Integer = 10
                    If UsersArray.Count > 30000 And UsersArray.Count <= 60000 Then
                        maxtime = 12
                    ElseIf UsersArray.Count > 60000 Then
                        maxtime = 15
                    End If
                    ' Math.Abs makes a clock moved backwards also trigger a save. A last save
                    ' recorded 20 minutes in the future gives -20, whose absolute value 20 exceeds
                    ' 10. Timed saves are skipped while a save is running or before MyParams is
                    ' initialized.
                    If Math.Abs((Now - SLC.LastSaveCFGTime).TotalMinutes) > maxtime And Not NowSaving And MyParams.Initialized Then
                        Try
                            SLC.LastSaveCFGTime = Now
                            SaveMe()
                            SLC.LastSaveCFGTime = Now
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Yields for one millisecond per iteration so the polling loop does not hold a CPU
            ' core at full load.
            Thread.Sleep(1)
        End While
    End Sub

    ''' <summary>
    ''' Builds the XML section by section, and each section is wrapped in its own Try so one failing
    ''' part is logged and the rest still get written. It then chooses between writing users into
    ''' the XML and writing them to the database, finalizes and stores the file, and runs backups
    ''' and exit handling.
    ''' </summary>
    Private Sub SaveMe()
        ' Forced on for every call. So the unchanged-text comparison before the file write is
        ' always active, and the users section depends only on the other conditions of the branch
        ' below.
        XML_TO_DB = True
        Try
            ' Returns before NowSaving is set or any file is touched.
            If OUT_OF_MEMORY_ERROR Then Return

            ' Polls every 111 ms until the running save clears NowSaving. Only then does this call
            ' go on to set the flag itself further down.
            While NowSaving
                Thread.Sleep(111)
            End While
            ' Becomes True once users have been written into the XML. The database branch checks
            ' it so that a database failure can fall back to DoIt only once, which prevents an
            ' endless jump between the two labels.
            Dim NowWriteDB As Boolean = False
            ' Any failing section sets this flag. Whether it survives to the activation check at
            ' the end depends on how the method exits.
            SaveCFG_Error = False
            Dim ErrSaveXML As Boolean = False
            Try
                ' These checks apply only to the main configuration file, since an ExtFile save
                ' always proceeds. With saving disabled or parameters uninitialized, nothing is
                ' written, and if an exit is pending the program is stopped first. With an FTP
                ' configuration and no exit pending, the marker file is removed and the save is
                ' skipped.
                If ExtFile.Length = 0 Then
                    If NoSave Or Not MyParams.Initialized Or GLOBAL_NO_SAVE Then
                        If ExitInitialized Or (GLOBAL_EXIT_INITIALIZED And Not GLOBAL_NO_SAVE) Then
                            StopMikroBILL()
                        End If
                        Return
                    Else
                        If MyParams.UseFTPconfig And Not ExitInitialized Then
                            If File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                                File.Delete(PreparePath(ConfPath & "\save.mb"))
                            End If
                            Return
                        End If
                    End If
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 1 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                ' During exit the saving thread's priority is raised so the final save finishes
                ' sooner.
                If ExitInitialized Then
                    Threading.Thread.CurrentThread.Priority = ThreadPriority.AboveNormal
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' From here on, other callers wait in the loop above and GO2 skips its timed saves
            ' until NowSaving is cleared again.
            NowSaving = True
            Try
                ' An empty save.mb file marks that a save is in progress. Every normal finishing
                ' path below deletes it again.
                If File.Exists(PreparePath(ConfPath & "\save.mb")) = False Then
                    File.WriteAllText(PreparePath(ConfPath & "\save.mb"), "")
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Dim DeffSource As DateTime = Now
            Dim myCrypto As New Crypto()
            ' The configuration file name is refreshed on every save. ExtFile changes only the
            ' local target, not MyParams.ConfFile.
            MyParams.ConfFile = GetConfigName()
            Dim FileNameToSave As String = MyParams.ConfFile
            Try
                If ExtFile.Length > 0 Then FileNameToSave = ExtFile
                ' Creates the configuration folder if it is missing. A failure here is logged and
                ' flagged, and the save continues.
                If Directory.Exists(PreparePath(ConfPath & "\")) = False Then
                    MkDir(PreparePath(ConfPath & "\"))
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 2 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' Guarantees MyParams.Language is non-empty before any section is serialized.
            If String.IsNullOrEmpty(MyParams.Language) Then MyParams.Language = "RUS"
            ' The whole document is built in memory first. A failure partway through therefore
            ' never leaves a half-written configuration file on disk, because disk writes happen
            ' only after the document is closed.
            Dim stream As MemoryStream = New MemoryStream
            Dim enc As System.Text.Encoding = New System.Text.UTF8Encoding(False)
            ' The UTF8Encoding(False) passed in means the output carries no byte-order mark.
            Dim Writer As XmlTextWriter = New XmlTextWriter(stream, enc)
            Writer.WriteStartDocument()
            ' Two-space indentation is used, and the raw fragments below add the same two spaces
            ' by hand so the file looks uniform.
            Writer.Formatting = Xml.Formatting.Indented
            Writer.Indentation = 2

            Try
                ' The root element stays open until the WriteEndElement in whichever finishing
                ' block runs. Every section below becomes its child.
                Writer.WriteStartElement("MikroBill_config")
                Writer.WriteStartElement("Config")
                Writer.WriteAttributeString("CFGVersion", 316)
                Writer.WriteAttributeString("CFGVersion2", 101)
                ' Now.ToString uses the current culture's date and time format, so this
                ' attribute's layout depends on the machine's regional settings.
                Writer.WriteAttributeString("LocalDate", Now.ToString)
                Writer.WriteAttributeString("License", MyParams.Activation.ETALON_USR_LIM)
                Try
                    ' Device attributes are added only when DevEngine exists. Failures inside are
                    ' logged without setting SaveCFG_Error, so they never block the save.
                    If Not IsNothing(DevEngine) Then
                        Writer.WriteAttributeString("DeviceID", DevEngine.AutorizedID)
                        Writer.WriteAttributeString("DeviceName", DevEngine.AutorizedDeviceName)
                        Writer.WriteAttributeString("Updates", DaysFromUNIXtime(GLOBAL_M))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' Counts are recorded even when the Users section itself is left out of this save.
                Writer.WriteAttributeString("Clients", UsersArray.Count)
                Writer.WriteAttributeString("Tarifs", MyParams.Tarifs.Count)
                Writer.WriteAttributeString("Groups", MyParams.Groups.Count)
                Dim InfoAsm As New IO.FileInfo(ExecutableFile)
                ' Combines the entry assembly's version with the executable's last write time,
                ' formatted as dd.MM.yyyy HH:mm.
                Writer.WriteAttributeString("FileVersion", System.Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString & "  " & InfoAsm.LastWriteTime.ToString("dd.MM.yyyy HH:mm"))
                Writer.WriteAttributeString("Copyright", "Иванов Иван Иванович")
                Writer.WriteAttributeString("e-mail", "author@vendor.example")

                ' Closes Config, so the raw fragments that follow are written as siblings inside
                ' the root element.
                Writer.WriteEndElement()
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 4 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try


            Try
                ' WriteRaw bypasses the writer's escaping and element tracking, so the helper must
                ' return an already escaped attribute list. TrimStart removes any leading
                ' whitespace so the attributes follow "<Program " directly. Raw text gets no
                ' automatic indentation, which is why the line breaks are added explicitly.
                Writer.WriteRaw(NewLineConst + "  <Program " + SLC3.GetParamXMLstring().TrimStart + ">  " + "</Program>" + NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 5 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            ' Every list section follows the same pattern. The outer Try writes the opening and
            ' closing tags, and the inner Try writes the items. An exception in an item ends that
            ' section early, but its closing tag is still written, so the document stays
            ' well-formed.
            Try
                ' The line break after the opening tag is added only when the count is non-zero.
                ' Otherwise an empty section renders on one line as "<MikroTiks>  </MikroTiks>".
                ' The count tested here is MyParams.ConnectParams, while the items come from
                ' MyParams.MTikObjects.
                Writer.WriteRaw("  <MikroTiks>" & If(MyParams.ConnectParams.Count > 0, NewLineConst, ""))
                Try
                    For i = 0 To MyParams.MTikObjects.Count - 1
                        ' A VB For loop evaluates its upper bound once. This re-check skips
                        ' indexes that vanished if the list shrinks while the save runs: a count
                        ' of 5 dropping to 3 skips i = 3 and 4 instead of throwing.
                        If i <= MyParams.MTikObjects.Count - 1 Then

                            Dim Mikrotik As MikroTikObjects = MyParams.MTikObjects(i)
                            If Not IsNothing(Mikrotik) Then
                                ' Only MikroTik objects that exist and have a connection object
                                ' are saved. Others are silently omitted.
                                If Not IsNothing(Mikrotik.MyConnection) Then
                                    Writer.WriteRaw(SLC3.GetMikrotikXMLstring(Mikrotik) & NewLineConst)
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 6 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </MikroTiks>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 7 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <Cashiers>" & If(MyParams.CashiersList.Count > 0, NewLineConst, ""))
                Try
                    For i = 0 To MyParams.CashiersList.Count - 1
                        ' Same shrinking-list guard as in the MikroTik loop.
                        If i < MyParams.CashiersList.Count Then
                            Dim MyItem As Settings.CashierInfo = MyParams.CashiersList(i)
                            If Not IsNothing(MyItem) Then
                                Writer.WriteRaw(SLC3.GetCashierXMLstring(MyItem) & NewLineConst)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 8 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Cashiers>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 9 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <Scripts>" & If(MyParams.ScriptsList.Count > 0, NewLineConst, ""))
                Try
                    ' An exception raised while enumerating, including one from the collection
                    ' being changed, ends this section early. The closing tag is still written.
                    For Each MyItem As ScriptInfo In MyParams.ScriptsList
                        Writer.WriteRaw(SLC3.GetScriptXMLstring(MyItem) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 10 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Scripts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 11 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                ' LineBilling goes through the writer API rather than WriteRaw, so the joined
                ' values are escaped as normal attributes.
                Writer.WriteStartElement("LineBilling")
                Try
                    ' Each GUID list is stored as one string joined with "||". For example, the
                    ' items a and b become "a||b".
                    Writer.WriteAttributeString("MoneyGUIDs", MyJoin(MyParams.MoneyGUIDs.ToArray, "||"))
                    Writer.WriteAttributeString("ActionsGUIDs", MyJoin(MyParams.ActionsGUIDs.ToArray, "||"))
                    Writer.WriteAttributeString("MailMoneysGUIDs", MyJoin(MyParams.LastPaymentMailHashs.ToArray, "||"))
                    Writer.WriteAttributeString("SmsMoneysGUIDs", MyJoin(MyParams.LastPaymentSmsHashs.ToArray, "||"))
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 12 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteEndElement()
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 13 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                ' The leading line break is needed because the raw text follows an element closed
                ' by the writer API, and raw text gets no automatic indentation.
                Writer.WriteRaw(NewLineConst & "  <Lans>" & If(MyParams.LansList.Count > 0, NewLineConst, ""))
                Try
                    For Each LanInfo As Settings.LanListInfo In MyParams.LansList
                        Writer.WriteRaw(SLC3.GetLanListXMLstring(LanInfo) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 14 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Lans>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 15 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <DHCPpools>" & If(MyParams.DHCPPools.Count > 0, NewLineConst, ""))
                Try
                    For Each OneDHCPpool As DHCPpool In MyParams.DHCPPools
                        Writer.WriteRaw(SLC3.GetDHCPpoolXMLstring(OneDHCPpool) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 16 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </DHCPpools>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 17 = True: " & GetStackTrace)
                ' This section and the next log their outer failure with ErrorToLog's extra
                ' arguments, unlike the other sections.
                ErrorToLog(ex, "", True)
            End Try
            Try
                Writer.WriteRaw("  <TicketMasters>" & If(MyParams.TicketsMasters.Count > 0, NewLineConst, ""))
                Try
                    For Each TicketMaster As Settings.MasterInfo In MyParams.TicketsMasters
                        Writer.WriteRaw(SLC3.GetTicketMasterXMLstring(TicketMaster) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 18 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </TicketMasters>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 19 = True: " & GetStackTrace)
                ErrorToLog(ex, "", True)
            End Try
            Try
                Writer.WriteRaw("  <NetActivityMasters>" & If(MyParams.NetActivityMasters.Count > 0, NewLineConst, ""))
                Try
                    For Each TelnetMaster As Settings.NetActivityMasterInfo In MyParams.NetActivityMasters
                        Writer.WriteRaw(SLC3.GetNetActivityMasterXMLstring(TelnetMaster) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 20 = True: " & GetStackTrace)
                    ErrorToLog(ex, "", True)
                End Try
                Writer.WriteRaw("  </NetActivityMasters>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 21 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <TelnetConnections>" & If(MyParams.MyTelnetConnections.Count > 0, NewLineConst, ""))
                Try
                    For k = 0 To MyParams.MyTelnetConnections.Count - 1
                        ' These index loops have no shrink guard. An out-of-range index lands in
                        ' the inner Catch and ends the section.
                        Writer.WriteRaw(SLC3.GetTelnetConnectionXMLstring(MyParams.MyTelnetConnections(k)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 22 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </TelnetConnections>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 23 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <PayDiscounts>" & If(MyParams.TimelyPaymentDiscounts.Count > 0, NewLineConst, ""))
                Try
                    For k = 0 To MyParams.TimelyPaymentDiscounts.Count - 1
                        Writer.WriteRaw(SLC3.GetDiscountXMLstring(MyParams.TimelyPaymentDiscounts(k)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 24 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </PayDiscounts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 25 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <PayBonuses>" & If(MyParams.PayBonuses.Count > 0, NewLineConst, ""))
                Try
                    For k = 0 To MyParams.PayBonuses.Count - 1
                        Writer.WriteRaw(SLC3.GetPayBonusXMLstring(MyParams.PayBonuses(k)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 26 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </PayBonuses>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 27 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <MoneyAccounts>" & If(MyParams.PayBonuses.Count > 0, NewLineConst, ""))
                Try
                    For k = 0 To MyParams.MoneyAccounts.Count - 1
                        Writer.WriteRaw(SLC3.GetMoneyAccountXMLstring(MyParams.MoneyAccounts(k)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 28 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </MoneyAccounts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 29 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <LansDeny>" & If(MyParams.DenyList.Count > 0, NewLineConst, ""))
                Try
                    ' The nothing-check guards only the loop. The Count used for the opening tag's
                    ' line break is evaluated before it.
                    If Not IsNothing(MyParams.DenyList) Then
                        For Each DenyInfo As Settings.DenyListInfo In MyParams.DenyList
                            Writer.WriteRaw(SLC3.GetDenyXMLstring(DenyInfo) & NewLineConst)
                        Next
                    End If
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 30 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </LansDeny>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 31 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <SMSCards>" & If(MyParams.SMSCards.Count > 0, NewLineConst, ""))
                Try
                    For Each OneCard As SMSCardsInfo In MyParams.SMSCards
                        Writer.WriteRaw(SLC3.GetSMScardXMLstring(OneCard) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 32 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </SMSCards>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 33 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <SellingPoints>" & If(MyParams.SellingPoints.Count > 0, NewLineConst, ""))
                Try
                    For Each PotintInfo As Settings.SellingPointInfo In MyParams.SellingPoints
                        Writer.WriteRaw(SLC3.GetSellingPointXMLstring(PotintInfo) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 34 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </SellingPoints>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 35 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <TriggersItems>" & If(MyParams.Triggers.Count > 0, NewLineConst, ""))
                Try
                    For Each TriggerInfo As Settings.TriggerInfo In MyParams.Triggers
                        Writer.WriteRaw(SLC3.GetTriggerXMLstring(TriggerInfo) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 36 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </TriggersItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 37 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <TurbosItems>" & If(MyParams.Turbos.Count > 0, NewLineConst, ""))
                Try
                    For Each TurboInfo As Settings.TurboInfo In MyParams.Turbos
                        Writer.WriteRaw(SLC3.GetTurboXMLstring(TurboInfo) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 38 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </TurbosItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 39 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <DelayedPaysItems>" & If(MyParams.DelayedPays.Count > 0, NewLineConst, ""))
                Try
                    For Each PayInfo As Settings.DelayedFeeInfo In MyParams.DelayedPays
                        Writer.WriteRaw(SLC3.GetDelayedPayXMLstring(PayInfo) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 40 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </DelayedPaysItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 41 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try


            Try
                Writer.WriteRaw("  <ReservingItems>" & If(MyParams.Reservings.Count > 0, NewLineConst, ""))
                Try
                    For Each GlobalReservingJob As Settings.ReservingInfo In MyParams.Reservings
                        Writer.WriteRaw(SLC3.GetReservingXMLstring(GlobalReservingJob) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 42 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </ReservingItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 43 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <BinaryData>" & If(MyParams.BinaryData.Count > 0, NewLineConst, ""))
                Try
                    For Each GlobalReservingJob As Settings.BinaryDataInfo In MyParams.BinaryData
                        Writer.WriteRaw(SLC3.GetBinaryDataXMLstring(GlobalReservingJob) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 44 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </BinaryData>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 45 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <SpeedTest>" & If(MyParams.SpeedTest.Count > 0, NewLineConst, ""))
                Try
                    For Each GlobalReservingJob As Settings.SpeedTestInfo In MyParams.SpeedTest
                        Writer.WriteRaw(SLC3.GetSpeedTestXMLstring(GlobalReservingJob) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 46 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </SpeedTest>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 47 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                ' SQL_STACK_Items uses the writer API, so any quotes, ampersands or angle brackets
                ' in the queued SQL text are escaped inside the Query attribute.
                Writer.WriteStartElement("SQL_STACK_Items")
                Try
                    For i = 0 To MyParams.SQL_Delayed_Requests0.Count - 1
                        ' Same shrinking-list guard as the MikroTik loop. Entries that are Nothing
                        ' are skipped rather than written.
                        If i < MyParams.SQL_Delayed_Requests0.Count Then
                            Dim SQLitem As Settings.SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests0(i)
                            If Not IsNothing(SQLitem) Then
                                Writer.WriteStartElement("SQL_STACK_Item")
                                Writer.WriteAttributeString("Query", SQLitem.SQLtext)
                                ' The InfinityStack flag is passed through VB's Int conversion, so
                                ' the attribute holds its numeric form rather than True or False.
                                Writer.WriteAttributeString("Infinite", Int(SQLitem.InfinityStack))
                                Writer.WriteEndElement()
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 48 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteEndElement()
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 49 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                ' The start tag comes from the writer API while the payment children are raw text.
                ' With no payments, WriteEndElement produces a self-closing element.
                Writer.WriteStartElement("UnprocessedPayments")
                Try
                    For i = 0 To MyParams.LostPayments.Count - 1
                        Dim paymentitem As Settings.PaymentInfo = MyParams.LostPayments(i)
                        If Not IsNothing(paymentitem) Then
                            Writer.WriteRaw(SLC3.GetPaymentXMLstring(paymentitem) & NewLineConst)
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 48 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteEndElement()
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 49 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw(NewLineConst & "  <SMS_STACK_Items>" & If(MyParams.SMS_Stack.Count > 0, NewLineConst, ""))
                Try
                    ' The SMS queue is written from its last entry to its first, so a stack of
                    ' three is saved in the order 2, 1, 0. The guard skips indexes removed during
                    ' the save.
                    For j = MyParams.SMS_Stack.Count - 1 To 0 Step -1
                        If j < MyParams.SMS_Stack.Count Then
                            Dim SMSitem As Settings.SMS_SEND_INFO = MyParams.SMS_Stack(j)
                            Writer.WriteRaw(SLC3.Get_SMS_STACK_XMLstring(SMSitem) & NewLineConst)
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 50 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </SMS_STACK_Items>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 51 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <CustomServices>" & If(MyParams.ClientServices.Count > 0, NewLineConst, ""))
                Try
                    For Each MyService As Settings.CustomServiceInfo In MyParams.ClientServices
                        Writer.WriteRaw(SLC3.GetServiceXMLstring(MyService) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 52 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </CustomServices>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 53 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <TIGroupsToSync>" & If(MyParams.TIConnectionInfo.GroupsToSync.Count > 0, NewLineConst, ""))
                Try
                    For Each TIG As String In MyParams.TIConnectionInfo.GroupsToSync
                        ' Empty group names are not written.
                        If TIG.Length > 0 Then Writer.WriteRaw(SLC3.GetTrafInspGroupXMLstring(TIG) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 54 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </TIGroupsToSync>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 55 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <GroupsItems>" & If(MyParams.Groups.Count > 0, NewLineConst, ""))
                Try
                    For Each GroupInfo As Settings.GroupInfo In MyParams.Groups
                        Writer.WriteRaw(SLC3.GetGroupXMLstring(GroupInfo) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 56 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </GroupsItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 57 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Try
                Writer.WriteRaw("  <Tarifs>" & If(MyParams.Tarifs.Count > 0, NewLineConst, ""))
                Try
                    For Each TarifInfo As Settings.TarifInfo In MyParams.Tarifs
                        If Not IsNothing(TarifInfo) Then
                            ' Tariffs with an empty name or marked Archive are left out of the
                            ' saved file. The Tarifs attribute on Config still counts all of them.
                            If TarifInfo.Name.Length > 0 And Not TarifInfo.Archive Then Writer.WriteRaw(SLC3.GetTarifXMLstring(TarifInfo) & NewLineConst)
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 58 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Tarifs>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 59 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                ' Statuses 0 to 5 are never written, and the line break depends on having more
                ' than six. For example, 8 statuses write only indexes 6 and 7.
                Writer.WriteRaw("  <Statuses>" & If(MyParams.UsersStatuses.Count > 6, NewLineConst, ""))
                Try
                    For i = 6 To MyParams.UsersStatuses.Count - 1
                        Writer.WriteRaw(SLC3.GetStatusXMLstring(MyParams.UsersStatuses(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 60 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Statuses>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 61 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <Shortcuts>" & If(MyParams.Shortcuts.Count > 0, NewLineConst, ""))
                Try
                    For i = 0 To MyParams.Shortcuts.Count - 1
                        Writer.WriteRaw(SLC3.GetShortcutXMLstring(MyParams.Shortcuts(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 62 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Shortcuts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 63 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                Writer.WriteRaw("  <Fields>" & If(MyParams.FieldsList.Count > 0, NewLineConst, ""))
                Try
                    For i = 0 To MyParams.FieldsList.Count - 1
                        Writer.WriteRaw(SLC3.GetFieldXMLstring(MyParams.FieldsList(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 72 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Writer.WriteRaw("  </Fields>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 73 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' Each flag says whether one backup kind is both due and enabled. They drive the users
            ' decision, the Backup folder copy and the actions handed to the backup thread.
            Dim DBbackUP As Boolean = False
            Dim OtherBackup As Boolean = False
            Dim EmailBackup As Boolean = False
            Dim OtherBackup2 As Boolean = False
            Dim OtherBackup0 As Boolean = False
            Dim AnyBackup As Boolean = False
            ' A backup is due when the stored day-of-month differs from today and the current time
            ' is past BackupTime. Both sides use hour*3600 + minute, so the comparison stays
            ' consistent. With BackupTime 02:30 the threshold is 7230: at 03:00 (10800) it is due,
            ' and at 02:15 (7215) it is not.
            If (Now.Day <> MyParams.LastEmailBackupTime3.Day And CInt(MyParams.BackupTime.Hour) * 3600 + CInt(MyParams.BackupTime.Minute) < (CInt(Now.Hour) * 3600 + CInt(Now.Minute))) Or ForceBackUP Then
                ' Being due is not enough on its own: OtherBackup takes the BackupToFolder
                ' setting, so a due but disabled backup stays False.
                OtherBackup = MyParams.BackupToFolder
            End If
            If (Now.Day <> MyParams.LastEmailBackupTime.Day And CInt(MyParams.BackupTime.Hour) * 3600 + CInt(MyParams.BackupTime.Minute) < (CInt(Now.Hour) * 3600 + CInt(Now.Minute))) Or ForceBackUP Then
                EmailBackup = MyParams.BackupToEmail
            End If
            If (Now.Day <> MyParams.LastEmailBackupTime2.Day And CInt(MyParams.BackupTime.Hour) * 3600 + CInt(MyParams.BackupTime.Minute) < (CInt(Now.Hour) * 3600 + CInt(Now.Minute))) Or ForceBackUP Then
                OtherBackup2 = MyParams.Backup_FTP
            End If
            ' The database backup check has no ForceBackUP override, so it follows only the daily
            ' schedule.
            If (Now.Day <> MyParams.LastEmailBackupTime0.Day And CInt(MyParams.BackupTime.Hour) * 3600 + CInt(MyParams.BackupTime.Minute) < (CInt(Now.Hour) * 3600 + CInt(Now.Minute))) Then
                OtherBackup0 = MyParams.UseDBBackup
            End If
            AnyBackup = OtherBackup Or EmailBackup Or OtherBackup2 Or OtherBackup0
            Dim WroteUsers As Boolean = False
            ' And and AndAlso bind tighter than Or and OrElse, so the test reads as: no XML_TO_DB,
            ' or ExtFile set, or any backup due, or forced backup, OrElse (more than 3 hours since
            ' the last users backup AndAlso no exit pending). For example, a last users backup 4
            ' hours ago with no exit writes users into the XML. An exit with nothing due goes to
            ' the database branch.
            If XML_TO_DB = False Or ExtFile.Length > 0 Or AnyBackup Or ForceBackUP OrElse (Now - MyParams.LastUsersBackup).TotalHours > 3 AndAlso Not ExitInitialized Then
' DoIt is also reached from the database branch by GoTo when the database is unreachable or a
' batch fails. This way users end up in the XML instead.
DoIt:
                ' Once this is set, later database failures no longer jump back here, which ends
                ' any loop between DoIt and SaveToDB.
                NowWriteDB = True
                Try
                    Writer.WriteRaw("  <RemovedUsers>" & If(RemovedUsers.Count > 0, NewLineConst, ""))
                    Try
                        For i = 0 To RemovedUsers.Count - 1
                            ' GetUSRString2 writes each removed user straight into the same
                            ' XmlTextWriter. The extra True argument distinguishes these calls
                            ' from the active-user calls below.
                            SLC.GetUSRString2(RemovedUsers(i), Writer, True)
                        Next
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 64 = True: " & GetStackTrace)
                        ErrorToLog(ex)
                    End Try
                    Writer.WriteRaw("  </RemovedUsers>" & NewLineConst)
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 65 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                Try
                    WroteUsers = True
                    Writer.WriteRaw("  <Users>" & If(UsersArray.Count > 0, NewLineConst, ""))
                    Try
                        For i = 0 To UsersArray.Count - 1
                            Dim user As User = UsersArray(i)
                            SLC.GetUSRString2(user, Writer)
                            ' Aborts partway through the user list when memory has run out. The
                            ' document is never closed or saved in that case.
                            If OUT_OF_MEMORY_ERROR Then Return
                        Next
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 66 = True: " & GetStackTrace)
                        ErrorToLog(ex)
                    End Try
                    Writer.WriteRaw("  </Users>" & NewLineConst)
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 67 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
                ' Flushes the writer so everything buffered reaches the MemoryStream before the
                ' possible jump to the database branch.
                Writer.Flush()
                ' Sends users to the database as well, even though they are already in the XML.
                ' This path then finishes the file in the database branch's block.
                If FORCED_SAVE_TO_DB_USERS Then GoTo SaveToDB
            Else
' SaveToDB runs instead of writing users into the XML, or after it when FORCED_SAVE_TO_DB_USERS is
' set. It also closes and stores the document itself.
SaveToDB:
                Dim SQLB As New SQL("", False, False, False, True, False, False, False, True)
                If Not IsNothing(SQLB) Then
                    ' With no connection and users not yet in the XML, control returns to DoIt so
                    ' the client data is still saved to the file.
                    If Not SQLB.isConnected Then
                        WriteToLog("Can`t save data, no conection to DB!")
                        If Not NowWriteDB Then GoTo DoIt
                    End If
                End If
                Dim sb As New Text.StringBuilder
                Dim NewValues As String
                Dim result_ As Integer = 0
                ' Batches are sent when the accumulated text exceeds MAX_QUERY_LEN or the query
                ' count passes maxrec. So with short queries a batch holds 31 statements: ub
                ' reaches 31, and 31 > 30 triggers the send.
                Dim maxrec As Integer = 30
                Dim ub As Integer = 0
                Try
                    ' On an exit where OnThisRunFullWriteToDB is set, every user is written in
                    ' full. The flag is reset after the database block.
                    If (ExitInitialized Or ExitAfterSave) And OnThisRunFullWriteToDB Then FullWriteDBusers = True
                    For i As Integer = RemovedUsers.Count - 1 To 0 Step -1
                        Try
                            Dim RemovedUser As User = RemovedUsers(i)
                            ' A user whose ShortGUID is zero gets a new value from GetRandomString
                            ' with length 15 and the digit array before its query is built.
                            If RemovedUser.Autorize.ShortGUID = 0 Then RemovedUser.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                            Dim QryInserted As String = ""
                            ' UpdateUserInDB returns its SQL through the ByRef QryInserted
                            ' argument. An empty string means this user has nothing to send.
                            UpdateUserInDB(RemovedUser, FullWriteDBusers, QryInserted, ExitAfterSave Or ExitInitialized, False)
                            If QryInserted.Length > 0 Then
                                sb.Append(QryInserted)
                                ub += 1
                                If sb.Length > MyParams.MAX_QUERY_LEN Or ub > maxrec Then
                                    SQLB.ExecuteSQL(sb.ToString)
                                    ' A status text longer than five characters is treated as an
                                    ' execution failure. It flags the error and, if users are not
                                    ' yet in the XML, falls back to DoIt.
                                    If SQLB.SQL_Status.Length > 5 Then
                                        SaveCFG_Error = True
                                        WriteToLog("[dbg]  SaveCFG_Error 72 = True: " & GetStackTrace)
                                        If Not NowWriteDB Then GoTo DoIt
                                    End If
                                    ' Empties the batch buffer and counter after each send so the
                                    ' next batch starts fresh.
                                    sb.Length = 0
                                    ub = 0
                                End If
                            Else
                                NewValues = ""
                            End If
                        Catch ex As Exception
                            SaveCFG_Error = True
                            WriteToLog("[dbg]  SaveCFG_Error 68 = True: " & GetStackTrace)
                            ErrorToLog(ex)
                        End Try
                    Next
                    ' Active users are processed from the last index to the first, after all
                    ' removed users, using the same batching rules.
                    For i As Integer = UsersArray.Count - 1 To 0 Step -1
                        Try
                            Dim CurrentUser As User = UsersArray(i)
                            If CurrentUser.Autorize.ShortGUID = 0 Then CurrentUser.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                            Dim QryInserted As String = ""
                            UpdateUserInDB(CurrentUser, FullWriteDBusers, QryInserted, ExitAfterSave Or ExitInitialized, False)
                            If QryInserted.Length > 0 Then
                                sb.Append(QryInserted)
                                ub += 1
                                If sb.Length > MyParams.MAX_QUERY_LEN Or ub > maxrec Then
                                    ' Stops before sending a batch once memory has run out,
                                    ' leaving NowSaving and the document as they are.
                                    If OUT_OF_MEMORY_ERROR Then Return
                                    SQLB.ExecuteSQL(sb.ToString)
                                    sb.Clear()
                                    If SQLB.SQL_Status.Length > 5 Then
                                        SaveCFG_Error = True
                                        WriteToLog("[dbg]  SaveCFG_Error 72 = True: " & GetStackTrace)
                                        If Not NowWriteDB Then GoTo DoIt
                                    End If
                                    ub = 0
                                End If
                            Else
                                Dim oko2 As String = ""
                            End If
                        Catch ex As Exception
                            SaveCFG_Error = True
                            WriteToLog("[dbg]  SaveCFG_Error 69 = True: " & GetStackTrace)
                            ErrorToLog(ex)
                        End Try
                    Next
                    ' Sends the leftover partial batch. For example, 45 short queries are sent as
                    ' 31 inside the loop and the remaining 14 here.
                    If sb.Length > 0 Then
                        SQLB.ExecuteSQL(sb.ToString)
                        If SQLB.SQL_Status.Length > 5 Then
                            If Not NowWriteDB Then GoTo DoIt
                        End If
                    End If
                Catch ex As Exception
                    ' Failures at this level are only logged. They do not set SaveCFG_Error and do
                    ' not fall back to DoIt.
                    ErrorToLog(ex)
                End Try

                Try
                    ' Closes the root element and ends the document.
                    Writer.WriteEndElement()
                    Writer.WriteEndDocument()
                    Writer.Flush()
                    ' ErrSaveXML marks the document as finalized here, so the second finishing
                    ' block below is skipped. Only that second block can set RenamingSuccessed, so
                    ' this path never triggers the Backup folder copy or backup actions.
                    ErrSaveXML = True

                    Try
                        ' The full document text is compared with the previous save's text. If it
                        ' is identical, the disk write is skipped by jumping to AfterCloseSvc2.
                        If XML_TO_DB Then
                            Dim str1 = enc.GetString(stream.GetBuffer())
                            If Not IsNothing(str1) Then
                                If str1 <> MyParams.PrevXMLtext Then
                                    MyParams.PrevXMLtext = str1
                                Else
                                    GoTo AfterCloseSvc2
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 70 = True: " & GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    ' The MemoryStream is rewound and copied whole into "_tmp" before the existing
                    ' file is touched, so a failed write leaves the current configuration intact.
                    stream.Flush()
                    stream.Position = 0
                    Using fstr As FileStream = New FileStream(FileNameToSave & "_tmp", System.IO.FileMode.Create)
                        stream.WriteTo(fstr)
                        fstr.Flush()
                        fstr.Close()
                    End Using
                    Try
                        ' Rotation order: delete any old "_old", move the current file to "_old",
                        ' then move "_tmp" into place. For a target cfg.xml this leaves cfg.xml
                        ' and cfg.xml_old. If the last move fails, the previous content survives
                        ' as "_old".
                        If File.Exists(FileNameToSave) Then
                            If File.Exists(FileNameToSave & "_old") Then File.Delete(FileNameToSave & "_old")
                            File.Move(FileNameToSave, FileNameToSave & "_old")
                        End If
                        File.Move(FileNameToSave & "_tmp", FileNameToSave)
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 71 = True: " & GetStackTrace)
                        ErrorToLog(ex)
                    End Try
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' Full database writes last for one save only.
                FullWriteDBusers = False
            End If
            ' True only after the XML-branch finishing block has moved "_tmp" into place. Together
            ' with WroteUsers, it gates every backup step below.
            Dim RenamingSuccessed As Boolean = False
            ' Reached when users went into the XML and the database branch did not finalize the
            ' document. The steps mirror the database branch's finishing block.
            If Not ErrSaveXML Then
                Try
                    Writer.WriteEndElement()
                    Writer.WriteEndDocument()
                    Writer.Flush()


                    Try
                        If XML_TO_DB Then
                            ' Same unchanged-text check as in the database branch. A match skips
                            ' the write and leaves RenamingSuccessed False, so no backup runs for
                            ' this save.
                            Dim str1 = enc.GetString(stream.GetBuffer())
                            If Not IsNothing(str1) Then
                                If str1 <> MyParams.PrevXMLtext Then
                                    MyParams.PrevXMLtext = str1
                                Else
                                    GoTo AfterCloseSvc2
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 73 = True: " & GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    stream.Flush()
                    stream.Position = 0
                    ' This FileStream is not in a Using block, so the explicit Close is what
                    ' releases the file before the rename.
                    Dim fstr As FileStream = New FileStream(FileNameToSave & "_tmp", System.IO.FileMode.Create)
                    stream.WriteTo(fstr)
                    fstr.Flush()
                    fstr.Close()
                    Try
                        If File.Exists(FileNameToSave) Then
                            If File.Exists(FileNameToSave & "_old") Then File.Delete(FileNameToSave & "_old")
                            File.Move(FileNameToSave, FileNameToSave & "_old")
                        End If
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 74 = True: " & GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    Try
                        ' The overwrite argument replaces a target that is still present, for
                        ' example when moving it to "_old" failed above. Only a successful move
                        ' sets RenamingSuccessed.
                        File.Move(FileNameToSave & "_tmp", FileNameToSave, True)
                        RenamingSuccessed = True
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 80 = True: " & GetStackTrace)
                    ErrorToLog(ex)
                End Try
            End If

' Reached after normal finishing or directly when the document text was unchanged. Errors while
' closing are ignored because the data is already stored or deliberately skipped.
AfterCloseSvc2:
            Try
                stream.Close()
                Writer.Close()
            Catch ex As Exception
            End Try
            Dim newCopy As String = ""
            Try
                ' And binds tighter than OrElse, so this reads as: ((no XML_TO_DB or DBbackUP) and
                ' no ExtFile) OrElse forced OrElse any backup due OrElse more than 3 hours since
                ' the last users backup.
                If ((Not XML_TO_DB Or (XML_TO_DB And DBbackUP)) And String.IsNullOrEmpty(ExtFile) OrElse ForceBackUP OrElse AnyBackup OrElse (Now - MyParams.LastUsersBackup).TotalHours > 3) Then
                    ' Backups are made only from a file that contains users and was actually
                    ' replaced during this save.
                    If WroteUsers AndAlso RenamingSuccessed Then
                        ' This is the only place LastUsersBackup advances. It feeds the 3-hour
                        ' rule that decides whether users are written into the XML.
                        MyParams.LastUsersBackup = Now
                        If Directory.Exists(PreparePath(ConfPath & "\Backup")) = False Then
                            MkDir(PreparePath(ConfPath & "\Backup"))
                        End If

                        ActualConfigPath = FileNameToSave
                        LastSaveConfig = Now
                        ' Prunes the Backup folder, where only names containing "_Time_" are
                        ' considered. Each name is split on "_", and its first part has the folder
                        ' prefix removed with Mid, whose start index is 1-based, hence the +1.
                        ' Files whose date is more than 1.5 days old are deleted.
                        Dim filnames() As String = Directory.GetFiles(PreparePath(ConfPath & "\Backup\"), "*_Time_*")
                        Dim shDel As Integer = PreparePath(ConfPath & "\Backup\").Length + 1

                        For Each filename In filnames
                            Dim filecmp() = filename.Split("_")
                            filecmp(0) = Mid(filecmp(0), shDel)
                            If IsDate(filecmp(0)) Then
                                If (Now - CDate(filecmp(0))).TotalDays > 1.5 Then
                                    File.Delete(filename)
                                End If
                            End If
                        Next

                        ' The current time is shifted forward 1.5 hours and then rounded down to a
                        ' three-hour slot. At 10:00 this gives 11:30, then 11\3 = 3, so the slot
                        ' is "_Time_9Hr". At 22:40 it gives 00:10 the next day, so the slot is
                        ' "_Time_0Hr" on the next day's date.
                        Dim ehh = Now.AddHours(1.5)
                        Dim chours As Integer = ehh.Hour \ 3
                        Dim LogFile As String = ehh.Day
                        ' Day and month are zero-padded to two digits, so day 5 becomes "05" and
                        ' the name keeps the DD.MM.YYYY form the pruning loop can parse.
                        If LogFile.Length = 1 Then LogFile = "0" & LogFile
                        Dim month As String = ehh.Month
                        If month.Length = 1 Then month = "0" & month
                        Dim newB = PreparePath(ConfPath & "\Backup\" & LogFile & "." & month & "." & ehh.Year & "_Time_" & chours * 3 & "Hr.xml")
                        ' The overwrite flag means repeated saves within the same slot replace
                        ' that slot's copy, giving at most one copy per three-hour slot.
                        File.Copy(FileNameToSave, newB, True)
                        ' Makes a one-time "_before_update" copy. Setting LastEmailBackupTime to
                        ' yesterday makes the email backup count as due on the next save once
                        ' BackupTime has passed.
                        If MakeBackUpBeforeUpdate Then
                            MakeBackUpBeforeUpdate = False
                            MyParams.LastEmailBackupTime = Today.AddDays(-1)
                            File.Copy(FileNameToSave, PreparePath(ConfPath & "\Backup\" & LogFile & "." & month & "." & Today.Year & "_before_update.xml"), True)
                        End If

                        Dim ffinfo As New IO.FileInfo(FileNameToSave)
                        If Not IsNothing(ffinfo) Then
                            ' An empty saved file stops the backup steps. Because the Return here
                            ' bypasses the cleanup at the end of the method, NowSaving and the
                            ' marker file are cleared on this path explicitly.
                            If ffinfo.Length > 0 Then
                                If String.IsNullOrEmpty(ConfName) Then
                                    ' Without ConfName, the last four characters of the file name
                                    ' are replaced with ".xml" and a copy is made, so "data.cfg"
                                    ' also yields "data.xml". A name already ending in ".xml" maps
                                    ' to itself and is not copied.
                                    newCopy = Mid(FileNameToSave, 1, FileNameToSave.Length - 4) & ".xml"
                                    If newCopy <> FileNameToSave Then
                                        WaitALittle(1)
                                        File.Copy(FileNameToSave, newCopy, True)
                                        WaitALittle(1)
                                    End If
                                Else
                                    newCopy = FileNameToSave
                                End If
                            Else
                                NowSaving = False
                                Try
                                    If File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                                        File.Delete(PreparePath(ConfPath & "\save.mb"))
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                If ExitInitialized Then
                                    NO_SAVE_ON_THIS_EXIT = True
                                    StopMikroBILL()
                                End If
                                Return
                            End If
                        Else
                            ' Same early-exit cleanup as for an empty file, since the Return skips
                            ' the method's final block.
                            NowSaving = False
                            Try
                                If File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                                    File.Delete(PreparePath(ConfPath & "\save.mb"))
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                            If ExitInitialized Then
                                NO_SAVE_ON_THIS_EXIT = True
                                StopMikroBILL()
                            End If
                            Return
                        End If

                        ' A backup time lying in the future, for example after the clock moved
                        ' back, is reset to yesterday. Otherwise the daily checks would keep
                        ' comparing against that future day.
                        If (MyParams.LastEmailBackupTime - Now).TotalSeconds > 0 Then MyParams.LastEmailBackupTime = Today.AddDays(-1)
                        If (MyParams.LastEmailBackupTimeGeneral - Now).TotalSeconds > 0 Then MyParams.LastEmailBackupTimeGeneral = Today.AddDays(-1)

                        If NoDBbackup = False Then

                            Dim ActionsArr As New List(Of Byte)
                            ' Each due backup records its own timestamp, which restarts its daily
                            ' check, and adds its action code. The order of additions is folder,
                            ' FTP, database, then email.
                            If OtherBackup Then
                                MyParams.LastEmailBackupTime3 = Now
                                ActionsArr.Add(CByte(2))
                            End If
                            If OtherBackup2 Then
                                MyParams.LastEmailBackupTime2 = Now
                                MyParams.LastSendBackupError2 = False
                                If MyParams.LastSendBackupError2 And ExitInitialized Then GoTo AfterCloseSvc3
                                ActionsArr.Add(CByte(1))
                            End If
                            If (OtherBackup0) Then
                                MyParams.LastEmailBackupTime0 = Now
                                ActionsArr.Add(CByte(99))
                            End If
                            If EmailBackup Then
                                MyParams.LastEmailBackupTime = Now
                                MyParams.LastSendBackupError = False
                                If MyParams.LastSendBackupError And ExitInitialized Then GoTo AfterCloseSvc3
                                ActionsArr.Add(CByte(0))
                            End If
                            ' The backup thread also starts when no specific action is due but at
                            ' least 0.985 days, about 23.6 hours, have passed since the last
                            ' general run. It never starts when the program exits after this save.
                            If (ActionsArr.Count > 0 Or (Now - MyParams.LastEmailBackupTimeGeneral).TotalDays >= 0.985) And ExitAfterSave = False Then
                                Dim ConfigString As String = ""
                                MyParams.LastEmailBackupTimeGeneral = Now
                                Dim MyEmail As New BackupsMailing(newCopy)
                                MyEmail.ForceBackUPName = ForceBackUPName
                                MyEmail.ActionType.AddRange(ActionsArr)
                                ' The backup runs on a separate lowest-priority thread that is not
                                ' awaited, so SaveMe returns while it is still working from
                                ' newCopy.
                                Dim EmailThead As New Thread(AddressOf MyEmail.Go)
                                EmailThead.Priority = ThreadPriority.Lowest
                                EmailThead.Start()
                            End If
                        End If
' AfterCloseSvc3 is jumped to from the error checks above. NoDBbackup is reset here either way.
AfterCloseSvc3:
                        NoDBbackup = False
                    End If
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 75 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' Clearing NowSaving here releases any caller waiting in the loop at the start of
            ' SaveMe.
            OneNoSendToFTP = False
            NowSaving = False
            Try
                ' On exit the marker is removed and NO_SAVE_ON_THIS_EXIT is set before stopping.
                If ExitInitialized Or GLOBAL_EXIT_INITIALIZED Then
                    Try
                        If File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                            File.Delete(PreparePath(ConfPath & "\save.mb"))
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    NO_SAVE_ON_THIS_EXIT = True
                    StopMikroBILL()
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 76 = True: " & GetStackTrace)
                ErrorToLog(ex)
            End Try
            Writer = Nothing
            stream = Nothing
            ' Reset on normal completion, so section-level failures are logged but do not survive
            ' to the activation check below. The flag stays True there only when an exception
            ' reaches the outer Catch.
            SaveCFG_Error = False
        Catch ex As Exception
            SaveCFG_Error = True
            WriteToLog("[dbg]  SaveCFG_Error 77 = True: " & GetStackTrace)
            ErrorToLog(ex)
        End Try
        Try
            If SaveCFG_Error Then
                ' A save that failed at the top level sets NeedToResend_Activation, but only when
                ' SVCc exists.
                If Not IsNothing(SVCc) Then NeedToResend_Activation = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' This cleanup also runs after an exception caught by the outer Catch. It releases
        ' NowSaving, restarts GO2's interval from now, and removes the marker file. Early Return
        ' statements inside the Try skip it.
        NowSaving = False
        SLC.LastSaveCFGTime = Now
        Try
            If File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                File.Delete(PreparePath(ConfPath & "\save.mb"))
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' ExitAfterSave is honoured only here, so the program stops after the save whether the
        ' save succeeded or failed.
        If ExitAfterSave Or GLOBAL_EXIT_INITIALIZED Then
            NO_SAVE_ON_THIS_EXIT = True
            StopMikroBILL()
        End If
        ' Cleared after every save that reaches the end of the method.
        ThisIsFirstStart = False
    End Sub

End Class

End Namespace
