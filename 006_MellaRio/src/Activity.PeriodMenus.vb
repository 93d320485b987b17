' Menu and toolbar handlers of the activity window. Period presets fill either MyDate1/MyDate2 or
' DataText1/DataText2 with a start and an end, then call ToolStripButton11_Click or
' ToolStripButton3_Click to refresh. Each end is the first moment after the period, such as 1
' January of the next year. Other handlers export the flow and fast lists to text, copy or whois
' the selected row, and open the IP log or connection log preset with this window's client filter,
' range and users. Closing the window drops its data and its ActivityWindows entry.
Imports ZentaLia.ClientDataBase
Imports ZentaLia.LanguageModule

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class Activity
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Current calendar year: the start is moved back to 1 January and the end forward to 1 January
    ''' of the next year; the Date values become text through the implicit string conversion.
    ''' </summary>
    Private Sub ЗаГодToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ЗаГодToolStripMenuItem2.Click
        ' AddMonths(-Month+1) moves to January on the same day, which January always has, and
        ' AddDays(-Day+1) moves to the 1st: 15 Mar 2024 gives 15 Jan 2024, then 1 Jan 2024.
        Me.MyDate1.Text = Date.Today.AddMonths(-Date.Today.Month + 1).AddDays(-Date.Today.Day + 1)
        ' Adding DaysInMonth-Day+1 days reaches the 1st of next month and 12-Month more months
        ' reach next January: 15 Mar 2024 plus 17 days is 1 Apr 2024, plus 9 months is 1 Jan 2025.
        Me.MyDate2.Text = Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month)
        ToolStripButton11_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Fixed lower bound of 1 Jan 2010; the end is one year past the current-year end, so 15 Mar
    ''' 2024 gives 1 Jan 2010 to 1 Jan 2026.
    ''' </summary>
    Private Sub ЗаВсёВремяToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ЗавсёвремяToolStripMenuItem2.Click
        Me.MyDate1.Text = Date.Today.AddMonths(-Date.Today.Month + 1).AddDays(-Date.Today.Day + 1).AddYears(2010 - Date.Today.Year)
        Me.MyDate2.Text = Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month).AddYears(1)
        ToolStripButton11_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The current clock hour on DataText1/DataText2: at 14:37 the range is 14:00 to 15:00. At
    ''' 23:xx the end rolls to midnight of the next day.
    ''' </summary>
    Private Sub ЗаЧасToolStripMenuItem2_Click_1(sender As Object, e As EventArgs) Handles ЗаЧасToolStripMenuItem2.Click
        Dim a = Date.Now
        Dim b = Date.Today
        Me.DataText1.Text = b.AddHours(a.Hour)
        Me.DataText2.Text = b.AddHours(a.Hour + 1)
        ToolStripButton11_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The previous calendar year in DataText1/DataText2: on 15 Mar 2024 it is 1 Jan 2023 to 1 Jan
    ''' 2024. It refreshes through ToolStripButton3_Click rather than ToolStripButton11_Click.
    ''' </summary>
    Private Sub ЗаПредыдущийГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаПредыдущийГодToolStripMenuItem.Click
        Me.DataText1.Text = Date.Today.AddMonths(-Date.Today.Month + 1).AddDays(-Date.Today.Day + 1).AddYears(-1)
        Me.DataText2.Text = Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month).AddYears(-1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The same previous-year arithmetic as above, but written to MyDate1/MyDate2, and likewise
    ''' refreshed through ToolStripButton3_Click.
    ''' </summary>
    Private Sub ЗаПредыдущийГодToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ЗаПредыдущийГодToolStripMenuItem1.Click
        Me.MyDate1.Text = Date.Today.AddMonths(-Date.Today.Month + 1).AddDays(-Date.Today.Day + 1).AddYears(-1)
        Me.MyDate2.Text = Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month).AddYears(-1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Clears the data references and removes this form from the shared ActivityWindows list before
    ''' forcing a collection. Any exception on the way is swallowed, so closing never fails.
    ''' </summary>
    Private Sub Activity_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            Me.FlowDATA2 = Nothing
            Me.FlowDATA = Nothing
            Me.ActivityDATA = Nothing
            ActivityWindows.Remove(Me)
            GC.Collect()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A different tab may need a new layout, so the resize handler is run again by hand.
    ''' </summary>
    Private Sub TabControl2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl2.SelectedIndexChanged
        Me.Activity_Resize(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The menu entry and the toolbar button share one action: ToolStripMenuItem13 exports
    ''' FastList, and ToolStripMenuItem12 below exports FlowList.
    ''' </summary>
    Private Sub ToolStripMenuItem13_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem13.Click
        ToolStripButton14_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton13_Click(sender As Object, e As EventArgs) Handles ToolStripButton13.Click
        ExportToTXT(Me, Me.FlowList)
    End Sub

    Private Sub ToolStripMenuItem12_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem12.Click
        ToolStripButton13_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton14_Click(sender As Object, e As EventArgs) Handles ToolStripButton14.Click
        ExportToTXT(Me, Me.FastList)
    End Sub

    ''' <summary>
    ''' All four date boxes send each keystroke to CheckMyDate, which may accept or reject the key.
    ''' </summary>
    Private Sub DataText1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataText1.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub DataText2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataText2.KeyPress
        CheckMyDate(sender, e)
    End Sub


    Private Sub MyDate1_Click(sender As Object, e As EventArgs) Handles MyDate1.Click

    End Sub

    Private Sub MyDate1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyDate1.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub MyDate2_Click(sender As Object, e As EventArgs) Handles MyDate2.Click

    End Sub

    Private Sub MyDate2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyDate2.KeyPress
        CheckMyDate(sender, e)
    End Sub

    ''' <summary>
    ''' Copies columns 2 and 3 of the first selected activity row, joined by a colon. With no
    ''' selection, the index lookup fails under On Error Resume Next, so the clipboard is only
    ''' cleared.
    ''' </summary>
    Private Sub КопироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КопироватьToolStripMenuItem.Click
        On Error Resume Next
        Clipboard.Clear()
        Dim _item As ListViewItem = Me.ActivityList.Items(Me.ActivityList.SelectedIndices(0))
        Clipboard.SetText(_item.SubItems(2).Text & ":" & _item.SubItems(3).Text)
    End Sub

    ''' <summary>
    ''' Copies column 3 of the first selected flow row. As above, an empty selection leaves the
    ''' clipboard cleared.
    ''' </summary>
    Private Sub КопироватьToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles КопироватьToolStripMenuItem1.Click
        On Error Resume Next
        Clipboard.Clear()
        Dim _item As ListViewItem = Me.FlowList.Items(Me.FlowList.SelectedIndices(0))
        Clipboard.SetText(_item.SubItems(3).Text)
    End Sub

    ''' <summary>
    ''' Raises MemAlert on each tick while MemUsage is above 1400.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Me.MemAlert = MemUsage > 1400
    End Sub

    ''' <summary>
    ''' Opens an IPLog window with this window's client flag and DataText range. Each entry of Usr
    ''' is read as a number by CLng, looked up as a user, and added to LinkedUsers only when found.
    ''' </summary>
    Private Sub ToolStripButton15_Click(sender As Object, e As EventArgs) Handles ToolStripButton15.Click
        On Error Resume Next
        Dim _connectionlog As New IPLog
        _connectionlog.AllClients.Checked = Me.AllClients
        _connectionlog.DataText1.Text = Me.DataText1.Text
        _connectionlog.DataText2.Text = Me.DataText2.Text
        Dim item As User
        For Each userGuid As String In Me.Usr
            item = FindUSRindexFromShortGUID(CLng(userGuid), 0, Nothing)
            If Not IsNothing(item) Then
                _connectionlog.LinkedUsers.Add(item)
            End If
        Next
        _connectionlog.Show()
    End Sub

    ''' <summary>
    ''' The same setup as ToolStripButton15_Click, but for a ConnectionLog window.
    ''' </summary>
    Private Sub ToolStripButton16_Click(sender As Object, e As EventArgs) Handles ToolStripButton16.Click
        On Error Resume Next
        Dim _connectionlog As New ConnectionLog
        _connectionlog.AllClients.Checked = Me.AllClients
        _connectionlog.DataText1.Text = Me.DataText1.Text
        _connectionlog.DataText2.Text = Me.DataText2.Text
        Dim item As User
        For Each userGuid As String In Me.Usr
            item = FindUSRindexFromShortGUID(CLng(userGuid), 0, Nothing)
            If Not IsNothing(item) Then
                _connectionlog.LinkedUsers.Add(item)
            End If
        Next
        _connectionlog.Show()
    End Sub

    Private Sub WhoisToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WhoisToolStripMenuItem.Click
        Try
            If Me.FlowList.SelectedIndices.Count < 1 Then Exit Sub
            Dim SelectedIPs As String = Me.FlowList.Items(Me.FlowList.SelectedIndices(0)).SubItems(3).Text
            Dim row_DNS As String = Me.FlowList.Items(Me.FlowList.SelectedIndices(0)).SubItems(6).Text
            Dim SelectedIP As String = ""
            Dim DNSmode As Boolean = False

            If row_DNS.Trim.Length > 2 Then
                SelectedIP = row_DNS
                DNSmode = True
            Else
                SelectedIP = Split(SelectedIPs, ":")(0)
            End If

            Dim objProcess As New Process()
            objProcess.StartInfo.FileName = "https://www.whois.com/whois/" + SelectedIP
            objProcess.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The same lookup for the activity list, with the address in column 4 and the DNS name in
    ''' column 8.
    ''' </summary>
    Private Sub WhoisToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles WhoisToolStripMenuItem1.Click
        Try
            If Me.ActivityList.SelectedIndices.Count < 1 Then Exit Sub
            Dim SelectedIPs As String = Me.ActivityList.Items(Me.ActivityList.SelectedIndices(0)).SubItems(4).Text
            Dim row_DNS As String = Me.ActivityList.Items(Me.ActivityList.SelectedIndices(0)).SubItems(8).Text
            Dim SelectedIP As String = ""
            Dim DNSmode As Boolean = False

            If row_DNS.Trim.Length > 2 Then
                SelectedIP = row_DNS
                DNSmode = True
            Else
                SelectedIP = Split(SelectedIPs, ":")(0)
            End If

            Dim objProcess As New Process()
            objProcess.StartInfo.FileName = "https://www.whois.com/whois/" + SelectedIP
            objProcess.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Day and Month are exclusive choices: the chosen item is checked and bold, the other
    ''' unchecked and regular, and the Period button takes the chosen image. FastTrafPeriod is 0 for
    ''' day and 1 for month, followed by a refresh.
    ''' </summary>
    Private Sub ДеньToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДеньToolStripMenuItem.Click
        Me.ДеньToolStripMenuItem.Checked = True
        Me.ДеньToolStripMenuItem.Font = New Font(Me.ДеньToolStripMenuItem.Font, FontStyle.Bold)
        Me.МесяцToolStripMenuItem.Checked = False
        Me.МесяцToolStripMenuItem.Font = New Font(Me.МесяцToolStripMenuItem.Font, FontStyle.Regular)
        Me.Period.Image = Me.ДеньToolStripMenuItem.Image
        MyParams.FastTrafPeriod = 0
        ToolStripButton11_Click(Me, Nothing)
    End Sub

    Private Sub МесяцToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles МесяцToolStripMenuItem.Click
        Me.ДеньToolStripMenuItem.Checked = False
        Me.ДеньToolStripMenuItem.Font = New Font(Me.ДеньToolStripMenuItem.Font, FontStyle.Regular)
        Me.МесяцToolStripMenuItem.Checked = True
        Me.МесяцToolStripMenuItem.Font = New Font(Me.МесяцToolStripMenuItem.Font, FontStyle.Bold)
        Me.Period.Image = Me.МесяцToolStripMenuItem.Image
        MyParams.FastTrafPeriod = 1
        ToolStripButton11_Click(Me, Nothing)
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
