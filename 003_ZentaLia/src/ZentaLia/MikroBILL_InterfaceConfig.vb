' Settings dialog that loads display, password, auto-block, language and column options from
' MyParams when shown, and writes them back when Button1 (OK) is clicked. The password boxes show
' eight asterisks while a stored hash exists, and BillPassChanged records whether the user has
' typed something that should replace that hash. Turning off or replacing an existing password
' goes through the BillLogin dialog first. A 10 ms timer lets Ctrl+Enter trigger the same save as
' Button1 while this form is the foreground window.
Imports System.IO
Namespace ZentaLia
Friend Class MikroBILL_InterfaceConfig

    Inherits Form


    Public Sub New()

        ' Вызов InitializeComponent необходим для конструктора форм Windows Forms.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent(). 

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' With Resume Next, a failing statement such as CInt on a non-numeric AutoBlockAfter text
        ' is skipped and the save carries on with the remaining settings.
        On Error Resume Next

        If BillPass.Checked Then
            If BillPassText.Text <> BillPassText2.Text Then
                MsgBox(Strings(567), MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' The hash is computed up front but only stored when BillPassChanged is set, so the
            ' asterisk placeholder is never hashed as a password.
            Dim md5 As String = GenerateMD5(BillPassText.Text)

            If BillPassChanged Then

                ' An existing hash means a password is being replaced, so BillLogin must report
                ' GoodPass before the new hash is stored; with no stored hash the new one is taken
                ' directly.
                If MyParams.BillPassword.Length <> 0 Then
                    MyParams.UseBillPassword = BillPass.Checked

                    Dim Form As BillLogin = New BillLogin

                    Form.NoClose = True

                    Form.Text = Strings(568)
                    Form.NoClose = True
                    Form.ShowDialog()

                    If Form.GoodPass Then
                        MyParams.BillPassword = md5
                    Else
                        BillPass.Checked = True
                    End If
                Else
                    MyParams.UseBillPassword = BillPass.Checked
                    MyParams.BillPassword = md5
                End If
            End If
        Else
            MyParams.UseBillPassword = False
            MyParams.BillPassword = ""
        End If

        MyParams.UseAutoBlock = UseAutoBlock.Checked
        MyParams.AutoBlockAfter = CInt(AutoBlockAfter.Text)

        ' Keeps only the text before the first " (", e.g. "English (English)" becomes "English".
        Dim NewLng As String = Split(LngList.Text, " (")(0)

        ' Normalizes the older "RUS" value so it compares equal to the list entry "Русский".
        If MyParams.Language = "RUS" Then
            MyParams.Language = "Русский"
        End If

        If MyParams.Language <> NewLng Then
            If NewLng <> "Русский" Then

                ' The folder name is the part of GetCurrLanguage's result before the first hyphen,
                ' under the application directory.
                Dim FilePath As String = My.Application.Info.DirectoryPath & "\" & Split(GetCurrLanguage(NewLng), "-")(0) & "\strings.txt"

                If Not File.Exists(FilePath) Then
                    MsgBox(Strings(1272), MsgBoxStyle.Exclamation)
                    ' Jumping past the assignment below leaves MyParams.Language and the registry
                    ' unchanged when the strings file is missing, while still applying the column
                    ' settings.
                    GoTo setStrings
                End If
            End If
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\MikroBILL", "Language", NewLng)
            MsgBox(Strings(569), MsgBoxStyle.Information)
        End If

        MyParams.Language = NewLng
setStrings:

        For i As Integer = 0 To ColumnsList.Items.Count - 1

            ' Items carry the column name in Tag; only a lookup result above 0 is applied, so a
            ' column whose index is 0 or less keeps its current visibility.
            Dim fInd As Integer = FindIndexCore.FindColIndexFromName(CStr(ColumnsList.Items(i).Tag))

            If fInd > 0 Then
                MyParams.Columns(fInd).ShowColumn = ColumnsList.Items(i).Checked
            End If
        Next

        ' Invoke runs both calls on MainFRM's UI thread, and the columns are initialized before
        ' they are processed.
        MainFRM.Invoke(Sub() MainFRM.InitializeColumns())
        MainFRM.Invoke(Sub() MainFRM.ProcessColumns())

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub MikroBILL_InterfaceConfig_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' While Locked is set the whole form stays disabled; re-enabling the timer restarts
        ' Ctrl+Enter polling.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub MikroBILL_InterfaceConfig_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown

        Try
            HideStartCheck.Checked = MyParams.HideStart
            HidePassCheck.Checked = MyParams.HidePasswords
            ShowDayTraffic.Checked = MyParams.ShowDayTraffic
            ShowMonthTraffic.Checked = MyParams.ShowMonthTraffic
            ShowAllTraffic.Checked = MyParams.ShowAllTraffic


            InOutTraf.Checked = MyParams.ShowOutTraffic

            SpeedInCap.Checked = MyParams.SpeedInCap

            ShowTicketsAlert.Checked = MyParams.ShowTicketsAlert

            UseAutoBlock.Checked = MyParams.UseAutoBlock
            AutoBlockAfter.Text = CStr(MyParams.AutoBlockAfter)

            ColumnsList.Items.Clear()

            ' The "Client" column is left out of the list, so the user can never hide it here.
            For Each Col As ColumnInfo In MyParams.Columns
                If Col.ColumnName = "Client" Then Continue For
                Dim it As New ListViewItem(Col.Text, 0)
                it.Checked = Col.ShowColumn
                it.Tag = Col.ColumnName
                ColumnsList.Items.Add(it)
            Next

            If MyParams.BillPassword.Length > 0 Then
                BillPass.Checked = MyParams.UseBillPassword
                ' The stored value is a hash, so a fixed eight-character placeholder stands in for
                ' it in both boxes.
                BillPassText.Text = New String("*"c, 8)
                BillPassText2.Text = New String("*"c, 8)
                BillPassChanged = False
            Else
                ' With no stored hash, password use is switched off in MyParams even if it was
                ' set.
                BillPass.Checked = False
                MyParams.UseBillPassword = False
            End If

            Dim xLng As String = ""

            Try
                ' A failed registry read leaves xLng empty, which selects the first list entry
                ' below.
                xLng = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\MikroBILL", "Language", ""))
            Catch exError As Exception

            End Try

            LngList.Text = xLng

            If xLng.Length = 0 Then
                LngList.SelectedIndex = 0
            ElseIf xLng = "English" Then
                LngList.SelectedIndex = 1
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub BillPass_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BillPass.CheckedChanged
        BillPassBox.Enabled = BillPass.Checked
    End Sub

    Private Sub MikroBILL_InterfaceConfig_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On Error Resume Next

        Timer1.Interval = 10

        ' Clears any Enter press left over from before the form opened so the timer does not save
        ' immediately.
        GlobalEnterDown = False

        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' False while the password boxes still hold the placeholder or were just cleared; any key
    ''' press in either box sets it.
    ''' </summary>
    Dim BillPassChanged As Boolean = False

    Private Sub BillPassText_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles BillPassText.GotFocus
        ' Clears the placeholder on first focus so the user types into empty boxes.
        If Not BillPassChanged Then
            BillPassText.Text = ""
            BillPassText2.Text = ""
        End If
    End Sub


    Private Sub BillPassText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BillPassText.KeyDown
        BillPassChanged = True
    End Sub

    Private Sub BillPassText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles BillPassText.LostFocus
        ' Puts the placeholder back only if nothing was typed and focus has left both boxes.
        If Not BillPassChanged AndAlso Not BillPassText.Focused And Not BillPassText2.Focused Then
            BillPassText.Text = If(MyParams.BillPassword.Length > 0, New String("*"c, 8), "")
            BillPassText2.Text = If(MyParams.BillPassword.Length > 0, New String("*"c, 8), "")
        End If
    End Sub

    Private Sub BillPassText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BillPassText.TextChanged

    End Sub

    Private Sub BillPassText2_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles BillPassText2.GotFocus
        If Not BillPassChanged Then
            BillPassText.Text = ""
            BillPassText2.Text = ""
        End If
    End Sub

    Private Sub BillPassText2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BillPassText2.KeyDown
        BillPassChanged = True
    End Sub

    Private Sub BillPass_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BillPass.Click
        ' Unchecking while a hash exists needs a successful BillLogin; on failure the box is
        ' re-checked and nothing else changes. On success the flag is written to MyParams right
        ' away, not on OK.
        If Not BillPass.Checked And MyParams.BillPassword.Length > 0 Then

            Dim Form As BillLogin = New BillLogin
            Form.NoClose = True
            Form.Text = Strings(568)

            Form.ShowDialog()

            If Form.GoodPass Then
                MyParams.UseBillPassword = BillPass.Checked
            Else
                BillPass.Checked = True
                Exit Sub
            End If
        End If

        If BillPass.Checked Then
            BillPassText.Text = ""
            BillPassText2.Text = ""
            ' Checking the box keeps the stored hash until Button1 saves a new one.
            BillPassChanged = False
        End If
    End Sub

    Private Sub LngList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LngList.SelectedIndexChanged

    End Sub

#Region "Timer"
    Friend WithEvents Timer1 As New Timer

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' The tick can still fire after disposal, so it exits before touching the handle.
        If Me.IsDisposed Then Exit Sub

        If GetForegroundWindow() = Me.Handle Then
            ' The Enter flag is reset before saving so one key press triggers a single save.
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If

    End Sub

    Private Sub MikroBILL_InterfaceConfig_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' The timer is created as a field rather than by the designer, so it is stopped and
        ' disposed here explicitly.
        Timer1.Stop()
    End Sub

    Private Sub MikroBILL_InterfaceConfig_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub
#End Region

    Private Sub AutoBlockAfter_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles AutoBlockAfter.KeyPress
        ' CheckMyInt screens the key press, and CheckInt below checks the resulting text against
        ' the bounds -32000 and 32000.
        CheckMyInt(sender, e)
    End Sub

    Private Sub AutoBlockAfter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AutoBlockAfter.TextChanged
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub


    Private Sub UseAutoBlock_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UseAutoBlock.CheckedChanged
        AutoBlockAfter.Enabled = UseAutoBlock.Checked
        ' Besides enabling the count box, toggling auto-block stamps MainFRM.LactActivityTime with
        ' the current time.
        MainFRM.LactActivityTime = Now
    End Sub
End Class
End Namespace
