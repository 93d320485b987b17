' The client list's items that add and remove clients. Both consoles build this piece; the
' removal itself is each console's RemoveClients.
Partial Friend Class MainForm

    ''' <summary>
    ''' A new client's card (AddUsr, Tag 0): its OK adds the client and leaves the card open for
    ''' the next one.
    ''' </summary>
    Private Sub AddClientMenu_Click(sender As Object, e As EventArgs) Handles AddClientMenu.Click
        Try
            Dim FRM As New AddUsr
            FRM.Tag = 0
            FRM.Show()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The selected clients removed once the operator confirms; they go to the removed clients,
    ''' from where RemovedClients restores them.
    ''' </summary>
    Private Sub RemoveClientMenu_Click(sender As Object, e As EventArgs) Handles RemoveClientMenu.Click
        Try
            Dim Usrs As List(Of User) = GetSelectedUsers()
            If Usrs.Count = 0 Then Exit Sub
            If MsgBox(Strings(236), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
            RemoveClients(Usrs)
            RefreshList()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

#If Mikrotik Then
    ''' <summary>
    ''' The server's REMOVE_USER for the clients, run in this process.
    ''' </summary>
    Private Sub RemoveClients(Usrs As List(Of User))
        SVC_Connector.CMD_Stack.Add(String.Join(ChrW(1), {"REMOVE_USER", "0"}.Concat(Usrs.Select(Function(U) CStr(U.Autorize.ShortGUID)))))
    End Sub
#Else
    ''' <summary>
    ''' The clients removed here and REMOVE_USER sent to the server.
    ''' </summary>
    Private Sub RemoveClients(Usrs As List(Of User))
        ClientRemoved_Trigger(Usrs)
    End Sub
#End If

End Class
