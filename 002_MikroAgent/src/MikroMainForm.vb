' Main window of a tray agent. It shows an amount with CurrencyName and the connection state,
' starts or stops the session, and opens the settings, cards, help and message windows. On load it
' reads its own executable, finds a marker-delimited block in it, and takes images, the tray icon
' and a server address from that block. On each tick, MyTimer_Tick checks Agent.Tclient.Connected
' to refresh the button image, tray icon, amount and status. The same handler drives automatic
' reconnect through NoConnecTimer and TickToConnect. The mouse handlers share CleckedObjName and
' DownOnConnectBTN: MouseDown records the pressed control, each MouseClick handler acts only if
' the click ends on that same control, and code that clicks programmatically sets CleckedObjName
' first.
Imports System.Runtime.InteropServices
Imports DotRas
Public Class MikroMainForm
    ''' <summary>
    ''' Px and Py hold the cursor position inside the form at the left-button press; MouseMove drags
    ''' only while Px &gt; 0, and MouseUp parks both at -32000 to stop dragging.
    ''' </summary>
    Dim Px As Single
    Dim Py As Single
    ''' <summary>
    ''' Declared without a type, so the Name and Start calls in Form1_Shown are bound at run time.
    ''' </summary>
    Public Agent_Connector
    ''' <summary>
    ''' Name of the control that last got a left MouseDown; each MouseClick handler exits unless its
    ''' sender has this name.
    ''' </summary>
    Public CleckedObjName As String

    '[ImgRegion]BackGroundImage 32x32pix [NextIMGRegion] TrayIcon 16x16pix [NextIMGRegion] Playicon 24x24 [NextIMGRegion]StopIcon 24x24[NextIMGRegion]Configure icon 24x24[NextIMGRegion]closeBTN Icon 16x16[NextIMGRegion]server ip ipv4
    'PUT THIS STRING IN INNO-SETUP EXE
    Dim RTF_MSG As MikroRTFmsg
    Dim CFG As MikroConfigForm
    Dim HidePartOfMenu As Boolean 'Ничего не делают пункты меню агента и т.п. сделали чтобы не глючило при открытии меню
    ''' <summary>
    ''' Set by a left MouseDown on ConnectBTN and cleared by the next left MouseUp on any of the
    ''' four controls; ConnectBTN_MouseClick toggles LoginAcceptd only while it is set, so
    ''' programmatic calls just refresh the button.
    ''' </summary>
    Friend DownOnConnectBTN As Boolean

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        ' Settings are saved before the tray icon is hidden, then End stops the whole process at
        ' once; On Error Resume Next keeps a failing save from blocking the exit.
        SaveCFG()
        MyIcon.Visible = False
        End
    End Sub

    Private Sub MikroMainForm_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ReadCFG()
            Crp.IV = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0} 'Initial seed
            Crp.Key = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0} 'Key


            Dim FileData() As Byte
            Dim stBytesContents As New System.Text.StringBuilder
            ' The program's own executable is read whole so the block placed after the marker can
            ' be found.
            Dim flStream As New System.IO.FileStream(Application.ExecutablePath(), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim FileTXT As String
            Dim FileCR As Long
            Dim Bt As Byte
            ReDim FileData(0 To CInt(flStream.Length) - 1)
            flStream.Read(FileData, 0, FileData.Length)
            flStream.Close()
            stBytesContents = New System.Text.StringBuilder(FileData.Length)
            ' Each byte becomes one character through Chr, so every segment cut from FileTXT can
            ' be turned back into bytes by StringToByte, one character per byte.
            For Each Bt In FileData
                stBytesContents.Append(Chr(Bt))
            Next
            stBytesContents.ToString()
            FileTXT = stBytesContents.ToString
            ' InStr is 1-based and returns 0 when the marker is absent, in which case nothing is
            ' loaded and the defaults stay.
            FileCR = InStr(FileTXT, "[ImgRegion]")
            If FileCR > 0 Then
                ' The marker is 11 characters long, so Mid from FileCR + 11 starts right after it;
                ' a marker at position 100 gives the text from position 111 on. Segments 0 to 5
                ' are read by index, so a block with fewer than six segments raises an error at
                ' that point, which the Catch below shows through MsgBox3.
                Dim SPL() As String = Split(Mid(FileTXT, FileCR + 11), "[NextIMGRegion]")
                ' An empty segment keeps the designer or resource default for that image.
                If SPL(1).Length > 0 Then
                    TrayIcon = LoadIconFromString(SPL(1))
                End If
                If SPL(0).Length > 0 Then
                    Me.BackgroundImage = LoadImageFromString(SPL(0))
                End If
                If SPL(2).Length > 0 Then
                    PlayButton = LoadImageFromString(SPL(2))
                End If
                If SPL(3).Length > 0 Then
                    StopButton = LoadImageFromString(SPL(3))
                End If
                If SPL(4).Length > 0 Then
                    ConfigBTN.Image = LoadImageFromString(SPL(4))
                End If
                If SPL(5).Length > 0 Then
                    CloseBTN.Image = LoadImageFromString(SPL(5))
                End If
                ' Segments 6 and 7 are optional and checked by count; segment 7 goes through
                ' CBool, so it must be text CBool accepts, such as True or False.
                If SPL.Length > 6 Then
                    GlobalGoodIP = SPL(6)
                End If
                If SPL.Length > 7 Then
                    DisableChangeIP = CBool(SPL(7))
                End If
                ' The embedded address replaces SrvIP only when address changes are locked and it
                ' has at least 7 characters, the length of the shortest dotted IPv4 text such as
                ' 0.0.0.0.
                If DisableChangeIP = True And GlobalGoodIP.Length > 6 Then
                    SrvIP = GlobalGoodIP
                End If
            End If
        Catch ex As Exception
            MsgBox3(ex.Message, 48, False)
        End Try
        Try
            ' Places the form 10 px in from the bottom-right corner of the working area; on a
            ' 1920-wide area, a 200-wide form gets X = 1920 - 200 - 10 = 1710.
            Me.Location = New Point(My.Computer.Screen.WorkingArea.Width - Me.Width - 10, My.Computer.Screen.WorkingArea.Height - Me.Height - 10)
            If IsNothing(MyIcon.Icon) Then
                ' Falls back to the grey resource icon when no tray icon was embedded;
                ' MyTimer_Tick swaps the icon later by connection state.
                MyIcon.Icon = If(IsNothing(TrayIcon), My.Resources.Agent_bw_s, TrayIcon)
            End If

        Catch ex As Exception

        End Try
        ' With LoginAcceptd True and no MouseDown recorded, the replayed click only sets the Stop
        ' image and locks the button until Timer1 fires. HideMSG is raised around the call, and
        ' the AcceptedMessages value the call sets is put back to False afterwards.
        LoginAcceptd = True
        Try
            Mform.CleckedObjName = Mform.ConnectBTN.Name
            HideMSG = True
            Mform.ConnectBTN_MouseClick(Mform.ConnectBTN, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Agent.AcceptedMessages = False
            HideMSG = False
            ' Restarts the count that MyTimer_Tick uses to replay the same call after a long
            ' disconnect.
            NoConnecTimer = 0
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ShowRTFMSG(ByVal RTF As String)
        On Error Resume Next
        ' Reuses the message window unless it has been disposed, in which case a new one replaces
        ' it.
        If RTF_MSG.IsDisposed Then
            RTF_MSG = New MikroRTFmsg 'Make New Instance
        End If
        ' The title carries the current date and time each time the window is shown.
        RTF_MSG.Text = "[" & Now & "] Сообщение!"
        RTF_MSG.Show()
        RTF_MSG.SetRTF(RTF)

    End Sub

    Public Function LoadImageFromString(ByVal ImageData As String) As Image
        On Error Resume Next
        ' The string is turned back into bytes, one character per byte, and decoded as an image;
        ' any decoding error is suppressed and the function returns Nothing.
        Return Image.FromStream(New System.IO.MemoryStream(StringToByte(ImageData)))
    End Function
    Public Function LoadIconFromString(ByVal IconData As String) As Icon
        On Error Resume Next
        ' Same as LoadImageFromString but builds an Icon; bad data yields Nothing.
        Return New Icon(New System.IO.MemoryStream(StringToByte(IconData)))
    End Function


    Public Function StringToByte(ByVal Buffer As String) As Byte()
        On Error Resume Next
        ' Each character's Asc value becomes one byte, the inverse of the Chr mapping used in
        ' Form1_Load and ByteToString; an empty string gives an empty array.
        Dim b(Buffer.Length - 1) As Byte
        Dim a As Long
        For a = 0 To Buffer.Length - 1
            b(a) = Asc(Buffer.Chars(a))
        Next
        Return b
    End Function

    ''' <summary>
    ''' No return type is declared, so the String comes back typed as Object.
    ''' </summary>
    Public Function ByteToString(ByVal buffer() As Byte)
        On Error Resume Next
        Dim stBytesContents As New System.Text.StringBuilder(buffer.Length)
        Dim Bt As Byte
        For Each Bt In buffer
            stBytesContents.Append(Chr(Bt))
        Next
        Return stBytesContents.ToString()
    End Function


    Private Sub MainForm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        On Error Resume Next
        ' Removes the hover highlight from both buttons when the form loses focus.
        ConfigBTN.BorderStyle = BorderStyle.None
        ConnectBTN.BorderStyle = BorderStyle.None
        ConfigBTN.BackColor = Color.Transparent
        ConnectBTN.BackColor = Color.Transparent
    End Sub

    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Px = e.Location.X
            Py = e.Location.Y
        End If
    End Sub

    Private Sub Form1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        On Error Resume Next
        If (e.Button = Windows.Forms.MouseButtons.Left) And (Px > 0) Then
            ' Left + e.X - Px keeps the grab point under the cursor: a press at X 50 with the
            ' mouse now at X 60 in form coordinates moves the form 10 px right.
            Me.Location = New Size(CInt(Me.Left + e.Location.X - Px), CInt(Me.Top + e.Location.Y - Py))
            If MikroERRfrm.Visible Then
                Dim NAMEPosX As Integer
                Dim NAMEPosY As Integer
                ' MikroERRfrm is kept centred horizontally on this form and 3 px above its top
                ' edge; a 260-wide window over a 200-wide form sits at Left - 30.
                If MikroERRfrm.Width > Me.Width Then
                    NAMEPosX = Me.Left - (MikroERRfrm.Width - Me.Width) \ 2
                Else
                    NAMEPosX = Me.Left + (Me.Width - MikroERRfrm.Width) \ 2
                End If
                NAMEPosY = Me.Top - MikroERRfrm.Height - 3
                MikroERRfrm.Location = New Drawing.Point(NAMEPosX, NAMEPosY)
            End If
        End If

    End Sub

    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' -32000 fails the Px > 0 test in MouseMove, so moving with no button held does not drag.
        Px = -32000
        Py = -32000
    End Sub

    Private Sub ConfigBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigBTN.Click

    End Sub

    ''' <summary>
    ''' Control that DisableKeyTimer_Tick re-enables after a short lock.
    ''' </summary>
    Friend DisableKeyObj As Object
    Private Sub ConnectBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectBTN.Click
        ' A plain Click disables the button and sets ConfigChanged; DisableKeyTimer turns the
        ' button back on through DisableKeyObj.
        DisableKeyObj = ConnectBTN
        ConnectBTN.Enabled = False
        DisableKeyTimer.Enabled = True ' ARter timer re-enable key
        ConfigChanged = True
        Application.DoEvents()
        System.Threading.Thread.Sleep(45)
    End Sub
    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Runs once, when the window first appears after Load; FirstStartTimer then finishes
        ' choosing the server address.
        Agent_Connector.Name = "host_connector"
        Agent_Connector.Start()
        FirstStartTimer.Enabled = True
        Me.TopMost = FRMsTopMost
        MyIcon.Visible = True
        ' With OnTray set, the toggle handler hides the window right after it first appears.
        If OnTray = True Then
            СкрытьToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        ' The cards dialog opens modally, and only while Agent.Tclient is connected.
        If Agent.Tclient.Connected Then
            Dim CARD As New MikroCards

            CARD.ParentFRM = Me
            CARD.ShowDialog()

        End If
    End Sub

    Public Sub ConnectBTN_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ConnectBTN.MouseClick 'Like connect BTN action
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Ignores a click whose press started on another control; Form1_Load and MyTimer_Tick
            ' set CleckedObjName to this button's name before calling in.
            If sender.name <> CleckedObjName Then
                Exit Sub
            End If

            ' WinForms raises MouseDown, Click, MouseClick and then MouseUp, so on a real click
            ' DownOnConnectBTN is still set here and the login flag flips; synthetic calls leave
            ' the flag unchanged.
            If DownOnConnectBTN = True Then LoginAcceptd = Not LoginAcceptd
            ' The Stop image is shown while login is wanted and Play otherwise, each taken from
            ' the embedded image when present, else from resources.
            ConnectBTN.Image = If(LoginAcceptd, If(IsNothing(StopButton), My.Resources.Stop4, StopButton), If(IsNothing(PlayButton), My.Resources.player_play_24, PlayButton))
            ' Timer1 re-enables the button on its next tick, blocking repeated clicks until then.
            Timer1.Enabled = True
            ConnectBTN.Enabled = False
            Application.DoEvents()
            Agent.AcceptedMessages = True
            ' Turning login off sends logout and drops the connection. On a real click,
            ' NoConnectAgain still holds the True that MouseDown copied from LoginAcceptd, so the
            ' PPP link is dropped too.
            If LoginAcceptd = False Then
                Agent.Send("logout", False)
                Agent.TerminateConnection(Nothing)
                If NoConnectAgain Then DisconnectPPP()

            End If
        End If
    End Sub
    Friend Sub ConfigBTN_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ConfigBTN.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If sender.name <> CleckedObjName Then
                Exit Sub
            End If

            ShowConfig()

        End If
    End Sub
    ''' <summary>
    ''' If CFG exists and is visible, that window is only activated by title; otherwise a new
    ''' MikroConfigForm is created, stored in CFG and shown.
    ''' </summary>
    Friend Sub ShowConfig()
        On Error Resume Next
        If IsNothing(CFG) Then

        Else
            If CFG.Visible = False Then

            Else
                GoTo AppAc
            End If
        End If
        CFG = New MikroConfigForm
        CFG.ParentFRM = Me
        ConfigBTN.BorderStyle = BorderStyle.None
        Application.DoEvents()

        CFG.Show()
        Application.DoEvents()
        ' AppActivate finds the window by its title text, so the title must be unique among open
        ' windows.
        AppActivate(CFG.Text)
        Exit Sub
AppAc:
        AppActivate(CFG.Text)

    End Sub


    Private Sub CloseBTN_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CloseBTN.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If sender.name <> CleckedObjName Then
                Exit Sub
            End If

            СкрытьToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub Label1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If sender.name <> CleckedObjName Then
                Exit Sub
            End If

            ' Label1 opens Menu1 at the cursor position.
            Menu1.Show(Cursor.Position)
        End If
    End Sub

    ''' <summary>
    ''' Shared MouseDown for ConfigBTN, CloseBTN and Label1; it records the pressed control for the
    ''' MouseClick guards.
    ''' </summary>
    Private Sub Label1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ConfigBTN.MouseDown, CloseBTN.MouseDown, Label1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then

            CleckedObjName = sender.name
            System.Threading.Thread.Sleep(45)

        End If
    End Sub
    Private Sub Label11_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ConnectBTN.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DownOnConnectBTN = True
            ' Remembers whether a session was wanted before this press; ConnectBTN_MouseClick uses
            ' this to drop the PPP link, and MyTimer_Tick uses it to hold off redialling.
            NoConnectAgain = LoginAcceptd
            CleckedObjName = sender.name
            System.Threading.Thread.Sleep(45)
        End If
    End Sub

    Private Sub ConnectBTN_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectBTN.MouseEnter


    End Sub

    Private Sub ConnectBTN_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseBTN.MouseHover, ConnectBTN.MouseHover, ConfigBTN.MouseHover, Label1.MouseHover
        ' Controls whose Tag is not 0 get no hover highlight.
        If sender.tag = 0 Then
            sender.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            sender.backcolor = Color.CornflowerBlue
        End If
    End Sub
    Private Sub CloseBTN_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseBTN.MouseLeave, ConnectBTN.MouseLeave, ConfigBTN.MouseLeave, Label1.MouseLeave
        sender.BorderStyle = Windows.Forms.BorderStyle.None
        sender.backcolor = Color.Transparent
    End Sub
    Private Sub CloseBTN_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CloseBTN.MouseUp, ConnectBTN.MouseUp, ConfigBTN.MouseUp, Label1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Clears DownOnConnectBTN after MouseClick has run, so later programmatic calls do not
            ' toggle LoginAcceptd.
            DownOnConnectBTN = False
            sender.BorderStyle = BorderStyle.None
        End If
    End Sub

    Private Sub CloseBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseBTN.Click

    End Sub
    ''' <summary>
    ''' Toggles window visibility; CloseBTN and Form1_Shown also call this, and the menu text then
    ''' offers the opposite action (hide or show).
    ''' </summary>
    Private Sub СкрытьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СкрытьToolStripMenuItem.Click
        Me.Visible = Not Me.Visible

        If Me.Visible Then AppActivate(Text)
        If Me.Visible Then
            СкрытьToolStripMenuItem.Text = "Скрыть"

        Else
            СкрытьToolStripMenuItem.Text = "Показать"
        End If
    End Sub

    Private Sub MyIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyIcon.Click

    End Sub

    Private Sub MyIcon_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyIcon.MouseClick
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A left click on the tray icon brings the window forward by its title.
            AppActivate(Me.Text)
        End If
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyIcon.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' Exit sends logout and drops the connection and the PPP link; Close then runs
    ''' Form1_FormClosing, which saves settings and ends the process.
    ''' </summary>
    Private Sub ВыходToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыходToolStripMenuItem.Click
        On Error Resume Next
        Me.Visible = False
        Agent.Send("logout", False)
        Agent.TerminateConnection(Nothing)
        DisconnectPPP()

        Me.Close()
    End Sub


    Private Sub НастройкаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles НастройкаToolStripMenuItem.Click
        ' Sets CleckedObjName first so the guard in ConfigBTN_MouseClick lets the synthetic click
        ' through.
        CleckedObjName = ConfigBTN.Name
        ConfigBTN_MouseClick(ConfigBTN, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        ConfigBTN.BorderStyle = BorderStyle.None
    End Sub

    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick


        On Error Resume Next

        ConnectBTN.Image = If(Agent.Tclient.Connected, If(IsNothing(StopButton), My.Resources.Stop4, StopButton), If(IsNothing(PlayButton), My.Resources.player_play_24, PlayButton))
        ' The coloured resource icon means connected and the grey one disconnected; an embedded
        ' TrayIcon is used in both states.
        MyIcon.Icon = If(Agent.Tclient.Connected, If(IsNothing(TrayIcon), My.Resources.Agent_s, TrayIcon), If(IsNothing(TrayIcon), My.Resources.Agent_bw_s, TrayIcon))
        ' Green only for a positive amount; zero and negative amounts show red.
        If Ballance > 0 Then
            BallanceVal.ForeColor = Color.Green
        Else
            BallanceVal.ForeColor = Color.FromArgb(250, 0, 0)
        End If
        BallanceVal.Cursor = If(Agent.Tclient.Connected, Cursors.Hand, Cursors.Default)
        Dim NewText As String
        ' Shows BallanceDays when DaysBallance is set, otherwise the amount rounded to two places,
        ' followed by CurrencyName.
        NewText = If(DaysBallance = False, Math.Round(Ballance, 2), BallanceDays) & " " & CurrencyName

        ' Longer text gets a smaller font: up to 11 characters uses 9.75 pt, 12 uses 8.25 pt, and
        ' 13 or more uses 6.75 pt. For example, 1234.567 rounds to 1234.57, which with a space and
        ' a 3-letter currency name makes 11 characters, so FatFont.
        If NewText.Length > 12 Then
            BallanceVal.Font = USlimFont
        End If
        If NewText.Length > 11 And NewText.Length <= 12 Then
            BallanceVal.Font = SlimFont
        End If
        If NewText.Length <= 11 Then
            BallanceVal.Font = FatFont
        End If

        BallanceVal.Text = NewText

        ' The label is made visible once connected and logged in; this handler never hides it
        ' again.
        If Agent.Tclient.Connected And LoginState Then
            Mform.BallanceVal.Visible = True
        End If
        Dim Lst As String = If(Agent.Tclient.Connected And LoginState, " Подключено", " Отключено")
        SrvInfoLBL.Text = "[" + SrvIP + "]" + Lst
        ' Counts consecutive disconnected ticks; any connected tick resets the count.
        If Agent.Tclient.Connected = False Then
            NoConnecTimer += 1
        Else
            NoConnecTimer = 0
        End If
        If LoginAcceptd = True Then
            ' On the 46th disconnected tick while login is wanted, the connect handler is replayed
            ' as in Form1_Load and the count restarts.
            If NoConnecTimer > 45 Then
                Mform.CleckedObjName = Mform.ConnectBTN.Name
                HideMSG = True
                Mform.ConnectBTN_MouseClick(Mform.ConnectBTN, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                Agent.AcceptedMessages = False
                HideMSG = False
                NoConnecTimer = 0
            End If
        Else
            ' With login off, the PPP counter is held at 0 before the block below runs.
            TickToConnect = 0
        End If
        ' While MePPP is set, TickToConnect counts ticks. ConnectPPP is tried once the count
        ' passes 33 with login wanted, LoginState set and NoConnectAgain clear, and then the count
        ' restarts, so a dial comes at most every 34 ticks.
        If MePPP Then
            TickToConnect += 1
            If (Not NoConnectAgain) Then


                If ((TickToConnect > 33) And LoginAcceptd = True) And LoginState Then
                    ConnectPPP(MyPPPName, MyPPPPath)
                End If
            Else
                TickToConnect = 0
            End If
            If TickToConnect > 33 Then TickToConnect = 0
        End If

    End Sub

    ''' <summary>
    ''' Clicking the amount opens the same cards dialog as the menu item.
    ''' </summary>
    Private Sub BallanceVal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BallanceVal.Click
        ToolStripMenuItem3_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        On Error Resume Next
        If Agent.Tclient.Connected Then
            ' MikroERRfrm shows BallanceDays positioned against this form, and only while
            ' connected.
            MikroERRfrm.ShowMe(Me, BallanceDays)
        End If

    End Sub
    Dim NoConnecTimer As Integer
    ''' <summary>
    ''' Three bold sizes that MyTimer_Tick picks from by text length.
    ''' </summary>
    Private USlimFont As Font = New Font("Microsoft Sans Serif", 6.75!, FontStyle.Bold, GraphicsUnit.Point, CType(204, Byte))
    Private SlimFont As Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(204, Byte))
    Private FatFont As Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold, GraphicsUnit.Point, CType(204, Byte))
    Private Sub BallanceVal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BallanceVal.TextChanged

    End Sub
    Dim TickToConnect As Integer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' One-shot: Timer1 ends the button lock started in ConnectBTN_MouseClick.
        Timer1.Enabled = False
        ConnectBTN.Enabled = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ShowRTFMSG("")
    End Sub


    Private Sub Menu1_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Menu1.Opening
        On Error Resume Next
        ' Visibility and enabled state are recomputed each time the menu opens, so flag changes
        ' made since the last opening take effect.
        TurboBTN.Visible = TurboVisible
        PromisePayBTN.Visible = PromisePayVisible
        TurboBTN.Enabled = LoginState
        PromisePayBTN.Enabled = LoginState
        СкрытьToolStripMenuItem.Visible = HidePartOfMenu
        ' Like the hide/show item above it, this item is visible only while HidePartOfMenu is
        ' True, which MyIcon_MouseDown sets and MyIcon_MouseUp clears.
        ToolStripMenuItem1.Visible = HidePartOfMenu
        ToolStripMenuItem3.Enabled = LoginState
        ToolStripMenuItem4.Enabled = LoginState
        СлужбаПоддержкиToolStripMenuItem.Enabled = LoginState
        ЛичныйКабинетToolStripMenuItem.Visible = MySite.ToLower.Contains("http://") Or MySite.ToLower.Contains("https://")
    End Sub

    ''' <summary>
    ''' Does nothing while disconnected; the confirmation shows TurboCost, and only OK sends
    ''' start_turbo followed by Chr(1).
    ''' </summary>
    Private Sub TurboBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboBTN.Click
        Dim MSGFRM As MikroScriptMSG
        If Agent.Tclient.Connected Then
            MSGFRM = New MikroScriptMSG
            MSGFRM.YesNo = True
            MSGFRM.FRMCancelButton.Visible = True
            MSGFRM.ParentFRM = Me
            MSGFRM.LblMsg.Text = "Активировать Турбо-режим?" & vbCrLf & "Стоимость услуги: " & TurboCost
            If MSGFRM.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Agent.Send("start_turbo" + Chr(1), False)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Same flow as the turbo option, showing PromisePayCost and sending start_promisepay.
    ''' </summary>
    Private Sub PromisePayBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PromisePayBTN.Click
        Dim MSGFRM As MikroScriptMSG
        If Agent.Tclient.Connected Then
            MSGFRM = New MikroScriptMSG
            MSGFRM.YesNo = True
            MSGFRM.FRMCancelButton.Visible = True
            MSGFRM.ParentFRM = Me
            MSGFRM.LblMsg.Text = "Активировать обещанный платёж?" & vbCrLf & "Стоимость услуги: " & PromisePayCost
            If MSGFRM.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Agent.Send("start_promisepay" + Chr(1), False)

            End If

        End If
    End Sub

    Private Sub СлужбаПоддержкиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СлужбаПоддержкиToolStripMenuItem.Click
        If Agent.Tclient.Connected Then
            Dim GETHLP As New MikroHelpMe()
            GETHLP.ParentFRM = Me
            If GETHLP.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If GETHLP.HelpText.Text.Length > 0 Then
                    ' The command name and the text are joined with Chr(1); an empty text sends
                    ' nothing.
                    Agent.Send("i_need_help" + Chr(1) + GETHLP.HelpText.Text, False)
                End If
            End If

        End If
    End Sub

    Private Sub MyIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyIcon.MouseDown
        ' Held True only while a mouse button is down on the tray icon; Menu1_Opening reads it.
        HidePartOfMenu = True
    End Sub

    Private Sub MyIcon_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyIcon.MouseUp
        HidePartOfMenu = False
    End Sub

    Private Sub FirstStartTimer_Tick(sender As Object, e As System.EventArgs) Handles FirstStartTimer.Tick
        On Error Resume Next
        ' One-shot: runs once after the first Shown.
        FirstStartTimer.Enabled = False
        ' A locked-in embedded address wins when NeedChanegeIP is set and the address has at least
        ' 7 characters.
        If NeedChanegeIP = True And GlobalGoodIP.Length > 6 Then
            SrvIP = GlobalGoodIP
            Exit Sub
        End If
        If SrvIP.Length = 0 Then
            Dim tobj As Integer = 0
            ReadedIP = ""
            ' ReadIP stays True while the loop waits for ReadedIP to become non-empty, pumping
            ' messages each round. It gives up after 1111 rounds of a 9 ms sleep, about 10 s (1111
            ' × 9 = 9999 ms) plus DoEvents time.
            ReadIP = True
            Do
                Application.DoEvents()
                System.Threading.Thread.Sleep(9)
                tobj += 1
            Loop While tobj < 1111 And ReadedIP.Length = 0
            ReadIP = False
            SrvIP = ReadedIP
            ' If nothing was read, the embedded address is the fallback.
            If SrvIP.Length = 0 And GlobalGoodIP.Length > 6 Then
                SrvIP = GlobalGoodIP
            End If
            ' With still no address, a settings window is opened.
            If SrvIP.Length = 0 Then
                Dim FRM As New MikroConfigForm
                FRM.ParentFRM = Me
                Application.DoEvents() ' IF in THREAD then this empty message not need
                FRM.Show()

            End If

        End If
    End Sub

    Private Sub DisableKeyTimer_Tick(sender As Object, e As System.EventArgs) Handles DisableKeyTimer.Tick
        On Error Resume Next
        DisableKeyTimer.Enabled = False
        ' Late-bound, so whatever control DisableKeyObj holds is re-enabled.
        DisableKeyObj.enabled = True
    End Sub

    Private Sub ЛичныйКабинетToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЛичныйКабинетToolStripMenuItem.Click
        Dim SiteUri As Uri = Nothing
        ' Only an absolute http or https URI is passed to Process.Start, which opens it with the
        ' system's default handler.
        If Uri.TryCreate(MySite, UriKind.Absolute, SiteUri) AndAlso (SiteUri.Scheme = Uri.UriSchemeHttp OrElse SiteUri.Scheme = Uri.UriSchemeHttps) Then
            Process.Start(SiteUri.AbsoluteUri)
        End If


    End Sub

    Private Sub ПолученныеСообщенияToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ПолученныеСообщенияToolStripMenuItem.Click
        On Error Resume Next
        ' Opens the received-messages window through ShowRTFMSG.
        ShowRTFMSG("")
    End Sub

    Private Sub BallanceVal_VisibleChanged(sender As Object, e As System.EventArgs) Handles BallanceVal.VisibleChanged

    End Sub
End Class
