' Handles terminal commands sent for a cashier session. They log card edits and creations, upload,
' unpack and delete files and folders, and read or change master-ticket SMS flags, ticket types,
' old-ticket settings and NetFlow database settings. Every handler receives the calling terminal,
' the ServiceBG used to reply, the command split into an array, and the cashier record. Apart from
' the two card handlers, each does nothing unless that cashier exists and holds the Administration
' permission. Outcomes are reported by sending "WAITER" (True) or "WAITER_BAD" (False) together
' with element 1 of the command. Settings live in the shared MyParams object and are saved with
' WriteWEBConfig; some changes are then pushed to the other entries of SVCc.ConnectedTerminals.
Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports Ionic.Zip
Imports MySql.Data.MySqlClient
Imports Renci.SshNet
Imports OpenPop.Common.Logging
Imports MikrotikAPI
Imports System.Web.Script.Serialization
Imports System.Threading
Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "SERVICE"
    ''' <summary>
    ''' Writes one CardEdit action-log entry, attributed to the cashier's GUID, for each non-empty
    ''' command element from index 1 on. For example, {cmd, "A", "", "B"} gives two entries, "A" and
    ''' "B". Nothing is sent back on success, and nothing happens when the cashier is Nothing.
    ''' </summary>
    Friend Sub Service_EDITED_CARDS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'mycommand=$CARD$**CARD 3
                For i As Integer = 1 To MyCommand.Length - 1
                    If MyCommand(i).Length > 0 Then
                        WriteActionLog(Core_Base.InitiatorAction.CardEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, 0, 0, MyCommand(i))
                    End If
                Next
            End If
        Catch ex As Exception
            ' Only a failure while logging produces a reply, a WAITER_BAD carrying element 1.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same loop as the edited-cards handler, but each non-empty element from index 1 is logged as
    ''' a CardCreate action.
    ''' </summary>
    Friend Sub Service_CREATED_CARDS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'mycommand=$CARD$**CARD 3
                For i As Integer = 1 To MyCommand.Length - 1
                    If MyCommand(i).Length > 0 Then
                        WriteActionLog(Core_Base.InitiatorAction.CardCreate, Core_Base.InitiatorType.Cashier, CIND.GUID, 0, 0, MyCommand(i))
                    End If
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Element 3 is a Base64 zip archive that is decoded in memory and unpacked into the folder
    ''' named by element 2. Existing files are overwritten. No entry is written unless every entry
    ''' passes ZipEntriesStayInside, and success is acknowledged with WAITER.
    ''' </summary>
    Friend Sub Service_UPLOAD_OBJECT2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'MANAGE_UPLOAD$**WAITERID0**FILENAME1
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim M As New MemoryStream(BASE64ToByteArray(MyCommand(3)))
                        M.Flush()
                        ' Rewinds the decoded stream so that ZipFile.Read starts at the first byte
                        ' of the archive.
                        M.Position = 0
                        Dim fs As New MemoryStream()
                        M.Flush()
                        M.Position = 0
                        Dim ZF As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(M)
                        ' The whole archive is validated before ExtractAll, so one bad entry
                        ' rejects all of it. The archive is disposed before the throw, and the
                        ' inner Catch turns the throw into WAITER_BAD plus a log entry.
                        If Not ZipEntriesStayInside(ZF, MyCommand(2)) Then
                            ZF.Dispose()
                            ZF = Nothing
                            Throw New InvalidDataException("Archive entry resolves outside of the target folder")
                        End If
                        ' OverwriteSilently replaces files that already exist in the target
                        ' without raising an error.
                        ZF.ExtractAll(MyCommand(2), ExtractExistingFileAction.OverwriteSilently)
                        ZF.Dispose()
                        ZF = Nothing
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only if every entry name, joined to the target folder and normalised by
    ''' GetFullPath, still begins with that folder. An empty or Nothing target means the current
    ''' directory, and an archive with no entries returns True. Example: with base "C:\data\", the
    ''' entry "..\x.txt" resolves to "C:\x.txt" and the function returns False.
    ''' </summary>
    Private Function ZipEntriesStayInside(ZF As Ionic.Zip.ZipFile, TargetFolder As String) As Boolean
        Dim baseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(TargetFolder), Directory.GetCurrentDirectory(), TargetFolder))
        ' The trailing separator stops a sibling such as "C:\data2\f" from passing the prefix test
        ' against "C:\data".
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseFull &= Path.DirectorySeparatorChar
        For Each entry As ZipEntry In ZF
            ' Path.Combine returns the second path unchanged when it is rooted, so absolute entry
            ' names are also tested against the base. The comparison ignores case.
            Dim full As String = Path.GetFullPath(Path.Combine(baseFull, entry.FileName))
            If Not full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Writes an uploaded file to the path in element 2. The content is handed to UnpackFile with
    ''' the value 4 and the whole command array. Its Boolean result decides between WAITER and
    ''' WAITER_BAD.
    ''' </summary>
    Friend Sub Service_UPLOAD_OBJECT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'MANAGE_UPLOAD$**WAITERID0**FILENAME1
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' Doubled separators are collapsed before PreparePath. Replace works left
                        ' to right without overlap, so "C:\\a\\b.txt" becomes "C:\a\b.txt", while
                        ' four backslashes become two.
                        MyCommand(2) = PreparePath(MyCommand(2).Replace("\\", "\").Replace("//", "/"))
                        ' Any existing file is deleted before unpacking, so its old content is
                        ' gone even when UnpackFile then returns False.
                        If File.Exists(MyCommand(2)) Then File.Delete(MyCommand(2))
                        If UnpackFile(4, MyCommand, MyCommand(2)) Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        End If
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the folder named by element 2 exactly as given, with no separator clean-up. Any
    ''' exception raised by MkDir is logged and answered with WAITER_BAD.
    ''' </summary>
    Friend Sub Service_CREATE_FOLDER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'CREATE_FOLDER$**WAITERID0**FOLDER1
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        MkDir(MyCommand(2))
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the path in element 2 after the same separator collapsing and PreparePath step used
    ''' for uploads, then acknowledges with WAITER.
    ''' </summary>
    Friend Sub Service_DELETE_OBJECT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        MyCommand(2) = PreparePath(MyCommand(2).Replace("\\", "\").Replace("//", "/"))
                        ' Only the exact text "0" in element 3 selects a file delete. Any other
                        ' value deletes a directory recursively, including everything inside it.
                        If MyCommand(3) = "0" Then File.Delete(MyCommand(2)) Else System.IO.Directory.Delete(MyCommand(2), True)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex, , True)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Converts elements 1 through 13 with CBool, in a fixed order, into the MyParams SMS flags.
    ''' The GET handler emits them in this same order. No reply is sent, and this handler does not
    ''' call WriteWEBConfig.
    ''' </summary>
    Friend Sub Service_SET_MASTER_TICKET_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'SET_MASTER_TICKET_SMS_PARAMS$**SMS_To_Master_FIO1**SMS_To_Master_Contract2**SMS_To_Master_Address3**SMS_To_Master_Address24**SMS_To_Master_HomeTel5**SMS_To_Master_MobTel6**SMS_To_Master_Email7
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            ' CBool throws on text it cannot convert. In that case the flags
                            ' assigned before the bad element keep their new values and the rest
                            ' stay unchanged.
                            .SMS_To_Master_FIO = CBool(MyCommand(1))
                            .SMS_To_Master_Contract = CBool(MyCommand(2))
                            .SMS_To_Master_Address = CBool(MyCommand(3))
                            .SMS_To_Master_Address2 = CBool(MyCommand(4))
                            .SMS_To_Master_HomeTel = CBool(MyCommand(5))
                            .SMS_To_Master_MobTel = CBool(MyCommand(6))
                            .SMS_To_Master_Email = CBool(MyCommand(7))
                            .MastersSMStranslit = CBool(MyCommand(8))
                            .SMS_To_Master_IP = CBool(MyCommand(9))
                            .SMS_To_Master_MAC = CBool(MyCommand(10))
                            .SMS_To_Master_AlertTime = CBool(MyCommand(11))
                            .SMS_To_Master_TicketN = CBool(MyCommand(12))
                            .SMS_To_Master_OnlyToMessangers = CBool(MyCommand(13))
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the thirteen SMS flags back to the caller as one string, then sends a separate WAITER
    ''' acknowledgement for element 1.
    ''' </summary>
    Friend Sub Service_GET_MASTER_TICKET_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim outstr As New System.Text.StringBuilder
                        With MyParams
                            ' Each flag passes through Int and is added in the order the SET
                            ' handler reads them, so field n here matches command element n there.
                            AddArgsToString(outstr,
                            {
                            Int(.SMS_To_Master_FIO),
                            Int(.SMS_To_Master_Contract),
                            Int(.SMS_To_Master_Address),
                            Int(.SMS_To_Master_Address2),
                            Int(.SMS_To_Master_HomeTel),
                            Int(.SMS_To_Master_MobTel),
                            Int(.SMS_To_Master_Email),
                            Int(.MastersSMStranslit),
                            Int(.SMS_To_Master_IP),
                            Int(.SMS_To_Master_MAC),
                            Int(.SMS_To_Master_AlertTime),
                            Int(.SMS_To_Master_TicketN),
                            Int(.SMS_To_Master_OnlyToMessangers)
                            })
                            SBG.Send(ConnectedTerminal, "SET_MASTER_TICKET_SMS_PARAMS", {outstr.ToString}, False)
                        End With
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the ticket-type list. Each non-blank element from index 1 is split on "**" into a
    ''' name, a day count and a visibility flag. The list is saved, then sent to every connected
    ''' terminal except the caller. Example: "Repair**5**True" adds TicketsTypeInfo("Repair", 5,
    ''' True).
    ''' </summary>
    Friend Sub Service_SET_TICKETS_TYPE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'SET_TICKETS_TYPE$**TicketsTypes**TicketsTypesHide**TicketsTypesDays
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' The list is cleared first, so it is replaced rather than merged. If a
                        ' later element throws, only the entries added before it remain and
                        ' WriteWEBConfig is never reached.
                        MyParams.TicketsTypes.Clear()

                        For i As Integer = 1 To MyCommand.Length - 1
                            If MyCommand(i).Trim.Length > 0 Then
                                Dim Z = Split(MyCommand(i), "**")
                                ' Elements with fewer than three fields, or whose day count is not
                                ' numeric, are skipped without error. A visibility field that
                                ' CBool cannot convert throws and ends the whole update.
                                If Z.Length > 2 Then
                                    If IsNumeric(Z(1)) Then
                                        Dim X As New Settings.TicketsTypeInfo(Z(0), CInt(Z(1)), CBool(Z(2)))
                                        If Not IsNothing(X) Then
                                            MyParams.TicketsTypes.Add(X)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        WriteWEBConfig()
                        Dim mcm As String = ""
                        For Each tt In MyParams.TicketsTypes
                            ' Each type is encoded as name**days**Int(visibility) followed by ";".
                            ' TrimEnd then drops the final separator, so two types give
                            ' "A**5**v;B**0**v".
                            mcm &= tt.Name & "**" & tt.DaysToExpired & "**" & Int(tt.IsVisible) & ";"
                        Next
                        mcm = mcm.TrimEnd(";"c)
                        If IsNothing(mcm) Then mcm = ""
                        ' Walks the connected terminals from last to first and skips the one whose
                        ' GUID matches the caller. The per-terminal Try swallows send errors, so
                        ' one failed send does not stop the others.
                        For ii As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                            Try
                                If SVCc.ConnectedTerminals(ii).TerminalGUID <> ConnectedTerminal.TerminalGUID Then
                                    SBG.Send(SVCc.ConnectedTerminals(ii), "SET_TICKETS_TYPE", {mcm}, False)
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reads three integer times from elements 1–3 and three visibility flags from elements 4–6
    ''' into the old-ticket settings. These are saved, then sent to the other terminals. The caller
    ''' gets no reply.
    ''' </summary>
    Friend Sub Service_SET_TICKETS_TYPE2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'SET_TICKETS_TYPE$**TicketsTypes**TicketsTypesHide**TicketsTypesDays
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        MyParams.OldTicketsRemontTime = CInt(MyCommand(1))
                        MyParams.OldTicketsConnectTime = CInt(MyCommand(2))
                        MyParams.OldTicketsOtherTime = CInt(MyCommand(3))
                        MyParams.OldTicketsVisible(0) = CBool(MyCommand(4))
                        MyParams.OldTicketsVisible(1) = CBool(MyCommand(5))
                        MyParams.OldTicketsVisible(2) = CBool(MyCommand(6))
                        WriteWEBConfig()

                        Dim mcm As New System.Text.StringBuilder
                        ' The six values are joined with ChrW(1) in the order they were read: the
                        ' three times first, then the three visibility flags as Int values.
                        mcm.Append(MyParams.OldTicketsRemontTime & ChrW(1) & MyParams.OldTicketsConnectTime & ChrW(1) & MyParams.OldTicketsOtherTime & ChrW(1) & Int(MyParams.OldTicketsVisible(0)) & ChrW(1) & Int(MyParams.OldTicketsVisible(1)) & ChrW(1) & Int(MyParams.OldTicketsVisible(2)))
                        ' Same broadcast rules as SET_TICKETS_TYPE: every terminal except the
                        ' caller receives it, and send errors are ignored.
                        For ii As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                            Try
                                If SVCc.ConnectedTerminals(ii).TerminalGUID <> ConnectedTerminal.TerminalGUID Then
                                    SBG.Send(SVCc.ConnectedTerminals(ii), "SET_TICKETS_TYPE2", {mcm.ToString}, False)
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies NetFlow database settings from elements 1–10, saves them, and resets the flow
    ''' writer's SQL object, the cached FlowTables and the FirstSQLConnect flag. No reply is sent
    ''' either way.
    ''' </summary>
    Friend Sub Service_SET_DB_NETFLOW_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim outstr As New System.Text.StringBuilder
                        With MyParams
                            ' The new clean time in element 7 is compared before it overwrites
                            ' CleanStatTime, so LastFlowClean is cleared only when the value
                            ' actually changes.
                            If .CleanStatTime <> Int(MyCommand(7)) Then .LastFlowClean = Nothing 'reset last flow clean if change settings
                            .MySQLSrv_NetFlow = MyCommand(1)
                            .MySQL_Port_NetFlow = CInt(MyCommand(2))
                            .MySQL_Login_NetFlow = MyCommand(3)
                            .MySQL_Pass_NetFlow = MyCommand(4)
                            .MySQL_DB_Name_NetFlow = MyCommand(5)
                            .UseOhterMySQL_NetFlow = CBool(MyCommand(6))
                            ' Element 8 is the collector time and element 7 the clean time, the
                            ' same positions GET_DB_NETFLOW_PARAMS uses when it replies.
                            .FlowCollectorTime = CInt(MyCommand(8))
                            .CleanStatTime = CInt(MyCommand(7))
                            .AutoResolveHostsInFlow = CBool(MyCommand(9))
                            .MySQL_SSL_NetFlow = CBool(MyCommand(10))
                            Try
                                ' Any error while clearing the writer's SQL object, for example a
                                ' missing FlowWriterObj, is ignored so the settings are still
                                ' saved.
                                BG_Worker.FlowWriterObj.SQLobj = Nothing
                            Catch
                            End Try
                            WriteWEBConfig()
                            ' FlowTables is cleared and FirstSQLConnect is set only after
                            ' WriteWEBConfig succeeds. A failed save leaves both untouched.
                            .FlowTables.Clear()
                            BG_Worker.FirstSQLConnect = True
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Replies with the ten NetFlow settings in the order SET_DB_NETFLOW_PARAMS reads them, then
    ''' sends WAITER. It also writes the current settings through WriteWEBConfig.
    ''' </summary>
    Friend Sub Service_GET_DB_NETFLOW_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim outstr As New System.Text.StringBuilder
                    With MyParams
                        AddArgsToString(outstr, {.MySQLSrv_NetFlow, .MySQL_Port_NetFlow, .MySQL_Login_NetFlow, .MySQL_Pass_NetFlow, .MySQL_DB_Name_NetFlow, Int(.UseOhterMySQL_NetFlow), .CleanStatTime, .FlowCollectorTime, Int(.AutoResolveHostsInFlow), Int(.MySQL_SSL_NetFlow)})
                        WriteWEBConfig()
                        SBG.Send(ConnectedTerminal, "SET_DB_NETFLOW_PARAMS", {outstr.ToString}, False)
                    End With
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                End If
            End If
        Catch ex As Exception
            ' There is no inner Try here, so any failure is logged and answered with WAITER_BAD. A
            ' cashier without Administration permission gets no reply at all.
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
        End Try
    End Sub

    ''' <summary>
    ''' Passes the whole command to a new Waiter_BG and runs its Go method on a separate thread,
    ''' then returns at once. This handler sends nothing itself, and exceptions thrown inside Go are
    ''' not caught by this Try.
    ''' </summary>
    Friend Sub Service_SET_DB_PARAMS_SHORT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'SET_DB_PARAMS$**SearhStr10**CVPort11**SQLSrv12**SQLLogin13**SQLPass14**SQLDBname15**SystemD_db16
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim Dx As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim tx As New System.Threading.Thread(AddressOf Dx.Go)
                        tx.Start()
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

#End Region


End Module
End Namespace
