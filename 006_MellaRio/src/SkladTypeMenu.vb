' A selection dialog over a stock list with a search box above it; the caller reads DialogResult
' to learn whether an entry was chosen (OK) or the dialog was dismissed (Cancel). Label2 clicks
' and double-clicks on StockList both accept, while Button1 cancels. The Up and Down keys move
' focus between SearchText and StockList. A timer hides the form once it is no longer the
' foreground window.
Imports System.Security
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices
Partial Friend Class SkladTypeMenu
    Inherits Form

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Cancel is set before Close so the caller can tell a dismissal apart from an accepted
        ' choice.
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SkladTypeMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            EnableDoubleBuffer(StockList)
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Label12_Click(sender As Object, e As EventArgs) Handles Label12.Click
        Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click
        Try
            ' When the form is shown modally, setting DialogResult to OK closes it, so no explicit
            ' Close is needed here.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub HideTimer_Tick(sender As Object, e As EventArgs) Handles HideTimer.Tick
        Try
            ' Runs on each tick and hides the form whenever the handle from
            ' Core.GetForegroundWindow differs from this form's handle.
            If Me.Visible AndAlso Not Me.Handle = Core.GetForegroundWindow Then
                Visible = False
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StockList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles StockList.KeyDown
        Try
            ' Up from the list returns focus to SearchText, the reverse of the Down handling in
            ' SearchText_KeyDown.
            If e.KeyCode = Keys.Up Then
                SearchText.Select()
                SearchText.Focus()
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StockList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles StockList.MouseDoubleClick
        Try
            StockList.Refresh()
            ' Reuses the accept path; Label2_Click ignores its arguments, so passing Nothing for
            ' them is harmless.
            Label2_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StockList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StockList.SelectedIndexChanged
    End Sub

    Private Sub SearchText_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SearchText.KeyDown
        Try
            If e.KeyCode = Keys.Down Then
                StockList.Select()
                StockList.Focus()
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SearchText_TextChanged(sender As Object, e As EventArgs) Handles SearchText.TextChanged
        ' EndUpdate sits after the Try block, so it still runs when an exception is caught and
        ' logged, keeping BeginUpdate and EndUpdate paired.
        StockList.BeginUpdate()
        Try
            ' Exactly one of the two filter buttons is visible: empty text shows ConfigureFilter,
            ' while text such as "a" shows ClearFilter2 instead.
            ClearFilter2.Visible = SearchText.Text.Length > 0
            ConfigureFilter.Visible = Not ClearFilter2.Visible
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        StockList.EndUpdate()
    End Sub
End Class
