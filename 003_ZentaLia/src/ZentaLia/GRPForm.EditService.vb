' Lets the user edit one entry of the services list in a modal AddTurboOrCredit dialog and writes
' the edited values back to the object behind that entry. The selected item's ImageIndex picks the
' kind of entry. Its Tag carries the GUID that FindIndexCore resolves to a CustomServiceInfo,
' TurboInfo, DelayedFeeInfo or ReservingInfo. The same ImageIndex dispatch runs twice: first to
' copy object fields into the dialog's controls, then, after an OK result, to find the object
' again, replace non-numeric text with 0 and copy the controls back. Each save branch sets its
' matching resend flag on SVCc when SVCc exists, and RefRootServices runs after every accepted
' edit.
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the first selected item is edited, and with nothing selected the method returns before
    ''' any dialog is created. Any exception is logged and ends the method, and fields assigned to
    ''' the object before the failure keep their new values.
    ''' </summary>
    Private Sub ToolStripButton21_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton21.Click
        ' Declared outside the Try and set to Nothing so the Finally block can tell whether there
        ' is a dialog to dispose; every Exit Sub inside the Try still passes through Finally.
        Dim editForm As AddTurboOrCredit = Nothing
        Try
            If ServicesList.SelectedIndices.Count = 0 Then Exit Sub

            editForm = New AddTurboOrCredit

            Dim i As Integer
            ' LI.Tag holds the GUID used for every lookup below, and LI.ImageIndex selects the
            ' branch in both Select Case blocks.
            Dim LI As ListViewItem = ServicesList.Items(ServicesList.SelectedIndices(0))
            ' The kind of entry is fixed by the list item, so the type selector only displays it;
            ' each branch sets TypeText.SelectedIndex (ImageIndex 0 or 7 to 3, 1 to 2, 2 to 0, 3
            ' to 1, and 4, 5, 6 to themselves).
            editForm.TypeText.Enabled = False

            Select Case LI.ImageIndex
                Case 0, 7 ' Services, Abon. Tarif.
                    editForm.Tag = 1
                    Dim tconn As String = ""
                    Dim scriptIndex As Integer
                    ' If the GUID no longer resolves, the Else below exits without showing the
                    ' dialog, and the Finally block disposes the unused form.
                    Dim si As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(LI.Tag)
                    If Not IsNothing(si) Then
                        tconn = si.TelnetConnection
                        editForm.Text = Strings(406) & " - " & si.Name
                        editForm.OnOff.Tag = LI.Tag

                        ' Fills the first telnet list and passes the stored connection;
                        ' SetTelnetIndex selects that connection again further down.
                        Core.FillTelnetConnections(editForm.TelnetConnectionsList, tconn)
                        editForm.PayAfterDay.SelectedIndex = 0
                        editForm.NameText.Tag = si.Name
                        editForm.NameText.Text = si.Name

                        editForm.PaySize.Text = si.PaySize
                        ' True maps to index 0 and False to index 1; the save branch reverses
                        ' this, so only index 0 reads back as True.
                        editForm.PayAfterDay.SelectedIndex = If(si.PayAfterDay = True, 0, 1)
                        editForm.OnOff.Checked = si.IsVisible

                        ' GetoutAfterPeriod is edited in the ChangeServiceTerms box on this page
                        ' and in GetoutAfterPeriod2 on the page used for ImageIndex 1.
                        editForm.ChangeServiceTerms.Text = si.GetoutAfterPeriod
                        editForm.StartCost.Text = si.StartCost
                        editForm.DisableAfterNpays.Checked = si.DisableAfterNpays
                        editForm.PaysLimit.Text = si.PaysLimit
                        editForm.DisableOnStopClient.Checked = si.DisableOnStopClient
                        editForm.Comment2.Text = si.Comment

                        editForm.DayOrMonth2.SelectedIndex = si.DayOrMonth2
                        editForm.ServiceFeeDate.Text = si.ServiceFeeDate

                        editForm.PartFee.Checked = si.PartFee
                        editForm.PayOnEnable.Checked = si.PayOnEnable
                        editForm.PayIfClientStoped.Checked = si.PayIfClientStoped

                        ' заполняем список "мамы"
                        editForm.RootService.Items.Clear()
                        ' Puts an empty choice ahead of the service names.
                        editForm.RootService.Items.Add("")
                        For i = 0 To MyParams.ClientServices.Count - 1
                            ' Candidates exclude one-time, SMS and email services as well as the
                            ' service being edited, so a service is never offered as its own root.
                            If (MyParams.ClientServices(i).OneTimeService = False) And MyParams.ClientServices(i).IsSMSService = False And MyParams.ClientServices(i).IsEmailService = False And MyParams.ClientServices(i).GUID <> si.GUID Then
                                editForm.RootService.Items.Add(MyParams.ClientServices(i).Name)
                            End If
                        Next


                        ' RootService holds the GUID of the primary root, and RootService2 holds
                        ' any further roots.
                        Dim RSI As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(si.RootService)

                        editForm.RootService2.Text = If(Not IsNothing(RSI), RSI.Name, "")
                        ' i counts roots: 1 for a primary root that was found, plus the size of
                        ' RootService2; roots beyond the first appear as a suffix. For example, a
                        ' primary named "Base" plus two extra GUIDs gives i = 3 and the text "Base
                        ' (+ 2)". With no primary found and one extra GUID, the text is
                        ' Strings(1245) and i = 1, so no suffix is added.
                        i = 0

                        If Not IsNothing(RSI) Then i += 1
                        If editForm.RootService2.Text.Length = 0 Then
                            editForm.RootService2.Text = Strings(1245)
                        End If
                        i += si.RootService2.Count

                        If i > 1 Then
                            editForm.RootService2.Text += "   (+ " & (i - 1) & ")"
                        End If

                        ' MyRootService2 is the dialog's working list of root GUIDs; the primary
                        ' goes first so the save branch can read it back from index 0.
                        editForm.MyRootService2.Clear()
                        ' Only a RootService above 1000 is carried into the list. A smaller
                        ' non-zero value is therefore not shown, and on save it is replaced by the
                        ' first remaining GUID or by 0.
                        If si.RootService > 1000 Then
                            editForm.MyRootService2.Add(si.RootService)
                        End If
                        editForm.MyRootService2.AddRange(si.RootService2)

                        editForm.UseScript.Checked = si.UseScript
                        ' FindScriptFromGUID returns a position in the scripts collection or -1,
                        ' and the combo box is offset by one because the save code treats index 0
                        ' as no script. For example, a script found at position 2 selects item 3,
                        ' and saving item 3 reads MyParams.ScriptsList(2).GUID back. When the GUID
                        ' is not found, the box keeps its initial selection.
                        scriptIndex = FindIndexCore.FindScriptFromGUID(si.LinkedOnScriptGUID)
                        Dim scriptIndex2 As Integer = FindIndexCore.FindScriptFromGUID(si.LinkedOffScriptGUID)
                        If scriptIndex > -1 Then editForm.ScriptsList1.SelectedIndex = (scriptIndex + 1)
                        If scriptIndex2 > -1 Then editForm.ScriptsList2.SelectedIndex = (scriptIndex2 + 1)

                        editForm.UseTelnet.Checked = si.UseTelnet

                        FindIndexCore.SetTelnetIndex(editForm.TelnetConnectionsList, si.TelnetConnection)

                        editForm.OnCommands.Text = si.OnCommands
                        editForm.OffCommands.Text = si.OffCommands

                    Else : Exit Sub
                    End If

                    ' Runs only when si was found, because the Else above already exited on
                    ' Nothing.
                    editForm.FeeAfterNpays.Text = si.FeeAfterNpays

                    ' Appended to the new dialog's list; the save branch copies that list back
                    ' wholesale.
                    editForm.LinkedGUIDs.AddRange(si.LinkedGUIDs)

                    editForm.TypeText.SelectedIndex = 3


                    ' Setting Checked to its current value raises no CheckedChanged event, so the
                    ' handler is called directly to make sure it runs once for the loaded value.
                    editForm.UseScript_CheckedChanged(Me, Nothing)


                    BG_Worker.ProcessSmotreshkaRoot()

                ' Branch for ImageIndex 1: a CustomServiceInfo edited on the controls suffixed 2,
                ' including a shutdown date and time.
                Case 1
                    Dim si As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(LI.Tag)
                    If Not IsNothing(si) Then
                        editForm.Text = Strings(994) & " - " & si.Name
                        editForm.TypeText.SelectedIndex = 2

                        editForm.PayAfterDay2.SelectedIndex = si.PayAfterDay2
                        editForm.NameText.Tag = si.Name
                        editForm.NameText.Text = si.Name

                        editForm.PaySize2.Text = si.PaySize
                        editForm.GetoutAfterPeriod2.Text = si.GetoutAfterPeriod
                        ' SetTime receives the stored ShutdownTime; on save the value is rebuilt
                        ' from MonthCalendar1 and the HH and MM boxes.
                        editForm.SetTime(si.ShutdownTime)
                        editForm.Comment.Text = si.Comment

                        editForm.UseTelnet2.Checked = si.UseTelnet

                        FindIndexCore.SetTelnetIndex(editForm.TelnetConnectionsList2, si.TelnetConnection)

                        editForm.OnCommands2.Text = si.OnCommands
                        editForm.OffCommands2.Text = si.OffCommands

                        editForm.UseScript2.Checked = si.UseScript
                        Dim scriptIndex As Integer = FindIndexCore.FindScriptFromGUID(si.LinkedOnScriptGUID)
                        Dim scriptIndex2 As Integer = FindIndexCore.FindScriptFromGUID(si.LinkedOffScriptGUID)
                        If scriptIndex > -1 Then editForm.ScriptsList2_1.SelectedIndex = (scriptIndex + 1)
                        If scriptIndex2 > -1 Then editForm.ScriptsList2_2.SelectedIndex = (scriptIndex2 + 1)

                        editForm.LinkedGUIDs.AddRange(si.LinkedGUIDs)
                        editForm.IsVisible2.Checked = si.IsVisible
                        ' Same direct handler call as in the first branch, so it runs even when
                        ' UseScript2's check state did not change.
                        editForm.UseScript_CheckedChanged(Me, Nothing)
                    Else : Exit Sub
                    End If
                ' Turbo entries, resolved through FindTurboFromGUID; here the title is set before
                ' the lookup rather than after it.
                Case 2
                    editForm.Text = Strings(508)
                    Dim ti As TurboInfo = FindIndexCore.FindTurboFromGUID(LI.Tag)
                    If Not IsNothing(ti) Then
                        editForm.TypeText.SelectedIndex = 0
                        editForm.NameText.Tag = ti.Name
                        editForm.NameText.Text = ti.Name
                        editForm.TurboType.SelectedIndex = ti.TurboType
                        editForm.TurboLen.Text = ti.TurboLen
                        ' The Rx percentage is shown in TurboProz and the Tx percentage in
                        ' TurboProzTx, and the save branch maps them back the same way.
                        editForm.TurboProz.Text = ti.TurboProzRx
                        editForm.TurboProzTx.Text = ti.TurboProzTx
                        editForm.TurboCost.Text = ti.TurboCost
                        editForm.TurboPause.Text = ti.TurboPause
                        editForm.TurboOnOff.Checked = ti.Enabled
                        editForm.PayWithSubscriptionFee.Checked = ti.PayWithSubscriptionFee

                        editForm.UseScript4.Checked = ti.UseScript
                        Dim scriptIndex As Integer = FindIndexCore.FindScriptFromGUID(ti.LinkedOnScriptGUID)
                        Dim scriptIndex2 As Integer = FindIndexCore.FindScriptFromGUID(ti.LinkedOffScriptGUID)
                        If scriptIndex > -1 Then editForm.ScriptsList4_1.SelectedIndex = (scriptIndex + 1)
                        If scriptIndex2 > -1 Then editForm.ScriptsList4_2.SelectedIndex = (scriptIndex2 + 1)

                        editForm.UseTelnet4.Checked = ti.UseTelnet

                        FindIndexCore.SetTelnetIndex(editForm.TelnetConnectionsList4, ti.TelnetConnection)

                        editForm.OnCommands4.Text = ti.OnCommands
                        editForm.OffCommands4.Text = ti.OffCommands
                    Else : Exit Sub
                    End If

                ' Delayed-fee entries, resolved through FindDelayedPayFromGUID and edited on the
                ' controls suffixed 3.
                Case 3
                    editForm.Text = Strings(509)
                    Dim di As DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(LI.Tag)
                    If Not IsNothing(di) Then
                        editForm.TypeText.SelectedIndex = 1
                        editForm.NameText.Tag = di.Name
                        editForm.NameText.Text = di.Name
                        ' Numeric fields are shown as text through implicit conversion; on save
                        ' each one goes through a zero fallback before being converted back.
                        editForm.DelayedFeeAddMoney.Text = di.DelayedFeeAddMoney
                        editForm.DelayedFeeAddDays.Text = di.DelayedFeeAddDays
                        editForm.DelayedFeeLen.Text = di.DelayedFeeLen
                        editForm.DelayedFeeCost.Text = di.DelayedFeeCost
                        editForm.DelayedFeeOnlyOnInMonth.Checked = di.DelayedFeeOnlyOneInMonth
                        editForm.DelayedFeeOnlyNegative.Checked = di.DelayedFeeOnlyNegative
                        editForm.CashFromDays.Checked = di.CashFromDays
                        editForm.CashFromDaysMin.Text = di.CashFromDaysMin
                        editForm.AsTarifCost.Checked = di.AsTarifCost
                        editForm.UseDaysCalculation.Checked = di.UseDaysCalculation
                        editForm.AutoFinish.Checked = di.AutoFinish
                        editForm.DelayedFeeOnOff.Checked = di.Enabled
                        editForm.IfPayLarger.Checked = di.IfPayLarger


                        editForm.FastReturn_NoFee.Checked = di.FastReturn_NoFee
                        editForm.FastReturn_NoFee_Size.Text = di.FastReturn_NoFee_Size
                        editForm.AutoEndIfClientStoped.Checked = di.AutoEndIfClientStoped

                        editForm.UseScript3.Checked = di.UseScript
                        Dim scriptIndex As Integer = FindIndexCore.FindScriptFromGUID(di.LinkedOnScriptGUID)
                        Dim scriptIndex2 As Integer = FindIndexCore.FindScriptFromGUID(di.LinkedOffScriptGUID)
                        If scriptIndex > -1 Then editForm.ScriptsList3_1.SelectedIndex = (scriptIndex + 1)
                        If scriptIndex2 > -1 Then editForm.ScriptsList3_2.SelectedIndex = (scriptIndex2 + 1)

                        editForm.UseTelnet3.Checked = di.UseTelnet

                        FindIndexCore.SetTelnetIndex(editForm.TelnetConnectionsList3, di.TelnetConnection)

                        editForm.OnCommands3.Text = di.OnCommands
                        editForm.OffCommands3.Text = di.OffCommands
                    Else : Exit Sub
                    End If

                ' Reservation entries, resolved through FindReservationFromGUID and edited on the
                ' controls suffixed 5.
                Case 4
                    editForm.Text = Strings(996)
                    Dim ri As ReservingInfo = FindIndexCore.FindReservationFromGUID(LI.Tag)
                    If Not IsNothing(ri) Then
                        editForm.TypeText.SelectedIndex = 4
                        editForm.NameText.Tag = ri.Name
                        editForm.NameText.Text = ri.Name
                        editForm.ReservingOnOff.Checked = ri.Enabled
                        editForm.MaxReservingDays.Text = ri.MaxReservingDays
                        editForm.MinReservingDays.Text = ri.MinReservingDays
                        editForm.ReservingCost.Text = ri.ReservingCost
                        editForm.StartAtFeeDate.Checked = ri.StartAtFeeDate
                        editForm.StartIfBlocked.Checked = ri.StartIfBlocked

                        editForm.UseScript5.Checked = ri.UseScript
                        Dim scriptIndex As Integer = FindIndexCore.FindScriptFromGUID(ri.LinkedOnScriptGUID)
                        Dim scriptIndex2 As Integer = FindIndexCore.FindScriptFromGUID(ri.LinkedOffScriptGUID)
                        If scriptIndex > -1 Then editForm.ScriptsList5_1.SelectedIndex = (scriptIndex + 1)
                        If scriptIndex2 > -1 Then editForm.ScriptsList5_2.SelectedIndex = (scriptIndex2 + 1)

                        editForm.UseTelnet5.Checked = ri.UseTelnet

                        FindIndexCore.SetTelnetIndex(editForm.TelnetConnectionsList5, ri.TelnetConnection)

                        editForm.OnCommands5.Text = ri.OnCommands
                        editForm.OffCommands5.Text = ri.OffCommands
                    Else : Exit Sub
                    End If

                ' SMS-information service. Both this branch and the email branch convert the Tag
                ' with CLng before the lookup and take the name from the list item's text rather
                ' than from the service object.
                Case 5
                    editForm.Text = Strings(1036) ' "Услуга SMS-Информирования"
                    editForm.TypeText.SelectedIndex = 5
                    Dim smssi As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng(LI.Tag))
                    If Not IsNothing(smssi) Then
                        editForm.NameText.Tag = LI.Text
                        editForm.NameText.Text = LI.Text
                        ' PaySize is edited as SMSInformCost, and StartCost, DayOrMonth2 and
                        ' ServiceFeeDate use the SMS page's own boxes.
                        editForm.SMSInformCost.Text = smssi.PaySize
                        editForm.SMSInformOnOff.Checked = smssi.IsVisible
                        editForm.SMSInformPayAfterDay.SelectedIndex = 1 - Int(smssi.PayAfterDay)
                        editForm.SMSInformStartCost.Text = smssi.StartCost
                        editForm.DayOrMonth0.SelectedIndex = smssi.DayOrMonth2
                        editForm.ServiceFeeDate0.Text = smssi.ServiceFeeDate
                        editForm.Comment3.Text = smssi.Comment
                        editForm.LinkedGUIDs.AddRange(smssi.LinkedGUIDs)

                    Else : Exit Sub
                    End If

                ' Email-information service, parallel to the SMS branch but using the email
                ' controls, DayOrMonth3, ServiceFeeDate3 and Comment4.
                Case 6
                    editForm.Text = Strings(1149)  ' "Услуга Email-Информирования"
                    editForm.TypeText.SelectedIndex = 6
                    Dim emailsi As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng(LI.Tag))
                    If Not IsNothing(emailsi) Then
                        editForm.NameText.Tag = LI.Text
                        editForm.NameText.Text = LI.Text
                        editForm.EmailInformCost.Text = emailsi.PaySize
                        editForm.EmailInformOnOff.Checked = emailsi.IsVisible
                        editForm.EmailInformPayAfterDay.SelectedIndex = 1 - Int(emailsi.PayAfterDay)
                        editForm.EmailInformStartCost.Text = emailsi.StartCost
                        editForm.DayOrMonth3.SelectedIndex = emailsi.DayOrMonth2
                        editForm.ServiceFeeDate3.Text = emailsi.ServiceFeeDate
                        editForm.Comment4.Text = emailsi.Comment
                        editForm.LinkedGUIDs.AddRange(emailsi.LinkedGUIDs)

                    Else : Exit Sub
                    End If

            End Select

            ' Only an OK result writes anything back; any other result leaves the objects
            ' untouched, and the Finally block disposes the dialog.
            If editForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Double quotes in the name become single quotes before any branch copies the
                ' name, so Plan "A" is stored as Plan 'A'.
                editForm.NameText.Text = editForm.NameText.Text.Replace("""", "'")
                Select Case LI.ImageIndex
                    Case 0, 7 ' Services, Abon. Tarif.
                        ' The object is looked up again by the same GUID; if it has disappeared
                        ' while the dialog was open, this branch saves nothing.
                        Dim si As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(LI.Tag)
                        If Not IsNothing(si) Then

                            ' Each numeric box whose text does not parse, including an empty one,
                            ' is overwritten with 0 so the implicit conversions in the assignments
                            ' below do not throw. For example, "abc" or "" in PaySize is stored as
                            ' 0.
                            If Not IsNumeric(editForm.PaySize.Text) Then editForm.PaySize.Text = 0
                            If Not IsNumeric(editForm.ChangeServiceTerms.Text) Then editForm.ChangeServiceTerms.Text = 0
                            If Not IsNumeric(editForm.StartCost.Text) Then editForm.StartCost.Text = 0
                            If Not IsNumeric(editForm.PaysLimit.Text) Then editForm.PaysLimit.Text = 0
                            If Not IsNumeric(editForm.ServiceFeeDate.Text) Then editForm.ServiceFeeDate.Text = 0

                            si.Comment = editForm.Comment2.Text
                            si.Name = editForm.NameText.Text
                            si.StartCost = editForm.StartCost.Text
                            si.PaySize = editForm.PaySize.Text
                            si.PayAfterDay = If(editForm.PayAfterDay.SelectedIndex = 0, True, False)
                            si.IsVisible = editForm.OnOff.Checked

                            si.GetoutAfterPeriod = editForm.ChangeServiceTerms.Text
                            si.UseTelnet = editForm.UseTelnet.Checked
                            si.DisableAfterNpays = editForm.DisableAfterNpays.Checked
                            si.PaysLimit = editForm.PaysLimit.Text
                            si.DisableOnStopClient = editForm.DisableOnStopClient.Checked
                            si.DayOrMonth2 = editForm.DayOrMonth2.SelectedIndex
                            si.ServiceFeeDate = editForm.ServiceFeeDate.Text
                            ' Keeps the fee day between 1 and 31: entering 0, 32, or a non-numeric
                            ' value (already turned into 0 above) stores 1.
                            If si.ServiceFeeDate < 1 Or si.ServiceFeeDate > 31 Then si.ServiceFeeDate = 1
                            si.PartFee = editForm.PartFee.Checked
                            si.PayOnEnable = editForm.PayOnEnable.Checked

                            si.PayIfClientStoped = editForm.PayIfClientStoped.Checked
                            ' Tguid stays 0 when no connection is selected, or when GetTelnetGUID
                            ' throws, because the empty Catch swallows the error.
                            Dim Tguid As Int64 = 0
                            Try
                                If editForm.TelnetConnectionsList.SelectedIndex > -1 Then
                                    Tguid = FindIndexCore.GetTelnetGUID(editForm.TelnetConnectionsList)
                                Else : Tguid = 0
                                End If
                            Catch ex As Exception

                            End Try
                            si.TelnetConnection = Tguid
                            si.OnCommands = editForm.OnCommands.Text
                            si.OffCommands = editForm.OffCommands.Text


                            si.UseScript = editForm.UseScript.Checked
                            Try
                                ' Combo indexes 0 and -1 both store GUID 0, and index n stores the
                                ' GUID of script n - 1. If the On assignment succeeds and the Off
                                ' one throws, the On value is kept, because the empty Catch only
                                ' stops the second line.
                                si.LinkedOnScriptGUID = If(editForm.ScriptsList1.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList1.SelectedIndex - 1).GUID, 0)
                                si.LinkedOffScriptGUID = If(editForm.ScriptsList2.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList2.SelectedIndex - 1).GUID, 0)
                            Catch ex As Exception

                            End Try


                            ' The linked GUIDs are replaced by the dialog's list rather than
                            ' merged with it.
                            si.LinkedGUIDs.Clear()
                            si.LinkedGUIDs.AddRange(editForm.LinkedGUIDs)

                            ' The first entry of the dialog's root list becomes the primary root,
                            ' and an empty list sets it to 0.
                            If editForm.MyRootService2.Count > 0 Then
                                si.RootService = editForm.MyRootService2(0)
                            Else : si.RootService = 0
                            End If

                            si.RootService2.Clear()
                            ' RootService2 receives the whole list, including the primary, which
                            ' the next line removes. For example, a list of [1500, 2000] gives
                            ' RootService 1500 and RootService2 [2000].
                            si.RootService2.AddRange(editForm.MyRootService2)

                            ' Taking the primary out of the secondary list keeps it from being
                            ' counted twice in the root summary built on the next edit.
                            Try : si.RootService2.Remove(si.RootService) : Catch : End Try


                            si.FeeAfterNpays = editForm.FeeAfterNpays.Text

                            ' The flag is set only when SVCc exists; the turbo, delayed-fee and
                            ' reservation branches set their own flags instead.
                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Services = True
                        End If
                        ' Only this branch refreshes ServicesList before the shared
                        ' RefRootServices call.
                        ServicesList.Refresh()
                    Case 1
                        Dim si As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(LI.Tag)
                        If Not IsNothing(si) Then
                            ' Same zero fallback as above, applied to the two numeric boxes on
                            ' this page.
                            If Not IsNumeric(editForm.PaySize2.Text) Then editForm.PaySize2.Text = 0
                            If Not IsNumeric(editForm.GetoutAfterPeriod2.Text) Then editForm.GetoutAfterPeriod2.Text = 0

                            si.Name = editForm.NameText.Text
                            si.Comment = editForm.Comment.Text

                            si.PaySize = editForm.PaySize2.Text
                            si.PayAfterDay2 = editForm.PayAfterDay2.SelectedIndex
                            si.GetoutAfterPeriod = editForm.GetoutAfterPeriod2.Text
                            ' ShutdownTime is the start of the calendar selection plus HH hours
                            ' and MM minutes, both converted implicitly from text. For example, a
                            ' selection starting at midnight with HH "14" and MM "30" gives 14:30
                            ' of that day; text that does not convert throws and reaches the outer
                            ' Catch.
                            si.ShutdownTime = editForm.MonthCalendar1.SelectionRange.Start.AddHours(editForm.HH.Text).AddMinutes(editForm.MM.Text)
                            si.IsVisible = editForm.IsVisible2.Checked
                            ' Same guarded telnet lookup as the first branch: 0 when nothing is
                            ' selected or when the lookup fails.
                            Dim Tguid As Int64 = 0
                            Try
                                If editForm.TelnetConnectionsList2.SelectedIndex > -1 Then
                                    Tguid = FindIndexCore.GetTelnetGUID(editForm.TelnetConnectionsList2)
                                Else : Tguid = 0
                                End If
                            Catch ex As Exception
                            End Try
                            si.UseTelnet = editForm.UseTelnet2.Checked
                            si.TelnetConnection = Tguid

                            si.OnCommands = editForm.OnCommands2.Text
                            si.OffCommands = editForm.OffCommands2.Text

                            si.UseScript = editForm.UseScript2.Checked
                            Try
                                si.LinkedOnScriptGUID = If(editForm.ScriptsList2_1.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList2_1.SelectedIndex - 1).GUID, 0)
                                si.LinkedOffScriptGUID = If(editForm.ScriptsList2_2.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList2_2.SelectedIndex - 1).GUID, 0)
                            Catch ex As Exception
                            End Try

                            si.LinkedGUIDs.Clear()
                            si.LinkedGUIDs.AddRange(editForm.LinkedGUIDs)

                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Services = True
                        End If

                    Case 2 ' Turbo-Button
                        Dim ti As TurboInfo = FindIndexCore.FindTurboFromGUID(LI.Tag)
                        If Not IsNothing(ti) Then
                            ' Zero fallback for all five turbo numbers before they are converted.
                            If Not IsNumeric(editForm.TurboLen.Text) Then editForm.TurboLen.Text = 0
                            If Not IsNumeric(editForm.TurboProz.Text) Then editForm.TurboProz.Text = 0
                            If Not IsNumeric(editForm.TurboCost.Text) Then editForm.TurboCost.Text = 0
                            If Not IsNumeric(editForm.TurboPause.Text) Then editForm.TurboPause.Text = 0
                            If Not IsNumeric(editForm.TurboProzTx.Text) Then editForm.TurboProzTx.Text = 0


                            ti.Name = editForm.NameText.Text
                            ti.TurboType = editForm.TurboType.SelectedIndex
                            ti.TurboLen = editForm.TurboLen.Text
                            ti.TurboProzRx = editForm.TurboProz.Text
                            ti.TurboProzTx = editForm.TurboProzTx.Text
                            ti.TurboCost = editForm.TurboCost.Text
                            ti.TurboPause = editForm.TurboPause.Text
                            ti.PayWithSubscriptionFee = editForm.PayWithSubscriptionFee.Checked

                            ti.UseTelnet = editForm.UseTelnet4.Checked
                            ' GetTelnetGUID is called here without a selection check or a local
                            ' Try. An exception from it therefore goes to the outer Catch, after
                            ' the turbo fields above have already been assigned.
                            ti.TelnetConnection = FindIndexCore.GetTelnetGUID(editForm.TelnetConnectionsList4)
                            ti.OnCommands = editForm.OnCommands4.Text
                            ti.OffCommands = editForm.OffCommands4.Text

                            ti.UseScript = editForm.UseScript4.Checked
                            Try
                                ti.LinkedOnScriptGUID = If(editForm.ScriptsList4_1.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList4_1.SelectedIndex - 1).GUID, 0)
                                ti.LinkedOffScriptGUID = If(editForm.ScriptsList4_2.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList4_2.SelectedIndex - 1).GUID, 0)
                            Catch ex As Exception
                            End Try

                            ' Sets the turbo flag rather than the services flag.
                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Turbos = True
                        End If

                    Case 3 ' Delayed Fee
                        Dim di As DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(LI.Tag)
                        If Not IsNothing(di) Then

                            If Not IsNumeric(editForm.DelayedFeeAddMoney.Text) Then editForm.DelayedFeeAddMoney.Text = 0
                            If Not IsNumeric(editForm.DelayedFeeAddDays.Text) Then editForm.DelayedFeeAddDays.Text = 0
                            If Not IsNumeric(editForm.DelayedFeeLen.Text) Then editForm.DelayedFeeLen.Text = 0
                            If Not IsNumeric(editForm.DelayedFeeCost.Text) Then editForm.DelayedFeeCost.Text = 0
                            If Not IsNumeric(editForm.CashFromDaysMin.Text) Then editForm.CashFromDaysMin.Text = 0
                            If Not IsNumeric(editForm.FastReturn_NoFee_Size.Text) Then editForm.FastReturn_NoFee_Size.Text = 0

                            di.Name = editForm.NameText.Text
                            di.Enabled = editForm.DelayedFeeOnOff.Checked
                            di.DelayedFeeAddMoney = editForm.DelayedFeeAddMoney.Text
                            ' Converted explicitly with CLng, while the other delayed-fee numbers
                            ' rely on implicit conversion.
                            di.DelayedFeeAddDays = CLng(editForm.DelayedFeeAddDays.Text)
                            di.DelayedFeeLen = editForm.DelayedFeeLen.Text
                            di.DelayedFeeCost = editForm.DelayedFeeCost.Text
                            di.DelayedFeeOnlyOneInMonth = editForm.DelayedFeeOnlyOnInMonth.Checked
                            di.DelayedFeeOnlyNegative = editForm.DelayedFeeOnlyNegative.Checked
                            di.CashFromDays = editForm.CashFromDays.Checked
                            di.CashFromDaysMin = editForm.CashFromDaysMin.Text
                            di.IfPayLarger = editForm.IfPayLarger.Checked
                            di.AsTarifCost = editForm.AsTarifCost.Checked
                            di.UseDaysCalculation = editForm.UseDaysCalculation.Checked
                            di.AutoFinish = editForm.AutoFinish.Checked
                            di.FastReturn_NoFee = editForm.FastReturn_NoFee.Checked
                            di.AutoEndIfClientStoped = editForm.AutoEndIfClientStoped.Checked
                            ' Only this field has BadDecimalSeparator replaced by
                            ' GoodDecimalSeparator before conversion; the other delayed-fee
                            ' numbers are taken as typed.
                            di.FastReturn_NoFee_Size = editForm.FastReturn_NoFee_Size.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)

                            di.UseTelnet = editForm.UseTelnet3.Checked
                            ' Same direct GetTelnetGUID call as in the turbo branch; a failure
                            ' here ends the save at the outer Catch.
                            di.TelnetConnection = FindIndexCore.GetTelnetGUID(editForm.TelnetConnectionsList3)
                            di.OnCommands = editForm.OnCommands3.Text
                            di.OffCommands = editForm.OffCommands3.Text

                            di.UseScript = editForm.UseScript3.Checked
                            Try
                                di.LinkedOnScriptGUID = If(editForm.ScriptsList3_1.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList3_1.SelectedIndex - 1).GUID, 0)
                                di.LinkedOffScriptGUID = If(editForm.ScriptsList3_2.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList3_2.SelectedIndex - 1).GUID, 0)
                            Catch ex As Exception
                            End Try

                            ' Sets the delayed-fee flag, again only when SVCc exists.
                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_DelayedFees = True
                        End If

                    Case 4
                        Dim ri As ReservingInfo = FindIndexCore.FindReservationFromGUID(LI.Tag)
                        If Not IsNothing(ri) Then

                            If Not IsNumeric(editForm.MaxReservingDays.Text) Then editForm.MaxReservingDays.Text = 0
                            If Not IsNumeric(editForm.MinReservingDays.Text) Then editForm.MinReservingDays.Text = 0
                            If Not IsNumeric(editForm.ReservingCost.Text) Then editForm.ReservingCost.Text = 0

                            ri.Name = editForm.NameText.Tag
                            ri.Name = editForm.NameText.Text
                            ri.Enabled = editForm.ReservingOnOff.Checked
                            ri.MaxReservingDays = editForm.MaxReservingDays.Text
                            ri.MinReservingDays = editForm.MinReservingDays.Text
                            ri.ReservingCost = editForm.ReservingCost.Text
                            ri.StartAtFeeDate = editForm.StartAtFeeDate.Checked
                            ri.StartIfBlocked = editForm.StartIfBlocked.Checked
                            ri.UseTelnet = editForm.UseTelnet5.Checked
                            ' Same direct telnet lookup as in the turbo and delayed-fee branches.
                            ri.TelnetConnection = FindIndexCore.GetTelnetGUID(editForm.TelnetConnectionsList5)
                            ri.OnCommands = editForm.OnCommands5.Text
                            ri.OffCommands = editForm.OffCommands5.Text

                            ri.UseScript = editForm.UseScript5.Checked
                            Try
                                ri.LinkedOnScriptGUID = If(editForm.ScriptsList5_1.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList5_1.SelectedIndex - 1).GUID, 0)
                                ri.LinkedOffScriptGUID = If(editForm.ScriptsList5_2.SelectedIndex >= 1, MyParams.ScriptsList(editForm.ScriptsList5_2.SelectedIndex - 1).GUID, 0)
                            Catch ex As Exception
                            End Try

                            ' Sets the reservation flag.
                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Reservs = True

                        End If

                    ' SMS save: PayAfterDay is True only for index 0, and PayAfterDay2 also keeps
                    ' the raw index.
                    Case 5
                        Dim smssi As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(LI.Tag)
                        If Not IsNothing(smssi) Then

                            If Not IsNumeric(editForm.SMSInformCost.Text) Then editForm.SMSInformCost.Text = 0
                            If Not IsNumeric(editForm.SMSInformStartCost.Text) Then editForm.SMSInformStartCost.Text = 0
                            ' The fee day is forced to a number and then converted with CInt,
                            ' which rounds halves to the even neighbour, so 2.5 becomes 2.
                            If Not IsNumeric(editForm.ServiceFeeDate0.Text) Then editForm.ServiceFeeDate0.Text = 0
                            smssi.Name = editForm.NameText.Text
                            smssi.PaySize = editForm.SMSInformCost.Text
                            smssi.IsVisible = editForm.SMSInformOnOff.Checked
                            ' Linked GUIDs are replaced by the dialog's list, as in the other
                            ' service branches.
                            smssi.LinkedGUIDs.Clear()
                            smssi.LinkedGUIDs.AddRange(editForm.LinkedGUIDs)
                            smssi.StartCost = editForm.SMSInformStartCost.Text
                            smssi.PayAfterDay = If(editForm.SMSInformPayAfterDay.SelectedIndex = 0, True, False)
                            smssi.PayAfterDay2 = editForm.SMSInformPayAfterDay.SelectedIndex
                            smssi.DayOrMonth2 = editForm.DayOrMonth0.SelectedIndex
                            smssi.ServiceFeeDate = CInt(editForm.ServiceFeeDate0.Text)
                            smssi.Comment = editForm.Comment3.Text

                            ' SMS services share the services flag with the ordinary services.
                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Services = True
                        End If

                    ' Email save mirrors the SMS save, using the email page's controls.
                    Case 6
                        ' "Услуга Email-Информирования"
                        Dim emailsi As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(LI.Tag)
                        If Not IsNothing(emailsi) Then

                            If Not IsNumeric(editForm.EmailInformCost.Text) Then editForm.EmailInformCost.Text = 0
                            If Not IsNumeric(editForm.EmailInformStartCost.Text) Then editForm.EmailInformStartCost.Text = 0
                            If Not IsNumeric(editForm.ServiceFeeDate3.Text) Then editForm.ServiceFeeDate3.Text = 0
                            emailsi.Name = editForm.NameText.Text
                            emailsi.PaySize = editForm.EmailInformCost.Text
                            emailsi.IsVisible = editForm.EmailInformOnOff.Checked
                            emailsi.LinkedGUIDs.Clear()
                            emailsi.LinkedGUIDs.AddRange(editForm.LinkedGUIDs)
                            emailsi.StartCost = editForm.EmailInformStartCost.Text
                            emailsi.PayAfterDay = If(editForm.EmailInformPayAfterDay.SelectedIndex = 0, True, False)
                            emailsi.PayAfterDay2 = editForm.EmailInformPayAfterDay.SelectedIndex
                            emailsi.DayOrMonth2 = editForm.DayOrMonth3.SelectedIndex
                            emailsi.ServiceFeeDate = CInt(editForm.ServiceFeeDate3.Text)
                            emailsi.Comment = editForm.Comment4.Text

                            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Services = True
                        End If

                End Select
                ' Runs after every accepted edit, whatever kind of entry was edited.
                RefRootServices()
                ' Disposed here and set to Nothing so the Finally block does not dispose it a
                ' second time.
                editForm.Dispose()
                editForm = Nothing
            End If
        Catch ex As Exception
            ' Logs the exception; the method then ends without reverting any assignments already
            ' made.
            ErrorToLog(ex, "", False, True)


        Finally
            ' Disposes the dialog on every path that did not already do so: a cancelled dialog, an
            ' exit for a missing object, or an exception.
            If Not IsNothing(editForm) Then editForm.Dispose()
        End Try
    End Sub


End Class
End Namespace
