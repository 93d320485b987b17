Namespace ZentaLia
''' <summary>
''' Picks the clients a report or message window works on. Clients are dragged in from the client
''' list (the dragged strings are indexes into UsersArray) and removed with the button or Delete.
''' OK writes the choice back to the window in BackLink: its Usr list (in the kind of entries that
''' list holds: UsersArray indexes when UsersInIndixes is set, User objects, or short GUIDs as text)
''' and its AllClients flag, and sets NeedToUpdate.
''' </summary>
Friend Class UsersDragDrop
    Friend BackLink As Object
    Friend NeedToUpdate As Boolean = False
    Friend UsersInIndixes As Boolean = False
    Private Selected As New List(Of User)

    Private Sub UsersDragDrop_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Selected.Clear()
            If Not IsNothing(BackLink) Then
                For Each Item As Object In BackLink.Usr
                    Dim U As User = Nothing
                    Try
                        If UsersInIndixes Then
                            U = UsersArray(CInt(Item))
                        ElseIf TypeOf Item Is User Then
                            U = Item
                        Else
                            U = FindUSRindexFromShortGUID(CLng(Item))
                        End If
                    Catch ex As Exception
                        U = Nothing
                    End Try
                    If Not IsNothing(U) AndAlso Selected.IndexOf(U) < 0 Then Selected.Add(U)
                Next
            End If
            FillList()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub FillList()
        UsersList.BeginUpdate()
        UsersList.Items.Clear()
        For Each U In Selected
            UsersList.Items.Add(U.Autorize.Client)
        Next
        UsersList.EndUpdate()
        RemoveButton.Enabled = UsersList.SelectedIndices.Count > 0
    End Sub

    Private Sub UsersList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsersList.DragEnter
        ' Only string data is accepted, as in the report windows.
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub UsersList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsersList.DragDrop
        Try
            Dim DragedIndex() As String = e.Data.GetData("System.String")
            For Each IDX In DragedIndex
                Dim U As User = UsersArray(CInt(IDX))
                If Selected.IndexOf(U) < 0 Then Selected.Add(U)
            Next
            ' A drop switches off the all-clients mode.
            AllClients.Checked = False
            FillList()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveButton.Click
        Dim Sel(UsersList.SelectedIndices.Count - 1) As Integer
        UsersList.SelectedIndices.CopyTo(Sel, 0)
        For i = Sel.Length - 1 To 0 Step -1
            Selected.RemoveAt(Sel(i))
        Next
        FillList()
    End Sub

    Private Sub UsersList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsersList.SelectedIndexChanged
        RemoveButton.Enabled = UsersList.SelectedIndices.Count > 0
    End Sub

    Private Sub UsersList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsersList.KeyDown
        If e.KeyCode = Keys.Delete Then RemoveButton_Click(Me, Nothing)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If Not IsNothing(BackLink) Then
                Dim Usr = BackLink.Usr
                Dim ItemType As Type = Usr.GetType.GetGenericArguments(0)
                Usr.Clear()
                For Each U In Selected
                    If UsersInIndixes Then
                        Usr.Add(UsersArray.IndexOf(U))
                    ElseIf ItemType Is GetType(User) Then
                        Usr.Add(U)
                    Else
                        Usr.Add(CStr(U.Autorize.ShortGUID))
                    End If
                Next
                BackLink.AllClients = AllClients.Checked
            End If
            NeedToUpdate = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub UsersDragDrop_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
