' Settings dialog that edits two SMS informer string arrays as text. Load fills both boxes from
' MyParams, OK splits them back and stores them, and Cancel closes without writing. A 10 ms timer,
' started on load and on each activation and stopped on close, lets Ctrl+Enter fire OK while this
' form is the foreground window.
Namespace ZentaLia
Public Class SMS_ToArchivePrefs
  Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
    ' Doubled bars become "ll" before splitting on "/|\", so "a/|\b" yields {"a","b"} while "x||y"
    ' stays one element, "xlly".
    MyParams.SMSInformer.SMS_ToArchiveText = Split(SMS_ToArchiveText.Text.Replace("||", "ll"), "/|\")
    MyParams.SMSInformer.SMS_FromArchiveText = Split(SMS_FromArchiveText.Text.Replace("||", "ll"), "/|\")
    DialogResult = Windows.Forms.DialogResult.OK
    Close()
  End Sub
  Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
    DialogResult = Windows.Forms.DialogResult.Cancel
    Close()
  End Sub

  Private Sub SMS_ToArchivePrefs_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    ' Re-evaluated on every activation, so the form stays disabled while Core.Locked is true.
    Enabled = Not Core.Locked
    Timer1.Enabled = True
  End Sub

  Private Sub SMS_ToArchivePrefs_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    Timer1.Enabled = False
  End Sub

  Private Sub SMS_ToArchivePrefs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    On Error Resume Next
    Timer1.Interval = 10
    ' Cleared so an Enter press recorded before opening cannot trigger OK on the first tick.
    GlobalEnterDown = False
    Timer1.Enabled = True
    SMS_ToArchiveText.Text = ArrToStr(MyParams.SMSInformer.SMS_ToArchiveText)
    SMS_FromArchiveText.Text = ArrToStr(MyParams.SMSInformer.SMS_FromArchiveText)
  End Sub

  Private Sub FRMHelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FRMHelpButton.Click
    Dim MsgTags As New MsgTags
    ' The help dialog runs modally on its own STA thread, so this form is not blocked by it.
    Dim MyThread As New System.Threading.Thread(AddressOf MsgTags.ShowDialog)
    MyThread.SetApartmentState(System.Threading.ApartmentState.STA)
    MyThread.Start()
  End Sub

  Friend WithEvents Timer1 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer
  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    On Error Resume Next
    If Me.IsDisposed Then Exit Sub ' If form disposed then exit
    If GetForegroundWindow() = Handle Then
      If GlobalCtrlDown And GlobalEnterDown Then
        ' Reset before calling OK so one key press confirms only once.
        GlobalEnterDown = False
        OKButton_Click(Me, Nothing)
      End If
    End If
  End Sub

End Class
End Namespace
