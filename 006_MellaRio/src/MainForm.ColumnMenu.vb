Imports System.IO
Imports System.Threading
Imports MySqlConnector

Partial Friend Class MainForm
    Inherits Form

    ''' <summary>
    ''' The monthly report of payments (MoneyReport) for the selected clients (Usr) or for all clients
    ''' (AllClients), shown on its own thread by ShowMoneyReport.
    ''' </summary>
    Friend Class StartBG8
        Friend FiltersSQL As String = ""
        Friend AllClients As Boolean
        Friend Usr As New List(Of User)

        Friend Sub ShowMoneyReport()
            Try
                Dim G As New MoneyReport
                G.AllClients = AllClients
                G.Usr.AddRange(Usr)
                G.ShowDialog()
                G.Dispose()
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' The clients of the selected rows; rows whose Tag is no UsersArray index are skipped.
    ''' </summary>
    Private Function GetSelectedUsers() As List(Of User)
        Dim Usrs As New List(Of User)
        Dim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1) As Integer
        UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
        For Each index As Integer In SelectedIndices
            Dim ID As Integer = UsersList.Items(index).Tag
            If ID > -1 And ID < UsersArray.Count Then Usrs.Add(UsersArray(ID))
        Next
        Return Usrs
    End Function

    ''' <summary>
    ''' A status of the context menu (Tag: the status) for the selected clients.
    ''' </summary>
    Friend Sub SetStatus(sender As Object, e As EventArgs)
        Try
            If Not CheckPermission(CashierPermission.EditClient) Then Return
            Dim Status As Settings.UsersStatusesInfo = sender.Tag
            Dim Usrs As List(Of User) = GetSelectedUsers()
            If Usrs.Count = 0 Then Return
            Dim CMD As New System.Text.StringBuilder("SET_STATUS" & ChrW(1) & Status.GUID)
            For Each USR As User In Usrs
                CMD.Append(ChrW(1) & USR.Autorize.ShortGUID)
                USR.ActiveState.StatusGUID = Status.GUID
            Next
            SVC_Connector.CMD_Stack.Add(CMD.ToString)
            UsersList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A print template of the context menu (Tag: the template's stored file) for the selected
    ''' clients: the file is read from `objects`, each client's tags are filled in and the result is
    ''' opened beside the other temporary files.
    ''' </summary>
    Friend Sub MenuColumnClick2(sender As Object, e As EventArgs)
        Try
            Dim Template As User.PersonalInfo2.UserFilesInfo = sender.Tag
            Dim Usrs As List(Of User) = GetSelectedUsers()
            If Usrs.Count = 0 Then Return
            Dim NowClosing As Boolean = False
            Dim mySQL As SQL = GetNewSQLConnection(False, Nothing, NowClosing)
            If Not mySQL.isConnected Then
                GetYesOrNo(Strings(770), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                Return
            End If
            Dim ObjData() As Byte = Nothing
            Using sqlcom As New MySqlCommand("SELECT `object_data`, `file_size` FROM `objects` WHERE `id`=@ID", mySQL.con)
                sqlcom.Parameters.AddWithValue("@ID", Template.ID)
                Using R As MySqlDataReader = sqlcom.ExecuteReader
                    If R.Read Then
                        Dim myCrypto As New Crypto
                        myCrypto.Key = Convert.FromBase64String(MyParams.DB_Key)
                        myCrypto.IV = Convert.FromBase64String(MyParams.DB_IV)
                        ObjData = myCrypto.DecryptBinary2(R(0))
                        If CLng(R(1)) < ObjData.Length Then ReDim Preserve ObjData(CInt(R(1)) - 1)
                    End If
                End Using
            End Using
            mySQL.ConnectionClose()
            If IsNothing(ObjData) Then Return
            Dim TemplateText As String = System.Text.Encoding.UTF8.GetString(ObjData)
            For Each USR As User In Usrs
                Dim FileName As String = Path.Combine(Path.GetTempPath, USR.Autorize.ShortGUID & "_" & Template.FileName)
                File.WriteAllText(FileName, ProcessTelnetTags(USR, TemplateText), System.Text.Encoding.UTF8)
                Process.Start(FileName)
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' A quick command of the context menu (Tag: the shortcut) for the selected clients.
    ''' </summary>
    Friend Sub MenuColumnClick3(sender As Object, e As EventArgs)
        Try
            Dim Sh As Settings.ShortcutInfo = sender.Tag
            Dim Usrs As List(Of User) = GetSelectedUsers()
            If Usrs.Count = 0 Then Return
            Dim NowClosing As Boolean = False
            StartShortcut(Usrs.ToArray, Sh.GUID, NowClosing)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hides a context menu item, and each item below it, that the cashier's settings hide
    ''' (HideObjects: the hash of the item's name plus "_MenuMain", as the columns use "_ColumnMain"
    ''' and the filters "_FilterMain"). Items are never shown here.
    ''' </summary>
    Friend Sub CheckMenu(M As ToolStripMenuItem)
        Try
            If MyCashier.HideObjects.IndexOf(GetInt64HashCode(M.Name & "_MenuMain")) >= 0 Then M.Available = False
            For Each Sub_M As ToolStripItem In M.DropDownItems
                If TypeOf Sub_M Is ToolStripMenuItem Then CheckMenu(Sub_M)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The display index of the client list's column under the click stored in MouseClickX and
    ''' MouseClickY (screen coordinates); 0 when no row is hit or on error.
    ''' </summary>
    Friend Function GetColomnIndexFromCord() As Integer
        Try
            Dim P As Point = UsersList.PointToClient(New Point(MouseClickX, MouseClickY))
            Dim myHtest As ListViewHitTestInfo = UsersList.HitTest(P.X, P.Y)
            If IsNothing(myHtest) OrElse IsNothing(myHtest.Item) Then Return 0
            Return UsersList.Columns(myHtest.Item.SubItems.IndexOf(myHtest.SubItem)).DisplayIndex
        Catch ex As Exception
            ErrorToLog(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The column picker of the client list: the columns of MyParams.Columns with their check
    ''' state; when the picker hides, each column shows as it was left checked, and the layout is
    ''' kept as the cashier's (COLUMNS_LIST to the server).
    ''' </summary>
    Friend Sub ShowColumnSelector()
        Try
            Dim MenuCol As MenuForm = Nothing
            If Not IsNothing(Core.SlowForms_MenuForm) Then
                MenuCol = Core.SlowForms_MenuForm
                Core.SlowForms_MenuForm = Nothing
            Else
                MenuCol = New MenuForm
            End If
            Dim list As New List(Of ListViewItem)
            MenuCol.Label12.Visible = False
            MenuCol.Label1.Visible = False
            MenuCol.DownDiv = 24
            MenuCol.BackLink = Me
            MenuCol.MenuList.BeginUpdate()
            For Each item As ColumnInfo In MyParams.Columns
                If Not item.HiddenColumn Then
                    Dim mitem As New ListViewItem(item.Text)
                    mitem.Checked = item.ShowColumn
                    mitem.Tag = item.ColumnID
                    list.Add(mitem)
                End If
            Next
            MenuCol.Items.AddRange(list)
            MenuCol.MenuList.SmallImageList = Nothing
            MenuCol.MenuList.EndUpdate()
            MenuCol.ProcessSize(False)
            MenuCol.Show()
            MenuCol.Activate()
            ' A click on the list closes the picker as Enter does: the window manager leaves the
            ' main window active under a borderless menu, so the picker keeps the focus it checks.
            Dim HideOnClick As MouseEventHandler = Sub() MenuCol.Visible = False
            AddHandler UsersList.MouseDown, HideOnClick
            Do While MenuCol.Visible
                Thread.Sleep(1)
                Application.DoEvents()
            Loop
            RemoveHandler UsersList.MouseDown, HideOnClick
            For Each mitem As ListViewItem In list
                For Each item As ColumnInfo In MyParams.Columns
                    If item.ColumnID = mitem.Tag Then item.ShowColumn = mitem.Checked
                Next
            Next
            MenuCol.Dispose()
            InitializeColumns()
            SVC_Connector.CMD_Stack.Add("COLUMNS_LIST" & ChrW(1) & ColumnsLayout())
            UsersList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

End Class
