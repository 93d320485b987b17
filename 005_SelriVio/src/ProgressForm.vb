''' <summary>
''' Shows the progress of sending files to WEB_PATH, while the transfer itself is handed to
''' SelrotroCore.ProgressForm2. Callers set the login, password, paths and myFtp before showing the
''' form. On Shown, unless NoCopyFiles is set, those values are copied onto ProgressForm2 and its
''' ProgressForm_Shown is called, after which this form closes. Meanwhile a timer polls the FTP
''' client or the shared SFTP and copy counters into the bar and label. The cancel button sets the
''' shared BreakUploading flag, which Load clears.
''' </summary>
Class ProgressForm

    Friend FTP_Login$ = ""
    Friend FTP_Pass$ = ""
    Friend SFTP_Path$ = ""
    Friend Property BILL_DIR As String = ""
    Friend Property WEB_PATH As String = ""
    Friend myFtp As New FTPclient
    Friend Property NoCopyFiles As Boolean = False

    Private Sub ProgressForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
            BreakUploading = False

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        BreakUploading = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try

            If WEB_PATH.ToUpper.StartsWith("FTP") Then
                ProgressBar1.Value = myFtp.FilesUploaded
                Label1.Text = myFtp.CurFileUploading

            Else
                ' Setting a value outside the bar's range throws, and this inner Try swallows that
                ' so the label still updates.
                Try
                    If WEB_PATH.ToUpper.StartsWith("SFTP") Then
                        ProgressBar1.Value = CInt(CurSFTPFilesUploaded)
                    Else
                        ProgressBar1.Value = FilesCopied
                    End If
                Catch ex As Exception

                End Try

                Label1.Text = CurSFTPFileUploading
            End If

            Label1.Visible = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub ProgressForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Try
            ' With NoCopyFiles True the form stays hidden and no transfer is started.
            Visible = Not NoCopyFiles
            If NoCopyFiles = False Then
                Dim ProgressForm2 As New SelrotroCore.ProgressForm2
                ProgressForm2.FTP_Login = FTP_Login
                ProgressForm2.FTP_Pass = FTP_Pass
                ProgressForm2.SFTP_Path = SFTP_Path
                ProgressForm2.BILL_DIR = BILL_DIR
                ProgressForm2.WEB_PATH = WEB_PATH
                ProgressForm2.myFtp = myFtp


                ProgressForm2.ProgressForm_Shown()

                ' Runs only after ProgressForm2.ProgressForm_Shown returns.
                Me.Close()
            End If

        Catch ex As Exception

            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
End Class
