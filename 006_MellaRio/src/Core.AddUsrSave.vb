' Handles the save button of the AddUsr form: it turns the form's inputs into a user record and
' queues that record for the service. The form's Tag picks the mode. Tag 0 checks the required
' fields and adds one new user. Tag 1 rebuilds and re-sends every user in SelectedUsers, and any
' other value only re-marks the name, login and IP boxes. Required fields come from
' MyParams.RequiredFields; the check warns once, then highlights every other gap. Results go out
' as ADD_USER or EDIT_USER commands on SVC_Connector.CMD_Stack2, each tagged with a fresh 15-digit
' id later passed to GetWaiter, and the form's BreakCreation and BreakAction flags carry the
' decision to stop.
Partial Module Core

    'Занесение собственных полей формы в БД
    Friend Sub AddUsr_Button1_Click(ByVal sender As AddUsr, ByVal e As EventArgs)
        ' Both flags are cleared at the start of each click, so a refusal from an earlier click
        ' does not carry over. Branches below set BreakCreation when they refuse the save, and the
        ' Catch block sets it on any exception.
        Try
            sender.BreakAction = False
            sender.BreakCreation = False

            ' A blank login is filled from the name only when both the login box and its frame are
            ' enabled. For example, name "ivanov" with an empty login gives login "ivanov" before
            ' CheckInput runs.
            If sender.LoginText.Enabled And sender.UserFrame.Enabled And sender.LoginText.Text.Length = 0 Then
                sender.LoginText.Text = sender.NameText.Text
            End If

            ' CheckInput sees the text before the Clean calls below. A False result stops the
            ' click with BreakCreation set, and nothing is cleaned or saved.
            If Not sender.CheckInput() Then
                sender.BreakCreation = True
                Exit Sub
            End If

            ' The IP, MAC and login boxes are normalized in place, and spaces at both ends of the
            ' IP text are then trimmed. GetUserInfo therefore later works from the cleaned values.
            CleanIP(sender.IpText)
            CleanMAC(sender.MacText)
            CleanName(sender.LoginText)
            sender.IpText.Text = sender.IpText.Text.Trim(" ")

            ' This call comes before the required-field pass, whose numeric branch reads
            ' sender.Fields and sender.Fields2 for custom fields.
            sender.SaveFieldValue()

            ' RedFields is emptied on every click because the second validation pass adds the GUID
            ' of each empty custom field. Entries from a previous attempt must not survive into
            ' this one.
            sender.RedFields.Clear()

            ' A birth date already drawn in Bad_Data_Color is refused before any mode-specific
            ' work: message 1578 is shown and focus moves to the date.
            If sender.BornDate.ForeColor = Bad_Data_Color Then
                GetYesOrNo(Strings(1578), "", MsgBoxStyle.Exclamation, 3)
                sender.BornDate.Focus()
                Exit Sub
            End If

            ' Tag 0 is the add-one-user mode; the Else branch handles Tag 1 (bulk edit of
            ' SelectedUsers) and every other Tag value.
            If sender.Tag = 0 Then
                ' With CreatingMany set, the whole required-field pass is skipped and the flow
                ' goes straight to the BreakCreation check and user creation.
                If Not sender.CreatingMany Then
                    ' fRaised records that the one warning for this click has been shown. Before
                    ' that, the first empty field gets a message and focus; after it, empty fields
                    ' are only colored.
                    Dim fRaised = False
                    ' A company name longer than two characters after trimming waives the FIO,
                    ' HomeTel, MobTel and Passport requirements. For example, "ABC" (3) waives
                    ' them and "AB" (2) does not; waived boxes are painted back to the window
                    ' color.
                    Dim FIOnor = sender.Company.Text.Trim.Length > 2

' L1 sits before the For, so each GoTo L1 restarts the loop at i = 0. The first empty field shows
' its warning, sets fRaised and jumps here. The second pass then paints every empty required field
' with BadColor and resets filled ones. Every jump is guarded by fRaised being False, so at most
' one restart happens.
L1:
                    ' Each entry is either a fixed key matched by a Case label or a numeric string
                    ' naming a custom field, handled in Case Else. An entry that matches no label
                    ' and is not numeric is ignored.
                    For i = 0 To MyParams.RequiredFields.Count - 1
                        Select Case MyParams.RequiredFields(i)
                            ' Each simple key follows the same pattern. An empty box either
                            ' triggers RequiredMessage (first pass) or is painted BadColor (second
                            ' pass). A filled box is painted back to the window color, which
                            ' clears a highlight left by an earlier click.
                            Case "IP"
                                If sender.IpText.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.IpText.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.IpText)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.IpText.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "MAC"
                                If sender.MacText.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.MacText.BackColor = sender.BadColor

                                    Else
                                        sender.RequiredMessage(sender.MacText)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.MacText.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Data1"
                                If sender.DataText1.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.DataText1.BackColor = sender.BadColor

                                    Else
                                        sender.RequiredMessage(sender.DataText1)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.DataText1.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Data2"
                                If sender.DataText2.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.DataText2.BackColor = sender.BadColor

                                    Else
                                        sender.RequiredMessage(sender.DataText2)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.DataText2.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            ' Tariff, Group and GroupAcc are combo boxes, so their branch works
                            ' differently from RequiredMessage. It sets BreakCreation itself,
                            ' shows message 1705, focuses the matching link label and runs that
                            ' label's LinkClicked handler as if it had been clicked with the left
                            ' button.
                            Case "Tariff"
                                If sender.TarifsBOX.Text.Length = 0 Then
                                    If fRaised Then
                                        ' On the second pass the tariff box also switches to Flat
                                        ' style; once filled it is set back to Standard.
                                        sender.TarifsBOX.BackColor = sender.BadColor
                                        sender.TarifsBOX.FlatStyle = FlatStyle.Flat
                                    Else
                                        ' BreakCreation is set here directly, so the exit check
                                        ' after the loop stops the add even though the loop still
                                        ' runs its second pass.
                                        sender.BreakCreation = True
                                        GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
                                        sender.TariffLabel.Focus()
                                        sender.TariffLabel_LinkClicked(sender.TariffLabel, New LinkLabelLinkClickedEventArgs(Nothing, MouseButtons.Left))
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.TarifsBOX.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.TarifsBOX.FlatStyle = FlatStyle.Standard
                                End If

                            Case "Group"
                                If sender.GroupsBOX.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.GroupsBOX.BackColor = sender.BadColor
                                    Else
                                        sender.BreakCreation = True
                                        GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
                                        sender.GroupLabel.Focus()
                                        sender.GroupLabel_LinkClicked(sender.GroupLabel, New LinkLabelLinkClickedEventArgs(Nothing, MouseButtons.Left))
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.GroupsBOX.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.GroupsBOX.FlatStyle = FlatStyle.Standard
                                End If

                            Case "GroupAcc"
                                If sender.MoneyAccountsBOX.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.MoneyAccountsBOX.BackColor = sender.BadColor
                                    Else
                                        sender.BreakCreation = True
                                        GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
                                        sender.MoneyAccLabel.Focus()
                                        sender.MoneyAccLabel_LinkClicked(sender.MoneyAccLabel, New LinkLabelLinkClickedEventArgs(Nothing, MouseButtons.Left))
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.MoneyAccountsBOX.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.MoneyAccountsBOX.FlatStyle = FlatStyle.Standard
                                End If
                            ' FIO checks the FIO and FIO1 boxes separately. The first empty one
                            ' triggers the restart, and on the second pass both can be painted.
                            Case "FIO"
                                If FIOnor Then
                                    sender.FIO.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.FIO1.BackColor = Color.FromKnownColor(KnownColor.Window)
                                Else
                                    If sender.FIO.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.FIO.BackColor = sender.BadColor
                                        Else
                                            ' From FIO onward, RequiredMessage is called with a
                                            ' second argument of 0. The IP, MAC, Data1 and Data2
                                            ' branches call it with the control alone.
                                            sender.RequiredMessage(sender.FIO, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.FIO.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.FIO1.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.FIO1.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.FIO1, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.FIO1.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                End If
                            Case "HomeTel"
                                If FIOnor Then
                                    sender.HomeTel.BackColor = Color.FromKnownColor(KnownColor.Window)
                                Else
                                    If sender.HomeTel.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.HomeTel.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.HomeTel, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.HomeTel.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                End If
                            Case "MobTel"
                                If FIOnor Then
                                    sender.MobTel.BackColor = Color.FromKnownColor(KnownColor.Window)
                                Else
                                    If sender.MobTel.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.MobTel.BackColor = sender.BadColor

                                        Else
                                            sender.RequiredMessage(sender.MobTel, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.MobTel.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                End If
                            ' Address has no text box of its own. ADR_LBL counts as empty when its
                            ' text is blank or still equals ADR_LBL_Etalon.
                            Case "Address"
                                If sender.ADR_LBL.Text.Length = 0 Or sender.ADR_LBL.Text = sender.ADR_LBL_Etalon Then
                                    ' On the first miss, the handler opens tab 0, runs the label's
                                    ' click handler and leaves the Sub at once, so keys listed
                                    ' after Address are not checked on that click. On the second
                                    ' pass a missing address gets no highlight.
                                    If fRaised Then
                                    Else
                                        GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
                                        sender.PersonalTabControl.SelectedIndex = 0
                                        sender.ADR_LBL_LinkClicked(sender.ADR_LBL, Nothing)
                                        sender.BreakCreation = True
                                        fRaised = True
                                        Exit Sub
                                    End If
                                End If
                            ' Passport covers seven boxes, checked in this order: PassportVidan,
                            ' PassportDate, PassportCode, PassportSeria, PassportNumber, ADR2 and
                            ' BornDate. The first empty one in that order is the one that gets the
                            ' message.
                            Case "Passport"
                                If FIOnor Then
                                    sender.PassportVidan.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.PassportCode.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.PassportDate.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.PassportCode.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.PassportSeria.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.PassportNumber.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    sender.ADR2.BackColor = Color.FromKnownColor(KnownColor.Window)

                                Else
                                    If sender.PassportVidan.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.PassportVidan.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.PassportVidan, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.PassportVidan.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.PassportDate.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.PassportDate.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.PassportDate, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.PassportDate.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.PassportCode.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.PassportCode.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.PassportCode, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.PassportCode.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.PassportSeria.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.PassportSeria.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.PassportSeria, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.PassportSeria.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.PassportNumber.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.PassportNumber.BackColor = sender.BadColor

                                        Else
                                            sender.RequiredMessage(sender.PassportNumber, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.PassportNumber.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.ADR2.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.ADR2.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.ADR2, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.ADR2.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If
                                    If sender.BornDate.Text.Length = 0 Then
                                        If fRaised Then
                                            sender.BornDate.BackColor = sender.BadColor
                                        Else
                                            sender.RequiredMessage(sender.BornDate, 0)
                                            fRaised = True
                                            GoTo L1
                                        End If
                                    Else
                                        sender.BornDate.BackColor = Color.FromKnownColor(KnownColor.Window)
                                    End If


                                End If


                            ' The Email key is checked against the REK box.
                            Case "Email"
                                If sender.REK.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.REK.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.REK, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.REK.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            ' The keys ICQ and Telegram both check the Telegram box, and Skype and
                            ' WhatsApp both check the WhatsApp box. Either spelling in
                            ' RequiredFields makes that box required.
                            Case "ICQ", "Telegram"
                                If sender.Telegram.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.Telegram.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.Telegram, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.Telegram.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Skype", "WhatsApp"
                                If sender.WhatsApp.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.WhatsApp.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.WhatsApp, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.WhatsApp.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "MAX"
                                If sender.MAX.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.MAX.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.MAX, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.MAX.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            ' Comment1 to Comment4 map to PrimText, Prim2Text, Prim3Text and
                            ' Prim4Text, and Inform1/Inform2 map to InformText/InformText2. All
                            ' use the same two-pass pattern.
                            Case "Comment1"
                                If sender.PrimText.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.PrimText.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.PrimText, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.PrimText.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Comment2"
                                If sender.Prim2Text.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.Prim2Text.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.Prim2Text, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.Prim2Text.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Comment3"
                                If sender.Prim3Text.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.Prim3Text.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.Prim3Text, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.Prim3Text.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Comment4"
                                If sender.Prim4Text.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.Prim4Text.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.Prim4Text, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.Prim4Text.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If

                            Case "Inform1"
                                If sender.InformText.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.InformText.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.InformText, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.InformText.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case "Inform2"
                                If sender.InformText2.Text.Length = 0 Then
                                    If fRaised Then
                                        sender.InformText2.BackColor = sender.BadColor
                                    Else
                                        sender.RequiredMessage(sender.InformText2, 0)
                                        fRaised = True
                                        GoTo L1
                                    End If
                                Else
                                    sender.InformText2.BackColor = Color.FromKnownColor(KnownColor.Window)
                                End If
                            Case Else
                                ' A numeric entry is converted to Long for FindFields, while the
                                ' original string is compared with each value's
                                ' FieldGUID.ToString. For example, entry "1024" looks up field
                                ' 1024 and matches values whose FieldGUID prints as "1024". An
                                ' entry that FindFields does not resolve is skipped.
                                If IsNumeric(MyParams.RequiredFields(i)) Then
                                    Dim pp As Long = MyParams.RequiredFields(i)
                                    Dim fld As Settings.Fields = FindFields(pp)

                                    If Not IsNothing(fld) Then
                                        ' fRrequired ends True only if a value with this GUID
                                        ' exists and is non-empty; with no matching value the
                                        ' field counts as missing. For an array value only element
                                        ' 0 is checked, and an empty element 0 ends the search. An
                                        ' empty scalar clears the flag but the search continues,
                                        ' so a later matching non-empty value can set it again.
                                        Dim fRrequired As Boolean = False
                                        ' Non-Stock fields are searched in sender.Fields and shown
                                        ' on tab 2 through FieldsList. Stock fields are searched
                                        ' in sender.Fields2 and shown on tab 3 through
                                        ' FieldsList2.
                                        If fld.FieldType <> FieldTypeInfo.Stock Then
                                            For j = 0 To sender.Fields.Count - 1
                                                Dim fav = sender.Fields(j)
                                                If fav.FieldGUID.ToString = MyParams.RequiredFields(i) Then
                                                    fRrequired = True
                                                    If IsArray(fav.FieldValue) Then
                                                        If fav.FieldValue(0).ToString.Length = 0 Then
                                                            fRrequired = False
                                                            Exit For
                                                        End If
                                                    Else
                                                        If fav.FieldValue.ToString.Length = 0 Then fRrequired = False
                                                    End If
                                                End If
                                            Next
                                            If Not fRrequired Then
                                                ' On the second pass a missing custom field is only
                                                ' recorded in RedFields by its GUID. On the first,
                                                ' the branch ticks ShowAddFields if it is not
                                                ' already ticked and opens tab 2. It then selects
                                                ' the field's row, found by its index in
                                                ' MyFieldsList, before the restart.
                                                If fRaised Then
                                                    sender.RedFields.Add(fld.GUID)
                                                Else
                                                    GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
                                                    If Not sender.ShowAddFields.Checked Then sender.ShowAddFields.Checked = True
                                                    sender.PersonalTabControl.SelectedIndex = 2
                                                    sender.FieldsList.Focus()
                                                    sender.FieldsList.SelectedIndices.Clear()
                                                    sender.FieldsList.SelectedIndices.Add(sender.MyFieldsList.IndexOf(fld))
                                                    sender.BreakCreation = True
                                                    fRaised = True
                                                    GoTo L1
                                                End If
                                            End If
                                        Else
                                            ' Same check for Stock fields against sender.Fields2.
                                            ' The first miss opens tab 3 and selects the row found
                                            ' through MyFieldsList2.
                                            For j = 0 To sender.Fields2.Count - 1
                                                Dim fav = sender.Fields2(j)
                                                If fav.FieldGUID.ToString = MyParams.RequiredFields(i) Then
                                                    fRrequired = True
                                                    If IsArray(fav.FieldValue) Then
                                                        If fav.FieldValue(0).ToString.Length = 0 Then
                                                            fRrequired = False
                                                            Exit For
                                                        End If
                                                    Else
                                                        If fav.FieldValue.ToString.Length = 0 Then fRrequired = False
                                                    End If
                                                End If
                                            Next
                                            If Not fRrequired Then
                                                If fRaised Then
                                                    sender.RedFields.Add(fld.GUID)
                                                Else
                                                    GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
                                                    sender.PersonalTabControl.SelectedIndex = 3
                                                    sender.FieldsList2.Focus()
                                                    sender.FieldsList2.SelectedIndices.Clear()
                                                    sender.FieldsList2.SelectedIndices.Add(sender.MyFieldsList2.IndexOf(fld))
                                                    sender.BreakCreation = True
                                                    fRaised = True
                                                    GoTo L1
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                End If

                ' Whichever branch set BreakCreation during validation, the add stops here, before
                ' the OK button is disabled or anything is queued.
                If sender.BreakCreation Then Exit Sub

                ' The OK button is disabled first, and DoEvents lets the form paint that state
                ' before the slower work below.
                sender.OkButtonMain.Enabled = False
                Application.DoEvents()

                ' A tariff that FindTarifIndex resolves from the combo text and that has TIGroup
                ' set is refused. This applies when SyncToTI is on, TISyncDirection is False and
                ' the TI connection allows CanDeleteUsers; message 302 is shown and BreakCreation
                ' set.
                If MyParams.BillParams.SyncToTI Then
                    If Not MyParams.BillParams.TISyncDirection Then
                        If MyParams.TIConnectionInfo.CanDeleteUsers Then
                            Dim tarf_ind = FindTarifIndex(sender.TarifsBOX.Text)
                            If Not IsNothing(tarf_ind) Then
                                If tarf_ind.TIGroup Then
                                    sender.BreakCreation = True
                                    GetYesOrNo(Strings(302), "", MsgBoxStyle.Exclamation, 3)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If

                ' The activation limit is compared with the current user count. With USR_LIM = 50
                ' and 50 users present, the condition holds: BreakCreation is set and the message
                ' is built from string 99, the limit and string 100.
                If MyParams.Activation.USR_LIM <= UsersArray.Count Then
                    sender.BreakCreation = True
                    GetYesOrNo(Strings(99) & " " & MyParams.Activation.USR_LIM & " " & Strings(100), , MsgBoxStyle.Exclamation)
                End If

                ' The chosen dial-in index is kept in MyParams.LastDialInClient. The login
                ' fallback then repeats the one at the top without its enabled checks, covering
                ' the case where the login box or its frame was disabled then.
                MyParams.LastDialInClient = sender.DialIn_.SelectedIndex
                If sender.LoginText.Text.Length = 0 Then sender.LoginText.Text = sender.NameText.Text
                ' The new user's ShortGUID is put on DDU from GUIDforNewUser before DDU is passed
                ' to GetUserInfo, which returns the user object U.
                sender.DDU.Autorize._ShortGUID = sender.GUIDforNewUser
                Dim U = sender.GetUserInfo(sender.DDU)
                ' BreakAction was cleared at the top of the click, so True here means a step since
                ' then asked to abort. It is cleared again so the next click starts from False.
                If sender.BreakAction Then
                    sender.BreakAction = False
                    Exit Sub

                End If
                ' GUIDforNewUser is replaced right after use, so the next user added from this
                ' form gets a different value. GetRandomString is called with length 15 and the
                ' digits 0 to 9.
                sender.GUIDforNewUser = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

                ' FixedMAC is cleared when the IP box's Left, its horizontal position on the form
                ' in pixels, is under 7. The test reads the control's placement, not its text.
                If sender.IpText.Left < 7 Then U.Billing.FixedMAC = False
                ' A new user starts with both SMS flags True, its creation time set to Now and its
                ' fee date to Today (date only).
                U.Billing.CreationDate = Now
                U.Billing.SMSFirstSend = True
                U.Billing.SMSSecondSend = True
                U.Billing.FeeDate = Today
                ' The group is looked up by the combo text. A name that FindGroupIndex does not
                ' resolve falls back to NullGroup instead of leaving Nothing in Billing.Group.
                Dim GroupInd As Settings.GroupInfo = FindGroupIndex(sender.GroupsBOX.Text)
                If Not IsNothing(GroupInd) Then
                    U.Billing.Group = GroupInd
                Else
                    U.Billing.Group = NullGroup
                End If

                If sender.Tag = 0 Then sender.TicketsList.VirtualListSize = 0

                ' Dial-in index 0 or 1 turns DialIn off, and 2 or above turns it on; for example,
                ' SelectedIndex 2 gives DialIn = True.
                If sender.DialIn_.SelectedIndex < 2 Then U.Autorize.DialIn = False Else U.Autorize.DialIn = True
                ' For a user not yet in UsersArray, the ShortGUID is regenerated until
                ' FindUSRindexFromShortGUID finds no user holding it, so the new id does not
                ' collide with an existing one. A user already in the list keeps its id.
                If UsersArray.IndexOf(U) < 0 Then
                    While Not IsNothing(FindUSRindexFromShortGUID(U.Autorize.ShortGUID))
                        U.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    End While
                End If
                InitNewSearchUser(U)
                UsersArray.Add(U)
                ' The main list is filled again, so the new client shows there.
                If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
                ' gg is a random 15-digit command id. At most 999,999,999,999,999, it fits easily
                ' in a Long, whose maximum has 19 digits.
                Dim gg As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

                ' ADD_USER fields are joined with ChrW(1): the id, the user XML, then a change
                ' flag. Int of a Boolean gives -1 for True and 0 for False, so the last field is
                ' "-1" when the form has changed fields and "0" otherwise.
                SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info("ADD_USER" & ChrW(1) & gg & ChrW(1) & SLC3.GetUserXMLstring(U) & ChrW(1) & Int(sender.ChangedFields.Count > 0), gg))
                ' GetWaiter is called with the same gg that tags the queued command. The scheduled
                ' payments below are queued only after this call returns.
                GetWaiter(gg, False, True, 40, sender.NowClosing)
                ' Scheduled payments on NewUserObj go to CMD_Stack, not CMD_Stack2, as one
                ' ADD_SCHEDULED_PAY per entry. Each is keyed by the user's ShortGUID, with the pay
                ' date converted to UNIX time and a trailing 0.
                If Not IsNothing(sender.NewUserObj) Then
                    For Each pay_f In sender.NewUserObj.Billing.ScheduledPaying
                        SVC_Connector.CMD_Stack.Add("ADD_SCHEDULED_PAY" & ChrW(1) & sender.NewUserObj.Autorize.ShortGUID & ChrW(1) &
                                                    pay_f.GUID & ChrW(1) & DateToUNIXtime(pay_f.PayDate) & ChrW(1) & pay_f.PaySize & ChrW(1) & pay_f.Comment & ChrW(1) & pay_f.PeriodType & ChrW(1) &
                                                   0)
                    Next
                    ' The payment list is emptied after queuing, so the same payments are not
                    ' queued again with the next user.
                    sender.NewUserObj.Billing.ScheduledPaying.Clear()
                End If
                sender.ChangePool()
                ' Unless OptionalNoClearAddUserForm is set, the form is cleared for the next
                ' entry, with U passed along.
                If Not OptionalNoClearAddUserForm Then AddUsr_ClearForm(sender, U)
            Else
                ' Tag 1 re-saves every user in SelectedUsers with the form's values, and the form
                ' stays hidden for the whole run.
                If sender.Tag = 1 Then
                    sender.Visible = False
                    Dim t00 = Now
                    sender.IPIndex = 0
                    Dim F As ProgressForm = New ProgressForm
                    ' The bar runs from 0 to Count - 1, and the progress form is shown only for
                    ' more than one user. With a single user ShowMe is not called, but the form is
                    ' still closed at the end.
                    F.ProgressBar1.Maximum = sender.SelectedUsers.Count - 1
                    If sender.SelectedUsers.Count > 1 Then F.ShowMe(Strings(1415), sender)
                    ' gg keeps the id of the last queued EDIT_USER, which is the only one passed
                    ' to GetWaiter.
                    Dim gg As Long = -1
                    For t = 0 To sender.SelectedUsers.Count - 1
                        Dim ll = sender.SelectedUsers(t)
                        ' RecentlyLock is held while each user is rebuilt and its command queued.
                        ' The Exit Sub inside the block still releases it, as SyncLock does on any
                        ' exit.
                        SyncLock RecentlyLock
                            ' The old tariff name and IP list are copied before GetUserInfo runs,
                            ' so they can be compared with the values afterwards.
                            Dim oldTarif = ll.Billing.Tarif.Name
                            Dim oldIP_s As New List(Of String)
                            For j = 0 To ll.Autorize.IP_MAC.Count - 1
                                oldIP_s.Add(ll.Autorize.IP_MAC(j).IP)
                            Next

                            ' GetUserInfo receives the user together with its index from
                            ' FindUSRindexFromShortGUID3I and returns the rebuilt user U.
                            Dim U = sender.GetUserInfo(ll, FindUSRindexFromShortGUID3I(ll.Autorize.ShortGUID, 0))
                            If sender.BreakAction Then
                                sender.BreakAction = False
                                Exit Sub

                            End If

                            For i = 0 To ll.Autorize.IP_MAC.Count - 1
                                If (ll.ActiveState.Connected And ll.Autorize.DialIn) Then
                                    If oldIP_s.Count > i Then
                                        If Not ll.Autorize.IP_MAC(i).IP = oldIP_s(i) And (ll.Autorize.IP_MAC(i).IP.Length > 6 And oldIP_s(i).Length > 6) Then
                                            ll.ActiveState.Connected = False
                                        End If
                                    End If
                                End If

                            Next
                            ' From here on ll refers to the rebuilt U, so the settings below land
                            ' on the object that is serialized and sent.
                            ll = U

                            ' Same IpText.Left rule as in add mode. Otherwise an existing True
                            ' FixedMAC is kept and a False one takes the value of MakeFixedMac.
                            If sender.IpText.Left < 7 Then
                                ll.Billing.FixedMAC = False
                            Else
                                If Not ll.Billing.FixedMAC Then ll.Billing.FixedMAC = sender.MakeFixedMac
                            End If
                            ' A tariff change, detected by name, resets the fee date to Today. For
                            ' each entry of ConnectParams that LinkedToTik2 reports linked, it
                            ' calls SetUserMikrotikTraffic with -1, -1 and that connection's GUID.
                            If oldTarif <> ll.Billing.Tarif.Name Then
                                ll.Billing.FeeDate = Today

                                For k = 0 To MyParams.ConnectParams.Count - 1
                                    If ll.Billing.LinkedToTik2(k) Then
                                        ll.Billing.SetUserMikrotikTraffic(-1, -1, MyParams.ConnectParams(k).GUID)
                                    End If
                                Next
                            End If

                            ' ChangePool runs for each edited user whose new tariff is not
                            ' archived.
                            If Not ll.Billing.Tarif.Archive Then

                                sender.ChangePool()

                            End If
                            ' DoEvents runs only when t is a multiple of 100 (t = 0, 100, 200,
                            ' ...), so the UI gets a turn without paying that cost on every user.
                            If t Mod 100 = 0 Then Application.DoEvents()
                            RecentlyEdited.Add(New RecentlyEditedInfo(ll.Autorize.ShortGUID))
                            gg = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

                            ' EDIT_USER puts the flag before the XML and inverts the test used by
                            ' ADD_USER: Int(ChangedFields.Count = 0) is -1 when no fields changed
                            ' and 0 otherwise. The last field carries UseLoyalRecalc as -1 or 0 in
                            ' the same way.
                            SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info("EDIT_USER" & ChrW(1) & gg & ChrW(1) & Int(sender.ChangedFields.Count = 0) & ChrW(1) & SLC3.GetUserXMLstring(ll) & ChrW(1) & Int(sender.UseLoyalRecalc), gg))

                        End SyncLock


                        ' Only the last user's command id is passed to GetWaiter; earlier ones are
                        ' just queued.
                        If t = sender.SelectedUsers.Count - 1 Then
                            GetWaiter(gg, True, True, 40, sender.NowClosing)
                        End If
                        F.ProgressBar1.Value = t
                        ' When BreakCreation is set during the run, the progress form is closed
                        ' and the loop ends. F is set to Nothing so the cleanup after the loop
                        ' skips it.
                        If sender.BreakCreation Then
                            F.Close()
                            F.Dispose()
                            F = Nothing
                            Exit For
                        End If

                    Next


                    Dim t1 As Integer = (Now - t00).TotalMilliseconds

                    ' After the loop the form stays hidden and the MAC text is emptied. F is
                    ' closed here unless the break path already did it.
                    sender.Visible = False
                    sender.MacText.Text = ""
                    If Not IsNothing(F) Then
                        F.Close()
                        F.Dispose()
                        F = Nothing
                    End If
                End If
                ' In every mode except add (Tag 0), the name, login and IP boxes are drawn in
                ' Bad_Data_Color, and the name text is selected and focused.
                sender.NameText.ForeColor = Bad_Data_Color
                sender.LoginText.ForeColor = Bad_Data_Color
                sender.IpText.ForeColor = Bad_Data_Color
                sender.NameText.SelectAll()
                sender.NameText.Select()
            End If


            ' Every mode that reaches this point runs the form's Activated handler directly, with
            ' Nothing as its arguments.
            sender.AddUsr_Activated(sender, Nothing)

            ' LastRefStates is reset to Date.MinValue unless TemporaruStopActions is set.
            If Not TemporaruStopActions Then MyParams.LastRefStates = Date.MinValue

            ' UsrLbl is shown and Timer1 enabled in every mode; only Tag 1 then closes the form.
            sender.UsrLbl.Visible = True
            sender.Timer1.Enabled = True
            If sender.Tag = 1 Then sender.Close()
        Catch ex As Exception
            ' Any exception is written to the log and leaves BreakCreation True, the same flag the
            ' refusal paths above use.
            sender.BreakCreation = True
            ErrorToLog(ex)
        End Try
    End Sub
End Module
