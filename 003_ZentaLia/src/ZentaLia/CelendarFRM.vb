' Provides a dialog for choosing a date and, when ShowTime is set, an hour and minute from the HH
' and MM combos. The caller may preload a value with SetTime, shows the form, then reads OutDate.
' OutDate is computed in FormClosing whichever button closed the form. Without FullSelect,
' clicking a day closes the dialog at once with OK.
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Runtime.Serialization.DataContractAttribute
Imports System.Runtime.Serialization.DataMemberAttribute
Imports System.Data.SqlClient

Namespace ZentaLia
Partial Friend Class CelendarFRM
    ''' <summary>
    ''' When True, picking a day does not close the dialog, so the user confirms with the OK button.
    ''' </summary>
    Friend FullSelect As Boolean = False
    Friend OutDate As Date
    Friend components_ As System.ComponentModel.IContainer
    Public ShowTime As Boolean = True
    Private Sub HideButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        If Not FullSelect Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Friend Sub New()
        InitializeComponent()
        components_ = components
        SLC.ReadTranslation(Me)
    End Sub

    Private Sub CelendarFRM_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The form is disabled while Locked is set. This is re-checked every time it is activated.
        Enabled = Not Locked
    End Sub

    Private Sub CelendarFRM_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        ' Empty combos fall back to their first entry, so AddHours and AddMinutes always receive a
        ' value.
        If HH.Text.Length = 0 Then HH.SelectedIndex = 0
        If MM.Text.Length = 0 Then MM.SelectedIndex = 0
        ' The result is the selected day at midnight plus the chosen time. HH "09" and MM "35"
        ' give 09:35 on that day.
        OutDate = If(Not ShowTime, MonthCalendar1.SelectionRange.Start, MonthCalendar1.SelectionRange.Start.AddHours(HH.Text).AddMinutes(MM.Text))
    End Sub

    Private Sub CelendarFRM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    ''' <summary>
    ''' A string that is not a date falls back to today and the current time.
    ''' </summary>
    Friend Sub SetTime(ByVal MyTime As String)

        On Error Resume Next
        If IsDate(MyTime) Then
            Dim tmpTime As Date = CDate(MyTime)
            MonthCalendar1.SetDate(tmpTime)

            If ShowTime Then
                Dim tmpH As String = tmpTime.Hour
                Dim tmpM As String = tmpTime.Minute
                ' Minutes are rounded down to a multiple of five (47 becomes 45) and then padded
                ' to two digits, so 7 becomes "07".
                tmpM = (CInt(tmpM) \ 5) * 5
                If Len(tmpH) = 1 Then tmpH = "0" & tmpH
                If Len(tmpM) = 1 Then tmpM = "0" & tmpM
                HH.Text = tmpH
                MM.Text = tmpM
            End If
        Else
            MonthCalendar1.SetDate(Today)
            If ShowTime Then
                Dim tmpH As String = Now.Hour
                Dim tmpM As String = Now.Minute
                tmpM = (CInt(tmpM) \ 5) * 5
                If Len(tmpH) = 1 Then tmpH = "0" & tmpH
                If Len(tmpM) = 1 Then tmpM = "0" & tmpM
                HH.Text = tmpH
                MM.Text = tmpM
            End If
        End If

    End Sub


    Private Sub CelendarFRM_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If HH.SelectedIndex = -1 Then HH.SelectedIndex = 0
        If MM.SelectedIndex = -1 Then MM.SelectedIndex = 0
        ' The form is 224 pixels tall with the time panel and 192 without it.
        Height = If(ShowTime, 224, 192)
        TimePanel.Visible = ShowTime
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub MonthCalendar1_DateChanged(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateChanged

    End Sub
End Class
End Namespace
