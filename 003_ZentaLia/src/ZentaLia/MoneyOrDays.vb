' A dialog that tops up one or more selected users with either money or days, picked by two check
' boxes that behave like radio buttons. The check handlers rebuild the layout (panels, form
' height, unit label) and, when one user is selected, show that user's current balance or
' remaining days. The confirm handler calls AddCash or AddDays for each selected user, and can
' print a receipt when only one user is selected. Callers must fill SelectedUsers and
' SelectedUsers2 in the same order before showing the form, because loop counts come from the
' first list and the User objects from the second.
Namespace ZentaLia
Friend Class MoneyOrDays
	''' <summary>
	''' Only its Count is used here, as the loop bound for SelectedUsers2, so both lists must have
	''' the same length.
	''' </summary>
	Friend SelectedUsers As List(Of String)
	Friend SelectedUsers2 As List(Of User)
	''' <summary>
	''' Sent with every top-up; it is replaced by the comment box or the comment dialog, with single
	''' and double quotes turned into asterisks.
	''' </summary>
	Friend Comment As String = Strings(320)
	''' <summary>
	''' Set to True by the money handler and to False by DayBox_Click; while it is False and
	''' DayPriority is saved, each Layout event switches the form to day mode.
	''' </summary>
	Private OneNoDay As Boolean = False
	''' <summary>
	''' Lets the first CommentText change after Shown pass without showing the save-default button.
	''' </summary>
	Private NoShowCommentButton As Boolean = False
	Private Sub HideButton_Click(sender As Object, e As EventArgs) Handles HideButton.Click
		Me.Close()
	End Sub
	
	Private Sub MoneyBox_CheckedChanged(sender As Object, e As EventArgs) Handles MoneyBox.CheckedChanged
		' sender is an Object, so checked and font are resolved at run time; bold marks the active
		' mode.
		If sender.checked Then
			sender.font = New Font(CType(sender.font, Font), FontStyle.Bold)
		Else
			sender.font = New Font(CType(sender.font, Font), FontStyle.Regular)
		End If
        Try
            OneNoDay = True
            ' With nothing selected this warns and stops before any layout change, but the font
            ' change above has already been applied.
            If SelectedUsers.Count = 0 Then
                MsgBox(Strings(321), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Dim Temp As String = "" 'строка для временного хранения значений

            EndOfMonth.Visible = Not sender.checked
            ' Puts the unit label just after the input box, leaving room for the EndOfMonth button
            ' when it is visible. Example: AddBall at 10 with width 80 and a visible 20-wide
            ' button gives 111; with the button hidden it gives 91.
            CurrencyLBL.Left = AddBall.Left + AddBall.Width + If(EndOfMonth.Visible = True, EndOfMonth.Width \ 1, 0) + 1
            If sender.checked Then
                BackPanel.BackColor = Color.FromKnownColor(KnownColor.Control)
                DaysConfigPanel.Visible = False
                MoneyPanel.Top = 27
                CurrencyLBL.Text = MyParams.CurrencyName
                ' The balance is shown only if the first selected user is still in UsersArray.
                Dim i As Integer = UsersArray.IndexOf(SelectedUsers2(0))
                If i > -1 Then
                    If SelectedUsers.Count = 1 Then
                        ' Rounds to 2 places away from zero, e.g. 3.125 becomes 3.13. Only a
                        ' strictly positive balance is green, so zero shows red.
                        BalVal.Text = Math.Round(SelectedUsers2(0).Billing.Money, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName

                        If SelectedUsers2(0).Billing.Money > 0 Then
                            BalVal.ForeColor = Color.Green
                        Else
                            BalVal.ForeColor = Color.Red
                        End If
                        BalVal.Enabled = True
                        Label1.Enabled = True
                    Else
                        ' Several users have no single balance, so a placeholder is shown and both
                        ' labels are disabled.
                        BalVal.Text = "..."
                        BalVal.ForeColor = Color.Black
                        BalVal.Enabled = False
                        Label1.Enabled = False
                    End If
                End If

                ZeroBallance.Visible = True
                StartOn1st.Visible = True
                NoSendSMS.Visible = True
            End If

            AddBall.Focus()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
	End Sub
	
	
	
	Private Sub DayBox_CheckedChanged(sender As Object, e As EventArgs) Handles DayBox.CheckedChanged
		
		If sender.checked Then
			sender.font = New Font(CType(sender.font, Font), FontStyle.Bold)
		Else
			sender.font = New Font(CType(sender.font, Font), FontStyle.Regular)
		End If
		
		Try
			Dim Temp As String = ""
			Dim Temp2 As String = ""
			If DayBox.Checked Then
				CurrencyLBL.Text = Strings(322)
			Else
				CurrencyLBL.Text = MyParams.CurrencyName
			End If
			'Панель настроек
			DaysConfigPanel.Visible = sender.checked
            If sender.checked Then MoneyPanel.Top = 27 'Если есть DaysConfigPanel
            ' Several users in day mode show the unlimited-days text instead of a count.
            If SelectedUsers.Count > 1 Then
                If sender.checked Then
                    BackPanel.BackColor = Color.LemonChiffon
                    BalVal.Text = "∞ " & Strings(322)
                Else
                    BalVal.Text = "..."
                End If
            Else
                If sender.checked Then
                    BackPanel.BackColor = Color.LemonChiffon
                    If SelectedUsers.Count = 0 Then Exit Sub
                    If UsersArray.IndexOf(SelectedUsers2(0)) < 0 Then Exit Sub
                    ' ProcessStopDate gives a string: numeric text is shown as a day count,
                    ' anything else as unlimited. An inactive user is forced to "0", which shows
                    ' red.
                    Temp = ProcessStopDate(SelectedUsers2(0))
                    If Not SelectedUsers2(0).Billing.StatusON Then Temp = 0
                    ' Converting days to money shows the three extra options and makes the form
                    ' 346 high; plain days hides them and shrinks it to 293. AddDays also receives
                    ' these options.
                    If DaysToMoney.Checked Then
                        ZeroBallance.Visible = True
                        NoSendSMS.Visible = True
                        StartOn1st.Visible = True
                        Me.Height = 346
                        If IsNumeric(Temp) Then
                            BalVal.Text = Math.Round(CSng(Temp), 2, MidpointRounding.AwayFromZero) & Strings(141)
                            ' CInt rounds, so a value such as 0.4 gives 0 and is coloured red.
                            If CInt(Temp) > 0 Then BalVal.ForeColor = Color.Green Else BalVal.ForeColor = Color.Red
                        Else
                            BalVal.Text = "∞ " & Strings(322)
                        End If
                        BalVal.Enabled = True
                        Label1.Enabled = True
                    Else
                        Me.Height = 293
                        ZeroBallance.Visible = False
                        NoSendSMS.Visible = False
                        StartOn1st.Visible = False
                        If IsNumeric(Temp) Then
                            BalVal.Text = Math.Round(CSng(Temp), 2, MidpointRounding.AwayFromZero) & Strings(141)
                            If CInt(Temp) > 0 Then BalVal.ForeColor = Color.Green Else BalVal.ForeColor = Color.Red
                        Else
                            BalVal.Text = "∞ " & Strings(322)
                        End If
                    End If
                Else
                    ' Leaving day mode with at most one user restores the full height.
                    Me.Height = 346
                End If
            End If

            AddBall.Focus()

		Catch ex As Exception
			ErrorToLog(ex, "", False, True)
		End Try
		
	End Sub
	
	Private Sub MoneyOrDays_ClientSizeChanged(sender As Object, e As EventArgs) Handles MyBase.ClientSizeChanged
		Me.Enabled = Not Locked
	End Sub
	
	Private Sub MoneyOrDays_Layout(sender As Object, e As LayoutEventArgs) Handles MyBase.Layout
		' Layout fires often. Until money mode is picked, DayBox_Click is applied again each time,
		' so the saved day preference wins.
		If MyParams.DayPriority And Not OneNoDay Then DayBox_Click(Me, Nothing)
	End Sub
	
	Private Sub MoneyOrDays_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
		' Opens in money mode and restores the saved conversion choice and receipt flag.
		MoneyBox.Checked = True
		
		If MyParams.DaysToMoney Then
			DaysToMoney.Checked = True
		Else
			DaysToDays.Checked = True
		End If
        PrintReceiptCheck.Checked = MyParams.LastPrintReceipt

        ' If the text already equals the default, the assignment raises no TextChanged, so the
        ' flag stays False and the user's next edit shows the save button.
        NoShowCommentButton = (CommentText.Text <> MyParams.DefComment)
        CommentText.Text = MyParams.DefComment
        CommentText.ReadOnly = False
	End Sub
	
	Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
		Me.Close()
	End Sub
	
	Private Sub AddBall_KeyDown(sender As Object, e As KeyEventArgs) Handles AddBall.KeyDown
		' Enter confirms. When the box is empty, Left and Right switch modes; the CheckedChanged
		' handlers are called directly so the layout refreshes even if the check state did not
		' change.
		If e.KeyCode = Keys.Enter Then
			Button1_Click(Me, Nothing)
		ElseIf AddBall.Text.Length = 0 Then 
			Select Case e.KeyCode
				Case Keys.Left
                    MoneyBox_Click(MoneyBox, Nothing)
                    MoneyBox_CheckedChanged(MoneyBox, Nothing)
                Case Keys.Right
                    DayBox_Click(DayBox, Nothing)
                    DayBox_CheckedChanged(DayBox, Nothing)
            End Select
        End If
	End Sub
	
	Private Sub AddBall_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AddBall.KeyPress
		CheckMyInt(sender, e)
	End Sub
	
	Private Sub AddBall_TextChanged(sender As Object, e As EventArgs) Handles AddBall.TextChanged
		' Keeps the amount within -32000..32000.
		CheckInt(sender,False, -32000, 32000)
	End Sub
	
	Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Any failing line is skipped and execution continues with the next one.
        On Error Resume Next
        Dim People As New List(Of String)

        ' Disabled while submitting so a repeated Enter or Ctrl+Enter cannot submit twice; every
        ' early exit below turns it back on.
        Button1.Enabled = False
        Dim Add As Boolean = True


        MyParams.LastPrintReceipt = PrintReceiptCheck.Checked

        If MoneyBox.Checked Then
            MyParams.DayPriority = False
            Dim Ball As Single = 0
            If IsNumeric(AddBall.Text) Then Ball = Math.Round(CSng(AddBall.Text), 2, MidpointRounding.AwayFromZero)
            If Not IsNumeric(AddBall.Text) Then
                MsgBox(Strings(38), MsgBoxStyle.Exclamation)
                Button1.Enabled = True
                Exit Sub
            End If

            ' A zero amount returns silently and leaves the form open.
            If Ball = 0 Then
                Button1.Enabled = True
                Exit Sub
            End If

            Dim NoAddCashExit As Boolean = False
            For i As Integer = 0 To SelectedUsers.Count - 1
                ' The flag is tested once after all users are processed, so a single notice covers
                ' the whole batch.
                AddCash(SelectedUsers2(i), Ball, ZeroBallance.Checked, StartOn1st.Checked, Comment, NoAddCashExit, Nothing, NoSendSMS.Checked, -1)
            Next
            If NoAddCashExit Then
                MsgBox(Strings(324), MsgBoxStyle.Information)
            End If

            ' Close does not end this Sub, so execution falls through to the receipt step below.
            Me.Close()

        End If


        If DayBox.Checked Then
        MyParams.DayPriority = True
            Dim Ball As Single = 0
            If IsNumeric(AddBall.Text) Then Ball = Math.Round(CDbl(AddBall.Text), 2, MidpointRounding.AwayFromZero)

            Dim NoDaysExit As Boolean = False
            Dim ElseNoNumeric As Boolean = False
            If Not IsNumeric(AddBall.Text) Then
                MsgBox(Strings(38), MsgBoxStyle.Exclamation)
                Button1.Enabled = True
                Exit Sub
            End If

            Add = False
            For i As Integer = 0 To SelectedUsers.Count - 1
                AddDays(SelectedUsers2(i), Ball, DaysToMoney.Checked, StartOn1st.Checked, ZeroBallance.Checked, _
                        NoDaysExit, ElseNoNumeric, Add, Comment, Nothing, NoSendSMS.Checked)
            Next
            ' The message differs for one user or several, and the form stays open so the amount
            ' can be changed.
            If NoDaysExit Then
                If SelectedUsers.Count = 1 Then
                    MsgBox(Strings(325), MsgBoxStyle.Information)
                    Button1.Enabled = True
                    Exit Sub
                Else
                    MsgBox(Strings(326), MsgBoxStyle.Information)
                    Button1.Enabled = True
                    Exit Sub
                End If
            ElseIf ElseNoNumeric Then
                If SelectedUsers.Count = 1 Then
                    MsgBox(Strings(327), MsgBoxStyle.Information)
                    Button1.Enabled = True
                    Exit Sub
                Else
                    MsgBox(Strings(238), MsgBoxStyle.Information)
                    Button1.Enabled = True
                    Exit Sub
                End If
            End If

            Me.Close()
        End If
        ' Runs after either branch, and only for exactly one user.
        If PrintReceiptCheck.Checked Then
            If SelectedUsers2.Count <> 1 Then
                Button1.Enabled = True
                Exit Sub
            End If

            ' The decimal separator is normalised before conversion so both separators are
            ' accepted.
            Dim Ball As Single = CSng(AddBall.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
            If DayBox.Checked And DaysToMoney.Checked Then
                Dim Cost As Single = GetDayCost(SelectedUsers2(0), False, True)
                ' Days are converted to money by the day cost: 10 days at 5 per day gives 50.
                Ball = Cost * Ball
            End If
            Dim Info As String = Strings(1111) & " - " & SelectedUsers2(0).Autorize.Client
            PrintReceipt(Ball, Comment, Info, SelectedUsers2(0))
        End If
        Button1.Enabled = True


    End Sub
	
	Private Sub MoneyOrDays_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		
	End Sub
	
	Private Sub DaysToDays_CheckedChanged(sender As Object, e As EventArgs) Handles DaysToDays.CheckedChanged
		If DayBox.Checked Then
			CurrencyLBL.Text = Strings(322)
		Else
			CurrencyLBL.Text = MyParams.CurrencyName
		End If
		
		If DaysToMoney.Checked And DayBox.Checked Then
			' Rebuilds the day layout when converting days to money, so the height and options
			' match.
			DayBox_CheckedChanged(DayBox, Nothing)
		End If
	End Sub
	
	Private Sub DaysToMoney_CheckedChanged(sender As Object, e As EventArgs) Handles DaysToMoney.CheckedChanged
		DayBox_CheckedChanged(DayBox, Nothing)
	End Sub
	
	Private Sub MoneyBox_Click(sender As Object, e As EventArgs) Handles MoneyBox.Click
		' Clicking the already checked box keeps it checked, so one mode is always active.
		If Not MoneyBox.Checked Then MoneyBox.Checked = True
		DayBox.Checked = False
		DaysToDays_CheckedChanged(Me, Nothing)
	End Sub
	
	Private Sub DayBox_CheckStateChanged(sender As Object, e As EventArgs) Handles DayBox.CheckStateChanged
	End Sub
	
	Private Sub DayBox_Click(sender As Object, e As EventArgs) Handles DayBox.Click
		' Clears OneNoDay so later Layout events keep day mode active while DayPriority is set.
		DayBox.Checked = True
        OneNoDay = False
		MoneyBox.Checked = False
	End Sub
	
	Private Sub AddComment_Click(sender As Object, e As EventArgs) Handles AddComment.Click
		On Error Resume Next
		
		Dim x As New ChangeComment
		x.CommentText.Text = MyParams.DefComment
		If x.ShowDialog = System.Windows.Forms.DialogResult.OK Then
			' The dialog starts from the saved default; only OK changes Comment.
			Comment = x.CommentText.Text.Replace("'", "*").Replace("""", "*")
		End If
		x.Dispose()
	End Sub
	
    Private Sub MoneyPanel_Paint(sender As Object, e As PaintEventArgs) Handles MoneyPanel.Paint

    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub EndOfMonth_Click(sender As Object, e As EventArgs) Handles EndOfMonth.Click


        ' Opens the menu at the mouse; its item fills in the days left in the month.
        ContextMenuStrip2.Show(Cursor.Position)

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)
        ' Submits on Ctrl+Enter only when this form is in the foreground. Clearing the Enter flag
        ' makes one press submit once.
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub BalVal_TextChanged(sender As Object, e As EventArgs) Handles BalVal.TextChanged
    End Sub

    Private Sub ЧислоДнейДоКонцаМесяцаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЧислоДнейДоКонцаМесяцаToolStripMenuItem.Click
        ' Counts today as well: on the 28th of a 30-day month it gives 3.
        Dim LastDay As Integer = DateTime.DaysInMonth(Today.Year, Today.Month)
        AddBall.Text = LastDay - Today.Day + 1

    End Sub

    Private Sub CommentText_KeyDown(sender As Object, e As KeyEventArgs) Handles CommentText.KeyDown
        ' Key code 13 is Enter.
        If e.KeyCode = 13 Then Button1_Click(Me, Nothing)
    End Sub

    Private Sub CommentText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CommentText.KeyPress
    End Sub

    Private Sub CommentText_KeyUp(sender As Object, e As KeyEventArgs) Handles CommentText.KeyUp
    End Sub

    Private Sub CommentText_TextChanged(sender As Object, e As EventArgs) Handles CommentText.TextChanged
        ' Skips the one change caused by Shown; later edits update Comment and show the
        ' save-default button.
        If Not NoShowCommentButton Then
            DefCommentButton.Visible = True
            Comment = CommentText.Text.Replace("'", "*").Replace("""", "*")
        End If
        NoShowCommentButton = False
    End Sub

    Private Sub DefCommentButton_Click(sender As Object, e As EventArgs) Handles DefCommentButton.Click
        ' Saves the current text as the default comment and hides the button until the text
        ' changes again.
        MyParams.DefComment = CommentText.Text
        DefCommentButton.Visible = False
    End Sub
End Class
End Namespace
