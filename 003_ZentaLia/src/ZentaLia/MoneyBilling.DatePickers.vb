' Two toolbar handlers let the operator set the period's start and end dates through one shared
' calendar dialog. Each writes the chosen day back into its text box and then calls
' ToolStripButton3_Click to recalculate the list.
Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

    Public WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Public WithEvents Button4 As System.Windows.Forms.Button
    Public WithEvents KassirContext As System.Windows.Forms.ContextMenuStrip
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents Button3 As System.Windows.Forms.Button
    Public WithEvents UsrList2 As System.Windows.Forms.ListView
    Public WithEvents Button5 As System.Windows.Forms.Button
    Public WithEvents Button6 As System.Windows.Forms.Button
    Public WithEvents SelectColumnBTN As System.Windows.Forms.Button

    Friend Property ClientsList As List(Of User)

    ''' <summary>
    ''' Lets the operator pick the start date of the period and then recalculates the list. Any
    ''' exception here, including one from the recalculation, is shown to the operator.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            If IsDate(DataText1.Text) Then
                ' IsDate guards this implicit string-to-Date conversion. The shared calendar is
                ' reset on every call, so it never shows a selection left over from the other box.
                Core.CelendarForm.MonthCalendar1.SetDate(DataText1.Text)
            Else
                Core.CelendarForm.MonthCalendar1.SetDate(Today)
            End If
            If Core.CelendarForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                DataText1.Text = Core.CelendarForm.MonthCalendar1.SelectionRange.Start
            End If
            ' Runs even when the dialog is cancelled, so the list is also recalculated with
            ' unchanged dates.
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Works like ToolStripButton1_Click, but for the end date in DataText2; errors are also shown
    ''' in a message box.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Try
            If IsDate(DataText2.Text) Then
                Core.CelendarForm.MonthCalendar1.SetDate(DataText2.Text)
            Else
                Core.CelendarForm.MonthCalendar1.SetDate(Today)
            End If
            If Core.CelendarForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Only the start of the selection is kept, stored as text in the current culture's
                ' date format.
                DataText2.Text = Core.CelendarForm.MonthCalendar1.SelectionRange.Start
            End If
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
End Namespace
