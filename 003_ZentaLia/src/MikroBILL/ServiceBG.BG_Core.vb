Imports System.Text
Imports Ionic.Zip
Imports MikroBILL.Core_Base
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "cards_multireaders"

    ''' <summary>
    ''' Index 0 is skipped. Each non-empty element from index 1 on is logged as one removed card,
    ''' and empty elements are ignored. With no cashier, nothing is logged.
    ''' </summary>
    Friend Sub Service_REMOVED_CARDS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                               ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                For i = 1 To MyCommand.Length - 1
                    If MyCommand(i).Length > 0 Then WriteActionLog(InitiatorAction.CardRemove, InitiatorType.Cashier,
                                                                   CIND.GUID, 0, 0, MyCommand(i), "", "")
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the removed-cards log: each non-empty element from index 1 on is one edited
    ''' card.
    ''' </summary>
    Friend Sub Service_EDITED_CARDS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                               ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                For i = 1 To MyCommand.Length - 1
                    If MyCommand(i).Length > 0 Then WriteActionLog(InitiatorAction.CardEdit, InitiatorType.Cashier,
                                                                   CIND.GUID, 0, 0, MyCommand(i), "", "")
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout again: each non-empty element from index 1 on is one created card.
    ''' </summary>
    Friend Sub Service_CREATED_CARDS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                               ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                For i = 1 To MyCommand.Length - 1
                    If MyCommand(i).Length > 0 Then WriteActionLog(InitiatorAction.CardCreate, InitiatorType.Cashier,
                                                                   CIND.GUID, 0, 0, MyCommand(i), "", "")
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

#Region "obj_upload"

    ''' <summary>
    ''' MyCommand(1) is the request id and is echoed back in WAITER on success or WAITER_BAD on
    ''' failure. Without a cashier or the Administration permission, no reply is sent.
    ''' </summary>
    Friend Sub Service_UPLOAD_OBJECT2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                 ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' MyCommand(3) holds the archive as Base64 and MyCommand(2) holds the
                        ' target folder.
                        Dim it As New IO.MemoryStream(BASE64ToByteArray(MyCommand(3)))
                        it.Flush()
                        it.Position = 0
                        Dim mstr2 As New IO.MemoryStream
                        it.Flush()
                        it.Position = 0
                        Dim zz As ZipFile = ZipFile.Read(it)
                        ' The whole archive is checked before anything is extracted, so a single
                        ' bad entry means no files are written at all.
                        If Not EntriesStayInFolder(zz, MyCommand(2)) Then
                            ' The archive is disposed here because the Throw skips the Dispose
                            ' call below.
                            zz.Dispose()
                            Throw New IO.IOException("Archive entry points outside the target folder")
                        End If
                        ' Existing files with the same names are replaced without asking.
                        zz.ExtractAll(MyCommand(2), ExtractExistingFileAction.OverwriteSilently)
                        zz.Dispose()
                        zz = Nothing
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False if any entry's resolved full path lands outside the folder. An empty or
    ''' missing folder means the current directory. Example: with folder C:\data, the entry ..\x.txt
    ''' resolves to C:\x.txt, which does not start with C:\data\, so the result is False.
    ''' </summary>
    Private Function EntriesStayInFolder(ByVal zz As ZipFile, ByVal folder As String) As Boolean
        Dim baseDir As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        ' The prefix ends with a separator so that a sibling such as C:\data2\a.txt does not pass
        ' as being inside C:\data.
        Dim basePrefix As String = If(baseDir.EndsWith(IO.Path.DirectorySeparatorChar), baseDir,
                                      baseDir & IO.Path.DirectorySeparatorChar)
        ' Windows paths compare without regard to case. Other systems compare them exactly, so
        ' C:\DATA and C:\data match only on Windows.
        Dim cmp As StringComparison = If(OperatingSystem.IsWindows(), StringComparison.OrdinalIgnoreCase,
                                         StringComparison.Ordinal)
        For Each entry As ZipEntry In zz
            Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(baseDir, entry.FileName))
            ' The equality check lets an entry that resolves to the folder itself pass, for
            ' example ./ in the archive.
            If Not target.StartsWith(basePrefix, cmp) AndAlso
               Not String.Equals(target.TrimEnd(IO.Path.DirectorySeparatorChar),
                                 basePrefix.TrimEnd(IO.Path.DirectorySeparatorChar), cmp) Then
                Return False
            End If
        Next
        Return True
    End Function

    Friend Sub Service_UPLOAD_OBJECT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                 ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' Doubled separators are collapsed before the path is prepared. Any
                        ' existing file is deleted so the new upload fully replaces it.
                        MyCommand(2) = PreparePath(MyCommand(2).Replace("\\", "\").Replace("//", "/"))
                        If IO.File.Exists(MyCommand(2)) Then IO.File.Delete(MyCommand(2))
                        ' A False result from UnpackFile goes back to the terminal as WAITER_BAD
                        ' and does not raise an exception.
                        If UnpackFile(4, MyCommand, MyCommand(2)) Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        End If
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_CREATE_FOLDER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                 ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        MkDir(MyCommand(2))
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_DELETE_OBJECT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                 ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        MyCommand(2) = PreparePath(MyCommand(2).Replace("\\", "\").Replace("//", "/"))
                        ' A flag of "0" deletes a single file. Any other value deletes a directory
                        ' and everything in it.
                        If MyCommand(3) = "0" Then
                            IO.File.Delete(MyCommand(2))
                        Else
                            IO.Directory.Delete(MyCommand(2), True)
                        End If
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

#Region "sms_params"
    Friend Sub Service_SET_MASTER_TICKET_SMS_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                         ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            ' Elements 1 to 15 map to the flags in this exact order, and each must
                            ' convert with CBool. A value that fails to convert throws, and the
                            ' flags already assigned above it keep their new values.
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
                            .SMS_To_Master_UsrLogin = CBool(MyCommand(14))
                            .SMS_To_Master_UsrPass = CBool(MyCommand(15))
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_MASTER_TICKET_SMS_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                         ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim s As New StringBuilder
                        With MyParams
                            ' This order must match the order in which the SET handler reads
                            ' elements 1 to 15. Flags are sent as numbers.
                            AddArgsToString(
                                s, {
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
Int(.SMS_To_Master_OnlyToMessangers),
Int(.SMS_To_Master_UsrLogin),
Int(.SMS_To_Master_UsrPass)
}
                                )
                            SBG.Send(ConnectedTerminal, "SET_MASTER_TICKET_SMS_PARAMS", {s.ToString})
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

#Region "sms_headers"

    Friend Sub Service_SET_TICKETS_TYPE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                   ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' The work runs on a separate thread so the handler returns at once. This
                        ' handler sends no reply itself.
                        Dim wrk As Waiter_BG = New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim thrd As New Threading.Thread(AddressOf wrk.Go)
                        thrd.Start()
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_TICKETS_TYPE2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                    ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' Elements 1 to 3 are the ageing times and elements 4 to 6 are the
                        ' visibility flags, in that order.
                        MyParams.OldTicketsRemontTime = CInt(MyCommand(1))
                        MyParams.OldTicketsConnectTime = CInt(MyCommand(2))
                        MyParams.OldTicketsOtherTime = CInt(MyCommand(3))
                        MyParams.OldTicketsVisible(0) = CBool(MyCommand(4))
                        MyParams.OldTicketsVisible(1) = CBool(MyCommand(5))
                        MyParams.OldTicketsVisible(2) = CBool(MyCommand(6))
                        ' The settings are saved before they are broadcast, so other terminals
                        ' only receive values that are already stored.
                        WriteWEBConfig(True)
                        Dim s As New StringBuilder
                        ' Example: times 30, 60, 90 and flags on, off, on become six fields joined
                        ' by Chr(1), with the three times first and then the three flags.
                        s.Append(MyParams.OldTicketsRemontTime & Chr(1) &
                                 MyParams.OldTicketsConnectTime & Chr(1) &
                                 MyParams.OldTicketsOtherTime & Chr(1) &
                                 Int(MyParams.OldTicketsVisible(0)) & Chr(1) &
                                 Int(MyParams.OldTicketsVisible(1)) & Chr(1) &
                                 Int(MyParams.OldTicketsVisible(2))
                                )
                        ' Each send has its own Try so that a failing terminal does not stop the
                        ' rest. The requesting terminal is skipped because it already holds the
                        ' values.
                        For i = ConnectedTerminals.Count - 1 To 0 Step -1
                            Try
                                If ConnectedTerminals(i).TerminalGUID <> ConnectedTerminal.TerminalGUID Then
                                    SBG.Send(ConnectedTerminals(i), "SET_TICKETS_TYPE2", {s.ToString})
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

#Region "db_netflow"
    Friend Sub Service_SET_DB_NETFLOW_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                        ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim s As New StringBuilder
                        With MyParams
                            If .CleanStatTime <> Int(MyCommand(7)) Then
                                .LastFlowClean = Nothing
                            End If
                            .MySQLSrv_NetFlow = MyCommand(1)
                            .MySQL_Port_NetFlow = CInt(MyCommand(2))
                            .MySQL_Login_NetFlow = MyCommand(3)
                            .MySQL_Pass_NetFlow = MyCommand(4)
                            .MySQL_DB_Name_NetFlow = MyCommand(5)
                            .UseOhterMySQL_NetFlow = CBool(MyCommand(6))
                            .FlowCollectorTime = CInt(MyCommand(7))
                            .CleanStatTime = CInt(MyCommand(8))
                            .AutoResolveHostsInFlow = CBool(MyCommand(9))
                            .MySQL_SSL_NetFlow = CBool(MyCommand(10))
                            Try
                                ' Clearing the writer's connection object makes the next write
                                ' connect with the new server settings. The empty Catch covers the
                                ' case where no writer object exists.
                                BG_Worker.FlowWriterObj.SQLobj = Nothing
                            Catch
                            End Try
                            WriteWEBConfig(True)
                            ' The cached table list and the first-connect flag are reset so the
                            ' worker starts over against the newly configured database.
                            .FlowTables.Clear()
                            BG_Worker.FirstSQLConnect = True
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_DB_NETFLOW_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                        ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim s As New StringBuilder
                    With MyParams
                        ' The field order here is CleanStatTime and then FlowCollectorTime,
                        ' whereas the SET handler reads FlowCollectorTime at index 7 and
                        ' CleanStatTime at index 8. The password is included in the reply.
                        AddArgsToString(s, {.MySQLSrv_NetFlow, .MySQL_Port_NetFlow, .MySQL_Login_NetFlow,
                                        .MySQL_Pass_NetFlow, .MySQL_DB_Name_NetFlow, Int(.UseOhterMySQL_NetFlow),
                                        .CleanStatTime, .FlowCollectorTime, Int(.AutoResolveHostsInFlow),
                                        Int(.MySQL_SSL_NetFlow)})
                        WriteWEBConfig(True)
                        SBG.Send(ConnectedTerminal, "SET_DB_NETFLOW_PARAMS", {s.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True})
        End Try
    End Sub
#End Region

#Region "db_main_short"

    Friend Sub Service_SET_DB_PARAMS_SHORT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                      ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' Same pattern: the work is handed to a Waiter_BG on a new thread, and no
                        ' reply is sent from here.
                        Dim wrk As Waiter_BG = New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim thrd As New Threading.Thread(AddressOf wrk.Go)
                        thrd.Start()
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Module
End Namespace
