Namespace ZentaLia
Friend Class AlertPay
    Private MyTimer As Timer

    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        On Error Resume Next
        If Core.MyParams.Activation.NoProblemPayEngine = False Then
            If ActivatePayModule.BackColor = Color.Yellow Then
                ActivatePayModule.BackColor = Color.Transparent
            Else
                ActivatePayModule.BackColor = Color.Yellow
            End If
        Else
            ActivatePayModule.Visible = False
        End If

    End Sub

    Private Sub ActivatePayModule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ActivatePayModule.Click
        On Error Resume Next
        TopMost = False
        Core.StartActivation(1, False)
    End Sub

    Private Sub AlertPay_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Core.Locked
    End Sub

    Private Sub AlertPay_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.None Then
            e.Cancel = True
        End If
    End Sub

    Private Sub AlertPay_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub AlertPay_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        On Error Resume Next
        DataLabel.Text = Now.ToString

        TopMost = True
        AppActivate(Me.Text)
        Button1.Focus()
        MyTimer = New Windows.Forms.Timer With {.Interval = 500, .Enabled = True}
        AddHandler MyTimer.Tick, AddressOf MyTimer_Tick
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub ActivatePicture_Click(sender As Object, e As EventArgs)

    End Sub


    Public Sub New()
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub
End Class
End Namespace
