' Creates or edits one entry in MyParams.SMSCards, the stored list of SMS-sending channels. Each
' entry is either a provider account or a USB modem tied to one of the configured connections.
' Me.Tag selects the mode. With 0, a new card is appended and the form does not close itself. With
' any other value, the card whose earlier name is held in NameText.Tag is replaced, the caller's
' virtual ListView in BackLink is refreshed, and the form closes. CardType_SelectedIndexChanged
' sets CardName, which the save turns into the card's type, and Timer2 lets Ctrl+Enter trigger the
' same save as Button1.
Namespace ZentaLia
Friend Class AddSMSCard
    ''' <summary>
    ''' Set only in CardType_SelectedIndexChanged and passed to GetSMSCardEnumFromName on save, so
    ''' every value assigned there must be a name that function accepts.
    ''' </summary>
    Friend CardName As String = ""
    ''' <summary>
    ''' Used only on the edit path, so the caller must set it before an edit is saved.
    ''' </summary>
    Public BackLink As ListView
    ''' <summary>
    ''' Holds the designer's container; the constructor assigns it after InitializeComponent has
    ''' created it.
    ''' </summary>
    Friend components_ As System.ComponentModel.IContainer
    ''' <summary>
    ''' Created here rather than by the designer; it is started in AddSMSCard_Load.
    ''' </summary>
    Friend WithEvents Timer2 As New System.Windows.Forms.Timer
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            If CardType.SelectedIndex = 4 Then
                If Tiks.Items.Count = 0 Then MsgBox(Strings(266), MsgBoxStyle.Exclamation) : Exit Sub
                NameText.Text = PORT.Text & " MODEM - " & Tiks.Text
            End If
            ' Type 5 is not tied to a connection, so its name comes from the port alone, e.g.
            ' "COM3 MODEM ".
            If CardType.SelectedIndex = 5 Then
                NameText.Text = PORT.Text & " MODEM "
            End If

            ' FindTikIndex looks up the "IP:Port" text that FillTiks produced; if nothing matches,
            ' the card is saved with TikGuId 0.
            Dim TikGuId As Int64 = 0
            Dim tikind = FindTikIndex(Tiks.Text, -1, True)
            If tikind > -1 Then
                TikGuId = MyParams.ConnectParams(tikind).GUID
            End If


            If Me.Tag = 0 Then
                ' A card counts as a duplicate when both its name and its login match an existing
                ' card; the save is then refused.
                If FindSMSCardIndex(NameText.Text, LoginText.Text) > -1 Then
                    MsgBox(Strings(6))
                    Exit Sub
                End If
                ' An empty ModemChannel becomes -1; non-numeric text makes CInt throw, which the
                ' Catch sends to the log without saving. A new card is built with 0 where the edit
                ' path passes the old GUID, and False where it passes IsDefault.
                Dim mCard As New SMSCardsInfo(NameText.Text, LoginText.Text, 0, GetSMSCardEnumFromName(CardName), PassText.Text, TikGuId, PORT.Text, PassText2.Text, 0, False, CInt(If(ModemChannel.Text.Length > 0, ModemChannel.Text, -1)), False, New List(Of SMSCardsInfo.HTTP_Header_Info), "", "")
                ' Only the very first card added becomes active; later cards start inactive.
                mCard.Active = MyParams.SMSCards.Count = 0
                mCard.PinCode = PinCode.Text
                mCard.POST_Query = POST_Query.Text
                MyParams.SMSCards.Add(mCard)

                ' UsrLbl stays visible until Timer1's first tick hides it again.
                UsrLbl.Visible = True
                Timer1.Enabled = True
            Else
                ' NameText.Tag holds the name the card had when editing began, so the lookup still
                ' succeeds after the name has been changed.
                Dim indx = FindSMSCardIndex(NameText.Tag, "")
                If indx > -1 Then
                    ' Active, GUID and IsDefault are read before the entry is replaced, because
                    ' the fresh SMSCardsInfo would otherwise lose them. Basic-auth and header
                    ' settings are copied straight from the old entry into the constructor call.
                    Dim buf1 = MyParams.SMSCards(indx).Active
                    Dim buf2 = MyParams.SMSCards(indx).GUID
                    Dim buf3 = MyParams.SMSCards(indx).IsDefault
                    MyParams.SMSCards(indx) = New SMSCardsInfo(NameText.Text, LoginText.Text, 0, GetSMSCardEnumFromName(CardName), PassText.Text, TikGuId, PORT.Text, PassText2.Text, buf2, buf3, CInt(If(ModemChannel.Text.Length > 0, ModemChannel.Text, -1)), MyParams.SMSCards(indx).UseBasicAuth, MyParams.SMSCards(indx).HTTP_Headers, MyParams.SMSCards(indx).HTTP_Basic_Login, MyParams.SMSCards(indx).HTTP_Basic_Password)
                    MyParams.SMSCards(indx).Active = buf1
                    MyParams.SMSCards(indx).PinCode = PinCode.Text
                    MyParams.SMSCards(indx).POST_Query = POST_Query.Text
                End If
                ' Runs even when no card matched; the list is simply resized and redrawn.
                BackLink.VirtualListSize = MyParams.SMSCards.Count
                BackLink.Refresh()
                Me.Close()
            End If
            ' Any exception above skips this line, leaving the result unset.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Acts as a one-shot: it disables itself on the first tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        UsrLbl.Visible = False
    End Sub

    ''' <summary>
    ''' The colour is reset to the good colour first, so the checks below start from a clean state.
    ''' Index 1 is validated as a phone number, and index 0 by CheckSMSCard with its text masked.
    ''' Other types get no check. The type handler also calls this directly with Nothing to reapply
    ''' these rules after a type change.
    ''' </summary>
    Private Sub LoginText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoginText.TextChanged
        LoginText.ForeColor = Good_Data_Color
        Select Case CardType.SelectedIndex
            Case 1
                CheckTel(LoginText, True)
                LoginText.PasswordChar = Nothing
            Case 0
                CheckSMSCard(LoginText)
                LoginText.PasswordChar = "*"c
            Case Else
                LoginText.PasswordChar = Nothing
        End Select
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' FillTiks must run after InitializeComponent, which creates Tiks; the translation is applied
    ''' last.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
        components_ = components
        FillTiks()
        SLC.ReadTranslation(Me)
    End Sub

    Private Sub NameText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
        CheckCardName(sender)
    End Sub
    ''' <summary>
    ''' Item positions match ConnectParams indexes, and each item's text is "IP:Port".
    ''' </summary>
    Private Sub FillTiks()
        Tiks.Items.Clear()
        For i As Integer = 0 To MyParams.ConnectParams.Count - 1
            Tiks.Items.Add(MyParams.ConnectParams(i).IP & ":" & MyParams.ConnectParams(i).Port)
        Next
    End Sub

    ''' <summary>
    ''' Rechecked on every activation, so the form is disabled whenever Locked is set.
    ''' </summary>
    Private Sub AddSMSCard_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    ''' <summary>
    ''' On an empty PORT or Tiks list, setting SelectedIndex to 0 raises an error, which On Error
    ''' Resume Next steps over. Setting CardType to 0 fires its change handler, so the inputs are
    ''' laid out before first display.
    ''' </summary>
    Private Sub AddSMSCard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        If Me.Tag = 0 Then
            PORT.SelectedIndex = 0
            Tiks.SelectedIndex = 0
        End If
        If CardType.SelectedIndex = -1 Then CardType.SelectedIndex = 0
        Timer2.Interval = 10
        ' Clears any Enter press recorded before the form opened, so Timer2 does not save straight
        ' away.
        GlobalEnterDown = False
        Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' Each index sets CardName and shows or hides inputs. Indexes 4 and 5 toggle only the modem
    ''' panels and Panel1/Label6, leaving the login fields as the previous selection set them.
    ''' </summary>
    Private Sub CardType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CardType.SelectedIndexChanged
        On Error Resume Next
        Select Case CardType.SelectedIndex
            Case 0
                CardName = "smspilot.ru"
                LoginText.Visible = True
                PassText.Visible = False
                PassText2.Visible = False
                PassPanel.Visible = True
                POST_PANEL.Visible = False

                Label7.Visible = False
                Label2.Visible = False
                USBPanel.Visible = False
                LoginText_TextChanged(Me, Nothing)
                LoginText.CharacterCasing = CharacterCasing.Upper
                Label3.Text = Strings(267)
                Label2.Text = Strings(268)
                ' MaxLength is set only here (64) and in case 6 (1024); the other cases keep
                ' whatever was set last.
                LoginText.MaxLength = 64
                ToolTip1.SetToolTip(LoginText, Strings(269))
                ToolTip1.SetToolTip(PassText, "")
            Case 1
                CardName = "smsclub.mobi"
                LoginText.Visible = True
                PassText.Visible = True
                PassText2.Visible = False
                POST_PANEL.Visible = False
                Label2.Visible = True
                PassPanel.Visible = True
                Label7.Visible = False
                USBPanel.Visible = False
                LoginText_TextChanged(Me, Nothing)
                LoginText.CharacterCasing = CharacterCasing.Normal
                Label3.Text = Strings(270)
                Label2.Text = Strings(268)
                ToolTip1.SetToolTip(LoginText, Strings(272))
                ToolTip1.SetToolTip(PassText, "")
            Case 2
                CardName = "bulksms.md"
                LoginText.Visible = True
                PassText.Visible = True
                PassText2.Visible = False
                POST_PANEL.Visible = False
                PassPanel.Visible = True
                Label7.Visible = False
                USBPanel.Visible = False
                Label2.Visible = True
                LoginText_TextChanged(Me, Nothing)
                LoginText.CharacterCasing = CharacterCasing.Normal
                Label3.Text = Strings(271)
                Label2.Text = Strings(268)
                ToolTip1.SetToolTip(LoginText, Strings(273))
                ToolTip1.SetToolTip(PassText, Strings(274))
            Case 3
                CardName = "sms-mir.ru"
                LoginText.Visible = True
                PassText.Visible = True
                PassText2.Visible = True
                PassPanel.Visible = True
                POST_PANEL.Visible = False

                Label7.Visible = True
                USBPanel.Visible = False
                Label2.Visible = True
                LoginText_TextChanged(Me, Nothing)
                LoginText.CharacterCasing = CharacterCasing.Normal
                ToolTip1.SetToolTip(LoginText, Strings(275))
                Label3.Text = Strings(276)
                Label2.Text = Strings(267)
                Label7.Text = Strings(277)
                ToolTip1.SetToolTip(PassText, Strings(267))
                ToolTip1.SetToolTip(PassText2, Strings(277))
            Case 4
                CardName = "usbmodem"
                POST_PANEL.Visible = False
                USBPanel.Visible = True

                Panel1.Visible = True
                Label6.Visible = True
            Case 6
                CardName = "customapi"

                POST_PANEL.Visible = True
                LoginText.Visible = True
                PassText.Visible = False
                PassText2.Visible = False
                PassPanel.Visible = False

                Label7.Visible = False
                Label2.Visible = False
                USBPanel.Visible = False
                LoginText_TextChanged(Me, Nothing)
                LoginText.CharacterCasing = CharacterCasing.Normal
                LoginText.MaxLength = 1024
                Label3.Text = Strings(278)
                Label2.Text = Strings(268)
                ToolTip1.SetToolTip(LoginText, Strings(279))
                ToolTip1.SetToolTip(PassText, "")
            Case 5
                CardName = "usbmodem2"
                USBPanel.Visible = True
                Panel1.Visible = False
                Label6.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Asks for a test number, prefilled with the stored admin phone. Any reply under 4 characters
    ''' ends here, including Cancel, which returns an empty string.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error Resume Next
        Dim ftb As String = InputBox(Strings(280), , MyParams.AdminsTel)
        If ftb.Length < 4 Then Exit Sub
        Dim tb As New TextBox
        tb.Text = ftb
        CheckMobileTel(tb.Text)
        ' The number is stored in AdminsTel before the validity check, so an invalid number is
        ' kept too.
        MyParams.AdminsTel = tb.Text
        ' The test message is sent only when the temporary TextBox's ForeColor equals
        ' Good_Data_Color; otherwise a message is shown instead.
        If tb.ForeColor.ToArgb = Good_Data_Color.ToArgb Then
            TestSMSCard(Me, ftb)
        Else
            MsgBox(Strings(284))
        End If
    End Sub

    ''' <summary>
    ''' Polled every 10 ms. It acts only when this window is in front and both Ctrl and Enter are
    ''' flagged. GlobalEnterDown is cleared before the save, so one key press saves once.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then : GlobalEnterDown = False : Button1_Click(Me, Nothing) : End If
        End If
    End Sub

    ''' <summary>
    ''' CheckMyInt2 filters each key press typed into the PIN box.
    ''' </summary>
    Private Sub PinCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PinCode.KeyPress
        CheckMyInt2(sender, e)
    End Sub

    Private Sub PinCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PinCode.TextChanged

    End Sub
End Class
End Namespace
