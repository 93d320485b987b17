Namespace ZentaLia
Partial Class ProgressForm

    ''' <summary>
    ''' Shows the window over Owner as the progress of the caller's own job: Text in the caption
    ''' label, no upload started (NoCopyFiles), the caller driving ProgressBar1 and closing the
    ''' window when done.
    ''' </summary>
    Friend Sub ShowMe(Text As String, Owner As Form)
        Try
            NoCopyFiles = True
            Label2.Text = Text
            StartPosition = FormStartPosition.Manual
            If Not IsNothing(Owner) Then
                Location = New Point(Owner.Left + (Owner.Width - Width) \ 2, Owner.Top + (Owner.Height - Height) \ 2)
            End If
            Show(Owner)
            ' Shown hides a window that copies no files; the progress window stays in sight.
            Application.DoEvents()
            Visible = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
