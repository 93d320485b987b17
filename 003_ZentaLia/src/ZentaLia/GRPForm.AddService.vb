' Handles adding a new billing service from a toolbar button or menu item in GRPForm. It opens an
' AddTurboOrCredit dialog, presets its controls and picks its type from the image of the row
' selected in ServicesList. If the user confirms, the chosen type decides which object is built
' and added to MyParams (Turbos, DelayedPays, ClientServices or Reservings). It then sets the
' matching NeeedToResend flag on SVCc when SVCc exists. The root service list is refreshed whether
' the dialog was confirmed or cancelled, and the dialog is always disposed.
Namespace ZentaLia
Partial Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the add-service dialog, validates its numeric fields, builds the object for the chosen
    ''' type and stores it in MyParams. Any exception is logged by ErrorToLog rather than raised,
    ''' and the dialog is released in every path.
    ''' </summary>
    Private Sub ToolStripButton20_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton20.Click
        ' Declared before the Try so that the Finally block can still see and dispose the dialog
        ' if construction or setup throws.
        Dim FT As AddTurboOrCredit = Nothing
        Try

            FT = New AddTurboOrCredit
            ' The caption comes from the shared Strings table at index 507, written as 499 + 8.
            FT.Text = Strings(499 + 8)
            ' Every combo box below starts at its first entry, so the dialog never opens with an
            ' empty selection.
            FT.Tag = 0
            FT.NameText.Tag = ""
            FT.TurboType.SelectedIndex = 0
            FT.PayAfterDay2.SelectedIndex = 0
            FT.PayAfterDay.SelectedIndex = 0
            FT.SMSInformPayAfterDay.SelectedIndex = 0
            FT.EmailInformPayAfterDay.SelectedIndex = 0


            ' Preselects the service type from the image of the first selected row, so a new item
            ' defaults to the same kind as the selected one. For example, a row with image 1
            ' preselects type 2, and a row with image 2 preselects type 0. Type 6 is never
            ' preselected here, and with no selection the type combo keeps the dialog's own
            ' default.
            If ServicesList.SelectedIndices.Count > 0 Then
                Dim lvitem = ServicesList.Items(ServicesList.SelectedIndices(0))
                Select Case lvitem.ImageIndex
                    Case 0
                        FT.TypeText.SelectedIndex = 3
                    Case 1
                        FT.TypeText.SelectedIndex = 2
                    Case 2
                        FT.TypeText.SelectedIndex = 0
                        ' Only for this image, the dialog's time is also preset to one day from
                        ' now.
                        FT.SetTime(Now.AddDays(1))
                    Case 3
                        FT.TypeText.SelectedIndex = 1
                    Case 4
                        FT.TypeText.SelectedIndex = 4
                    Case 5
                        FT.TypeText.SelectedIndex = 5

                End Select
            End If

            ' Offers a blank first entry, then every client service that is not one-time, not SMS
            ' and not email. Those three kinds therefore cannot be chosen as a parent service.
            FT.RootService.Items.Clear()
            FT.RootService.Items.Add("")
            For i As Integer = 0 To MyParams.ClientServices.Count - 1
                If MyParams.ClientServices(i).OneTimeService = False And MyParams.ClientServices(i).IsSMSService = False And MyParams.ClientServices(i).IsEmailService = False Then
                    FT.RootService.Items.Add(MyParams.ClientServices(i).Name)
                End If
            Next

            ' Runs the script checkbox handler once before showing the dialog, passing this form
            ' as sender and no event args.
            FT.UseScript_CheckedChanged(Me, Nothing)

            If FT.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Double quotes in the name become single quotes before the name is passed to any
                ' constructor.
                FT.NameText.Text = FT.NameText.Text.Replace("""", "'")
                ' Each case reads its own numbered set of dialog controls (suffix 4 for type 0, 3
                ' for type 1, 2 for type 2, 5 for type 4), so editing one type's case must not
                ' touch another's controls.
                Select Case FT.TypeText.SelectedIndex

                    Case 0
                        ' Non-numeric text is overwritten with 0 before the Text values are passed
                        ' on and implicitly converted. For example, "abc" or an empty box becomes
                        ' 0, while "12" is kept.
                        If IsNumeric(FT.TurboLen.Text) = False Then FT.TurboLen.Text = 0
                        If IsNumeric(FT.TurboProz.Text) = False Then FT.TurboProz.Text = 0
                        If IsNumeric(FT.TurboCost.Text) = False Then FT.TurboCost.Text = 0
                        If IsNumeric(FT.TurboPause.Text) = False Then FT.TurboPause.Text = 0
                        If IsNumeric(FT.TurboProzTx.Text) = False Then FT.TurboProzTx.Text = 0


                        Dim F As New TurboInfo(0, FT.NameText.Text, FT.TurboLen.Text, FT.TurboProz.Text, FT.TurboCost.Text, FT.TurboPause.Text, FT.TurboType.SelectedIndex, FT.TurboOnOff.Checked, FT.PayWithSubscriptionFee.Checked, FT.TurboProzTx.Text)

                        F.UseTelnet = FT.UseTelnet4.Checked
                        F.TelnetConnection = FindIndexCore.GetTelnetGUID(FT.TelnetConnectionsList4)
                        F.OnCommands = FT.OnCommands4.Text
                        F.OffCommands = FT.OffCommands4.Text
                        F.UseScript = FT.UseScript4.Checked
                        Try
                            ' Script combo index 0 means no script and gives GUID 0. Index n maps
                            ' to ScriptsList(n - 1). If the lookup throws, the exception is
                            ' swallowed and the property keeps whatever value it had before the
                            ' assignment.
                            F.LinkedOnScriptGUID = If(FT.ScriptsList4_1.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList4_1.SelectedIndex - 1).GUID, 0)
                            F.LinkedOffScriptGUID = If(FT.ScriptsList4_2.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList4_2.SelectedIndex - 1).GUID, 0)

                        Catch ex As Exception
                        End Try
                        MyParams.Turbos.Add(F)

                        ' SVCc may be Nothing, so the resend flag for the changed collection is
                        ' set only when it exists.
                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Turbos = True

                    Case 1
                        If IsNumeric(FT.DelayedFeeAddMoney.Text) = False Then FT.DelayedFeeAddMoney.Text = 0
                        If IsNumeric(FT.DelayedFeeAddDays.Text) = False Then FT.DelayedFeeAddDays.Text = 0
                        If IsNumeric(FT.DelayedFeeLen.Text) = False Then FT.DelayedFeeLen.Text = 0
                        If IsNumeric(FT.DelayedFeeCost.Text) = False Then FT.DelayedFeeCost.Text = 0
                        If IsNumeric(FT.CashFromDaysMin.Text) = False Then FT.CashFromDaysMin.Text = 0
                        If IsNumeric(FT.FastReturn_NoFee_Size.Text) = False Then FT.FastReturn_NoFee_Size.Text = 0


                        ' The twelfth argument is passed as a literal 0 rather than read from the
                        ' dialog.
                        Dim F As New DelayedFeeInfo(0, FT.NameText.Text, FT.DelayedFeeAddMoney.Text, FT.DelayedFeeAddDays.Text, FT.DelayedFeeLen.Text, FT.DelayedFeeCost.Text, FT.DelayedFeeOnlyOnInMonth.Checked, FT.CashFromDays.Checked, FT.CashFromDaysMin.Text, FT.AutoFinish.Checked, FT.DelayedFeeOnOff.Checked, 0, FT.AsTarifCost.Checked, FT.IfPayLarger.Checked)
                        F.DelayedFeeOnlyNegative = FT.DelayedFeeOnlyNegative.Checked : F.UseDaysCalculation = FT.UseDaysCalculation.Checked
                        F.FastReturn_NoFee = FT.FastReturn_NoFee.Checked
                        F.AutoEndIfClientStoped = FT.AutoEndIfClientStoped.Checked
                        ' Swaps BadDecimalSeparator for GoodDecimalSeparator in the text before
                        ' assigning it.
                        F.FastReturn_NoFee_Size = FT.FastReturn_NoFee_Size.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        F.UseTelnet = FT.UseTelnet3.Checked
                        F.TelnetConnection = FindIndexCore.GetTelnetGUID(FT.TelnetConnectionsList3)
                        F.OnCommands = FT.OnCommands3.Text
                        F.OffCommands = FT.OffCommands3.Text
                        F.UseScript = FT.UseScript3.Checked
                        Try
                            F.LinkedOnScriptGUID = If(FT.ScriptsList3_1.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList3_1.SelectedIndex - 1).GUID, 0)
                            F.LinkedOffScriptGUID = If(FT.ScriptsList3_2.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList3_2.SelectedIndex - 1).GUID, 0)

                        Catch ex As Exception
                        End Try
                        MyParams.DelayedPays.Add(F)

                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_DelayedFees = True

                    Case 2
                        ' Unlike the other cases, the script GUIDs go into locals that start at 0.
                        ' They stay 0 if the lookup fails, because they must be ready before the
                        ' constructor call.
                        Dim OnScriptGUID As Long = 0
                        Dim OffScriptGUID As Long = 0

                        Try
                            OnScriptGUID = If(FT.ScriptsList2_1.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList2_1.SelectedIndex - 1).GUID, 0)
                            OffScriptGUID = If(FT.ScriptsList2_2.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList2_2.SelectedIndex - 1).GUID, 0)
                        Catch ex As Exception
                        End Try

                        If IsNumeric(FT.PaySize2.Text) = False Then FT.PaySize2.Text = 0
                        If IsNumeric(FT.GetoutAfterPeriod2.Text) = False Then FT.GetoutAfterPeriod2.Text = 0
                        If IsNumeric(FT.PaysLimit.Text) = False Then FT.PaysLimit.Text = 0


                        ' One-time service: several constructor arguments are fixed literals (0,
                        ' 0, 9999, empty command strings), and OneTimeService is set to True on
                        ' the next line. Because of that flag, the service is excluded from the
                        ' root service list built above.
                        Dim F As New CustomServiceInfo(FT.NameText.Text, FT.PaySize2.Text, 0, 0, 9999, FT.IsVisible2.Checked, 0, FT.UseTelnet2.Checked, FindIndexCore.GetTelnetGUID(FT.TelnetConnectionsList2), "", "", False, FT.UseScript2.Checked, OnScriptGUID, OffScriptGUID, FT.LinkedGUIDs, False)

                        F.OneTimeService = True
                        F.PayAfterDay2 = FT.PayAfterDay2.SelectedIndex
                        F.GetoutAfterPeriod = FT.GetoutAfterPeriod2.Text
                        F.DisableAfterNpays = FT.DisableAfterNpays.Checked
                        F.PaysLimit = FT.PaysLimit.Text
                        F.DisableOnStopClient = FT.DisableOnStopClient.Checked
                        F.Comment = FT.Comment.Text

                        MyParams.ClientServices.Add(F)

                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Services = True
                        ' Repaints the services list view after a client service is added.
                        ServicesList.Refresh()

                    Case 3
                        Dim OnScriptGUID As Long = 0
                        Dim OffScriptGUID As Long = 0
                        Try
                            OnScriptGUID = If(FT.ScriptsList1.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList1.SelectedIndex - 1).GUID, 0)
                            OffScriptGUID = If(FT.ScriptsList2.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList2.SelectedIndex - 1).GUID, 0)
                        Catch ex As Exception
                        End Try

                        If IsNumeric(FT.PaySize.Text) = False Then FT.PaySize.Text = 0
                        If IsNumeric(FT.ChangeServiceTerms.Text) = False Then FT.ChangeServiceTerms.Text = 0
                        If IsNumeric(FT.StartCost.Text) = False Then FT.StartCost.Text = 0
                        If IsNumeric(FT.ServiceFeeDate.Text) = False Then FT.ServiceFeeDate.Text = 0


                        ' The third argument is True only when the first PayAfterDay entry is
                        ' selected.
                        Dim F As New CustomServiceInfo(FT.NameText.Text, FT.PaySize.Text, FT.PayAfterDay.SelectedIndex = 0, 0, FT.ChangeServiceTerms.Text, FT.OnOff.Checked, FT.StartCost.Text, FT.UseTelnet.Checked, FindIndexCore.GetTelnetGUID(FT.TelnetConnectionsList), FT.OnCommands.Text, FT.OffCommands.Text, False, FT.UseScript.Checked, OnScriptGUID, OffScriptGUID, FT.LinkedGUIDs, False)
                        F.Comment = FT.Comment2.Text
                        F.DayOrMonth2 = FT.DayOrMonth2.SelectedIndex
                        F.ServiceFeeDate = FT.ServiceFeeDate.Text

                        ' The first selected parent becomes RootService, and the rest stay in
                        ' RootService2. For example, MyRootService2 = {7, 12} gives RootService 7
                        ' and RootService2 {12}. An empty selection gives RootService 0 and an
                        ' empty RootService2.
                        If FT.MyRootService2.Count > 0 Then
                            F.RootService = FT.MyRootService2(0)
                        Else
                            F.RootService = 0
                        End If

                        F.RootService2.AddRange(FT.MyRootService2)
                        Try
                            ' Removes the primary parent so that it is not listed twice. The
                            ' surrounding Try swallows any failure.
                            F.RootService2.Remove(F.RootService)
                        Catch ex13 As Exception
                        End Try

                        ' A fee day outside 1 to 31 is reset to 1. For example, 0 (the non-numeric
                        ' fallback) or 45 becomes 1, while 15 is kept.
                        If F.ServiceFeeDate < 1 Or F.ServiceFeeDate > 31 Then F.ServiceFeeDate = 1
                        F.PartFee = FT.PartFee.Checked

                        F.PayOnEnable = FT.PayOnEnable.Checked
                        F.PayIfClientStoped = FT.PayIfClientStoped.Checked
                        F.FeeAfterNpays = FT.FeeAfterNpays.Text

                        MyParams.ClientServices.Add(F)

                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Services = True
                        ServicesList.Refresh()
                    Case 4
                        If IsNumeric(FT.MaxReservingDays.Text) = False Then FT.MaxReservingDays.Text = 0
                        If IsNumeric(FT.MinReservingDays.Text) = False Then FT.MinReservingDays.Text = 0
                        If IsNumeric(FT.ReservingCost.Text) = False Then FT.ReservingCost.Text = 0


                        ' Reservation entries go to their own collection, MyParams.Reservings, and
                        ' have their own resend flag.
                        Dim F As New ReservingInfo(0, FT.NameText.Text, FT.ReservingOnOff.Checked, FT.MaxReservingDays.Text, FT.MinReservingDays.Text, FT.ReservingCost.Text, FT.StartAtFeeDate.Checked, FT.StartIfBlocked.Checked)

                        F.UseTelnet = FT.UseTelnet5.Checked
                        F.TelnetConnection = FindIndexCore.GetTelnetGUID(FT.TelnetConnectionsList5)
                        F.OnCommands = FT.OnCommands5.Text
                        F.OffCommands = FT.OffCommands5.Text
                        F.UseScript = FT.UseScript5.Checked
                        Try
                            F.LinkedOnScriptGUID = If(FT.ScriptsList5_1.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList5_1.SelectedIndex - 1).GUID, 0)
                            F.LinkedOffScriptGUID = If(FT.ScriptsList5_2.SelectedIndex >= 1, MyParams.ScriptsList(FT.ScriptsList5_2.SelectedIndex - 1).GUID, 0)

                        Catch ex As Exception
                        End Try
                        MyParams.Reservings.Add(F)

                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Reservs = True
                    Case 5
                        If IsNumeric(FT.SMSInformCost.Text) = False Then FT.SMSInformCost.Text = 0
                        If IsNumeric(FT.SMSInformStartCost.Text) = False Then FT.SMSInformStartCost.Text = 0
                        If IsNumeric(FT.ServiceFeeDate0.Text) = False Then FT.ServiceFeeDate0.Text = 0

                        ' The telnet, script and command arguments are fixed to False, 0 or "",
                        ' and the twelfth argument is True. This case differs from type 6 only in
                        ' that argument, the last argument and which dialog controls are read.
                        Dim F As New CustomServiceInfo(FT.NameText.Text, FT.SMSInformCost.Text, FT.SMSInformPayAfterDay.SelectedIndex = 0, 0, 9999, FT.SMSInformOnOff.Checked, FT.SMSInformStartCost.Text, False, 0, "", "", True, False, 0, 0, FT.LinkedGUIDs, False)
                        F.PayAfterDay2 = FT.SMSInformPayAfterDay.SelectedIndex
                        F.DayOrMonth2 = FT.DayOrMonth0.SelectedIndex
                        F.ServiceFeeDate = FT.ServiceFeeDate0.Text
                        F.Comment = FT.Comment3.Text
                        MyParams.ClientServices.Add(F)

                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Services = True
                        ServicesList.Refresh()

                    Case 6
                        If IsNumeric(FT.EmailInformCost.Text) = False Then FT.EmailInformCost.Text = 0
                        If IsNumeric(FT.EmailInformStartCost.Text) = False Then FT.EmailInformStartCost.Text = 0
                        If IsNumeric(FT.ServiceFeeDate3.Text) = False Then FT.ServiceFeeDate3.Text = 0

                        ' The twelfth argument is False and the last one is True, the reverse of
                        ' type 5.
                        Dim F As New CustomServiceInfo(FT.NameText.Text, FT.EmailInformCost.Text, FT.EmailInformPayAfterDay.SelectedIndex = 0, 0, 9999, FT.EmailInformOnOff.Checked, FT.EmailInformStartCost.Text, False, 0, "", "", False, False, 0, 0, FT.LinkedGUIDs, True)
                        F.PayAfterDay2 = FT.EmailInformPayAfterDay.SelectedIndex
                        F.DayOrMonth2 = FT.DayOrMonth3.SelectedIndex
                        F.ServiceFeeDate = FT.ServiceFeeDate3.Text
                        F.Comment = FT.Comment4.Text
                        MyParams.ClientServices.Add(F)

                        If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Services = True
                        ServicesList.Refresh()

                End Select
                ' Reruns the form's Activated handler so it can reflect the newly added item. This
                ' happens only after OK.
                GRPForm_Activated(Me, Nothing)
            End If

            ' Runs whether the dialog was confirmed or cancelled.
            RefRootServices()

            ' Setting FT to Nothing after disposing stops the Finally block from disposing the
            ' dialog a second time. On an exception, Finally does the disposal instead.
            FT.Dispose()
            FT = Nothing

        Catch ex As Exception
            ' The exception is logged, not rethrown, so the click handler returns normally.
            ErrorToLog(ex, "", False, True)
        Finally
            If FT IsNot Nothing Then FT.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The menu item reuses the toolbar button's handler, so both entry points behave identically.
    ''' </summary>
    Private Sub ToolStripMenuItem20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem20.Click
        ToolStripButton20_Click_1(Me, Nothing)
    End Sub

End Class
End Namespace
