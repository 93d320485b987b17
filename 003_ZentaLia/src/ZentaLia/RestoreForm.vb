Namespace ZentaLia
''' <summary>
''' Restores from a backup: lists the backup archives of the Backup folder (newest first) and hands
''' the chosen one to RestoreChoise, which calls StartRestore back for the clients and settings
''' part.
''' </summary>
Friend Class RestoreForm

    Private Sub FillBackups()
        Try
            BackupsList.BeginUpdate()
            BackupsList.Items.Clear()
            Dim BackupDir As String = PreparePath(ConfPath & "\Backup\")
            If IO.Directory.Exists(BackupDir) Then
                For Each F In New IO.DirectoryInfo(BackupDir).GetFiles("*.zip").OrderByDescending(Function(p) p.LastWriteTime)
                    Dim LI As New ListViewItem(IO.Path.GetFileNameWithoutExtension(F.Name))
                    LI.SubItems.Add(F.LastWriteTime.ToString("dd.MM.yyyy HH:mm"))
                    ' RestoreChoise takes the path without ".zip".
                    LI.Tag = F.FullName.Substring(0, F.FullName.Length - F.Extension.Length)
                    BackupsList.Items.Add(LI)
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            BackupsList.EndUpdate()
            RestoreButton.Enabled = BackupsList.SelectedIndices.Count > 0
        End Try
    End Sub

    ''' <summary>
    ''' Loads the clients from the restored XML file into the running program; with RestoreConfig
    ''' the settings of that file as well (the router threads are stopped first, since reading the
    ''' connections starts them anew).
    ''' </summary>
    Friend Sub StartRestore(ByVal ClientsXML As String, ByVal RestoreConfig As Boolean)
        Try
            If RestoreConfig Then
                StopAllTikThreads()
                SLC.ReadCFG(ClientsXML, False, Nothing, True)
            Else
                SLC.ReadCFG(ClientsXML, False, New List(Of ImportOptions) From {ImportOptions.Clients}, True)
            End If
            ' Kept at once: the restored clients go to the new users_list, the rest to the configuration.
            SLC.SaveCFG(True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub RestoreButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreButton.Click
        If BackupsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim F As New RestoreChoise
        F.BackLink = Me
        F.RestoreName = CStr(BackupsList.Items(BackupsList.SelectedIndices(0)).Tag)
        Dim Result = F.ShowDialog()
        F.Dispose()
        If Result = System.Windows.Forms.DialogResult.OK Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub BackupsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupsList.DoubleClick
        RestoreButton_Click(Me, Nothing)
    End Sub

    Private Sub BackupsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupsList.SelectedIndexChanged
        RestoreButton.Enabled = BackupsList.SelectedIndices.Count > 0
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub RestoreForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillBackups()
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub RestoreForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
