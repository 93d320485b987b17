' Lets the user confirm, cancel, or preview channels: OK clears LastSmotreshkaRef and closes,
' Cancel only closes, and the preview button downloads the subscription list for the typed
' address, parses it through BG_Worker and shows it in a TV_List dialog.
Namespace ZentaLia
Public Class Smotreshka_Prefences

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        MyParams.LastSmotreshkaRef = Date.MinValue
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
        Exit Sub
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Lets the wait cursor repaint before the blocking download.
            Application.DoEvents()
            Dim NewEPGUri As String
            Dim wc = New Net.WebClient
            Dim JSONResult As List(Of Object)

            NewEPGUri = "http://" & TV_URL.Text.ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("http://", "") & ".lfstrm.tv/v2/subscriptions"

            Using wc
                JSONResult = BG_Worker.ProcessJSON(wc.DownloadString(NewEPGUri))
            End Using

            ' A result with fewer than two items only shows a warning.
            If JSONResult.Count > 1 Then
                Dim TV_LST As New TV_List
                TV_LST.Text = "Smotreska.TV - " & TV_LST.Text
                TV_LST.Out_TV = BG_Worker.MakeSmotreshkaChannelsList(JSONResult)
                TV_LST.ShowDialog()
                TV_LST.Dispose()
                TV_LST = Nothing
            Else
                MsgBox(Strings(611), MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
        ' Runs after the Try block, so the cursor is restored on success and on failure.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub Smotreshka_Prefences_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
