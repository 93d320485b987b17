''' <summary>
''' A client service in the extra-service window: shown for editing (FillFromService) and sent by
''' OK (ADD_SERVICE with the service's XML: the server replaces the service of the same GUID, or
''' adds a new one, and sends every console its services again). The page of the window that OK
''' reads is the services' page (TypeText 3), as the server's console reads it.
''' </summary>
Partial Class AddTurboOrCredit

    ''' <summary>
    ''' The service the window shows; Nothing for a new one.
    ''' </summary>
    Private EditedService As Settings.CustomServiceInfo

    ''' <summary>
    ''' Shows the service S for editing: every field OK writes back is read from S.
    ''' </summary>
    Friend Sub FillFromService(S As Settings.CustomServiceInfo)
        On Error Resume Next
        EditedService = S
        Tag = 1
        Text = Strings(406) & " - " & S.Name
        TypeText.SelectedIndex = 3
        TypeText.Enabled = False
        NameText.Tag = S.Name
        NameText.Text = S.Name
        PaySize.Text = S.PaySize
        PayAfterDay.SelectedIndex = If(S.PayAfterDay, 0, 1)
        OnOff.Checked = S.IsVisible
        ChangeServiceTerms.Text = S.GetoutAfterPeriod
        StartCost.Text = S.StartCost
        PaysLimit.Text = S.PaysLimit
        DisableOnStopClient.Checked = S.DisableOnStopClient
        Comment2.Text = S.Comment
        DayOrMonth2.SelectedIndex = S.DayOrMonth2
        ServiceFeeDate.Text = S.ServiceFeeDate
        PartFee.Checked = S.PartFee
        PayIfClientStoped.Checked = S.PayIfClientStoped
        FeeAfterNpays.Text = S.FeeAfterNpays
        ' Item 0 of a script list is "no script": script n is item n + 1.
        UseScript.Checked = S.UseScript
        FillScriptsLists(ScriptsList1, "", True)
        FillScriptsLists(ScriptsList2, "", True)
        ScriptsList1.SelectedIndex = FindScriptFromGUID(S.LinkedOnScriptGUID) + 1
        ScriptsList2.SelectedIndex = FindScriptFromGUID(S.LinkedOffScriptGUID) + 1
        UseTelnet.Checked = S.UseTelnet
        FillTelnetConnections(TelnetConnectionsList, "")
        SetTelnetIndex(TelnetConnectionsList, S.TelnetConnection)
        OnCommands.Text = S.OnCommands
        OffCommands.Text = S.OffCommands
        LinkedGUIDs.AddRange(S.LinkedGUIDs)
    End Sub

    ''' <summary>
    ''' Sends the service the window holds to the server and closes the window.
    ''' </summary>
    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        Try
            For Each Box In {PaySize, ChangeServiceTerms, StartCost, PaysLimit, ServiceFeeDate, FeeAfterNpays}
                If Not IsNumeric(Box.Text) Then Box.Text = "0"
            Next
            If NameText.Text.Trim.Length < 2 Then MsgBox(Strings(234), MsgBoxStyle.Exclamation) : NameText.Focus() : Exit Sub
            Dim S As Settings.CustomServiceInfo = If(EditedService, New Settings.CustomServiceInfo(NameText.Text, 0, True, 0, 0, True, 0, False, 0, "", "", False, False, 0, 0, New List(Of Long), False))
            S.Name = NameText.Text.Replace("""", "'")
            S.PaySize = PaySize.Text
            S.PayAfterDay = PayAfterDay.SelectedIndex = 0
            S.IsVisible = OnOff.Checked
            S.GetoutAfterPeriod = ChangeServiceTerms.Text
            S.StartCost = StartCost.Text
            S.PaysLimit = PaysLimit.Text
            S.DisableOnStopClient = DisableOnStopClient.Checked
            S.Comment = Comment2.Text
            S.DayOrMonth2 = Math.Max(DayOrMonth2.SelectedIndex, 0)
            ' The fee day is kept within 1..31.
            S.ServiceFeeDate = If(CInt(ServiceFeeDate.Text) < 1 Or CInt(ServiceFeeDate.Text) > 31, 1, CInt(ServiceFeeDate.Text))
            S.PartFee = PartFee.Checked
            S.PayIfClientStoped = PayIfClientStoped.Checked
            S.FeeAfterNpays = FeeAfterNpays.Text
            S.UseScript = UseScript.Checked
            S.LinkedOnScriptGUID = If(ScriptsList1.SelectedIndex >= 1, MyParams.ScriptsList(ScriptsList1.SelectedIndex - 1).GUID, 0)
            S.LinkedOffScriptGUID = If(ScriptsList2.SelectedIndex >= 1, MyParams.ScriptsList(ScriptsList2.SelectedIndex - 1).GUID, 0)
            S.UseTelnet = UseTelnet.Checked
            S.TelnetConnection = GetTelnetGUID(TelnetConnectionsList)
            S.OnCommands = OnCommands.Text
            S.OffCommands = OffCommands.Text
            S.LinkedGUIDs.Clear()
            S.LinkedGUIDs.AddRange(LinkedGUIDs)
            SVC_Connector.Send("ADD_SERVICE", {SLC3.GetServiceXMLstring(S)})
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
End Class
