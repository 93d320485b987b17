Namespace ZentaLia
Public Class AlertTV
    Private MyTimer As Timer


    ''' <summary>
    ''' Always-on-top is dropped first so the activation window is not hidden behind this notice.
    ''' </summary>
    Private Sub ActivatePayModule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ActivatePayModule.Click
        On Error Resume Next
        TopMost = False
        Core.StartActivation(2, False)

    End Sub

    ''' <summary>
    ''' Checked again on every activation, so the notice stays disabled whenever Core.Locked is set.
    ''' </summary>
    Private Sub AlertTV_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Core.Locked
    End Sub

    Private Sub AlertTV_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' A close that gives no reason is cancelled, so the notice stays up.
        If e.CloseReason = CloseReason.None Then
            e.Cancel = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub AlertTV_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next
        DataLabel.Text = Now.ToString

        TopMost = True
        AppActivate(Me.Text)
        Button1.Focus()
        ' Flashing starts only once the notice is visible.
        MyTimer = New Timer With {.Interval = 500, .Enabled = True}
        AddHandler MyTimer.Tick, New EventHandler(AddressOf MyTimer_Tick)
    End Sub

    ''' <summary>
    ''' Every 500 ms, flashes the button yellow until the TV module is activated, then hides it.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        If Core.MyParams.Activation.NoProblemTV = False Then
            If ActivatePayModule.BackColor = Color.Yellow Then
                ActivatePayModule.BackColor = Color.Transparent
            Else
                ActivatePayModule.BackColor = Color.Yellow
            End If
        Else
            ActivatePayModule.Visible = False
        End If

    End Sub


    Public Sub New()
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub AlertTV_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
