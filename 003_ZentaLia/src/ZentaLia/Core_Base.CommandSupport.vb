Imports System.IO
Imports System.Net
Imports System.Text

' The server's command handlers: the field separators of their answers, the flags they read and
' set, the clients consoles have open, and the helpers of the SMS and mail readers.
Partial Module Core

#Region "Field separators of the answers"
    ''' <summary>
    ''' The separator of a command's fields (as FieldsDivider and StartParams).
    ''' </summary>
    Friend Const ZB As Char = ChrW(1)
    Friend Const BadSplitter As Char = ChrW(1)
    Friend Const BreakChar As Char = ChrW(1)
    ''' <summary>
    ''' The heads of the answers: WAITER (tag and result follow), WAITER_BAD (tag and error
    ''' follow), ALERT_BAD (message follows).
    ''' </summary>
    Friend Const ZB_OK As String = "WAITER" & ZB
    Friend Const ZB_BAD As String = "WAITER_BAD" & ZB
    Friend Const ZB_ALERT_BAD As String = "ALERT_BAD" & ZB
#End Region

#Region "Flags"
    ''' <summary>
    ''' Set when the program is leaving: the listeners take no new connection.
    ''' </summary>
    Friend GLOBAL_EXIT_INITIALIZED As Boolean
    ''' <summary>
    ''' Set while the toponyms (address components) are being updated.
    ''' </summary>
    Friend NowUpdateToponyms As Boolean
    ''' <summary>
    ''' Set while a backup is being restored.
    ''' </summary>
    Friend NowBackupRestoring As Boolean
    ''' <summary>
    ''' Set to send no mail.
    ''' </summary>
    Friend NO_MAIL As Boolean
    ''' <summary>
    ''' Lets the server's loop run the check for a virtual machine once the licence is checked.
    ''' </summary>
    Friend NEXT_STEP As Boolean = True
    ''' <summary>
    ''' Cleared when the web pages must be uploaded to the remote web server again.
    ''' </summary>
    Friend MikroREMOTECurUploaded As Boolean
    ''' <summary>
    ''' Unlocks of optional modules; locked until the licence unlocks them.
    ''' </summary>
    Friend UNLOCK_ZAJZEV As Boolean
    Friend CAN_DEMO As Boolean
    ''' <summary>
    ''' Set when the licence picture must be sent to the console.
    ''' </summary>
    Friend SendLicImg As Boolean
#End Region

#Region "Clients added or open in the consoles"
    ''' <summary>
    ''' Logins and contract numbers a console has just taken for a new client (ADD/FREE of
    ''' the console), so that the next free one is not given twice.
    ''' </summary>
    Friend RecentlyAddedLogins As New List(Of Long)
    Friend RecentlyAddedContracts As New List(Of Long)

    ''' <summary>
    ''' Notes that the console with session SessionID has client GUID open since TimeVal (Unix
    ''' time); the consoles get the list again (SET_TEMP_USERS).
    ''' </summary>
    Friend Sub AddOrUpdateRecentlyUser(GUID As Long, TimeVal As Long, SessionID As String)
        Try
            If IsNothing(RecentlyEditedUsers) Then RecentlyEditedUsers = New List(Of RecentlyUsers)
            SyncLock RecentlyEditedUsers
                Dim Found As RecentlyUsers = RecentlyEditedUsers.Find(Function(R) R.GUID = GUID And R.SessionID = SessionID)
                If IsNothing(Found) Then
                    RecentlyEditedUsers.Add(New RecentlyUsers With {.GUID = GUID, .TimeVal = TimeVal, .SessionID = SessionID})
                Else
                    Found.TimeVal = TimeVal
                End If
            End SyncLock
            NeedToResend_TempUsers = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The console with session SessionID has closed client GUID; the consoles get the list again.
    ''' </summary>
    Friend Sub RemoveRecentlyUser(GUID As Long, SessionID As String)
        Try
            If IsNothing(RecentlyEditedUsers) Then Exit Sub
            SyncLock RecentlyEditedUsers
                RecentlyEditedUsers.RemoveAll(Function(R) R.GUID = GUID And R.SessionID = SessionID)
            End SyncLock
            NeedToResend_TempUsers = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' AddArgsToString for a list of values of several types: each value as its text.
    ''' </summary>
    Friend Sub AddArgsToString(ByRef ArgsString As StringBuilder, Args As Object())
        For i As Integer = 0 To Args.Length - 1
            ArgsString.Append(CStr(Args(i)) & FieldsDivider)
        Next
    End Sub

    ''' <summary>
    ''' Frees the memory the finished work left.
    ''' </summary>
    Friend Sub CleanlUp()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' The hosts of the outside services the server has called.
    ''' </summary>
    Friend GoodURLs As New List(Of String)

    ''' <summary>
    ''' Notes the host of URL among the hosts the server calls.
    ''' </summary>
    Friend Sub AddToGoodURL(URL As String)
        Try
            If String.IsNullOrEmpty(URL) Then Exit Sub
            Dim Host As String = URL
            Dim U As Uri = Nothing
            If Uri.TryCreate(If(URL.Contains("://"), URL, "http://" & URL), UriKind.Absolute, U) Then Host = U.Host
            SyncLock GoodURLs
                If GoodURLs.IndexOf(Host) < 0 Then GoodURLs.Add(Host)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The answer of the request as text (UTF-8); writes it to the log when LogAnswer is set. A
    ''' failed request throws.
    ''' </summary>
    Friend Function ReadRequest(Req As HttpWebRequest, Optional LogAnswer As Boolean = False) As String
        Using Resp As WebResponse = Req.GetResponse()
            Using R As New StreamReader(Resp.GetResponseStream(), Encoding.UTF8)
                Dim Answer As String = R.ReadToEnd()
                If LogAnswer Then WriteToLog(Req.RequestUri.ToString & ": " & Answer, False)
                Return Answer
            End Using
        End Using
    End Function

    ''' <summary>
    ''' GET of URL with Data (name=value pairs joined by &amp;) as its query; the answer's text.
    ''' </summary>
    Friend Function GETWebRequest(URL As String, Data As String) As String
        Return POSTWebRequest(URL & If(String.IsNullOrEmpty(Data), "", If(URL.Contains("?"), "&", "?") & Data), "", Nothing, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.URLENCODE)
    End Function

    ''' <summary>
    ''' True when the text holds a Cyrillic letter (the SMS then goes as UCS-2, 70 characters a
    ''' part).
    ''' </summary>
    Friend Function CheckCyrulic(Text As String) As Boolean
        If IsNothing(Text) Then Return False
        For Each C As Char In Text
            If C >= ChrW(&H400) And C <= ChrW(&H4FF) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The bytes as hexadecimal digits (two a byte), as SQL writes them after 0x.
    ''' </summary>
    Friend Function ByteArrayToString(Bytes As Byte()) As String
        If IsNothing(Bytes) Then Return ""
        Dim SB As New StringBuilder(Bytes.Length * 2)
        For Each B In Bytes
            SB.Append(B.ToString("X2"))
        Next
        Return SB.ToString
    End Function

    ''' <summary>
    ''' Decodes a quoted-printable text (=XX bytes, soft line breaks "=" at a line's end) read as
    ''' UTF-8.
    ''' </summary>
    Friend Function DecodeQuotedPrintableString(Text As String) As String
        If IsNothing(Text) Then Return ""
        Dim Bytes As New List(Of Byte)
        Dim i As Integer = 0
        Do While i < Text.Length
            Dim C As Char = Text(i)
            If C = "="c Then
                If i + 2 < Text.Length AndAlso Text(i + 1) = ControlChars.Cr AndAlso Text(i + 2) = ControlChars.Lf Then
                    i += 3
                    Continue Do
                ElseIf i + 1 < Text.Length AndAlso (Text(i + 1) = ControlChars.Lf Or Text(i + 1) = ControlChars.Cr) Then
                    i += 2
                    Continue Do
                ElseIf i + 2 < Text.Length AndAlso Uri.IsHexDigit(Text(i + 1)) AndAlso Uri.IsHexDigit(Text(i + 2)) Then
                    Bytes.Add(Convert.ToByte(Text.Substring(i + 1, 2), 16))
                    i += 3
                    Continue Do
                End If
            End If
            Bytes.AddRange(Encoding.UTF8.GetBytes(C))
            i += 1
        Loop
        Return Encoding.UTF8.GetString(Bytes.ToArray)
    End Function

    ''' <summary>
    ''' The name of the payment system with the PaymentTypeID ID.
    ''' </summary>
    Friend Function GetPaymentNameByID(ID As Integer) As String
        Return CType(ID, Settings.PaymentTypeID).ToString
    End Function

    ''' <summary>
    ''' Uploads the file LocalPath to RemotePath over the SFTP connection, replacing a file there.
    ''' </summary>
    Friend Sub SFTP_UploadFile(Client As Renci.SshNet.SftpClient, LocalPath As String, RemotePath As String)
        Using FS As New FileStream(LocalPath, FileMode.Open, FileAccess.Read)
            Client.UploadFile(FS, RemotePath, True)
        End Using
    End Sub
#End Region

#Region "Toponyms and addresses"
    ''' <summary>
    ''' Reads the toponyms (the address parts: id, name, level, parent) from `toponyms` into
    ''' MyParams.Toponyms in the order of their ids (FindInToponymsByID searches them by halves).
    ''' SQLobj is used when given, else a connection of its own; WriteErrors lets a failed read be
    ''' logged. The list is left as it was when the table cannot be read.
    ''' </summary>
    Friend Sub ReadToponyms(Optional SQLobj As SQL = Nothing, Optional WriteErrors As Boolean = True)
        Dim OwnSQL As Boolean = IsNothing(SQLobj)
        Try
            If OwnSQL Then SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            Dim Rows = SQLobj.ReadSQLQuery("SELECT `id`,`name`,`type`,`parent` FROM `toponyms` ORDER BY `id`;", Not WriteErrors)
            If IsNothing(Rows) Then Exit Sub
            Dim L As New List(Of Settings.ToponymsClass)
            For Each R In Rows
                L.Add(New Settings.ToponymsClass(CLng(R(0)), If(IsDBNull(R(1)), "", CStr(R(1))), If(IsDBNull(R(2)), 0, CInt(R(2))), If(IsDBNull(R(3)), 0L, CLng(R(3)))))
            Next
            If IsNothing(MyParams.Toponyms) Then MyParams.Toponyms = New List(Of Settings.ToponymsClass)
            SyncLock MyParams.Toponyms
                MyParams.Toponyms.Clear()
                MyParams.Toponyms.AddRange(L)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            Try
                If OwnSQL And Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds the client's address from its AddressComponents (ids of MyParams.Toponyms, one a
    ''' level, -1 for none) and stores it: Address holds every named level from the top down,
    ''' ShortAddress the ShortAddressSize most specific ones, AddressComponentsStr the names. A
    ''' name in [ ] is left out of both; the seventh level gets the apartment prefix of the
    ''' settings. With every level at -1 both addresses are cleared. Returns the address (with
    ''' RetShortAddress, the short one).
    ''' </summary>
    Friend Function GetAddressFromComponents(Usr As User, Optional WithoutQ As Boolean = False, Optional FullAdr As Boolean = False, Optional ShortAddressSize As Integer = 3, Optional RetShortAddress As Boolean = False) As String
        Try
            Dim Comps = Usr.PersonalInfo.AddressComponents
            If Not Comps.Any(Function(C) C > -1) Then
                Usr.PersonalInfo.Address = ""
                Usr.PersonalInfo.ShortAddress = ""
                Return ""
            End If
            Dim Names(Math.Max(Comps.Length, 7) - 1) As String
            For n As Integer = 0 To Names.Length - 1
                Names(n) = ""
                If n >= Comps.Length Then Continue For
                Dim TI As Integer = If(IsNothing(MyParams.Toponyms), -1, FindIndexCore.FindInToponymsByID(Comps(n), 0, 0, MyParams.Toponyms.Count - 1))
                If TI > -1 Then Names(n) = If(n = 6 And MyParams.UseApartmentPrefix, MyParams.ApartmentPrefix & " ", "") & MyParams.Toponyms(TI).Name
            Next
            Dim Adr As String = ""
            Dim SAdr As String = ""
            Dim Counter As Integer = 0
            For n As Integer = Names.Length - 1 To 0 Step -1
                If Names(n).Length = 0 OrElse (Names(n).StartsWith("[") And Names(n).EndsWith("]")) Then Continue For
                Adr = Names(n) & If(Adr.Length > 0, ", " & Adr, "")
                If Counter < ShortAddressSize Then
                    SAdr = Names(n) & If(SAdr.Length > 0, ", " & SAdr, "")
                    Counter += 1
                End If
            Next
            Usr.PersonalInfo.Address = Adr
            Usr.PersonalInfo.ShortAddress = SAdr
            Usr.PersonalInfo.AddressComponentsStr = Names
            Return If(RetShortAddress, SAdr, Adr)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
#End Region

#Region "New clients and balances"
    ''' <summary>
    ''' The NumOfLogin-th proposal for a new client: {name, login, contract number}. The contract
    ''' is the NumOfLogin-th free one (GetFirstFreeContract). The login is that contract number
    ''' when the settings make logins of contracts (GenLoginType LoginEqContract or
    ''' LoginEqContractAndPrefix; the console adds the prefix), else LoginLenght random characters
    ''' of CharsToLogin that no client and no entry of Taken has. The name is the login.
    ''' </summary>
    Friend Function GetFirstLogin(Optional NumOfLogin As Integer = 0, Optional Taken As List(Of String) = Nothing) As String()
        Dim Res() As String = {"", "", ""}
        Try
            Dim Contract As String = GetFirstFreeContract(True, NumOfLogin)
            Dim Login As String
            If MyParams.GenLoginType = Settings.LoginTypeInfo.LoginEqContract Or MyParams.GenLoginType = Settings.LoginTypeInfo.LoginEqContractAndPrefix Then
                Login = Contract
            Else
                Do
                    Login = GetRandomString(MyParams.LoginLenght, MyParams.CharsToLogin)
                Loop While Not IsNothing(FindIndexCore.FindUSRindex2(Login)) OrElse (Not IsNothing(Taken) AndAlso Taken.Contains(Login))
            End If
            Res = {Login, Login, Contract}
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Gives the client Days days. DaysToMoney: the money of that many days of its tariff
    ''' (GetDayCost) goes to its balance (AddCash with ZeroBallance, StartOn1st, NoSendSMS);
    ''' else its tariff's fee date moves that many days on. NoDaysExit comes back True when the
    ''' tariff has no day cost to count with, ElseNoNumeric when the change failed; Add False
    ''' when nothing was given.
    ''' </summary>
    Friend Sub AddDays(Usr As User, Days As Single, DaysToMoney As Boolean, StartOn1st As Boolean, ZeroBallance As Boolean, ByRef NoDaysExit As Boolean, ByRef ElseNoNumeric As Boolean, ByRef Add As Boolean, Comment As String, Cashier As Settings.CashierInfo, NoSendSMS As Boolean)
        Try
            If IsNothing(Usr) Then Add = False : Exit Sub
            Dim Cost As Single = GetDayCost(Usr, False, True)
            If Cost <= 0 Then
                NoDaysExit = True
                Add = False
                Exit Sub
            End If
            If DaysToMoney Then
                Dim Alarm As Boolean = False
                AddCash(Usr, CDec(Math.Round(Cost * Days, 2, MidpointRounding.AwayFromZero)), ZeroBallance, StartOn1st, Comment, Alarm, Cashier, NoSendSMS)
                If Alarm Then ElseNoNumeric = True : Add = False
            Else
                SetLastFeeDate(Usr, Usr.Billing.FeeDate.AddDays(Days), False, If(IsNothing(Cashier), InitiatorType.Auto, InitiatorType.Cashier), If(IsNothing(Cashier), 0, Cashier.GUID), False, Nothing)
            End If
        Catch ex As Exception
            ElseNoNumeric = True
            Add = False
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves Sum from the balance of OldUSR to that of NewUSR (a moneys row each, the comment
    ''' naming the other client).
    ''' </summary>
    Friend Sub SendMoney(OldUSR As User, NewUSR As User, Sum As Single)
        Try
            If IsNothing(OldUSR) Or IsNothing(NewUSR) Or Sum <= 0 Then Exit Sub
            Dim Alarm As Boolean = False
            AddCash(OldUSR, -CDec(Sum), False, False, NewUSR.Autorize.Client, Alarm, Nothing, False)
            If Alarm Then Exit Sub
            AddCash(NewUSR, CDec(Sum), False, False, OldUSR.Autorize.Client, Alarm, Nothing, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Tickets and shortcuts"
    ''' <summary>
    ''' Writes a ticket (a request of a client to the technicians) to `tickets` and returns its id
    ''' as text ("-1" when it could not be written). The client is FromUsr or the client named
    ''' ClientName; the theme gives the ticket type (the three own themes 0 to 2, a type of the
    ''' settings its ID + 2); the master falls back to the default one of the client's group, then
    ''' to that of the settings. Status and Readed are the ticket's first state; NeedRefresh has the
    ''' ticket lists sent again; Files is the packed list of attached files.
    ''' </summary>
    Friend Function CreateTicket(ClientName As String, Prichina As String, TicketTheme As String, Master As Settings.MasterInfo, Creator As String, Address As String, Comment As String, Prichina2 As String, AlertTime As Date, UseAlertTime As Boolean, Readed As Boolean, Status As Integer, FromUsr As User, NeedRefresh As Boolean, Visible As Boolean, Optional Files As String = "") As String
        Dim SQLobj As SQL = Nothing
        Try
            Dim BaseUsr As User = If(FromUsr, FindIndexCore.FindUSRindex(ClientName, False, -1, False))
            Dim TicketType As Integer = New List(Of String) From {Strings(812), Strings(1057), Strings(1058)}.IndexOf(TicketTheme)
            If TicketType < 0 AndAlso Not IsNothing(MyParams.TicketsTypes) Then
                Dim TT = MyParams.TicketsTypes.Find(Function(T) T.Name = TicketTheme)
                If Not IsNothing(TT) Then TicketType = CInt(TT.ID + 2)
            End If
            If IsNothing(Master) And Not IsNothing(BaseUsr) Then Master = FindIndexCore.FindMasterFromGUID(BaseUsr.Billing.Group.DefaultMaster)
            If IsNothing(Master) Then Master = FindIndexCore.FindMasterFromGUID(MyParams.DefMasterGUID)
            If AlertTime = Nothing Then AlertTime = New Date(2000, 1, 1)
            SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            SQLobj.ExecuteSQLparams("INSERT INTO `tickets` (`user_name`,`tickettime`,`tickettext`,`ticketstatus`,`tickettype`,`ticketcomment`,`ticketmaster`,`ticketreaded`,`user_login`,`ticketcreator`,`ticketcomment2`,`closedate`,`working_address`,`filename`,`alerttime`,`use_alert_time`,`visible`) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,'2000-1-1',@p11,@p12,@p13,@p14,@p15);", False,
                                    If(IsNothing(BaseUsr), 0L, BaseUsr.Autorize.ShortGUID), Now.ToString("yyyy-MM-dd HH:mm:ss"), Prichina, Status, TicketType, Comment,
                                    If(IsNothing(Master), 0L, Master.GUID), Int(Readed), If(IsNothing(BaseUsr), "", BaseUsr.Autorize.Login), Creator, Prichina2,
                                    Address, Files, AlertTime.ToString("yyyy-MM-dd HH:mm:ss"), Int(UseAlertTime), Int(Visible))
            If SQLobj.LastInsertID < 0 Then Return "-1"
            If NeedRefresh Then NeedRefreshTickets = True
            Return CStr(SQLobj.LastInsertID)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            Try
                If Not IsNothing(SQLobj) Then SQLobj.ConnectionClose()
            Catch
            End Try
        End Try
        Return "-1"
    End Function

    ''' <summary>
    ''' CreateTicket of the console's ticket window: the master by its name (FIO), the files of
    ''' NewUsr attached, a visible ticket without an alert time.
    ''' </summary>
    Friend Function CreateTicket(ClientName As String, Prichina As String, TicketTheme As String, MasterName As String, Creator As String, Address As String, Readed As Boolean, Status As Integer, NewUsr As User, NeedRefresh As Boolean) As String
        Dim Master As Settings.MasterInfo = If(IsNothing(MyParams.TicketsMasters), Nothing, MyParams.TicketsMasters.Find(Function(M) M.FIO = MasterName))
        Dim Files As String = If(IsNothing(NewUsr), "", GenerateBASE64_2(GetFilesStr(NewUsr.PersonalInfo.UserFiles)))
        Return CreateTicket(ClientName, Prichina, TicketTheme, Master, Creator, Address, "", "", Nothing, False, Readed, Status, Nothing, NeedRefresh, True, Files)
    End Function

    ''' <summary>
    ''' Runs the shortcut (quick command) for the client: a script shortcut runs the script
    ''' LinkedObject with CLIENTEXT set to the client's login on its own thread, an HTTP one sends
    ''' its request (POST with POST_Query, else GET), a shell one on the server runs Command.
    ''' The run is written to the action log.
    ''' </summary>
    Friend Sub StartShortcut(Usr As User, Shortcut As Settings.ShortcutInfo, Initiator As InitiatorType, InitiatorGUID As Long, Terminal As Settings.ConnectedTerminalInfo)
        Try
            If IsNothing(Usr) Or IsNothing(Shortcut) Then Exit Sub
            Select Case Shortcut.ShortcutType
                Case Settings.ShortcutInfo.ShortcutTypeInfo.ScriptExecute
                    Dim ScriptInd As Integer = FindIndexCore.FindScriptFromGUID(Shortcut.LinkedObject)
                    If ScriptInd < 0 Then Exit Sub
                    Dim Script = MyParams.ScriptsList(ScriptInd)
                    Dim SE As New ScriptEngine(Script.Text.Replace(ControlChars.Lf, ";"), Script.GUID, Nothing, Terminal)
                    SE.Variables.Add(New VariablesInfo("CLIENTEXT", Usr.Autorize.Login))
                    SE.NoScanVariables = True
                    WriteActionLog(InitiatorAction.ScriptExecuted, Initiator, InitiatorGUID, Script.GUID, Usr.Autorize.ShortGUID, Script.Name, Shortcut.Name, "")
                    Dim th As New Threading.Thread(AddressOf SE.GO_Sub)
                    th.Start()
                Case Settings.ShortcutInfo.ShortcutTypeInfo.HTTP_Command
                    Dim Headers As New List(Of String)
                    For Each H In Shortcut.HTTP_Headers
                        Headers.Add(H.Name)
                        Headers.Add(H.Value)
                    Next
                    Dim Cred As NetworkCredential = If(Shortcut.UseBasicAuth, New NetworkCredential(Shortcut.HTTP_Basic_Login, Shortcut.HTTP_Basic_Password), Nothing)
                    Dim Job As New BG_WEB_Reques(Shortcut.Command, Shortcut.POST_Query, Headers.ToArray, If(Shortcut.POST_Query.Length > 0, WEB_Request_Action.rPOST, WEB_Request_Action.rGET), Shortcut.Content)
                    If Not IsNothing(Cred) Then Job.Credentials = Cred
                    Job.UserAgent = Shortcut.UserAgent
                    Dim th As New Threading.Thread(AddressOf Job.Go)
                    th.Start()
                Case Settings.ShortcutInfo.ShortcutTypeInfo.ShellCommandOnServer
                    Shell(Shortcut.Command, AppWinStyle.Hide, False)
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Backups"
    ''' <summary>
    ''' Loads the clients of the restored settings file ClientsXML into the running server; with
    ''' RestoreConfig the settings of that file as well (the router threads are stopped first, as
    ''' reading the connections starts them anew). CIND is the cashier who asked for it.
    ''' </summary>
    Friend Sub StartRestore(ClientsXML As String, RestoreConfig As Boolean, CIND As Settings.CashierInfo)
        Try
            If RestoreConfig Then
                StopAllTikThreads()
                SLC.ReadCFG(ClientsXML, False, Nothing, True, False, False, False, CIND)
            Else
                SLC.ReadCFG(ClientsXML, False, New List(Of ImportOptions) From {ImportOptions.Clients}, True, False, False, False, CIND)
            End If
            ' Kept at once: the restored clients go to the new users_list, the rest to the configuration.
            SLC.SaveCFG(True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Enums"
    ''' <summary>
    ''' The detail of a traffic limit a console edits: a day's or a month's limit.
    ''' </summary>
    Friend Enum TypeOfDetail
        Day = 0
        Month = 1
    End Enum

    ''' <summary>
    ''' Named indexes of the message table Strings.
    ''' </summary>
    Friend Enum StringsID
        Cashier_0_dont_have_permission_for_change_client_ballance = 1125
    End Enum
#End Region

End Module
