' Maintains one TCP session to a router's API for a single configured connection and speaks the
' API's length-prefixed word protocol over it. A session starts in one of two ways.
' ConnectToMikroTik walks candidate addresses and may switch the API service on over telnet.
' ConnectToMikroTikAsync starts a BeginConnect whose ReceiveCallback chains through the resolved
' addresses and then calls Login. Login picks one of two login styles and, for the first
' connection, checks the account's rights and gathers version, licence, clock, USB and job data
' through Send, Read and ReadToEnd. Stream writes and reads are serialised through NetworkLock,
' and the last good address, host list and address index live in the parent's StateObj so both
' connect paths reuse them.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Namespace ZentaLia
    Partial Friend Class MikroTik
        ''' <summary>
        ''' Holds a parsed version: major and minor numbers, a combined integer and the raw text.
        ''' Ver_INT is major times 100 plus minor, so 6 and 48 give 648 and 7 and 1 give 701. Login
        ''' passes -1 for any part that is not numeric, so an unparsed version gives -101.
        ''' </summary>
        Public Class VerInfo
            ''' <summary>
            ''' The initial 6 and -1 hold only until the single constructor runs, and it overwrites
            ''' both.
            ''' </summary>
            Friend ReadOnly MajorVer As Integer = 6
            Friend ReadOnly MinorVer As Integer = -1
            Friend Ver_INT As Integer = 0
            Friend VerSTR As String = ""
            Public Sub New(_MajorVer As Integer, _MinorVer As Integer, _VerSTR As String)
                MajorVer = _MajorVer
                MinorVer = _MinorVer
                Ver_INT = _MajorVer * 100 + _MinorVer
                VerSTR = _VerSTR
            End Sub
        End Class
        ''' <summary>
        ''' Set to True by ReceiveCallback once an asynchronous connect succeeds. It gates the
        ''' duplicate-address check, the rights check, the information gathering in Login, the
        ''' telnet retry and the PrevGoodIPind increments that move the next synchronous attempt to
        ''' another configured address.
        ''' </summary>
        Friend IamaFirstTik As Boolean
        Dim tcpCon As TcpClient
        Private MY_IP As String = ""
        ''' <summary>
        ''' Port -1 in the settings stands for 8728 in the synchronous connect path and in the
        ''' duplicate check.
        ''' </summary>
        Private MY_PORT As Integer = 8728
        ''' <summary>
        ''' Stamped at the start of every Read, before any byte arrives, so it marks the last read
        ''' attempt rather than the last byte received.
        ''' </summary>
        Friend Property LastDataRecieved As Date = Now
        ''' <summary>
        ''' In seconds; Read multiplies by 1000 for the stream's ReadTimeout in milliseconds, so a
        ''' read blocked for 30 s fails and the error path in Read drops the socket.
        ''' </summary>
        Private ReadTimeout As Single = 30
        Friend Tag As Object = Nothing
        ''' <summary>
        ''' Only ever assigned 0 here: by _Close, the socket-error path of the connect, failed sends
        ''' and a successful login.
        ''' </summary>
        Friend TickAfterConnection As Long = 0
        ''' <summary>
        ''' USB_IDs and USB_IDs_Names are filled together in Login, so index i of each belongs to
        ''' the same device: its serial number and its vendor.
        ''' </summary>
        Friend USB_IDs As New List(Of String)
        Friend USB_IDs_Names As New List(Of String)
        Friend TikID As String = ""
        Friend ErrText As String = "" 'Последняя ошибка тика
        Friend MyVer As String = "" 'версия тика
        Friend MyThread As Thread 'поток синхронизации тика
        Dim _ConnectID As String = ""
        ''' <summary>
        ''' Log prefix of the form host:port in lower case, so "HOST:8728" becomes "host:8728". It
        ''' is rebuilt after each synchronous connect and in ReceiveCallback from the connection's
        ''' IP setting.
        ''' </summary>
        Friend Property ConnectID() As String
            Get
                Return _ConnectID
            End Get
            Set(ByVal NewVal As String)
                _ConnectID = NewVal
            End Set
        End Property
        ''' <summary>
        ''' Set by a failed rights check in Login and cleared by every successful login.
        ''' </summary>
        Friend RedAlert As Boolean = False
        Friend CPU As Integer = 1
        ''' <summary>
        ''' Key passed to FindTikIndexFromGUID; the index it gives is used both in
        ''' MyParams.ConnectParams and in MyParams.MTikObjects.
        ''' </summary>
        Friend ParentGUID As Long = 0
        Dim _ParentConnection As Settings.Connection = Nothing
        ''' <summary>
        ''' Looked up once and then cached, so later replacement of the entry in ConnectParams is
        ''' not seen; a failed lookup is retried on every access.
        ''' </summary>
        Friend ReadOnly Property ParentConnection As Settings.Connection
            Get
                If IsNothing(_ParentConnection) Then
                    Dim TikIndex As Integer = -1
                    TikIndex = FindTikIndexFromGUID(ParentGUID)
                    If TikIndex > -1 Then _ParentConnection = MyParams.ConnectParams(TikIndex)
                End If
                Return _ParentConnection
            End Get
        End Property
        ''' <summary>
        ''' Stays Nothing until the first Login that reads system resources. After that Login
        ''' replaces it only when the version text splits into at least two parts.
        ''' </summary>
        Friend Ver As VerInfo
        ''' <summary>
        ''' Last software ID read from the licence. It starts empty, so the first read always counts
        ''' as a change, but a resync is requested only once FirstSyncStatesEnded is set.
        ''' </summary>
        Friend PrevSerial As String = ""

        ''' <summary>
        ''' Built by ConnectToMikroTikAsync and handed by reference to StateObj.HostsToConnect, so
        ''' clearing it also empties the state's list until a new one is assigned. Its Count also
        ''' sets the asynchronous back-off.
        ''' </summary>
        Friend HostsToConnect2 As New List(Of String)
        ''' <summary>
        ''' Starts at Date.MinValue so the first asynchronous connect is not throttled; Login sets
        ''' it to Now as well, which holds off the next asynchronous attempt.
        ''' </summary>
        Friend LastAsyncConnectTime As Date = Date.MinValue
        ''' <summary>
        ''' TcpClient.Connected reports the state as of the last socket operation, not a live probe,
        ''' so a dropped peer shows up only after a read or write fails.
        ''' </summary>
        Friend ReadOnly Property Connected As Boolean
            Get
                Try
                    If Not IsNothing(tcpCon) Then Return tcpCon.Connected
                Catch ex As Exception
                End Try
                Return False
            End Get
        End Property
        ''' <summary>
        ''' True when bytes are already buffered on the socket, so a caller can poll without
        ''' blocking inside Read.
        ''' </summary>
        Friend ReadOnly Property IsDataAvailable As Boolean
            Get
                If Not IsNothing(tcpCon) Then Return tcpCon.Available > 0
                Return False
            End Get
        End Property
        ''' <summary>
        ''' When set, Login on the first connection skips the information gathering unless
        ''' GetDevices is passed.
        ''' </summary>
        Friend OnlyTestConnect As Boolean = False
        Dim _LogedIn As Boolean = False
        ''' <summary>
        ''' Stores the login flag; the LogedIn property combines it with the socket state.
        ''' </summary>
        Public Sub SetLogedIN(ByVal NewValue As Boolean)
            Try
                If NewValue <> _LogedIn Then
                    Try
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
                _LogedIn = NewValue
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Cleared at the start of every Login and set, with RedAlert, when the rights check fails.
        ''' </summary>
        Friend BadPriv As Boolean = False
        ''' <summary>
        ''' Reset each time Login reads USB devices again, and set when the clock reply lacks a
        ''' time= field.
        ''' </summary>
        Friend StrangeTIK As Boolean = False
        Friend Uptime As Integer = 0
        Friend SoftID As String = "" 'Серийный номер софта на тике
        Friend SectorWritesSinceReboot As Long = 0
        ''' <summary>
        ''' 1 makes Login try the plain login first, 0 the challenge login; Login copies it from
        ''' ParentConnection.ApiVer and writes the working style back.
        ''' </summary>
        Private ApiVer As Integer = 1
        ''' <summary>
        ''' True only while the flag is set and the client also reports Connected, so a closed
        ''' socket reads as logged out even if the flag is still set.
        ''' </summary>
        Friend ReadOnly Property LogedIn As Boolean
            Get
                Dim ConState As Boolean = False
                If Not IsNothing(tcpCon) Then ConState = tcpCon.Connected
                Return _LogedIn And ConState
            End Get
        End Property
        ''' <summary>
        ''' Built on the shared DevEngine; Login uses it only for the GetDBG(3) check that gates the
        ''' USB and router-ID block.
        ''' </summary>
        Private MyDevInfoCore As New DevInfoCore(DevEngine)

        ''' <summary>
        ''' Resolved on every access, unlike ParentConnection, and Nothing when the GUID is unknown
        ''' or its index lies beyond MTikObjects.
        ''' </summary>
        Friend ReadOnly Property ParentMTikObject As MikroTikObjects
            Get
                Dim TikIndex As Integer = -1
                TikIndex = FindTikIndexFromGUID(ParentGUID)
                If TikIndex > -1 Then
                    If TikIndex > -1 And TikIndex < MyParams.MTikObjects.Count Then
                        Return MyParams.MTikObjects(TikIndex)
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Index of this router in MyParams.ConnectParams; the code here treats values below 0 as
        ''' not found.
        ''' </summary>
        Friend ReadOnly Property GetTikInd As Integer
            Get
                Return FindTikIndexFromGUID(ParentGUID)
            End Get
        End Property
        ''' <summary>
        ''' Connects synchronously to IP and Port, trying each candidate address until one accepts.
        ''' Text that CheckIP rejects as an address is taken as a host name and resolved, and the
        ''' address equal to StateObj.LastGoodIP is moved to the front so the last working one is
        ''' tried first. Resolved addresses are kept only when ParentMTikObject exists.
        ''' </summary>
        Friend Function ConnectToMikroTik(IP As String, Port As Integer)
            Try
                Dim format As Drawing.Color = CheckIP(IP, True, -1, -1, False, -1, True)
                Dim List_ips As New List(Of String)
                If format = Bad_Data_Color Then
                    Try
                        Dim host As IPHostEntry = Dns.GetHostEntry(IP)
                        For Each addr As IPAddress In host.AddressList
                            If Not IsNothing(ParentMTikObject) Then
                                If ParentMTikObject.StateObj.LastGoodIP = addr.ToString Then
                                    List_ips.Insert(0, addr.ToString)
                                Else
                                    List_ips.Add(addr.ToString)
                                End If
                            End If
                        Next
                    Catch exDNS As Exception
                        ErrorToLog(exDNS, "", False, False, False)
                        ' On a DNS failure the raw text is tried as it stands, so the TcpClient
                        ' reports the error.
                        List_ips.Add(IP)
                    End Try
                Else
                    List_ips.Add(IP)
                End If
                Dim TestErrorMSG As String = ""
                ' With nothing resolved, only the part before the first semicolon is tried;
                ' "hostA;hostB" tries hostA.
                If List_ips.Count = 0 Then List_ips.Add(IP.Split(";"c)(0))
                For i = 0 To List_ips.Count - 1
                    Try
                        If List_ips(i).Length > 0 Then
                            ' Any previous client is closed before a fresh one is created for this
                            ' address. The timeouts are in milliseconds and govern later reads and
                            ' writes, not Connect itself.
                            If Not IsNothing(tcpCon) Then tcpCon.Close()
                            tcpCon = New Net.Sockets.TcpClient
                            tcpCon.ReceiveTimeout = 5555 'Read data time-out
                            tcpCon.SendTimeout = 7777 'Sending a time-out
                            tcpCon.Connect(List_ips(i), Port)
                            If tcpCon.Connected Then
                                If Not IsNothing(ParentMTikObject) Then ParentMTikObject.StateObj.LastGoodIP = List_ips(i)
                                GoTo TcpConnected
                            End If
                        End If
                    Catch exTCP As Exception
                        ErrorToLog(exTCP, "[" & ConnectID & " / " & List_ips(i) & "] ", True, False, False)
                        TestErrorMSG = exTCP.Message
                    End Try
                Next
                WriteToLog("[" & ConnectID & "] " & TestErrorMSG, True)
TcpConnected:
                ' MY_IP keeps the text as given, whether a name or a list, not the address that
                ' answered; that address is kept in StateObj.LastGoodIP.
                MY_IP = IP
                MY_PORT = Port
                ConnectID = (MY_IP & ":" & MY_PORT).ToLower
                Return True
            Catch ex As Exception
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
                ErrText = ex.Message
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Starts a non-blocking connect that ReceiveCallback continues. A start time lying in the
        ''' future is reset to now, then the method returns unless at least 80 seconds, and also 15
        ''' seconds per host of the previous attempt, have passed. With 8 hosts last time the wait
        ''' is 120 s; with 4 hosts it is 60 s, so the 80 s floor applies.
        ''' </summary>
        Friend Sub ConnectToMikroTikAsync(IP As String, Port As Integer)
            Try
                If (LastAsyncConnectTime - Now).TotalSeconds > 0 Then LastAsyncConnectTime = Now
                Dim Recon_timeout As Integer = 60
                Dim NoWait_timeout As Integer = 60
                If MyParams.ConnectParams.Count > 25 And MyParams.ConnectParams.Count <= 50 Then
                    NoWait_timeout = 120
                ElseIf MyParams.ConnectParams.Count > 50 And MyParams.ConnectParams.Count <= 100 Then
                    NoWait_timeout = 180
                ElseIf MyParams.ConnectParams.Count > 100 Then
                    NoWait_timeout = 240
                End If
                If (Now - LastAsyncConnectTime).TotalSeconds < 80 Then Exit Sub
                Recon_timeout = HostsToConnect2.Count * 15
                If (Now - LastAsyncConnectTime).TotalSeconds < Recon_timeout Then Exit Sub
                LastAsyncConnectTime = Now
                ' HostsToConnect2 is the same list object as the state's HostsToConnect from the
                ' previous call, so this Clear empties that list too before it is refilled.
                HostsToConnect2.Clear()
                Dim format As Drawing.Color = CheckIP(IP, True, -1, -1, False, -1, True)
                If format = Bad_Data_Color Then  'Это не IP адрес, а URL
                    ' Unlike the synchronous path, a DNS failure or a missing ParentMTikObject
                    ' here goes straight to the handler below without any connect.
                    Dim host As IPHostEntry = Dns.GetHostEntry(IP)
                    For Each addr As IPAddress In host.AddressList
                        If ParentMTikObject.StateObj.LastGoodIP = addr.ToString Then
                            HostsToConnect2.Insert(0, addr.ToString)
                        Else
                            HostsToConnect2.Add(addr.ToString)
                        End If
                    Next
                Else
                    HostsToConnect2.Add(IP)
                End If
                If Not IsNothing(tcpCon) Then tcpCon.Close()
                tcpCon = New Net.Sockets.TcpClient
                MY_IP = IP
                MY_PORT = Port
                Dim callback As AsyncCallback = AddressOf ReceiveCallback
                ' The state object carries the host list, current index and port so
                ' ReceiveCallback can move on to the next address; index 0 matches the host passed
                ' to BeginConnect.
                ParentMTikObject.StateObj.LastAsyncIPindex = 0
                ParentMTikObject.StateObj.HostsToConnect = HostsToConnect2
                ParentMTikObject.StateObj.LastPort = Port
                tcpCon.ReceiveTimeout = 5555 'Read data time-out
                tcpCon.SendTimeout = 7777 'Sending a time-out

                ' If resolution gave no addresses, HostsToConnect2(0) throws and the handler below
                ' runs.
                tcpCon.BeginConnect(HostsToConnect2(0), Port, callback, ParentMTikObject.StateObj)
            Catch ex As Exception
                ' On failure the parent connection is marked Inited. For the first connection
                ' PrevGoodIPind is also advanced, so the synchronous path starts from the next
                ' configured address.
                Try
                    Try
                        If Not IsNothing(ParentConnection) Then ParentConnection.Inited = True
                    Catch exx As Exception
                    End Try
                    If IamaFirstTik Then ParentConnection.PrevGoodIPind += 1
                Catch exx As Exception

                End Try
                ErrorToLog(ex, If(ConnectID.Length > 0, "[" & ConnectID & "] ", ""), True, False, False)
                ErrText = ex.Message
            End Try
        End Sub
        ''' <summary>
        ''' Removes this router's GUID from each user's last-activity record, walking UsersArray
        ''' from the end.
        ''' </summary>
        Friend Sub ResetConnected()
            Try
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim MyUser = UsersArray(i)
                    MyUser.ActiveState.RemoveLastActivityTik(ParentGUID)
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Completion handler for each BeginConnect started here and in ConnectToMikroTikAsync. On
        ''' success it records the answering address, marks this as the first connection and logs
        ''' in, closing on failure. Otherwise it either starts BeginConnect for the next address
        ''' with itself as callback, forming a chain through state.HostsToConnect, or, after the
        ''' last address, logs the connect error and marks the connection Inited.
        ''' </summary>
        Friend Sub ReceiveCallback(ByVal ar As IAsyncResult)
            Try
                Dim state As MT_Connect_Info = ar.AsyncState
                Dim CurMT As MikroTikObjects = state.MT_Obj
                Dim curCon As Settings.Connection = CurMT.MyConnection
                If IsNothing(curCon) Then Exit Sub
                ' Set on every completion, whether or not the connect worked.
                curCon.FirstErrorDetected = True
                ConnectID = (curCon.IP & ":" & MY_PORT).ToLower
                If IsNothing(tcpCon) Then Exit Sub
                If tcpCon.Connected Then
                    Try
                        ParentMTikObject.StateObj.LastGoodIP = state.HostsToConnect(state.LastAsyncIPindex)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                        Try
                            If IamaFirstTik Then ParentConnection.PrevGoodIPind += 1
                        Catch exx As Exception

                        End Try
                    End Try
                    ' Set before Login so that Login runs its rights check and information
                    ' gathering for this connection.
                    IamaFirstTik = True
                    If Not Login(curCon.Login, curCon.Pass) Then
                        ' The generic message is used only when Login left no text of at least 3
                        ' characters.
                        If CurMT.MTik.ErrText.Length < 3 Then CurMT.MTik.ErrText = "[" & ConnectID & "] " & Strings(1210)
                        CurMT.MTik.Close()
                        Try
                            If IamaFirstTik Then ParentConnection.PrevGoodIPind += 1
                        Catch exx As Exception

                        End Try
                        Try
                            If Not IsNothing(curCon) Then curCon.Inited = True
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    Try
                        ' The last address failed. The socket error is taken from the async
                        ' result's non-public Result property by reflection, since EndConnect is
                        ' not called on this branch; if no such property exists nothing is logged.
                        If state.LastAsyncIPindex >= state.HostsToConnect.Count - 1 Then
                            Dim exResult As Exception = Nothing
                            Dim exType As Type = ar.GetType
                            Dim propInfoList() As PropertyInfo = exType.GetProperties(BindingFlags.Instance Or BindingFlags.NonPublic)
                            For Each propInfo As PropertyInfo In propInfoList
                                If Not IsNothing(propInfo.Name) Then
                                    If propInfo.Name = "Result" Then
                                        exResult = propInfo.GetValue(ar, Nothing)
                                    End If
                                End If
                            Next
                            If Not IsNothing(exResult) Then
                                WriteToLog("[" & ConnectID & "] " & exResult.Message, False)
                            End If
                            Try
                                If Not IsNothing(curCon) Then curCon.Inited = True
                                If IamaFirstTik Then ParentConnection.PrevGoodIPind += 1
                            Catch exx As Exception
                            End Try
                        Else
                            ' Not the last address: the index moves on, EndConnect completes the
                            ' failed attempt and its exception is ignored, and the next attempt
                            ' starts with the same state and callback.
                            state.LastAsyncIPindex += 1
                            Dim callback As AsyncCallback = AddressOf ReceiveCallback
                            Try
                                tcpCon.EndConnect(ar)
                            Catch ex As Exception
                            End Try

                            If state.LastAsyncIPindex < state.HostsToConnect.Count Then Me.tcpCon.BeginConnect(state.HostsToConnect(state.LastAsyncIPindex), state.LastPort, callback, state)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            Catch ex As Exception
                ' An unexpected error ends the chain: for the first connection the address index
                ' moves on, and the message is kept in ErrText.
                Try
                    If IamaFirstTik Then ParentConnection.PrevGoodIPind += 1
                Catch exx As Exception

                End Try
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
                ErrText = ex.Message
            End Try
        End Sub
        ''' <summary>
        ''' Synchronous connect for the main session. It returns the TcpClient, or Nothing when
        ''' there are no settings, the address is empty, the connection is disabled and Forced is
        ''' False, a duplicate is found, or a socket error ends the attempt. The address comes from
        ''' ConnectionArray at PrevGoodIPind, wrapped to 0 when out of range. The loop repeats only
        ''' after the API service was switched on over telnet.
        ''' </summary>
        Friend Function ConnectToMikroTik(Optional Forced As Boolean = False) As TcpClient
            If IsNothing(MyParams.ConnectParams) Then Return Nothing
            If MyParams.ConnectParams.Count = 0 Then Return Nothing
            Dim _current_tik_ind As Integer = 0
            Try
                _current_tik_ind = ParentConnection.PrevGoodIPind
                If _current_tik_ind > ParentConnection.ConnectionArray.Count - 1 Then _current_tik_ind = 0
            Catch ex As Exception
            End Try

            ' The chosen entry is trimmed of spaces; without an address array the single IP
            ' setting is used.
            MY_IP = If(Not IsNothing(ParentConnection.ConnectionArray), ParentConnection.ConnectionArray(_current_tik_ind).Trim(" "c), ParentConnection.IP)
            MY_PORT = ParentConnection.Port
            Dim NeedTryAgain As Boolean = True
            While True
                Try
                    If MY_IP.Length = 0 Then
                        Return Nothing
                    Else
                        If Not Forced Then
                            If Not ParentConnection.Enabled Then Return Nothing
                        End If
                        ' Only the first resolved address feeds the duplicate check below; the
                        ' connect itself uses the state's host list.
                        Dim format As Drawing.Color = CheckIP(MY_IP, True, -1, -1, False, -1, True)
                        Dim test_ip As String = MY_IP
                        If format = Bad_Data_Color Then  'Это не IP адрес, а URL
                            Dim host As IPHostEntry = Dns.GetHostEntry(MY_IP)
                            If host.AddressList.Length > 0 Then test_ip = host.AddressList(0).ToString
                        End If

                        ' Any previous client and its stream are closed, and the login flag is
                        ' cleared, before the new session begins.
                        Try
                            If Not IsNothing(tcpCon) Then
                                Try
                                    Try
                                        tcpCon.GetStream.Close()
                                    Catch ex As Exception
                                    End Try
                                    tcpCon.Close()
                                Catch ex As Exception
                                End Try
                                Try
                                    tcpCon = Nothing
                                Catch ex As Exception
                                End Try
                                SetLogedIN(False)
                            End If
                        Catch ex As Exception
                        End Try
                        ' For the first connection, every other enabled connection is compared by
                        ' resolved address and port, with port -1 read as 8728. If this entry is
                        ' on port -1 and another entry resolves to the same address on 8728, both
                        ' give address:8728. The other entry is then disabled, administrators on
                        ' remote terminals get an alert, the clash is logged and Nothing is
                        ' returned.
                        If IamaFirstTik Then
                            Dim NewTik As String = ""
                            NewTik = test_ip & If(MY_PORT = -1, ":" & 8728, ":" & MY_PORT)
                            For x = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                Dim tmpCon As Settings.Connection = MyParams.ConnectParams(x)
                                If tmpCon.GUID <> ParentConnection.GUID And tmpCon.Enabled Then
                                    ' The other entry is checked at the same array position as
                                    ' this one when it has that many addresses, otherwise at its
                                    ' first.
                                    Dim tmpInd As Integer = If(_current_tik_ind < tmpCon.ConnectionArray.Count, _current_tik_ind, 0)
                                    Dim format2 As Drawing.Color = CheckIP(tmpCon.ConnectionArray(tmpInd), True, -1, -1, False, -1, True)
                                    Dim test_ipx As String = tmpCon.ConnectionArray(tmpInd)
                                    If format2 = Bad_Data_Color Then  'Это не IP адрес, а URL
                                        Dim host As IPHostEntry = Dns.GetHostEntry(test_ipx)
                                        If host.AddressList.Length > 0 Then test_ipx = host.AddressList(0).ToString
                                    End If
                                    Dim TestedTik As String = ""
                                    TestedTik = test_ipx & If(tmpCon.Port = -1, ":" & 8728, ":" & tmpCon.Port)
                                    If TestedTik = NewTik Then
                                        tmpCon.Enabled = False
                                        Try
                                            If Not IsNothing(SVCc) Then
                                                ' Alerts go only to terminals connected as
                                                ' MikroREMOTE whose cashier has the Administration
                                                ' permission, and only while SVCc is set; each is
                                                ' queued on that terminal's CMD_Stack.
                                                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                                                    If ConnectedTerminals(i).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                                                        Dim MyMCashier = FindCashierIndexFromGUID(ConnectedTerminals(i).ParentCashierGUID)
                                                        If Not IsNothing(MyMCashier) Then
                                                            If MyMCashier.CheckPermission(CashierPermission.Administration) Then
                                                                Dim NewCMD As New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & Chr(1) & String.Format(Strings(1192), "'" & NewTik & If(ParentConnection.Comment.Trim.Length > 0, " - " & ParentConnection.Comment, "") & "'", "'" & TestedTik & If(tmpCon.Comment.Trim.Length > 0, " - " & tmpCon.Comment, "") & "'"), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                                                If Not IsNothing(NewCMD) Then
                                                                    ConnectedTerminals(i).CMD_Stack.Add(NewCMD)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                        WriteToLog(String.Format(Strings(1192), "'" & NewTik & If(ParentConnection.Comment.Trim.Length > 0, " - " & ParentConnection.Comment, "") & "'", "'" & TestedTik & If(tmpCon.Comment.Trim.Length > 0, " - " & tmpCon.Comment, "") & "'"), False)
                                        Return Nothing
                                    End If
                                End If
                            Next
                        End If
                        Dim TestErrorMSG As String = ""
                        Dim LastTcpEx As Exception = Nothing
                        ' The state's host list is copied before HostsToConnect2 is cleared,
                        ' because after ConnectToMikroTikAsync the two can be the same list
                        ' object.
                        Dim KnownHosts As New List(Of String)(ParentMTikObject.StateObj.HostsToConnect)
                        HostsToConnect2.Clear()
                        HostsToConnect2.AddRange(KnownHosts)
                        Dim listOfIps As New List(Of String)
                        ' LastGoodIP is moved to the front; the other hosts keep their order.
                        For i = 0 To HostsToConnect2.Count - 1
                            If ParentMTikObject.StateObj.LastGoodIP = HostsToConnect2(i) Then
                                listOfIps.Insert(0, HostsToConnect2(i))
                            Else
                                listOfIps.Add(HostsToConnect2(i))
                            End If
                        Next
                        ' With no known hosts, only the text before the first semicolon of MY_IP
                        ' is tried; TcpClient.Connect resolves a host name itself.
                        If listOfIps.Count = 0 Then listOfIps.Add(MY_IP.Split(";"c)(0))
                        For i = 0 To listOfIps.Count - 1
                            Try
                                If Not IsNothing(tcpCon) Then tcpCon.Close()
                                tcpCon = New Net.Sockets.TcpClient
                                tcpCon.ReceiveTimeout = 5555 'Read data time-out
                                tcpCon.SendTimeout = 7777 'Sending a time-out
                                ' Port -1 in the settings means 8728.
                                tcpCon.Connect(listOfIps(i), If(MY_PORT = -1, 8728, MY_PORT))
                                If tcpCon.Connected Then
                                    ParentMTikObject.StateObj.LastGoodIP = listOfIps(i)
                                    GoTo HostConnected
                                End If
                            Catch exTCP As Exception
                                ErrorToLog(exTCP, "[" & ConnectID & "] ", True, False, False)
                                TestErrorMSG = exTCP.Message
                                LastTcpEx = exTCP
                            End Try
                        Next
                        ' Reached when every address failed. A socket error from the last address
                        ' goes to the handler below; otherwise the returned client is not connected.
                        WriteToLog("[" & ConnectID & "] " & TestErrorMSG, True)
                        If TypeOf LastTcpEx Is Win32Exception Then Throw LastTcpEx
HostConnected:
                        ' ConnectID keeps the configured text, not the address that answered.
                        ConnectID = (MY_IP & ":" & MY_PORT).ToLower
                        Return tcpCon
                    End If
                Catch exTCPSock As Win32Exception
                    TickAfterConnection = 0
                    If Not IsNothing(ParentMTikObject) Then ParentMTikObject.DelayedActions.Clear()
                    If NeedTryAgain And IamaFirstTik And exTCPSock.ErrorCode = 10061 Then
                        ' Cleared first so a second refusal after the telnet step goes to the
                        ' failure path instead of looping.
                        NeedTryAgain = False
                        Try
                            Dim tmpTelnetCon As New TelnetConnections(MY_IP, 23, 10)
                            If Not IsNothing(tmpTelnetCon) Then
                                tmpTelnetCon.Login(ParentConnection.Login, ParentConnection.Pass, 100)
                                If tmpTelnetCon.IsConnected Then
                                    tmpTelnetCon.WriteLine("ip service enable api")
                                    ' The reply is read before closing but its text is not
                                    ' examined; the loop retries whatever the command returned.
                                    Dim ress As String = tmpTelnetCon.Read(False, 25)
                                    tmpTelnetCon.Close()
                                    Continue While
                                End If
                            End If
                        Catch timeoutEx As Exception
                            ErrorToLog(timeoutEx, "", True, False, False)
                        End Try
                    End If
                    ' Failure path: it closes, moves the first connection to the next configured
                    ' address for the next call and records the message. Timeouts, error 10060,
                    ' are not written to the error log.
                    Me.Close()
                    If IamaFirstTik Then ParentConnection.PrevGoodIPind += 1
                    SetLogedIN(False)
                    ErrText = exTCPSock.Message
                    If Not exTCPSock.ErrorCode = 10060 Then ErrorToLog(exTCPSock, "", True, False, False)
                    Return Nothing
                End Try
            End While
        End Function
        ''' <summary>
        ''' Closes the socket through _Close, then calls CleanlUp; any error is logged rather than
        ''' raised.
        ''' </summary>
        Friend Sub Close()
            Try
                _Close()
                CleanlUp()
            Catch ex As Exception
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Resets the counter and the login flag even when there is no client. It then closes and
        ''' disposes the stream and the client and drops the reference, after which Connected
        ''' reports False.
        ''' </summary>
        Private Sub _Close()
            Try
                TickAfterConnection = 0
                SetLogedIN(False)
                If IsNothing(tcpCon) Then Exit Sub
                ' GetStream throws when the client is not connected; the handler then logs and
                ' leaves tcpCon set.
                Dim stream As NetworkStream = tcpCon.GetStream
                Try
                    If Not IsNothing(stream) Then
                        stream.Close()
                        stream.Dispose()
                    End If
                Catch ex As Exception

                End Try
                stream = Nothing
                If Not IsNothing(tcpCon) Then
                    tcpCon.Close()
                    tcpCon.Dispose()
                End If
                tcpCon = Nothing
            Catch ex As Exception
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Plain login: sends name and password in one sentence and returns True only when the
        ''' first reply sentence is exactly "!done". API logging is switched off around the sends so
        ''' the password is not written to the API log. On any other reply, the text after the last
        ''' "=" of the first sentence goes to ErrText, for example "invalid user name or password
        ''' (6)" from the trap sentence.
        ''' </summary>
        Friend Function LoginAPI_2(user As String, pass As String, Optional Forced As Boolean = False) As Boolean
            Try
                TemporaryNoWriteAPIlogs = True
                ' The three words form one sentence; holding NetworkLock keeps other threads from
                ' slipping words in between them.
                SyncLock NetworkLock
                    Send("/login", False)
                    Send("=name=" & user, False)
                    Send("=password=" & pass, True)
                End SyncLock
                TemporaryNoWriteAPIlogs = False
                ' Read is called outside this lock but takes NetworkLock itself.
                Dim rres As List(Of String) = Read()
                If Not IsNothing(rres) Then
                    If rres.Count >= 1 Then
                        If rres(0) = "!done" Then Return True
                    End If
                End If
                If Not IsNothing(ParentMTikObject) Then ParentMTikObject.DelayedActions.Clear()
                If Not IsNothing(rres) Then
                    If rres.Count > 0 Then
                        Dim msg() As String = rres(0).Split("="c)
                        ErrText = msg(msg.Length - 1)
                    End If
                End If
                If Not rres(0).StartsWith("!done") Then WriteToLog(ErrText, False)
                Return False
            Catch ex As Exception
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
                SetLogedIN(False)
                Close()
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Challenge login. An empty /login returns a sentence carrying ret= and a hex challenge.
        ''' The text after "ret=" is hashed with the password by EncodePassword and sent as the
        ''' response, prefixed with "00". The router's answer comes back through res, which Login
        ''' inspects; Login ignores the Boolean result. With no reply or no ret= part, res keeps its
        ''' previous content.
        ''' </summary>
        Friend Function LoginAPI_1(user As String, pass As String, ByRef res As List(Of String)) As Boolean
            Try
                TemporaryNoWriteAPIlogs = True
                SyncLock NetworkLock
                    Send("/login", True)
                    Dim rres As List(Of String) = Read()
                    If rres.Count > 0 Then
                        Dim tRet = rres(0).Split(New String() {"ret="}, StringSplitOptions.None)
                        If tRet.Length < 2 Then Return False
                        Send("/login", False)
                        Send("=name=" & user, False)
                        Send("=response=00" & EncodePassword(pass, tRet(1)), True) 'old
                    Else
                        Return False
                    End If
                End SyncLock
                TemporaryNoWriteAPIlogs = False
                res = Read()
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Logs in on the current socket and, on success, prepares the session. ApiVer 1 tries the
        ''' plain login first, otherwise the challenge login. The challenge login passes to the
        ''' plain one only on the invalid-credentials trap. A failed plain login while ApiVer was 1
        ''' reconnects to the same endpoint and tries the challenge style. With ApiVer 1 and wrong
        ''' credentials: plain fails, ApiVer becomes 0, reconnect, the challenge gives the trap,
        ''' plain fails again, and with ApiVer already 0 control reaches the result check and then
        ''' the failure path.
        ''' </summary>
        Friend Function Login(user As String, pass As String, Optional Forced As Boolean = False, Optional GetDevices As Boolean = False) As Boolean
            Try
                BadPriv = False
                If IsNothing(MyParams.ConnectParams) Then Return False
                If NoTik Then Return False
                Dim MyCrypto As New Crypto
                ' Preset to two empty entries, so a challenge login that gets no reply still
                ' reaches the result check with a first entry that does not match and fails.
                Dim APILoginRes As New List(Of String) From {"", ""}
                ' Stamped here so ConnectToMikroTikAsync holds off for at least 80 seconds after
                ' any login attempt.
                LastAsyncConnectTime = Now
                If Not IsNothing(ParentConnection) Then ApiVer = ParentConnection.ApiVer
                If ApiVer = 1 Then GoTo Lbl_APILogin_2
Lbl_APILogin_1:
                LoginAPI_1(user, pass, APILoginRes)
                If APILoginRes.Count < 1 Then GoTo Lbl_LoginFailed
                If APILoginRes(0) <> "!trap=message=invalid user name or password (6)" Then GoTo Lbl_CheckResult
Lbl_APILogin_2:
                If LoginAPI_2(user, pass, False) Then
                    ' The style that worked is saved in the settings, so the next login starts
                    ' with it.
                    If Not IsNothing(ParentConnection) Then ParentConnection.ApiVer = 1
                    ApiVer = 1
                    APILoginRes(0) = "!done"
                Else
                    ' If the socket dropped during the attempt, no other style is tried.
                    If Not IsNothing(tcpCon) Then
                        If Not tcpCon.Connected Then GoTo Lbl_LoginFailed
                    Else
                        GoTo Lbl_LoginFailed
                    End If
                    Dim PrevApiWasNew As Boolean = ApiVer = 1
                    ApiVer = 0
                    If Not IsNothing(ParentConnection) Then ParentConnection.ApiVer = 0
                    If PrevApiWasNew Then
                        ' The endpoint is captured before closing, since the closed client can no
                        ' longer be asked for it; the new client connects to that exact address,
                        ' not to a name.
                        Dim RemoteEP As IPEndPoint = tcpCon.Client.RemoteEndPoint
                        Try
                            tcpCon.GetStream.Close()
                        Catch exs As Exception
                        End Try
                        tcpCon.Close()
                        tcpCon = New Net.Sockets.TcpClient
                        tcpCon.ReceiveTimeout = 5555 'Read data time-out
                        tcpCon.SendTimeout = 7777 'Sending a time-out
                        tcpCon.Connect(RemoteEP)
                        GoTo Lbl_APILogin_1
                    End If
                End If
Lbl_CheckResult:
                If APILoginRes(0) = "!done" Then
                    TickAfterConnection = 0
                    ErrText = ""
                    ' The rights check runs only for the first connection. The account's group
                    ' policy must contain local, telnet, reboot, read, write and test, each as a
                    ' whole comma-separated entry. Otherwise the connection is closed and BadPriv and RedAlert are
                    ' set.
                    If IamaFirstTik Then
                        TemporaryNoWriteAPIlogs = True
                        Send("/user/print", True)
                        TemporaryNoWriteAPIlogs = False
                        Dim reply As List(Of String) = ReadToEnd(, , Forced)
                        Dim ret_items As List(Of MTRI) = MTstackF.GetMTRI(reply, Nothing)
                        ' The user is matched by name in the user list. If the user, or the user's
                        ' group, is missing from the replies, the check passes.
                        For Each itm As MTRI In ret_items
                            If itm.Name = user Then
                                TemporaryNoWriteAPIlogs = True
                                Send("/user/group/print", True)
                                TemporaryNoWriteAPIlogs = False
                                Dim reply2 As List(Of String) = ReadToEnd(, , Forced)
                                Dim ret_items2 As List(Of MTRI) = MTstackF.GetMTRI(reply2, Nothing)
                                For Each itm2 As MTRI In ret_items2
                                    If itm2.Name = itm.Group Then
                                        If itm2.Policy.IndexOf("local") < 0 Or itm2.Policy.IndexOf("telnet") < 0 Or itm2.Policy.IndexOf("reboot") < 0 Or itm2.Policy.IndexOf("read") < 0 Or itm2.Policy.IndexOf("write") < 0 Or itm2.Policy.IndexOf("test") < 0 Then
                                            ErrText = "[" & ConnectID & "] " & String.Format(Strings(1125), user)
                                            WriteToLog("[" & ConnectID & "] " & String.Format(Strings(1125), user), False)
                                            Me.Close()
                                            RedAlert = True
                                            BadPriv = True
                                            Return False
                                        Else
                                            Exit For
                                        End If
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If
                    ' Information gathering runs for the first connection unless it is only a
                    ' connection test, or whenever GetDevices is set.
                    If (IamaFirstTik And Not OnlyTestConnect) Or GetDevices Then
                        TemporaryNoWriteAPIlogs = True
                        SyncLock NetworkLock
                            Send("/system/resource/print", True)
                        End SyncLock
                        TemporaryNoWriteAPIlogs = False
                        Dim res As List(Of String) = Read()
                        If res.Count > 0 Then
                            Dim param = MTstackF.FindParams(res(0), Nothing)
                            If Not IsNothing(param) Then
                                If IsNothing(param.Version) Then param.Version = ""
                                MyVer = param.Version
                                If Not IsNothing(param.Version) Then
                                    If param.Version.Length > 0 Then
                                        ' Release-candidate and bracketed suffixes are cut before
                                        ' splitting, so "7.1rc3" gives 7 and 1 and "6.48.6
                                        ' (stable)" gives 6 and 48; the uncut text goes into
                                        ' VerSTR.
                                        MyVer = Split(MyVer, "rc")(0)
                                        MyVer = Split(MyVer, " (")(0)
                                        CPU = param.CpuCount
                                        Dim splt() As String = MyVer.Split("."c)
                                        If splt.Length > 1 Then Ver = New VerInfo(If(IsNumeric(splt(0)), splt(0), -1), If(IsNumeric(splt(1)), splt(1), -1), param.Version)
                                    End If
                                End If
                                Uptime = ParseMikroTikTimeString(param.Uptime)
                                SectorWritesSinceReboot = param.WriteSectSinceReboot
                            End If
                        End If
                        ' If no version could be parsed, Ver gets -1 and -1 with the first raw
                        ' reply, or "null", as its text, so Ver is set by the time of the version
                        ' check further down.
                        If IsNothing(Ver) Then Ver = New VerInfo(-1, -1, If(res.Count > 0, res(0), "null"))
                        TemporaryNoWriteAPIlogs = True
                        SyncLock NetworkLock
                            Send("/ip/settings/print", True)
                        End SyncLock
                        TemporaryNoWriteAPIlogs = False
                        res = Read()
                        If res.Count > 0 Then
                            ' Only the first reply sentence is searched for the fasttrack flag.
                            If res(0).Contains("ipv4-fasttrack-active=true") Then ParentConnection.FasttrackAlert = True
                        End If
                        ' The comparison uses the shortened version text, so Alert67 is set only
                        ' when it reads exactly 6.7 after the cuts.
                        If MyVer = "6.7" Then MyParams.Alert67 = True
                        Try
                            TemporaryNoWriteAPIlogs = True
                            SyncLock NetworkLock
                                Send("/system/license/print", True)
                            End SyncLock
                            TemporaryNoWriteAPIlogs = False
                            Dim res5 As List(Of String) = ReadToEnd(, , Forced)
                            Dim NewParams = MTstackF.GetMTRI(res5, Nothing)
                            If NewParams.Count > 0 Then
                                SoftID = NewParams(0).SoftwareID
                                ' A changed software ID after the first sync sets NeedToSync and
                                ' empties MT_Sync.OnlyActionList.
                                If PrevSerial <> NewParams(0).SoftwareID Then
                                    PrevSerial = NewParams(0).SoftwareID
                                    If ParentConnection.FirstSyncStatesEnded Then
                                        ParentMTikObject.NeedToSync = True
                                        ParentMTikObject.MT_Sync.OnlyActionList.Clear()
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' Nothing in the USB and router-ID block runs when MyDevInfoCore.GetDBG(3)
                        ' returns False.
                        If Not MyDevInfoCore.GetDBG(3) Then
                        Else
                            ' USB devices are read again only while this connection's USB data is
                            ' not validated or activation reports a problem. The flag is set at
                            ' once, so later logins skip the read.
                            If Not ParentConnection.USB_Tick_Validated Or Not MyParams.Activation.NoProblem Then
                                StrangeTIK = False
                                USB_IDs.Clear()
                                USB_IDs_Names.Clear()
                                ParentConnection.USB_Tick_Validated = True
                                TemporaryNoWriteAPIlogs = True
                                SyncLock NetworkLock
                                    Send("/system/resource/usb/print", True)
                                End SyncLock
                                TemporaryNoWriteAPIlogs = False
                                Dim resUSB As List(Of String) = ReadToEnd(, , Forced)
                                Dim ParamsUSB = MTstackF.GetMTRI(resUSB, Nothing)
                                ' A device is kept when its vendor names none of the listed
                                ' virtual or generic platforms and its original, case-sensitive
                                ' name lacks "Controller". It must also look like storage: a
                                ' serial longer than 13, a flash or mass-storage name, or a vendor
                                ' containing "KING". Its name must not be a host controller, and
                                ' its serial must be longer than 5 without the excluded digit run.
                                ' A 20-character serial from an unlisted vendor is kept.
                                For Each USBobj In ParamsUSB
                                    Dim USBname As String = USBobj.Name.ToUpper
                                    Dim USBVendor As String = USBobj.Vendor.ToUpper
                                    If Not USBVendor.Contains("LINUX") And Not USBobj.Name.Contains("Controller") And Not USBVendor.Contains("VIRTUAL") And Not USBVendor.Contains("QEMU") And Not USBVendor.Contains("VMWARE") And Not USBVendor.Contains("BOCHS") And Not USBVendor.Contains("XEN ") And Not USBVendor.Contains("REALTEK") Then
                                        If USBobj.serial_number.Length > 13 Or USBname.Contains("USB FLASH") Or USBVendor.Contains("KING") Or USBname.Contains("MASS STORAGE") Then
                                            If Not USBname.Contains("EHCI") And Not USBname.Contains("UHCI") And Not USBname.Contains("XHCI-") And Not USBname.Contains("-HCD") Then
                                                If USBobj.serial_number.Length > 5 And Not USBobj.serial_number.Contains("1234567") Then
                                                    USB_IDs.Add(USBobj.serial_number)
                                                    USB_IDs_Names.Add(USBobj.Vendor)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                If USB_IDs.Count > 0 Then
                                    TemporaryNoWriteAPIlogs = True
                                    SyncLock NetworkLock
                                        Send("/system/clock/print", True)
                                    End SyncLock
                                    TemporaryNoWriteAPIlogs = False
                                    Dim resCLK As List(Of String) = ReadToEnd()
                                    If resCLK.Count > 0 Then
                                        ' StrangeTIK is set when the clock reply lacks a time=
                                        ' field.
                                        If Not resCLK(0).Contains("time=") Then StrangeTIK = True
                                    End If
                                    Dim HddEngine As DevInfo_New = DevEngine
                                    ' The drive scan runs on its own STA thread, which is not
                                    ' joined, so Login continues at once.
                                    Dim td As New Thread(Sub() HddEngine.GetAllHDDs(False))
                                    DevEngine.RemoteParams = MyParams
                                    Core_Unix.WinSetApartmentState(td, ApartmentState.STA)
                                    td.Start()
                                End If
                            End If
                            Dim OLD_TIK_ID As String = TikID
                            Try
                                TikID = ""
                                ' A router ID is computed only for the connection chosen for
                                ' activation, and only when the routerboard print returns exactly
                                ' one sentence marked as a routerboard. It is an MD5 of the
                                ' upper-cased model, a fixed text and the serial number; otherwise
                                ' TikID stays empty.
                                If ParentGUID = MyParams.TikForActivation Then
                                    TemporaryNoWriteAPIlogs = True
                                    SyncLock NetworkLock
                                        Send("/system/routerboard/print", True)
                                    End SyncLock
                                    TemporaryNoWriteAPIlogs = False
                                    Dim resSerial As List(Of String) = ReadToEnd()
                                    If resSerial.Count = 1 Then
                                        If resSerial(0).Contains("routerboard=true=") Or resSerial(0).Contains("routerboard=yes=") Then
                                            Dim SerialData = MTstackF.FindParams(resSerial(0), Nothing)
                                            TikID = GenerateMD5_UTF8((SerialData.model & "FbILL_207" & SerialData.serial_number).ToUpper) 'Serial ID Generator
                                        End If
                                    End If
                                End If
                                ' Any change of ID, including to or from empty, starts a
                                ' synchronous drive scan.
                                If OLD_TIK_ID <> TikID Then
                                    If Not IsNothing(DevEngine) Then DevEngine.GetAllHDDs(False)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                        TemporaryNoWriteAPIlogs = True
                        SyncLock NetworkLock
                            Send("/system/clock/print", True)
                        End SyncLock
                        TemporaryNoWriteAPIlogs = False
                        Dim resTime As List(Of String) = ReadToEnd(, , Forced)
                        ' Job cleanup depends on the clock reply; with no reply no job is
                        ' examined.
                        If resTime.Count > 0 Then
                            Dim ServerTime = MTstackF.FindParams(resTime(0), Nothing)
                            TemporaryNoWriteAPIlogs = True
                            SyncLock NetworkLock
                                Send("/system/script/job/print", True)
                            End SyncLock
                            TemporaryNoWriteAPIlogs = False
                            res = ReadToEnd(, , Forced)
                            Try
                                If Not IsNothing(res) Then
                                    For Each JobRes In res
                                        ' Script jobs whose line contains "api-login" are removed
                                        ' when their start date differs from the router clock's date
                                        ' by 2 or more days. Example: a job from day 5 with the clock
                                        ' on day 8 of the same month gives 3 and is removed.
                                        If JobRes.Contains("api-login") Then
                                            Dim ThJob = MTstackF.FindParams(JobRes, Nothing)
                                            Dim TodayDay As Integer = Today.Day
                                            Dim ServerDay As Integer = TodayDay
                                            ' Two date layouts are handled. With "/" the fields
                                            ' are month, day and year. Otherwise the "-" form is
                                            ' year, month and day, with the day cut at the first
                                            ' space. TodayDay and ServerDay hold day counts; TodayDay
                                            ' holds the job's date here, not the local date.
                                            If ThJob.started.Contains("/") Then
                                                ThJob.started = ThJob.started.Split(" "c)(0)
                                                Dim jobArr = ThJob.started.Split("/"c)
                                                TodayDay = DayNumber(jobArr(2), jobArr(0), jobArr(1))
                                                Dim serArr = ServerTime.date.Split("/"c)
                                                ServerDay = DayNumber(serArr(2), serArr(0), serArr(1))
                                            Else
                                                Dim jobArr = ThJob.started.Split("-"c)
                                                TodayDay = DayNumber(jobArr(0), jobArr(1), jobArr(2).Split(" "c)(0))
                                                Dim serArr = ServerTime.date.Split("-"c)
                                                Dim dateSer As String = serArr(2).Split(" "c)(0)
                                                ServerDay = DayNumber(serArr(0), serArr(1), dateSer)
                                            End If
                                            ' The length test skips removal when the router's date
                                            ' text is 5 characters or shorter.
                                            If Math.Abs(TodayDay - ServerDay) >= 2 And ServerTime.date.Length > 5 Then
                                                SyncLock NetworkLock
                                                    Send("/system/script/job/remove", False)
                                                    Send("=numbers=" & ThJob.ID, True)
                                                End SyncLock
                                                ReadToEnd(Forced)
                                            End If
                                        End If
                                    Next
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                        ' Ver is set by this point, and the warning is logged only for the first
                        ' connection.
                        If Ver.MajorVer <= 3 And Ver.MinorVer < 20 Then If IamaFirstTik Then WriteToLog(Strings(875), False)
                        ' Unless NoCreateConnectionTracking is set, connection tracking is read
                        ' and, when the reply reports it disabled, switched on with enabled=yes.
                        If Not NoCreateConnectionTracking Then
                            TemporaryNoWriteAPIlogs = True
                            SyncLock NetworkLock
                                Send("/ip/firewall/connection/tracking/print", True)
                            End SyncLock
                            TemporaryNoWriteAPIlogs = False
                            Dim res2 As List(Of String) = ReadToEnd(Forced)
                            If res2.Count > 0 Then
                                Dim cnt_tracker = MTstackF.FindParams(res2(0), Nothing)
                                If cnt_tracker.Disabled Then
                                    WriteToLog(String.Format(Strings(878), "Connection tracking"), False)
                                    SyncLock NetworkLock
                                        Send("/ip/firewall/connection/tracking/set", False)
                                        Send("=enabled=yes", True)
                                    End SyncLock
                                    ReadToEnd(Forced)
                                End If
                            End If
                        End If
                        ' A sync is requested when the previous state sync is more than 600
                        ' seconds old.
                        If Not IsNothing(ParentMTikObject) Then If Not IsNothing(ParentMTikObject.Mikro) Then If (Now - ParentMTikObject.Mikro.LastSyncStatesTime).TotalSeconds > 600 Then ParentMTikObject.NeedToSync = True
                    End If
                    ' Success clears the error text, the alert and the timeout flag, then sets the
                    ' login flag.
                    ErrText = ""
                    RedAlert = False
                    DisconnectByTimeut = False
                    SetLogedIN(True)
                    Return True
                End If
Lbl_LoginFailed:
                ' Failure path shared by both login styles. ErrText takes the third "="-separated
                ' field of the first reply, so "!trap=message=invalid user name or password (6)"
                ' yields "invalid user name or password (6)"; with fewer fields the previous text
                ' stays.
                If Not IsNothing(ParentMTikObject) Then ParentMTikObject.DelayedActions.Clear()
                If Not IsNothing(APILoginRes) Then
                    If APILoginRes.Count > 0 Then
                        Dim msg() As String = APILoginRes(0).Split("="c)
                        If msg.Length > 2 Then ErrText = msg(2)
                    End If
                End If
                ' Close also resets TickAfterConnection and the login flag.
                Close()
                WriteToLog(ErrText, False)
                Return False
            Catch ex As Exception
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
                SetLogedIN(False)
                Close()
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Turns year, month and day text into days since Date.MinValue, so two dates can be
        ''' subtracted. The month may be a number or a three-letter English name in any case, "feb"
        ''' giving 2. An unknown name gives month 0, the Date constructor throws, and the handler
        ''' around Login's job loop catches it.
        ''' </summary>
        Private Function DayNumber(y As String, m As String, d As String) As Integer
            Dim mon As Integer
            If Not Integer.TryParse(m, mon) Then mon = Array.IndexOf(New String() {"jan", "feb", "mar", "apr", "may", "jun", "jul", "aug", "sep", "oct", "nov", "dec"}, m.Trim.ToLower) + 1
            Return (New Date(CInt(y), mon, CInt(d)) - Date.MinValue).Days
        End Function
        ''' <summary>
        ''' While True, Send and Send3 skip the API log; Login sets it around credential and
        ''' information commands.
        ''' </summary>
        Friend TemporaryNoWriteAPIlogs As Boolean = False
        ''' <summary>
        ''' Sends a list of words as one sentence: only the last word gets the terminating zero
        ''' byte, and NetworkLock is held across all of them so no other sentence can interleave.
        ''' The joined words are then written to the API log, separated by NewLineConst. Any failure
        ''' closes the session and empties DelayedActions.
        ''' </summary>
        Friend Sub Send3(Command As List(Of String))
            Try
                SomeDelay()
                SyncLock NetworkLock
                    For i = 0 To Command.Count - 1
                        Send(Command(i), i = Command.Count - 1)
                    Next
                End SyncLock
                If Connected And Not TemporaryNoWriteAPIlogs Then WriteToAPILog(ParentMTikObject, Command.ToArray.MyJoin(NewLineConst))

            Catch ex As Exception
                Try
                    ErrText = ex.Message
                    SetLogedIN(False)
                    TickAfterConnection = 0
                    ParentMTikObject.DelayedActions.Clear()
                    ErrText = ex.Message
                    ErrorToLog(ex, "", True, False, False)
                    Close()
                Catch exx As Exception
                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Writes one API word: its byte length in the form EncodeLength produces, then the text in
        ''' code page 1251. With EndSentence a zero-length word, the single byte 0, ends the
        ''' sentence. "/login" is 6 bytes, so the wire carries 6 and then the text.
        ''' </summary>
        Friend Sub Send(command As String, Optional EndSentence As Boolean = False)
            Try
                If Connected And Not TemporaryNoWriteAPIlogs Then If Not IsNothing(ParentMTikObject) Then WriteToAPILog(ParentMTikObject, command)
                ' The last two words are kept for the diagnostics that Read logs when a reply
                ' stalls or fails.
                LastCMD2 = LastCMD
                LastCMD = command
                If Not IsNothing(tcpCon) Then
                    Dim stream As NetworkStream = tcpCon.GetStream
                    If Not IsNothing(stream) Then
                        SyncLock NetworkLock
                            If Connected Then
                                SomeDelay()
                                stream.WriteTimeout = 30000
                                ' The length is taken from the encoded bytes, not the characters;
                                ' code page 1251 uses one byte per character, so the two agree for
                                ' any text it can encode.
                                Dim Buff = System.Text.Encoding.GetEncoding(1251).GetBytes(command.ToCharArray)
                                Dim Buff2() As Byte = EncodeLength(Buff.Length)
                                stream.Write(Buff2, 0, Buff2.Length)
                                stream.Write(Buff, 0, Buff.Length)
                                If EndSentence Then stream.WriteByte(0)
                            End If
                        End SyncLock
                        Exit Sub
                    End If
                End If
                ' ErrText is set only when there is no client or no stream.
                ErrText = Strings(880)
            Catch ex As Exception
                ' A failed write ends the session: the socket is closed, the login flag and
                ' counter reset, and queued DelayedActions dropped.
                Try
                    ErrText = ex.Message
                    Me.Close()
                    SetLogedIN(False)
                    TickAfterConnection = 0
                    ErrorToLog(ex, "", True, False, False)
                    If Not IsNothing(ParentMTikObject) Then ParentMTikObject.DelayedActions.Clear()
                Catch exx As Exception
                End Try
            End Try
        End Sub
        ''' <summary>
        ''' Writes the text as raw code page 1251 bytes with no length prefix and no sentence
        ''' terminator, so any framing must already be in command.
        ''' </summary>
        Friend Sub Send2(command As String)
            Try
                If Connected And Not TemporaryNoWriteAPIlogs Then WriteToAPILog(ParentMTikObject, command)
                LastCMD2 = LastCMD
                LastCMD = command
                SyncLock NetworkLock
                    Dim stream As NetworkStream = tcpCon.GetStream
                    Dim Buff = System.Text.Encoding.GetEncoding(1251).GetBytes(command.ToCharArray)
                    If Not IsNothing(stream) Then
                        SomeDelay()
                        stream.WriteTimeout = 30000
                        SyncLock NetworkLock
                            stream.Write(Buff, 0, Buff.Length)
                        End SyncLock
                    End If
                End SyncLock
            Catch ex As Exception
                Try
                    Me.Close()
                    ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
                    SetLogedIN(False)
                    TickAfterConnection = 0
                    ParentMTikObject.DelayedActions.Clear()
                    ErrText = ex.Message
                Catch exx As Exception
                End Try
            End Try
        End Sub
        Dim LastCMD As String = ""
        Dim LastCMD2 As String = ""
        ''' <summary>
        ''' Cleared by a successful login.
        ''' </summary>
        Friend DisconnectByTimeut As Boolean = False
        ''' <summary>
        ''' Reads reply sentences until one starting with "!done" arrives and returns them in order.
        ''' Each entry is one sentence with its words joined without separators, so the words "!re"
        ''' and "=name=admin" become "!re=name=admin". Length bytes from 0xF1 up end the read early.
        ''' A closed stream, a negative length or a short payload close the session and return what
        ''' was read so far.
        ''' </summary>
        Public Function Read() As List(Of String)
            Dim _ret As New List(Of String)
            If IsNothing(tcpCon) Then Return _ret
            Dim Stream As NetworkStream = tcpCon.GetStream
            LastDataRecieved = Now
            ' The stream timeout is refreshed from ReadTimeout on every call.
            If tcpCon.GetStream.CanTimeout Then tcpCon.GetStream.ReadTimeout = ReadTimeout * 1000
            Try
                Try
                    If Not IsNothing(ParentConnection) Then ParentConnection.LastReadActivity = Now
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Dim RecievedStr As String = ""
                Dim r(3) As Integer
                Dim c As Long
                ' NetworkLock is held for the whole reply, so another thread cannot consume part
                ' of it.
                SyncLock NetworkLock
                    While True
                        r(3) = Stream.ReadByte()
                        ' -1 means the peer closed the stream.
                        If r(3) = -1 Then
                            Try
                                WriteToLog("[" & ConnectID & "] Null response!", True)
                                WriteToLog("Hang on command: " & LastCMD, False)
                                WriteToLog("Prev command: " & LastCMD2, False)
                                Me.SetLogedIN(False)
                                Me.Close()
                                Return _ret 'read failed!
                            Catch ex2 As Exception
                            End Try
                        End If
                        Select Case r(3)
                            ' A zero length ends the current sentence.
                            Case 0
                                _ret.Add(RecievedStr)
                                If RecievedStr.StartsWith("!done") Then Exit While
                                RecievedStr = ""
                                Continue While
                            Case Is < &H80
                                c = r(3)
                            Case Is < &HC0
                                ' Two-byte length: the first byte is the high byte and 0x8000
                                ' marks the form. 0x81 then 0x2C gives 0x812C, and clearing the
                                ' marker leaves 300, the inverse of EncodeLength(300).
                                c = BitConverter.ToInt32(New Byte() {Stream.ReadByte(), r(3), 0, 0}, 0) Xor &H8000
                            Case Is < &HE0
                                r(2) = Stream.ReadByte()
                                ' Three- and four-byte forms follow the same pattern with 0xC00000
                                ' and 0xE0000000 as markers, the first byte being the most
                                ' significant.
                                c = BitConverter.ToInt32(New Byte() {Stream.ReadByte(), r(2), r(3), 0}, 0) Xor &HC00000
                            Case Is < &HF0
                                r(2) = Stream.ReadByte()
                                r(1) = Stream.ReadByte()
                                c = BitConverter.ToInt32(New Byte() {Stream.ReadByte(), r(1), r(2), r(3)}, 0) Xor &HE0000000
                            ' 0xF0 is followed by a plain four-byte big-endian length.
                            Case &HF0
                                r(3) = Stream.ReadByte()
                                r(2) = Stream.ReadByte()
                                r(1) = Stream.ReadByte()
                                r(0) = Stream.ReadByte()
                                c = BitConverter.ToInt32(New Byte() {r(0), r(1), r(2), r(3)}, 0)
                            ' Bytes 0xF1 to 0xFF are not lengths; the read stops and returns the
                            ' completed sentences, dropping the partial one.
                            Case Else
                                Exit While
                        End Select
                        ' Only the 0xF0 form with its top bit set can give a negative length; such
                        ' a length closes the session.
                        If c < 0 Then
                            Me.SetLogedIN(False)
                            Me.Close()
                            Return _ret
                        End If
                        Dim t_temp_str As String = ""
                        Using wordData As New System.IO.MemoryStream
                            ' The payload is read in chunks of at most 64 KiB into a MemoryStream,
                            ' so a large word needs no buffer of its full size. Stream.Read may
                            ' return fewer bytes than asked, so the loop runs until c bytes are
                            ' in.
                            Dim buffLen As Integer = CInt(Math.Min(c, 65536)) - 1
                            Dim buff(buffLen) As Byte
                            Dim recByte As Long = 0
                            While recByte < c
                                Dim readCount As Integer = Stream.Read(buff, 0, CInt(Math.Min(buff.Length, c - recByte)))
                                If readCount > 0 Then
                                    wordData.Write(buff, 0, readCount)
                                    recByte += readCount
                                End If
                                If (recByte >= c) Then Exit While
                                ' Zero bytes read means the stream ended in the middle of a word.
                                If readCount <= 0 Then
                                    Me.SetLogedIN(False)
                                    Me.Close()
                                    Return _ret
                                End If
                                Thread.Sleep(1)
                            End While
                            ' GetBuffer can be longer than the data, so only wordData.Length bytes
                            ' are decoded.
                            t_temp_str = System.Text.Encoding.GetEncoding(1251).GetString(wordData.GetBuffer(), 0, CInt(wordData.Length))
                        End Using
                        RecievedStr += t_temp_str
                        ' Between words the read pauses while TemporaryStopNetworkAction is set,
                        ' and returns the partial result once ExitInitialized is set.
                        While TemporaryStopNetworkAction
                            Thread.Sleep(1)
                        End While
                        If ExitInitialized Then
                            Return _ret
                        End If
                    End While
                End SyncLock
                SomeDelay()
            Catch ex As Exception
                ' Any exception, including a read timeout, logs the last two commands and discards
                ' the client, so Connected is False afterwards and ReadToEnd stops looping.
                ErrorToLog(ex, "[" & ConnectID & "] ", True, False, False)
                Try
                    WriteToLog("Hang on command: " & LastCMD, False)
                    WriteToLog("Prev command: " & LastCMD2, False)
                    Me.SetLogedIN(False)
                    Try
                        If Not IsNothing(tcpCon) Then tcpCon.GetStream.Close()
                    Catch
                    End Try
                    If Not IsNothing(tcpCon) Then tcpCon.Close()
                    tcpCon = Nothing
                Catch exy As Exception
                End Try
            End Try
            Return _ret
        End Function
        ''' <summary>
        ''' Encodes a word length in one to five bytes, most significant first. Below 0x80 it takes
        ''' one byte, below 0x4000 two bytes with 0x8000 set, and below 0x200000 three bytes with
        ''' 0xC00000 set. Below 0x10000000 it takes four bytes with 0xE0000000 set, and otherwise
        ''' 0xF0 followed by the four length bytes. BitConverter gives the low byte first on
        ''' little-endian machines, hence the reversed indices. 300 is 0x12C; Or 0x8000 gives
        ''' 0x812C, sent as 0x81 0x2C.
        ''' </summary>
        Friend Function EncodeLength(l As Integer) As Byte()
            Try
                If l < &H80 Then
                    Dim tmp As Byte() = BitConverter.GetBytes(l)
                    Return New Byte() {tmp(0)}
                ElseIf l < &H4000 Then
                    Dim tmp As Byte() = BitConverter.GetBytes(l Or &H8000)
                    Return New Byte() {tmp(1), tmp(0)}
                ElseIf (l < &H200000) Then
                    Dim tmp As Byte() = BitConverter.GetBytes(l Or &HC00000)
                    Return New Byte() {tmp(2), tmp(1), tmp(0)}
                ElseIf l < &H10000000 Then
                    Dim tmp As Byte() = BitConverter.GetBytes(l Or &HE0000000)
                    Return New Byte() {tmp(3), tmp(2), tmp(1), tmp(0)}
                Else
                    Dim tmp As Byte() = BitConverter.GetBytes(l)
                    Return New Byte() {&HF0, tmp(3), tmp(2), tmp(1), tmp(0)}
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return New Byte() {}
        End Function
        ''' <summary>
        ''' Builds the challenge response. The hex challenge is parsed two digits per byte, then MD5
        ''' is taken over a zero byte, the ASCII bytes of the password and the challenge bytes, and
        ''' the hash is returned as lower-case hex. Challenge "ab12" with password "x" hashes the
        ''' four bytes 0x00, 0x78, 0xAB, 0x12. Characters outside ASCII become "?" before hashing,
        ''' and any error returns an empty string.
        ''' </summary>
        Friend Function EncodePassword(pass As String, challange As String) As String
            Try
                Dim pw_encoded As Byte() = New Byte(challange.Length / 2 - 1) {}
                For i = 0 To challange.Length - 2 Step 2
                    pw_encoded(CInt(i / 2)) = Byte.Parse(challange.Substring(i, 2), System.Globalization.NumberStyles.HexNumber)
                Next
                Dim response As Byte() = New Byte(pass.Length + pw_encoded.Length) {}
                response(0) = 0
                System.Text.Encoding.ASCII.GetBytes(pass.ToCharArray).CopyTo(response, 1)
                pw_encoded.CopyTo(response, 1 + pass.Length)
                Dim MD5 As New MD5CryptoServiceProvider
                Dim hash As Byte() = MD5.ComputeHash(response)
                Dim stringBuilder As New StringBuilder
                For Each b As Byte In hash
                    stringBuilder.Append(b.ToString("x2"))
                Next
                Return stringBuilder.ToString
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Calls Read repeatedly while connected and appends the results. A reply ending in "!done"
        ''' counts as one completed reply and, unless ReadWithDone, loses its "!done" entry. Reading
        ''' continues until N replies are counted, so N = 2 after two pipelined commands returns
        ''' both replies in one list. A read ending without "!done" is followed by one more read
        ''' only when it is the first; otherwise the list is returned as it stands.
        ''' </summary>
        Friend Function ReadToEnd(Optional ReadWithDone As Boolean = False, Optional N As Long = 0, Optional Forced As Boolean = False, Optional AsyncRead As Boolean = False) As List(Of String)
            Dim CntDone As Long = 0
            Dim ret As New List(Of String)
read:
            While Connected
                Do
                    Try
                        ret.AddRange(Me.Read())
                        If ret.Count < 1 Then
                            ' An empty result from a dropped socket returns at once.
                            If Not Connected Then Return ret
                            CntDone += 1
                        ElseIf Not ret(ret.Count - 1).StartsWith("!done") Then
                            CntDone += 1
                            If CntDone > 1 Then Return ret
                            GoTo read
                        Else
                            CntDone += 1
                            If Not ReadWithDone Then If ret(ret.Count - 1).StartsWith("!done") Then ret.RemoveAt(ret.Count - 1)
                        End If
                        If Not IsNothing(ParentMTikObject) Then If Not IsNothing(ParentMTikObject.Mikro) Then ParentMTikObject.Mikro.PrevAliveTime = Date.MaxValue
                        If CntDone < N Then
                            Continue Do
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    ' Once N is reached, Exit While leaves both loops.
                    Exit While
                Loop
            End While
            Return ret
        End Function
        ''' <summary>
        ''' Checks only the last entry for "!done", so it suits lists that still carry it, such as
        ''' those from Read or from ReadToEnd with ReadWithDone True.
        ''' </summary>
        Public Function ActionIsDone(ret As List(Of String)) As Boolean
            If ret.Count > 0 Then
                If ret(ret.Count - 1).Contains("!done") Then Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Only the GUID is stored; settings, state object and version are found or filled later
        ''' through ParentGUID and Login.
        ''' </summary>
        Public Sub New(_ParentGUID As Long)
            ParentGUID = _ParentGUID
        End Sub
        ''' <summary>
        ''' Per-instance lock around every stream write and read. Monitor locks are re-entrant, so
        ''' Send taking it again inside a caller's SyncLock, as in LoginAPI_2 and Send3, does not
        ''' block.
        ''' </summary>
        Friend ReadOnly NetworkLock As New Object
    End Class
End Namespace
