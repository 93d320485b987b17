''' <summary>
''' Language picker form that also checks the installation when it loads. On Load it requires
''' administrator rights and, unless the command line has /SVC, the MikroREMOTE executable and the
''' web\index.php file; if any check fails and QUIET_START is off, it shows a message and ends the
''' process. On Shown it builds a row of 64×64 flag pictures: Russian from resources, then UK and EN
''' from disk if those files exist. Clicking a flag stores its tag as the language and closes the
''' form, and hovering turns the flag's background red.
''' </summary>
Class LNG
    Private PicturesShowned As Int32 = 0
    Public Sub LNG_Click(sender As Object, e As EventArgs)
        Try
            ' The tag of the clicked flag becomes the language in lower case, so "UK" is stored as
            ' "uk"; the form closes even if the cast or the tag read fails.
            Dim LngTag As String = CType(sender, PictureBox).Tag
            MyParams.Language = LngTag.ToLower
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Me.Close()
    End Sub

    Private Sub LNG_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Dim MyPictureBox As New PictureBox
            MyPictureBox.Image = My.Resources.RUS
            MyPictureBox.Tag = "RU"
            ' The Russian flag always sits in slot 0 at x = 15.
            MyPictureBox.Left = 15 + 0 * DPI_Scale
            ShowLNGPicture(MyPictureBox)
            Try
                WinCore.EnableDoubleBuffer(MyPictureBox)
            Catch ex As Exception
            End Try
            ' Cnt is the next free slot; it grows only when a flag file exists, so a missing
            ' UK.png moves EN into slot 1.
            Dim Cnt As Integer = 1
            Dim PictureFiles() As String = {PreparePath(ExecutablePath & "uk\UK.png"), PreparePath(ExecutablePath & "en\EN.png")}
            Dim LastPictureControl As PictureBox = Nothing
            For Each f As String In PictureFiles
                MyPictureBox = New PictureBox
                Try
                    If IO.File.Exists(f) Then
                        MyPictureBox.Image = Image.FromFile(f)
                        ' The language code is the file name without ".png", so "UK.png" gives the
                        ' tag "UK"; the path's "\" is a separator on every system.
                        Dim LNGname As String = IO.Path.GetFileName(f.Replace("\", IO.Path.DirectorySeparatorChar)).Replace(".png", "")
                        MyPictureBox.Tag = LNGname
                        ' Each slot is 69 units apart: at DPI_Scale 1, RU is at 15, UK at 84 and
                        ' EN at 153.
                        MyPictureBox.Left = 15 + Cnt * 69 * DPI_Scale
                        ShowLNGPicture(MyPictureBox)
                        Try
                            WinCore.EnableDoubleBuffer(MyPictureBox)
                        Catch ex As Exception
                        End Try
                        LastPictureControl = MyPictureBox
                        Cnt += 1
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, True, False)
                End Try
            Next
            ' LastPictureControl is set only for flags loaded from disk, so the width stays
            ' unchanged if neither file exists. With EN at 153 and width 64, the form becomes 153
            ' + 64 + 28 = 245 wide.
            If Not IsNothing(LastPictureControl) Then
                Dim NewformWidth As Integer = LastPictureControl.Left + LastPictureControl.Width + 28
                Me.Width = NewformWidth
            End If
            If Cnt = 0 Then
                Me.Close()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Applies the shared size, position, cursor and mouse handlers to a flag and adds it to the
    ''' form, so the callers only set the image, tag and Left; any failure closes the picker.
    ''' </summary>
    Public Sub ShowLNGPicture(ByRef MyPictureBox As PictureBox)
        Try
            ' Counts every flag passed in, including the built-in Russian one.
            PicturesShowned += 1
            MyPictureBox.BorderStyle = BorderStyle.None
            MyPictureBox.Cursor = Cursors.Hand
            MyPictureBox.Top = 25 * DPI_Scale
            MyPictureBox.Size = New Size(64 * DPI_Scale, 64 * DPI_Scale)
            MyPictureBox.SizeMode = PictureBoxSizeMode.StretchImage
            Controls.Add(MyPictureBox)
            AddHandler MyPictureBox.Click, AddressOf LNG_Click
            AddHandler MyPictureBox.MouseHover, AddressOf LNG_MouseHover
            AddHandler MyPictureBox.MouseLeave, AddressOf LNG_MouseLeave
            AddHandler MyPictureBox.MouseMove, AddressOf LNG_MouseMove
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Me.Close()
        End Try
    End Sub

    Private Sub LNG_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception
        End Try
        Try
        Catch ex As Exception
        End Try
        ' Without administrator rights the process ends here, unless QUIET_START is set.
        If WinCore.IsIadmin = False Then
            If QUIET_START = False Then
                GetYesOrNo(Strings(637), "", vbExclamation, 10, False, DialogResult.OK)
                Environment.Exit(-1)
            End If
        End If
        Try
            ' The check for /SVC ignores case. With that switch present, the file checks below are
            ' skipped.
            If Environment.CommandLine.ToUpper.Contains("/SVC") = False Then
                ' The message language comes from the current setting: the Russian text is kept
                ' when the setting is empty, "RU" or "RUS", and English is used otherwise.
                Dim MsgLNG As String = MyParams.Language.ToUpper
                If IO.File.Exists(ExecutablePath & "MikroREMOTE\MikroREMOTE.exe") = False Then
                    Dim Moguchee As String = "MikroREMOTE не найден!" & NewLineConst & "Пожалуйста перекачайте MikroBILL c сайта."
                    If MsgLNG <> "RUS" And MsgLNG <> "RU" And MsgLNG.Length > 0 Then Moguchee = "MikroREMOTE not found!" & NewLineConst & "Please download MikroBILL from the site."
                    ' In quiet start a missing file is not reported and loading goes on.
                    If QUIET_START = False Then
                        GetYesOrNo(Moguchee, "", vbExclamation, 10, False, DialogResult.OK)
                        Environment.Exit(-1)
                    End If
                End If
                If IO.File.Exists(ExecutablePath & "web\index.php") = False Then
                    Dim WebFold As String = "Папка WEB не найдена!" & NewLineConst & "Пожалуйста перекачайте MikroBILL c сайта."
                    If MsgLNG <> "RUS" And MsgLNG <> "RU" And MsgLNG.Length > 0 Then WebFold = "WEB folder not found!" & NewLineConst & "Please download MikroBILL from the site."
                    If QUIET_START = False Then
                        GetYesOrNo(WebFold, "", vbExclamation, 10, False, DialogResult.OK)
                        Environment.Exit(-1)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub LNG_MouseHover(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, PictureBox).BackColor = Color.Red
    End Sub
    ''' <summary>
    ''' Sends each move to the hover handler, so the red highlight shows at once instead of waiting
    ''' for the hover delay.
    ''' </summary>
    Private Sub LNG_MouseMove(ByVal sender As Object, ByVal e As EventArgs)
        LNG_MouseHover(sender, e)
    End Sub

    Private Sub LNG_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, PictureBox).BackColor = Color.Transparent
    End Sub

    Private Sub LNG_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

End Class
