Imports System.IO
Namespace ZentaLia
Friend Class AgentConfig
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Friend Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        MyParams.AgentGoodIP = IpText.Text
        MyParams.AgentClientDisableChangeIP = DisableChangeIP.Checked

        ' Keep this order in step with the indices read in INIT: 0 background, 1 icon, 2 play, 3
        ' stop, 4 settings, 5 close. The seventh slot is always saved empty.
        MyParams.AgentResources = New String() {CStr(BGimg.Tag), CStr(ICOimg.Tag), CStr(IMGPlay.Tag), CStr(IMGStop.Tag), CStr(IMGConfig.Tag), CStr(IMGClose.Tag), ""}

        SetAgentParams(Quite)
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LoadPicture(BGimg, "")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        LoadPicture(ICOimg, Strings(574))
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        LoadPicture(IMGPlay, "")
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        LoadPicture(IMGStop, "")
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        LoadPicture(IMGConfig, "")
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        LoadPicture(IMGClose, "")
    End Sub

    Public Sub New()


        ' This call is required by the Windows Form Designer.
        SLC.ReadTranslation(Me)
        InitializeComponent()

    End Sub

    Friend Quite As Boolean = False
    Sub UpdateAgent()
        On Error Resume Next
        INIT()

        Quite = True
        ' INIT must run first so the controls hold the saved values. Otherwise this save would
        ' write empty paths back over MyParams. Quite is set before the save so SetAgentParams
        ' gets True.
        Button4_Click(Nothing, Nothing)

        Me.Dispose()
    End Sub

    Private Sub IpText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IpText.KeyPress

    End Sub

    Private Sub IpText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IpText.TextChanged

    End Sub
    Private Sub AgentConfig_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    Private Sub AgentConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next

        Timer1.Interval = 10
        ' This clears an Enter press left over from before the form opened.
        GlobalEnterDown = False
        Timer1.Enabled = True

    End Sub

    Private Sub AgentConfig_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        INIT()
    End Sub

    Friend Sub INIT()
        On Error Resume Next

        IpText.Text = MyParams.AgentGoodIP
        DisableChangeIP.Checked = MyParams.AgentClientDisableChangeIP
        BGimg.Tag = MyParams.AgentResources(0)
        ICOimg.Tag = MyParams.AgentResources(1)
        IMGPlay.Tag = MyParams.AgentResources(2)
        IMGStop.Tag = MyParams.AgentResources(3)
        IMGConfig.Tag = MyParams.AgentResources(4)
        IMGClose.Tag = MyParams.AgentResources(5)
        ' File.Exists is false for an empty or missing path, which leaves that box blank. With
        ' Resume Next, a file that fails to load only skips its own line.
        If File.Exists(CStr(BGimg.Tag)) Then BGimg.Image = Image.FromFile(CStr(BGimg.Tag))
        If File.Exists(CStr(ICOimg.Tag)) Then ICOimg.Image = Image.FromFile(CStr(ICOimg.Tag))
        If File.Exists(CStr(IMGPlay.Tag)) Then IMGPlay.Image = Image.FromFile(CStr(IMGPlay.Tag))
        If File.Exists(CStr(IMGStop.Tag)) Then IMGStop.Image = Image.FromFile(CStr(IMGStop.Tag))
        If File.Exists(CStr(IMGClose.Tag)) Then IMGClose.Image = Image.FromFile(CStr(IMGClose.Tag))
        If File.Exists(CStr(IMGConfig.Tag)) Then IMGConfig.Image = Image.FromFile(CStr(IMGConfig.Tag))

        EnableDoubleBuffer(ClearObject)
    End Sub
    Private Sub BGimg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BGimg.Click, ICOimg.Click, IMGClose.Click, IMGConfig.Click, IMGStop.Click, IMGPlay.Click
        On Error Resume Next

    End Sub
    Friend NoHide As Boolean = False

    Private Sub BGimg_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BGimg.MouseLeave, ICOimg.MouseLeave, IMGClose.MouseLeave, IMGConfig.MouseLeave, IMGStop.MouseLeave, IMGPlay.MouseLeave
        If Not NoHide Then
            ClearObject.Visible = False
        End If
    End Sub

    Private Sub BGimg_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BGimg.MouseHover, ICOimg.MouseHover, IMGClose.MouseHover, IMGConfig.MouseHover, IMGStop.MouseHover, IMGPlay.MouseHover
        On Error Resume Next
        If Not IsNothing(sender.tag) Then
            ' A Tag longer than three characters counts as a chosen image, so empty slots get no
            ' clear badge.
            If sender.tag.ToString.Length > 3 Then
                ClearObject.Visible = True
                ClearObject.Tag = sender
                ' The -6 offset puts the badge over the picture's top-left corner. For a box at
                ' (100, 50) it goes to (94, 44).
                ClearObject.Location = New Point(DirectCast(sender, PictureBox).Location.X - 6, DirectCast(sender, PictureBox).Location.Y - 6)
            End If
        End If
    End Sub

    Private Sub Button6_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button6.MouseMove
    End Sub

    Private Sub MainImg_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BGimg.MouseMove, ICOimg.MouseMove, IMGClose.MouseMove, IMGConfig.MouseMove, IMGStop.MouseMove, IMGPlay.MouseMove
        On Error Resume Next
        If Not IsNothing(sender.tag) Then
            If sender.tag.ToString.Length > 3 Then
                ClearObject.Location = New Point(DirectCast(sender, PictureBox).Location.X - 6, DirectCast(sender, PictureBox).Location.Y - 6)
                ' A pointer in the top-left 9x9 corner is under the clear badge. NoHide keeps the
                ' badge shown when the pointer leaves the picture onto it, and
                ' ClearObject_MouseLeave resets the flag.
                If e.X < 9 And e.Y < 9 Then
                    NoHide = True
                    ClearObject.Visible = True
                Else
                    ClearObject.Visible = True
                End If
            End If
        End If
    End Sub

    Private Sub ClearObject_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearObject.MouseLeave

        If NoHide Then
            NoHide = False
            ClearObject.Visible = False
        End If
    End Sub
    Private Sub ClearObject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearObject.Click
        On Error Resume Next
        ' The sender is ClearObject, and its Tag holds the PictureBox last hovered. Emptying that
        ' box's Tag makes the next save store an empty path for it.
        sender.tag.tag = ""
        sender.tag.image = Nothing
        ClearObject.Visible = False
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        On Error Resume Next
        If Me.IsDisposed Then Exit Sub

        ' Ctrl+Enter saves only while this window is in the foreground. Clearing the Enter flag
        ' makes one press save once.
        If GetForegroundWindow() = Me.Handle Then

            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button4_Click(Me, Nothing)
            End If
        End If
    End Sub
End Class
End Namespace
