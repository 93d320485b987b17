' Handlers on the MyConfig settings form that open preference dialogs for SMS payments, plugins,
' the Smotreshka TV service and Tinkoff. Most of them copy current values from MyParams into a
' modal dialog and write the edited fields back only when the user confirms with OK. Checkbox
' Click handlers open the matching dialog when a service is switched on. Two port boxes are
' filtered per key and range-checked as text changes. Errors are passed to ErrorToLog, except in
' the Tinkoff handler, which skips failing lines with On Error Resume Next.
Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads every SMS-payment setting into the dialog and saves them back on OK. The Using block
    ''' disposes the dialog whether the user confirms or cancels.
    ''' </summary>
    Private Sub Button41_Click(sender As System.Object, e As System.EventArgs) Handles Button41.Click
        Try
            Using frm As New SmsPay_Prefences()
            With MyParams
                frm.OnlinePayComm.Text = .OnlinePayComm_SMS
                frm.PORT.Text = .SmsPayment_Port
                frm.SmsPaymentReadInterval.Text = .SmsPaymentReadInterval
                ' Senders are joined with ", " so that the split on "," and trim on save gives the
                ' same list back: {"a","b"} is shown as "a, b" and saved again as "a" and "b".
                frm.SmsPaymentTrustedSenders.Text = Microsoft.VisualBasic.Join(.SmsPaymentTrustedSenders.ToArray, ", ")
                frm.SmsPaymentKeyWord.Text = .SmsPaymentKeyWord
                frm.SmsPaymentDeleteSmsAfterRead.Checked = .SmsPaymentDeleteSmsAfterRead
                frm.SmsPaymentLimit.Text = .SmsPaymentLimit

                frm.PinCode.Text = .SMSPaymentPIN
            End With
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                With MyParams
                    .SmsPaymentDeleteSmsAfterRead = frm.SmsPaymentDeleteSmsAfterRead.Checked
                    .SmsPayment_Port = frm.PORT.Text
                    ' A non-numeric limit (e.g. an empty field) keeps the previous value, as the
                    ' interval below does.
                    If IsNumeric(frm.SmsPaymentLimit.Text) Then .SmsPaymentLimit = CInt(frm.SmsPaymentLimit.Text)
                    .SMSPaymentPIN = frm.PinCode.Text
                    If IsNumeric(frm.SmsPaymentReadInterval.Text) Then
                        .SmsPaymentReadInterval = CInt(frm.SmsPaymentReadInterval.Text)
                    End If
                    .SmsPaymentKeyWord = frm.SmsPaymentKeyWord.Text
                    ' The list is rebuilt rather than merged. Each entry is trimmed and
                    ' lowercased, so " Bank,SHOP" is stored as "bank" and "shop".
                    .SmsPaymentTrustedSenders.Clear()
                    For Each TmpSender As String In Split(frm.SmsPaymentTrustedSenders.Text, ",")
                        TmpSender = Trim(TmpSender).ToLower
                        .SmsPaymentTrustedSenders.Add(TmpSender)
                    Next

                    ' The commission text has BadDecimalSeparator replaced by
                    ' GoodDecimalSeparator, so it is stored with a single separator form.
                    .OnlinePayComm_SMS = frm.OnlinePayComm.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)

                    ' All three lists are cleared and then filled from the same ParamsList rows.
                    ' Index i in each list therefore describes the same row, from columns 0, 1 and
                    ' 2, and the lists must stay the same length.
                    .SmsPaymentParams.Clear()
                    .SmsPaymentReplacedChars.Clear()
                    .SmsPaymentRemovedChars.Clear()
                    For Each Item As ListViewItem In frm.ParamsList
                        .SmsPaymentParams.Add(Item.SubItems(0).Text)
                        .SmsPaymentReplacedChars.Add(Item.SubItems(1).Text)
                        .SmsPaymentRemovedChars.Add(Item.SubItems(2).Text)
                    Next
                End With

                ' Set only when the background reader exists. Date.MinValue is earlier than any
                ' real date, so any message time compares as newer than this mark.
                If Not IsNothing(BG_SMS_Read) Then
                    BG_SMS_Read.LastSMSRead = Date.MinValue
                End If
            End If
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub UseSmsPayment_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseSmsPayment.CheckedChanged

    End Sub

    ''' <summary>
    ''' Click fires on user clicks, not when Checked is set from code. The dialog therefore opens
    ''' only when the user checks the box, and unchecking opens nothing.
    ''' </summary>
    Private Sub UseQiwi_Click(sender As System.Object, e As System.EventArgs) Handles UseQiwi.Click
        If UseQiwi.Checked Then
            Button39_Click(Me, Nothing)
        End If
    End Sub

    Private Sub UseSmsPayment_Click(sender As System.Object, e As System.EventArgs) Handles UseSmsPayment.Click
        If UseSmsPayment.Checked Then
            Button41_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Shows the plugins dialog modally and disposes it explicitly after it closes.
    ''' </summary>
    Private Sub Button42_Click(sender As System.Object, e As System.EventArgs) Handles Button42.Click
        Try
            Dim frm As New PluginsForm
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Button43_Click(sender As System.Object, e As System.EventArgs) Handles Button43.Click

    End Sub

    ''' <summary>
    ''' This handler uses CheckedChanged, so it also runs when Checked is set from code. The handler
    ''' it calls has an empty body.
    ''' </summary>
    Private Sub UseSber_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseSber.CheckedChanged
        If UseSber.Checked Then
            Button43_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' CheckMyInt filters keystrokes here, and CheckInt below checks the text against the bounds
    ''' 65535 and 1, the usable port range.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MikroREMOTE_Port.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub TextBox1_TextChanged_2(sender As Object, e As EventArgs) Handles MikroREMOTE_Port.TextChanged
        CheckInt(sender, True, 65535, 1)
    End Sub

    Private Sub MySQL_Port_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MySQL_Port.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub MySQL_Port_TextChanged(sender As Object, e As EventArgs) Handles MySQL_Port.TextChanged
        CheckInt(sender, True, 65535, 1)
    End Sub

    Private Sub Button44_Click(sender As System.Object, e As System.EventArgs) Handles Button44.Click
        Try
            Using frm As New Smotreshka_Prefences

            With MyParams
                frm.TV_URL.Text = .SmotreshkaURL
                frm.Smotreshka_By_Client.Checked = .Smotreshka_By_Client
                frm.Prefix.Text = .SmotreshkaPreffix
                frm.SmotreshkaNeedFIO.Checked = .SmotreshkaNeedFIO
                ' Stored options 1 to 3 select radio buttons 2 to 4. Any other value, such as 0,
                ' leaves all three as the designer set them.
                If .SmotreshkaLoginOption = 1 Then
                    frm.SmotreshkaLoginOption2.Checked = True
                ElseIf .SmotreshkaLoginOption = 2 Then
                    frm.SmotreshkaLoginOption3.Checked = True
                ElseIf .SmotreshkaLoginOption = 3 Then
                    frm.SmotreshkaLoginOption4.Checked = True
                End If
            End With

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The URL is trimmed and every "||" is removed before it is compared or stored.
                ' The prefix is cleaned the same way.
                Dim SmotreshkaURL = frm.TV_URL.Text.Trim.Replace("||", "")
                ' When the URL changes, every user's Smotreshka login and ID are blanked. An
                ' exception ends the loop early but is only logged, and the settings below are
                ' still saved.
                If MyParams.SmotreshkaURL <> SmotreshkaURL Then
                    Try
                        For i = UsersArray.Count - 1 To 0 Step -1
                            UsersArray(i).Billing.SmotreshkaLogin = ""
                            UsersArray(i).Billing.SmotreshkaUserID = ""
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False)
                    End Try
                End If

                MyParams.SmotreshkaURL = SmotreshkaURL
                MyParams.SmotreshkaPreffix = frm.Prefix.Text.Trim.Replace("||", "")
                MyParams.Smotreshka_By_Client = frm.Smotreshka_By_Client.Checked
                MyParams.SmotreshkaNeedFIO = frm.SmotreshkaNeedFIO.Checked
                ' This reverses the mapping used when loading: radio 2, 3 or 4 stores 1, 2 or 3,
                ' and with none of them checked it stores 0.
                Dim SmotreshkaLoginOption = 0
                If frm.SmotreshkaLoginOption2.Checked Then
                    SmotreshkaLoginOption = 1
                ElseIf frm.SmotreshkaLoginOption3.Checked Then
                    SmotreshkaLoginOption = 2
                ElseIf frm.SmotreshkaLoginOption4.Checked Then
                    SmotreshkaLoginOption = 3
                End If
                MyParams.SmotreshkaLoginOption = SmotreshkaLoginOption

            End If
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged_4(sender As System.Object, e As System.EventArgs) Handles UseSmotreshka.CheckedChanged

    End Sub

    Private Sub UseSmotreshka_Click(sender As System.Object, e As System.EventArgs) Handles UseSmotreshka.Click
        ' Reads Checked through late binding on sender. Only the UseSmotreshka checkbox is wired
        ' to this handler.
        If sender.checked Then
            Button44_Click(Me, Nothing)
        End If
    End Sub

    Private Sub ActivateTVModule_Click(sender As System.Object, e As System.EventArgs) Handles ActivateTVModule.Click
        ' Starts activation of the TV module, passing False as the second argument.
        StartActivation(ActivateModules.TV, False)
    End Sub

    Private Sub AutoLogin_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AutoLogin.CheckedChanged
        ' The JavaIP option can be changed only while AutoLogin is checked.
        JavaIP.Enabled = AutoLogin.Checked
    End Sub

    Private Sub JavaIP_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles JavaIP.CheckedChanged

    End Sub

    Private Sub UseTinkoff_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseTinkoff.CheckedChanged

    End Sub

    Private Sub UseTinkoff_Click(sender As System.Object, e As System.EventArgs) Handles UseTinkoff.Click
        If UseTinkoff.Checked Then
            Button45_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, any line that throws is skipped. For example, a failed assignment
    ''' leaves that one setting unchanged while the lines after it still run, and the dialog is
    ''' still disposed at the end.
    ''' </summary>
    Private Sub Button45_Click(sender As System.Object, e As System.EventArgs) Handles Button45.Click
        On Error Resume Next
        Dim frm As New Tinkoff_prefences()
        frm.Tinkoff_password.Text = MyParams.TinkoffPassword
        frm.Tinkoff_TerminalID.Text = MyParams.TinkoffTerminalID
        frm.OnlinePayComm.Text = MyParams.OnlinePayComm_Tinkoff
        frm.UseIPFilter.Checked = MyParams.UseTinkoffIPFilter
        frm.MinPlat.Text = MyParams.TinkoffMinPlat
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.TinkoffPassword = frm.Tinkoff_password.Text
            MyParams.TinkoffTerminalID = frm.Tinkoff_TerminalID.Text
            MyParams.OnlinePayComm_Tinkoff = frm.OnlinePayComm.Text
            MyParams.UseTinkoffIPFilter = frm.UseIPFilter.Checked
            MyParams.TinkoffMinPlat = frm.MinPlat.Text
        End If
        frm.Dispose()
        frm = Nothing
    End Sub

End Class
End Namespace
