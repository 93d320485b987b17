' Shows an error in a dialog that opens collapsed and can expand to show the detailed text. A
' second button sends both texts, with version and build-time data, as a web request, then closes
' the dialog.
Namespace ZentaLia
Class ErrBox
    Dim FullMode As Boolean = False

    Private Sub ErrBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ErrBox_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Each showing starts collapsed, whatever the toggle was left at before.
        FullMode = False
        Me.Height = 148
        ' With AnonymStat on, sending is blocked and the button gets the other label.
        If (Core.MyParams.AnonymStat) Then
            Button2.Text = Core.Strings(1048)
            Button2.Enabled = False
        Else
            Button2.Text = Core.Strings(1047)
            Button2.Enabled = True
        End If

    End Sub

    Public Sub New()
        Core.SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        FullMode = Not FullMode
        Me.Height = IIf(FullMode, 304, 148)
    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' Empty input, including a cancelled InputBox, is sent as REPORT.
            Dim mail As String = InputBox(Core.Strings(532))
            Using wc As New System.Net.WebClient
            Dim result As String = ""
            Dim finfo = New System.IO.FileInfo(Application.ExecutablePath)
            With wc

                ' EscapeDataString keeps newlines and ampersands from the error text inside their
                ' own query parameters.
                result = .DownloadString("http://bugreports.example/addbug.php?bugtext=" + System.Uri.EscapeDataString("Version: " + Application.ProductVersion.ToString() + CStr(0) + " (" + Core.Strings(533) + CStr(finfo.LastWriteTime) + ")" + vbNewLine + ErrText.Text + vbNewLine + FullErrText.Text) + "&mail=" + System.Uri.EscapeDataString(If(mail.Length = 0, "REPORT", mail)))
                If Not (Core.QUIET_START) Then
                    If result.Length > 0 Then
                        MsgBox(result, MsgBoxStyle.Information)
                    End If
                End If
                Me.Close()
            End With
            End Using
        Catch ex As Exception
            ' As with the reply, the error is shown only outside quiet start, and the form stays
            ' open.
            If Not (Core.QUIET_START) Then
                Core.MsgBox3(ex)
            End If
        End Try
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
End Namespace
