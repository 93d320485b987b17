' Adds, edits and removes the form's deny rules, tariffs, scripts and LAN lists, each kept in a
' MyParams collection and shown in a virtual ListView. Removals first ask for confirmation through
' GetYesOrNo, then walk the selection from last to first and reset VirtualListSize so the view
' matches the shortened collection. Add and edit open a dialog primed with captions, a BackLink to
' the list it refreshes and a Tag mode, 0 when adding and 1 when editing, with NowBlockedWindow
' set around the dialog's display or disposal. After a change, the SVCc object, when present, gets
' the resend flag for that kind of data.
Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    Private Sub RemoveDenyList()
        ' Any error in this method is skipped and execution goes on to the next statement, so a
        ' failed RemoveAt does not stop the view from being resized.
        On Error Resume Next
        If GetYesOrNo() = False Then Exit Sub

        DenyList.BeginUpdate()
        ' The test passes only when at least one row is selected. With no selection nothing is
        ' removed, nothing is queued and no resend flag is set, but the view size is still
        ' refreshed.
        If DenyList.SelectedIndices.Count - 1 >= 0 Then
            For n2 As Integer = DenyList.SelectedIndices.Count - 1 To 0 Step -1
                ' View indices are used directly as positions in MyParams.DenyList, so the view
                ' must list the rules in collection order. Walking backwards means that with rows
                ' 2 and 5 selected, position 5 goes first and position 2 still names the same
                ' rule.
                MyParams.DenyList.RemoveAt(DenyList.SelectedIndices(n2))
            Next
            ' One CREATE_DENY entry with nothing after the equals sign is queued per removal
            ' batch, not one per removed rule.
            Dim AdrString = "CREATE_DENY="
            MyParams.ActionStack.Add(AdrString)
            If Not (IsNothing(SVCc)) Then SVCc.NeeedToResend_Denys = True
        End If

        DenyList.VirtualListSize = MyParams.DenyList.Count
        DenyList.EndUpdate()
    End Sub

    Private Sub EditDenyList()
        On Error Resume Next

        If DenyList.SelectedIndices.Count = 0 Then Exit Sub

        ' Only the first selected row is edited. Its Tag is resolved through FindDenyIndex rather
        ' than trusting the view index, and a negative result abandons the edit.
        Dim LI As ListViewItem = DenyList.Items(DenyList.SelectedIndices(0))
        Dim INDEX As Integer = FindDenyIndex(LI.Tag)
        If INDEX < 0 Then Exit Sub
        ' The rule replaces the matching rule and keeps the old GUID, so the stored rule keeps its
        ' identity.
        Dim DI As DenyListInfo = AskDeny(MyParams.DenyList(INDEX))
        ' A Nothing result from AskDeny means the dialog was cancelled, so the stored rule and the
        ' resend flag stay as they were.
        If IsNothing(DI) Then Exit Sub
        MyParams.DenyList(INDEX) = DI
        DenyList.VirtualListSize = MyParams.DenyList.Count
        If Not (IsNothing(SVCc)) Then SVCc.NeeedToResend_Denys = True
    End Sub

    Private Sub AddTarif()
        On Error Resume Next

        Dim ADDTarifF As New ADD_Tarif

        ADDTarifF.FillDefInterfaces()
        ADDTarifF.FillTurbosAndCredit(-1)

        ADDTarifF.OKButton.Text = Strings(85)
        ADDTarifF.CButton.Text = Strings(86)

        ' New tariffs start on the first entry of DayOrMonth, CreditSpeedType and
        ' AccessWhenBlockedType, and on the second entry of DayOrMonth2 and PayTime.
        ADDTarifF.DayOrMonth.SelectedIndex = 0
        ADDTarifF.Tag = 0
        ADDTarifF.CreditSpeedType.SelectedIndex = 0
        ADDTarifF.AccessWhenBlockedType.SelectedIndex = 0
        ADDTarifF.DayOrMonth2.SelectedIndex = 1
        ADDTarifF.PayTime.SelectedIndex = 1
        ADDTarifF.BackLink = TarifsList
        ' A new ParentTarifGUID is generated here, whereas EditTarif passes the edited tariff's
        ' own GUID.
        ADDTarifF.ParentTarifGUID = GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
        ADDTarifF.FillLinkedTarifs()
        ' A new tariff is the console's cashier's, as the server's ADD_TARIFF gives it to the cashier who adds it.
        ADDTarifF.LinkedCashiers.Add(MyCashier.GUID)

        ADDTarifF.ShowDialog()

        ' The list refresh after the dialog closes runs between BeginUpdate and EndUpdate, so the
        ' view repaints once.
        TarifsList.BeginUpdate()
        CheckArchivePos()
        TarifsList.EndUpdate()

        ' Here the flag brackets Dispose, while the other dialogs in this class set it around
        ' ShowDialog.
        NowBlockedWindow = True
        ADDTarifF.Dispose()
        NowBlockedWindow = False
        ADDTarifF = Nothing
    End Sub

    Private Sub RemoveScripts()
        On Error Resume Next
        If GetYesOrNo() = False Then Exit Sub

        ScriptsList.BeginUpdate()
        ' Each selected row is resolved through its Tag with FindScriptFromGUID, so view order
        ' need not match the collection. A row whose GUID is not found gives -1 and is skipped.
        For n1 As Integer = ScriptsList.SelectedIndices.Count - 1 To 0 Step -1
            Dim INDEX = FindScriptFromGUID(ScriptsList.Items(ScriptsList.SelectedIndices(n1)).Tag)
            If INDEX > -1 Then MyParams.ScriptsList.RemoveAt(INDEX)
        Next
        ScriptsList.VirtualListSize = MyParams.ScriptsList.Count
        ScriptsList.EndUpdate()

        ' The flag is set even when nothing matched or nothing was selected.
        If Not (IsNothing(SVCc)) Then SVCc.NeeedToResend_Scripts = True
    End Sub

    Private Sub RemoveTarif()
        On Error Resume Next
        If GetYesOrNo() = False Then Exit Sub

        Dim NeedCheck As Boolean = False
        ' The array has one slot per selected row. With no selection the upper bound is -1, which
        ' gives an empty array, and both loops do nothing.
        Dim ToRemove(TarifsList.SelectedIndices.Count - 1) As Integer

        ' First pass, run before any tariff is deleted: users on each selected non-archive tariff
        ' are found by tariff name, marked with ChangeTariffInitiator 2 and given an empty tariff
        ' name. Archived tariffs are left alone here and in the deletion pass.
        For i = 0 To TarifsList.SelectedIndices.Count - 1
            If Not (MyParams.Tarifs(TarifsList.SelectedIndices(i)).Archive) Then
                Dim UsersIndex = FindUSRsIndexFromTarif(MyParams.Tarifs(TarifsList.SelectedIndices(i)).Name, -1)
                For Each UINDEX As Long In UsersIndex
                    UsersArray(UINDEX).Billing.ChangeTariffInitiator = 2
                    UsersArray(UINDEX).Billing.SetTarif("", False, False, False, False, False, False)
                    ' Records that at least one user lost its tariff, so message 593 is shown once
                    ' at the end.
                    NeedCheck = True
                Next
            End If
        Next

        ' The selection is copied into a fixed array before the collection shrinks, and the array
        ' is then walked from its end so higher positions are removed first.
        TarifsList.SelectedIndices.CopyTo(ToRemove, 0)

        TarifsList.BeginUpdate()

        For i As Integer = ToRemove.Length - 1 To 0 Step -1
            If Not (MyParams.Tarifs(ToRemove(i)).Archive) Then
                ' Each deletion queues one SQL statement keyed on the tariff GUID. When WEB_20 is
                ' set, a second statement also deletes the tarifs_list row whose id equals that
                ' GUID.
                AddToSQLStack("DELETE FROM `tarifs` WHERE `tarif_guid` = " & MyParams.Tarifs(ToRemove(i)).GUID & ";" & vbNewLine, False)
                If WEB_20 Then
                    AddToSQLStack("DELETE FROM `tarifs_list` WHERE `id` = " & MyParams.Tarifs(ToRemove(i)).GUID & ";" & vbNewLine, False)
                End If

                MyParams.Tarifs.RemoveAt(ToRemove(i))
            End If
        Next

        TarifsList.VirtualListSize = MyParams.Tarifs.Count
        TarifsList.EndUpdate()

        If Not (IsNothing(SVCc)) Then SVCc.NeeedToResend_Tarifs = True

        If NeedCheck = True Then
            MsgBox(Strings(593), vbInformation)
        End If
    End Sub

    Private Sub EditTarif()
        On Error Resume Next

        If TarifsList.SelectedIndices.Count = 0 Then Exit Sub

        Dim Tarif As TarifInfo = MyParams.Tarifs(TarifsList.SelectedIndices(0))

        ' Archived tariffs are not opened for editing; the ArchiveInfo dialog is shown instead and
        ' the method ends.
        If Tarif.Archive = True Then
            Dim AT As New ArchiveInfo
            AT.ShowDialog()
            AT.Dispose()
            AT = Nothing
            Exit Sub
        End If

        ' The dialog is filled partly from this row and partly from the TarifInfo. The name comes
        ' from the row text, the traffic cost from column 1, the day cost from column 2 with its
        ' period index in that cell's Tag, and the OK button's Tag from column 3.
        Dim LI As ListViewItem = TarifsList.Items(TarifsList.SelectedIndices(0))

        Dim addT As New ADD_Tarif
        addT.MyGroup = LI.Text
        addT.FillDefInterfaces()
        addT.FillTurbosAndCredit(-1)

        Dim TTR As TurboInfo = FindTurboFromGUID(Tarif.LinkedTurbo)
        ' A linked turbo or delayed-pay entry that cannot be found leaves its combo box with no
        ' selection (-1).
        addT.TurbosBOX.SelectedIndex = If(IsNothing(TTR), -1, MyParams.Turbos.IndexOf(TTR))

        Dim DD As DelayedFeeInfo = FindDelayedPayFromGUID(Tarif.LinkedDelayedPay)
        addT.CreditsBOX.SelectedIndex = If(IsNothing(DD), -1, MyParams.DelayedPays.IndexOf(DD))

        addT.Text = Strings(594) & " - " & LI.Text
        addT.OKButton.Text = "  Ок"
        addT.CButton.Text = Strings(87)

        ' Tag 1 puts the dialog in edit mode. The Tag copies on NameText, TrafCost, DayCost and
        ' LinkedList hold the values as they were when the dialog opened.
        addT.Tag = 1
        addT.BackLink = TarifsList
        addT.NameText.Tag = LI.Text
        addT.NameText.Text = LI.Text

        addT.TrafCost.Text = LI.SubItems(1).Text
        addT.TrafCost.Tag = LI.SubItems(1).Text
        addT.CreditText.Text = Tarif.Credit
        addT.DayCost.Text = LI.SubItems(2).Text
        addT.DayCost.Tag = LI.SubItems(2).Text
        addT.DayOrMonth.SelectedIndex = LI.SubItems(2).Tag
        If Tarif.PayIfActive = True Then addT.PayOptions.SelectedIndex = 1 Else addT.PayOptions.SelectedIndex = 0
        addT.StartBal.Text = Tarif.DefaultBallance
        addT.PayIfstoped.Checked = Tarif.PayIfStoped
        addT.AlwaysFullPay.Checked = Tarif.AlwaysFullPay
        addT.CreditSpeedType.SelectedIndex = Tarif.CreditSpeedType
        addT.AccessWhenBlockedType.SelectedIndex = Tarif.AccessWhenBlockedType
        addT.DayOrMonth2.SelectedIndex = Tarif.DayOrMonth2
        addT.ReservingEnabled.Checked = Tarif.ReservingEnabled
        addT.SQkind.Text = Tarif.SQkind
        addT.BlockIfNoMoneyToPay.Checked = Tarif.BlockIfNoMoneyToPay
        addT.Information.Text = Tarif.Information
        addT.ParentTarifGUID = Tarif.GUID
        addT.UseFakeLimits = Tarif.UseFakeLimits
        addT.FakeTopRx = Tarif.FakeTopRx
        addT.FakeTopTx = Tarif.FakeTopTx
        addT.TurboEnabled.Checked = Tarif.TurboEnabled
        addT.CreditProz.Text = Tarif.CreditSpeedProz
        addT.DelayedFeeEnable.Checked = Tarif.DelayedFeeEnabled
        addT.LinkedList.Text = Tarif.LinkedAdrList
        addT.LinkedList.Tag = Tarif.LinkedAdrList
        addT.AutoAddClients.Checked = Tarif.AutoAddClients
        addT.MyIPRanges.AddRange(Tarif.AutoAddRanges)
        addT.CallerID.Checked = Tarif.UseCallerID
        addT.CallerIDMode.SelectedIndex = Tarif.CallerIDMode

        Dim TrfGroup = FindTarifIndex(addT.NameText.Text, False, Nothing)
        If Not (IsNothing(TrfGroup)) Then
            addT.GroupOnBallance = TrfGroup.GroupOnBallance
            For n = 0 To MyParams.CashiersList.Count - 1
                ' Cashiers whose CashierGroups contain the GUID of the tariff found by name are
                ' pre-linked in the dialog.
                If MyParams.CashiersList(n).CashierGroups.IndexOf(TrfGroup.GUID) > -1 Then addT.LinkedCashiers.Add(MyParams.CashiersList(n).GUID)
            Next
        End If
        addT.MyGroup = MyParams.Tarifs(TarifsList.SelectedIndices(0)).Name
        addT.GroupOnBallance = Tarif.GroupOnBallance

        addT.TrafCostOut.Text = Tarif.TrafficCostOut
        addT.UseTimePay = Tarif.UseTimePay
        addT.UseTarifFeeTime.Checked = Tarif.UseTarifFeeTime
        addT.FeeTime.Text = Tarif.FeeTime
        addT.MinTrafficSize.Text = Tarif.MinTrafficSize
        addT.ChangeTarifCost.Text = Tarif.ChangeTarifCost
        addT.TarifDescr.Text = Tarif.TarifDescr
        addT.ChangeTarifTerms2.Text = Tarif.ChangeTarifTerms2
        For Each GUID As Long In Tarif.TarifsToChange
            addT.LinkedGroups.Add(GUID)
        Next
        addT.PayTime.SelectedIndex = Tarif.PayTime

        addT.PortPay.Text = Tarif.PortPay
        addT.PartPay.Checked = Tarif.PartPay
        addT.ResetTrafficAfterSetTarif.Checked = Tarif.ResetTrafficAfterSetTarif
        addT.OnlyStaticMAC.Checked = Tarif.MakeStaticMACOnly
        addT.ContractPreffix.Text = Tarif.ContractPreffix
        addT.GetoutAfterPeriod.Checked = Tarif.GetoutAfterPeriod
        addT.DefInterface.Text = Tarif.DefInterface

        addT.FreeTraf.Text = Tarif.FreeTraffic
        addT.BlockedSpeed.Text = Tarif.AccessWhenBlockedSpeedPercent
        addT.BlockWithoutAgent.Checked = Tarif.BlockWithoutAgent

        addT.UseEmail.Checked = Tarif.UseEmail

        addT.PPPprofile.Text = Tarif.PPPprofile
        addT.NoWriteGetwayCheck.Checked = Tarif.NoWriteGetway
        addT.InputTrafWithOutput.Checked = Tarif.InputTrafWithOutput
        addT.PPPprofile2.Text = Tarif.PPPprofile2
        addT.AfterChangeTarifUseRecalculate.Checked = Tarif.AfterChangeTarifUseRecalculate
        addT.RefreshIP.Checked = Tarif.RefreshIP
        addT.TarifFeeDate.Text = Tarif.TarifFeeDate
        addT.OutInterface2.Text = Tarif.OutInterface2

        addT.UseTelnet.Checked = Tarif.UseTelnet
        Dim INDEX2 As Integer = TarifsList.SelectedIndices(0)
        FindIndexCore.SetTelnetIndex(addT.TelnetConnectionsList, MyParams.Tarifs(INDEX2).TelnetConnection)
        addT.OnCommands.Text = Tarif.TelnetOnCommands
        addT.OffCommands.Text = Tarif.TelnetOffCommands

        addT.UseScript.Checked = Tarif.UseScript
        Dim SCT1 As Integer = FindScriptFromGUID(Tarif.LinkedOnScriptGUID)
        Dim SCT2 As Integer = FindScriptFromGUID(Tarif.LinkedOffScriptGUID)

        ' Script combo selections are shifted by one, so the script at collection position 0 is
        ' shown as entry 1. A GUID that is not found leaves the selection untouched.
        If SCT1 > -1 Then addT.ScriptsList1.SelectedIndex = SCT1 + 1
        If SCT2 > -1 Then addT.ScriptsList2.SelectedIndex = SCT2 + 1
        ' A False DefaultBallanceOption checks option 2, and a True one checks option 1.
        If Tarif.DefaultBallanceOption = False Then addT.DefaultBallanceOption2.Checked = True Else addT.DefaultBallanceOption1.Checked = True

        ' If the stored PayTime selected nothing, the first entry is used.
        If addT.PayTime.SelectedIndex = -1 Then addT.PayTime.SelectedIndex = 0
        addT.TimeList.Tag = ""
        addT.OKButton.Tag = LI.SubItems(3).Tag

        Dim Resv As ReservingInfo = FindReservationFromGUID(Tarif.LinkedReservation)
        If Not (IsNothing(Resv)) Then
            ' The reservation name is shown only when the linked reservation still exists.
            addT.ReservingBOX.Text = Resv.Name
        End If
        addT.FillLinkedTarifs()

        NowBlockedWindow = True
        addT.ShowDialog()
        NowBlockedWindow = False

        addT.Dispose()
        addT = Nothing
    End Sub

    Private Sub AddLan()
        Dim LAnF As New LanFRM
        LAnF.OKButton.Text = Strings(85)
        LAnF.CButton.Text = Strings(86)

        ' Tag 0 opens the LAN dialog in add mode, with LansList as the view it refreshes.
        LAnF.Tag = 0
        LAnF.BackLink = LansList
        LAnF.NameText.Text = ""
        LAnF.LansList.Text = ""
        LAnF.NameText.Select()
        LAnF.Text = Strings(88)

        NowBlockedWindow = True
        LAnF.ShowDialog()
        NowBlockedWindow = False

        LAnF.Dispose()
        LAnF = Nothing
    End Sub

    Private Sub AddNewScript()
        Dim ScriptFRM As New AddScript

        ScriptFRM.Text = Strings(595)
        ScriptFRM.Button3.Text = Strings(85)
        ScriptFRM.CButton.Text = Strings(86)
        ScriptFRM.Tag = 0
        ScriptFRM.BackLink = ScriptsList
        ScriptFRM.NameText.Tag = ""
        ScriptFRM.NameText.Text = ""
        ScriptFRM.NameText.Select()
        ScriptFRM.Tag = 0
        ScriptFRM.ScriptText.Tag = "No saved script"

        NowBlockedWindow = True
        ScriptFRM.ShowDialog()
        NowBlockedWindow = False

        ScriptFRM.Dispose()
        ScriptFRM = Nothing
    End Sub

    Private Sub RemoveLans()
        Dim AdrString As String
        ' Unlike the other handlers, this method has no On Error Resume Next, so an error here is
        ' raised to the caller.
        If Not GetYesOrNo() Then Exit Sub

        LansList.BeginUpdate()

        For n3 = LansList.SelectedIndices.Count - 1 To 0 Step -1
            ' The name is read before RemoveAt, because after removal that index points at a
            ' different entry. Each removed LAN queues its own REMOVE_LAN_LIST action.
            AdrString = "REMOVE_LAN_LIST=" & MyParams.LansList(LansList.SelectedIndices(n3)).Name
            MyParams.ActionStack.Add(AdrString)
            MyParams.LansList.RemoveAt(LansList.SelectedIndices(n3))
        Next

        LansList.VirtualListSize = MyParams.LansList.Count
        LansList.EndUpdate()

        If Not (IsNothing(SVCc)) Then SVCc.NeeedToResend_Lans = True
    End Sub

End Class
End Namespace
