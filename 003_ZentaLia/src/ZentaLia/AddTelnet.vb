' Dialog for entering a telnet connection's name, address, port and login. OK and Cancel set
' DialogResult and close the form, but closing with OK is blocked while the port or name box shows
' Bad_Data_Color. Button3 tries a live connection and login and reports the outcome, with a
' progress form shown meanwhile. A 10 ms timer clicks OK when the global Ctrl and Enter flags are
' both set while this window is in the foreground.
Namespace ZentaLia
Public Class AddTelnet
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CButton.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PortText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PortText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub PortText_TextChanged(sender As Object, e As EventArgs) Handles PortText.TextChanged
        CheckInt(sender, False, -32000.0F, 0.0F)
    End Sub

    Private Sub AddTelnet_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    ''' <summary>
    ''' Only OK closes are checked, and both checks run, so with both fields bad two messages
    ''' appear, the name box ends with focus, and the form stays open.
    ''' </summary>
    Private Sub AddTelnet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If PortText.ForeColor = Bad_Data_Color And DialogResult = Windows.Forms.DialogResult.OK Then
            MsgBox(Strings.Item(285), MsgBoxStyle.Exclamation)

            PortText.Focus()
            PortText.SelectAll()

            e.Cancel = True
        End If

        If NameText.ForeColor = Bad_Data_Color And DialogResult = Windows.Forms.DialogResult.OK Then
            MsgBox(Strings.Item(462), MsgBoxStyle.Exclamation)

            NameText.Focus()
            NameText.SelectAll()

            e.Cancel = True
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim this_form As GetingData = Nothing

        Try
            ' The colors are compared by ARGB value, so a matching color counts as bad however it
            ' was set.
            If PortText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
                MsgBox(Strings.Item(285), MsgBoxStyle.Exclamation)

                PortText.Focus()
                PortText.SelectAll()

                Exit Sub
            End If

            this_form = New GetingData

            ' Centers the progress form over the dialog. For example, Left 100, Width 400 and a
            ' form Width of 200 give a Left of 200.
            this_form.Location = New Point(Me.Left + (Me.Width - this_form.Width) / 2, Me.Top + (Me.Height - this_form.Height) / 2)

            this_form.Show()

            Me.Cursor = Cursors.WaitCursor

            ' DoEvents lets the progress form and the wait cursor paint before the blocking
            ' connect and login calls.
            Application.DoEvents()

            Dim connection As New TelnetConnections(IPText.Text, CInt(PortText.Text), 10)

            connection.Login(LoginText.Text, PassText.Text, 100)

            this_form.Close()

            this_form.Dispose()

            this_form = Nothing

            ' An empty ErrMessage is treated as success.
            If connection.ErrMessage.Length = 0 Then
                MsgBox(Strings.Item(286), MsgBoxStyle.Information)
            Else
                MsgBox(connection.ErrMessage, MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            ' The progress form is disposed here too, and the cursor reset after the Try runs on
            ' both paths.
            If this_form IsNot Nothing Then
                this_form.Close()
                this_form.Dispose()
            End If

            ErrorToLog(ex, "", False, True)
        End Try

        Me.Cursor = Cursors.Default
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub AddTelnet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Timer1.Interval = 10

        ' Clearing the flag at load keeps an Enter press made before the dialog opened from
        ' triggering OK on the first tick.
        GlobalEnterDown = False

        Timer1.Enabled = True
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next

        If Me.IsDisposed Then Exit Sub

        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared before clicking, so one Enter press submits once.
                GlobalEnterDown = False

                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub NameText_TextChanged(sender As Object, e As EventArgs) Handles NameText.TextChanged
        ' Text equal to the Tag and at least three characters long is accepted without the name
        ' lookup. Otherwise, any telnet entry found with the same name marks it bad.
        If NameText.Text = NameText.Tag And NameText.Text.Length >= 3 Then
            NameText.ForeColor = Good_Data_Color
        Else
            If Not IsNothing(FindTelnetIndexFromName(NameText.Text)) Then
                NameText.ForeColor = Bad_Data_Color
            Else
                NameText.ForeColor = Good_Data_Color
            End If
        End If
    End Sub
End Class
End Namespace
