' Lets the user attach one scanned image to a row of the `objects` table, replace it, view it,
' save it to disk or delete it. ObjectID holds the current row, and -1 means no scan is stored.
' Load builds the two Crypto objects. Shown fetches and decrypts the stored bytes. Button1
' encrypts and inserts a new file and then removes the previous row, and Button2 deletes the row.
' Each handler opens SQLObj when it needs it, and FormClosing closes it; because ObjectID is
' Friend, other code in the assembly can set it before showing the form and read it afterwards.
Imports System.IO
Imports MySqlConnector

Namespace ZentaLia
Public Class AddScan
    Dim SQLObj As SQL
    ''' <summary>
    ''' Id of the stored row, or -1 for none. Shown loads only when it is above -1, and Button2 is
    ''' enabled only when it is 0 or more.
    ''' </summary>
    Friend ObjectID As Integer = -1
    ''' <summary>
    ''' Built with default settings in Load and used only as the second decryption attempt in Shown,
    ''' after Crp fails; new uploads are always encrypted with Crp.
    ''' </summary>
    Dim Crp_Old As Crypto
    Dim Crp As Crypto 'ENCRYPT FILE CONTENTS

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            If MsgBox(Strings(37), vbOKCancel) = MsgBoxResult.Ok Then
                ScanPicture.Image = Nothing
                ' The open connection is reused if it is still connected; otherwise a new one is
                ' requested. Button1 and Shown repeat the same check.
                If IsNothing(SQLObj) Then
                    SQLObj = GetNewSQLConnection(False, Nothing)
                ElseIf Not SQLObj.isConnected Then
                    SQLObj = GetNewSQLConnection(False, Nothing)
                End If
                If Not SQLObj.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
                ' After the delete, ObjectID goes back to -1 and Button2 is disabled, so the same
                ' row can't be deleted twice.
                SQLObj.ExecuteSQL("DELETE FROM `objects` WHERE `id` = " & ObjectID & ";", False)
                ObjectID = -1
                Button2.Enabled = False
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            Dim ofd As New OpenFileDialog
            With ofd
                .Multiselect = False
                .FileName = ""
                .Title = Strings(189) 'Выбрать файл
                .Filter = Strings(573)
            End With
            If ofd.ShowDialog() = Windows.Forms.DialogResult.OK And ofd.FileName.Length > 0 Then
                Dim TempFile As New FileInfo(ofd.FileName)
                ' The 4,500,000-byte limit applies to the unencrypted file on disk, checked before
                ' anything is read.
                If TempFile.Length > 4500000 Then MsgBox(Strings(1218), vbExclamation) : Exit Sub
                Me.Cursor = Cursors.WaitCursor

                ' True when nothing is displayed, in which case no replacement confirmation is
                ' asked below.
                Dim IsDelete As Boolean = IsNothing(ScanPicture.Image)
                Application.DoEvents()
                ' If the file is not a readable image this throws before the database is touched,
                ' so the stored scan and the picture shown are kept.
                Dim NewImage As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(ofd.FileName)))
                Application.DoEvents()
                If IsNothing(SQLObj) Then
                    SQLObj = GetNewSQLConnection(False, Nothing)
                ElseIf Not SQLObj.isConnected Then
                    SQLObj = GetNewSQLConnection(False, Nothing)
                End If
                If Not SQLObj.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
                'DIALOGBOX
                If IsDelete = False Then
                    ' A picture is already shown, so the user must confirm replacing it; on cancel
                    ' the decoded image is disposed and nothing is written.
                    Dim msgError As MsgBoxResult = MsgBox(Strings(1214), vbOKCancel)
                    If Not msgError = vbOK Then
                        NewImage.Dispose()
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If

                ' The file is read again as raw bytes, so the database keeps the original file
                ' content rather than a re-encoded copy of NewImage.
                Dim fstr As New FileStream(ofd.FileName, FileMode.Open, FileAccess.Read)
                Dim FBytes(fstr.Length - 1) As Byte
                fstr.Read(FBytes, 0, fstr.Length)
                fstr.Close() 'ZAKRIVAYEM FAYL
                'INSERTING
                Dim cmd As New MySqlCommand
                cmd.Connection = SQLObj.con
                cmd.CommandText = "INSERT INTO `objects` VALUES(NULL, @FileName, @File, @Size)"
                cmd.Parameters.AddWithValue("@FileName", "")
                'CRYPT
                Dim XBytes() As Byte = Crp.EncryptBinary2(FBytes)
                cmd.Parameters.AddWithValue("@File", XBytes)
                cmd.Parameters.AddWithValue("@Size", XBytes.Length)

                ' The insert runs before the old row is deleted. If it throws, control jumps to
                ' the Catch, so the old row, ObjectID and the picture all stay as they were.
                cmd.ExecuteNonQuery()
                'DELETE OLD OBJECT
                If Not ObjectID < 0 Then
                    SQLObj.ExecuteSQL("DELETE FROM `objects` WHERE `id` = " & ObjectID & ";", False)
                End If
                ObjectID = -1
                ObjectID = cmd.LastInsertedId
                ' The new image is assigned before the old one is disposed, so the PictureBox
                ' never holds a disposed image.
                Dim OldImage As Image = ScanPicture.Image
                ScanPicture.Image = NewImage
                If Not IsNothing(OldImage) Then OldImage.Dispose()
                Button2.Enabled = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub AddScan_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not IsNothing(SQLObj) Then
                If SQLObj.con.State = ConnectionState.Open Then SQLObj.con.Close()
                SQLObj = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub AddScan_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            Crp_Old = New Crypto
            ' Key and IV are Base64-decoded from MyParams. If decoding throws, the error is only
            ' logged and Crp stays Nothing, so later encrypt or decrypt calls throw inside their
            ' handlers' Catch blocks.
            Crp = New Crypto With {.Key = Convert.FromBase64String(MyParams.DB_Key), .IV = Convert.FromBase64String(MyParams.DB_IV)}
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub AddScan_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        'automove
        Panel2.Left = (Me.Width - Panel2.Width) / 2
        ' Keeps Panel2 centred horizontally in the form and Label1 centred over ScanPicture.
        Label1.Location = New Point((ScanPicture.Width - Label1.Width) / 2, (ScanPicture.Height - Label1.Height) / 2)
    End Sub

    Private Sub AddScan_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        Try
            If Me.ObjectID > -1 Then
                'RETR OBJECT
                Label1.Visible = True
                Me.Cursor = Cursors.WaitCursor
                Application.DoEvents()
                If IsNothing(SQLObj) Then
                    SQLObj = GetNewSQLConnection(False, Nothing)
                ElseIf Not SQLObj.isConnected Then
                    SQLObj = GetNewSQLConnection(False, Nothing)
                End If
                If Not SQLObj.isConnected Then
                    Me.Cursor = Cursors.Default
                    Label1.Visible = False
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
                'RETR SCANNED OBJECT
                Dim ObjectData = SQLObj.ReadSQLQuery("SELECT `object_data` FROM `objects` WHERE `id` = " & ObjectID & ";")
                If Not IsNothing(ObjectData) AndAlso ObjectData.count > 0 Then
                    'Load
                    Try
                        ' First tries the current key with PaddingMode.None; if decrypting or
                        ' decoding the image fails, it retries with Crp_Old. If both fail, the
                        ' picture stays empty and no message is shown.
                        ScanPicture.Image = Image.FromStream(New MemoryStream(Crp.DecryptBinary2(ObjectData(0)(0), Security.Cryptography.PaddingMode.None)))
                    Catch ex As Exception
                        Try
                            ScanPicture.Image = Image.FromStream(New MemoryStream(Crp_Old.DecryptBinary2(ObjectData(0)(0), Security.Cryptography.PaddingMode.None)))
                        Catch exx As Exception

                        End Try
                    End Try
                End If
            End If
            ' Depends only on ObjectID, so deleting is possible even when the image could not be
            ' decoded.
            Button2.Enabled = (Me.ObjectID >= 0)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Label1.Visible = False
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        If Label1.Visible Then
            ' While loading, each tick appends a dot until the text reaches 55 characters.
            If Label1.Text.Length < 45 + 10 Then Label1.Text &= "."
        End If
    End Sub

    ''' <summary>
    ''' Save is offered only when a picture is shown.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        СохранитьToolStripMenuItem.Enabled = Not IsNothing(ScanPicture.Image)
    End Sub

    Private Sub СохранитьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles СохранитьToolStripMenuItem.Click
        Try
            Dim dialogSave As New SaveFileDialog
            With dialogSave
                .Filter = Strings(573)
            End With
            If dialogSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Writes the decoded Image object, not the stored bytes, to the chosen file.
                ScanPicture.Image.Save(dialogSave.FileName)
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
End Namespace
