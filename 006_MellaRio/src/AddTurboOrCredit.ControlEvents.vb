''' <summary>
''' The extra-service window at work: the input checks of its boxes, the panels its switches turn
''' on, the tariffs and groups a service goes with, its scripts and its RADIUS attributes. The
''' window that opens it reads the service back from its boxes.
''' </summary>
Partial Class AddTurboOrCredit

    Friend Sub New()
        InitializeComponent()
        LinkedGUIDs = New List(Of Long)
        LinkedToTiks = New List(Of Long)
        ServicesToDisable = New List(Of Long)
        MyRootService2 = New List(Of Long)
        RADIUS_Attributes = New List(Of Settings.RADIUS_Attribute_Info)
    End Sub

#Region "Input checks"
    Private Sub Int_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AddBonusTrafficTx.KeyPress, CashFromDaysMin.KeyPress, FastReturn_NoFee_Size.KeyPress, MaxReservingDays.KeyPress, MinReservingDays.KeyPress, PartPayAfterDays.KeyPress, PaySize.KeyPress, PaysLimit.KeyPress, ReservingCost.KeyPress, SMSInformCost.KeyPress, SMSInformStartCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub Int_TextChanged(sender As Object, e As EventArgs) Handles AddBonusTrafficTx.TextChanged, MaxReservingDays.TextChanged, MinReservingDays.TextChanged, PartPayAfterDays.TextChanged, PaySize.TextChanged, PaysLimit.TextChanged, ReservingCost.TextChanged, SMSInformCost.TextChanged, SMSInformStartCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub CashFromDaysMin_TextChanged(sender As Object, e As EventArgs) Handles CashFromDaysMin.TextChanged
        CheckInt(sender, False, 0, 32000)
    End Sub

    ''' <summary>
    ''' The days of a promised payment returned without its fee are at most its length.
    ''' </summary>
    Private Sub FastReturn_NoFee_Size_TextChanged(sender As Object, e As EventArgs) Handles FastReturn_NoFee_Size.TextChanged
        Dim Len As String = DelayedFeeLen.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)
        If IsNumeric(Len) Then CheckInt(sender, False, CLng(Len), 1)
    End Sub

    ''' <summary>
    ''' The lists keep their choice when the mouse wheel turns over them.
    ''' </summary>
    Private Sub Lists_MouseWheel(sender As Object, e As MouseEventArgs) Handles ParentSMSCard.MouseWheel, ParentTelegramCard.MouseWheel, PayIfUserBlocked.MouseWheel, SMSInformPayAfterDay.MouseWheel, ScriptsList1.MouseWheel, ScriptsList2.MouseWheel
        StopComboScroll(Height, e)
    End Sub

    ''' <summary>
    ''' A list's whole choice stays readable in its tooltip, however narrow the list.
    ''' </summary>
    Private Sub Lists_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ParentSMSCard.SelectedIndexChanged, ParentTelegramCard.SelectedIndexChanged, PayIfUserBlocked.SelectedIndexChanged, ScriptsList1.SelectedIndexChanged, ScriptsList2.SelectedIndexChanged
        ToolTip1.SetToolTip(CType(sender, Control), CType(sender, Control).Text)
    End Sub
#End Region

#Region "Panels switched by their boxes"
    Private Sub AsTarifCost_CheckedChanged(sender As Object, e As EventArgs) Handles AsTarifCost.CheckedChanged
        MinBalPanel.Enabled = Not AsTarifCost.Checked
    End Sub

    Private Sub FastReturn_NoFee_CheckedChanged(sender As Object, e As EventArgs) Handles FastReturn_NoFee.CheckedChanged
        FastReturn_NoFee_Size.Enabled = FastReturn_NoFee.Checked
    End Sub

    Private Sub PartPayType2_CheckedChanged(sender As Object, e As EventArgs) Handles PartPayType2.CheckedChanged
        PartPayAfterDays.Enabled = PartPayType2.Checked
    End Sub

    Private Sub PaySizeFromTraffic_CheckedChanged(sender As Object, e As EventArgs) Handles PaySizeFromTraffic.CheckedChanged
        PaySizeFromTrafficPanel.Enabled = PaySizeFromTraffic.Checked
    End Sub

    Private Sub UseRADIUS_CheckedChanged(sender As Object, e As EventArgs) Handles UseRADIUS.CheckedChanged
        RADIUS_Box.Enabled = UseRADIUS.Checked
    End Sub

    Private Sub UseScript_CheckedChanged(sender As Object, e As EventArgs) Handles UseScript.CheckedChanged, UseScript6.CheckedChanged, UseTelnet6.CheckedChanged
        ScriptBox.Enabled = UseScript.Checked
        ScriptBox6.Enabled = UseScript6.Checked
        TelnetBox6.Enabled = UseTelnet6.Checked
    End Sub

    ''' <summary>
    ''' The client's own switch of a promised payment or of SMS informing: read when the service is
    ''' saved, nothing else on the window follows it (as the window's other switches).
    ''' </summary>
    Private Sub OnOff_CheckedChanged(sender As Object, e As EventArgs) Handles DelayedFeeOnOff.CheckedChanged, SMSInformOnOff.CheckedChanged
    End Sub

    ''' <summary>
    ''' A periodic service: the day of the fee is asked for a monthly one.
    ''' </summary>
    Private Sub DayOrMonth2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DayOrMonth2.SelectedIndexChanged
        Panel1.Visible = DayOrMonth2.SelectedIndex = 0 And Panel3.Visible
        PartFee.Enabled = PayAfterDay.SelectedIndex = 1 And DayOrMonth2.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' SMS informing paid periodically: its period, and the day of the fee for a monthly one.
    ''' </summary>
    Private Sub SMSInformPayAfterDay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SMSInformPayAfterDay.SelectedIndexChanged
        Panel4.Visible = SMSInformPayAfterDay.SelectedIndex = 1
        Panel5.Visible = DayOrMonth0.SelectedIndex = 0 And Panel4.Visible
    End Sub
#End Region

#Region "Tariffs, scripts, connections"
    Private Sub SMSTarifs_Click(sender As Object, e As EventArgs) Handles SMSTarifs.Click, SMSTarifs3.Click
        PickTarifsAndGroups(LinkedGUIDs, CType(sender, Control))
    End Sub

    Private Sub AddScript2_Click(sender As Object, e As EventArgs) Handles AddScript2.Click
        EditScripts(ScriptsList1, ScriptsList2)
    End Sub

    Private Sub Button17_Click(sender As Object, e As EventArgs) Handles Button17.Click
        EditScripts(ScriptsList6_1, ScriptsList6_2)
    End Sub

    ''' <summary>
    ''' The console edits no connections itself: the list is filled again from the server's list,
    ''' keeping its choice.
    ''' </summary>
    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        FillTelnetConnections(TelnetConnectionsList6, TelnetConnectionsList6.Text)
    End Sub

    Private Sub Label148_Click(sender As Object, e As EventArgs) Handles Label148.Click, Label153.Click
        MsgBox(Strings(237), MsgBoxStyle.Information)
    End Sub
#End Region

#Region "RADIUS attributes"
    Private Sub RADIUS_Attributes_List_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles RADIUS_Attributes_List.RetrieveVirtualItem
        e.Item = RadiusAttrItem(RADIUS_Attributes, e.ItemIndex)
    End Sub

    ''' <summary>
    ''' Add, edit and remove, from the tool strip or the list's menu.
    ''' </summary>
    Private Sub RadiusAttr_Click(sender As Object, e As EventArgs) Handles ToolStripButton10.Click, ToolStripMenuItem3.Click, ToolStripButton11.Click, ToolStripMenuItem4.Click, ToolStripButton12.Click, ToolStripMenuItem5.Click
        RadiusAttrCommand(RADIUS_Attributes, RADIUS_Attributes_List, Array.IndexOf({ToolStripButton10, ToolStripMenuItem3, ToolStripButton11, ToolStripMenuItem4, ToolStripButton12, ToolStripMenuItem5}, sender) \ 2)
    End Sub

    Private Sub RADIUS_Attributes_List_KeyDown(sender As Object, e As KeyEventArgs) Handles RADIUS_Attributes_List.KeyDown
        RadiusAttrKeys(RADIUS_Attributes, RADIUS_Attributes_List, e)
    End Sub

    Private Sub RADIUS_Attributes_List_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RADIUS_Attributes_List.SelectedIndexChanged, RADIUS_Attributes_List.KeyUp, ContextMenuStrip3.Opening
        RadiusAttrButtons(RADIUS_Attributes_List, ToolStripButton11, ToolStripButton12, ToolStripMenuItem4, ToolStripMenuItem5)
    End Sub
#End Region

End Class
