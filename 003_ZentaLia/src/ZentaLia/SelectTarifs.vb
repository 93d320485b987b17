' Lets the user tick tariffs and stores their GUIDs on the group selected in the owning AddKassir
' form. Load fills the list with active tariffs first and archived ones after them. Confirming
' replaces the selected group's Tag with the group's own leading part plus one "**"-prefixed GUID
' per checked tariff. BackLink must be set before confirming. Timer1 confirms automatically once
' another window comes to the foreground.
Namespace ZentaLia
Public Class SelectTarifs

    ''' <summary>
    ''' Owning form whose GroupsList must have a selected item when Button1_Click runs; assigned by
    ''' the caller before the dialog is shown.
    ''' </summary>
    Friend BackLink As AddKassir
    Private Sub SelectTarifs_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Re-evaluated on every activation, so the form stays disabled while Core.Locked is true.
        Me.Enabled = Not Core.Locked
    End Sub

    Private Sub SelectTarifs_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        FillTarifs()
    End Sub

    Public Sub FillTarifs()
        On Error Resume Next
        EnableDoubleBuffer(TarifsList)
        TarifsList.BeginUpdate()
        TarifsList.Items.Clear()
        ' Archived tariffs are held here so they always come after every active one, whatever
        ' their order in MyParams.Tarifs.
        Dim ArchTarifs As New System.Collections.Generic.List(Of ListViewItem)

        For Each Tarif As ZentaLia.Settings.TarifInfo In MyParams.Tarifs
            Dim Item As New ListViewItem(Tarif.Name)
            Item.Tag = Tarif.GUID
            Item.ImageIndex = 0
            If Not Tarif.Archive Then
                TarifsList.Items.Add(Item)
            Else
                ArchTarifs.Add(Item)
            End If
        Next

        For Each ArchTarif As ListViewItem In ArchTarifs
            ' Gray background, bold text and image 1 mark archived tariffs apart from active ones,
            ' which use image 0.
            ArchTarif.BackColor = Color.LightGray
            ArchTarif.Font = New Font(ArchTarif.Font, FontStyle.Bold)
            ArchTarif.ImageIndex = 1
            TarifsList.Items.Add(ArchTarif)
        Next
        TarifsList.EndUpdate()
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Leaving the window counts as confirming, so the checked tariffs are written back rather
        ' than discarded.
        If Core.GetForegroundWindow <> Me.Handle Then
            Button1_Click(Me, Nothing)
        End If
    End Sub
    Private Sub TarifsList_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TarifsList.SelectedIndexChanged

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        On Error Resume Next

        Dim SelectedGroup As ListViewItem = BackLink.GroupsList.SelectedItems(0)

        Dim GroupTag As New Text.StringBuilder
        ' Only the part before the first "**" survives, so earlier tariff GUIDs are dropped: Tag
        ' "G1**a**b" with tariff c checked becomes "G1**c".
        GroupTag.Append(Split(SelectedGroup.Tag.ToString, "**")(0))

        For I As Integer = 0 To TarifsList.CheckedIndices.Count - 1
            GroupTag.Append("**" & TarifsList.Items.Item(TarifsList.CheckedIndices(I)).Tag)
        Next

        SelectedGroup.Tag = GroupTag.ToString

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        For i = 0 To TarifsList.Items.Count - 1
            TarifsList.Items(i).Checked = True
        Next
    End Sub

    Private Sub СнятьВыделениеToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles СнятьВыделениеToolStripMenuItem1.Click
        For i = 0 To TarifsList.Items.Count - 1
            TarifsList.Items(i).Checked = False
        Next
    End Sub

    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs)
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' Cleared first so a single Ctrl+Enter press confirms only once across ticks.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
End Class
End Namespace
