' Runs a background TCP client loop that connects to a server on port 7401, performs a
' key-exchange handshake and then exchanges encrypted, null-terminated messages. The go loop
' drives the connection: it connects, sends CRYPTO_LOGIN with random key bytes, then keeps calling
' Read and sends a ping every 30 seconds. Read assembles the incoming bytes into messages and
' passes them to ProcessCommand. ProcessCommand builds the Crypto object on ACCEPT, logs in, and
' updates shared balance, login and dial-up state. TerminateConnection resets the socket and the
' HahdShake flag so that go starts a new handshake.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports DotRas ' подключаем пространство имён

Public Class MikroBG_Data_Transfer
    ''' <summary>
    ''' Replaced with a fresh instance on every connect attempt and in TerminateConnection, so
    ''' Connected reads False again and go reconnects.
    ''' </summary>
    Public Tclient As New TcpClient
    Public Tstream As NetworkStream
    Public myReadBuffer() As Byte
    ''' <summary>
    ''' Stays Nothing until an ACCEPT reply arrives; an encrypted Send made before that fails inside
    ''' its Try and only sets ErrStr.
    ''' </summary>
    Friend Crp As Crypto
    Public ErrStr As String = ""
    ''' <summary>
    ''' Lets a connection error show one dialog; go clears it after showing, so repeated failures
    ''' stay silent until it is set again.
    ''' </summary>
    Public AcceptedMessages As Boolean = False
    ''' <summary>
    ''' The 16 random client bytes sent in CRYPTO_LOGIN, kept so that ACCEPT can build the second
    ''' Crypto key from them.
    ''' </summary>
    Dim CA() As Byte
    ''' <summary>
    ''' Once True, ProcessCommand decrypts every incoming message; ACCEPT sets it and
    ''' TerminateConnection clears it.
    ''' </summary>
    Friend HahdShake As Boolean = False
    ''' <summary>
    ''' Separates the fields inside one message, while vbNullChar separates whole messages.
    ''' </summary>
    Const vbSoh As String = Chr(1)
    Private Shared ReadOnly SecureRng As New System.Security.Cryptography.RNGCryptoServiceProvider

    ''' <summary>
    ''' Returns a value from 0 to MaxValue-1 taken from four random bytes, e.g. MaxValue 85 gives
    ''' 0..84; a MaxValue of 0 or less always returns 0.
    ''' </summary>
    Private Shared Function SecureNext(ByVal MaxValue As Integer) As Integer
        If MaxValue <= 0 Then Return 0
        Dim Buf(3) As Byte
        SecureRng.GetBytes(Buf)
        Return CInt(BitConverter.ToUInt32(Buf, 0) Mod CUInt(MaxValue))
    End Function

    ''' <summary>
    ''' Runs forever on its own thread with a 15 ms pause per pass; nothing is done while SrvIP is
    ''' empty, and a reconnect is only attempted once LoginAcceptd is set.
    ''' </summary>
    Public Sub go()
        While True
            If SrvIP.Length > 0 Then
                If Tclient.Connected = False Then
                    If LoginAcceptd Then
                        Try
                            If SrvIP.Length = 0 Then
                                Exit While
                            End If

                            ' CheckIP is pointed at a throwaway TextBox and reports its verdict
                            ' through the ForeColor; Bad_Data_Color means the text is not an IP,
                            ' so it is resolved through DNS.
                            Dim TestBox As New TextBox
                            TestBox.Text = SrvIP
                            CheckIP(TestBox, True, -1)
                            Dim IP_CLT As String
                            If TestBox.ForeColor = Bad_Data_Color Then
                                ' это не IP
                                IP_CLT = Net.Dns.GetHostEntry(SrvIP).AddressList(0).ToString
                            Else
                                ' это Ip
                                IP_CLT = SrvIP
                            End If
                            Tclient = New TcpClient
                            Tclient.Connect(SrvIP, 7401)
                            Tstream = Tclient.GetStream

                            ' The three limits of 0, 63 and 85 sit at indexes 5, 6 and 9, and
                            ' SecureNext(0) makes index 5 always 0.
                            CA = {SecureNext(255), SecureNext(255), SecureNext(255), SecureNext(255), SecureNext(255),
                                  SecureNext(0), SecureNext(63), SecureNext(255), SecureNext(255), SecureNext(85),
                                  SecureNext(255), SecureNext(255), SecureNext(127), SecureNext(255), SecureNext(255), SecureNext(255)}
                            ' Indexes 12, 9 and 6 go out multiplied by 2, 3 and 4; e.g. CA(12)=100
                            ' is sent as "200", CA(9)=50 as "150" and CA(6)=10 as "40". Each value
                            ' is followed by SOH.
                            Dim SB As New Text.StringBuilder
                            For I As Integer = 0 To 15
                                Select Case I
                                    Case 12
                                        ' это прочность шифра
                                        SB.Append(CStr(CA(I) * 2) & vbSoh)
                                    Case 9
                                        ' это делитель байт
                                        SB.Append(CStr(CA(I) * 3) & vbSoh)
                                    Case 6
                                        ' это расстояние между блоками двоичного представления
                                        SB.Append(CStr(CA(I) * 4) & vbSoh)
                                    Case Else
                                        SB.Append(CStr(CA(I)) & vbSoh)
                                End Select
                            Next
                            ' The handshake goes out unencrypted because no Crypto exists yet; if
                            ' the ACCEPT reply is not there for this Read, a later Read in the
                            ' connected branch picks it up.
                            Send("CRYPTO_LOGIN" & vbSoh & SB.ToString, True)
                            Read()
                            ErrStr = ""
                        Catch ex As System.Exception
                            ErrStr = "Ошибка подключения"
                            If AcceptedMessages And HideMSG = False Then
                                If SrvLogin.Length > 0 Then
                                    Mform.Invoke(Sub() MsgBox3(ErrStr, MsgBoxStyle.Exclamation, True))
                                Else
                                    Mform.Invoke(Sub() Mform.ShowConfig())
                                End If
                                AcceptedMessages = False
                            End If
                            ' Waits about a second before the next attempt so that an unreachable
                            ' server is not retried every 15 ms.
                            Thread.Sleep(999)
                        End Try
                    End If
                Else
                    Read()
                    ' The ping is sent encrypted, because Send defaults NoCrypted to False.
                    If (Now - LastPingTime).TotalSeconds > 30 Then
                        Send("ping", False)
                        LastPingTime = Now
                    End If
                End If
            End If
            Thread.Sleep(15)
        End While
    End Sub
    ''' <summary>
    ''' Each message ends with a null character so the receiver can split the stream; encrypted
    ''' messages are Base64 text of the Crypto output. Write errors only set ErrStr, and the broken
    ''' socket is handled later by Read.
    ''' </summary>
    Public Sub Send(ByVal Msg As String, Optional ByVal NoCrypted As Boolean = False)
        Try
            Dim FullLenByte As Byte()
            Dim Arr() As Byte
            If NoCrypted Then
                FullLenByte = GetByteMessage(Msg & vbNullChar, False)
                Tstream.Flush()
                Tstream.Write(FullLenByte, 0, FullLenByte.Length)
                Tstream.Flush()
            Else
                Arr = GetByteMessage(GenerateBASE64_2(Crp.Encrypt(Msg, True)) & vbNullChar, False)
                Tstream.Flush()
                Tstream.Write(Arr, 0, Arr.Length)
                Tstream.Flush() '   лучше чуть более медленная передача, но 100% гарантированная И поэтому безопасная :D
            End If
        Catch ex As System.Exception
            ErrStr = "Ошибка подключения"
        End Try
    End Sub

    ''' <summary>
    ''' Reads only when data is waiting, so go never blocks here; any failure, including a closed
    ''' stream, ends the connection through TerminateConnection.
    ''' </summary>
    Public Sub Read()
        Try
            If Tstream.DataAvailable Then
                Dim Mes() As Byte
                ReDim Mes(8192)
                Tstream.Flush()
                ' Reads at most 8192 bytes into the 8193-byte buffer, then trims the buffer to the
                ' count actually read.
                Dim FLength As Long = Tstream.Read(Mes, 0, Mes.Length - 1)
                ReDim Preserve Mes(0 To FLength - 1)

                Dim FirstByte As Boolean = False
                Dim sb As New StringBuilder
                sb.Append(GetStringFromBytes(Mes, FirstByte))
                ' Keeps reading 35000-byte chunks until GetStringFromBytes hands back a True flag,
                ' so a message longer than one read is joined before it is split.
                While FirstByte = False
                    ReDim Mes(35000)
                    Tstream.Flush()
                    Dim Prg As Integer = Tstream.Read(Mes, 0, 35000)
                    ' A read of zero bytes means the peer closed the socket; the exception sends
                    ' control to TerminateConnection.
                    If Prg = 0 Then Throw New IO.EndOfStreamException()
                    ReDim Preserve Mes(0 To Prg - 1)
                    FLength += Prg
                    sb.Append(GetStringFromBytes(Mes, FirstByte))
                End While
                ' Splitting on null characters yields one element per message plus an empty one
                ' after the last terminator, which ProcessCommand skips because of its length
                ' check.
                ProcessCommand(Split(sb.ToString, vbNullChar))
            End If
        Catch ex As System.Exception
            ErrStr = "Ошибка подключения"
            TerminateConnection(ex)
        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets every reset step run even when Tstream was never created or the
    ''' close throws.
    ''' </summary>
    Public Sub TerminateConnection(Optional ByVal ex As System.Exception = Nothing)
        ' закрываем логин/пароль
        On Error Resume Next
        Tclient.Close()
        Tstream.Close()
        Mform.Invoke(Sub() Mform.ConnectBTN.Image = If(IsNothing(PlayButton), My.Resources.player_play_24, PlayButton))
        Mform.Invoke(Sub() Mform.BallanceVal.Visible = False)
        LoginState = False
        ' Cleared so that after reconnecting the unencrypted ACCEPT reply is not passed through
        ' Decrypt.
        HahdShake = False
        Tclient = New TcpClient
    End Sub

    ''' <summary>
    ''' Handles each message in turn; a failure inside one command is logged and the loop moves on
    ''' to the next, but a Decrypt failure sits outside that Try and ends the connection through
    ''' Read.
    ''' </summary>
    Public Function ProcessCommand(ByVal CMDs() As String) As Object
        For Each CMD As String In CMDs
            If HahdShake Then
                CMD = Crp.Decrypt(BASE64ToString(CMD), True)
            End If
            Try
                If CMD.Length > 2 Then

                    ' Field 0 is the command name; field 1 is split on "||" into CT1, which stays
                    ' empty for messages with a single field.
                    Dim CMDStr() As String = Split(CMD, vbSoh)
                    Dim CT1() As String
                    ReDim CT1(-1)
                    If CMDStr.Length > 1 Then
                        CT1 = Split(CMDStr(1), "||")
                    End If
                    Select Case CMDStr(0)
                        Case "ACCEPT"
                            ' Fields 1 to 16 are the server's key values; fields 5, 8 and 15 come
                            ' scaled by 2, 3 and 4 and are divided back, e.g. "200"/2 gives 100. A
                            ' value above 255 makes CByte throw, and the outer Try logs it.
                            If CMDStr.Length >= 18 Then
                                CMDStr(5) = Int(CMDStr(5)) / 2
                                CMDStr(8) = Int(CMDStr(8)) / 3
                                CMDStr(15) = Int(CMDStr(15)) / 4
                                ' The server values and the stored CA bytes are each reordered
                                ' into a 16-byte array, and both arrays go to the Crypto
                                ' constructor.
                                Dim InvertCA() As Byte = {CA(5), CA(12), CA(6), CA(14), CA(4), CA(13), CA(15),
                                                          CA(1), CA(3), CA(11), CA(0), CA(10), CA(8), CA(2), CA(7), CA(9)}
                                Crp = New Crypto({CByte(CMDStr(8)), CByte(CMDStr(11)), CByte(CMDStr(12)), CByte(CMDStr(4)),
                                                       CByte(CMDStr(1)), CByte(CMDStr(15)), CByte(CMDStr(10)), CByte(CMDStr(9)),
                                                       CByte(CMDStr(3)), CByte(CMDStr(2)), CByte(CMDStr(14)), CByte(CMDStr(6)),
                                                       CByte(CMDStr(16)), CByte(CMDStr(7)), CByte(CMDStr(13)), CByte(CMDStr(5))},
                                                      InvertCA)
                                HahdShake = True
                                ' The login is the first encrypted message and carries only MD5
                                ' hashes of the login and password, separated by "||".
                                Send("login" & vbSoh & GenerateMD5(SrvLogin) & "||" & GenerateMD5(SrvPass), False)
                            End If

                        Case "ballance"
                            ' With fewer than four parts, or a fifth part of "False", the first
                            ' three parts are balance, days and currency; otherwise part 3 is
                            ' split on a space, e.g. "12 x" gives Ballance 12 and CurrencyName
                            ' "x".
                            If CT1.Length < 4 OrElse CT1(4) = "False" Then
                                Ballance = CT1(0)
                                BallanceDays = CT1(1)
                                CurrencyName = " " & CT1(2)
                                DaysBallance = False
                            Else
                                Dim SIX() As String = Split(CT1(3), " ")
                                DaysBallance = True
                                If IsNumeric(SIX(0)) Then
                                    Ballance = CSng(SIX(0))
                                    BallanceDays = SIX(0)
                                Else
                                    Ballance = 0
                                    BallanceDays = "?"
                                End If
                                CurrencyName = SIX(1)
                            End If
                            ' Parts 5 to 10 are optional; assignment stops at the first missing
                            ' index, and the values set before it are kept.
                            Try
                                PromisePayVisible = CBool(CT1(5))
                                PromisePayCost = CT1(7)
                                TurboVisible = CBool(CT1(6))
                                TurboCost = CT1(8)
                                BallanceDays2 = CT1(9)
                                MySite = CT1(10)
                            Catch ex As System.Exception

                            End Try

                        Case "msg"
                            Try
                                Mform.Invoke(Sub() MsgBox3(CT1(0), MsgBoxStyle.Information, False))
                                ' Brings this application's window to the front after the dialog;
                                ' failures are ignored.
                                AppActivate(My.Application.Info.AssemblyName)
                            Catch ex As System.Exception

                            End Try

                        Case "alert"
                            Try
                                Mform.Invoke(Sub() MsgBox3(CT1(0), MsgBoxStyle.Exclamation, False))
                                AppActivate(My.Application.Info.AssemblyName)
                            Catch ex As System.Exception

                            End Try

                        Case "goodlogin"
                            LoginState = True
                            Mform.Invoke(Sub() Mform.ConnectBTN.Image = If(IsNothing(StopButton), My.Resources.Stop4, StopButton))
                            ' Cleared here and set by pppcfg.
                            MePPP = False

                        Case "badlogin"
                            LoginState = False
                            Mform.Invoke(Sub() Mform.ConnectBTN.Image = If(IsNothing(PlayButton), My.Resources.player_play_24, PlayButton))
                            TerminateConnection()
                            ' Only shows feedback when the settings were just changed: the config
                            ' window on first start, otherwise an error box. ConfigChanged is
                            ' reset in every case, so the next badlogin stays silent.
                            If ConfigChanged Then
                                If FirstStarted Then
                                    FirstStarted = False
                                    Mform.Invoke(Sub() Mform.ShowConfig())
                                Else
                                    Mform.Invoke(Sub() MsgBox3("Неправильный логин или пароль!", MsgBoxStyle.Exclamation, False))
                                End If
                            End If
                            ConfigChanged = False

                        ' CT1(0) is the server address, CT1(1) the connection kind ("any", "pppoe"
                        ' or "pptp") and CT1(2) the entry name, which defaults to "Internet";
                        ' nothing happens without three parts and a non-empty address.
                        Case "pppcfg"
                            Try
                                MePPP = True
                                Dim SystemDrive As String = Environ("SYSTEMDRIVE")
                                If CT1.Length > 2 Then
                                    If CT1(2).Length = 0 Then CT1(2) = "Internet"
                                    If CT1(0).Length > 0 Then
                                        MyPPPName = CT1(2)
                                        Dim Stat As String = ""

                                        Dim phoneBook As New RasPhoneBook()
                                        ' открываем книгу, если она ещё не открыта. 
                                        ' путь к ней по умолчанию. см. Path
                                        ' по умолчанию выводятся все записи - и pppoe, и pptp
                                        Try
                                            phoneBook.Open()
                                        Catch ex As System.Exception
                                            ' A phone book that cannot be opened leads straight to
                                            ' the elevated restart below.
                                            GoTo RestBook
                                        End Try
                                        MyPPPPath = phoneBook.Path
                                        Dim PPPFounded As Boolean = False
                                        Dim EntryType_ As Integer = 2
                                        ' The code treats entry type 1 as PPPoE and 2 as every
                                        ' other kind when comparing existing entries.
                                        If CT1(1) = "pppoe" Then EntryType_ = 1


                                        ' Walks backwards so that removing an entry does not shift
                                        ' the ones not yet checked; a same-named entry (case
                                        ' ignored) of another type is removed, and a matching one
                                        ' is reused.
                                        For I As Integer = phoneBook.Entries.Count - 1 To 0 Step -1
                                            If phoneBook.Entries(I).Name.ToUpper = CT1(2).ToUpper Then
                                                If phoneBook.Entries(I).EntryType <> EntryType_ Then
                                                    phoneBook.Entries(I).Remove()
                                                Else
                                                    PPPFounded = True
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        If PPPFounded Then GoTo ConnectBook

                                        Dim identity As System.Security.Principal.WindowsIdentity
                                        Dim principal As System.Security.Principal.WindowsPrincipal
                                        Dim isAdmin As Boolean
                                        identity = System.Security.Principal.WindowsIdentity.GetCurrent()
                                        principal = New System.Security.Principal.WindowsPrincipal(identity)
                                        isAdmin = principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
                                        ' Without administrator rights the program starts a copy
                                        ' of itself with the runas verb and closes the main form.
                                        If Not isAdmin Then
RestBook:
                                            Dim info As New ProcessStartInfo()
                                            info.Verb = "runas" ' вот оно - волшебство))
                                            info.FileName = Application.ExecutablePath
                                            Process.Start(info)
                                            Mform.Invoke(Sub() Mform.Close())
                                        End If

                                        Dim entry As RasEntry = Nothing

                                        Select Case CT1(1)
                                            Case "any"
                                                ' используем устройство VPN (автоопределение PPTP/L2TP)
                                                entry = RasEntry.CreateVpnEntry(CT1(2), CT1(0), RasVpnStrategy.PptpFirst,
                                                    RasDevice.GetDeviceByName("(PPTP)", RasDeviceType.Vpn))

                                            Case "pppoe"
                                                ' используем устройство PPPoE
                                                entry = RasEntry.CreateBroadbandEntry(CT1(2), RasDevice.GetDeviceByName("(PPPoE)", RasDeviceType.PPPoE))

                                            Case "pptp"
                                                ' используем устройство PPTP
                                                entry = RasEntry.CreateVpnEntry(CT1(2), CT1(0), RasVpnStrategy.PptpFirst,
                                                    RasDevice.GetDeviceByName("(PPTP)", RasDeviceType.Vpn))
                                        End Select

                                        ' An unknown kind leaves entry as Nothing, so no entry is
                                        ' added, but ConnectPPP still runs with the name.
                                        If Not IsNothing(entry) Then
                                            ' The entry is added to the book first, then its
                                            ' credentials and options are set and written by
                                            ' Update; a desktop shortcut is made only for a newly
                                            ' created entry.
                                            phoneBook.Entries.Add(entry) ' добавляем запись
                                            Dim credentials As System.Net.NetworkCredential
                                            credentials = New System.Net.NetworkCredential(SrvLogin, SrvPass)
                                            ' устанавливаем пароль (если необходимо)
                                            entry.UpdateCredentials(credentials)
                                            entry.Options.PreviewDomain = False ' не отображать домен
                                            ' шифрование по умолчанию - используем это. 
                                            entry.EncryptionType = RasEncryptionType.Optional
                                            entry.Update() ' обновляем запись
                                            CreateShortcut(CT1(2))
                                        End If

ConnectBook:
                                        ' Both the reused and the new entry are dialled with the
                                        ' book's path, after which the book is disposed; errors
                                        ' anywhere in pppcfg are ignored.
                                        ConnectPPP(CT1(2), phoneBook.Path)
                                        phoneBook.Dispose()
                                    End If
                                End If
                            Catch ex As System.Exception

                            End Try

                        Case "kick"
                            ' The server can end the session on its own, and go then reconnects on
                            ' a later pass.
                            TerminateConnection()

                        Case "RTFMSG"
                            ' Text of two characters or fewer is ignored.
                            If CT1(0).Length > 2 Then
                                Mform.Invoke(Sub() Mform.ShowRTFMSG(CT1(0)))
                            End If


                    End Select
                End If
            Catch ex As System.Exception
                ErrorToLog(ex)
            End Try

        Next
        ' Always returns False; callers get nothing from the result.
        Return False
    End Function
End Class
