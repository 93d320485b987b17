' The activity window's handlers that 003's version of the window lacked; one copy for both
' consoles (003_ZentaLia links this file, where the class stands in the ZentaLia namespace).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity

    ''' <summary>
    ''' The flow list's last column fills the list's width, as the window's resize gives it.
    ''' </summary>
    Private Sub FlowList_Resize(sender As Object, e As EventArgs) Handles FlowList.Resize
        LastRowFullSize(FlowList, 0)
    End Sub

    ''' <summary>
    ''' The count of the flows shown, as the client list's count: a click clears the filter's
    ''' boxes and shows the flows again.
    ''' </summary>
    Private Sub Status0_Click(sender As Object, e As EventArgs) Handles Status0.Click
        If TabControl1.SelectedIndex <> 1 Then Exit Sub
        IPText.Text = "" : PortText.Text = "" : SizeText.Text = "" : HostText.Text = ""
        ToolStripButton4_Click_1(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Nothing follows a new count (as nothing follows a click in the filter's boxes).
    ''' </summary>
    Private Sub Status0_TextChanged(sender As Object, e As EventArgs) Handles Status0.TextChanged
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
