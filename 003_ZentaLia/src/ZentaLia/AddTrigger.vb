Namespace ZentaLia
''' <summary>
''' One trigger (TriggersFRM): name, kind (TypeText; TriggersFRM maps the row to the stored
''' TriggerType), and what it runs: a script (ScriptsList, rows as MyParams.ScriptsList) or telnet
''' commands on a connection (rows as FillTelnetConnections makes them). Kind 0 (traffic limit)
''' shows the first set of fields with the limit; the other kinds show the second set, which is kept
''' in step with the first, the one TriggersFRM reads.
''' </summary>
Friend Class AddTrigger

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        For Row As Integer = 0 To 16
            Dim TrigType As Integer = If(Row = 2, 14, If(Row = 3, 15, If(Row > 3 And Row < 16, Row - 2, Row)))
            TypeText.Items.Add([Enum].GetName(GetType(TriggerTypeInfo), TrigType))
        Next
        For i As Integer = 0 To 10
            TrafType.Items.Add(CStr(i))
        Next
        TrafCalculationType.Items.AddRange(New Object() {"0", "1"})
        For Each SI As ScriptInfo In MyParams.ScriptsList
            ScriptsList.Items.Add(SI.Name)
            ScriptsList2.Items.Add(SI.Name)
        Next
        FillTelnetConnections(TelnetConnectionsList, "")
        FillTelnetConnections(TelnetConnectionsList2, "")
        TypeText.SelectedIndex = 0
        TrafType.SelectedIndex = 0
        TrafCalculationType.SelectedIndex = 0
        UseScript.Checked = True
    End Sub

    Private Sub TypeText_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TypeText.SelectedIndexChanged
        TrafficPanel.Visible = TypeText.SelectedIndex = 0
        EventPanel.Visible = TypeText.SelectedIndex <> 0
    End Sub

    Private Sub TriggerEnabled2_CheckedChanged(sender As Object, e As EventArgs) Handles TriggerEnabled2.CheckedChanged
        TriggerEnabled.Checked = TriggerEnabled2.Checked
    End Sub

    Private Sub TelnetCommands2_TextChanged(sender As Object, e As EventArgs) Handles TelnetCommands2.TextChanged
        TelnetCommands.Text = TelnetCommands2.Text
    End Sub

    Private Sub ScriptsList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ScriptsList2.SelectedIndexChanged
        ScriptsList.SelectedIndex = ScriptsList2.SelectedIndex
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AddTrigger_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
