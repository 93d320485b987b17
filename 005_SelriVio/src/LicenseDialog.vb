''' <summary>
''' License prompt that ends the whole process unless the user accepts it. OK closes the form with
''' DialogResult.OK. Cancel calls Environment.Exit(-1). If the user closes the window any other way
''' without OK, the form asks for confirmation with Strings(1257). When GetYesOrNo returns False,
''' the close is cancelled and the Cancel path exits the process.
''' </summary>
Class LicenseDialog

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Environment.Exit(-1)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LicenseDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Brings the window with this title to the front; any failure is ignored.
            AppActivate(Me.Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LicenseDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception
        End Try
        Try
            Me.Text = "MikroBILL - " & Strings(91)
        Catch ex As Exception
        End Try
    End Sub

    Sub New()
        ' The translation is read before InitializeComponent builds the controls.
        Core.ReadTranslation(Me)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub LicenseDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Only closes started by the user are checked, and only when OK was not pressed;
            ' closes by code or by the system pass straight through.
            If e.CloseReason = CloseReason.UserClosing And Me.DialogResult <> DialogResult.OK Then
                If GetYesOrNo(Strings(1257), "", vbOKCancel, -1, False, DialogResult.OK) = False Then
                    e.Cancel = True
                    Cancel_Button_Click(Me, Nothing)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
