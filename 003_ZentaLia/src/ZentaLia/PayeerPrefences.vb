' Provides a settings dialog for an online payment system: its OK and Cancel buttons set
' DialogResult and close, and its numeric fields are checked as they are typed. Its main job is
' editing the allowed-address list, which a virtual ListView shows straight from AllowedIP, so
' every add, edit or delete changes the shared list and then resets VirtualListSize. Toolbar
' buttons, menu items and keys on the list all lead to the same three handlers. A 10 ms timer
' polls the global Ctrl and Enter flags so Ctrl+Enter acts as OK while this form is in front.
Namespace ZentaLia
Friend Class PayeerPrefences
  ''' <summary>
  ''' The payment system's list of allowed addresses the dialog edits in place: Payeer's, or
  ''' PayPlug's, whose settings are the same.
  ''' </summary>
  Friend AllowedIP As List(Of String) = MyParams.PayeerAllowedIP
  ''' <summary>
  ''' SLC.ReadTranslation gets the form before InitializeComponent has created its controls.
  ''' </summary>
  Public Sub New()
    SLC.ReadTranslation(Me)
    InitializeComponent()
  End Sub
  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub
  Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub
  Private Sub ActivatePicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    MsgBox(Strings(560), MsgBoxStyle.Information)
  End Sub
  Private Sub InIframe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InIframe.CheckedChanged
  End Sub
  ''' <summary>
  ''' KeyPress filters keys through CheckMyInt, and TextChanged then checks the whole text against
  ''' -32000..32000, so pasted text is covered too.
  ''' </summary>
  Private Sub MinPlat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinPlat.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub MinPlat_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinPlat.TextChanged
    InputCore.CheckInt(MinPlat, True, -32000, 32000)
  End Sub
  Private Sub PayeerPrefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    Curr.Text = MyParams.CurrencyName
    EnableDoubleBuffer(Me.IPsList)
  End Sub
  ''' <summary>
  ''' GlobalEnterDown is cleared before the timer starts, so an Enter still flagged from an earlier
  ''' window can't close this dialog at once.
  ''' </summary>
  Private Sub PayeerPrefences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    On Error Resume Next
    Timer1.Interval = 10
    GlobalEnterDown = False
    Timer1.Enabled = True
  End Sub

  Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
    CheckMyInt(sender, e)
  End Sub

  Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
    InputCore.CheckInt(sender, False, -32000, 32000)
  End Sub
  ''' <summary>
  ''' Polls the keyboard flags for Ctrl+Enter; Load sets its interval and starts it.
  ''' </summary>
  Friend WithEvents Timer1 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    On Error Resume Next
    If Me.IsDisposed Then Exit Sub
    ' Only reacts while this dialog is the foreground window. The Enter flag is cleared before OK
    ' runs, so one press closes the dialog once.
    If GetForegroundWindow = Me.Handle Then
      If GlobalCtrlDown And GlobalEnterDown Then
        GlobalEnterDown = False
        Button1_Click(Me, Nothing)
      End If
    End If
  End Sub

  Private Sub OnlinePayComm2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm2.KeyPress
    CheckMyInt(sender, e)
  End Sub

  Private Sub OnlinePayComm2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm2.TextChanged
    InputCore.CheckInt(sender, False, -32000, 32000)
  End Sub

  ''' <summary>
  ''' The address group can be edited only while filtering is on.
  ''' </summary>
  Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
    AllowIPGroup.Enabled = UseIPFilter.Checked
  End Sub
  ''' <summary>
  ''' Edit and delete stay disabled until at least one row is selected.
  ''' </summary>
  Private Sub IPsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
    Try
      Dim v As Boolean = (IPsList.SelectedIndices.Count <> 0)
      ToolStripButton8.Enabled = v
      ToolStripButton9.Enabled = v
      ToolStripMenuItem8.Enabled = v
      ToolStripMenuItem7.Enabled = v
    Catch ex As Exception
    End Try
  End Sub
  Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
    EnableDoubleBuffer(IPsList)
  End Sub
  Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
    Try
      ' Rows are read straight from the shared AllowedIP list. An index outside it falls to
      ' the catch below.
      Dim lvt As New ListViewItem(AllowedIP(e.ItemIndex))
      e.Item = lvt
    Catch ex As Exception
      e.Item = RetGoodItem(IPsList)
    End Try
  End Sub
  ''' <summary>
  ''' Adds every address from the start to the end the IP3 dialog returns, skipping ones already in
  ''' AllowedIP.
  ''' </summary>
  Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
    Try
      Dim dl As New IP3
      dl.NoFillIPRange = True
      If dl.ShowDialog = System.Windows.Forms.DialogResult.OK Then

        Dim sp As String() = Split(dl.IpText.Text.Trim(" "), ".")
        Dim sp2 As String() = Split(dl.IpText2.Text.Trim(" "), ".")
        ' Both ends must split into four parts; otherwise nothing is added, though the list size
        ' is still refreshed below. A non-numeric part makes CInt throw, and the error is logged.
        If sp.Length = 4 And sp2.Length = 4 Then
          ' Each octet counts up to the end's octet only while all higher octets equal the end's;
          ' otherwise it runs to 255.
          For IP1 As Integer = CInt(sp(0)) To CInt(sp2(0))
            Dim IP2End As Integer = CInt(sp2(1))
            If IP1 <> sp2(0) Then IP2End = 255
            For IP2 As Integer = CInt(sp(1)) To IP2End
              Dim IP3End As Integer = CInt(sp2(2))
              If IP1 <> sp2(0) Or IP2 <> sp2(1) Then
                IP3End = 255
              End If
              For IP3 As Integer = CInt(sp(2)) To IP3End
                Dim IP4End = CInt(sp2(3))
                If IP1 <> sp2(0) Or IP2 <> sp2(1) Or IP3 <> sp2(2) Then
                  IP4End = 255
                End If
                For IP4 As Integer = CInt(sp(3)) To IP4End
                  Dim IP As String = ""
                  IP = IP1 & "." & IP2 & "." & IP3 & "." & IP4
                  If AllowedIP.IndexOf(IP) < 0 Then
                    AllowedIP.Add(IP)
                  End If
                Next
                sp(3) = "0"
              Next
              sp(2) = "0"
            Next
            sp(1) = "0"
          Next
        End If
        IPsList.VirtualListSize = AllowedIP.Count
        IPsList.Refresh()
      End If
      dl.Dispose()
    Catch ex As Exception
      ErrorToLog(ex, "", False, False)
    End Try
  End Sub
  Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
    ToolStripButton7_Click(Me, Nothing)
  End Sub
  ''' <summary>
  ''' Edits only the first selected row, writing the dialog's text back at the same index.
  ''' </summary>
  Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
    Try
      If IPsList.SelectedIndices.Count = 0 Then Exit Sub
      Dim da As New IP3
      da.NoFillIPRange = True
      Dim itm As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
      da.IpText.Text = AllowedIP(IPsList.SelectedIndices(0))
      If da.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        AllowedIP(IPsList.SelectedIndices(0)) = da.IpText.Text
      End If
      ' A full dotted address has at least seven characters, so shorter entries, such as one
      ' cleared in the dialog, are dropped. Walking backwards keeps the remaining indices valid
      ' while removing.
      For i = AllowedIP.Count - 1 To 0 Step -1
        If Len(AllowedIP(i)) <= 6 Then
          AllowedIP.RemoveAt(i)
        End If
      Next
      IPsList.VirtualListSize = AllowedIP.Count
      IPsList.Refresh()
      da.Dispose()
      da = Nothing
    Catch ex As Exception
      ErrorToLog(ex, "", False, False)
    End Try
  End Sub
  Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
    ToolStripButton8_Click(Me, Nothing)
  End Sub
  ''' <summary>
  ''' Deletes every selected row after the user confirms.
  ''' </summary>
  Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
    On Error Resume Next
    If MsgBox(Strings(247), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
    ' Indices are copied before AllowedIP changes. They are removed from the last copied one back,
    ' so that removing one does not move those still waiting.
    Dim sel(IPsList.SelectedIndices.Count - 1) As Integer
    IPsList.SelectedIndices.CopyTo(sel, 0)
    IPsList.BeginUpdate()
    For i As Integer = sel.Length - 1 To 0 Step -1
      AllowedIP.RemoveAt(sel(i))
    Next
    ' In virtual mode the list holds no items of its own. The size must follow AllowedIP
    ' after every change, or RetrieveVirtualItem asks for indices that no longer exist.
    IPsList.VirtualListSize = AllowedIP.Count
    IPsList.EndUpdate()
  End Sub
  Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
    ToolStripButton9_Click(Me, Nothing)
  End Sub
  Private Sub IPsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
    Select Case e.KeyCode
      Case Keys.Enter, Keys.Space
        ToolStripButton8_Click(Me, Nothing)
      Case Keys.Delete
        ToolStripButton9_Click(Me, Nothing)
      Case Keys.Insert
        ToolStripButton7_Click(Me, Nothing)
      ' CtrlDown is tracked only by the list's own KeyDown and KeyUp, so Ctrl+A works only while
      ' the list has focus.
      Case Keys.ControlKey
        CtrlDown = True
      Case Keys.A
        If CtrlDown Then
          IPsList.BeginUpdate()
          Dim itm As New LVITEM With {.stateMask = 2, .state = 2}
          ' Index -1 applies the state to all rows of the virtual list at once, instead of going
          ' through them one by one.
          SendMessageLVI(IPsList.Handle, 4139, -1, itm)
          IPsList.EndUpdate()
        End If
    End Select
  End Sub
  Private Sub IPsList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
    If e.KeyCode = Keys.ControlKey Then
      CtrlDown = False
    End If
  End Sub
  Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
    ToolStripButton8_Click(Me, Nothing)
  End Sub
  Private CtrlDown As Boolean

  ''' <summary>
  ''' Handles Activated alongside PayeerPrefences_Activated. Each activation re-syncs the row count
  ''' with AllowedIP, because the list may have changed while the form was inactive.
  ''' </summary>
  Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    EnableDoubleBuffer(IPsList)
    IPsList.VirtualListSize = AllowedIP.Count
  End Sub

  Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
    ' Turning filtering on while the list is empty opens the add dialog straight away.
    If UseIPFilter.Checked And (IPsList.VirtualListSize = 0) Then
      ToolStripButton7_Click(Me, Nothing)
    End If
  End Sub
  Private Sub PayeerPrefences_AutoSizeChanged(sender As Object, e As System.EventArgs) Handles MyBase.AutoSizeChanged
    ' Enabled follows the global Locked flag whenever AutoSize changes.
    Me.Enabled = Not Locked
  End Sub
End Class
End Namespace
