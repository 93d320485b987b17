Namespace ZentaLia
''' <summary>
''' The cashiers of the cash desk (MyParams.CashiersList): login and name. The add button and a
''' double click open AddKassir (a new cashier, or the cashier's fields, groups and tariffs); OK
''' hands the cashier to the server's own add path (ADD_CASHIER, or EDIT_CASHIER for an edit), run
''' in process by the local console's SVC_Connector. The remote console links this window (its
''' settings window's cash desk button): its SVC_Connector sends the commands to the server.
''' </summary>
Friend Class Kassirs

    Sub New()
        Call SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub Kassirs_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        FillCashiers()
    End Sub

    Private Sub FillCashiers()
        CashiersList.BeginUpdate()
        CashiersList.Items.Clear()
        For Each C As CashierInfo In MyParams.CashiersList.ToArray
            CashiersList.Items.Add(CashierRow(C))
        Next
        CashiersList.EndUpdate()
    End Sub

    ''' <summary>
    ''' A new cashier has the class's defaults and the permissions the server's add path gives a
    ''' cashier it makes without a console's list (every one False): AddKassir's permission rows
    ''' name no permission.
    ''' </summary>
    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        EditCashier(New CashierInfo("", "", String.Join("||", Enumerable.Repeat("False", 44)), New List(Of String), "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing), "ADD_CASHIER")
    End Sub

#If Mikrotik Then
    Private Function CashierRow(C As CashierInfo) As ListViewItem
        Dim Item As New ListViewItem(C.CashierLogin)
        Item.SubItems.Add(C.CashierFIO)
        Item.Tag = C
        Return Item
    End Function

    Private Sub CashiersList_DoubleClick(sender As Object, e As EventArgs) Handles CashiersList.DoubleClick
        If CashiersList.SelectedItems.Count = 0 Then Exit Sub
        EditCashier(CType(CashiersList.SelectedItems(0).Tag, CashierInfo), "EDIT_CASHIER")
    End Sub
#Else
    ''' <summary>
    ''' The remote console's rows are those its cashier editor reads (GetCashierLVI, the cashier's
    ''' GUID in the third cell's Tag); a double click edits the row's cashier through it
    ''' (EditCashierFromLVI sends EDIT_CASHIER).
    ''' </summary>
    Private Function CashierRow(C As CashierInfo) As ListViewItem
        Return GetCashierLVI(C)
    End Function

    Private Sub CashiersList_DoubleClick(sender As Object, e As EventArgs) Handles CashiersList.DoubleClick
        If CashiersList.SelectedItems.Count = 0 Then Exit Sub
        Dim Row As ListViewItem = CashiersList.SelectedItems(0)
        EditCashierFromLVI(Row, FindIndexCore.FindCashierIndexFromGUID(CLng(Row.SubItems(2).Tag)), Nothing, Nothing)
    End Sub
#End If

    Private Sub EditCashier(C As CashierInfo, Verb As String)
        Dim Frm As New AddKassir
        Try
            Frm.SelectedGroups.AddRange(C.CashierGroups)
            Frm.ChaiserLogin.Text = C.CashierLogin
            Frm.ChaiserPassword.Text = C.CashierPassword
            Frm.ChaiserFIO.Text = C.CashierFIO
            Frm.CashierTel.Text = C.CashierTel
            Frm.CashierEmail.Text = C.CashierEmail
            Frm.Comment.Text = C.Comment
            Frm.OnOff.Checked = C.Enabled
            Frm.MikroRemoteCashier.Checked = C.UseMikroREMOTE
            Frm.API_EngineCashier.Checked = C.UseAPI_Engine
            If Frm.ShowDialog(Me) = DialogResult.OK Then
                C.CashierLogin = Frm.ChaiserLogin.Text
                C.CashierPassword = Frm.ChaiserPassword.Text
                C.CashierFIO = Frm.ChaiserFIO.Text
                C.CashierTel = Frm.CashierTel.Text
                C.CashierEmail = Frm.CashierEmail.Text
                C.Comment = Frm.Comment.Text
                C.Enabled = Frm.OnOff.Checked
                C.UseMikroREMOTE = Frm.MikroRemoteCashier.Checked
                C.UseAPI_Engine = Frm.API_EngineCashier.Checked
                ' The checked tariffs' GUIDs and groups' entries ("groupGUID**tarifGUID...").
                C.CashierGroups = Frm.TarifsList.CheckedItems.Cast(Of ListViewItem).Concat(Frm.GroupsList.CheckedItems.Cast(Of ListViewItem)).Select(Function(L) CStr(L.Tag)).ToList
                SVC_Connector.CMD_Stack.Add(Verb & Chr(1) & SLC3.GetCashierXMLstring(C))
                FillCashiers()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        Finally
            Frm.Dispose()
        End Try
    End Sub

End Class
End Namespace
