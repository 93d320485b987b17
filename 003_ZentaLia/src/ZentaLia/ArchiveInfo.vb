' Edits the archive settings held in MyParams: a numeric threshold, three checkboxes, and a
' virtual list of tariffs and groups. Each row's checkmark shows whether its GUID is in
' MyParams.ObjectsToArchive. Control values are loaded from MyParams on Shown and written back by
' Button1_Click, which Timer1_Tick also calls when Ctrl+Enter is pressed. RetrieveVirtualItem
' builds rows on demand. A click in a row's left 24 pixels adds or removes that row's GUID and
' refreshes the list so the checkmark redraws.
Namespace ZentaLia
Friend Class ArchiveInfo

    Private Sub ToArchiveAfter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToArchiveAfter.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub ToArchiveAfter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToArchiveAfter.TextChanged
        ToArchiveAfter.ForeColor = CheckInt(sender, False, -32000.0F, 0.0F)
        If IsNumeric(ToArchiveAfter.Text) Then
            Try
                ' The negative-balance option is only enabled while the threshold is nonzero.
                ToArchiveIfNegativeBallance.Enabled = CInt(ToArchiveAfter.Text) <> 0
            Catch ex As OverflowException
                ' A value outside the integer range is never 0.
                ToArchiveIfNegativeBallance.Enabled = True
            End Try
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Dim myColor As Color = ToArchiveAfter.ForeColor
        ' A field colored as bad data is reset to 0 before parsing. Under On Error Resume Next, a
        ' failed CInt skips only that assignment, so the checkbox values are still saved.
        If myColor.ToArgb = Bad_Data_Color.ToArgb Then
            ToArchiveAfter.Text = 0
        End If
        MyParams.ToArchiveAfter = CInt(ToArchiveAfter.Text)
        MyParams.AutoGetOutFromArchive = AutoGetOutFromArchive.Checked
        MyParams.ToArchiveIfNegativeBallance = ToArchiveIfNegativeBallance.Checked
        MyParams.FreeArchiveIP = FreeArchiveIP.Checked
    End Sub

    Private Sub ArchiveInfo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The size is one less than the two counts combined. For example, 3 tariffs and 2 groups
        ' give 4 rows.
        TarifsAndGroupsList.VirtualListSize = MyParams.Tarifs.Count + MyParams.Groups.Count - 1
        ' The whole form stays disabled while Locked is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub ArchiveInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        EnableDoubleBuffer(TarifsAndGroupsList)
    End Sub

    Private Sub ArchiveInfo_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' These run on every Shown, so the controls always start from the stored values rather
        ' than from earlier unsaved edits.
        ToArchiveAfter.Text = MyParams.ToArchiveAfter
        AutoGetOutFromArchive.Checked = MyParams.AutoGetOutFromArchive
        ToArchiveIfNegativeBallance.Checked = MyParams.ToArchiveIfNegativeBallance
        FreeArchiveIP.Checked = MyParams.FreeArchiveIP
    End Sub

    Sub New()
        Call SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub TarifsAndGroupsList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TarifsAndGroupsList.MouseDoubleClick
        ' The X coordinate is replaced with 11, which is inside the 24-pixel checkbox column, so a
        ' double-click anywhere on a row toggles it.
        TarifsAndGroupsList_MouseDown(sender, New MouseEventArgs(e.Button, e.Clicks, 11, e.Y, e.Delta))
    End Sub

    Private Sub TarifsAndGroupsList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TarifsAndGroupsList.MouseDown
        On Error Resume Next
        Dim myItem As ListViewItem = TarifsAndGroupsList.GetItemAt(e.X, e.Y)
        If Not IsNothing(myItem) Then
            If e.X < 24 Then
                ' The Tag holds the row's GUID. Finding it removes it, and not finding it adds it,
                ' so each click flips membership.
                Dim myIndex As Integer = MyParams.ObjectsToArchive.IndexOf(CLng(myItem.Tag))
                If myIndex > -1 Then
                    MyParams.ObjectsToArchive.RemoveAt(myIndex)
                Else
                    MyParams.ObjectsToArchive.Add(CLng(myItem.Tag))
                End If
                TarifsAndGroupsList.Refresh()
            End If
        End If
    End Sub

    Private Sub TarifsAndGroupsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles TarifsAndGroupsList.RetrieveVirtualItem
        Try
            Dim myItem As New ListViewItem
            ' Rows below Tarifs.Count - 1 are tariffs. Later rows map to groups at ItemIndex -
            ' Tarifs.Count + 1. With 3 tariffs, rows 0 and 1 show tariffs 0 and 1, and rows 2 and
            ' 3 show groups 0 and 1.
            If e.ItemIndex < MyParams.Tarifs.Count - 1 Then
                myItem.Text = MyParams.Tarifs(e.ItemIndex).Name
                myItem.Tag = MyParams.Tarifs(e.ItemIndex).GUID
                myItem.ImageIndex = 0
            Else
                myItem.Text = MyParams.Groups(e.ItemIndex - MyParams.Tarifs.Count + 1).Name
                myItem.ImageIndex = 1
                myItem.Tag = MyParams.Groups(e.ItemIndex - MyParams.Tarifs.Count + 1).GUID
            End If
            myItem.Checked = True
            myItem.Checked = MyParams.ObjectsToArchive.IndexOf(CLng(myItem.Tag)) > -1
            e.Item = myItem
        Catch ex As Exception
            ' An index that fails to resolve still gets a blank item, because a virtual ListView
            ' requires one for every index.
            e.Item = New ListViewItem("")
        End Try
    End Sub

    Private Sub TarifsAndGroupsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TarifsAndGroupsList.SelectedIndexChanged
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' Clearing the flag means one Enter press applies the settings once, not on every
                ' tick while Ctrl is held.
                GlobalEnterDown = False
                Call Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        ' This changes only the selection. Archive membership, shown by the checkmarks, is not
        ' changed.
        For i = 0 To TarifsAndGroupsList.Items.Count - 1
            TarifsAndGroupsList.Items(i).Selected = True
        Next i
    End Sub

    Private Sub СнятьВыделениеToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles СнятьВыделениеToolStripMenuItem1.Click
        For i = 0 To TarifsAndGroupsList.Items.Count - 1
            TarifsAndGroupsList.Items(i).Selected = False
        Next i
    End Sub
End Class
End Namespace
