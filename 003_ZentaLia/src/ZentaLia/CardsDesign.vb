Imports System.Windows.Forms


Namespace ZentaLia
Friend Class CardsDesign
    ''' <summary>
    ''' Grab offset of the mouse inside the dragged label, in that label's own coordinates, kept
    ''' from MouseDown through the drag.
    ''' </summary>
    Private StartX, StartY As Single
    ''' <summary>
    ''' Must be set before the form loads. Load reads the layout from MyPrintInfo and confirm writes
    ''' it back there.
    ''' </summary>
    Friend CFrm As ZentaLia.CardsFRM

    ''' <summary>
    ''' Late-bound on purpose: Tag, Font, ForeColor, Text and TabIndex are looked up at run time on
    ''' whichever label was last pressed.
    ''' </summary>
    Friend CurLabel As Object

    ''' <summary>
    ''' Locked is read again on every activation, so the dialog stays disabled for as long as it is
    ''' True.
    ''' </summary>
    Private Sub CardsDesign_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Enabled = Not Locked
    End Sub

    Private Sub CardsDesign_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Under Resume Next a failing step is skipped and loading goes on with the next one, so a
        ' bad field leaves that label at its designer setting.
        On Error Resume Next
        Dim H As Integer = GetSystemMetrics(4)
        Dim CH As Integer = GetSystemMetrics(33)

        Dim R As Integer = Width - ClientSize.Width

        ' H is the sum of the two metrics plus 2. Half of it is the lowest a label's top may sit
        ' above the card's bottom edge.
        H += CH + 2

        If System.IO.File.Exists(ConfPath & "\CardImg.dat") Then CheckImage(ConfPath & "\CardImg.dat", Me, True)

        ' Width adds the frame width R to the card width, e.g. 340 + 6 = 346. Height leaves 52
        ' extra pixels below the card.
        Size = New Point(MyParams.CardsConfig.CardWidth + R, _
        H + MyParams.CardsConfig.CardHeight + 52)

        With CFrm.MyPrintInfo
            ' Each stored point is clamped before it becomes a Location. X is limited to 0 ..
            ' CardWidth - label width, using the width the label has before the stored font and
            ' text are applied. Y is limited to 0 .. CardHeight - H / 2. That is a fractional
            ' limit rounded into the Integer field, e.g. CardHeight 200 and H 25 give 187.5,
            ' stored as 188.
            If .CardNPoint.X < 0 Then .CardNPoint.X = 0
            If .CardNPoint.Y < 0 Then .CardNPoint.Y = 0
            If .CardNPoint.X > MyParams.CardsConfig.CardWidth - CardN.Width Then .CardNPoint.X = MyParams.CardsConfig.CardWidth - CardN.Width
            If .CardNPoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .CardNPoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            CardN.Location = CFrm.MyPrintInfo.CardNPoint
            CardN.Font = CFrm.MyPrintInfo.CardNFont
            ' Tag carries the print flag for each label. The designer's "True" is replaced here by
            ' the stored value.
            CardN.Tag = CFrm.MyPrintInfo.CardNVisible
            CardN.ForeColor = CFrm.MyPrintInfo.CardNColor
            CardN.Text = CFrm.MyPrintInfo.CardNText

            If .NominalPoint.X < 0 Then .NominalPoint.X = 0
            If .NominalPoint.Y < 0 Then .NominalPoint.Y = 0
            If .NominalPoint.X > MyParams.CardsConfig.CardWidth - Nominal.Width Then .NominalPoint.X = MyParams.CardsConfig.CardWidth - Nominal.Width
            If .NominalPoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .NominalPoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            Nominal.Location = CFrm.MyPrintInfo.NominalPoint
            Nominal.Font = CFrm.MyPrintInfo.NominalFont
            Nominal.Tag = CFrm.MyPrintInfo.NominalVisible
            Nominal.ForeColor = CFrm.MyPrintInfo.NominalColor
            Nominal.Text = CFrm.MyPrintInfo.NominalText

            If .LoginPoint.X < 0 Then .LoginPoint.X = 0
            If .LoginPoint.Y < 0 Then .LoginPoint.Y = 0
            If .LoginPoint.X > MyParams.CardsConfig.CardWidth - Login.Width Then .LoginPoint.X = MyParams.CardsConfig.CardWidth - Login.Width
            If .LoginPoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .LoginPoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            Login.Location = CFrm.MyPrintInfo.LoginPoint
            Login.Font = CFrm.MyPrintInfo.LoginFont
            Login.Tag = CFrm.MyPrintInfo.LoginVisible
            Login.ForeColor = CFrm.MyPrintInfo.LoginColor
            Login.Text = CFrm.MyPrintInfo.LoginText

            If .PasswordPoint.X < 0 Then .PasswordPoint.X = 0
            If .PasswordPoint.Y < 0 Then .PasswordPoint.Y = 0
            If .PasswordPoint.X > MyParams.CardsConfig.CardWidth - Password.Width Then .PasswordPoint.X = MyParams.CardsConfig.CardWidth - Password.Width
            If .PasswordPoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .PasswordPoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            Password.Location = CFrm.MyPrintInfo.PasswordPoint
            Password.Font = CFrm.MyPrintInfo.PasswordFont
            Password.Tag = CFrm.MyPrintInfo.PasswordVisible
            Password.ForeColor = CFrm.MyPrintInfo.PasswordColor
            Password.Text = CFrm.MyPrintInfo.PasswordText

            If .TarifPoint.X < 0 Then .TarifPoint.X = 0
            If .TarifPoint.Y < 0 Then .TarifPoint.Y = 0
            If .TarifPoint.X > MyParams.CardsConfig.CardWidth - Tarif.Width Then .TarifPoint.X = MyParams.CardsConfig.CardWidth - Tarif.Width
            If .TarifPoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .TarifPoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            Tarif.Location = CFrm.MyPrintInfo.TarifPoint
            Tarif.Font = CFrm.MyPrintInfo.TarifFont
            Tarif.Tag = CFrm.MyPrintInfo.TarifVisible
            Tarif.ForeColor = CFrm.MyPrintInfo.TarifColor
            Tarif.Text = CFrm.MyPrintInfo.TarifText

            If .CardNValuePoint.X < 0 Then .CardNValuePoint.X = 0
            If .CardNValuePoint.Y < 0 Then .CardNValuePoint.Y = 0
            If .CardNValuePoint.X > MyParams.CardsConfig.CardWidth - CardNValue.Width Then .CardNValuePoint.X = MyParams.CardsConfig.CardWidth - CardNValue.Width
            If .CardNValuePoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .CardNValuePoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            ' Value labels keep their designer text. Only position, font, print flag and colour
            ' are restored and saved for them.
            CardNValue.Location = CFrm.MyPrintInfo.CardNValuePoint
            CardNValue.Font = CFrm.MyPrintInfo.CardNValueFont
            CardNValue.Tag = CFrm.MyPrintInfo.CardNValueVisible
            CardNValue.ForeColor = CFrm.MyPrintInfo.CardNValueColor

            If .NominalValuePoint.X < 0 Then .NominalValuePoint.X = 0
            If .NominalValuePoint.Y < 0 Then .NominalValuePoint.Y = 0
            If .NominalValuePoint.X > MyParams.CardsConfig.CardWidth - NominalValue.Width Then .NominalValuePoint.X = MyParams.CardsConfig.CardWidth - NominalValue.Width
            If .NominalValuePoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .NominalValuePoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            NominalValue.Location = CFrm.MyPrintInfo.NominalValuePoint
            NominalValue.Font = CFrm.MyPrintInfo.NominalValueFont
            NominalValue.Tag = CFrm.MyPrintInfo.NominalValueVisible
            NominalValue.ForeColor = CFrm.MyPrintInfo.NominalValueColor

            If .LoginValuePoint.X < 0 Then .LoginValuePoint.X = 0
            If .LoginValuePoint.Y < 0 Then .LoginValuePoint.Y = 0
            If .LoginValuePoint.X > MyParams.CardsConfig.CardWidth - LoginValue.Width Then .LoginValuePoint.X = MyParams.CardsConfig.CardWidth - LoginValue.Width
            If .LoginValuePoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .LoginValuePoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            LoginValue.Location = CFrm.MyPrintInfo.LoginValuePoint
            LoginValue.Font = CFrm.MyPrintInfo.LoginValueFont
            LoginValue.Tag = CFrm.MyPrintInfo.LoginValueVisible
            LoginValue.ForeColor = CFrm.MyPrintInfo.LoginValueColor

            If .PasswordValuePoint.X < 0 Then .PasswordValuePoint.X = 0
            If .PasswordValuePoint.Y < 0 Then .PasswordValuePoint.Y = 0
            If .PasswordValuePoint.X > MyParams.CardsConfig.CardWidth - PasswordValue.Width Then .PasswordValuePoint.X = MyParams.CardsConfig.CardWidth - PasswordValue.Width
            If .PasswordValuePoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .PasswordValuePoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            PasswordValue.Location = CFrm.MyPrintInfo.PasswordValuePoint
            PasswordValue.Font = CFrm.MyPrintInfo.PasswordValueFont
            PasswordValue.Tag = CFrm.MyPrintInfo.PasswordValueVisible
            PasswordValue.ForeColor = CFrm.MyPrintInfo.PasswordValueColor

            If .TarifValuePoint.X < 0 Then .TarifValuePoint.X = 0
            If .TarifValuePoint.Y < 0 Then .TarifValuePoint.Y = 0
            If .TarifValuePoint.X > MyParams.CardsConfig.CardWidth - TarifValue.Width Then .TarifValuePoint.X = MyParams.CardsConfig.CardWidth - TarifValue.Width
            If .TarifValuePoint.Y > MyParams.CardsConfig.CardHeight - H / 2 Then .TarifValuePoint.Y = MyParams.CardsConfig.CardHeight - H / 2

            TarifValue.Location = CFrm.MyPrintInfo.TarifValuePoint
            TarifValue.Font = CFrm.MyPrintInfo.TarifValueFont
            TarifValue.Tag = CFrm.MyPrintInfo.TarifValueVisible
            TarifValue.ForeColor = CFrm.MyPrintInfo.TarifValueColor

        End With
        EnableDoubleBuffer(Me)

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Under Resume Next a failing copy leaves that field unchanged, and the dialog still
        ' closes with OK.
        On Error Resume Next
        ' Clamped positions, fonts, print flags, colours and captions all go back into
        ' MyPrintInfo. Cancel copies nothing.
        CFrm.MyPrintInfo.CardNPoint = CardN.Location
        CFrm.MyPrintInfo.CardNFont = CardN.Font
        CFrm.MyPrintInfo.CardNVisible = CardN.Tag
        CFrm.MyPrintInfo.CardNColor = CardN.ForeColor
        CFrm.MyPrintInfo.CardNText = CardN.Text

        CFrm.MyPrintInfo.NominalPoint = Nominal.Location
        CFrm.MyPrintInfo.NominalFont = Nominal.Font
        CFrm.MyPrintInfo.NominalVisible = Nominal.Tag
        CFrm.MyPrintInfo.NominalColor = Nominal.ForeColor
        CFrm.MyPrintInfo.NominalText = Nominal.Text

        CFrm.MyPrintInfo.LoginPoint = Login.Location
        CFrm.MyPrintInfo.LoginFont = Login.Font
        CFrm.MyPrintInfo.LoginVisible = Login.Tag
        CFrm.MyPrintInfo.LoginColor = Login.ForeColor
        CFrm.MyPrintInfo.LoginText = Login.Text


        CFrm.MyPrintInfo.PasswordPoint = Password.Location
        CFrm.MyPrintInfo.PasswordFont = Password.Font
        CFrm.MyPrintInfo.PasswordVisible = Password.Tag
        CFrm.MyPrintInfo.PasswordColor = Password.ForeColor
        CFrm.MyPrintInfo.PasswordText = Password.Text

        CFrm.MyPrintInfo.TarifPoint = Tarif.Location
        CFrm.MyPrintInfo.TarifFont = Tarif.Font
        CFrm.MyPrintInfo.TarifVisible = Tarif.Tag
        CFrm.MyPrintInfo.TarifColor = Tarif.ForeColor
        CFrm.MyPrintInfo.TarifText = Tarif.Text

        CFrm.MyPrintInfo.CardNValuePoint = CardNValue.Location
        CFrm.MyPrintInfo.CardNValueFont = CardNValue.Font
        CFrm.MyPrintInfo.CardNValueVisible = CardNValue.Tag
        CFrm.MyPrintInfo.CardNValueColor = CardNValue.ForeColor

        CFrm.MyPrintInfo.NominalValuePoint = NominalValue.Location
        CFrm.MyPrintInfo.NominalValueFont = NominalValue.Font
        CFrm.MyPrintInfo.NominalValueVisible = NominalValue.Tag
        CFrm.MyPrintInfo.NominalValueColor = NominalValue.ForeColor

        CFrm.MyPrintInfo.LoginValuePoint = LoginValue.Location
        CFrm.MyPrintInfo.LoginValueFont = LoginValue.Font
        CFrm.MyPrintInfo.LoginValueVisible = LoginValue.Tag
        CFrm.MyPrintInfo.LoginValueColor = LoginValue.ForeColor

        CFrm.MyPrintInfo.PasswordValuePoint = PasswordValue.Location
        CFrm.MyPrintInfo.PasswordValueFont = PasswordValue.Font
        CFrm.MyPrintInfo.PasswordValueVisible = PasswordValue.Tag
        CFrm.MyPrintInfo.PasswordValueColor = PasswordValue.ForeColor

        CFrm.MyPrintInfo.TarifValuePoint = TarifValue.Location
        CFrm.MyPrintInfo.TarifValueFont = TarifValue.Font
        CFrm.MyPrintInfo.TarifValueVisible = TarifValue.Tag
        CFrm.MyPrintInfo.TarifValueColor = TarifValue.ForeColor
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles CardN.Click

    End Sub

    ''' <summary>
    ''' Every label's MouseDown ends here, including right-clicks. That sets CurLabel before the
    ''' context menu opens, and the menu items act on CurLabel.
    ''' </summary>
    Private Sub Label1_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles CardN.MouseDown
        CurLabel = sender
        StartX = e.X
        StartY = e.Y
        ' Index 0 puts the pressed label in front of the others, so it draws on top while dragged.
        Controls.SetChildIndex(sender, 0)
    End Sub

    ''' <summary>
    ''' Every label's MouseMove ends here. Only a left-button drag moves a label.
    ''' </summary>
    Private Sub Label1_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles CardN.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim H As Integer = GetSystemMetrics(4)
            Dim CH As Integer = GetSystemMetrics(33)
            H += CH + 2
            ' e is relative to the label, which moves with the mouse, so the shift is the distance
            ' from the grab point. Grabbed at X 10 with the mouse now at 14, the label moves 4
            ' pixels right.
            Dim PosPoint As New Point(sender.Location.X - (StartX - e.X), sender.Location.Y - (StartY - e.Y))

            ' Same bounds as in Load, so a label can't be dragged off the card.
            If PosPoint.X < 0 Then PosPoint.X = 0
            If PosPoint.Y < 0 Then PosPoint.Y = 0
            If PosPoint.X > MyParams.CardsConfig.CardWidth - sender.width Then PosPoint.X = MyParams.CardsConfig.CardWidth - sender.width
            ' The test uses integer halving and the assignment uses fractional halving. With H 25
            ' the test limit is CardHeight - 12, and the assigned value is CardHeight - 12.5
            ' rounded to an Integer.
            If PosPoint.Y > MyParams.CardsConfig.CardHeight - H \ 2 Then PosPoint.Y = MyParams.CardsConfig.CardHeight - H / 2
            sender.Location = PosPoint
        End If
    End Sub

    Private Sub Nominal_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Nominal.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub Login_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Login.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub Password_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Password.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub Tarif_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Tarif.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub Tarif_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Tarif.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub Password_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Password.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub Login_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Login.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub Nominal_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Nominal.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' The check mark mirrors the label's print flag. The Text item is enabled only for a label
    ''' whose TabIndex is 0.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ВыводитьНаПечатьToolStripMenuItem.Checked = CurLabel.tag
        ТекстToolStripMenuItem.Enabled = CurLabel.tabindex = 0
    End Sub

    ''' <summary>
    ''' The menu does not toggle the check itself, so it is flipped here and then copied into the
    ''' label's Tag.
    ''' </summary>
    Private Sub ВыводитьНаПечатьToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ВыводитьНаПечатьToolStripMenuItem.Click
        ВыводитьНаПечатьToolStripMenuItem.Checked = Not ВыводитьНаПечатьToolStripMenuItem.Checked
        CurLabel.Tag = ВыводитьНаПечатьToolStripMenuItem.Checked
        ' Toggling replaces any colour picked earlier with black or dark grey, and that colour is
        ' what confirm saves.
        CurLabel.ForeColor = If(sender.checked, Color.Black, Color.DarkGray)
    End Sub

    Private Sub ШрифтToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ШрифтToolStripMenuItem.Click
        Dim FD As New FontDialog
        FD.Font = CurLabel.font

        ' The label's font changes only on OK.
        If FD.ShowDialog = System.Windows.Forms.DialogResult.OK Then CurLabel.Font = FD.Font
        FD.Dispose()
    End Sub

    Private Sub CardsDesign_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Width and height are reduced by 1 because the rectangle's right and bottom edges are
        ' drawn one pixel past its size. The border then ends exactly at CardWidth by CardHeight.
        e.Graphics.DrawRectangle(Pens.Black, _
                                 New Rectangle(New Point(0, 0), _
                                               New Size(MyParams.CardsConfig.CardWidth - 1, _
                                                        MyParams.CardsConfig.CardHeight - 1)))

        ' Fills everything from CardHeight down with the form colour, so any background image
        ' shows only inside the card area.
        Using B As New SolidBrush(Me.BackColor)
        e.Graphics.FillRectangle(B, _
                                 New Rectangle(New Size(0, _
                                                        MyParams.CardsConfig.CardHeight), _
                                               New Size(MyParams.CardsConfig.CardWidth, _
                                                        MyParams.CardsConfig.CardHeight * 2)))
        End Using

    End Sub

    Private Sub ЦветToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ЦветToolStripMenuItem.Click
        Dim CD As New ColorDialog
        CD.FullOpen = True
        ' The custom colours are shared through MyParams, so colours added in one dialog appear in
        ' the next. They are stored only on OK.
        CD.CustomColors = MyParams.CustomColors
        CD.Color = CurLabel.forecolor

        If CD.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            MyParams.CustomColors = CD.CustomColors
            CurLabel.ForeColor = CD.Color
        End If
    End Sub

    Private Sub CardNValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CardNValue.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub NominalValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NominalValue.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub LoginValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles LoginValue.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub PasswordValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PasswordValue.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub TarifValue_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub TarifValue_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub PasswordValue_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PasswordValue.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub LoginValue_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles LoginValue.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub NominalValue_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NominalValue.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub CardNValue_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CardNValue.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    Private Sub Label1_MouseDown1(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TarifValue.MouseDown
        Label1_MouseDown(sender, e)
    End Sub

    Private Sub Label1_MouseMove1(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TarifValue.MouseMove
        Label1_MouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel as well, so an empty answer keeps the current
    ''' caption.
    ''' </summary>
    Private Sub ТекстToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ТекстToolStripMenuItem.Click
        Dim Str As String = InputBox(Strings(588), , CurLabel.text)
        ' A caption can't be set to empty text from here.
        If Str.Length > 0 Then CurLabel.text = Str
    End Sub

    Public Sub New()

        SLC.ReadTranslation(Me)

        InitializeComponent()
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs)

        On Error Resume Next
        If IsDisposed Then Return

        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button4_Click(Me, Nothing)
            End If
        End If

    End Sub

End Class
End Namespace
