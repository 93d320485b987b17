' A dialog offering three radio-button choices, acted on by Button1 or by two quick clicks on any
' of the radio buttons. RadioButton2 opens ActForm, RadioButton1 calls StartActivation, and
' RadioButton3 scans drives through DevEngine and validates one device. The caller must set the
' form's Tag to 0, 1 or 2 before showing it. The Tag picks the window title and the messages, and
' it is passed on to ActForm and StartActivation.
Namespace ZentaLia
Friend Class ActFRM0

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Any failing call is skipped and execution continues, so the cursor reset at the end
        ' still runs.
        On Error Resume Next

        Cursor = Cursors.WaitCursor
        Application.DoEvents()

        If RadioButton2.Checked = True Then
            ' An AutorizedID shorter than 3 characters blocks ActForm for Tag 1 and 2, each with
            ' its own message; with Tag 0 no length check is made.
            If DevEngine.AutorizedID.Length < 3 And Me.Tag = 1 Then
                MsgBox(Strings(529), MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
            End If
            If DevEngine.AutorizedID.Length < 3 And Me.Tag = 2 Then
                MsgBox(Strings(1241), MsgBoxStyle.Information)
                Me.Close()
                Exit Sub
            End If

            ActForm.Tag = Me.Tag
            ActForm.ShowDialog()
        End If

        ' These are separate If blocks, not ElseIf; the CheckedChanged handlers below keep
        ' RadioButton3 from staying checked together with 1 or 2.
        If RadioButton1.Checked = True Then
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            StartActivation(Me.Tag, True)
        End If

        If RadioButton3.Checked = True Then
            If MsgBox(Strings(82), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Cursor = Cursors.WaitCursor
                ' The form is disabled during the drive scan so further clicks cannot start it
                ' again, and DoEvents lets the wait cursor paint first.
                Me.Enabled = False
                Application.DoEvents()
                DevEngine.GetAllHDDs()
                DevEngine.GetDemo = True
                Dim SomeHDD As Boolean = False
                ' Only the first device that is not remote is validated. For example, with a
                ' layout of remote, local, local, only Validate2(1) runs.
                For i = 0 To MyParams.Activation.DevLayout.Count - 1
                    If Not MyParams.Activation.DevLayout(i).IsRemoteDevice Then
                        SomeHDD = True
                        DevEngine.Validate2(i)
                        Exit For
                    End If
                Next
                Me.Cursor = Cursors.Default
                Me.Enabled = True
                ' With no local device the message is critical; an error during the check gives
                ' Strings(611); otherwise NoProblem decides between closing with success and a
                ' warning.
                If SomeHDD Then
                    If Not DevEngine.ErrorWhenCheck Then
                        If MyParams.Activation.NoProblem Then
                            MsgBox(Strings(1263), MsgBoxStyle.Information)
                            Me.Close()
                        Else
                            MsgBox(Strings(1264), MsgBoxStyle.Exclamation)
                        End If
                    Else
                        MsgBox(Strings(611), MsgBoxStyle.Exclamation)
                    End If
                Else
                    MsgBox(Strings(1264), MsgBoxStyle.Critical)
                End If
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub HideButton_Click(sender As System.Object, e As System.EventArgs) Handles HideButton.Click
        Me.Close()
    End Sub

    Friend Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        components_ = components

        ' Add any initialization after the InitializeComponent() call.
        SLC.ReadTranslation(Me)

    End Sub

    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub ActFRM0_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Each activation rebuilds the enabled state from Locked, so the form becomes usable again
        ' once Locked is False.
        Enabled = Not Locked
    End Sub

    Private Sub ActFRM0_ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded

    End Sub

    Private Sub ActFRM0_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        On Error Resume Next

        ' The taller 198-pixel layout is used only for Tag 0 while NoProblem is False; Tag 1 or 2
        ' always gets 166.
        If MyParams.Activation.NoProblem = True Or Me.Tag > 0 Then
            Me.Height = 166
        Else
            Me.Height = 198
        End If

        ' A Tag outside 0–2 leaves the designer's title.
        Select Case Me.Tag
            Case 0
                Me.Text = Strings(530)
            Case 1
                Me.Text = Strings(531)
            Case 2
                Me.Text = Strings(1242)
        End Select
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ActFRM0_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Timer1.Interval = 10
        ' Clearing GlobalEnterDown keeps an earlier Enter press from triggering the timer handler;
        ' the timer is left disabled here.
        GlobalEnterDown = False
        Timer1.Enabled = False
    End Sub

    Private Sub RadioButton1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked = True Then RadioButton3.Checked = False
    End Sub

    ''' <summary>
    ''' Two clicks within 250 ms act as a double click. PrevMouseClick is shared by all three radio
    ''' buttons, so clicks at 0 ms on RadioButton1 and 200 ms on RadioButton3 also run
    ''' Button1_Click.
    ''' </summary>
    Private Sub RadioButton1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles RadioButton1.MouseClick
        'usprkam mis kliknima
        If (Now - PrevMouseClick).TotalMilliseconds < 250 Then
            Button1_Click(Me, Nothing)
        End If

        PrevMouseClick = Now()

    End Sub

    Private Sub RadioButton2_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles RadioButton2.MouseClick
        'usprkam mis kliknima
        If (Now - PrevMouseClick).TotalMilliseconds < 250 Then
            Button1_Click(Me, Nothing)
        End If

        PrevMouseClick = Now()
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Acts only while this form is the foreground window; GlobalEnterDown is cleared before
        ' the call so one Ctrl+Enter runs the action once.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starting at the minimum date makes the first click's gap far above 250 ms.
    ''' </summary>
    Dim PrevMouseClick As Date = #1/1/0001#

    ''' <summary>
    ''' RadioButton3 clears both others, while RadioButton1 and RadioButton2 each clear only
    ''' RadioButton3.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If RadioButton3.Checked = True Then
            RadioButton1.Checked = False
            RadioButton2.Checked = False
        End If

    End Sub

    Private Sub RadioButton2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked Then RadioButton3.Checked = False
    End Sub

    Private Sub RadioButton3_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles RadioButton3.MouseClick
        'usprkam mis kliknima
        If (Now - PrevMouseClick).TotalMilliseconds < 250 Then
            Button1_Click(Me, Nothing)
        End If

        PrevMouseClick = Now()
    End Sub

End Class
End Namespace
