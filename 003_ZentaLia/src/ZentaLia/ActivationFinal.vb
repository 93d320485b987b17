' A last step of activation. Button1 starts the command in CMD, waits, then tries to bring a
' window to the front by title and by process id. If starting fails, it copies BaseCMD to the
' clipboard and shows a message. Button2 copies BaseCMD on request, so the caller must set both
' fields before showing the form.
Namespace ZentaLia
Public Class ActivationFinal

    Friend CMD As String = ""
    Friend BaseCMD As String = ""

    Private Sub ActivationFinal_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' A failed Clear is ignored so that SetText is still tried.
        Try
            Clipboard.Clear()
        Catch ex As Exception

        End Try
        Try
            Clipboard.SetText(BaseCMD)
        Catch ex As Exception

        End Try
        MsgBox(Strings(216), MsgBoxStyle.Information)
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try

            Dim proces As New Process

            ' The whole string is used as the file name, so arguments inside CMD are not split
            ' off.
            Dim pinfo As New ProcessStartInfo(CMD)
            proces.StartInfo = pinfo
            proces.Start()
            ' This blocks the UI thread for about 3.3 seconds, giving the window time to appear
            ' before activation.
            Threading.Thread.Sleep(3333)

            Try
                AppActivate("MikroBILL" + If(MyParams.Activation.NoProblem = True, " ReUpgrade", " Upgrade"))

                If Not IsNothing(proces) Then
                    AppActivate(proces.Id)
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception
            Try
                Clipboard.Clear()
            Catch
            End Try
            Try
                Clipboard.SetText(BaseCMD)
            Catch
            End Try
            MsgBox(Strings(219), MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub
End Class
End Namespace
