Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports Ionic.Zip

Namespace ZentaLia
''' <summary>
''' A terminal's command that runs on its own thread. Go hands MyCommand to the
''' ServiceBG_Core.Waiter_VERB handler of its verb (MyCommand(0)); the handler answers through
''' Send, usually "WAITER" or "WAITER_BAD" with the command's tag (MyCommand(1)). The object made
''' by ServiceBG.GoConector runs Go_ProcessUsersStates, the thread that sends the consoles the
''' changed state records of their clients.
''' </summary>
Friend Class Waiter_BG
    Friend ConnectedTerminal As ConnectedTerminalInfo
    Friend MyCommand As String()
    Friend Objects As Object()
    Friend Parent As ServiceBG
    ''' <summary>
    ''' Set to stop the Go_ProcessUsersStates loop.
    ''' </summary>
    Friend BreakStatesThread As Boolean = False
    ''' <summary>
    ''' Time of the last pass of Go_ProcessUsersStates; a later time holds
    ''' the next one back.
    ''' </summary>
    Friend LastSendUsersStates As Date = Now
    ''' <summary>
    ''' The file a Waiter_ handler is downloading (WC_DownloadFileCompleted unpacks it).
    ''' </summary>
    Friend LastDownloadedFile As String = ""
    Friend LastDownloadPercent As Integer = 0
    ''' <summary>
    ''' Characters of generated names: those of the settings.
    ''' </summary>
    Friend ReadOnly Property CharsToLogin As String()
        Get
            Return MyParams.CharsToLogin
        End Get
    End Property

    Public Sub New(ConnectedTerminal_ As ConnectedTerminalInfo, MyCommand_ As String(), Optional Objects_ As Object() = Nothing)
        ConnectedTerminal = ConnectedTerminal_
        MyCommand = If(MyCommand_, New String() {})
        Objects = Objects_
    End Sub

    ''' <summary>
    ''' Queues Cmd (its fields already joined by Chr(1)) for the terminal; Params, when given,
    ''' follow it. The terminal's thread sends it (ServiceBG.Send).
    ''' </summary>
    Friend Sub Send(Terminal As ConnectedTerminalInfo, Cmd As String, Optional ImmediatelySend As Boolean = False, Optional Params As String() = Nothing, Optional Tag As Object = Nothing)
        Try
            If IsNothing(Terminal) Then Exit Sub
            Dim SBG As ServiceBG = If(Parent, SVCc)
            If IsNothing(SBG) Then SBG = New ServiceBG
            SBG.Send(Terminal, Cmd, Params, ImmediatelySend)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Thread entry: runs the Waiter_VERB handler of MyCommand(0). A verb without a handler gets
    ''' WAITER_BAD when the terminal is an API client.
    ''' </summary>
    Friend Sub Go()
        Try
            If MyCommand.Length = 0 Then Exit Sub
            If Not RunHandler(GetType(ServiceBG_Core), "Waiter_" & MyCommand(0).Trim, ConnectedTerminal, Me, Parent, MyCommand) Then
                WriteToLog("[dbg] No handler for " & MyCommand(0), False)
                If Not IsNothing(ConnectedTerminal) AndAlso MyCommand.Length > 1 AndAlso ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown command: " & MyCommand(0))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the static method Name of HandlersType (the case of the verb does not matter). Each
    ''' parameter gets the argument of its type: the terminal, this waiter, the ServiceBG, the
    ''' command, the terminal's cashier; an optional one its default, a string an empty one (the
    ''' text some list handlers add to). Returns False when there is
    ''' no such method. An exception of the handler is thrown on as it is.
    ''' </summary>
    Friend Shared Function RunHandler(HandlersType As Type, Name As String, Terminal As ConnectedTerminalInfo, WBG As Waiter_BG, SBG As ServiceBG, MyCommand As String()) As Boolean
        Dim M As MethodInfo = HandlersType.GetMethod(Name, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
        If IsNothing(M) Then Return False
        Dim Pars = M.GetParameters
        Dim Args(Pars.Length - 1) As Object
        For i = 0 To Pars.Length - 1
            Dim T = Pars(i).ParameterType
            If T.IsByRef Then T = T.GetElementType
            If T Is GetType(ConnectedTerminalInfo) Then
                Args(i) = Terminal
            ElseIf T Is GetType(Waiter_BG) Then
                Args(i) = WBG
            ElseIf T Is GetType(ServiceBG) Then
                Args(i) = If(SBG, If(SVCc, New ServiceBG))
            ElseIf T Is GetType(String()) Then
                Args(i) = MyCommand
            ElseIf T Is GetType(CashierInfo) Then
                Args(i) = If(IsNothing(Terminal), Nothing, Terminal.ParentCashier)
            ElseIf Pars(i).IsOptional Then
                Args(i) = Pars(i).DefaultValue
            ElseIf T Is GetType(String) Then
                Args(i) = ""
            End If
        Next
        Try
            M.Invoke(Nothing, Args)
        Catch ex As TargetInvocationException
            If Not IsNothing(ex.InnerException) Then Throw ex.InnerException
            Throw
        End Try
        Return True
    End Function

#Region "Client lists"
    ''' <summary>
    ''' The clients the cashier may see: those of his linked tariffs and groups.
    ''' </summary>
    Friend Shared Function VisibleUsers(Source As List(Of User), CIND As CashierInfo) As List(Of User)
        Dim Res As New List(Of User)
        If IsNothing(CIND) Or IsNothing(Source) Then Return Res
        SyncLock Source
            For Each U In Source
                If IsNothing(U) Then Continue For
                If IsVisible(U, CIND) Then Res.Add(U)
            Next
        End SyncLock
        Return Res
    End Function

    ''' <summary>
    ''' The client's tariff or group is among the cashier's linked objects or the tariffs linked
    ''' through his groups (an administrator's tariffs, AddTariffToAdminCashiers), as the
    ''' console's lists take them.
    ''' </summary>
    Friend Shared Function IsVisible(U As User, CIND As CashierInfo) As Boolean
        For Each G In {U.Billing.Tarif.GUID, U.Billing.Group.GUID}
            If CIND.LinkedObjects.IndexOf(G) >= 0 Or CIND.LinkedTarifsFromGroups.IndexOf(G) >= 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The clients as XML: a RootName element holding one UserItem (SaveLoadCore.GetUSRString2)
    ''' per client.
    ''' </summary>
    Friend Shared Function GetUsersXML(Users As List(Of User), RootName As String, NeedPINFO As Boolean, IsAPI As Boolean) As Byte()
        Using MS As New MemoryStream
            Dim XW As New XmlTextWriter(MS, New UTF8Encoding(False))
            XW.WriteStartDocument()
            XW.WriteStartElement(RootName)
            For Each U In Users
                SLC.GetUSRString2(U, XW, NeedPINFO, IsAPI, False)
            Next
            XW.WriteEndElement()
            XW.WriteEndDocument()
            XW.Flush()
            Return MS.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Data packed as the console reads a list: one zip entry, as base64.
    ''' </summary>
    Friend Shared Function PackList(Data As Byte(), EntryName As String) As String
        Using MS As New MemoryStream
            Using Z As New ZipFile
                Z.AddEntry(EntryName, Data)
                Z.Save(MS)
            End Using
            Return Convert.ToBase64String(MS.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' Sends a console its client list (USERS_LIST) after the logon and the state records of its
    ''' clients, then the removed clients when the cashier may see them.
    ''' </summary>
    Friend Sub ProcessUsersStatesExt()
        Try
            If IsNothing(ConnectedTerminal) Then Exit Sub
            Dim CIND = ConnectedTerminal.ParentCashier
            If IsNothing(CIND) Then Exit Sub
            ' The lists the logon queued (tariffs, groups) go out first: Send puts a later command
            ' ahead of those queued, and the console finds a client's tariff and group as it reads him.
            Dim Till = Now.AddSeconds(30)
            Do While ConnectedTerminal.CMD_Stack.Count > 0 And Now < Till
                Thread.Sleep(50)
            Loop
            ConnectedTerminal.NowSendingUsers = True
            Try
                Dim Users = VisibleUsers(UsersArray, CIND)
                Send(ConnectedTerminal, "USERS_LIST" & Chr(1) & PackList(GetUsersXML(Users, "Users", CIND.CheckPermission(CashierPermission.ShowPersonalInfo), False), "Users.xml"))
                SendUsersStates(ConnectedTerminal)
                ConnectedTerminal.FirstUsersSended = True
                ConnectedTerminal.LastFullRefresh = Now
            Finally
                ConnectedTerminal.NowSendingUsers = False
            End Try
            If CIND.CheckPermission(CashierPermission.RemoveClients) Then
                Dim Removed = VisibleUsers(RemovedUsers, CIND)
                Send(ConnectedTerminal, "REMOVED_USERS_LIST" & Chr(1) & PackList(GetUsersXML(Removed, "RemovedUsers", CIND.CheckPermission(CashierPermission.ShowPersonalInfo), False), "RemovedUsers.xml"))
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Thread of the server (ServiceBG.GoConector): every RefreshTime milliseconds (at least one
    ''' second) each logged-on console that has its list gets the state records that changed
    ''' (SendUsersStates). LastSendUsersStates set ahead holds the next pass back. Ends when
    ''' BreakStatesThread is set.
    ''' </summary>
    Friend Sub Go_ProcessUsersStates()
        Do Until BreakStatesThread
            Try
                Dim Interval = Math.Max(1000, CDbl(MyParams.RefreshTime))
                If (Now - LastSendUsersStates).TotalMilliseconds >= Interval Then
                    LastSendUsersStates = Now
                    For i = ConnectedTerminals.Count - 1 To 0 Step -1
                        If BreakStatesThread Then Exit For
                        Dim T As ConnectedTerminalInfo = Nothing
                        Try
                            T = ConnectedTerminals(i)
                        Catch
                        End Try
                        If IsNothing(T) Then Continue For
                        If T.GoodLogin And T.FirstUsersSended And Not T.NowSendingUsers And T.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SendUsersStates(T)
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>
    ''' GET_REMOVED_USERS: the removed clients as XML (RemovedUsers/UserItem), in the WAITER reply
    ''' for an API client and as REMOVED_USERS_LIST for a console.
    ''' </summary>
    Friend Sub GetRemovedUsers()
        If IsNothing(ConnectedTerminal) Then Exit Sub
        SyncLock ConnectedTerminal.ActiveActions
            ConnectedTerminal.ActiveActions.Add(TerminalActiveActionsInfo.RemovedUsersList)
        End SyncLock
        Try
            Dim CIND = ConnectedTerminal.ParentCashier
            Dim IsAPI = ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine
            Dim Xml = GetUsersXML(VisibleUsers(RemovedUsers, CIND), "RemovedUsers", Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.ShowPersonalInfo), IsAPI)
            If IsAPI Then
                Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & Encoding.UTF8.GetString(Xml))
            Else
                Send(ConnectedTerminal, "REMOVED_USERS_LIST" & Chr(1) & PackList(Xml, "RemovedUsers.xml"))
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine And MyCommand.Length > 1 Then Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message)
        Finally
            SyncLock ConnectedTerminal.ActiveActions
                ConnectedTerminal.ActiveActions.Remove(TerminalActiveActionsInfo.RemovedUsersList)
            End SyncLock
        End Try
    End Sub
    ''' <summary>
    ''' The state record of client U (number Index in UsersArray): Kind 1 the console's full
    ''' record, 2 the API's record, 3 the console's short record (connections and traffic). The
    ''' consoles' records States_BG keeps (ActiveState.MikroExport...) are taken when it has made
    ''' them; the API's record is made as the client is now (the kept one waits for a console).
    ''' </summary>
    Friend Shared Function StateOf(U As User, Index As Integer, Kind As Integer) As String
        With U.ActiveState
            Select Case Kind
                Case 1
                    Return If(.MikroExportHash <> -1, .MikroExport, SLC2.GetUsersStates(U, Index, True, False))
                Case 2
                    Return SLC2.GetUsersStates(U, Index)
                Case Else
                    Return If(.MikroExportHash3 <> -1, .MikroExport3, SLC2.GetUsersStates3(U, Index))
            End Select
        End With
    End Function

    ''' <summary>
    ''' Sends the console the state records of its clients that changed since the last call: the
    ''' full record when it changed and the short one when that changed, the full one first
    ''' (NEW_USERS_LIST, a zipped UserStateItems XML as base64; a new client's full record leaves
    ''' his connections, login and IP to the short one). The hashes of what was sent are kept per
    ''' client number in the terminal's UsrStr (full) and UsrStr3 (short). Returns the number of
    ''' records sent.
    ''' </summary>
    Friend Function SendUsersStates(Terminal As ConnectedTerminalInfo) As Integer
        Dim CIND = Terminal.ParentCashier
        If IsNothing(CIND) Then Return 0
        Dim Users As New List(Of User)
        SyncLock UsersArray
            Users.AddRange(UsersArray)
        End SyncLock
        If Terminal.UsrStr.Length < Users.Count Then ReDim Preserve Terminal.UsrStr(Users.Count - 1)
        If Terminal.UsrStr3.Length < Users.Count Then ReDim Preserve Terminal.UsrStr3(Users.Count - 1)
        Dim Count As Integer = 0
        Using MS As New MemoryStream
            Dim XW As New XmlTextWriter(MS, New UTF8Encoding(False))
            XW.WriteStartDocument()
            XW.WriteStartElement("UserStateItems")
            For i = 0 To Users.Count - 1
                Dim U = Users(i)
                If IsNothing(U) Then Continue For
                If Not IsVisible(U, CIND) Then Continue For
                Dim Full = StateOf(U, i, 1)
                Dim ShortState = StateOf(U, i, 3)
                Dim States As New List(Of String)
                If Full.Length > 0 AndAlso Full.GetHashCode <> Terminal.UsrStr(i) Then States.Add(Full)
                If ShortState.Length > 0 AndAlso ShortState.GetHashCode <> Terminal.UsrStr3(i) Then States.Add(ShortState)
                If Full.Length > 0 Then Terminal.UsrStr(i) = Full.GetHashCode
                If ShortState.Length > 0 Then Terminal.UsrStr3(i) = ShortState.GetHashCode
                For Each State In States
                    XW.WriteStartElement("UserStateItem")
                    XW.WriteAttributeString("UserStateItem", State)
                    XW.WriteEndElement()
                    Count += 1
                Next
            Next
            XW.WriteEndElement()
            XW.WriteEndDocument()
            XW.Flush()
            If Count > 0 Then Send(Terminal, "NEW_USERS_LIST" & Chr(1) & PackList(MS.ToArray, "UserStates.xml"))
        End Using
        Return Count
    End Function

    ''' <summary>
    ''' GET_USERS of an API client (ServiceBG.GetUsersDiff): the API state records of the clients
    ''' the cashier may see, each as its UTF-8 length in six digits and the record, in the WAITER
    ''' reply with the request tag.
    ''' </summary>
    Friend Sub GetUsersDiff()
        If IsNothing(ConnectedTerminal) Then Exit Sub
        Try
            Dim CIND = ConnectedTerminal.ParentCashier
            Dim Users As New List(Of User)
            SyncLock UsersArray
                Users.AddRange(UsersArray)
            End SyncLock
            Dim SB As New StringBuilder
            For i = 0 To Users.Count - 1
                Dim U = Users(i)
                If IsNothing(U) Or IsNothing(CIND) Then Continue For
                If Not IsVisible(U, CIND) Then Continue For
                Dim State = StateOf(U, i, 2)
                If State.Length = 0 Then Continue For
                SB.Append(Encoding.UTF8.GetByteCount(State).ToString("000000")).Append(State)
            Next
            If MyCommand.Length > 1 Then Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & SB.ToString)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If MyCommand.Length > 1 Then Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message)
        Finally
            SyncLock ConnectedTerminal.ActiveActions
                ConnectedTerminal.ActiveActions.Remove(TerminalActiveActionsInfo.UsersList)
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' The API state record of one client (GET_USER, ADD_USER) in the WAITER reply with the
    ''' request tag, as UsersStates/UserState XML.
    ''' </summary>
    Friend Sub ProcessUsersStatesAPI(Terminal As ConnectedTerminalInfo, OnlyChanged As Boolean, Usr As User, UsrIndex As Integer, Tag As Object)
        Try
            If IsNothing(Terminal) Or IsNothing(Usr) Or MyCommand.Length < 2 Then Exit Sub
            Using MS As New MemoryStream
                Dim XW As New XmlTextWriter(MS, New UTF8Encoding(False))
                XW.WriteStartElement("UsersStates")
                XW.WriteStartElement("UserState")
                XW.WriteAttributeString("UserStateItem", StateOf(Usr, UsrIndex, 2))
                XW.WriteEndElement()
                XW.WriteEndElement()
                XW.Flush()
                Send(Terminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & Encoding.UTF8.GetString(MS.ToArray))
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If MyCommand.Length > 1 Then Send(Terminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message)
        End Try
    End Sub
#End Region

#Region "Downloads"
    Friend Sub WC_DownloadProgressChanged(sender As Object, e As Net.DownloadProgressChangedEventArgs)
        LastDownloadPercent = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' The download of LastDownloadedFile (INSTALL_WINACME) ended: the archive is unpacked into
    ''' the WinACME folder of the configuration and removed; the command's tag gets WAITER with 1,
    ''' or WAITER_BAD with the error.
    ''' </summary>
    Friend Sub WC_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim Tag As String = If(MyCommand.Length > 1, MyCommand(1), "")
        Try
            If Not IsNothing(e.Error) Then Throw e.Error
            Dim Dest = PreparePath(ConfPath & "\WinACME")
            Directory.CreateDirectory(Dest)
            Using Z As ZipFile = ZipFile.Read(LastDownloadedFile)
                Z.ExtractAll(Dest, ExtractExistingFileAction.OverwriteSilently)
            End Using
            File.Delete(LastDownloadedFile)
            Send(ConnectedTerminal, "WAITER" & Chr(1) & Tag & Chr(1) & "1", True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & Tag & Chr(1) & ex.Message, True)
        Finally
            If TypeOf sender Is IDisposable Then CType(sender, IDisposable).Dispose()
        End Try
    End Sub
#End Region

End Class
End Namespace
