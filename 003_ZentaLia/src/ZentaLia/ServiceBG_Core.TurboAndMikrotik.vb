' Applies cashier commands that change turbo service settings and MikroTik router connections held
' in shared program state. Each handler receives the command as a string array and acts only when
' a cashier object is present and holds the permission that handler checks. The two SET handlers
' read element 2 as the target GUID, element 3 as a field code and element 4 as the new value. The
' add/edit handler instead parses element 1 as XML. Success and failure are reported through
' SBG.Send as WAITER or WAITER_BAD, with element 1 echoed first. Rather than pushing changes out
' directly, the handlers raise NeedToResend_* flags and call the refill, config and database
' helpers.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Changes one field of a turbo service, chosen by the numeric code in MyCommand(3), and
    ''' replies with {MyCommand(1), True}. Only API_Engine terminals are served. A missing cashier
    ''' gets no reply. A cashier without ProcessServices gets the localized Strings(1125) message
    ''' formatted with its login.
    ''' </summary>
    Friend Sub Service_SET_TURBO_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessServices) Then
                        ' The turbo GUID arrives as text and is converted with CLng before the
                        ' lookup, so a non-numeric value throws and is reported by the Catch block
                        ' below.
                        Dim TI As Settings.TurboInfo = FindTurboFromGUID(CLng(MyCommand(2)))
                        If Not IsNothing(TI) Then
                            ' Int takes the integer part of the numeric field code, so a
                            ' fractional code such as 2.5 selects Case 2.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    TI.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    TI.UseScript = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    ' An unknown script GUID is not an error here: the link is set
                                    ' to 0, so sending an unmatched value clears the on-script
                                    ' link.
                                    Dim SI As ScriptInfo = FindScriptFromGUID2(MyCommand(4))
                                    TI.LinkedOnScriptGUID = If(Not IsNothing(SI), SI.GUID, 0)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    Dim SI As ScriptInfo = FindScriptFromGUID2(MyCommand(4))
                                    ' Same rule as the on-script link: no matching script stores
                                    ' 0.
                                    TI.LinkedOffScriptGUID = If(Not IsNothing(SI), SI.GUID, 0)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    TI.UseTelnet = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    Dim TCI As Settings.TelnetConnectionInfo = FindTelnetIndexFromGUID2(MyCommand(4))
                                    ' A telnet GUID with no matching connection stores 0 and still
                                    ' replies WAITER.
                                    TI.TelnetConnection = If(Not IsNothing(TCI), TCI.GUID, 0)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    TI.OnCommands = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 7
                                    TI.OffCommands = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 8
                                    TI.Enabled = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 9
                                    TI.TurboLen = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 10
                                    ' Swaps BadDecimalSeparator for GoodDecimalSeparator before
                                    ' the implicit string-to-number assignment, so "12,5" and
                                    ' "12.5" both parse under the server's decimal convention.
                                    TI.TurboProzRx = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 11
                                    TI.TurboProzTx = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 12
                                    TI.TurboType = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 13
                                    TI.TurboPause = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 14
                                    ' Cost takes the same separator normalisation as the Rx/Tx
                                    ' percentages.
                                    TI.TurboCost = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 15
                                    TI.PayTime = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' This flag sits after the Select, so it is raised even when the field
                            ' code was unknown and nothing changed.
                            NeedToResend_Cashiers = True

                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Turbo service not found!"})
                        End If
                    Else
                        ' Strings(1125) is a localized template whose {0} receives the cashier
                        ' login.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' The error reply goes only to API_Engine terminals and carries both the message and
            ' the stack trace.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Adds a MikroTik connection described by XML in MyCommand(1), or replaces the existing one
    ''' with the same GUID. Unlike the SET handlers, it checks no connection type and sends no
    ''' success reply. A missing cashier, missing permission or XML that yields no connection ends
    ''' without any message.
    ''' </summary>
    Friend Sub Service_ADD_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.ProcessMikroTik) Then
                    If MyCommand.Length > 1 Then
                        Dim MySBD As New Xml.XmlDocument
                        MySBD.LoadXml(MyCommand(1))
                        ' The connection object is built from the first node of the parsed XML.
                        ' Malformed XML makes LoadXml throw, which is handled by the outer Catch.
                        Dim TikInfo As Settings.Connection = SLC2.GetMikrotikFromXML(MySBD.FirstChild, False, 999)
                        If Not IsNothing(TikInfo) Then
                            ' A fresh flow port is taken only when the command name is
                            ' ADD_MIKROTIK. The edit branch below overwrites FlowPort with the
                            ' stored value anyway, so an existing connection keeps its port either
                            ' way.
                            If MyCommand(0) = "ADD_MIKROTIK" Then
                                TikInfo.FlowPort = GetFirstFreeFlowPort()
                            End If
                            Dim TikIND As Integer = -1
                            ' The GUID decides add versus edit. For example, an XML GUID not found
                            ' in ConnectParams (index -1) appends a new entry, while a GUID found
                            ' at index 3 replaces entry 3.
                            TikIND = FindTikIndexFromGUID(TikInfo.GUID)
                            If TikIND < 0 Then
                                ' Logs the new connection as IP:Port against the cashier's GUID
                                ' before it is stored.
                                WriteActionLog(InitiatorAction.MikroTikAdd, InitiatorType.Cashier, CIND.GUID, TikInfo.GUID, 0, TikInfo.IP & ":" & TikInfo.Port)
                                MyParams.ConnectParams.Add(TikInfo)
                                ' ReFillMikroTiks runs after the entry is appended, so it can find
                                ' the new GUID in ConnectParams.
                                ReFillMikroTiks(TikInfo.GUID, TikActionInfo.Add)
                                TikInfo.NeedToSync = True
                                Dim MyStringBuilder As New List(Of String)
                                Dim SendParams As New List(Of Object)
                                Dim AffectedIndexes As New List(Of Integer)
                                ' MakeConnectionString2 fills the list with statements for this
                                ' connection, and only the first is queued. Queue failures are
                                ' logged and swallowed, so the in-memory add stands even if
                                ' persistence fails.
                                Core_Base.NW.MakeConnectionString2(TikInfo, MyStringBuilder)
                                Try
                                    If MyStringBuilder.Count > 0 Then AddToSQLStack(MyStringBuilder(0))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            Else
                                ' Live sessions are torn down only when an address or credential
                                ' field changes. Edits to other fields leave the current
                                ' connections and their queued delayed actions alone.
                                If MyParams.ConnectParams(TikIND).IP <> TikInfo.IP Or MyParams.ConnectParams(TikIND).Port <> TikInfo.Port Or
                                MyParams.ConnectParams(TikIND).Login <> TikInfo.Login Or MyParams.ConnectParams(TikIND).Pass <> TikInfo.Pass Then
                                    ' MTikObjects is indexed with the same TikIND as
                                    ' ConnectParams, so this relies on both lists being kept in
                                    ' the same order.
                                    MyParams.MTikObjects(TikIND).MTik.Close()
                                    If Not IsNothing(MyParams.MTikObjects(TikIND).MTik.MyThread) Then MyParams.MTikObjects(TikIND).MTik.MyThread.Interrupt()
                                    MyParams.MTikObjects(TikIND).MTik2.Close()
                                    If Not IsNothing(MyParams.MTikObjects(TikIND).MTik2.MyThread) Then MyParams.MTikObjects(TikIND).MTik2.MyThread.Interrupt()
                                    MyParams.MTikObjects(TikIND).DelayedActions.Clear()
                                End If
                                ' Logged before the entry is replaced, so the record shows the
                                ' address the connection had before this edit.
                                WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.Cashier, CIND.GUID, TikInfo.GUID, 0, MyParams.ConnectParams(TikIND).IP & ":" & MyParams.ConnectParams(TikIND).Port)
                                ' Saves the existing flow port, because the incoming TikInfo
                                ' object replaces the whole entry at the assignment further down.
                                Dim FlowPort As Integer = MyParams.ConnectParams(TikIND).FlowPort
                                Dim USB_Catch As Boolean = False
                                Dim USB_MikroTik_Info As New List(Of String)
                                ' Captures the USB validation flag and USB ID list from the
                                ' matching runtime object before ReFillMikroTiks, so they can be
                                ' restored afterwards. Scanning backwards means the lowest-indexed
                                ' match is the one captured last.
                                For A = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MTikObjects As MikroTikObjects = MyParams.MTikObjects(A)
                                    Dim MyConnection As Settings.Connection = MTikObjects.MyConnection
                                    If Not IsNothing(MyConnection) Then
                                        If MyConnection.GUID = TikInfo.GUID Then
                                            USB_Catch = MyConnection.USB_Tick_Validated
                                            USB_MikroTik_Info = MTikObjects.MTik.USB_IDs
                                        End If
                                    End If
                                Next
                                MyParams.ConnectParams(TikIND) = TikInfo
                                ' Restores the saved flow port on the new object, so an edit never
                                ' changes which flow port the connection uses.
                                MyParams.ConnectParams(TikIND).FlowPort = FlowPort
                                ReFillMikroTiks(TikInfo.GUID, TikActionInfo.Edit)
                                TikInfo.NeedToSync = True
                                Dim MyStringBuilder As New List(Of String)
                                Dim SendParams As New List(Of Object)
                                Dim AffectedIndexes As New List(Of Integer)
                                Core_Base.NW.MakeConnectionString2(TikInfo, MyStringBuilder)
                                Try
                                    If MyStringBuilder.Count > 0 Then AddToSQLStack(MyStringBuilder(0))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                ' Writes the captured USB state back onto every runtime object
                                ' whose connection carries this GUID.
                                For A = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MTikObjects As MikroTikObjects = MyParams.MTikObjects(A)
                                    Dim MyConnection As Settings.Connection = MTikObjects.MyConnection
                                    If Not IsNothing(MyConnection) Then
                                        If MyConnection.GUID = TikInfo.GUID Then
                                            MyConnection.USB_Tick_Validated = USB_Catch
                                            MTikObjects.MTik.USB_IDs = USB_MikroTik_Info
                                        End If
                                    End If
                                Next
                                Try
                                    ' Lazily creates the sync state with a controller bound to
                                    ' this connection's runtime object, so the sync flags below
                                    ' always have an object to work on.
                                    If IsNothing(MyParams.MTikObjects(TikIND).MT_Sync) Then MyParams.MTikObjects(TikIND).MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MyParams.MTikObjects(TikIND))}
                                    ' A full resync is requested only when no sync is running.
                                    ' Clearing OnlyActionList drops any partial action list, so
                                    ' the next pass handles everything. A running sync is left
                                    ' untouched.
                                    If MyParams.MTikObjects(TikIND).MT_Sync.SyncStarted = False Then
                                        MyParams.MTikObjects(TikIND).MT_Sync.OnlyActionList.Clear()
                                        MyParams.MTikObjects(TikIND).NeedToSync = True
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            End If
                            ' Both the add and the edit path end here, refreshing traffic flow,
                            ' the web config and the tariff and group tables, then flagging
                            ' MikroTik and group data for resend.
                            EnableTrafficFlow()
                            WriteWEBConfig()
                            UpdTarifsInDB2()
                            UpdGroupsInDB2()
                            NeedToResend_MikroTiks = True
                            NeedToResend_Groups = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Changes one field of an existing MikroTik connection, chosen by MyCommand(3), for API_Engine
    ''' terminals whose cashier has Administration permission. Replies use the same WAITER /
    ''' WAITER_BAD scheme as the turbo handler.
    ''' </summary>
    Friend Sub Service_SET_MIKROTIK_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                        Dim TCI As Settings.Connection = FindTikIndexFromGUID2(MyCommand(2))
                        If Not IsNothing(TCI) Then
                            Select Case Int(MyCommand(3))
                                Case 0
                                    ' The new IP is trimmed and written back into the command
                                    ' array, so both the clash check and the stored value use the
                                    ' trimmed text.
                                    MyCommand(4) = MyCommand(4).Trim
                                    For a = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                        Dim M As Settings.Connection = MyParams.ConnectParams(a)
                                        ' This is a clash only if another connection has the new
                                        ' IP together with this connection's current port.
                                        If M.IP & ":" & M.Port = MyCommand(4) & ":" & TCI.Port Then
                                            If M.GUID <> TCI.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("MikroTik connection with IP '{0}' already exist!", MyCommand(4) & ":" & TCI.Port)})
                                                ' Exiting here skips the resend flag and
                                                ' CheckFlowThreads, because nothing was changed.
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    TCI.IP = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    MyCommand(4) = MyCommand(4).Trim
                                    For a = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                        Dim M As Settings.Connection = MyParams.ConnectParams(a)
                                        ' The port check mirrors the IP check: the current IP is
                                        ' paired with the trimmed new port and compared against
                                        ' every other connection.
                                        If M.IP & ":" & M.Port = TCI.IP & ":" & MyCommand(4) Then
                                            If M.GUID <> TCI.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("MikroTik connection with IP '{0}' already exist!", M.IP & ":" & MyCommand(4))})
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    ' The port is assigned from text through implicit conversion,
                                    ' so a non-numeric value throws and is reported by the Catch
                                    ' block.
                                    TCI.Port = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    TCI.Login = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    TCI.Pass = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    TCI.Enabled = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    TCI.Comment = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    TCI.ConnectionName = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' Raised even for an unknown field code. CheckFlowThreads then runs on
                            ' the updated connection list, so the flow threads reflect the new
                            ' values.
                            NeedToResend_MikroTiks = True
                            CheckFlowThreads()
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Same error path as the other handlers: the message and stack trace are sent to
            ' API_Engine terminals only.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
