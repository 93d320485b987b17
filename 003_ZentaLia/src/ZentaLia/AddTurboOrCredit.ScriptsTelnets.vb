' Handlers for the script and telnet sections of groups 4 and 5 on this form, plus a few helper
' buttons and a numeric field. Toggling a script checkbox moves the telnet controls below it, then
' calls the telnet handler, which sizes the enclosing panel and calls
' TypeText_SelectedIndexChanged. Because of that chain, a change to either checkbox lands in the
' same final handler. The buttons open modal dialogs and then refill their combo boxes, passing in
' the text that was selected beforehand.
Namespace ZentaLia
Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    Private Sub UseScript4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseScript4.CheckedChanged
        ScriptBox4.Enabled = UseScript4.Checked
        ' With UseScript4.Top 10, Height 17 and ScriptBox4.Height 100, the checked branch puts
        ' UseTelnet4 at 139 and TelnetBox4 at 157, while the unchecked branch gives 39 and 57. The
        ' box keeps an 18-pixel gap below the checkbox either way.
        If ScriptBox4.Enabled Then
            UseTelnet4.Top = UseScript4.Top + UseScript4.Height + ScriptBox4.Height + 12
            TelnetBox4.Top = UseScript4.Top + UseScript4.Height + ScriptBox4.Height + 30
            ScriptBox4.Visible = True
        Else
            UseTelnet4.Top = UseScript4.Top + UseScript4.Height + 12
            TelnetBox4.Top = UseScript4.Top + UseScript4.Height + 30
            ScriptBox4.Visible = False
        End If
        ' This runs after the Top values are set, so the panel height worked out there uses the
        ' new TelnetBox4 position.
        UseTelnet4_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub UseTelnet4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseTelnet4.CheckedChanged
        TelnetBox4.Enabled = UseTelnet4.Checked
        TelnetBox4.Visible = UseTelnet4.Checked

        ' Continuing that example with TelnetBox4 at 157 and 50 high, the panel becomes 219 when
        ' the box is shown and 163 when it is hidden, leaving only a small margin.
        If TelnetBox4.Enabled Then
            TurboPanel.Height = TelnetBox4.Top + 12 + TelnetBox4.Height
        Else
            TurboPanel.Height = TelnetBox4.Top + 6
        End If
        TypeText_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TelnetConnectionsList5.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Same layout rule as group 4, applied to the group 5 controls.
    ''' </summary>
    Private Sub UseScript5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseScript5.CheckedChanged
        ScriptBox5.Enabled = UseScript5.Checked
        If ScriptBox5.Enabled Then
            UseTelnet5.Top = UseScript5.Top + UseScript5.Height + ScriptBox5.Height + 12
            TelnetBox5.Top = UseScript5.Top + UseScript5.Height + ScriptBox5.Height + 30
            ScriptBox5.Visible = True
        Else
            UseTelnet5.Top = UseScript5.Top + UseScript5.Height + 12
            TelnetBox5.Top = UseScript5.Top + UseScript5.Height + 30
            ScriptBox5.Visible = False
        End If
        UseTelnet5_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub UseTelnet5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseTelnet5.CheckedChanged
        TelnetBox5.Enabled = UseTelnet5.Checked
        TelnetBox5.Visible = UseTelnet5.Checked

        ' The group 5 controls size ReservingPanel rather than TurboPanel.
        If TelnetBox5.Enabled Then
            ReservingPanel.Height = TelnetBox5.Top + 12 + TelnetBox5.Height
        Else
            ReservingPanel.Height = TelnetBox5.Top + 6
        End If
        TypeText_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub Label90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label90.Click
        ' Both labels show the same entry from Core.Strings.
        MsgBox(Core.Strings(237), MsgBoxStyle.Information)
    End Sub

    Private Sub Label82_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label82.Click
        MsgBox(Core.Strings(237), MsgBoxStyle.Information)
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' With On Error Resume Next, a failing step is skipped and the following statements still
        ' run, so the lists are refilled even if showing the dialog raises an error.
        On Error Resume Next

        Dim PreviousIndex = MyParams.ScriptsList.Count
        ' The texts are captured before the dialog opens, so FillScriptsLists can be handed the
        ' earlier selections after the dialog may have changed the script list.
        Dim EnterListText = ScriptsList5_1.Text
        Dim EnterListText_2 = ScriptsList5_2.Text
        ' The dialog opens on tab index 5, and SelectAfeterShow receives the current text of the
        ' first combo box.
        MyGroupForm.TabControl1.SelectTab(5)
        MyGroupForm.SelectAfeterShow = ScriptsList5_1.Text
        MyGroupForm.ShowDialog()
        FillScriptsLists(ScriptsList5_1, EnterListText, True)
        FillScriptsLists(ScriptsList5_2, EnterListText_2, True)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        On Error Resume Next

        Dim PreviousIndex = MyParams.ScriptsList.Count
        Dim EnterListText = ScriptsList4_1.Text
        Dim EnterListText_2 = ScriptsList4_2.Text
        MyGroupForm.TabControl1.SelectTab(5)
        MyGroupForm.SelectAfeterShow = ScriptsList4_1.Text
        MyGroupForm.ShowDialog()
        FillScriptsLists(ScriptsList4_1, EnterListText, True)
        FillScriptsLists(ScriptsList4_2, EnterListText_2, True)

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        On Error Resume Next

        Dim PreviousIndex = MyParams.ScriptsList.Count
        Dim EnterListText = ScriptsList4_1.Text
        Dim EnterListText_2 = ScriptsList4_2.Text
        MyGroupForm.TabControl1.SelectTab(5)
        MyGroupForm.SelectAfeterShow = ScriptsList4_1.Text
        MyGroupForm.ShowDialog()
        FillScriptsLists(ScriptsList4_1, EnterListText, True)
        FillScriptsLists(ScriptsList4_2, EnterListText_2, True)

    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim PreviousIndex = TelnetConnectionsList5.Text
        ' A new TelnetsForm is created for each click and disposed once ShowDialog returns. After
        ' that, the connection list is rebuilt and given the text it showed before.
        Dim MyTelnetsForm As New TelnetsForm
        MyTelnetsForm.ShowDialog()
        MyTelnetsForm.Dispose()
        MyTelnetsForm = Nothing
        FillTelnetConnections(TelnetConnectionsList5, PreviousIndex)
    End Sub

    Private Sub Button3_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim PreviousIndex = TelnetConnectionsList3.Text
        Dim MyTelnetsForm As New TelnetsForm
        MyTelnetsForm.ShowDialog()
        MyTelnetsForm.Dispose()
        MyTelnetsForm = Nothing
        FillTelnetConnections(TelnetConnectionsList3, PreviousIndex)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim PreviousIndex = TelnetConnectionsList4.Text
        Dim MyTelnetsForm As New TelnetsForm
        MyTelnetsForm.ShowDialog()
        MyTelnetsForm.Dispose()
        MyTelnetsForm = Nothing
        FillTelnetConnections(TelnetConnectionsList4, PreviousIndex)
    End Sub

    Private Sub FeeAfterNpays_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FeeAfterNpays.KeyPress
        ' KeyPress goes to CheckMyInt and TextChanged goes to CheckInt, so the field is checked
        ' both as keys are typed and whenever its text changes.
        CheckMyInt(sender, e)
    End Sub

    Private Sub FeeAfterNpays_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FeeAfterNpays.TextChanged
        ' CheckInt receives the field together with True and the numbers 99999 and 0.
        CheckInt(sender, True, 99999, 0)
    End Sub
End Class
End Namespace
