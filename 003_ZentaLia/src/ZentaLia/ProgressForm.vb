' Shows upload progress and lets the user cancel through the shared Core_Base.BreakUploading flag,
' which loading resets and the cancel button sets. A timer polls progress from myFtp for FTP
' targets and from Core_Base counters otherwise. When copying is enabled, the form passes its
' settings and FTP client to a ProgressForm2, runs that form's Shown handler, then closes itself.
Namespace ZentaLia
Friend Class ProgressForm
    Friend FTP_Login As String = ""
    Friend FTP_Pass As String = ""
    Friend SFTP_Path As String = ""
    Friend Property BILL_DIR As String = ""
    Friend Property WEB_PATH As String = ""
    Friend myFtp As New FTPclient
    Friend Property NoCopyFiles As Boolean = False
    Private Sub ProgressForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
            Core_Base.BreakUploading = False
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Core_Base.BreakUploading = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            If WEB_PATH.ToUpper.StartsWith("FTP") Then
                ProgressBar1.Value = myFtp.FilesUploaded
                Label1.Text = myFtp.CurFileUploading
            Else
                ' Any error while setting the bar, such as a count above its Maximum, is swallowed
                ' so the label still updates.
                Try
                    If WEB_PATH.ToUpper.StartsWith("SFTP") Then
                        ProgressBar1.Value = Core_Base.CurSFTPFilesUploaded
                    End If
                Catch
                End Try
                Label1.Text = Core_Base.CurSFTPFileUploading
            End If
            Label1.Visible = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub ProgressForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' With NoCopyFiles set, the form stays hidden and is neither handed off nor closed
            ' here.
            Visible = Not NoCopyFiles
            If Not NoCopyFiles Then
                Dim PF As New ProgressForm2
                PF.FTP_Login = FTP_Login
                PF.FTP_Pass = FTP_Pass
                PF.SFTP_Path = SFTP_Path
                PF.BILL_DIR = BILL_DIR
                PF.WEB_PATH = WEB_PATH
                PF.myFtp = myFtp
                PF.ProgressForm_Shown()
                Close()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
