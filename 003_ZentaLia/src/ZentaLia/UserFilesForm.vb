Namespace ZentaLia
Public Class UserFilesForm
    Friend Usr As User
    Friend SQLObj As SQL
    ''' <summary>
    ''' Key and IV must match the ones used when existing rows were encrypted, or stored files
    ''' cannot be decrypted.
    ''' </summary>
    Private Crp As New Crypto With {.Key = Convert.FromBase64String(MyParams.DB_Key), .IV = Convert.FromBase64String(MyParams.DB_IV)}
    Friend OnlyExcel As Boolean = False

    Private Sub UserFilesForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            FilesList.BeginUpdate()
            ' The size is set inside BeginUpdate before FillList, so the list redraws once with
            ' the new rows.
            FilesList.VirtualListSize = Usr.PersonalInfo.UserFiles.Count

            FillList()
            ImageList1.Images.Clear()
            ' Icons are rebuilt in the same order as UserFiles, because each item's image index is
            ' its position there.
            For Each I As User.PersonalInfo2.UserFilesInfo In Usr.PersonalInfo.UserFiles
                Try
                    ImageList1.Images.Add(GetIconFromShell(IO.Path.GetExtension(I.FileName), False))
                Catch ex1 As Exception
                    ErrorToLog(ex1, "", False, False)
                End Try
            Next
            FilesList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub UserFilesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            EnableDoubleBuffer(FilesList)
        Catch ex As Exception

        End Try
    End Sub

    Friend ColSort As Int32 = 0
    Friend DirectionSort As Int32 = -1 '-1 - от A-Z; 1 - Z-A

    Private Sub FilesList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles FilesList.ColumnClick
        Try
            ' Clicking the same column again flips the direction. A new column keeps the current
            ' direction.
            Dim NoChg As Boolean = ColSort = e.Column
            ColSort = e.Column
            If NoChg Then DirectionSort = -DirectionSort
            FillList()
            EnableDoubleBuffer(FilesList)
        Catch ex As Exception

        End Try
    End Sub
    Sub FillList()
        ' A failing step is skipped and the rest still runs, so FileIndixes is still resized.
        On Error Resume Next
        Dim SortArray(Usr.PersonalInfo.UserFiles.Count - 1) As SortArr
        Dim TField As String = ""

        ' задаем тип сортировки
        Select Case ColSort
            Case 0
                TField = "DAT"
            Case 1
                TField = "STR"
            Case 2
                TField = "STR"
        End Select

        ' составляем массив
        For I As Int32 = 0 To SortArray.Length - 1
            SortArray(I) = New SortArr
            SortArray(I).id = I
            Select Case ColSort

                Case 0
                    SortArray(I).val_date = Usr.PersonalInfo.UserFiles.Item(I).LoadDate
                Case 1
                    SortArray(I).val_str = Usr.PersonalInfo.UserFiles.Item(I).FileName
                Case 2
                    SortArray(I).val_str = Usr.PersonalInfo.UserFiles.Item(I).Comment
            End Select
        Next

        ' непосредственно сортировка
        Select Case TField
            Case "STR"
                Array.Sort(SortArray, Function(a As SortArr, b As SortArr) String.Compare(a.val_str, b.val_str))
            Case "INT"
                Array.Sort(SortArray, Function(a As SortArr, b As SortArr) a.val_int.CompareTo(b.val_int))
            Case "DAT"
                Array.Sort(SortArray, Function(a As SortArr, b As SortArr) CompareDate(a.val_date, b.val_date))
        End Select

        ' FileIndixes maps each display row to an index in UserFiles. It must be rebuilt whenever
        ' UserFiles changes, because RetrieveVirtualItem reads every row through it.
        ReDim Preserve FileIndixes(SortArray.Length - 1)
        If DirectionSort > 0 Then
            For I As Int32 = FileIndixes.Length - 1 To 0 Step -1
                ' This fills the array back to front for Z-A. With 3 items, I = 2 goes to position
                ' 0 and I = 0 goes to position 2.
                FileIndixes(FileIndixes.Length - I - 1) = SortArray(I).id
            Next
        Else
            For I As Int32 = 0 To FileIndixes.Length - 1
                FileIndixes(I) = SortArray(I).id
            Next
        End If
        FilesList.Refresh()
        ReDim SortArray(0)

        SortArray = Nothing
    End Sub
    Friend FileIndixes() As Int64 'индексы файлов для списка


    Private Sub FilesList_DoubleClick(sender As Object, e As EventArgs) Handles FilesList.DoubleClick
        ОткрытьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Friend CtrlDown As Boolean = False
    Private Sub FilesList_KeyDown(sender As Object, e As KeyEventArgs) Handles FilesList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ОткрытьToolStripMenuItem_Click(Me, Nothing)
            Case Keys.Space
                ОткрытьToolStripMenuItem_Click(Me, Nothing)
            Case Keys.ControlKey
                ' Ctrl is tracked through KeyDown and KeyUp because the Ctrl+A case checks only
                ' the key code.
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    'Ctrl+A
                    FilesList.BeginUpdate()
                    Dim it As New LVITEM
                    ' This sets LVIS_SELECTED in both the mask and the state. Passing -1 as the
                    ' index applies it to every item.
                    it.stateMask = &H2
                    it.state = &H2
                    SendMessageLVI(CInt(FilesList.Handle), LVM_SETITEMSTATE, -1, it)
                    FilesList.EndUpdate()
                End If
            Case Keys.Delete
                ToolStripButton2_Click(Me, Nothing)
        End Select
    End Sub

    Private Sub FilesList_KeyUp(sender As Object, e As KeyEventArgs) Handles FilesList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub FilesList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles FilesList.RetrieveVirtualItem
        Try
            Dim ND As Int32 = FileIndixes(e.ItemIndex)
            ' The image index is the file's position in UserFiles, not the display row, so
            ' ImageList1 must hold one icon per file in collection order.
            Dim qItem As New ListViewItem(Usr.PersonalInfo.UserFiles.Item(ND).LoadDate.ToString, ND)
            qItem.Tag = Usr.PersonalInfo.UserFiles.Item(ND)
            Dim FromWho As String = "-"
            ' A positive Parent is a cashier GUID or a user short GUID. A value of -1 marks a file
            ' added from this form, and 0 shows "-".
            If Usr.PersonalInfo.UserFiles.Item(ND).Parent > 0 Then
                Dim MyCash As Settings.CashierInfo = FindCashierIndexFromGUID(Usr.PersonalInfo.UserFiles.Item(ND).Parent)
                If Not IsNothing(MyCash) Then
                    ' A cashier name shorter than 4 characters falls back to the login.
                    If MyCash.CashierFIO.Length > 3 Then
                        FromWho = MyCash.CashierFIO
                    Else
                        FromWho = MyCash.CashierLogin
                    End If
                Else
                    Dim tU As User = FindUSRindexFromShortGUID(Usr.PersonalInfo.UserFiles.Item(ND).Parent, 0, Nothing)
                    If Not IsNothing(tU) Then FromWho = tU.Autorize.Client
                End If
            Else
                If Usr.PersonalInfo.UserFiles.Item(ND).Parent = -1 Then
                    FromWho = Strings.Item(1122)
                End If
            End If
            qItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(qItem, Usr.PersonalInfo.UserFiles.Item(ND).FileName), New ListViewItem.ListViewSubItem(qItem, FromWho), New ListViewItem.ListViewSubItem(qItem, Usr.PersonalInfo.UserFiles.Item(ND).Comment)})
            e.Item = qItem
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            ' A virtual ListView needs an item for every index it requests, so a placeholder is
            ' returned on error.
            e.Item = RetGoodItem(FilesList)
        End Try
    End Sub

    Private Sub FilesList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FilesList.SelectedIndexChanged
        ToolStripButton2.Enabled = FilesList.SelectedIndices.Count > 0
        ToolStripButton3.Enabled = FilesList.SelectedIndices.Count > 0
    End Sub


    Private Sub ОткрытьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОткрытьToolStripMenuItem.Click
        Try
            If FilesList.SelectedIndices.Count = 0 Then Exit Sub
            Dim I As ListViewItem = FilesList.Items.Item(FilesList.SelectedIndices.Item(0))

            ' An existing connected SQLObj is reused. If a new connection fails, the whole form closes.
            If IsNothing(SQLObj) OrElse Not SQLObj.isConnected Then SQLObj = GetNewSQLConnection(False, Nothing)
            If Not SQLObj.isConnected Then
                MsgBox(Strings.Item(770), vbExclamation)
                Me.Close()
                Exit Sub
            End If

            Dim b As Object
            b = SQLObj.ReadSQLQuery("SELECT `object_data`, `file_size` FROM `objects` WHERE `id`=" & CType(I.Tag, User.PersonalInfo2.UserFilesInfo).ID & ";")
            If Not IsNothing(b) Then
                ' The random suffix keeps repeated opens of the same file from colliding. For
                ' example, report.xlsx becomes report_XXXXX.xlsx in the temp folder.
                Dim Rnd As String = GetRandomString(5, MyParams.CharsToLogin0)
                Dim FName As String = IO.Path.GetFileName(CType(I.Tag, User.PersonalInfo2.UserFilesInfo).FileName)
                Dim Ext As String = IO.Path.GetExtension(FName)
                FName = Mid(FName, 1, FName.Length - Ext.Length)
                Dim Save As String = IO.Path.GetTempPath & FName & "_" & Rnd & Ext
                Dim FileData() As Byte = Crp.DecryptBinary2(CType(b(0)(0), Byte()), System.Security.Cryptography.PaddingMode.None)
                Try
                    ' Decryption runs without padding removal, so the result can be longer than
                    ' the file. For example, 1008 decrypted bytes with file_size 1000 lose their
                    ' last 8 bytes here.
                    If b(0)(1) <> FileData.Length Then
                        ReDim Preserve FileData(b(0)(1) - 1)
                    End If
                Catch ex As Exception

                End Try
                IO.File.WriteAllBytes(Save, FileData)
                Dim tProcess As Process = System.Diagnostics.Process.Start(Save)
                Dim FI As New IO.FileInfo(Save)
                ' The temp path and its write time right after writing are queued. That time is
                ' the baseline for spotting later edits to upload.
                FilesToUpload.Add(New FilesToUploadInfo(Usr, I.Tag, Save, FI.LastWriteTime))
                FI = Nothing
                If Not MyParams.InformAboutBGfiles Then
                    Dim NF As New OpenedFileInfo
                    NF.FileName.Text = IO.Path.GetFileName(CType(I.Tag, User.PersonalInfo2.UserFilesInfo).FileName)


                    ' The notice runs on its own thread so its modal dialog does not block this
                    ' form.
                    Dim OFI As New Threading.Thread(Sub() NF.ShowDialog())
                    OFI.Start()
                End If

            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            Dim AddFile As New AddFile
            AddFile.OnlyExcel = OnlyExcel

            If AddFile.ShowDialog = DialogResult.OK And AddFile.SelectedFile.Text.Length > 3 Then
                If AddFile.FilesToAdd.Count = 0 Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ' An existing connected SQLObj is reused. Otherwise a new connection is opened.
                If IsNothing(SQLObj) Then
                ElseIf SQLObj.isConnected Then
                    GoTo SQLok
                End If
                SQLObj = GetNewSQLConnection(False, Nothing)
                If Not SQLObj.isConnected Then
                    MsgBox(Strings.Item(770), vbExclamation)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
SQLok:
                For Each F As String In AddFile.FilesToAdd
                    If IO.File.Exists(F) Then
                        Dim SelFileS As New IO.FileStream(F, IO.FileMode.Open, IO.FileAccess.Read)
                        ' The bound in VB is the last index, so this buffer holds Length + 1 bytes
                        ' and the last one stays zero; file_size stores the true length, and
                        ' opening a file trims back to it.
                        Dim SelFileR(SelFileS.Length) As Byte
                        SelFileS.Read(SelFileR, 0, SelFileS.Length)
                        SelFileS.Close()
                        Dim FI As New IO.FileInfo(F)
                        Dim ObjectSize As Int64 = FI.Length
                        FI = Nothing
                        Dim Synccommand As New MySqlConnector.MySqlCommand
                        Synccommand.Connection = SQLObj.con
                        Synccommand.CommandText = "INSERT INTO `objects` (`object_name`, `object_data`, `file_size`) VALUES(@FileName, @File, @File_size)"
                        Synccommand.Parameters.AddWithValue("@FileName", IO.Path.GetFileName(F))
                        Synccommand.Parameters.AddWithValue("@File", Crp.EncryptBinary2(SelFileR))
                        Synccommand.Parameters.AddWithValue("@File_size", ObjectSize)
                        Synccommand.ExecuteNonQuery()
                        ' The insert id becomes the file ID, and Parent -1 marks the file as added
                        ' here.
                        Usr.PersonalInfo.UserFiles.Add(New User.PersonalInfo2.UserFilesInfo(Synccommand.LastInsertedId, "", IO.Path.GetFileName(F), Now, -1))
                    End If
                Next

                FillList()
                ' Activated resizes VirtualListSize and rebuilds the icons for the new files.
                UserFilesForm_Activated(Me, Nothing)
                If OnlyExcel Then
                    Try
                        ' Templates are flagged for resending only when this form handles Excel
                        ' files.
                        If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Templates = True
                    Catch ex As Exception

                    End Try
                End If
            End If
            AddFile.Dispose()
            AddFile = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
            MsgBox(ex.Message, vbExclamation)
        End Try
        Me.Cursor = Cursors.Default
    End Sub


    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub OKButton_Click(sender As System.Object, e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub TriggersContext_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles TriggersContext.Opening
        УдалитьКарточкуToolStripMenuItem.Enabled = FilesList.SelectedIndices.Count > 0
        ToolStripButton2.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
        ToolStripButton3.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
        ОткрытьToolStripMenuItem.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
        ИзменитьКомментарийToolStripMenuItem.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        ОткрытьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ИзменитьКомментарийToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьКомментарийToolStripMenuItem.Click
        Try
            If FilesList.SelectedIndices.Count = 0 Then Exit Sub
            Dim ChgComment As New ChangeComment
            ChgComment.UseThisCommnt.Visible = False
            Dim LVI As ListViewItem = FilesList.Items.Item(FilesList.SelectedIndices.Item(0))

            ' Sub-item 3 is the comment column.
            ChgComment.CommentText.Text = LVI.SubItems(3).Text
            If ChgComment.ShowDialog = DialogResult.OK Then
                ' The match is by ID because display rows are sorted and do not line up with
                ' positions in UserFiles. Only the in-memory comment changes here.
                For I As Int32 = Usr.PersonalInfo.UserFiles.Count - 1 To 0 Step -1
                    If Usr.PersonalInfo.UserFiles.Item(I).ID = CType(LVI.Tag, User.PersonalInfo2.UserFilesInfo).ID Then
                        Usr.PersonalInfo.UserFiles.Item(I).Comment = ChgComment.CommentText.Text
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Try
            If FilesList.SelectedIndices.Count = 0 Then Exit Sub
            If MsgBox(Strings.Item(236), vbOKCancel) = MsgBoxResult.Ok Then
                ' Selected indices are copied first, and IDs are collected before anything is
                ' removed. Removing by position would shift the remaining items.
                Dim SelInd(FilesList.SelectedIndices.Count - 1) As Int32
                FilesList.SelectedIndices.CopyTo(SelInd, 0)
                FilesList.BeginUpdate()
                Dim UID As New List(Of Int64)
                For I As Int32 = SelInd.Length - 1 To 0 Step -1

                    Dim LVI As ListViewItem = FilesList.Items.Item(SelInd(I))
                    ' The DELETE is only queued on the SQL stack. The in-memory list is updated
                    ' right away, but the database is updated later.
                    AddToSQLStack("DELETE FROM `objects` WHERE `id`=" & CType(LVI.Tag, User.PersonalInfo2.UserFilesInfo).ID & ";", False)
                    UID.Add(CType(LVI.Tag, User.PersonalInfo2.UserFilesInfo).ID)

                Next
                For Each U As Int64 In UID
                    For I As Int32 = Usr.PersonalInfo.UserFiles.Count - 1 To 0 Step -1
                        If Usr.PersonalInfo.UserFiles.Item(I).ID = U Then
                            Usr.PersonalInfo.UserFiles.RemoveAt(I)
                            Exit For
                        End If
                    Next
                Next

                ' FillList runs before VirtualListSize shrinks, so no row keeps pointing past the
                ' end of the shortened collection.
                FillList()
                FilesList.VirtualListSize = Usr.PersonalInfo.UserFiles.Count
                FilesList.EndUpdate()
                ' Activated rebuilds the icons so each one matches its file's new position.
                UserFilesForm_Activated(Me, Nothing)
                FilesList.Refresh()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Private Sub UserFilesForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        FillList()
    End Sub


    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        MsgBox((If(OnlyExcel, Strings.Item(1232) & vbCrLf & vbCrLf, "") & Strings(1231)), MsgBoxStyle.Information)
    End Sub
End Class
End Namespace
