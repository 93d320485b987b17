''' <summary>
''' The money accounts window, opened from the main window and from the payments window.
''' </summary>
Partial Friend Class MoneyAccountsFRM

    ''' <summary>
    ''' The account to edit when the window is used by another window without being shown
    ''' (the payments window sets it and calls ИзменитьToolStripMenuItem_Click).
    ''' </summary>
    Friend DSTmoneyAcc As MoneyAccountInfo

    Private Sub MoneyAccountsFRM_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            FillAccounts()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub FillAccounts()
        AccountsList.BeginUpdate()
        AccountsList.Items.Clear()
        For Each Acc As MoneyAccountInfo In MyParams.MoneyAccounts
            Dim Itm As New ListViewItem(Acc.Name)
            Itm.SubItems.Add(CStr(Math.Round(Acc.Money, 2, MidpointRounding.AwayFromZero)))
            Itm.SubItems.Add(Acc.Comment)
            Itm.Tag = Acc
            AccountsList.Items.Add(Itm)
        Next
        AccountsList.EndUpdate()
    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ИзменитьToolStripMenuItem.Enabled = AccountsList.SelectedIndices.Count > 0
    End Sub

    Private Sub AccountsList_DoubleClick(sender As Object, e As EventArgs) Handles AccountsList.DoubleClick
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Edits the name, comment and recommended payment of DSTmoneyAcc, or of the selected account
    ''' when none is set, and sends the account to the server (ADD_MONEY_ACCOUNT replaces an account
    ''' with the same GUID).
    ''' </summary>
    Friend Sub ИзменитьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьToolStripMenuItem.Click
        Try
            Dim Acc As MoneyAccountInfo = DSTmoneyAcc
            If IsNothing(Acc) And AccountsList.SelectedIndices.Count > 0 Then Acc = AccountsList.SelectedItems(0).Tag
            If IsNothing(Acc) Then Exit Sub

            Using EditForm As New Form
                EditForm.Text = Acc.Name
                EditForm.FormBorderStyle = FormBorderStyle.FixedDialog
                EditForm.StartPosition = FormStartPosition.CenterScreen
                EditForm.MinimizeBox = False
                EditForm.MaximizeBox = False
                EditForm.ClientSize = New Size(330, 150)
                Dim AccName As New TextBox With {.Text = Acc.Name, .Location = New Point(10, 10), .Width = 310}
                Dim AccComment As New TextBox With {.Text = Acc.Comment, .Location = New Point(10, 40), .Width = 310}
                Dim AccPay As New TextBox With {.Text = CStr(Acc.RecomendedPay), .Location = New Point(10, 70), .Width = 120}
                Dim OKButton As New Button With {.Text = DialogResult.OK.ToString, .DialogResult = DialogResult.OK, .Location = New Point(160, 110), .Width = 75}
                Dim CButton As New Button With {.Text = DialogResult.Cancel.ToString, .DialogResult = DialogResult.Cancel, .Location = New Point(245, 110), .Width = 75}
                EditForm.Controls.AddRange(New Control() {AccName, AccComment, AccPay, OKButton, CButton})
                EditForm.AcceptButton = OKButton
                EditForm.CancelButton = CButton
                If EditForm.ShowDialog() <> DialogResult.OK Then Exit Sub
                Acc.Name = AccName.Text
                Acc.Comment = AccComment.Text
                If IsNumeric(AccPay.Text) Then Acc.RecomendedPay = CSng(AccPay.Text)
            End Using

            Dim Saver As New SaveLoadCore3
            SVC_Connector.CMD_Stack.Add("ADD_MONEY_ACCOUNT" & Chr(1) & Saver.GetMoneyAccountXMLstring(Acc))
            If Visible Then FillAccounts()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
