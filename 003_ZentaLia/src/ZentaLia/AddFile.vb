Namespace ZentaLia
''' <summary>
''' Collects the chosen paths in FilesToAdd and closes with OK or Cancel; OnlyExcel must be set
''' before the browse button is used.
''' </summary>
Public Class AddFile
    Friend OnlyExcel As Boolean = False
    Friend FilesToAdd As New List(Of String)
    ''' <summary>
    ''' Whether several files may be chosen at once.
    ''' </summary>
    Friend Multiselect As Boolean = True

    Private Sub Button31_Click(sender As Object, e As System.EventArgs) Handles Button31.Click
        Try
            Dim openFileDialog1 As New OpenFileDialog()
            openFileDialog1.Multiselect = Multiselect
            openFileDialog1.FileName = ""
            openFileDialog1.Title = Strings(967)
            If OnlyExcel Then
                openFileDialog1.Filter = Strings(698)
            Else
                openFileDialog1.Filter = Strings(1061)
            End If
            If openFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK And openFileDialog1.FileNames.Length > 0 Then
                For Each i As String In openFileDialog1.FileNames
                    Dim fil As New IO.FileInfo(i)
                    ' One file over 4,500,000 bytes cancels the whole selection, and FilesToAdd
                    ' keeps its earlier contents.
                    If fil.Length > 4500000 Then
                        MsgBox(String.Format(Strings(1218), i), MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                    fil = Nothing
                Next
                ' Replaced only after every file has passed the size check.
                FilesToAdd.Clear()
                FilesToAdd.AddRange(openFileDialog1.FileNames)
                Preview.Image = Nothing
                SelectedFile.Text = Join(openFileDialog1.FileNames, ", ")
                If openFileDialog1.FileNames.Length = 1 Then
                    OKButton.Text = Strings(1229)
                Else
                    OKButton.Text = Strings(1229) & " (" & openFileDialog1.FileNames.Length & ")"
                End If
                Try
                    Preview.Image = Bitmap.FromFile(openFileDialog1.FileNames(0))
                    ' Width over height, e.g. a 400x200 image gives 2, so the preview becomes
                    ' 100x50.
                    Dim Factor As Single = Preview.Image.Width / Preview.Image.Height
                    If Factor > 1 Then
                        Preview.Size = New Point(100, CInt(1 / Factor * 100))
                    Else
                        Preview.Size = New Point(CInt(Factor * 100), 100)
                    End If
                    Preview.SizeMode = PictureBoxSizeMode.StretchImage
                    ' Centres the preview in a 100x100 area starting at (7,19); for 100x50 the
                    ' location is (7,44).
                    Preview.Location = New Point(CInt(7 + (100 - Preview.Width) / 2), CInt(19 + (100 - Preview.Height) / 2))
                Catch ex As Exception
                    ' Not a loadable image: the shell icon for the extension is shown instead. If
                    ' that also fails, the first error is logged.
                    Try
                        Preview.Image = GetIconFromShell(IO.Path.GetExtension(openFileDialog1.FileNames(0)), True).ToBitmap()
                        Preview.Size = New Point(100, 100)
                        Preview.SizeMode = PictureBoxSizeMode.CenterImage
                        Preview.Location = New Point(6, 19)
                    Catch ex2 As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub OKButton_Click(sender As System.Object, e As System.EventArgs) Handles OKButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(sender As System.Object, e As System.EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AddFile_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub SelectedFile_TextChanged(sender As Object, e As System.EventArgs) Handles SelectedFile.TextChanged
        ' The text is read-only and set only from the selection, so OK stays disabled until files
        ' are chosen.
        OKButton.Enabled = SelectedFile.Text.Length > 3
    End Sub
End Class
End Namespace
