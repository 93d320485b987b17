' A notice form whose only lasting effect is storing the InformAboutBGfiles check box state into
' MyParams when it closes. Its cancel button raises BreakCycle and then closes the form.
Imports ZedGraph
Imports ZentaLia.Core
Namespace ZentaLia
Public Class OpenedFileInfo
    Friend FileNameFullPath As String = ""
    Private SQLobj As SQL
    Private BreakCycle As Boolean = False
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        BreakCycle = True
        Me.Close()
    End Sub
    Private Sub OpenedFileInfo_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
    Private Sub OpenedFileInfo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' FormClosing runs on every close path, both the button and the window's close box, so the
        ' check box state is saved however the form is dismissed.
        MyParams.InformAboutBGfiles = InformAboutBGfiles.Checked
    End Sub

    Private Sub OpenedFileInfo_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            ' DoEvents lets pending painting finish before AppActivate brings the window with this
            ' title to the front. Any failure is swallowed so that showing the form never raises.
            Application.DoEvents()
            AppActivate(Me.Text)
        Catch ex As Exception

        End Try
    End Sub
    Private ExtFileName As String = ""
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InformAboutBGfiles.CheckedChanged

    End Sub

    Private Sub OpenedFileInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
