' The main window's activity window, in both consoles (003_ZentaLia links this file).
Partial Class MainForm

    ''' <summary>
    ''' The activity window (connections, flows, traffic by day) of the selected clients; of all
    ''' clients when none is selected.
    ''' </summary>
    Private Sub NetActivity_Click(sender As Object, e As EventArgs) Handles NetActivity.Click, NetActivityTop.ButtonClick
        OpenWindow(Function()
                       Dim F As New Activity
                       Dim Usrs As List(Of User) = GetSelectedUsers()
                       F.AllClients = Usrs.Count = 0
                       F.Usr.AddRange(Usrs.Select(Function(U) CStr(U.Autorize.ShortGUID)))
                       Return F
                   End Function, ActivityWindows)
    End Sub

End Class
