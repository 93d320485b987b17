' Shows a countdown window with a version stamp drawn diagonally onto its picture. On load, the
' version is read from a deps JSON file next to the executable. Each timer tick lowers Tiks, and
' when it runs out the form either shows a stopped message or starts services and closes, possibly
' ending the process. A menu behind Button1 runs installers, and the timer is paused while the
' menu is open or an installer runs. Closing the form leaves an empty REINIT_HTTPS marker file.
Imports System.Drawing.Text
Imports System.IO

Friend Class UpdService

    ''' <summary>
    ''' When True, the end of the countdown also starts the Apache and MySQL services, sets
    ''' NO_SAVE_ON_THIS_EXIT and ends the process with exit code -1.
    ''' </summary>
    Public Property CloseAU As Boolean = True
    ''' <summary>
    ''' Remaining ticks. The value is shown in Sec and lowered once per tick, and the end actions
    ''' run when it reaches zero or below.
    ''' </summary>
    Friend Tiks As Integer = 8

    Friend Sub New()
        ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub UpdService_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout

    End Sub

    Private Sub UpdService_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any failure here is swallowed, so the picture simply keeps whatever image was last
        ' assigned.
        Try
            Me.Icon = My.Resources.NewICON
            PictureBox1.Image = My.Resources.l4_64
            ' вставка номера ревизии
            Dim WatermarkStr As String = "2.0.10"
            If File.Exists(ExecutablePath & "\MikroBILL.deps.json") Then
                Dim CON As String = File.ReadAllText(ExecutablePath & "\MikroBILL.deps.json", System.Text.Encoding.UTF8)
                Dim p1 = InStr(CON, """MikroBILL/")
                ' A match at the very first character is ignored along with no match (0). Example:
                ' p1=5 puts the version at 5+11=16, counting the quote, 9 letters and the slash.
                ' With "2.1.5" the closing quote is at 21, so the length is 21-5-11=5.
                If p1 > 1 Then
                    ' The search starts at the slash (p1+10), so the quote that opens the key is
                    ' skipped.
                    Dim p2 = InStr(p1 + 10, CON, """")
                    If p2 > 0 Then
                        WatermarkStr = Mid(CON, p1 + 11, p2 - p1 - 11)
                    End If
                End If
            End If

            ' Drawing goes onto a new Bitmap built from the resource image, not onto the resource
            ' itself.
            Dim bmp As New Bitmap(PictureBox1.Image)
            Dim g As Graphics = Graphics.FromImage(bmp)
            Dim fnt As New Font("Arial Black", 7, FontStyle.Bold)
            ' Get the size of the text.
            Dim text_size As SizeF = g.MeasureString(WatermarkStr, fnt)
            Dim txWIdth As Integer = text_size.Width ' ширина строки
            Dim txHeight As Integer = text_size.Height ' высота строки
            ' The value is only tested as a guard and is not used in the drawing.
            Dim NewTemp = CInt(txWIdth * Math.Sin(45 * (Math.PI / 180))) ' смещение строки вниз
            If NewTemp >= 0 Then
                ' These steps rotate by -45 degrees about (28+width, 23+height). The text's
                ' bottom-right corner stays at that point and the string slants up toward it.
                g.TranslateTransform(28, 23) ' смещаем трансформацию в центр зоны вывода текста
                g.TranslateTransform(txWIdth, txHeight)
                g.RotateTransform(-45) ' поворачиваем на 45
                g.TranslateTransform(-txWIdth, -txHeight)
                g.DrawString(WatermarkStr, fnt, Brushes.White, 0, 0) 'Draw the text.
                g.ResetTransform() ' сбрасываем трансформацию
            End If
            ' The bitmap itself is not disposed, because the PictureBox keeps showing it.
            fnt.Dispose()
            g.Dispose()
            PictureBox1.Image = bmp
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StatusLabel_Click(sender As Object, e As EventArgs) Handles StatusLabel.Click
        Me.Visible = False
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            ' With the stop flag set, the expired countdown only hides the counter and shows
            ' Label5's text. It returns before decrementing, so every later tick repeats this.
            If Clobal_stop_timer And Tiks <= 0 Then
                Sec.Visible = False
                StatusLabel.Text = Label5.Text
                Exit Sub
            ElseIf Tiks <= 0 Then
                Try
                    If Not CustomConfDir Then
                        WinCore.WinShell("NET START MikroBILL", AppWinStyle.Hide, True, -1)
                    End If
                Catch ex As Exception
                End Try
                Me.Close()
                ' This path never returns, because Environment.Exit ends the process.
                If CloseAU Then
                    WinCore.WinShell("NET START Apache2.2", AppWinStyle.Hide, True, -1)
                    WinCore.WinShell("NET START MySQL", AppWinStyle.Hide, True, -1)
                    WinCore.WinShell("NET START MySQL5", AppWinStyle.Hide, True, -1)
                    NO_SAVE_ON_THIS_EXIT = True
                    Environment.Exit(-1)
                End If
            End If

            ' Button1 appears from the first tick, except on a first start.
            If Not ThisIsFirstStart Then Button1.Visible = True
            ' The decrement comes after the checks. With Tiks=8, ticks one to eight show 7 down to
            ' 0, and the ninth tick takes the end branch.
            Tiks -= 1
            Sec.Text = Tiks
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click
        Try
            If File.Exists(ExecutablePath & "MikroREMOTE\MikroREMOTE.exe") Then
                ' MikroREMOTE is started only when the executable path does not contain the base
                ' config path, compared case-insensitively.
                If Not (ExecutablePath.ToLower.Contains(GetBaseConfPath().ToLower)) Then
                    Try
                        Dim localAllByName() As Process = Process.GetProcessesByName("MikroREMOTE")
                        ' A running instance skips the launch. If enumerating processes throws,
                        ' the code falls through and launches anyway.
                        If localAllByName.Length > 0 Then
                            'запущен
                            GoTo RUNNED
                        Else
                            'не запущен
                        End If
                    Catch ex As Exception
                    End Try
                    WinCore.WinShell(ExecutablePath & "MikroREMOTE\MikroREMOTE.exe", AppWinStyle.NormalFocus, False, -1)
RUNNED:
                End If
            End If
            ' The service start does not wait, and it runs whether or not MikroREMOTE was
            ' launched.
            WinCore.WinShell("NET START MikroBILL", AppWinStyle.Hide, False, -1)
            Me.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click
        Label2_Click(sender, e)
    End Sub

    Private Sub Label3_VisibleChanged(sender As Object, e As EventArgs) Handles Label3.VisibleChanged
        Label4.Visible = Label3.Visible
    End Sub

    Private Sub ContextMenuStrip1_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStrip1.Closing
        ' Closing the menu resumes the countdown that Opening paused, so the end actions cannot
        ' fire while a choice is being made.
        Timer1.Enabled = True
    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        Timer1.Enabled = False
    End Sub

    Private Sub УстановитьApacheToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УстановитьApacheToolStripMenuItem.Click
        Try
            ' This form stops staying on top while the installer runs. The timer is re-enabled
            ' below the Try, even if the install throws.
            Me.TopMost = False
            Timer1.Enabled = False
            WinCore.InstallApache(False, WinCore.FindApacheServer(), Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True, False)
        End Try
        Timer1.Enabled = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' открываем меню
        ContextMenuStrip1.Show(Cursor.Position)

    End Sub

    Private Sub УстановитьMySQLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УстановитьMySQLToolStripMenuItem.Click
        Try
            Me.TopMost = False
            Timer1.Enabled = False
            WinCore.InstallMySLQ(False, WinCore.FindMySQLServer(), True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True, False)
        End Try
        Timer1.Enabled = True
    End Sub

    Private Sub UpdService_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps Button1 75 px above the bottom edge and stretches the progress bar to 40 px short
        ' of the right edge.
        Button1.Top = Me.Height - 75
        ProgressBar1.Width = Me.Width - ProgressBar1.Left - 40
    End Sub

    Private Sub UpdService_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Example: with DPI_Scale 1.5 the form becomes 768x200.
            Me.Size = New Size(CInt(512 * DPI_Scale), CInt(133 * DPI_Scale))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ПереустановитьNetFramework40ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПереустановитьNetFramework40ToolStripMenuItem.Click
        Try
            Me.TopMost = False
            Timer1.Enabled = False
            WinCore.InstallNet(True, False, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True, False)
        End Try
        Timer1.Enabled = True
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub PictureBox1_Paint(sender As Object, e As PaintEventArgs) Handles PictureBox1.Paint
        Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, True, False)
        End Try
    End Sub

    Private Sub UpdService_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' событие при завершении обновлений
        Try
            ' An empty file is written only when the MikroBILL folder under the all-users profile
            ' already exists. An existing file is overwritten to empty.
            Dim FileReinitHTTPS As String = Environ("allusersprofile") & "\MikroBILL\REINIT_HTTPS"
            If Directory.Exists(Environ("allusersprofile") & "\MikroBILL") Then
                File.WriteAllLines(FileReinitHTTPS, New String() {})
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
