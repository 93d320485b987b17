' Shows connection entries from MyParams.ConnectParams in a virtual list whose check marks live in
' CheckedItems, indexed the same way; RetrieveVirtualItem rebuilds each row from both, and the
' click, Space and double-click handlers flip an entry and refresh. With RebootAction set, OK asks
' for confirmation and then queues REBOOT for each checked entry, or under TEST_SVC appends its
' GUID to a request. Otherwise, check changes add or remove ParentTarifGUID in LinkedTarifs. A 10
' ms timer lets Ctrl+Enter press OK.
Namespace ZentaLia
Friend Class SelectTik
    ''' <summary>
    ''' ItemChecked changes LinkedTarifs only when this is above 10000, so the default 0 leaves them
    ''' untouched.
    ''' </summary>
    Friend ParentTarifGUID As Long = 0
    Friend RebootAction As Boolean = False

    ''' <summary>
    ''' Check state per row, 10000 slots (0 to 9999); rows past that index have no slot.
    ''' </summary>
    Dim CheckedItems(9999) As Boolean

    Public Sub FillTiks()
        On Error Resume Next
        TiksList.VirtualListSize = MyParams.ConnectParams.Count
    End Sub
    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        On Error Resume Next
        If RebootAction Then
            If MsgBox(Strings(491), vbOKCancel) = MsgBoxResult.Ok Then
                Dim Req As New Text.StringBuilder
                ' Reading Items(I) in virtual mode goes through RetrieveVirtualItem, so a row
                ' counts as checked only if CheckedItems marks it and, in reboot mode, its last
                ' connect state is true.
                For I As Integer = 0 To TiksList.Items.Count - 1
                    If TiksList.Items(I).Checked Then
                        If TEST_SVC Then
                            AddArgsToString(Req, MyParams.ConnectParams(I).GUID)
                        Else
                            MyParams.MTikObjects(I).ActionStack.Add("REBOOT")
                        End If
                    End If
                Next
            End If
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CButton.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SelectTik_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        FillTiks()
        Timer1.Enabled = True

    End Sub

    Private Sub SelectTik_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        On Error Resume Next

        FillTiks()

        If RebootAction Then
            Label4.Text = Strings(492)
        Else
            For I As Integer = 0 To MyParams.ConnectParams.Count - 1
                ' Pre-checks entries already linked, e.g. LinkedTarifs {10005} with
                ' ParentTarifGUID 10005 gives True.
                CheckedItems(I) = (MyParams.ConnectParams(I).LinkedTarifs.IndexOf(ParentTarifGUID) > -1)
            Next
        End If

        EnableDoubleBuffer(TiksList)
    End Sub

    Private Sub TiksList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TiksList.DoubleClick
        On Error Resume Next

        If TiksList.SelectedIndices.Count > 0 Then
            CheckedItems(TiksList.SelectedIndices(0)) = Not CheckedItems(TiksList.SelectedIndices(0))
            TiksList.Refresh()
        End If

    End Sub

    Private Sub TiksList_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles TiksList.ItemChecked
        On Error Resume Next

        ' Removing one occurrence first and re-adding only on check means unchecking drops the
        ' link and checking leaves it listed once more.
        If ParentTarifGUID > 10000 Then
            MyParams.ConnectParams(e.Item.Index).LinkedTarifs.Remove(ParentTarifGUID)
            If e.Item.Checked Then MyParams.ConnectParams(e.Item.Index).LinkedTarifs.Add(ParentTarifGUID)
        End If

    End Sub

    Private Sub TiksList_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TiksList.KeyDown
        On Error Resume Next

        If e.KeyCode = Keys.Space Then
            If TiksList.SelectedIndices.Count > 0 Then
                CheckedItems(TiksList.SelectedIndices(0)) = Not CheckedItems(TiksList.SelectedIndices(0))
                TiksList.Refresh()
            End If
        End If

    End Sub

    Private Sub TiksList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TiksList.MouseDown
        On Error Resume Next

        Dim ItemCb As ListViewItem
        Dim rect As Rectangle = Drawing.Rectangle.Empty
        GetWindowRect(TiksList.Handle, rect)
        Dim xX, yY As Single
        ' GetWindowRect gives the list's screen rectangle, so subtracting it makes the cursor
        ' position relative to the list; x below 22 is treated as the check box column.
        xX = Cursor.Position.X - rect.X
        yY = Cursor.Position.Y - rect.Y
        ItemCb = TiksList.GetItemAt(xX, yY)

        If Not IsNothing(ItemCb) Then
            If xX < 22 Then
                ' need to modify the checkbox state ourselves
                CheckedItems(ItemCb.Index) = Not CheckedItems(ItemCb.Index)
                TiksList.Refresh()
            End If
        End If
    End Sub

    Private Sub TiksList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles TiksList.RetrieveVirtualItem
        Try
            Dim srvindx As Integer = e.ItemIndex
            Dim lstItm As New ListViewItem(MyParams.ConnectParams(srvindx).IP)
            Dim subItm As New ListViewItem.ListViewSubItem(lstItm, MyParams.ConnectParams(srvindx).Port)
            If RebootAction Then ' Показываем только те Тиксы по-которым была инициализация
                ' Entries whose last connect state is false are drawn gray and stay unchecked, so
                ' OK skips them.
                lstItm.ForeColor = If(MyParams.MTikObjects(srvindx).LastConnectState, Color.Black, Color.Gray)
                If MyParams.MTikObjects(srvindx).LastConnectState Then
                    lstItm.Checked = True
                    lstItm.Checked = CheckedItems(srvindx)
                End If
            Else
                lstItm.Checked = True
                lstItm.Checked = CheckedItems(srvindx)
            End If
            ' Login and password are joined with || in the row Tag; the port sub-item carries the
            ' GUID.
            lstItm.Tag = MyParams.ConnectParams(srvindx).Login & "||" & MyParams.ConnectParams(srvindx).Pass
            subItm.Tag = MyParams.ConnectParams(srvindx).GUID
            lstItm.SubItems.Add(subItm)
            e.Item = lstItm
        Catch ex As Exception
            ' A virtual ListView needs an item for every requested index, so any failure falls
            ' back to RetGoodItem.
            e.Item = RetGoodItem(TiksList)
        End Try
    End Sub

    Private Sub TiksList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TiksList.SelectedIndexChanged


    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub SelectTik_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Clearing GlobalEnterDown stops an Enter pressed before the form opened from firing OK on
        ' the first tick.
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub SelectTik_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub

        ' Only the foreground form reacts; the flag is cleared before OK so one press fires once.
        If Not GetForegroundWindow() = Me.Handle Then
            Exit Sub
        End If
        If (GlobalCtrlDown And GlobalEnterDown) Then
            GlobalEnterDown = False
            OKButton_Click(Me, Nothing)
        End If
    End Sub

    Private Sub SelectTik_CausesValidationChanged(sender As Object, e As EventArgs) Handles Me.CausesValidationChanged
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
