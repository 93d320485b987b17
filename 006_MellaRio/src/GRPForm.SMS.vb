Imports System.Threading

' The SMS cards page's buttons of the lists window, one copy for both consoles (003_ZentaLia links
' this file, where the class stands in the ZentaLia namespace): the message log and the SMS
' settings.
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class GRPForm

    Private Sub ToolStripButton38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton38.Click
        On Error Resume Next
        Dim SMS_stat As New SMSstat()
        ' ShowDialog runs on its own STA thread, so this window stays usable while the statistics
        ' window is open.
        Dim staThread As New Thread(AddressOf SMS_stat.ShowDialog)
        staThread.SetApartmentState(ApartmentState.STA)
        staThread.Start()
        AppActivate(SMS_stat.Text)
    End Sub

    Private Sub ToolStripButton39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton39.Click
        On Error Resume Next
        Dim SMSCard As New SMSConfig()
        Dim staThread As New Thread(AddressOf SMSCard.ShowDialog)
        staThread.SetApartmentState(ApartmentState.STA)
        staThread.Start()
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
