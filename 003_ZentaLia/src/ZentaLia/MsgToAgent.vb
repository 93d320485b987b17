' A form for composing a formatted rich-text message and sending it to a set of users. Toolbar
' buttons and their matching menu items change the style, colour and alignment of the selected
' text in MsgRich. A timer copies the font at the caret into the font and size boxes, and the
' SyncingBoxes flag stops those writes from being applied back to the selection. On OK, a line
' break is appended, each id in UsersList2 is looked up, and the editor's RTF is sent to every
' user that is found.
Namespace ZentaLia
Friend Class MsgToAgent
    ''' <summary>
    ''' The send loop runs once for each entry here, but it reads the id from UsersList2 at the same
    ''' index, so both lists must be filled in step.
    ''' </summary>
    Public Property UsersList As New List(Of String)
    Public Property UsersList2 As New List(Of Long)
    Private Sub Fsize_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Fsize.KeyPress

        CheckMyInt(sender, e)
    End Sub

    Private Sub Fsize_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles Fsize.SelectedIndexChanged

        On Error Resume Next
        ' The separator is swapped before VB converts the text to Single. If the text is not a
        ' number, or SelectionFont is Nothing, On Error Resume Next skips the assignment and the
        ' selection keeps its font.
        MsgRich.SelectionFont = New Font(MsgRich.SelectionFont.Name, Fsize.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator), MsgRich.SelectionFont.Style, MsgRich.SelectionFont.Unit)
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click

        ' RichTextBox returns Nothing for SelectionFont when the selection spans more than one
        ' font, so no toggle is tried on a mixed selection.
        If MsgRich.SelectionFont Is Nothing Then Exit Sub
        If Not MsgRich.SelectionFont.Bold Then
            ' New Font(font, style) replaces the whole style, so the current style is passed with
            ' only the bold flag changed. The three handlers below work the same way.
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style Or FontStyle.Bold)
        Else
            ' For example, Bold|Italic And Not Bold leaves Italic, so the other flags are kept.
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style And Not FontStyle.Bold)
        End If
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click

        If MsgRich.SelectionFont Is Nothing Then Exit Sub
        If Not MsgRich.SelectionFont.Italic Then
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style Or FontStyle.Italic)
        Else
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style And Not FontStyle.Italic)
        End If
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click

        If MsgRich.SelectionFont Is Nothing Then Exit Sub
        If Not MsgRich.SelectionFont.Underline Then
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style Or FontStyle.Underline)
        Else
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style And Not FontStyle.Underline)
        End If
    End Sub

    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click

        If MsgRich.SelectionFont Is Nothing Then Exit Sub
        If Not MsgRich.SelectionFont.Strikeout Then
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style Or FontStyle.Strikeout)
        Else
            MsgRich.SelectionFont = New Font(MsgRich.SelectionFont, MsgRich.SelectionFont.Style And Not FontStyle.Strikeout)
        End If
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click

        ' The dialog starts with the saved custom colours, and they are written back only on OK,
        ' so Cancel discards any palette edits.
        Dim cd As New ColorDialog
        cd.FullOpen = True
        cd.CustomColors = MyParams.CustomColors
        If cd.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.CustomColors = cd.CustomColors
            MsgRich.SelectionColor = cd.Color
        End If
    End Sub

    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click

        ' The alignment applies to every paragraph that the selection touches.
        MsgRich.SelectionAlignment = HorizontalAlignment.Left
    End Sub

    Private Sub ToolStripButton6_Click(sender As Object, e As EventArgs) Handles ToolStripButton6.Click

        MsgRich.SelectionAlignment = HorizontalAlignment.Center
    End Sub

    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click

        MsgRich.SelectionAlignment = HorizontalAlignment.Right
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        On Error Resume Next
        Dim SB As New System.Text.StringBuilder
        ' The caret is moved to the very end with an empty selection, so the CR LF is inserted
        ' after the text and replaces nothing. The line break becomes part of the RTF that is
        ' sent.
        MsgRich.SelectionStart = MsgRich.Text.Length
        MsgRich.SelectionLength = 0
        MsgRich.SelectedText = vbCrLf
        AddArgsToString(SB, MsgRich.Rtf)
        ' Every user who is found gets the same RTF, and ids that give back Nothing are passed
        ' over without notice.
        For i = 0 To UsersList.Count - 1
            Dim US As User = FindUSRindexFromShortGUID(UsersList2(i), 0, Nothing)
            If Not IsNothing(US) Then
                SendMessageToAgent(US, MsgRich.Rtf)

            End If
        Next
        Me.Close()
    End Sub
    ''' <summary>
    ''' CtrlDown is set on KeyDown and cleared on KeyUp of the Control key, so Enter sends the
    ''' message only while Control is held.
    ''' </summary>
    Dim CtrlDown As Boolean

    Private Sub MsgRich_KeyDown(sender As Object, e As KeyEventArgs) Handles MsgRich.KeyDown
        Select Case e.KeyCode
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.Return
                If CtrlDown Then

                    ' This handler passes Nothing as its arguments, and OKButton_Click never reads
                    ' them.
                    OKButton_Click(Me, Nothing)
                End If
        End Select
    End Sub

    Private Sub MsgRich_KeyUp(sender As Object, e As KeyEventArgs) Handles MsgRich.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub MsgRich_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles MsgRich.LinkClicked
        Try
            Dim prc As New Process
            ' The link text becomes the process file name, so the system opens it with whatever
            ' program is associated with it. Any failure to start is ignored.
            prc.StartInfo.FileName = e.LinkText
            prc.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MsgRich_TextChanged(sender As Object, e As EventArgs) Handles MsgRich.TextChanged

    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        ' Only this path sets DialogResult, to Cancel. The OK path just closes the form.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Panel1_DoubleClick(sender As Object, e As EventArgs) Handles Panel1.DoubleClick
        Try

            ' ToUpper makes the title match case-insensitive. The raw RTF markup is copied, not
            ' the plain text.
            If Me.Text.ToUpper.Contains("QUALATEC") Then
                Clipboard.Clear()
                Clipboard.SetText(MsgRich.Rtf)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Panel2_DoubleClick(sender As Object, e As EventArgs) Handles Panel2.DoubleClick
        If Me.Text.ToUpper.Contains("QUALATEC") Then
            Try
                ' This replaces the whole document with the clipboard text parsed as RTF. Text
                ' that is not valid RTF throws, the throw is caught, and the editor stays
                ' unchanged.
                MsgRich.Rtf = Clipboard.GetText
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub Panel2_Paint(sender As Object, e As PaintEventArgs) Handles Panel2.Paint
    End Sub

    Private Sub MsgToAgent_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Locked is checked again each time the form is activated, so the editor cannot be used
        ' while it is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub MsgToAgent_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim FontsCollection As New Text.InstalledFontCollection
        For Each fontfamily In FontsCollection.Families
            ' MyFonts is filled before it is bound as DataSource, and the owner-draw handler
            ' indexes this same list.
            MyFonts.Add(fontfamily.Name)
        Next
        ' The integer 12 is converted to the string "12" implicitly.
        Fsize.Text = 12

        FontsBOX.DataSource = MyFonts
        ' The list holds the families the system has; Times New Roman is picked as the family the
        ' system draws it with (fontconfig gives a substitute under Mono: Liberation Serif).
        FontsBOX.Text = New Font("Times New Roman", 12).FontFamily.Name
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub КопироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КопироватьToolStripMenuItem.Click
        MsgRich.Copy()
    End Sub

    Private Sub ВставитьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВставитьToolStripMenuItem.Click
        MsgRich.Paste()
    End Sub

    Private Sub ВырезатьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВырезатьToolStripMenuItem.Click
        MsgRich.Cut()
    End Sub

    Private Sub ЖирныйШрифтToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЖирныйШрифтToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub НаклонныйШрифтToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НаклонныйШрифтToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub ПодчёрнкутыйToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПодчёрнкутыйToolStripMenuItem.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗачёркнутыйToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗачёркнутыйToolStripMenuItem.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ПоЛевомуКраюToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПоЛевомуКраюToolStripMenuItem.Click
        ToolStripButton5_Click(Me, Nothing)
    End Sub

    Private Sub ПоЦентруToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПоЦентруToolStripMenuItem.Click
        ToolStripButton6_Click(Me, Nothing)
    End Sub

    Private Sub ПоПравомуКраюToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПоПравомуКраюToolStripMenuItem.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ВыбратьЦветToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВыбратьЦветToolStripMenuItem.Click
        ToolStripButton4_Click(Me, Nothing)
    End Sub

    Private Sub КопироватьToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        MsgRich.Copy()
    End Sub

    Private Sub ВставитьToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        MsgRich.Paste()
    End Sub

    Private Sub ВырезатьToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        MsgRich.Cut()
    End Sub

    Sub New()

        ' This call receives the form before InitializeComponent has created its controls.
        SLC.ReadTranslation(Me)
        InitializeComponent()

    End Sub

    Private Sub Fsize_Click(sender As Object, e As EventArgs) Handles Fsize.Click

    End Sub
    ''' <summary>
    ''' Each font-list item is drawn in its own typeface, at the size of the combo box's font, which
    ''' is read late-bound through sender.
    ''' </summary>
    Private Sub FontsBOX_DrawItem(sender As Object, e As DrawItemEventArgs) Handles FontsBOX.DrawItem
        Dim SClr As Color = System.Drawing.Color.Black

        Dim Fsz As Single = CSng(sender.font.size)
        Dim SFnt As Font

        e.DrawBackground()
        Dim rct As Rectangle = New Rectangle(2, e.Bounds.Top + 2, e.Bounds.Height, e.Bounds.Height - 4)
        Try
            ' Some families have no Regular style and throw here. Bold is tried next, and if that
            ' also fails, the form's own font name in Bold is used.
            SFnt = New Font(MyFonts.Item(e.Index), Fsz, FontStyle.Regular)


        Catch ex As Exception
            Try
                SFnt = New Font(MyFonts.Item(e.Index), Fsz, FontStyle.Bold)
            Catch ex22 As Exception
                SFnt = New Font(Font.Name, Fsz, FontStyle.Bold)
            End Try
        End Try


        e.Graphics.DrawString(MyFonts.Item(e.Index), SFnt, Brushes.Black, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
        ' A new Font is created for every item on every paint, so it is disposed straight after
        ' drawing.
        SFnt.Dispose()

        e.DrawFocusRectangle()
    End Sub

    Private Sub FontsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FontsBOX.SelectedIndexChanged
        On Error Resume Next
        ' The box's own font switches to the chosen family so the box shows its text in that
        ' typeface. This also happens while the timer is syncing the boxes.
        FontsBOX.Font = New Font(FontsBOX.SelectedItem.ToString, FontsBOX.Font.Size)
        ' While the timer writes the caret's font into the boxes, leaving here stops that font
        ' from being applied back onto the selection.
        If SyncingBoxes Then Exit Sub
        ' New Font(name, size) uses the regular style, so choosing a family also clears bold,
        ' italic and the other flags on the selection.
        MsgRich.SelectionFont = New Font(FontsBOX.Text, Fsize.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
    End Sub

    Private Sub ToolStripButton10_Click(sender As Object, e As EventArgs) Handles ToolStripButton10.Click
        InsertPictureToRich(MsgRich)
    End Sub
    Private MyFonts As New List(Of String)
    ''' <summary>
    ''' This is the caret position the timer last acted on, and the boxes are refreshed only when it
    ''' changes.
    ''' </summary>
    Dim PrevTextPos As Integer = 0
    Dim SyncingBoxes As Boolean
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' For example, a caret that moves from 5 to 9 refreshes the boxes once, and later ticks at
        ' 9 do nothing until it moves again.
        Dim CurrTextPos As Integer = MsgRich.SelectionStart
        If CurrTextPos <> PrevTextPos Then
            PrevTextPos = CurrTextPos
            SyncingBoxes = True
            ' On a mixed-font selection SelectionFont is Nothing and these two lines fail. On
            ' Error Resume Next goes on to the next line, so SyncingBoxes is still reset.
            Fsize.Text = MsgRich.SelectionFont.Size
            FontsBOX.Text = MsgRich.SelectionFont.Name
            SyncingBoxes = False
        End If
    End Sub


End Class
End Namespace
