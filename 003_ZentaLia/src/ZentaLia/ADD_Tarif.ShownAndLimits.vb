' Sets up a form for editing a tariff. The constructor fills the Telnet and script lists and
' clears toolbar tooltips. Key and text handlers send each field through shared numeric checks. On
' Shown, the form loads speeds, burst, priority, time billing and two DHCP pool choices from the
' tariff found by ParentTarifGUID, or uses defaults when none is found. On each activation it
' recolours the limit buttons to show which limits are active. Day and month traffic limits are
' edited in the DL and ML dialogs, which live as long as the form. Their controls' Tags keep the
' last confirmed values, and each dialog's own Tag records whether it was confirmed.
' ParentTarifGUID, NameText.Tag and MyGroup are read during Shown and Activated, so they only take
' effect if set before the form is displayed.
Imports System.Data.OleDb
Imports System.Threading
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Of these fields, only MyGroup, ParentTarifGUID and UseFakeLimits are read here. MyGroup
    ''' selects the tariff whose linked-tik state decides TikPanel's visibility. A ParentTarifGUID
    ''' of 0 means no source tariff and is replaced with a random value in Shown. UseFakeLimits only
    ''' affects Button7's colour.
    ''' </summary>
    Public LinkedGroups As List(Of String) = New List(Of String), LinkedCashiers As New List(Of Long), MyGroup As String = "", ParentTarifGUID As Long = 0, UseFakeLimits As Boolean = False
    ''' <summary>
    ''' IPsList is virtual, so its row count is reset from this list's Count on every activation.
    ''' </summary>
    Public MyIPRanges As List(Of IPRange) = New List(Of IPRange)
    ''' <summary>
    ''' These dialogs are created once per form and reused, so the values typed into them and their
    ''' Tags survive between openings.
    ''' </summary>
    Public ML As MonthLims = New MonthLims, DL As DayPrior = New DayPrior
    Public NoShowTikSelect As Boolean = False
    Public LinkedTiks As List(Of Long) = New List(Of Long)
    Private ReadOnly Timer2 As New System.Windows.Forms.Timer

    Friend Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        components_ = components

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        SLC.ReadTranslation(Me)
        FillTelnetConnections(TelnetConnectionsList, "")
        FillScriptsLists(ScriptsList1, "", True)
        FillScriptsLists(ScriptsList2, "", True)
        ' From here to the end of the constructor, errors are skipped. The three fill calls above
        ' still raise errors normally.
        On Error Resume Next

        ' AutoToolTip is turned off so the button text is not used as a tooltip. The empty
        ' ToolTipText then leaves no tooltip at all.
        ToolStripButton1.AutoToolTip = False : ToolStripButton1.ToolTipText = String.Empty
        ToolStripButton2.AutoToolTip = False : ToolStripButton2.ToolTipText = String.Empty
        ToolStripButton3.AutoToolTip = False : ToolStripButton3.ToolTipText = String.Empty
        ToolStripButton4.AutoToolTip = False : ToolStripButton4.ToolTipText = String.Empty
        ToolStripButton5.AutoToolTip = False : ToolStripButton5.ToolTipText = String.Empty
        ToolStripButton6.AutoToolTip = False : ToolStripButton6.ToolTipText = String.Empty
    End Sub

    Private Sub CreditText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CreditText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    ''' <summary>
    ''' The credit field passes an upper bound of 0 and False as the second argument. The speed,
    ''' turbo and burst fields pass 32000 and True instead.
    ''' </summary>
    Private Sub CreditText_TextChanged(sender As Object, e As EventArgs) Handles CreditText.TextChanged
        CheckInt(sender, False, -32000, 0)
    End Sub

    Private Sub StartBal_KeyPress(sender As Object, e As KeyPressEventArgs) Handles StartBal.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DefaultBal_TextChanged(sender As Object, e As EventArgs) Handles StartBal.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub TurboLen_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TurboLen.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TurboLen_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboLen.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TurboProz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TurboProz.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TurboProz_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboProz.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TurboCost_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TurboCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TurboCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TurboPause_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TurboPause.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TurboPause_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboPause.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TurboEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles TurboEnabled.CheckedChanged
        TurboPanel.Enabled = TurboEnabled.Checked
    End Sub

    Private Sub CreditProz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CreditProz.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreditProz.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub

    ''' <summary>
    ''' Index 2 widens the combo, shows the date panel and enables AlwaysFullPay. Index 3 widens it
    ''' and shows the period panel instead. Any index below 2 hides both panels and shrinks the
    ''' combo to PayTime's width. Index 2 matches neither branch of the second If, so the first
    ''' block's settings stand.
    ''' </summary>
    Private Sub DayOrMonth_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DayOrMonth.SelectedIndexChanged

        ' A non-numeric term is replaced with 0 first, so Int() on the next line cannot fail. For
        ' example, an empty term becomes 0, and selecting index 3 then raises it to 30, while "45"
        ' stays unchanged.
        If IsNumeric(ChangeTarifTerms2.Text) = False Then ChangeTarifTerms2.Text = 0
        If DayOrMonth.SelectedIndex = 3 And Int(ChangeTarifTerms2.Text) < 30 Then : ChangeTarifTerms2.Text = 30 : End If

        ' PartPay is enabled for indexes 2 and above and disabled for 0 and 1.
        PartPay.Enabled = (DayOrMonth.SelectedIndex >= 2)
        If DayOrMonth.SelectedIndex = 2 Then

            DayOrMonth.Width = 255
            DatePanel.Visible = True
            AlwaysFullPay.Enabled = True
            PeriodPanel.Visible = False
        ElseIf DayOrMonth.SelectedIndex < 2 Then
            DatePanel.Visible = False
            DayOrMonth.Width = PayTime.Width
            AlwaysFullPay.Enabled = False
        End If
        If DayOrMonth.SelectedIndex = 3 Then
            DayOrMonth.Width = 255
            PeriodPanel.Visible = True
            AlwaysFullPay.Enabled = False
            DatePanel.Visible = False
        ElseIf DayOrMonth.SelectedIndex < 2 Then
            PeriodPanel.Visible = False
            DayOrMonth.Width = PayTime.Width
            AlwaysFullPay.Enabled = False
        End If
    End Sub

    Private Sub DelayedFeeLen_TextChanged(sender As Object, e As EventArgs)
        CheckInt(sender, False, -32000, 0)
    End Sub

    Private Sub DelayedFeeAddMoney_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DelayedFeeAddMoney.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DelayedFeeAddMoney_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeAddMoney.TextChanged
        CheckInt(sender, False, -32000, 0)
    End Sub

    Private Sub DelayedFeeAddDays_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DelayedFeeAddDays.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DelayedFeeAddDays_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeAddDays.TextChanged
        CheckInt(sender, False, -32000, 0)
    End Sub

    Private Sub DelayedFeeLen_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DelayedFeeLen.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DelayedFeeLen_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeLen.TextChanged
        ' This handler passes an upper bound of 1, unlike the other delayed-fee fields, which pass
        ' 0.
        CheckInt(sender, False, -32000, 1)
    End Sub

    Private Sub ДобавитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьИнтервалToolStripMenuItem.Click
        AddTimeSpan(TimeList, False)
    End Sub

    ''' <summary>
    ''' Items are removed from the last selected index down to the first, so removing one does not
    ''' shift the indexes still to be visited.
    ''' </summary>
    Private Sub УдалитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИнтервалToolStripMenuItem.Click
        On Error Resume Next
        For Index = TimeList.SelectedItems.Count - 1 To 0 Step -1
            TimeList.SelectedItems(Index).Remove()
        Next

    End Sub

    Private Sub ОграниченияСкоростиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОграниченияСкоростиToolStripMenuItem.Click
        EditTimeSpan(TimeList, False)
    End Sub

    ''' <summary>
    ''' Opens the day-limit dialog. While DL.Tag is 0 (never confirmed, or last cancelled), the
    ''' fields are reset before showing. They come from the stored tariff on first use, or from the
    ''' last confirmed values afterwards. When DL.Tag is 1, the dialog opens with its current
    ''' contents.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        Try
            ' On the first click the Tag is Nothing; treating that as 0 lets the comparison below
            ' work.
            If IsNothing(DL.Tag) Then DL.Tag = 0

            If DL.Tag = 0 Then
                ' An empty day-limit field means the dialog was never filled. The values then come
                ' from the tariff named by NameText.Tag, or from defaults if no such tariff is
                ' found.
                If DL.DayLimText.Text = "" Then

                    If IsNothing(NameText.Tag) Then NameText.Tag = ""

                    Dim TarifInfo = FindTarifIndex(NameText.Tag, False, Nothing)
                    Dim vals(6) As String
                    If IsNothing(TarifInfo) Then
                        ' The defaults are all zero except the minimum priority of "1" and
                        ' BlockOnZero False. The literal replaces the declared array, so vals ends
                        ' up with eight entries and index 7 is valid.
                        vals = {"0", "0", "0", "0", "0", "0", "1", CStr(False)}
                    Else
                        vals = {CStr(TarifInfo.DayTrafLimits.MaxDayTraffic), CStr(TarifInfo.DayTrafLimits.StepRx), CStr(TarifInfo.DayTrafLimits.StepTx), CStr(TarifInfo.DayTrafLimits.StepPriority), CStr(TarifInfo.DayTrafLimits.MinStepedRx), CStr(TarifInfo.DayTrafLimits.MinStepedTx), CStr(TarifInfo.DayTrafLimits.MinStepedPriority), CStr(TarifInfo.DayTrafLimits.BlockOnZero)}
                    End If
                    ' Text and Tag are set together, so a later cancel can restore exactly these
                    ' values. The string "False" or "True" is converted back to Boolean for the
                    ' checkbox.
                    DL.DayLimText.Text = vals(0) : DL.DayLimText.Tag = vals(0) : DL.RxText.Text = vals(1) : DL.RxText.Tag = vals(1) : DL.TxText.Text = vals(2) : DL.TxText.Tag = vals(2) : DL.PriorityText.Text = vals(3) : DL.PriorityText.Tag = vals(3) : DL.MinRx.Text = vals(4) : DL.MinRx.Tag = vals(4) : DL.MinTx.Text = vals(5) : DL.MinTx.Tag = vals(5) : DL.MinPriority.Text = vals(6) : DL.MinPriority.Tag = vals(6) : DL.BlockOnZero.Checked = vals(7) : DL.BlockOnZero.Tag = vals(7)
                Else
                    ' Returns the fields to the last confirmed values, discarding anything typed
                    ' before a cancel.
                    DL.DayLimText.Text = DL.DayLimText.Tag : DL.RxText.Text = DL.RxText.Tag : DL.TxText.Text = DL.TxText.Tag : DL.PriorityText.Text = DL.PriorityText.Tag : DL.MinRx.Text = DL.MinRx.Tag : DL.MinTx.Text = DL.MinTx.Tag : DL.MinPriority.Text = DL.MinPriority.Tag : DL.BlockOnZero.Checked = DL.BlockOnZero.Tag
                End If
            End If
            DL.DayLimText.Select()
            If DL.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' On OK the current texts become the new confirmed values in the Tags, and DL.Tag
                ' = 1 keeps them as they are on the next opening.
                DL.DayLimText.Tag = DL.DayLimText.Text : DL.RxText.Tag = DL.RxText.Text : DL.TxText.Tag = DL.TxText.Text : DL.PriorityText.Tag = DL.PriorityText.Text : DL.MinRx.Tag = DL.MinRx.Text : DL.MinTx.Tag = DL.MinTx.Text : DL.MinPriority.Tag = DL.MinPriority.Text : DL.BlockOnZero.Tag = DL.BlockOnZero.Checked
                DL.Tag = 1
            Else : DL.Tag = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Button6_Click, for the month-limit dialog ML. It has one extra setting,
    ''' resetting traffic on the first day of the month.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            If IsNothing(ML.Tag) Then ML.Tag = 0
            If ML.Tag = 0 Then
                If ML.MonthLimText.Text = "" Then


                    If IsNothing(NameText.Tag) Then NameText.Tag = ""

                    Dim TarifInfo = FindTarifIndex(NameText.Tag, False, Nothing)
                    Dim vals(6) As String
                    If IsNothing(TarifInfo) Then
                        ' Nine defaults: index 7 turns the month reset off and index 8 turns
                        ' BlockOnZero off. Both strings convert to False for the checkboxes.
                        vals = {"0", "0", "0", "0", "0", "0", "1", "False", CStr(False)}
                    Else
                        vals = {CStr(TarifInfo.MonthTrafLimits.MaxMonthTraffic), CStr(TarifInfo.MonthTrafLimits.StepRx), CStr(TarifInfo.MonthTrafLimits.StepTx), CStr(TarifInfo.MonthTrafLimits.StepPriority), CStr(TarifInfo.MonthTrafLimits.MinStepedRx), CStr(TarifInfo.MonthTrafLimits.MinStepedTx), CStr(TarifInfo.MonthTrafLimits.MinStepedPriority), CStr(TarifInfo.MonthTrafLimits.ResetTrafficOn1stDayInMonth), CStr(TarifInfo.MonthTrafLimits.BlockOnZero)}
                    End If
                    ML.MonthLimText.Text = vals(0) : ML.MonthLimText.Tag = vals(0) : ML.RxText.Text = vals(1) : ML.RxText.Tag = vals(1) : ML.TxText.Text = vals(2) : ML.TxText.Tag = vals(2) : ML.PriorityText.Text = vals(3) : ML.PriorityText.Tag = vals(3) : ML.MinRx.Text = vals(4) : ML.MinRx.Tag = vals(4) : ML.MinTx.Text = vals(5) : ML.MinTx.Tag = vals(5) : ML.MinPriority.Text = vals(6) : ML.MinPriority.Tag = vals(6) : ML.ResetTrafficoOn1st.Checked = vals(7) : ML.ResetTrafficoOn1st.Tag = vals(7) : ML.BlockOnZero.Checked = vals(8) : ML.BlockOnZero.Tag = vals(8)
                Else
                    ML.MonthLimText.Text = ML.MonthLimText.Tag : ML.RxText.Text = ML.RxText.Tag : ML.TxText.Text = ML.TxText.Tag : ML.PriorityText.Text = ML.PriorityText.Tag : ML.MinRx.Text = ML.MinRx.Tag : ML.MinTx.Text = ML.MinTx.Tag : ML.MinPriority.Text = ML.MinPriority.Tag : ML.ResetTrafficoOn1st.Checked = ML.ResetTrafficoOn1st.Tag : ML.BlockOnZero.Checked = ML.BlockOnZero.Tag
                End If
            End If
            ML.MonthLimText.Select()
            If ML.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The confirmed checkbox states are stored as Booleans in the Tags. The restore
                ' step at the top reads them back the same way.
                ML.MonthLimText.Tag = ML.MonthLimText.Text : ML.RxText.Tag = ML.RxText.Text : ML.TxText.Tag = ML.TxText.Text : ML.PriorityText.Tag = ML.PriorityText.Text : ML.MinRx.Tag = ML.MinRx.Text : ML.MinTx.Tag = ML.MinTx.Text : ML.MinPriority.Tag = ML.MinPriority.Text : ML.ResetTrafficoOn1st.Tag = ML.ResetTrafficoOn1st.Checked : ML.BlockOnZero.Tag = ML.BlockOnZero.Checked
                ML.Tag = 1
            Else : ML.Tag = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs each time the form becomes active, including when focus returns after the DL or ML
    ''' dialog closes. That keeps the button colours in step with the limits just edited.
    ''' </summary>
    Private Sub ADDGRP_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        On Error Resume Next
        CurrLBL.Text = MyParams.CurrencyName
        ' TikPanel is only shown when the MyGroup tariff has no linked tik. If that tariff is not
        ' found, the panel keeps its current visibility.
        Dim TmpR = FindTarifIndex(MyGroup, False, Nothing)
        If Not IsNothing(TmpR) Then
            TikPanel.Visible = TmpR.FindLinkedTikIndex < 0
        End If
        IPsList.VirtualListSize = MyIPRanges.Count
        If IsNothing(NameText.Tag) Then NameText.Tag = ""
        Dim CurrentTarif = FindTarifIndex(NameText.Tag, False, Nothing)

        If Not IsNothing(CurrentTarif) Then
            Dim DetLim As Integer = 0, MonLim As Integer = 0
            ' An empty dialog field falls back to the stored tariff's limit. For example, an empty
            ' field with a stored 500 gives 500, which is positive, so Button6 is highlighted. A
            ' typed "0" gives ButtonFace. If the text fails to convert, the line is skipped and
            ' the value stays 0.
            DetLim = If(DL.DayLimText.Text.Length = 0, CurrentTarif.DayTrafLimits.MaxDayTraffic, DL.DayLimText.Text)
            MonLim = If(ML.MonthLimText.Text.Length = 0, CurrentTarif.MonthTrafLimits.MaxMonthTraffic, ML.MonthLimText.Text)
            Button6.BackColor = If(DetLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            Button5.BackColor = If(MonLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            Button7.BackColor = If(UseFakeLimits, SystemColors.Info, SystemColors.ButtonFace)

        Else
            Dim DetLim As Integer = 0, MonLim As Integer = 0
            ' With no stored tariff, an empty field counts as 0, so the button stays plain until a
            ' positive limit is confirmed.
            DetLim = If(DL.DayLimText.Text.Length = 0, 0, DL.DayLimText.Text)
            MonLim = If(ML.MonthLimText.Text.Length = 0, 0, ML.MonthLimText.Text)
            Button6.BackColor = If(DetLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            Button5.BackColor = If(MonLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            Button7.BackColor = If(UseFakeLimits, SystemColors.Info, SystemColors.ButtonFace)
        End If

        ' The tariff-change panel is shown only when users cannot change the tariff themselves.
        ChangeTarifPanel.Visible = Not MyParams.UserCanChangeTarif

    End Sub

    Private Sub ADDGRP_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        On Error Resume Next
        EnableDoubleBuffer(IPsList)
        SelectCashiers.Visible = (MyParams.CashiersList.Count > 0)
        ' When the form's Tag is 0 the interface list is emptied. With no items left, the
        ' selection stays at -1.
        If Me.Tag = 0 Then
            DHCPinInterface.Items.Clear()
            If DHCPinInterface.SelectedIndex = -1 Then
                If DHCPinInterface.Items.Count > 0 Then DHCPinInterface.SelectedIndex = 0
            End If
        End If
        Dim TarifInfo As TarifInfo = FindTarifIndexFromGUID(ParentTarifGUID)
        If Not IsNothing(TarifInfo) Then


            RxText.Text = TarifInfo.TopRx : TxText.Text = TarifInfo.TopTx : PriorityBOX.Text = TarifInfo.Priority
            TimeCheck.Checked = TarifInfo.UseTimeBilling : BurstProz.Text = TarifInfo.BurstProz : BurstTime.Text = TarifInfo.BurstTime

            LimitsOnOFF.Checked = TarifInfo.LimitsOnOFF

            ' A priority of 0 is replaced by 8 on the looked-up tariff object itself. The next
            ' line then overwrites the box with the corrected value shown before.
            If TarifInfo.Priority = 0 Then TarifInfo.Priority = 8

            PriorityBOX.Text = TarifInfo.Priority


            ' Copies the tariff's time-billing entries into TimeList.
            BillingCore.FillTimeBilling(TarifInfo.TimeBilling.TimeBillingData, TimeList)
        Else
            RxText.Text = 0 : TxText.Text = 0 : TimeCheck.Checked = False : BurstProz.Text = 0 : BurstTime.Text = 0 : PriorityBOX.Text = 8
            LimitsOnOFF.Checked = False
        End If
        CurrencyLBL0.Text = MyParams.CurrencyName
        CurrencyLBL1.Text = MyParams.CurrencyName
        CurrencyLBL2.Text = MyParams.CurrencyName
        CurrencyLBL3.Text = MyParams.CurrencyName
        CurrencyLBL4.Text = MyParams.CurrencyName
        CurrencyLBL5.Text = MyParams.CurrencyName

        NameText.Select()
        ' Shows how many users FindUSRsIndexFromTarif returns for the tariff name in NameText.
        UsersCount.Text = FindUSRsIndexFromTarif(NameText.Text, -1).Count
        If PayOptions.SelectedIndex = -1 Then PayOptions.SelectedIndex = 0
        Dim PoolLinkToSetIndex As Long = 0
        If Not IsNothing(TarifInfo) Then PoolLinkToSetIndex = TarifInfo.LinkedPoolGUID
        Dim SelectPoolIndex As Integer = -1
        PoolCombo.Items.Clear()
        ' The leading empty entry stands for no pool. If no pool GUID matches, the selection is
        ' -1. For example, with pools A (GUID 5) and B (GUID 9) and a link of 9, the items are "",
        ' A, B and index 2 is selected.
        PoolCombo.Items.Add("")

        For Each Pool As DHCPpool In MyParams.DHCPPools
            PoolCombo.Items.Add(Pool.Name)
            If PoolLinkToSetIndex = Pool.GUID Then
                SelectPoolIndex = PoolCombo.Items.Count - 1
            End If
        Next

        PoolCombo.SelectedIndex = SelectPoolIndex

        Dim PoolLinkToSetIndex2 As Long = 0
        If Not IsNothing(TarifInfo) Then PoolLinkToSetIndex2 = TarifInfo.LinkedPoolGUID2
        Dim SelectPoolIndex2 As Integer = -1
        PoolCombo2.Items.Clear()
        PoolCombo2.Items.Add("")

        For Each Pool As DHCPpool In MyParams.DHCPPools
            PoolCombo2.Items.Add(Pool.Name)
            If PoolLinkToSetIndex2 = Pool.GUID Then
                SelectPoolIndex2 = PoolCombo2.Items.Count - 1
            End If
        Next

        ' Same matching as the first pool combo, using the tariff's second pool link.
        PoolCombo2.SelectedIndex = SelectPoolIndex2

        CurrencuName.Text = MyParams.CurrencyName
        CurrencuName2.Text = MyParams.CurrencyName

        If ParentTarifGUID = 0 Then
            ' Builds a 14-character string of random digits and converts it to Long. Even
            ' 99,999,999,999,999 fits a Long, so the conversion cannot overflow.
            ParentTarifGUID = GetRandomString(14, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        End If
        ' Runs last, after ParentTarifGUID has its final value.
        FillLinkedTiks()
    End Sub

    Private Sub RxText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles RxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub RxText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RxText.TextChanged
        Call CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TxText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TxText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxText.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub BurstProz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles BurstProz.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub BurstProz_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BurstProz.TextChanged
        Call CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub BurstTime_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BurstTime.TextChanged
        Call CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TimeCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeCheck.CheckedChanged
        ' The toolbar is disabled together with the time list, so intervals can only be added or
        ' removed while time billing is on.
        TimeList.Enabled = TimeCheck.Checked : ToolStrip1.Enabled = TimeCheck.Checked
    End Sub

    Private Sub TimeCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeCheck.Click
        ' Click fires after Checked has changed. So Checked = True here means time billing was
        ' just turned on, and an empty list opens the add-interval action at once.
        If (TimeCheck.Checked = True And TimeList.Items.Count = 0) Then ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub LimitsOnOFF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LimitsOnOFF.CheckedChanged
        ' All controls in LimitsBox follow the limits switch, including right after Shown sets it
        ' from the tariff.
        LimitsBox.Enabled = LimitsOnOFF.Checked
    End Sub
End Class

End Namespace
