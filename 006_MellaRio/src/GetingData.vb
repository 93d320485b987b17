''' <summary>
''' "Getting data" window shown while a slow request runs. Cancel sets BackLink and Cancel, which
''' the waiting code polls. With ShowDelay set, the window becomes visible only after that many
''' milliseconds, so a quick request shows nothing.
''' </summary>
Partial Friend Class GetingData

    Friend BackLink As Boolean
    Friend Cancel As Boolean
    Friend ShowDelay As Integer

    Private Sub GetingData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If ShowDelay > 0 Then
            Opacity = 0
            DelayTimer.Interval = ShowDelay
            DelayTimer.Start()
        End If
    End Sub

    Private Sub DelayTimer_Tick(sender As Object, e As EventArgs) Handles DelayTimer.Tick
        DelayTimer.Stop()
        Opacity = 1
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        BackLink = True
        Cancel = True
    End Sub

End Class
