' Shared state and helpers for a tray agent. Module-level fields hold the server address, login,
' password and the window and dial-up settings. ReadCFG loads them from one "||"-separated
' registry value, SaveCFG writes them back, and the forms and background threads read them
' directly. Main wires a UDP listener thread and a transfer thread to the main form before running
' it. Text helpers turn strings into bytes, either one character per byte or through code page
' 1251, and base64 wraps the encrypted password. Network helpers reset adapters to DHCP through
' netsh, dial or hang up a RAS entry, and recreate a desktop shortcut.
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports DotRas


Module MikroCore

    Friend TrayIcon As Icon
    Friend StopButton As Image
    Friend PlayButton As Image

    ''' <summary>
    ''' CheckIP paints a checked text box with one of these two colors and also returns that color.
    ''' </summary>
    Friend Good_Data_Color As Drawing.Color = Drawing.Color.Black
    Friend Bad_Data_Color As Drawing.Color = Drawing.Color.Red

    Friend HideMSG As Boolean
    ''' <summary>
    ''' Both objects are created when the module is first used, so Main and every helper share the
    ''' same form and transfer instance.
    ''' </summary>
    Friend Agent As New MikroBG_Data_Transfer
    Friend Mform As New MikroMainForm


    Friend SrvIP As String = ""

    Friend SrvLogin As String = ""
    Friend SrvPass As String = ""

    ''' <summary>
    ''' Filled from the registry by ReadCFG and written back by SaveCFG. SrvPass is kept in memory
    ''' as plain text and is encrypted only in the stored value.
    ''' </summary>
    Friend ReadIP As Boolean = False
    Friend ReadedIP As String = ""

    Friend Crp As New Crypto
    Friend Write_Logs As Boolean = False


    Friend FirstStarted As Boolean = True
    Friend LoginState As Boolean = False
    Friend LoginAcceptd As Boolean = False

    Friend NeedChanegeIP As Boolean = False

    Friend Ballance As Single = 0
    Friend BallanceDays As String = ""
    Friend BallanceDays2 As String = ""
    Friend CurrencyName As String = "руб."
    Friend MySite As String = ""


    Friend PromisePayVisible As Boolean = False
    Friend TurboVisible As Boolean = False
    Friend PromisePayCost As String = ""
    Friend TurboCost As String = ""

    ''' <summary>
    ''' ConnectPPP and DisconnectPPP do nothing while this is False.
    ''' </summary>
    Friend MePPP As Boolean = False
    ''' <summary>
    ''' The entry name that ConnectPPP and DisconnectPPP look for among the active RAS connections.
    ''' </summary>
    Friend MyPPPName As String = "Internet"
    Friend MyPPPPath As String = "Internet"

    Friend GlobalGoodIP As String = ""

    Friend OnTray As Boolean = False
    Friend DisableChangeIP As Boolean = False
    Friend DaysBallance As Boolean = False

    Friend FRMsTopMost As Boolean = False

    Friend LastPingTime As DateTime = Now

    Friend ConfigChanged As Boolean = True


    Friend Property NoConnectAgain() As Boolean
        Get
            Return _NoConnectAgain
        End Get
        Set(ByVal value As Boolean)
            _NoConnectAgain = value
        End Set
    End Property

    Private _NoConnectAgain As Boolean = False

    ''' <summary>
    ''' Start: the server search listener and the network thread (started by the main form when shown) are set up,
    ''' then the main form runs. /DIAGNOSE (the elevated restart asked by ChangeToDHCP) repairs the network as the
    ''' main form loads, where the repair's request to close (after handing over to an elevated copy) ends the start.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        ' The handler is attached before Application.Run, so the repair runs inside the form's
        ' Load event.
        If Command.ToUpper.Contains("/DIAGNOSE") Then AddHandler Mform.Load, Sub() ChangeToDHCP()

        Dim Reader As New MikroUDP_Receiver
        Dim UDP_Listener As New Threading.Thread(AddressOf Reader.Listen)
        ' As a background thread, the listener cannot keep the process alive once the main form's
        ' message loop ends.
        UDP_Listener.IsBackground = True
        UDP_Listener.Start()

        Mform.Agent_Connector = New Threading.Thread(AddressOf Agent.go)
        Mform.Agent_Connector.IsBackground = True
        Application.Run(Mform)
    End Sub



    ''' <summary>
    ''' Every error in this routine is skipped. A stored value with fewer fields makes the
    ''' out-of-range reads fail quietly, and the matching settings keep their current values.
    ''' </summary>
    Public Sub ReadCFG()
        On Error Resume Next

        If IsNothing(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MikroAgent", "Config", Nothing)) = False Then

            Dim sCFG As String

            sCFG = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MikroAgent", "Config", Nothing)

            If IsNothing(sCFG) = False Then

                ' The field order matches SaveCFG: server, login, base64 password, topmost flag,
                ' PPP name, PPP path, a constant 1, tray flag.
                Dim ListCFG() As String = Split(sCFG, "||")


                SrvIP = ListCFG(0)
                SrvLogin = ListCFG(1)

                Dim Crp2 = New Crypto
                Dim tmpPassDecrypted As String = ""
                ' This mirrors SaveCFG: base64 is undone byte-for-character first, then
                ' Crypto.Decrypt is applied.
                tmpPassDecrypted = Crp2.Decrypt(BASE64ToString(ListCFG(2)), False)

                ' A stored value that fails to decrypt, or that yields nothing even though it is
                ' not empty, is taken as the password exactly as stored.
                If Crp2.FindError Or (tmpPassDecrypted.Length = 0 And ListCFG(2).Length > 0) Then
                    SrvPass = ListCFG(2)
                Else
                    SrvPass = tmpPassDecrypted
                End If
                Crp2 = Nothing


                ' SaveCFG writes the flags through Int, so they are read back as numeric text
                ' converted to Boolean, where any non-zero value gives True.
                FRMsTopMost = ListCFG(3)

                MyPPPName = ListCFG(4)
                MyPPPPath = ListCFG(5)

                OnTray = ListCFG(7)

                ' A value of six or fewer fields lacks the constant marker and the tray flag that
                ' SaveCFG always writes, and such a value sets NeedChanegeIP.
                If ListCFG.Length <= 6 Then
                    NeedChanegeIP = True
                End If

            End If

        End If

    End Sub

    Public Sub SaveCFG()
        Try
            Dim Mcrp = New Crypto
            ' All eight fields go into one registry string. Index 6 is the constant "1", which
            ' lets ReadCFG tell a value written here from a shorter one.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MikroAgent", "Config", SrvIP & "||" & SrvLogin & "||" & GenerateBASE64_2(Mcrp.Encrypt(SrvPass, False)) & "||" & Int(FRMsTopMost) & "||" & MyPPPName & "||" & MyPPPPath & "||1||" & Int(OnTray))
            Mcrp = Nothing
        Catch ex As Exception
            MsgBox2(ex)
        End Try
    End Sub

    Public Sub MsgBox2(ByVal ex As Exception)
        MsgBox(ex.Message & vbNewLine & vbNewLine & "Stack:" & vbNewLine & ex.StackTrace, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Each character becomes one byte (its Asc code) before base64 encoding. For example, "AB"
    ''' gives bytes 65 and 66 and the result "QUI=".
    ''' </summary>
    Friend Function GenerateBASE64_2(ByVal SourceText As String) As String

        Dim newEncoding As [Byte]() = GetByteArrayFromString(SourceText)

        Dim encode As String
        encode = System.Convert.ToBase64String(newEncoding)

        Return encode
    End Function

    Friend Function GetByteArrayFromString(ByVal Text As String) As Byte()
        ' For an empty string this declares a zero-length array, so the result is an empty byte
        ' array.
        Dim b(0 To Text.Length - 1) As Byte
        For i As Integer = 0 To Text.Length - 1
            b(i) = CByte(Asc(Text(i)))
        Next
        Return b
    End Function

    ''' <summary>
    ''' This is the inverse of GenerateBASE64_2. It passes True so that a decoded "||" stays intact,
    ''' because the decrypted password needs the exact bytes.
    ''' </summary>
    Friend Function BASE64ToString(ByVal SourceText As String) As String

        Dim newBytes As [Byte]() = System.Convert.FromBase64String(SourceText)
        Return GetStringFromByteArray(newBytes, True)

    End Function

    Friend Function GetStringFromByteArray(ByVal buf() As Byte, Optional ByVal NoReplaceCommandChars As Boolean = False) As String
        Dim sb As New StringBuilder(buf.Length)

        For Each b As Byte In buf
            sb.Append(Chr(b))
        Next

        If NoReplaceCommandChars = True Then
            Return sb.ToString
        Else
            Return sb.ToString.Replace("||", "/*/")
        End If
    End Function


    ''' <summary>
    ''' By default the text is encoded with Windows code page 1251. ByteToByte instead takes each
    ''' character's Asc code as one byte, matching GetByteArrayFromString.
    ''' </summary>
    Public Function GetByteMessage(ByVal Msg As String, Optional ByVal ByteToByte As Boolean = False) As Byte()
        If ByteToByte = False Then
            Dim enc As System.Text.Encoding = Text.Encoding.GetEncoding(1251)
            Return enc.GetBytes(Msg)
        Else
            Dim myByte(0 To Msg.Length - 1) As Byte
            For i As Integer = 0 To Msg.Length - 1
                myByte(i) = CByte(Asc(Msg(i)))
            Next
            Return myByte
        End If
    End Function

    ''' <summary>
    ''' EndSentence is only ever set to True here, never reset. An empty buffer returns "" and
    ''' leaves it untouched, and a trailing null byte is kept in the decoded string.
    ''' </summary>
    Public Function GetStringFromBytes(ByVal Bbuf() As Byte, Optional ByRef EndSentence As Boolean = False) As String
        If Bbuf.Length = 0 Then
            Return ""
        End If

        Dim EndCHR$ = Chr(Bbuf(Bbuf.Length - 1))
        If EndCHR = vbNullChar Then EndSentence = True

        Dim enc As System.Text.Encoding = Text.Encoding.GetEncoding(1251)

        Return enc.GetString(Bbuf)
    End Function


    ''' <summary>
    ''' The MD5 hash is computed over the UTF-16 little-endian bytes of the text, so the base64
    ''' result is always 24 characters long.
    ''' </summary>
    Public Function GenerateMD5(ByVal SourceText As String) As String


        Dim uEncode As New UnicodeEncoding()
        Dim bytSource() As Byte
        Dim bytHash() As Byte


        bytSource = uEncode.GetBytes(SourceText)


        Dim b64Encode As New MD5CryptoServiceProvider()
        bytHash = b64Encode.ComputeHash(bytSource)

        Return Convert.ToBase64String(bytHash)
    End Function

    ''' <summary>
    ''' The sender is late-bound: it needs a text property to read and a forecolor property, which
    ''' is set to the result color.
    ''' </summary>
    Public Function CheckIP(ByVal sender As Object, Optional ByVal NoCheckUserCollision As Boolean = False, Optional ByVal TikInd As Integer = -1) As Drawing.Color
        On Error Resume Next

        Dim Iarray() As String
        Dim IsGoodIP As Boolean = True

        Iarray = Split(sender.text, ".")

        ' UBound differs from 3 unless there are exactly four parts. "1.2.3" gives UBound 2 and is
        ' rejected.
        If UBound(Iarray) <> 3 Then
            IsGoodIP = False
        End If

        For Each IPb As String In Iarray
            If Not IsNumeric(IPb) Then
                IsGoodIP = False
                Exit For
            End If

            If Math.Round(CSng(IPb)) <> CDbl(IPb) Then
                IsGoodIP = False
                Exit For
            End If

            If Math.Abs(CSng(IPb)) <> CDbl(IPb) Then
                IsGoodIP = False
                Exit For
            End If

            If CSng(IPb) > 255 Then
                IsGoodIP = False
                Exit For
            End If

        Next IPb

        If IsGoodIP = False Then
            sender.forecolor = Bad_Data_Color
            Return Bad_Data_Color
        Else
            sender.forecolor = Good_Data_Color
            Return Good_Data_Color
        End If

    End Function

    ''' <summary>
    ''' Each entry appends the time with the message, the stack trace and a blank line, using the
    ''' fixed file number 2. It writes only when Write_Logs is set.
    ''' </summary>
    Public Sub ErrorToLog(ByVal ex As Exception)
        On Error Resume Next

        If Write_Logs = False Then
            Exit Sub
        End If

        FileOpen(2, My.Application.Info.Description & "\Log.txt", OpenMode.Append, OpenAccess.Write, OpenShare.Shared)
        PrintLine(2, Now & " || " & ex.Message)
        PrintLine(2, ex.StackTrace)
        PrintLine(2, vbNewLine)
        FileClose(2)
    End Sub


    Public Sub MsgBox3(ByVal Msg As String, ByVal MsgOption As Integer, Optional ByVal Diagnose As Boolean = False)

        Dim GMessager As New MikroScriptMSG

        ' 48 is the value of MsgBoxStyle.Exclamation, and it switches the dialog to the warning
        ' image.
        If MsgOption = 48 Then
            GMessager.StateImage.Image = My.Resources.warning_48_6952
        End If

        GMessager.LblMsg.Text = Msg

        GMessager.ParentFRM = My.Forms.MikroMainForm

        GMessager.Diagnose.Visible = Diagnose

        ' The dialog is placed above and to the left of the main form, with a 10-pixel gap, and
        ' then shown modally.
        GMessager.Location = New Drawing.Point(Mform.Left - GMessager.Width - 10, Mform.Top - GMessager.Height - 10)

        GMessager.ShowDialog()
    End Sub


    Public Sub CenterMe(ByVal FRM As Form)
        On Error Resume Next
        ' A form whose Left is still 0 is taken as not yet placed. For example, a working area
        ' 1920 wide and a form 400 wide give Left = (1920-400)\2 = 760.
        If FRM.Left = 0 Then
            FRM.Location = New System.Drawing.Point((My.Computer.Screen.WorkingArea.Size.Width - FRM.Width) \ 2, (My.Computer.Screen.WorkingArea.Size.Height - FRM.Height) \ 2)
        End If
    End Sub


    Public Function ChangeToDHCP() As Boolean
        On Error Resume Next

        Dim principal As System.Security.Principal.WindowsPrincipal
        principal = New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())

        Dim IsAdmin As Boolean = principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)

        ' Without administrator rights, an elevated copy is started with /DIAGNOSE, which Main
        ' turns into a DHCP repair on load, and the main form is asked to close.
        If IsAdmin = False Then
            Dim su As New ProcessStartInfo
            su.Verb = "runas"
            su.Arguments = " /DIAGNOSE"
            su.FileName = Application.ExecutablePath
            System.Diagnostics.Process.Start(su)
            Mform.Close()
        End If


        Dim listAdapters() As System.Net.NetworkInformation.NetworkInterface = NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Dim TheNetworkCardCard As Object = Nothing
        Dim TheWiFI As Object = Nothing
        Dim cmdline As String

        Dim EthernetCount As Integer = 0
        Dim WiFiCount As Integer = 0

        ' Adapters whose description mentions VMware are skipped. Each variable keeps the last
        ' matching adapter, while the counts record how many matched.
        For Each net_work_interface As System.Net.NetworkInformation.NetworkInterface In listAdapters

            If net_work_interface.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.Ethernet Or net_work_interface.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.GigabitEthernet Then
                If net_work_interface.Description.Contains("VMware") = False Then
                    TheNetworkCardCard = net_work_interface
                    EthernetCount += 1
                End If
            End If

            If net_work_interface.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.Wireless80211 Then
                If net_work_interface.Description.Contains("VMware") = False Then
                    TheWiFI = net_work_interface
                    WiFiCount += 1
                End If
            End If

        Next net_work_interface

        ' Adapters are changed only when exactly one of that kind exists. Address and DNS are
        ' reset to DHCP and the interface is enabled, each netsh call waiting for the previous one
        ' to finish.
        If EthernetCount = 1 Then
            If IsNothing(TheNetworkCardCard) = False Then
                cmdline = "netsh interface ip set address name=" & Chr(34) & TheNetworkCardCard.Name & Chr(34) & " dhcp "
                Shell(cmdline, vbHide, True)
                cmdline = "netsh interface ip set dns name=" & Chr(34) & TheNetworkCardCard.Name & Chr(34) & " dhcp "
                Shell(cmdline, vbHide, True)
                cmdline = "netsh interface set interface " & Chr(34) & TheNetworkCardCard.name & Chr(34) & " enabled"
                Shell(cmdline, vbHide, True)
            End If
        End If


        If WiFiCount = 1 Then
            If IsNothing(TheWiFI) = False Then
                cmdline = "netsh interface ip set address name=" & Chr(34) & TheWiFI.Name & Chr(34) & " dhcp "
                Shell(cmdline, vbHide, True)
                cmdline = "netsh interface ip set dns name=" & Chr(34) & TheWiFI.Name & Chr(34) & " dhcp "
                Shell(cmdline, vbHide, True)
                cmdline = "netsh interface set interface " & Chr(34) & TheWiFI.name & Chr(34) & " enabled"
                Shell(cmdline, vbHide, True)
            End If
        End If

        ' The result is True whenever the Ethernet count or the Wi-Fi count is not exactly 1. For
        ' example, one Ethernet card and no Wi-Fi gives WiFiCount 0 and True, while one of each
        ' gives False.
        Return EthernetCount = 0 Or EthernetCount > 1 Or (WiFiCount = 0 Or WiFiCount > 1)

    End Function
    Public Sub ConnectPPP(ByVal Name As String, ByVal Path As String)

        On Error Resume Next
        If MePPP = False Then
            Exit Sub
        End If

        ' The check looks for MyPPPName, not the Name argument, and returns early if that entry is
        ' already connected.
        For Each ActiveConnection As RasConnection In RasConnection.GetActiveConnections
            If ActiveConnection.EntryName = MyPPPName Then
                Exit Sub
            End If
        Next

        Dim dialer As New RasDialer()
        dialer.EntryName = Name
        dialer.PhoneBookPath = Path
        dialer.Credentials = New System.Net.NetworkCredential(SrvLogin, SrvPass)
        ' DialAsync returns at once with the stored login and password. Its outcome is not awaited
        ' here.
        dialer.DialAsync()
    End Sub

    Public Sub DisconnectPPP()
        On Error Resume Next

        If MePPP = False Then
            Exit Sub
        End If

        ' Every active connection with the stored entry name is hung up.
        For Each ActiveConnection As RasConnection In RasConnection.GetActiveConnections
            If ActiveConnection.EntryName = MyPPPName Then
                ActiveConnection.HangUp()
            End If
        Next
    End Sub

    Public Sub CreateShortcut(ByVal Name As String)

        On Error Resume Next

        Dim shell, pos, x, target

        shell = CreateObject("WScript.Shell")

        Dim Files() As String
        Files = Directory.GetFiles(shell.SpecialFolders("Desktop"))

        ' Only the first desktop file whose path contains Name and ".LNK", matched
        ' case-insensitively, is deleted.
        For Each strFilename As String In Files
            If strFilename.ToUpper.Contains(Name.ToUpper) And strFilename.ToUpper.Contains(".LNK") Then
                Kill(strFilename)
                Exit For
            End If
        Next

        Dim x2 As Object
        x = CreateObject("Shell.Application")
        pos = x.NameSpace(49)
        If Not pos Is Nothing Then
            ' The first item named exactly Name in shell folder 49 is copied into shell folder 0.
            ' Any error along the way is skipped by On Error Resume Next.
            For Each x2 In pos.Items
                If x2.Name = Name Then
                    target = x.NameSpace(0)
                    target.CopyHere(x2)
                    Exit For
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' A plain record of an id with one string, two decimal and one date value.
    ''' </summary>
    Friend Class SortArr
        Public id As Long
        Public val_str As String
        Public val_int As Decimal
        Public val_int2 As Decimal
        Public val_date As Date
    End Class

End Module
