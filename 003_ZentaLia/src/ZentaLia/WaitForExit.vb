Imports System.Threading
Namespace ZentaLia
Partial Class WaitForExit

    ''' <summary>
    ''' Fires every 100 ms on a thread-pool thread from construction until the form closes, hence the Invoke.
    ''' </summary>
    Dim MyTimer As New Threading.Timer(AddressOf MyTimer_Tick, New AutoResetEvent(False), 100, 100)
    Private Sub MyTimer_Tick(ByVal stateInfo As Object)
        On Error Resume Next

        BG_WaitForExit.Invoke(New Action(Sub()
                                             ' Rounds half away from zero, so 42.5 shows as "43
                                             ' %".
                                             BG_WaitForExit.ActionPercentage.Text = Math.Round(LoadingPercentage, 0, MidpointRounding.AwayFromZero) & " %"
                                         End Sub))

    End Sub
    Public Sub New()

        ' This call is required by the designer.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub WaitForExit_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        MyTimer.Change(100, 100)
    End Sub

    Private Sub WaitForExit_FormClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        MyTimer.Change(Timeout.Infinite, Timeout.Infinite)
    End Sub

    Private Sub WaitForExit_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        MyTimer.Dispose()
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click

    End Sub
End Class
End Namespace
