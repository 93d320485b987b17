Imports System.Runtime.InteropServices

Namespace ZentaLia
Public Class Add_News
    Dim MyFonts As New List(Of String)
    Friend LinkedObjects As String = ""
    Friend ParentSQL As SQL
    Dim ShowHeader As Boolean = False
    Friend LinkedObjectsChanged As Boolean = False

    Private Sub Add_News_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub Add_News_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' An empty headline blocks only an OK close. GoBack leaves the save.php page, which closes
        ' the dialog as OK, and returns to the editor.
        If NewsHeader.Text.Length < 1 And DialogResult = Windows.Forms.DialogResult.OK Then
            MsgBox(Strings(232), MsgBoxStyle.Exclamation)
            e.Cancel = True
            If NewsBrowser.Url IsNot Nothing AndAlso NewsBrowser.Url.AbsoluteUri.ToLower.Contains("save.php") Then NewsBrowser.GoBack()
        End If

        ' Any close other than OK drops the row of a new item. The id is read from
        ' ParentSQL.LastInsertID at closing time, not kept from creation. Errors are swallowed so
        ' closing is never blocked.
        If DialogResult <> Windows.Forms.DialogResult.OK AndAlso NEW_NEWS Then
            Try
                ParentSQL.ExecuteSQL("DELETE FROM `news` WHERE `id` = " & ParentSQL.LastInsertID, False)
            Catch ex As Exception

            End Try

        End If
        If Not e.Cancel Then Timer1.Enabled = False
    End Sub

    Private Sub Add_News_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Polls every 10 ms for Ctrl+Enter. The Enter flag is cleared first so a press made before
        ' the dialog opened is ignored.
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' With Tag 0 and no link edits yet, the link menu opens with a title before closing. The
        ' call returns only after that menu is hidden.
        If Not LinkedObjectsChanged And Me.Tag = 0 Then
            ShowHeader = True
            ToolStripDropDownButton1_Click(Me, Nothing)
        End If
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub


    Private Sub Add_News_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' 370 px is left for the other toolstrip items. Mono lays a tool strip's text box out at its
        ' text box's least size: that is given the headline's width (and the date box a date's).
        NewsHeader.Width = Width - 370
        NewsHeader.TextBox.MinimumSize = New Size(NewsHeader.Width, 0)
        DataText1.TextBox.MinimumSize = New Size(110, 0)
    End Sub

    Private Sub Add_News_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Me.Tag = 0 Then
            NewsHeader.Focus()
            DataText1.Text = Now.ToString("dd.MM.yyyy HH:mm")
        End If
    End Sub


    Private Sub ToolStripButton9_Click(sender As Object, e As EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        Dim calForm As New CelendarFRM
        If IsDate(DataText1.Text) Then
            Dim sp As DateTime = DataText1.Text
            calForm.MonthCalendar1.SetDate(sp)
            Dim HH As String = sp.Hour
            Dim MM As String = sp.Minute
            ' MM holds text but is converted implicitly. This rounds minutes down to a multiple of
            ' 5, e.g. 37 becomes 35, then padding gives "35"; 3 becomes 0, then "00".
            MM = MM \ 5 * 5
            If HH.Length = 1 Then HH = "0" & HH
            If MM.Length = 1 Then MM = "0" & MM
            calForm.HH.Text = HH
            calForm.MM.Text = MM
        Else
            calForm.MonthCalendar1.SetDate(Today)
            calForm.HH.Text = "00"
            calForm.MM.Text = "00"
        End If
        If calForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' A time of exactly 00:00 is dropped, so only the date is kept.
            DataText1.Text = calForm.MonthCalendar1.SelectionRange.Start & (" " & calForm.HH.Text & ":" & calForm.MM.Text).Replace(" 00:00", "")
        End If
    End Sub

    Private Sub FontsBOX_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub FontsBOX_Paint(sender As Object, e As PaintEventArgs)

    End Sub

    Private Sub FontsBOX_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub ComboBox1_DrawItem(sender As Object, e As DrawItemEventArgs)
        Dim comboFont As Font
        Dim itemBounds = New Rectangle(2, e.Bounds.Top + 2, e.Bounds.Height, e.Bounds.Height - 4)
        Dim comboSize As Single = sender.font.size
        Dim textColor = Color.Black
        e.DrawBackground()

        Try
            ' Some fonts have no regular style. Bold is tried next, then the form's font.
            comboFont = New Font(MyFonts.Item(e.Index), comboSize, FontStyle.Regular)
        Catch ex As Exception
            Try
                comboFont = New Font(MyFonts.Item(e.Index), comboSize, FontStyle.Bold)
            Catch ex2 As Exception
                comboFont = New Font(Font.Name, comboSize, FontStyle.Bold)
            End Try
        End Try

        e.Graphics.DrawString(MyFonts.Item(e.Index), comboFont, System.Drawing.Brushes.Black, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
        e.DrawFocusRectangle()
    End Sub

    Private Sub ComboBox1_MeasureItem(sender As Object, e As MeasureItemEventArgs)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
    End Sub


    Private Sub ToolStripDropDownButton1_Click(sender As Object, e As EventArgs) Handles ToolStripDropDownButton1.Click
        On Error Resume Next

        Dim SF As New MenuForm
        Dim li As List(Of ListViewItem)
        li = New List(Of ListViewItem)

        Dim nli As ListViewItem
        Dim objs As New List(Of Long)
        Dim parts As String()
        parts = Split(LinkedObjects, "||")

        ' LinkedObjects holds ids each followed by "||", so the trailing empty part is skipped. A
        ' non-numeric part fails objs.Add and is skipped under On Error Resume Next.
        For Each x In parts
            If x.Length > 0 Then
                objs.Add(x)
            End If
        Next

        SF.CustomPos = True
        Dim ml = SF.MenuList
        ml.BeginUpdate()

        For Each tarif As Settings.TarifInfo In MyParams.Tarifs
            If tarif.Name.Length > 0 And Not tarif.Archive Then
                Dim li2 As New ListViewItem(tarif.Name)
                li2.Checked = objs.IndexOf(tarif.GUID) > -1
                li2.ImageIndex = 8
                li2.Tag = tarif.GUID
                li.Add(li2)
            End If
        Next
        nli = New ListViewItem(Strings(1179))
        nli.Checked = objs.IndexOf(NullTarif.GUID) > -1
        nli.ImageIndex = 37
        nli.Tag = NullTarif.GUID
        li.Add(nli)


        For Each grp In MyParams.Groups
            If grp.Name.Length > 0 Then
                Dim li3 As New ListViewItem(grp.Name)
                li3.Checked = objs.IndexOf(grp.GUID) > -1
                li3.ImageIndex = 9
                li3.Tag = grp.GUID
                li.Add(li3)
            End If
        Next
        nli = New ListViewItem(Strings(1180))
        nli.Checked = objs.IndexOf(NullGroup.GUID) > -1
        nli.ImageIndex = 38
        nli.Tag = NullGroup.GUID
        li.Add(nli)

        nli = New ListViewItem(Strings(1188))
        ' The same literal is used for the check and the tag; change both together.
        nli.Checked = objs.IndexOf(12211221122112L) > -1
        nli.Tag = 12211221122112L
        nli.ImageIndex = 41
        li.Add(nli)


        SF.Items.AddRange(li)
        ml.EndUpdate()

        Dim TitleSY = GetSystemMetrics(SystemMetric.SM_CYCAPTION)
        Dim TitleSY2 = GetSystemMetrics(SystemMetric.SM_CYSIZEFRAME)
        Dim delta_y = TitleSY + (TitleSY2 + 2)

        Dim delta_x As Integer = 0

        Dim pos As Point = New Point(Left + delta_x + 2, Top + delta_y)
        ' 18 px per item plus 28, e.g. 10 items give 208; the height is capped at 600.
        Dim sspos As New Point(170, (18 * li.Count) + 28)
        Dim myScreen As Screen = Screen.PrimaryScreen
        If sspos.Y > 600 Then
            sspos.Y = 600
        End If
        ' Kept within the working area of the primary screen.
        If pos.X + sspos.X > myScreen.WorkingArea.Width Then
            pos.X = myScreen.WorkingArea.Width - sspos.X
        End If
        If pos.X < myScreen.WorkingArea.X Then
            pos.X = (myScreen.WorkingArea.X)
        End If
        If pos.Y + sspos.Y > myScreen.WorkingArea.Height Then
            pos.Y = myScreen.WorkingArea.Height - sspos.Y
        End If
        SF.Size = sspos
        SF.Location = pos

        SF.MenuList.Columns.Item(0).Width = SF.Width - 24
        If ShowHeader Then
            SF.Text = Strings(233)
            SF.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        End If
        SF.Show()
        ' A random title lets AppActivate find this window, so it is set after Show.
        SF.Text = GetRandomString(10, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        AppActivate(SF.Text)
        If ShowHeader Then SF.Text = Strings(233)

        ' Pumping messages until the menu is hidden makes this call behave modally. The checks are
        ' read only after that.
        While SF.Visible
            System.Threading.Thread.Sleep(1)
            Application.DoEvents()
        End While
        Dim sb2 As New Text.StringBuilder
        For i = 0 To SF.Items.Count - 1
            If SF.Items.Item(i).Checked Then
                sb2.Append(SF.Items.Item(i).Tag & "||")
            End If
        Next

        ' Rebuilt from all items, so unchecked ones drop out, e.g. "5||7||".
        LinkedObjects = sb2.ToString
        LinkedObjectsChanged = True
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' Reset before acting so one press does not fire again on the next tick.
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The text of the editor's page; empty where no browser engine shows the page (Mono has
    ''' none), so that the headline is saved without it.
    ''' </summary>
    Friend Function BodyText() As String
        If IsNothing(NewsBrowser.Document) Then Return ""
        Return NewsBrowser.Document.Body.InnerText
    End Function

    Private Sub NewsBrowser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles NewsBrowser.DocumentCompleted
        ' Reaching save.php means the editor has saved the item, so the dialog closes as OK.
        If CType(e.Url.AbsoluteUri.ToLower, String).Contains("save.php") Then
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub NewsBrowser_ProgressChanged(sender As Object, e As WebBrowserProgressChangedEventArgs) Handles NewsBrowser.ProgressChanged
        Panel1.Visible = CType(NewsBrowser.Document.Url.ToString, String).StartsWith("res://")
        Panel1.BringToFront()
    End Sub

    Private Sub Label7_Click(sender As Object, e As EventArgs) Handles Label7.Click
        On Error Resume Next
        Dim MyConf As New MyConfig

        Application.DoEvents()
        MyConf.TabControl1.SelectTab(1)
        Application.DoEvents()
        MyConf.TabControl3.SelectTab(3)
        Application.DoEvents()
        MyConf.Show()
        AppActivate(MyConf.Text)
        MyConf.PaySite.SelectAll()
        Application.DoEvents()
        MyConf.PaySite.Focus()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(11)
        Loop Until MyConf.Visible = False
        If MyConf.DialogResult = Windows.Forms.DialogResult.OK Then
            ' The trailing slash is trimmed so a path in NewsBrowser.Tag that starts with "/" is
            ' not doubled.
            NewsBrowser.Navigate(MyParams.PaySite.TrimEnd("/") & NewsBrowser.Tag)
        End If
    End Sub

End Class
End Namespace
