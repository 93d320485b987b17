' Builds the program's whole configuration as an XML document in memory and writes it over the
' configuration file by way of a "_tmp" file and an "_old" copy. The client records go either into
' that document or into the database, depending on timers and flags. GO runs one save. GO2 is a
' polling loop that saves when SaveNow is set, or when an interval that grows with the client
' count has passed. After writing, SaveMe copies the file into three-hour backup slots, deletes
' old slots, and starts BackupsMailing on a low-priority thread for whichever backup flags are
' due. Shared state lives in module-level flags such as NowSaving, SaveCFG_Error, ExitInitialized
' and ExitAfterSave, plus the save.mb marker file; the exit paths end the process with code 9.
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization
Imports Renci.SshNet
Imports System.IO

Namespace ZentaLia
Class SaveCFG_BG
    ''' <summary>
    ''' When non-empty, the save goes to this path instead of the configuration file. It also jumps
    ''' past the no-save and remote-config checks, the thread priority boost and the setting of
    ''' NowSaving. The users are always written into the XML, and the three-hour full backup block
    ''' is not entered.
    ''' </summary>
    Friend ExtFile As String = ""
    ''' <summary>
    ''' Callers set this to ask GO2 for an immediate save on its next pass; GO2 clears it after
    ''' SaveMe returns.
    ''' </summary>
    Friend SaveNow As Boolean = False
    ''' <summary>
    ''' When True, the slot copy is still made, but no backup channel is stamped or started. It is
    ''' reset to False once the backup block has run, so it affects a single save.
    ''' </summary>
    Friend NoDBbackup As Boolean = False
    ''' <summary>
    ''' Makes the folder, e-mail and FTP conditions true whenever their channel is enabled, and
    ''' forces the backup block. While it is set, the three-hour full-backup timer block is not run.
    ''' </summary>
    Friend Property ForceBackUP As Boolean = False
    ''' <summary>
    ''' Passed unchanged to BackupsMailing when a backup is started.
    ''' </summary>
    Friend ForceBackUPName As String = ""

    ''' <summary>
    ''' Runs one save on the calling thread, with none of GO2's interval, NowSaving or Initialized
    ''' checks.
    ''' </summary>
    Sub GO()
        SaveMe()
    End Sub

    ''' <summary>
    ''' Meant to run forever on its own thread. Each pass either serves a pending SaveNow request or
    ''' checks whether the periodic save is due, and any exception is logged so that the loop keeps
    ''' going.
    ''' </summary>
    Sub GO2()
        Do
            Try
                If SaveNow Then
                    ' The time is stamped before and after the save. Readers during a long save
                    ' therefore see its start, and the next periodic save is counted from when
                    ' this one ended.
                    SLC.LastSaveCFGTime = Now
                    SaveMe()
                    SLC.LastSaveCFGTime = Now
                    SaveNow = False
                Else
                    ' Minutes between periodic saves, by client count: up to 30000 clients gives
                    ' 10, 30001 to 60000 gives 12, and above 60000 gives 15. For example, 45000
                    ' users gives 12 minutes.
                    Dim MuNga As Integer = 10

                    If UsersArray.Count > 30000 And Not UsersArray.Count > 60000 Then
                        MuNga = 12
                    ElseIf UsersArray.Count > 60000 Then
                        MuNga = 15
                    End If

                    ' Math.Abs also fires a save when the clock has moved back. If LastSaveCFGTime
                    ' lies 20 minutes in the future, the difference is -20 and the absolute value
                    ' of 20 exceeds 10. No save starts while another is running or before the
                    ' parameters are initialized.
                    If Math.Abs((Now - SLC.LastSaveCFGTime).TotalMinutes) > MuNga And Not NowSaving And MyParams.Initialized Then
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

            ' A 1 ms pause keeps the loop from spinning a core at full speed between checks.
            Threading.Thread.Sleep(1)
        Loop
    End Sub

    'Добавляет тег Update в конфиг программы в котором указывает на заупущенный процесс обновления MySQL и Apache
    Friend Sub AppendToConfig(MySQL As String, Apache As String)
        Try
            ' Only an existing configuration file is edited; if there is no file, nothing is
            ' written.
            Dim f3 = GetConfigName()

            If IO.File.Exists(f3) Then
                Dim MyCont = IO.File.ReadAllText(f3, New UTF8Encoding)
                ' Only the first call adds the block. Once the file contains it, later calls leave
                ' the file unchanged, even when they pass different values.
                If MyCont.Contains("<UpdateConfig>") = False Then
                    ' The block is placed just before the closing root tag, with its lines joined
                    ' by NewLineConst. If that closing tag is absent, Replace changes nothing and
                    ' the same text is written back.
                    MyCont = MyCont.Replace("</MikroBill_config>", Join({"", "<UpdateConfig>", "  <UpdateItem MySQL=""" & MySQL & """ Apache=""" & Apache & """/>", "</UpdateConfig>", "</MikroBill_config>"}, NewLineConst))
                    IO.File.WriteAllText(f3, MyCont, New UTF8Encoding)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does one complete save: header and settings sections, users to XML or to the database, file
    ''' replacement, backup slots and mailing, then the exit handling. Exceptions are logged section
    ''' by section, so a failing section leaves the rest of the document intact.
    ''' </summary>
    Private Sub SaveMe()
        ' Set at entry. Within a save this turns on the database mirror of the users, the
        ' unchanged-document check and the full backup block below.
        XML_TO_DB = True

        Try
            Dim AllowSaveManual As Boolean = False
            ' Cleared at the start and set by any section that fails. It is cleared again once the
            ' main block reaches its end.
            SaveCFG_Error = False
            ' Becomes True once the users have been written into the XML. It keeps the jumps back
            ' to write_users_to_xml from writing them a second time.
            Dim CFG_is_BUSY As Boolean = False

            Try
                If ExtFile.Length = 0 Then
                    ' If saving is disabled or the parameters are not ready, the method returns at
                    ' once. If the program is shutting down, it ends the process instead.
                    If NoSave Or Not MyParams.Initialized Or GLOBAL_NO_SAVE Then
                        If ExitInitialized Then
                            Environment.Exit(9)
                        End If

                        Exit Sub
                    ElseIf MyParams.UseFTPconfig = True Then
                        If ExitInitialized Then
                        Else
                            Exit Sub
                        End If
                    End If
                Else
                    ' A save to an external file skips the priority boost and does not set
                    ' NowSaving.
                    GoTo ext_file_save
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 1 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                If ExitInitialized Then
                    ' During shutdown the save runs at a higher priority so that it completes
                    ' before the exit.
                    Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.AboveNormal
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' GO2 will not start a periodic save while this is True. Every path that returns or
            ' exits below clears it first.
            NowSaving = True

ext_file_save:
            Try
                ' save.mb is created before writing and deleted when the save ends, so its
                ' presence on disk marks a save that has not completed.
                If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) = False Then
                    IO.File.WriteAllText(PreparePath(ConfPath & "\save.mb"), "")
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Dim ThisNow As Date = Now
            Dim Crypt As New Crypto
            ' The configuration name is refreshed on every save. fName may then be replaced by
            ' ExtFile.
            MyParams.ConfFile = GetConfigName()
            Dim fName As String = MyParams.ConfFile

            Try
                If ExtFile.Length > 0 Then
                    fName = ExtFile
                End If

                If Not IO.Directory.Exists(PreparePath(ConfPath & "\")) Then
                    MkDir(PreparePath(ConfPath & "\"))
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 2 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' The language attribute is never written empty; it falls back to RUS.
            If String.IsNullOrEmpty(MyParams.Language) Then
                MyParams.Language = "RUS"
            End If

            Dim ms = New IO.MemoryStream

            ' UTF-8 without a byte-order mark. The document is built in memory, so the file on
            ' disk is touched only once the whole text exists.
            Dim enc As Encoding = New UTF8Encoding(False)
            Dim xml = New XmlTextWriter(ms, enc)
            xml.WriteStartDocument()
            ' Indentation applies only to elements produced by the writer. Sections written with
            ' WriteRaw carry their own spaces and NewLineConst.
            xml.Formatting = Formatting.Indented
            xml.Indentation = 2

            Try
                ' The root element stays open until the document is ended after the users. The
                ' Config element holds only the attributes below.
                xml.WriteStartElement("MikroBill_config")
                xml.WriteStartElement("Config")
                'Версия конфига
                xml.WriteAttributeString("CFGVersion", 300)
                xml.WriteAttributeString("CFGVersion2", 98)
                xml.WriteAttributeString("LocalDate", Now.ToString)
                xml.WriteAttributeString("License", MyParams.Activation.ETALON_USR_LIM)

                Try
                    ' Device attributes are written only when DevEngine exists. A failure here is
                    ' logged without setting SaveCFG_Error.
                    If Not IsNothing(DevEngine) Then
                        xml.WriteAttributeString("DeviceID", DevEngine.AutorizedID)
                        xml.WriteAttributeString("DeviceName", DevEngine.AutorizedDeviceName)
                        xml.WriteAttributeString("Updates", DaysFromUNIXtime(GLOBAL_M))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' Clients is the current number of entries in UsersArray.
                xml.WriteAttributeString("Clients", UsersArray.Count)
                Dim fI3 As New IO.FileInfo(ExecutableFile)
                xml.WriteAttributeString("FileVersion", Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString & "  " & fI3.LastWriteTime.ToString("dd.MM.yyyy HH:mm"))
                xml.WriteAttributeString("Copyright", "Петров Иван Сергеевич")
                xml.WriteAttributeString("e-mail", "author@mailhost.example")
                ' This closes Config. The later end-element calls close the root.
                xml.WriteEndElement()
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 4 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                ' The parameter string is trimmed at its start so that exactly one space separates
                ' the tag name from the first attribute.
                xml.WriteRaw(NewLineConst & "  <Program " & SLC3.GetParamXMLstring(False).TrimStart & ">  </Program>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 5 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                ' Every raw section follows one pattern. The opening tag gets a newline only when
                ' items follow, so an empty section stays on one line. The inner Try logs a
                ' failing item but still writes the closing tag, which keeps the document well
                ' formed. The outer Try covers the tags themselves.
                xml.WriteRaw("  <MikroTiks>" & If(MyParams.ConnectParams.Count > 0, NewLineConst, ""))

                Try
                    For I = 0 To MyParams.MTikObjects.Count - 1
                        ' For evaluates its upper bound once. If the list shrinks during the loop,
                        ' this check skips indexes that no longer exist.
                        If I <= MyParams.MTikObjects.Count - 1 Then
                            Dim M = MyParams.MTikObjects(I)

                            If Not IsNothing(M) Then
                                If Not IsNothing(M.MyConnection) Then
                                    ' An entry is written only when both the object and its
                                    ' connection exist.
                                    xml.WriteRaw(SLC3.GetMikrotikXMLstring(M) & NewLineConst)
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 6 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </MikroTiks>" & NewLineConst)    '</MikroTiks>
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 7 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            Try
                xml.WriteRaw("  <Cashiers>" & If(MyParams.CashiersList.Count > 0, NewLineConst, ""))

                Try
                    For i = 0 To MyParams.CashiersList.Count - 1
                        ' Same shrink guard as in the loop above.
                        If i < MyParams.CashiersList.Count Then
                            Dim c = MyParams.CashiersList(i)

                            If Not IsNothing(c) Then
                                xml.WriteRaw(SLC3.GetCashierXMLstring(c) & NewLineConst)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 8 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Cashiers>" & NewLineConst)
                ' The cashier groups (EDIT_CASHIER_GROUP) follow the cashiers.
                SyncLock MyParams.CashierGroups
                    xml.WriteRaw("  <CashierGroups>" & If(MyParams.CashierGroups.Count > 0, NewLineConst, ""))
                    For Each G In MyParams.CashierGroups
                        xml.WriteRaw(SLC3.GetCashierGroupXMLstring(G) & NewLineConst)
                    Next
                End SyncLock
                xml.WriteRaw("  </CashierGroups>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 9 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '----scripts
            Try
                xml.WriteRaw("  <Scripts>" & If(MyParams.ScriptsList.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.ScriptsList
                        xml.WriteRaw(SLC3.GetScriptXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 10 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Scripts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 11 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'LineBilling
            Try
                xml.WriteStartElement("LineBilling")

                Try
                    ' Each list becomes one attribute with items separated by "||". An empty list
                    ' gives an empty attribute.
                    xml.WriteAttributeString("MoneyGUIDs", Join(MyParams.MoneyGUIDs.ToArray, "||"))
                    xml.WriteAttributeString("ActionsGUIDs", Join(MyParams.ActionsGUIDs.ToArray, "||"))
                    xml.WriteAttributeString("MailMoneysGUIDs", Join(MyParams.LastPaymentMailHashs.ToArray, "||"))
                    xml.WriteAttributeString("SmsMoneysGUIDs", Join(MyParams.LastPaymentSmsHashs.ToArray, "||"))
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 12 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteEndElement() '/LineBilling
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 13 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'lans
            Try
                ' The leading newline starts the raw tag on its own line, after the LineBilling
                ' element that the writer closed.
                xml.WriteRaw(NewLineConst & "  <Lans>" & If(MyParams.LansList.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.LansList
                        xml.WriteRaw(SLC3.GetLanListXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 14 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Lans>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 15 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'dhcp pools
            Try
                xml.WriteRaw("  <DHCPpools>" & If(MyParams.DHCPPools.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.DHCPPools
                        xml.WriteRaw(SLC3.GetDHCPpoolXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 16 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </DHCPpools>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 17 = True: " + GetStackTrace)
                ErrorToLog(ex, "", True)
            End Try

            'ticket masters
            Try
                xml.WriteRaw("  <TicketMasters>" & If(MyParams.TicketsMasters.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.TicketsMasters
                        xml.WriteRaw(SLC3.GetTicketMasterXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 18 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </TicketMasters>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 19 = True: " + GetStackTrace)
                ErrorToLog(ex, "", True)
            End Try

            'net activity masters
            Try
                xml.WriteRaw("  <NetActivityMasters>" & If(MyParams.NetActivityMasters.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.NetActivityMasters
                        xml.WriteRaw(SLC3.GetNetActivityMasterXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 20 = True: " + GetStackTrace)
                    ErrorToLog(ex, "", True)
                End Try

                xml.WriteRaw("  </NetActivityMasters>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 21 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'TelnetConnections
            Try
                xml.WriteRaw("  <TelnetConnections>" & If(MyParams.MyTelnetConnections.Count > 0, NewLineConst, ""))

                Try
                    For i = 0 To MyParams.MyTelnetConnections.Count - 1
                        xml.WriteRaw(SLC3.GetTelnetConnectionXMLstring(MyParams.MyTelnetConnections(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 22 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </TelnetConnections>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 23 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'Discounts
            Try
                xml.WriteRaw("  <PayDiscounts>" & If(MyParams.TimelyPaymentDiscounts.Count > 0, NewLineConst, ""))

                Try
                    For i = 0 To MyParams.TimelyPaymentDiscounts.Count - 1
                        xml.WriteRaw(SLC3.GetDiscountXMLstring(MyParams.TimelyPaymentDiscounts(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 24 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </PayDiscounts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 25 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'PayBonuses
            Try
                xml.WriteRaw("  <PayBonuses>" & If(MyParams.PayBonuses.Count > 0, NewLineConst, ""))

                Try
                    For i = 0 To MyParams.PayBonuses.Count - 1
                        xml.WriteRaw(SLC3.GetPayBonusXMLstring(MyParams.PayBonuses(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 26 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </PayBonuses>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 27 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'MoneyAccounts
            Try
                xml.WriteRaw("  <MoneyAccounts>" & If(MyParams.MoneyAccounts.Count > 0, NewLineConst, ""))

                Try
                    For i = 0 To MyParams.MoneyAccounts.Count - 1
                        xml.WriteRaw(SLC3.GetMoneyAccountXMLstring(MyParams.MoneyAccounts(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 28 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </MoneyAccounts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 29 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--DenyList
            Try
                xml.WriteRaw("  <LansDeny>" & If(MyParams.DenyList.Count > 0, NewLineConst, ""))

                Try
                    ' Skips the items when the list is Nothing. The closing tag is still written.
                    If Not IsNothing(MyParams.DenyList) Then
                        For Each c In MyParams.DenyList
                            xml.WriteRaw(SLC3.GetDenyXMLstring(c) & NewLineConst)
                        Next
                    End If
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 30 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </LansDeny>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 31 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' --SMSCards
            Try
                xml.WriteRaw("  <SMSCards>" & If(MyParams.SMSCards.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.SMSCards
                        xml.WriteRaw(SLC3.GetSMScardXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 32 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </SMSCards>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 33 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--SellingPoints
            Try
                xml.WriteRaw("  <SellingPoints>" & If(MyParams.SellingPoints.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.SellingPoints
                        xml.WriteRaw(SLC3.GetSellingPointXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 34 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </SellingPoints>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 35 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--Triggers
            Try
                xml.WriteRaw("  <TriggersItems>" & If(MyParams.Triggers.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.Triggers
                        xml.WriteRaw(SLC3.GetTriggerXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 36 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </TriggersItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 37 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--Turbos
            Try
                xml.WriteRaw("  <TurbosItems>" & If(MyParams.Turbos.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.Turbos
                        xml.WriteRaw(SLC3.GetTurboXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 38 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </TurbosItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 39 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--DelayedPays
            Try
                xml.WriteRaw("  <DelayedPaysItems>" & If(MyParams.DelayedPays.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.DelayedPays
                        xml.WriteRaw(SLC3.GetDelayedPayXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 40 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </DelayedPaysItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 41 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--Reserving
            Try
                xml.WriteRaw("  <ReservingItems>" & If(MyParams.Reservings.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.Reservings
                        xml.WriteRaw(SLC3.GetReservingXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 42 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </ReservingItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 43 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--Binary data
            Try
                xml.WriteRaw("  <BinaryData>" & If(MyParams.BinaryData.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.BinaryData
                        xml.WriteRaw(SLC3.GetBinaryDataXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 44 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </BinaryData>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 45 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            '--SpeedTest
            Try
                xml.WriteRaw("  <SpeedTest>" & If(MyParams.SpeedTest.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.SpeedTest
                        xml.WriteRaw(SLC3.GetSpeedTestXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 46 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </SpeedTest>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 47 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'SQL stack
            Try
                ' Unlike the raw sections, these items go through the writer, so query text
                ' containing quotes or angle brackets is escaped.
                xml.WriteStartElement("SQL_STACK_Items")

                Try
                    For i = 0 To MyParams.SQL_Delayed_Requests0.Count - 1
                        ' Guards against the list shrinking during the loop, as in the other
                        ' indexed loops.
                        If i < MyParams.SQL_Delayed_Requests0.Count Then
                            Dim c = MyParams.SQL_Delayed_Requests0(i)

                            If Not IsNothing(c) Then
                                xml.WriteStartElement("SQL_STACK_Item")
                                xml.WriteAttributeString("Query", c.SQLtext)
                                xml.WriteAttributeString("Infinite", Int(c.InfinityStack))
                                ' The values of a statement with parameters, in their order, each
                                ' with its type, so the reader gives the statement the same values.
                                If Not IsNothing(c.Values) Then
                                    For Each V In c.Values
                                        xml.WriteStartElement("Value")
                                        ' A null value gets no Type attribute. Convert.ToString
                                        ' turns Nothing into an empty string, so the element is
                                        ' written empty.
                                        If Not IsNothing(V) Then xml.WriteAttributeString("Type", V.GetType.FullName)
                                        ' Invariant culture writes numbers and dates the same way
                                        ' on every system. For example, 1.5 stays "1.5" rather
                                        ' than "1,5".
                                        xml.WriteString(Convert.ToString(V, Globalization.CultureInfo.InvariantCulture))
                                        xml.WriteEndElement()
                                    Next
                                End If
                                xml.WriteEndElement()
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 48 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteEndElement()
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 49 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'SMS stack
            Try
                ' The newline follows the writer-produced SQL_STACK_Items element. The SMS items
                ' are written from the last index to the first, so the file holds them in reverse
                ' list order.
                xml.WriteRaw(NewLineConst & "  <SMS_STACK_Items>" & If(MyParams.SMS_Stack.Count > 0, NewLineConst, ""))

                Try
                    For i = MyParams.SMS_Stack.Count - 1 To 0 Step -1
                        If i < MyParams.SMS_Stack.Count Then
                            Dim c = MyParams.SMS_Stack(i)
                            xml.WriteRaw(SLC3.Get_SMS_STACK_XMLstring(c) & NewLineConst)
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 50 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </SMS_STACK_Items>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 51 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'CustomServices
            Try
                xml.WriteRaw("  <CustomServices>" & If(MyParams.ClientServices.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.ClientServices
                        xml.WriteRaw(SLC3.GetServiceXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 52 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </CustomServices>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 53 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'TIGroupsToSync
            Try
                xml.WriteRaw("  <TIGroupsToSync>" & If(MyParams.TIConnectionInfo.GroupsToSync.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.TIConnectionInfo.GroupsToSync
                        ' Empty group names are not written.
                        If c.Length > 0 Then xml.WriteRaw(SLC3.GetTrafInspGroupXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 54 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </TIGroupsToSync>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 55 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'Groups
            Try
                xml.WriteRaw("  <GroupsItems>" & If(MyParams.Groups.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.Groups
                        xml.WriteRaw(SLC3.GetGroupXMLstring(c) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 56 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </GroupsItems>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 57 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'Tarifs
            Try
                xml.WriteRaw("  <Tarifs>" & If(MyParams.Tarifs.Count > 0, NewLineConst, ""))

                Try
                    For Each c In MyParams.Tarifs
                        If Not IsNothing(c) Then
                            ' Tariffs that are null, have no name or are archived are left out of
                            ' the file.
                            If c.Name.Length > 0 And Not c.Archive Then
                                xml.WriteRaw(SLC3.GetTarifXMLstring(c) & NewLineConst)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 58 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Tarifs>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 59 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'Статусы
            Try
                ' The first six statuses are never written. With six or fewer, the loop runs zero
                ' times and the section stays on one line.
                xml.WriteRaw("  <Statuses>" & If(MyParams.UsersStatuses.Count > 6, NewLineConst, ""))

                Try
                    For i = 6 To MyParams.UsersStatuses.Count - 1 'пропустить зарезервированные статусы превышен лимит скорости и т.д.
                        xml.WriteRaw(SLC3.GetStatusXMLstring(MyParams.UsersStatuses(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 60 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Statuses>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 61 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            'Ссылки
            Try
                xml.WriteRaw("  <Shortcuts>" & If(MyParams.Shortcuts.Count > 0, NewLineConst, ""))

                Try
                    For i = 0 To MyParams.Shortcuts.Count - 1
                        xml.WriteRaw(SLC3.GetShortcutXMLstring(MyParams.Shortcuts(i)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 62 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Shortcuts>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 63 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' Сохранение полей
            Try
                xml.WriteRaw("  <Fields>" & If(MyParams.FieldsList.Count > 0, NewLineConst, ""))

                Try
                    For ifld = 0 To MyParams.FieldsList.Count - 1
                        xml.WriteRaw(SLC3.GetFieldXMLstring(MyParams.FieldsList(ifld)) & NewLineConst)
                    Next
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 72 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                xml.WriteRaw("  </Fields>" & NewLineConst)
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 73 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            Dim FullBackUp As Boolean = False
            ' Times of day are compared as hour*3600+minute, which keeps their order. A backup
            ' time of 02:30 gives 7230 and 03:00 now gives 10800, so it is due if
            ' LastEmailBackupTime3 is from another day. And binds tighter than Or, so ForceBackUP
            ' makes this True only when BackupToFolder is set.
            Dim NGa1 = (Now.Day <> MyParams.LastEmailBackupTime3.Day And MyParams.BackupTime.Hour * 3600 + MyParams.BackupTime.Minute < Now.Hour * 3600 + Now.Minute Or ForceBackUP) And MyParams.BackupToFolder
            Dim NGa2 = (Now.Day <> MyParams.LastEmailBackupTime.Day And MyParams.BackupTime.Hour * 3600 + MyParams.BackupTime.Minute < Now.Hour * 3600 + Now.Minute Or ForceBackUP) And MyParams.BackupToEmail
            Dim NGa3 = (Now.Day <> MyParams.LastEmailBackupTime2.Day And MyParams.BackupTime.Hour * 3600 + MyParams.BackupTime.Minute < Now.Hour * 3600 + Now.Minute Or ForceBackUP) And MyParams.Backup_FTP
            ' The database backup has no ForceBackUP term. It is due only by the day and time
            ' test, and only when UseDBBackup is set.
            Dim NGa4 = Now.Day <> MyParams.LastEmailBackupTime0.Day And MyParams.BackupTime.Hour * 3600 + MyParams.BackupTime.Minute < Now.Hour * 3600 + Now.Minute And MyParams.UseDBBackup
            ' True when any of the four backup channels is due. It sends the users into the XML
            ' and forces the backup block below.
            Dim NGa9 = NGa1 Or NGa2 Or NGa3 Or NGa4
            ' Set once the document has been ended and written in the database branch, so the
            ' closing block further down does not end it again.
            Dim PreSavedXML As Boolean = False

            '---------------------------------------------------------
            ' The three-hourly full backup below (ForcedUsersBackUpDate) takes this branch too, so the
            ' users are in the document before it is ended.
            If XML_TO_DB = False Or ExtFile.Length > 0 Or NGa9 Or (Now - MyParams.LastUsersBackup).TotalHours > 3 And ExitInitialized = False Or ForceBackUP = False And (ForcedUsersBackUpDate > Now Or (Now - ForcedUsersBackUpDate).TotalHours > 3) Then 'write users to XML
write_users_to_xml:
                'users
                CFG_is_BUSY = True
                Try
                    ' Removed users are written before the active ones, both through the writer
                    ' passed to GetUSRString2.
                    xml.WriteRaw("  <RemovedUsers>" & If(RemovedUsers.Count > 0, NewLineConst, ""))

                    Try
                        For i = 0 To RemovedUsers.Count - 1
                            SLC.GetUSRString2(RemovedUsers(i), xml, True, False, False)
                        Next
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 64 = True: " + GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    xml.WriteRaw("  </RemovedUsers>" & NewLineConst)
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 65 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try

                Try
                    xml.WriteRaw("  <Users>" & If(UsersArray.Count > 0, NewLineConst, ""))
                    Dim U As User

                    Try
                        For icu = 0 To UsersArray.Count - 1
                            U = UsersArray(icu)
                            SLC.GetUSRString2(U, xml, True, False, False)
                        Next
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 66 = True: " + GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    xml.WriteRaw("  </Users>" & NewLineConst)
                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 67 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try
                ' The database gets them too: a start reads the clients from there, where an add, edit
                ' or removal after this save is written at once.
                If XML_TO_DB Then
                    ' The connection is closed whether or not it opened. When it is not connected,
                    ' the database mirror is skipped and only the XML holds the users.
                    Dim DBusers = New SQL()
                    If DBusers.isConnected Then
                        For Each U In RemovedUsers.Concat(UsersArray).ToList
                            UpdateUserInDB(U, FullWriteDBusers, Nothing, False, True)
                        Next
                    End If
                    DBusers.ConnectionClose()
                End If
            Else 'write users to database
                '---------------------------------------------------------
                Dim sSQL = New SQL()

                If Not IsNothing(sSQL) Then
                    ' Without a database connection, the users are written into the XML instead.
                    ' CFG_is_BUSY is still False here, so the jump is always taken when there is
                    ' no connection.
                    If Not sSQL.isConnected Then
                        WriteToLog("Can`t save data, no conection to DB!")

                        If Not CFG_is_BUSY Then
                            GoTo write_users_to_xml
                        End If
                    End If
                End If

                Dim sbSQLo As New Text.StringBuilder
                Dim user_ind_now As Integer = 0
                ' Statements are batched: a batch is sent once its text exceeds MAX_QUERY_LEN or
                ' its count exceeds 30. Appending the 31st statement raises EndWhileIndex to 31,
                ' which sends the batch and resets the count.
                Dim DB_STACK_SIZE As Integer = 30
                Dim EndWhileIndex As Integer = 0


                Try
                    If ExitInitialized Or ExitAfterSave Then
                        ' When shutting down, FullWriteDBusers is raised for this save if
                        ' OnThisRunFullWriteToDB is set. It is reset to False after this branch.
                        If OnThisRunFullWriteToDB Then FullWriteDBusers = True
                    End If

                    'входящие клиенты при старте программы сохраняются в базу
                    For icx = RemovedUsers.Count - 1 To 0 Step -1
                        Try
                            Dim U = RemovedUsers(icx)

                            ' A user without a ShortGUID gets a random 15-character string of
                            ' digits before it is written.
                            If U.Autorize.ShortGUID = 0 Then
                                U.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                            End If

                            Dim SQLtext As String = ""
                            ' UpdateUserInDB fills SQLtext through the ByRef argument. An empty
                            ' result means nothing needs writing for that user.
                            UpdateUserInDB(U, FullWriteDBusers, SQLtext, ExitAfterSave Or ExitInitialized, False)

                            If SQLtext.Length > 0 Then
                                sbSQLo.Append(SQLtext)
                                EndWhileIndex += 1

                                If sbSQLo.Length > MyParams.MAX_QUERY_LEN Or EndWhileIndex > DB_STACK_SIZE Then
                                    sSQL.ExecuteSQL(sbSQLo.ToString)

                                    ' A status string longer than five characters is taken as a
                                    ' failed batch. The batch is still discarded, and the loop
                                    ' goes on.
                                    If sSQL.SQL_Status.Length > 5 Then
                                        SaveCFG_Error = True
                                        WriteToLog("[dbg]  SaveCFG_Error 72 = True: " + GetStackTrace)
                                    End If

                                    sbSQLo.Length = 0
                                    EndWhileIndex = 0
                                End If
                            Else
                                Dim SQLT1111 = ""
                            End If
                        Catch ex As Exception
                            SaveCFG_Error = True
                            WriteToLog("[dbg]  SaveCFG_Error 68 = True: " + GetStackTrace)
                            ErrorToLog(ex)
                        End Try
                    Next

                    For ieu2 = UsersArray.Count - 1 To 0 Step -1
                        Try
                            Dim U = UsersArray(ieu2)

                            If U.Autorize.ShortGUID = 0 Then
                                U.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                            End If

                            Dim SQLtext As String = ""
                            UpdateUserInDB(U, FullWriteDBusers, SQLtext, ExitAfterSave Or ExitInitialized, False)

                            If SQLtext.Length > 0 Then
                                sbSQLo.Append(SQLtext)
                                EndWhileIndex += 1

                                If sbSQLo.Length > MyParams.MAX_QUERY_LEN Or EndWhileIndex > DB_STACK_SIZE Then
                                    sSQL.ExecuteSQL(sbSQLo.ToString)
                                    sbSQLo.Clear()

                                    If sSQL.SQL_Status.Length > 5 Then
                                        SaveCFG_Error = True
                                        WriteToLog("[dbg]  SaveCFG_Error 72 = True: " + GetStackTrace)
                                    End If

                                    EndWhileIndex = 0
                                End If
                            Else
                                Dim SQLT1111 = ""
                            End If
                        Catch ex As Exception
                            SaveCFG_Error = True
                            WriteToLog("[dbg]  SaveCFG_Error 69 = True: " + GetStackTrace)
                            ErrorToLog(ex)
                        End Try
                    Next

                    ' Sends the remainder that never reached the batch limits, for example the
                    ' last 12 statements.
                    If sbSQLo.Length > 0 Then
                        sSQL.ExecuteSQL(sbSQLo.ToString)
                    End If
                    '---------------------------------------------------------
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Try
                    ' With Config already closed, this closes the root element.
                    xml.WriteEndElement() '/Config
                    xml.WriteEndDocument()
                    xml.Flush()
                    PreSavedXML = True
#Region "меняет файл конфига"
                    Try
                        If XML_TO_DB Then
                            'сравнение куска в памяти с тем что уже сохранял на диске
                            Dim currentXML = enc.GetString(ms.GetBuffer())

                            If Not IsNothing(currentXML) Then
                                If currentXML = MyParams.PrevXMLtext Then
                                    ' An unchanged document is not written again. In this branch
                                    ' the jump also skips the three-hour full-backup block below.
                                    GoTo further_code
                                Else
                                    MyParams.PrevXMLtext = currentXML
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 70 = True: " + GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    ms.Flush() 'write xml to memory stream
                    ms.Position = 0

                    ' FileMode.Create overwrites a leftover "_tmp" from an earlier interrupted
                    ' save.
                    Using fn = New IO.FileStream(fName & "_tmp", IO.FileMode.Create) 'create new config.xml_tmp file
                        ms.WriteTo(fn) 'dump memory stream to file
                        fn.Flush()
                        fn.Close() 'close file
                    End Using

                    Try
                        ' The previous file becomes "_old" before the new one takes its name. If
                        ' the process stops between the moves, one of the two files is still
                        ' complete on disk.
                        If IO.File.Exists(fName) Then
                            If IO.File.Exists(fName & "_old") Then
                                IO.File.Delete(fName & "_old")
                            End If

                            IO.File.Move(fName, fName & "_old") 'rename config.xml to config.xml_old
                        End If

                        IO.File.Move(fName & "_tmp", fName) 'rename config.xml_tmp to config.xml
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 71 = True: " + GetStackTrace)
                        ErrorToLog(ex)
                    End Try
#End Region

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' A full database write applies to one save only.
                FullWriteDBusers = False
            End If

            If String.IsNullOrEmpty(ExtFile) And ForceBackUP = False Then 'полный резерв
                ' A full-backup date in the future, for example after the clock was set back, is
                ' reset to the minimum date, so the three-hour test below passes.
                If (ForcedUsersBackUpDate - Now).TotalSeconds > 0 Then
                    ForcedUsersBackUpDate = Date.MinValue
                End If

                If (Math.Abs((Now - ForcedUsersBackUpDate).TotalHours) > 3) Then
                    If XML_TO_DB Then
                        ' Old backups are removed before the full backup is marked.
                        ' ForcedUsersBackUpDate then blocks this block for the next three hours.
                        RemoveOldBackups()
                        FullBackUp = True
                        ForcedUsersBackUpDate = Now
                        ' The full backup must contain the users: the users branch above was
                        ' taken for it. Only a save that did not take it goes back to write them
                        ' into the XML. ForcedUsersBackUpDate was just set to Now, so this branch
                        ' is not taken again on the second pass.
                        If CFG_is_BUSY = False Then GoTo write_users_to_xml
                    End If
                End If
            End If

            ' Ends and writes the document when the database branch has not already done so, which
            ' is the case in the XML branch.
            If PreSavedXML = False Then
                Try
                    xml.WriteEndElement() '/Config
                    xml.WriteEndDocument()
                    xml.Flush()
#Region "меняет файл конфига"
                    Try
                        If XML_TO_DB Then
                            'сравнение куска в памяти с тем что уже сохранял на диске
                            Dim currentXML = enc.GetString(ms.GetBuffer())

                            If Not IsNothing(currentXML) Then
                                If currentXML = MyParams.PrevXMLtext Then
                                    ' Same unchanged-document check as above. Here the jump only
                                    ' skips the file write, since the full-backup block has
                                    ' already run.
                                    GoTo further_code
                                Else
                                    MyParams.PrevXMLtext = currentXML
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 73 = True: " + GetStackTrace)
                        ErrorToLog(ex)
                    End Try

                    ms.Flush() 'write xml to memory stream
                    ms.Position = 0

                    Using fn = New IO.FileStream(fName & "_tmp", IO.FileMode.Create) 'create new config.xml_tmp file
                        ms.WriteTo(fn) 'dump memory stream to file
                        fn.Flush()
                        fn.Close() 'close file
                    End Using

                    Try
                        If IO.File.Exists(fName) Then
                            If IO.File.Exists(fName & "_old") Then
                                IO.File.Delete(fName & "_old")
                            End If

                            IO.File.Move(fName, fName & "_old") 'rename config.xml to config.xml_old
                        End If

                        IO.File.Move(fName & "_tmp", fName) 'rename config.xml_tmp to config.xml
                    Catch ex As Exception
                        SaveCFG_Error = True
                        WriteToLog("[dbg]  SaveCFG_Error 74 = True: " + GetStackTrace)
                        ErrorToLog(ex)
                    End Try
#End Region

                Catch ex As Exception
                    SaveCFG_Error = True
                    WriteToLog("[dbg]  SaveCFG_Error 80 = True: " + GetStackTrace)
                    ErrorToLog(ex)
                End Try
            End If

further_code:

            Try
                ' Errors while closing are ignored; the document is already on disk or
                ' deliberately left unwritten.
                ms.Close()
                xml.Close()
            Catch ex1 As Exception
            End Try

            Dim sCFGfile = ""

            Try
                ' The backup block runs for an XML save or a full backup to the configuration
                ' file, and whenever a backup is forced, a channel is due, or three hours have
                ' passed since the last users backup.
                If (Not XML_TO_DB Or XML_TO_DB And FullBackUp) And String.IsNullOrEmpty(ExtFile) Or ForceBackUP Or NGa9 Or (Now - MyParams.LastUsersBackup).TotalHours > 3 Then
                    MyParams.LastUsersBackup = Now

                    If Not IO.Directory.Exists(PreparePath(ConfPath & "\Backup")) Then
                        MkDir(PreparePath(ConfPath & "\Backup"))
                    End If

                    ' Records which file was saved and when, for use elsewhere.
                    ActualConfigPath = fName
                    LastSaveConfig = Now
                    'ищу и удаляю все файлы бекапа старше 36 часов
                    Dim F = IO.Directory.GetFiles(PreparePath(ConfPath & "\Backup\"), "*_Time_*")
                    ' The extra 1 is needed because Mid counts from 1. It cuts the directory
                    ' prefix so that only "dd.MM.yyyy" remains.
                    Dim CutLen = PreparePath(ConfPath & "\Backup\").Length + 1

                    For Each f2 In F ' "dd.MM.yyyy"
                        Dim FM = f2.Split("_")
                        FM(0) = Mid(FM(0), CutLen)

                        If IsDate(FM(0)) Then
                            If (Now - CDate(FM(0))).TotalDays > 1.5 Then IO.File.Delete(f2)
                        End If
                    Next

                    Dim DTc = Now
                    ' Adding 1.5 hours before dividing by 3 rounds to the nearest three-hour slot.
                    ' At 13:20 the shifted time is 14:50, hour 14 \ 3 gives 4, and the name ends
                    ' in "_Time_12Hr". At 22:45 the shift lands on 00:15 of the next day, so the
                    ' slot is 0Hr of that day.
                    Dim DTc2 = DTc.AddHours(1.5) 'переводит текущее время на 1.5 часа вперед

                    Dim Hr3 = CInt(DTc2.Hour \ 3)

                    Dim m2 As String = DTc2.Day

                    If m2.Length = 1 Then
                        m2 = "0" & m2
                    End If

                    Dim m3 As String = DTc2.Month

                    If m3.Length = 1 Then
                        m3 = "0" & m3
                    End If

                    Dim BackUPFile As String = PreparePath(ConfPath & "\Backup\" & m2 & "." & m3 & "." & DTc2.Year & "_Time_" & CInt(Hr3 * 3) & "Hr.xml")
                    ' Saves within the same slot overwrite one file, so a day keeps at most eight
                    ' slot files.
                    IO.File.Copy(fName, BackUPFile, True) ' имя конфиг файла

                    ' The first save after an update is requested also keeps a "_before_update"
                    ' copy. It sets the e-mail backup time to yesterday so that the e-mail test
                    ' above can pass on a later save.
                    If MakeBackUpBeforeUpdate Then
                        MakeBackUpBeforeUpdate = False
                        MyParams.LastEmailBackupTime = Date.Today.AddDays(-1)
                        Dim BackUPFile2 As String = PreparePath(ConfPath & "\Backup\" & m2 & "." & m3 & "." & Date.Today.Year & "_before_update.xml")
                        IO.File.Copy(fName, BackUPFile2, True)
                    End If

                    Dim fi2 As New IO.FileInfo(fName)

                    If Not IsNothing(fi2) Then
                        If fi2.Length > 0 Then
                            ' Without ConfName, the file sent is fName with its last four
                            ' characters replaced by ".xml". For example, "settings.bak" is copied
                            ' to "settings.xml", while "config.xml" maps to itself and is not
                            ' copied.
                            If String.IsNullOrEmpty(ConfName) Then
                                sCFGfile = Mid(fName, 1, fName.Length - 4) & ".xml"

                                If sCFGfile <> fName Then
                                    Core_Win.WaitALittle(1)
                                    IO.File.Copy(fName, sCFGfile, True)
                                    Core_Win.WaitALittle(1)
                                End If
                            Else
                                sCFGfile = fName
                            End If
                        Else
                            ' A zero-length configuration file is never sent. The method returns
                            ' here, or during shutdown removes the marker and exits.
                            NowSaving = False

                            If ExitInitialized Then
                                Try
                                    If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                                        IO.File.Delete(PreparePath(ConfPath & "\save.mb"))
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                NO_SAVE_ON_THIS_EXIT = True
                                Environment.Exit(9)
                            End If

                            Exit Sub
                        End If
                    Else
                        NowSaving = False

                        If ExitInitialized Then
                            Try
                                If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                                    IO.File.Delete(PreparePath(ConfPath & "\save.mb"))
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try

                            NO_SAVE_ON_THIS_EXIT = True
                            Environment.Exit(9)
                        End If

                        Exit Sub
                    End If

                    ' Timestamps in the future are pulled back to yesterday so that the day-based
                    ' checks can become due again.
                    If (MyParams.LastEmailBackupTime - Now).TotalSeconds > 0 Then
                        MyParams.LastEmailBackupTime = Date.Today.AddDays(-1)
                    End If

                    If (MyParams.LastEmailBackupTimeGeneral - Now).TotalSeconds > 0 Then
                        MyParams.LastEmailBackupTimeGeneral = Date.Today.AddDays(-1)
                    End If

                    ' Each channel that is due is stamped with the current time and adds a code
                    ' for BackupsMailing. The codes are 2 for BackupToFolder, 1 for Backup_FTP, 99
                    ' for UseDBBackup and 0 for BackupToEmail, added in that order.
                    If NoDBbackup = False Then
                        Dim BBout As New List(Of Byte)

                        If NGa1 Then
                            MyParams.LastEmailBackupTime3 = Now
                            BBout.Add(2)
                        End If

                        If NGa3 Then
                            MyParams.LastEmailBackupTime2 = Now
                            MyParams.LastSendBackupError2 = False

                            If MyParams.LastSendBackupError2 And ExitInitialized Then
                                GoTo skip
                            Else
                                BBout.Add(1)
                            End If
                        End If

                        If NGa4 Then
                            MyParams.LastEmailBackupTime0 = Now
                            BBout.Add(99)
                        End If

                        If NGa2 Then
                            MyParams.LastEmailBackupTime = Now
                            MyParams.LastSendBackupError = False

                            If MyParams.LastSendBackupError And ExitInitialized Then
                                GoTo skip
                            Else
                                BBout.Add(0)
                            End If
                        End If

                        ' A backup thread starts when a code was added, or when 0.985 days, about
                        ' 23 hours 38 minutes, have passed since the last one. No backup starts
                        ' when the process is about to exit after this save.
                        If (BBout.Count > 0 Or (Now - MyParams.LastEmailBackupTimeGeneral).TotalDays >= 0.985) And Not ExitAfterSave Then
                            'отправка бекапа на Email или на FTP
                            Dim ssd = ""
                            MyParams.LastEmailBackupTimeGeneral = Now
                            Dim BackUPo As New BackupsMailing(sCFGfile)
                            BackUPo.ForceBackUPName = ForceBackUPName
                            BackUPo.ActionType.AddRange(BBout)
                            ' The mailing runs on its own lowest-priority thread, so the save does
                            ' not wait for it.
                            Dim Sender As New Threading.Thread(AddressOf BackUPo.Go)
                            Sender.Priority = Threading.ThreadPriority.Lowest
                            Sender.Start()
                        End If
                    End If

skip:
                    ' Reached after the channel checks, including through the skip jumps, so the
                    ' NoDBbackup request always ends here.
                    NoDBbackup = False
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 75 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            ' Both flags are cleared on the normal path, whatever happened above.
            OneNoSendToFTP = False
            NowSaving = False

            Try
                ' A shutdown save ends the process here with code 9, after removing the marker.
                ' With a custom configuration directory, RestartMe is called first.
                If ExitInitialized Then
                    Try
                        If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                            IO.File.Delete(PreparePath(ConfPath & "\save.mb"))
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    If CustomConfDir Then
                        RestartMe()
                    End If

                    NO_SAVE_ON_THIS_EXIT = True
                    Environment.Exit(9)
                End If
            Catch ex As Exception
                SaveCFG_Error = True
                WriteToLog("[dbg]  SaveCFG_Error 76 = True: " + GetStackTrace)
                ErrorToLog(ex)
            End Try

            xml = Nothing
            ms = Nothing
            ' Clears the flag after a run that reaches this point. Only an exception caught by the
            ' outer handler leaves it set for the check below.
            SaveCFG_Error = False
        Catch ex As Exception
            SaveCFG_Error = True
            WriteToLog("[dbg]  SaveCFG_Error 77 = True: " + GetStackTrace)
            ErrorToLog(ex)
        End Try

        Try
            ' A failed save sets NeedToResend_Activation, but only when SVCc exists.
            If SaveCFG_Error Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Activation = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        ' Cleared again here because the outer handler can be reached without passing the earlier
        ' resets.
        NowSaving = False
        SLC.LastSaveCFGTime = Now

        Try
            ' The marker is removed after every save that gets this far, including one that
            ' failed.
            If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                IO.File.Delete(PreparePath(ConfPath & "\save.mb"))
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        ' ExitAfterSave ends the process with code 9 once the save is complete.
        If ExitAfterSave Then
            NO_SAVE_ON_THIS_EXIT = True
            Environment.Exit(9)
        End If

        ' Any save that returns normally marks the first start as over.
        ThisIsFirstStart = False
    End Sub

End Class
End Namespace
