Namespace ZentaLia
Public Class SelectTarif

    Private Sub SelectTarif_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub SelectTarif_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub SelectTarif_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub


    Private Sub SelectTarif_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Failing steps are skipped, so the dialog still opens with whatever lists were filled.
        On Error Resume Next
        With Timer1
            .Interval = 10
            ' Reset first so an Enter pressed before opening does not confirm at once.
            GlobalEnterDown = False
            .Enabled = True
        End With

        TarifsBOX.Items.Clear()
        GroupsBOX.Items.Clear()
        FillTarifs(TarifsBOX)
        FillGroups(GroupsBOX)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' 0 loads the SMS sign-up settings; any other value loads the e-mail ones.
    ''' </summary>
    Friend Property Stage As Integer = 0
    Private Sub SelectTarif_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        If Stage = 0 Then
            Dim _newTarifinfo As TarifInfo = FindTarifIndexFromGUID(MyParams.SMS_Registr_Tarif)
            If Not IsNothing(_newTarifinfo) Then
                TarifsBOX.Text = _newTarifinfo.Name
            End If
            Dim _newGroupinfo As GroupInfo = FindGroupIndexFromGUID(MyParams.SMS_Registr_Group)
            If Not IsNothing(_newGroupinfo) Then
                GroupsBOX.Text = _newGroupinfo.Name
            End If

            SMS_Registr_LoginEqTel.Checked = MyParams.SMS_Registr_LoginEqTel
            DialIn_.Text = MyParams.SMS_Registr_PPP
            ' An unknown tariff falls back to the first entry; on an empty list the error is
            ' skipped.
            If TarifsBOX.SelectedIndex = -1 Then TarifsBOX.SelectedIndex = 0
            If DialIn_.SelectedIndex = -1 Then DialIn_.SelectedIndex = 0
            TemplateText.Text = ArrToStr(MyParams.SMSInformer.CreateClientSMSText)
        Else
            Dim _newTarifinfo As TarifInfo = FindTarifIndexFromGUID(MyParams.Email_Registr_Tarif)
            If Not IsNothing(_newTarifinfo) Then
                TarifsBOX.Text = _newTarifinfo.Name
            End If
            Dim _newGroupinfo As GroupInfo = FindGroupIndexFromGUID(MyParams.Email_Registr_Group)
            If Not IsNothing(_newGroupinfo) Then
                GroupsBOX.Text = _newGroupinfo.Name
            End If

            ' In e-mail mode this check box holds the login-equals-e-mail rule.
            SMS_Registr_LoginEqTel.Checked = MyParams.Email_Registr_LoginEqMail
            DialIn_.Text = MyParams.Email_Registr_PPP
            If TarifsBOX.SelectedIndex = -1 Then TarifsBOX.SelectedIndex = 0
            If DialIn_.SelectedIndex = -1 Then DialIn_.SelectedIndex = 0
            TemplateText.Text = ArrToStr(MyParams.SMSInformer.CreateClientEmailText)

        End If
    End Sub

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Form.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub



    Friend WithEvents Timer1 As New Timer()
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then
            Exit Sub
        End If
        ' Ctrl+Enter typed in another window must not confirm this one.
        If GetForegroundWindow() <> Me.Handle Then
            Exit Sub
        End If
        If GlobalCtrlDown And GlobalEnterDown Then
            ' Reset before confirming so one key press confirms only once.
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
