' Handles administrative commands sent by connected terminals: comment series, turning clients
' into masters and back, adding and removing masters, network activity masters and client
' statuses, listing PPP profiles, and starting shortcuts, plus JSON serialization of stock item
' fields. Each handler receives the terminal, the ServiceBG used for replies, the split command
' array and the cashier record. Most handlers check that the cashier is present and holds the
' needed permission, then edit shared collections in MyParams or UsersArray. Instead of pushing
' changes themselves, most raise NeedToResend_* or NeedToUpdate_Params flags for other code to act
' on. Errors are logged and, for API_Engine connections, answered with WAITER_BAD carrying
' MyCommand(1) and the exception text.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Replaces the whole SeriesComment list from MyCommand(1), which holds records separated by
    ''' "/\", each a numeric series and a comment joined by "||". Example: "100||Cash/\200||Card"
    ''' yields (100,"Cash") and (200,"Card"). Requires ProcessCards permission.
    ''' </summary>
    Friend Sub Service_EDIT_SERIES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessCards) Then
                    If MyCommand.Length > 1 Then
                        Dim Series() As String = Split(MyCommand(1), "/\")
                        ' The list is cleared before parsing, so a command with no valid records
                        ' leaves it empty. If CLng fails partway through, the entries added so far
                        ' stay and the rest are lost to the catch.
                        MyParams.SeriesComment.Clear()
                        For Each SerieRec In Series
                            Dim ss() As String = Split(SerieRec, "||")
                            ' Records without "||", such as the empty piece after a trailing "/\",
                            ' are skipped. Parts after the second "||" are ignored.
                            If ss.Length > 1 Then
                                MyParams.SeriesComment.Add(New Settings.SeriesCommentInfo(CLng(ss(0)), ss(1)))
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Serializes SeriesComment in the same "series||comment/\" form that Service_EDIT_SERIES
    ''' parses, with "/\" after every record including the last, and sends it as SERIES_LIST. The
    ''' list is sent whatever CIND holds.
    ''' </summary>
    Friend Sub Service_GET_SERIES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim sbSEND As New Text.StringBuilder
            For Each rec In MyParams.SeriesComment
                sbSEND.Append(rec.Series & "||" & rec.Comment & "/\")
            Next
            SBG.Send(ConnectedTerminal, "SERIES_LIST", {sbSEND.ToString})
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' MyCommand(1) chooses between adding and removing master status, and MyCommand(2) onward are
    ''' client short GUIDs. Adding builds a MasterInfo from the client's login and personal data and
    ''' links it through Billing.MasterGUID. Removing deletes the linked master if one is found and
    ''' resets MasterGUID to 0. Needs Administration or EditClient.
    ''' </summary>
    Friend Sub Service_PROCESS_MASTERS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Or CIND.CheckPermission(CashierPermission.EditClient) = True Then
                    ' The implicit String-to-Boolean conversion accepts "True"/"False" and numeric
                    ' text, where nonzero means True. Any other text throws before any client is
                    ' touched.
                    Dim AddToMaster As Boolean = MyCommand(1)
                    For i = 2 To MyCommand.Length - 1
                        ' Non-numeric text throws here and ends the loop. Clients handled earlier
                        ' keep their changes, and NeedToResend_Masters is not raised.
                        Dim CUID As Long = CLng(MyCommand(i))
                        Dim FoundUser = FindIndexCore.FindUSRindexFromShortGUID(CUID)
                        If IsNothing(FoundUser) = False Then
                            If AddToMaster = True Then
                                ' GetRandomString is given length 14 and the digits 0 to 9, and
                                ' its result is converted implicitly to Long. A 14-digit number
                                ' fits within Long.
                                Dim MasterGUID As Long = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                FoundUser.Billing.MasterGUID = MasterGUID
                                ' The empty strings passed to the constructor are filled in by the
                                ' assignments that follow; the new GUID is passed here.
                                Dim MInfo As New Settings.MasterInfo("", "", "", "", "", MasterGUID, "", "", "", True, False, True)
                                MInfo.Login = FoundUser.Autorize.Login
                                MInfo.Password = FoundUser.Autorize.Pass
                                MInfo.Comment = FoundUser.PersonalInfo.Comments
                                ' Because this flag is set, Service_REMOVE_MASTER will later
                                ' delete this client together with the master.
                                MInfo.CreateLinkedUser = True
                                MInfo.Email = FoundUser.PersonalInfo.Mail
                                MInfo.FIO2 = FoundUser.PersonalInfo.FIO2
                                MInfo.Name = FoundUser.PersonalInfo.Name
                                MInfo.SecondName = FoundUser.PersonalInfo.SecondName
                                MInfo.ThirdName = FoundUser.PersonalInfo.ThirdName
                                MyParams.TicketsMasters.Add(MInfo)
                            Else
                                ' The lookup uses the client's current MasterGUID. If no master
                                ' matches, only the reset to 0 below takes effect.
                                Dim FoundMaster = FindIndexCore.FindMasterFromGUID(FoundUser.Billing.MasterGUID)
                                If IsNothing(FoundMaster) = False Then MyParams.TicketsMasters.Remove(FoundMaster)
                                FoundUser.Billing.MasterGUID = 0
                            End If
                            ' Runs for each found client, in both the add and the remove branch.
                            UpdateUserInREMOTE(FoundUser)
                        End If
                    Next
                    ' Raised even if none of the listed clients was found.
                    NeedToResend_Masters = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the master whose GUID is MyCommand(1), along with what it is linked to. With
    ''' CreateLinkedUser, the client carrying its GUID is removed from UsersArray and queued in
    ''' NeedToRemove_Users. With CreateLinkedCashier, the linked cashier is dropped from
    ''' CashiersList. Needs Administration.
    ''' </summary>
    Friend Sub Service_REMOVE_MASTER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim MasterIndex As Integer = -1
                        ' MyCommand(1) is passed as received. A result of -1 means no master
                        ' matched, and then nothing is removed.
                        MasterIndex = FindIndexCore.FindMasterIndexFromGUID(MyCommand(1))
                        If MasterIndex > -1 Then
                            Dim tMaster = MyParams.TicketsMasters(MasterIndex)
                            If tMaster.CreateLinkedUser = True Then
                                MyParams.DeletedMasters.Add(New Settings.DeletedMasterInfo(tMaster.GUID, tMaster.PublicName))
                                NeedToUpdate_Params = True
                                Dim FoundUser = FindIndexCore.FindUserFromMasterGUID(tMaster.GUID)
                                If IsNothing(FoundUser) = False Then
                                    ' The client leaves the in-memory array first, its short GUID
                                    ' is queued for removal, and DeInitDeletedSearchUser then
                                    ' receives it.
                                    UsersArray.Remove(FoundUser)
                                    NeedToRemove_Users.Add(FoundUser.Autorize.ShortGUID)
                                    DeInitDeletedSearchUser(FoundUser)
                                End If
                            End If
                            If tMaster.CreateLinkedCashier = True Then
                                Dim FoundCashier = FindIndexCore.FindCashierLinkedToMasterGUID(tMaster.GUID)
                                If IsNothing(FoundCashier) = False Then
                                    MyParams.CashiersList.Remove(FoundCashier)
                                    NeedToResend_Cashiers = True
                                End If
                            End If
                            ' Masters without a linked user are recorded in DeletedMasters here
                            ' instead of at the earlier branch, so each removed master is added to
                            ' that list exactly once.
                            If tMaster.CreateLinkedUser = False Then MyParams.DeletedMasters.Add(New Settings.DeletedMasterInfo(MyParams.TicketsMasters(MasterIndex).GUID, MyParams.TicketsMasters(MasterIndex).PublicName))
                            ' Removal by index comes last, after the master's GUID has been used
                            ' for the linked user and cashier lookups.
                            MyParams.TicketsMasters.RemoveAt(MasterIndex)
                            NeedToUpdate_Params = True
                        End If
                        ' Set even when the GUID matched nothing.
                        NeedToResend_Masters = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Adds or replaces a master parsed from the XML in MyCommand(1). An unknown GUID is appended,
    ''' and a known GUID replaces the stored entry at the same index. The master is then passed to
    ''' ProcessMasterCashierAndUser, the web config is written and masters are flagged for resend.
    ''' Needs Administration.
    ''' </summary>
    Friend Sub Service_ADD_MASTER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim xmlDOC As New Xml.XmlDocument
                        xmlDOC.LoadXml(MyCommand(1))
                        Dim FIO2Changed As Boolean = False
                        ' FIO2Changed is read after this call, and only when an existing master is
                        ' replaced.
                        Dim NewMaster = SLC2.GetMasterFromXML(xmlDOC.FirstChild, False, 999, FIO2Changed)
                        If IsNothing(xmlDOC) = False Then
                            Dim MasterIndex As Integer = -1
                            MasterIndex = FindIndexCore.FindMasterIndexFromGUID(NewMaster.GUID)
                            If MasterIndex < 0 Then
                                MyParams.TicketsMasters.Add(NewMaster)
                            Else
                                MyParams.TicketsMasters(MasterIndex) = NewMaster
                                If FIO2Changed = True Then
                                    ' Scans every client and every personal field, so the cost
                                    ' grows with clients times fields. Nothing is removed during
                                    ' the backward loops.
                                    For u = UsersArray.Count - 1 To 0 Step -1
                                        Dim tUser As User = UsersArray(u)
                                        For f = tUser.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                            Dim FieldInfo As User.PersonalInfo2.FieldsAndValues = tUser.PersonalInfo.Fields(f)
                                            If FieldInfo.FieldType = FieldTypeInfo.Master Then
                                                ' A Master field value is an array whose element 0
                                                ' is the master GUID and element 1 its FIO2 text.
                                                ' GetJsonForStockItem emits this same two-element
                                                ' form as "guid||name".
                                                If IsArray(FieldInfo.FieldValue) Then
                                                    If IsNumeric(FieldInfo.FieldValue(0)) Then
                                                        ' A one-element array is grown to two, keeping
                                                        ' element 0, so index 1 can be assigned below.
                                                        If FieldInfo.FieldValue.length < 2 Then
                                                            ReDim Preserve FieldInfo.FieldValue(1)
                                                        End If
                                                        ' Example: a field holding {123, "Old"}, with
                                                        ' NewMaster.GUID 123 and FIO2 "New", becomes {123,
                                                        ' "New"}. Fields naming other masters are left as
                                                        ' they are.
                                                        If FieldInfo.FieldValue(0) = NewMaster.GUID Then
                                                            FieldInfo.FieldValue(1) = NewMaster.FIO2
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            End If
                            ' Runs for new and replaced masters alike.
                            ProcessMasterCashierAndUser(NewMaster)
                            WriteWEBConfig(True)
                            NeedToResend_Masters = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Builds a flat JSON object that maps each field's FieldGUID to a string value. Values are
    ''' formatted by field type, then backslash, double quote, CR, LF and tab are escaped. Example:
    ''' a NumValue field with FieldGUID 7 whose ToString gives "1,5" produces {"7":"1.5"}. With no
    ''' fields the result is "{}". After an exception, the pairs already built are kept and the
    ''' object is still closed.
    ''' </summary>
    Friend Function GetJsonForStockItem(StockItem As Settings.StockItemInfo) As String
        Dim sbResult As New Text.StringBuilder
        Try
            For Each FV As User.PersonalInfo2.FieldsAndValues In StockItem.Fields
                Dim FieldVAL As String = ""
                Select Case FV.FieldType
                    ' Dates are written as the number from DateToBinary. A value that is not a
                    ' date is replaced by the current time rather than left empty.
                    Case FieldTypeInfo.DateValue
                        If IsDate(FV.FieldValue) Then
                            FieldVAL = CLng(DateToBinary(FV.FieldValue))
                        Else
                            FieldVAL = DateToBinary(Now)
                        End If
                    Case FieldTypeInfo.File
                        ' File values, and Master values below, are written as "first||second"
                        ' only when they are arrays of exactly two elements. Any other shape gives
                        ' an empty string.
                        If IsArray(FV.FieldValue) Then
                            If FV.FieldValue.Length = 2 Then
                                FieldVAL = FV.FieldValue(0) & "||" & FV.FieldValue(1)
                            End If
                        End If
                    Case FieldTypeInfo.Master
                        If IsArray(FV.FieldValue) Then
                            If FV.FieldValue.Length = 2 Then
                                FieldVAL = FV.FieldValue(0) & "||" & FV.FieldValue(1)
                            End If
                        End If
                    Case FieldTypeInfo.NumValue
                        ' Commas are turned into dots, so decimals are written with a dot whatever
                        ' the current culture prints.
                        FieldVAL = FV.FieldValue.ToString.Replace(",", ".")
                    Case Else
                        FieldVAL = FV.FieldValue
                End Select
                ' Backslashes are doubled first, so the backslashes added for quotes and control
                ' characters are not doubled again. Each pair ends with a comma, which is trimmed
                ' after the loop.
                sbResult.Append("""" & FV.FieldGUID & """" & ":" & """" & FieldVAL.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t") & """" & ",")
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        ' Each pair ends with a quote followed by one comma, so TrimEnd removes only the separator
        ' after the last pair.
        Return "{" & sbResult.ToString.TrimEnd(",") & "}"
    End Function
    ''' <summary>
    ''' Removes the network activity master whose GUID is MyCommand(1), if it is found. The resend
    ''' flag and the DbPref sync flag are set whether or not anything was removed. Needs
    ''' Administration.
    ''' </summary>
    Friend Sub Service_REMOVE_NET_ACTIVITY_MASTER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim FoundMaster = FindIndexCore.FindNetworkActivityMasterFromGUID(MyCommand(1))
                        If IsNothing(FoundMaster) = False Then
                            MyParams.NetActivityMasters.Remove(FoundMaster)
                        End If
                        NeedToResend_NetActivityMasters = True
                        MyParams.NeedToSync_Config_DbPref = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Parses a network activity master from the XML in MyCommand(1) and appends it only if its
    ''' GUID is new. Unlike Service_ADD_MASTER, an existing entry is not replaced, but
    ''' ProcessNetActivityMasterCashier still receives the parsed object in both cases.
    ''' </summary>
    Friend Sub Service_ADD_NET_ACTIVITY_MASTER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim xmlDOC As New Xml.XmlDocument
                        xmlDOC.LoadXml(MyCommand(1))
                        Dim NewMaster = SLC2.GetNetActivityMasterFromXML(xmlDOC.FirstChild, False)
                        If IsNothing(xmlDOC) = False Then
                            Dim FoundMaster = FindIndexCore.FindNetworkActivityMasterFromGUID(NewMaster.GUID)
                            If IsNothing(FoundMaster) Then
                                MyParams.NetActivityMasters.Add(NewMaster)
                            End If
                            ProcessNetActivityMasterCashier(NewMaster)
                            WriteWEBConfig(True)
                            NeedToResend_NetActivityMasters = True
                            MyParams.NeedToSync_Config_DbPref = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Answers only API_Engine connections, and needs Administration, ProcessTarifs or
    ''' ProcessGroups. Nothing is sent unless MyCommand has more than two parts. Gathers the
    ''' distinct non-empty PPP profile names from all ConnectParams entries, then sends
    ''' PPP_PROFILES_LIST followed by WAITER with MyCommand(1) and True.
    ''' </summary>
    Friend Sub Service_GET_PPP_PROFILES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.Administration) = True Or CIND.CheckPermission(CashierPermission.ProcessTarifs) = True Or CIND.CheckPermission(CashierPermission.ProcessGroups) = True Then
                        If MyCommand.Length > 2 Then
                            Dim sbReply As New Text.StringBuilder
                            Dim ProfilesListNIC As New List(Of String)
                            ' The scan runs from the last entry to the first, so the list order
                            ' follows where each name first appears in that reverse scan.
                            For u = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                For Each PPPp In MyParams.ConnectParams(u).PPPprofiles.ToArray
                                    If PPPp.Length > 0 Then
                                        ' IndexOf compares names case-sensitively, so names that
                                        ' differ only in case are both kept.
                                        If ProfilesListNIC.IndexOf(PPPp) < 0 Then ProfilesListNIC.Add(PPPp)
                                    End If
                                Next
                            Next
                            AddArgsToString(sbReply, ProfilesListNIC.ToArray)
                            SBG.Send(ConnectedTerminal, "PPP_PROFILES_LIST", {sbReply.ToString})
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            ' Here the error reply is sent without checking the connection type, unlike the other
            ' handlers.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Assigns the status GUID in MyCommand(1) to each client whose short GUID appears from
    ''' MyCommand(2) onward, and writes one action-log entry per client. Needs EditClient.
    ''' </summary>
    Friend Sub Service_SET_STATUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                    If MyCommand.Length > 2 Then
                        For i = 2 To MyCommand.Length - 1
                            ' Non-numeric text throws and ends the loop. Clients handled earlier
                            ' keep the new status.
                            Dim CUID As Long = CLng(MyCommand(i))
                            Dim FoundUser = FindIndexCore.FindUSRindexFromShortGUID(CUID)
                            If IsNothing(FoundUser) = False Then
                                ' The GUID is stored even if no status with that GUID exists. In
                                ' that case the log entry gets an empty status name.
                                FoundUser.ActiveState.StatusGUID = MyCommand(1)
                                Dim FoundStatus = FindIndexCore.FindStatus(MyCommand(1))
                                Dim sStatus As String = ""
                                If IsNothing(FoundStatus) = False Then
                                    sStatus = FoundStatus.StatusName
                                End If
                                WriteActionLog(InitiatorAction.ClientSetStatus, InitiatorType.Cashier, CIND.GUID, FoundUser.Autorize.ShortGUID, MyCommand(1), FoundUser.Autorize.Client, sStatus)
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the status whose GUID is MyCommand(1). Clients whose ActiveState.StatusGUID points
    ''' at it are not changed here. The resend flag is set even when nothing matched. Needs
    ''' Administration.
    ''' </summary>
    Friend Sub Service_REMOVE_STATUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim FindStatus As Integer = -1
                        FindStatus = FindIndexCore.FindStatus2(MyCommand(1))
                        If FindStatus > -1 Then
                            ' The entry is logged before RemoveAt, while its GUID and name can
                            ' still be read at FindStatus.
                            WriteActionLog(InitiatorAction.StatusRemove, InitiatorType.Cashier, CIND.GUID, MyParams.UsersStatuses(FindStatus).GUID, 0, MyParams.UsersStatuses(FindStatus).StatusName)
                            MyParams.UsersStatuses.RemoveAt(FindStatus)
                        End If
                        NeedToResend_Statuses = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Parses a status from the XML in MyCommand(1). For a known GUID, only the colour and name are
    ''' copied onto the stored object, which keeps its place and identity. Otherwise the parsed
    ''' object is appended. Each branch writes its own log entry. Needs only EditClient, whereas
    ''' removing a status needs Administration.
    ''' </summary>
    Friend Sub Service_ADD_STATUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    If MyCommand.Length > 1 Then
                        Dim xmlDOC As New Xml.XmlDocument
                        xmlDOC.LoadXml(MyCommand(1))
                        Dim NewStatus = SLC2.GetStatusFromXML(xmlDOC.FirstChild, False)
                        If IsNothing(xmlDOC) = False Then
                            Dim FindStatus = FindIndexCore.FindStatus2(NewStatus.GUID)
                            If FindStatus > -1 Then
                                MyParams.UsersStatuses(FindStatus).StatusColor = NewStatus.StatusColor
                                MyParams.UsersStatuses(FindStatus).StatusName = NewStatus.StatusName
                                WriteActionLog(InitiatorAction.StatusEdit, InitiatorType.Cashier, CIND.GUID, MyParams.UsersStatuses(FindStatus).GUID, 0, MyParams.UsersStatuses(FindStatus).StatusName)
                            Else
                                WriteActionLog(InitiatorAction.StatusAdd, InitiatorType.Cashier, CIND.GUID, NewStatus.GUID, 0, NewStatus.StatusName)
                                MyParams.UsersStatuses.Add(NewStatus)
                            End If
                            NeedToResend_Statuses = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Starts the shortcut named by MyCommand(1) for the client whose short GUID is MyCommand(2),
    ''' passing the cashier's GUID as initiator. The shortcut starts only when both lookups succeed.
    ''' Needs ActivateShortcuts.
    ''' </summary>
    Friend Sub Service_START_SHORTCUT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ActivateShortcuts) Then
                    If MyCommand.Length > 1 Then
                        'start shortcut
                        Dim FounsShortcut As Settings.ShortcutInfo = FindIndexCore.FindShortcuts(MyCommand(1))
                        If IsNothing(FounsShortcut) = False Then
                            ' A command with exactly two parts throws IndexOutOfRangeException
                            ' here and ends in the catch.
                            Dim FoundUser As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2))
                            If IsNothing(FoundUser) = False Then
                                StartShortcut(FoundUser, FounsShortcut, InitiatorType.Cashier, CIND.GUID, ConnectedTerminal)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
End Module
End Namespace
