Namespace ZentaLia
Public Class ScheduledPaying

    Friend NoCap As Boolean = False
    Friend BaseUsers As New List(Of User)
    Friend Users As New List(Of User)
    Friend Pays As New List(Of User.BillingInfo.ScheduledPayingInfo)

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            Dim frm As New AddScheduledPay
            frm.Text = Strings(1144)
            frm.Tag = 0
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' RadioButton1 maps to 0, RadioButton2 to 1 and RadioButton3 to 2. The edit
                ' handler uses the same mapping in both directions.
                Dim per As Integer = 0
                If frm.RadioButton2.Checked Then
                    per = 1
                ElseIf frm.RadioButton3.Checked Then
                    per = 2
                End If
                ' One payment is added for every user currently listed, so in all-subscribers mode
                ' every subscriber gets a copy.
                For Each usr As User In Users
                    usr.Billing.ScheduledPaying.Add(New User.BillingInfo.ScheduledPayingInfo(frm.Data1.Text, CSng(frm.Summ.Text), frm.Comment.Text, usr, 0, per))
                Next
                ProcessItems()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Try
            If PaysList.SelectedIndices.Count = 0 Then Exit Sub
            Dim frm As New AddScheduledPay
            frm.Text = Strings(1145)
            frm.Tag = 1
            Dim itm As ListViewItem = PaysList.Items(PaysList.SelectedIndices(0))
            ' The GUID comes from the row Tag set in RetrieveVirtualItem.
            Dim GUID As Integer = itm.Tag
            frm.Data1.Text = itm.Text
            frm.Summ.Text = itm.SubItems(2).Text
            frm.Comment.Text = itm.SubItems(3).Text
            Dim typ = itm.SubItems(1).Tag
            If typ = 0 Then
                frm.RadioButton1.Checked = True
            ElseIf typ = 1 Then
                frm.RadioButton2.Checked = True
            ElseIf typ = 2 Then
                frm.RadioButton3.Checked = True
            End If
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim per As Integer = 0
                If frm.RadioButton2.Checked Then
                    per = 1
                ElseIf frm.RadioButton3.Checked Then
                    per = 2
                End If
                For Each usr As User In Users
                    ' Each user in Users gets its first payment with the matching GUID updated.
                    For i As Integer = usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        If usr.Billing.ScheduledPaying.Item(i).GUID = GUID Then
                            usr.Billing.ScheduledPaying.Item(i).PayDate = frm.Data1.Text
                            usr.Billing.ScheduledPaying.Item(i).Comment = frm.Comment.Text
                            usr.Billing.ScheduledPaying.Item(i).PaySize = CSng(frm.Summ.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                            usr.Billing.ScheduledPaying.Item(i).PeriodType = per
                            Exit For
                        End If
                    Next
                Next
                ProcessItems()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        If PaysList.SelectedIndices.Count = 0 Then Exit Sub

        If MsgBox(Strings(193), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub

        ' The selected indices are copied first, because ProcessItems rebuilds the list and
        ' changes the selection.
        Dim vidL(PaysList.SelectedIndices.Count - 1) As Integer
        PaysList.SelectedIndices.CopyTo(vidL, 0)
        PaysList.BeginUpdate()
        For i = vidL.Length - 1 To 0 Step -1
            ' The GUID is read from the list before any removal, while the row indices still match
            ' the old Pays order.
            Dim GUID As Integer = PaysList.Items(vidL(i)).Tag
            For Each usr As User In Users
                For c As Integer = usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    If usr.Billing.ScheduledPaying.Item(c).GUID = GUID Then
                        usr.Billing.ScheduledPaying.RemoveAt(c)
                        ' This leaves only the inner loop, so each user loses at most one payment
                        ' with this GUID.
                        Exit For
                    End If
                Next
            Next
        Next
        ProcessItems()
        PaysList.EndUpdate()
        PaysList.Refresh()
    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ScheduledPaying_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The list is rebuilt on every activation, so changes made while another window had focus
        ' are shown.
        Me.Enabled = Not Locked
        ProcessItems()
    End Sub

    Dim ColSort As Integer = 0

    Private DirectionSort As Integer = 1

    Sub ProcessItems()
        Try
            PaysList.BeginUpdate()
            Pays.Clear()
            For Each usr As User In Users
                For Each pay As User.BillingInfo.ScheduledPayingInfo In usr.Billing.ScheduledPaying
                    Pays.Add(pay)
                Next
            Next
            SortItems()
            PaysList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Friend OutIndixes() As Integer

    Public Sub SortItems()
        On Error Resume Next

        Dim arr(Pays.Count - 1) As SortArr, tip As String = "STR"
        Select Case ColSort
            Case 0
                tip = "DAT"
            Case 1
                tip = "STR"
            Case 2
                tip = "STR"
        End Select

        For j As Integer = 0 To Pays.Count - 1
            arr(j) = New SortArr
            arr(j).id = j
            Select Case ColSort
                Case 0
                    arr(j).val_date = Pays.Item(j).PayDate
                Case 1
                    arr(j).val_str = Pays.Item(j).Parent.Autorize.Client
                Case 2
                    arr(j).val_str = Pays.Item(j).Comment
            End Select
        Next

        Select Case tip
            Case "STR"
                Array.Sort(arr, Function(x, y) CompareString(x.val_str, y.val_str))
            Case "INT"
                Array.Sort(arr, Function(x, y) CompareDecimal(x.val_int, y.val_int))
            Case "DAT"
                Array.Sort(arr, Function(x, y) CompareDate(x.val_date, y.val_date))
        End Select

        ReDim OutIndixes(Pays.Count - 1)
        ' A positive direction reverses the ascending order into descending. For example, sorted
        ' ids {2, 0, 1} become OutIndixes {1, 0, 2}.
        If DirectionSort > 0 Then
            For i As Integer = OutIndixes.Length - 1 To 0 Step -1
                OutIndixes(OutIndixes.Length - i - 1) = arr(i).id
            Next
        Else
            For i As Integer = 0 To OutIndixes.Length - 1
                OutIndixes(i) = arr(i).id
            Next
        End If
        ' The list size is set only after OutIndixes is complete, so RetrieveVirtualItem never
        ' reads a half-built map.
        PaysList.VirtualListSize = OutIndixes.Length

    End Sub

    Private Sub ScheduledPaying_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next

        ' A new instance is created only to read the designer caption, because Me.Text has already
        ' been changed by an earlier call from ToolStripButton4.
        Dim Caption As New ScheduledPaying
        If Not NoCap Then
            Dim sb As New Text.StringBuilder
            For Each usr As User In Users
                sb.Append(usr.Autorize.Client & ", ")
            Next
            ' The loop leaves a trailing ", ". TrimEnd removes the space and TrimEnd(","c) removes
            ' the comma.
            Me.Text = Caption.Text & " - " & sb.ToString.TrimEnd.TrimEnd(","c)
        Else
            Me.Text = Caption.Text & " - " & Strings(442)
        End If

        Caption.Dispose()
        Caption = Nothing

        EnableDoubleBuffer(PaysList)
    End Sub

    Private Sub PaysList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles PaysList.ColumnClick
        EnableDoubleBuffer(PaysList)
        ColSort = e.Column
        ' The direction flips on every click, even when a different column is clicked. The first
        ' click after opening gives ascending order, because DirectionSort starts at 1.
        DirectionSort = -DirectionSort

        ProcessItems()

        PaysList.Refresh()
    End Sub

    Private Sub PaysList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaysList.DoubleClick
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub PaysList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PaysList.KeyDown
        Select Case e.KeyCode
            Case Keys.Insert
                ToolStripButton1_Click(Me, Nothing)
            Case Keys.Space
                ToolStripButton2_Click(Me, Nothing)
            Case Keys.Enter
                ToolStripButton2_Click(Me, Nothing)
            Case Keys.Delete
                ToolStripButton3_Click(Me, Nothing)
        End Select
    End Sub

    Private Sub PaysList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles PaysList.RetrieveVirtualItem
        Try
            ' OutIndixes maps a display row to an index in Pays, so it must be rebuilt whenever
            ' Pays is refilled; SortItems does that on every ProcessItems call.
            Dim pay As User.BillingInfo.ScheduledPayingInfo = Pays(OutIndixes(e.ItemIndex))
            With pay
                ' The Tag holds the payment GUID, which edit and delete use to find the payment
                ' again. Zero and positive sums get the green background, negative ones red.
                Dim ItemX As New ListViewItem(.PayDate.ToString, 0) With {.Tag = pay.GUID, .BackColor = If(pay.PaySize >= 0, Color.FromArgb(225, 255, 225), Color.FromArgb(255, 225, 225))}
                ' The client sub-item's Tag carries PeriodType so the edit dialog can restore the
                ' chosen radio button.
                ItemX.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(ItemX, .Parent.Autorize.Client) With {.Tag = pay.PeriodType},
                                                                            New ListViewItem.ListViewSubItem(ItemX, If(.PaySize > 0, "+" & .PaySize, .PaySize)),
                                                                            New ListViewItem.ListViewSubItem(ItemX, .Comment)})
                e.Item = ItemX
            End With

        Catch
            e.Item = RetGoodItem(sender)
        End Try

    End Sub

    Private Sub PaysList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaysList.SelectedIndexChanged
        ToolStripButton2.Enabled = PaysList.SelectedIndices.Count > 0
        ToolStripButton3.Enabled = ToolStripButton2.Enabled
    End Sub

    Private Sub ScheduledPaying_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            PaysList.BeginUpdate()
            Users.Clear()
            ' NoCap decides whether the list holds the chosen subscribers or everyone, and the
            ' button colour shows which mode is active.
            If Not NoCap Then
                Users.AddRange(BaseUsers)
                ToolStripButton4.BackColor = Color.FromKnownColor(KnownColor.Control)
            Else
                Users.AddRange(UsersArray)
                ToolStripButton4.BackColor = Color.PaleGreen
            End If
            ProcessItems()
            PaysList.EndUpdate()
            PaysList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        NoCap = Not NoCap
        ' Load rebuilds the user set and the list, and Shown rewrites the caption for the new
        ' mode.
        ScheduledPaying_Load(Me, Nothing)
        ScheduledPaying_Shown(Me, Nothing)
    End Sub

    Public Sub New()
        InitializeComponent()
        With PaysList.Columns(2)
            ' This runs after InitializeComponent, which sets the header text from resources, so
            ' the currency name is appended to that text.
            .Text = .Text & ", " & MyParams.CurrencyName
        End With

    End Sub
End Class
End Namespace
