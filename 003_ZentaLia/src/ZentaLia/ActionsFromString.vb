Namespace ZentaLia
Public Class HTML_BG_Saver
    Friend MyRTF As String = ""
    Friend MyFileName As String = ""
    Friend MyTempDir As String = ""


    Public Sub New(RTFs As String, FileName As String)
        MyRTF = RTFs
        MyFileName = FileName
        MyTempDir = Environ("TEMP") & "\EldaTor"

    End Sub

    <STAThread()> Friend Sub Go()
        SaveRTF_To_HTML()
        CleanWordUp()
        UploadFiles()

    End Sub

    <STAThread()> Friend Sub SaveRTF_To_HTML()
        ' Errors do not stop the method; only the Word-creation failure is checked through Err
        ' before continuing.
        On Error Resume Next

        'News implemetation
        Dim objWordApp
        Dim selecter


        objwordApp = CreateObject("Word.application")
        If Err.Description.Length > 0 Then MsgBox(Core.Strings(485), MsgBoxStyle.Information) : Return

        objWordApp.Visible = False
        objWordApp.Documents.Add()


        ' The clipboard is the channel for handing RTF to Word, so its previous contents are saved
        ' here and restored after the links are processed.
        Dim backup As Object = Windows.Forms.Clipboard.GetDataObject()
        Windows.Forms.Clipboard.SetText("")
        My.Computer.Clipboard.Clear()
        Dim data As DataObject = New DataObject()
        data.SetData("Rich Text Format", MyRTF)
        Windows.Forms.Clipboard.SetDataObject(data)

        objWordApp.Windows(1).Selection.Paste()

        objWordApp.Windows(1).Selection.WholeStory()
        Dim selected As String = ""
        Dim MyList As New List(Of String)
        ' Matching runs on a lowercase copy so the scheme is found regardless of case, while each
        ' URL is cut from the original text at the same positions.
        Dim original As String = objwordApp.Windows(1).Selection.Text.ToString
        selected = original.ToLower

        Dim q As Integer = 1

        While q > 0
            q = InStr(q, selected, "http://")
            If q > 0 Then
                Dim Q2 = EndOfUrl(selected, q)
                If Q2 < 1 Then Q2 = selected.Length - 1


                Dim url As String = Mid(original, q, Q2 - q)
                MyList.Add(url)

                ' Word's own Find selects the URL text, the capture of its Range keeps that spot,
                ' and the text is cleared and replaced by a hyperlink whose address and display
                ' text are both the URL.
                objWordApp.Windows(1).Selection.WholeStory()
                objWordApp.Windows(1).Selection.Find.Text = url
                objWordApp.Windows(1).Selection.Find.MatchCase = False

                objWordApp.Windows(1).Selection.Find.Execute()
                selecter = objWordApp.Windows(1).Selection.Range()

                objWordApp.Windows(1).Selection.Text = ""

                objWordApp.Windows(1).Selection.Hyperlinks.Add(selecter, url, "", "", url, "")



                ' Scanning resumes after the URL end, so the same occurrence is not found again.
                q = Q2 + 1
            End If

        End While

        q = 1
        While q > 0
            q = InStr(q, selected, "https://")
            If q > 0 Then
                Dim Q2 = EndOfUrl(selected, q)
                If Q2 < 1 Then Q2 = selected.Length - 1
                Dim url As String = Mid(original, q, Q2 - q)
                MyList.Add(url)
                objWordApp.Windows(1).Selection.WholeStory()
                objWordApp.Windows(1).Selection.Find.Text = url
                objWordApp.Windows(1).Selection.Find.MatchCase = False

                objWordApp.Windows(1).Selection.Find.Execute()
                selecter = objWordApp.Windows(1).Selection.Range()
                objWordApp.Windows(1).Selection.Text = ""


                objWordApp.Windows(1).Selection.Hyperlinks.Add(selecter, url, "", "", url, "")


                q = Q2 + 1
            End If

        End While


        Windows.Forms.Clipboard.Clear()
        Windows.Forms.Clipboard.SetDataObject(backup)

        ' Replace collapses doubled backslashes, as when TEMP already ends with one.
        MkDir((MyTempDir & "\News").Replace("\\", "\"))
        objwordApp.ActiveDocument.SaveAs((MyTempDir & "\News\" & MyFileName).Replace("\\", "\"), 10)

        objWordApp.Quit()
        objwordApp = Nothing
        ' Word has just quit; the short wait comes before the saved file is reopened.
        Core_Win.WaitALittle(1)


        ' UTF-8 without a byte order mark, despite the variable name.
        Dim WindowsEncoding As System.Text.Encoding = New System.Text.UTF8Encoding(False)
        If MyList.Count > 0 Then
            Dim MyText As String = IO.File.ReadAllText((MyTempDir & "\News\" & MyFileName).Replace("\\", "\"), System.Text.Encoding.Default)
            For l As Integer = 0 To MyList.Count - 1
                Dim U As Integer = 1
                While U > 0
                    ' For each hyperlinked URL, every anchor opening with that address is found
                    ' and a target attribute is inserted before its closing '>'. If '>' is at
                    ' 1-based position 20, Insert at index 19 places the text right before it.
                    U = InStr(U, MyText, "<a href=" & Chr(34) & MyList(l))


                    If U > 0 Then
                        Dim U2 As Integer = 0
                        U2 = InStr(U, MyText, ">")
                        If U2 < 1 Then U2 = MyText.Length - 1
                        MyText = MyText.Insert(U2 - 1, " target=" & Chr(34) & "_blank" & Chr(34))
                        U = U2 + 1
                    End If
                End While

            Next
            ' The file is rewritten as UTF-8, so the declared charset is changed to match.
            MyText = MyText.Replace("charset=windows-1251", "charset=utf-8")
            IO.File.WriteAllText((MyTempDir & "\News\" & MyFileName).Replace("\\", "\"), MyText, WindowsEncoding)
        Else

            Dim MyText As String = IO.File.ReadAllText((MyTempDir & "\News\" & MyFileName).Replace("\\", "\"), System.Text.Encoding.Default)
            MyText = MyText.Replace("charset=windows-1251", "charset=utf-8")

            IO.File.WriteAllText((MyTempDir & "\News\" & MyFileName).Replace("\\", "\"), MyText, WindowsEncoding)
        End If


    End Sub

    <STAThread()> Public Sub UploadFiles()
        On Error Resume Next
        If Core.MyParams.WEB_FTP Then
            If Core.MyParams.WEBFolder.ToUpper.Contains("FTP://") = False Then
                Core.MyParams.WEBFolder = "ftp://" & Core.MyParams.WEBFolder
            End If

            'Прочитать имя папки ftp-сервера куда выкладывать по логину
            Dim Add0 As String = ""
            Dim WEBFolder3 As String
            WEBFolder3 = Mid(Core.MyParams.WEBFolder, 7)
            Dim iz As Integer = InStr(WEBFolder3, "/")
            If iz > 0 Then
                Add0 = Mid(WEBFolder3, iz + 1).Trim.TrimEnd(CChar("/"))
            End If

            'Замена имени Ftp на то, что в паролях
            Dim RightWeb As String = ""
            If Add0.Length > 0 Then
                RightWeb = Core.MyParams.WEBFolder.Remove(Core.MyParams.WEBFolder.LastIndexOf(Add0), Add0.Length)
            Else
                RightWeb = Core.MyParams.WEBFolder
            End If


            Dim MyFTP As FTP.FTPclient = New FTP.FTPclient(RightWeb, Core.MyParams.WEB_FTP_Login, Core.MyParams.WEB_FTP_Pass)

            ' The companion folder is named from the file name minus its last 5 characters, so
            ' "page.html" gives "page.files".
            Dim DirName As String = Mid(MyFileName, 1, MyFileName.Length - 5) & ".files"

            If IO.Directory.Exists(MyTempDir & "\News\" & DirName) Then
                MyFTP.UploadDirectory(MyTempDir & "\News\" & DirName, Add0 & "/news/" & DirName)
            End If
            MyFTP.Upload(MyTempDir & "\News\" & MyFileName, Add0 & "/news/" & MyFileName)


        Else
            ' Without FTP, WEBFolder is used as a file system path and files are copied with
            ' overwrite.
            If IO.Directory.Exists(Core.MyParams.WEBFolder & "\news\") = False Then MkDir(Core.MyParams.WEBFolder & "\news\")

            Dim DirName As String = Mid(MyFileName, 1, MyFileName.Length - 5) & ".files"

            If IO.Directory.Exists(MyTempDir & "\News\" & DirName) Then
                My.Computer.FileSystem.CopyDirectory(MyTempDir & "\News\" & DirName, Core.MyParams.WEBFolder & "\news\" & DirName, True)
            End If
            My.Computer.FileSystem.CopyFile(MyTempDir & "\News\" & MyFileName, Core.MyParams.WEBFolder & "\news\" & MyFileName, True)

        End If
        ' Err still holds the last error suppressed in this method, which is reported once here.
        If Err.Description.Length > 0 Then
            MsgBox(Err.Description, MsgBoxStyle.Exclamation)

        End If

        ' The whole temp working folder, including the News output, is removed after publishing.
        IO.Directory.Delete(MyTempDir, True)
    End Sub


    ''' <summary>
    ''' Collecting twice around WaitForPendingFinalizers lets finalizers of objects left from Word
    ''' automation run before upload.
    ''' </summary>
    <STAThread()> Sub CleanWordUp()
        On Error Resume Next
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ' 1-based position of the first whitespace at or after start, or one past the end.
    Private Shared Function EndOfUrl(text As String, start As Integer) As Integer
        For i As Integer = start To text.Length
            If Char.IsWhiteSpace(text(i - 1)) Then Return i
        Next
        Return text.Length + 1
    End Function
End Class

''' <summary>
''' Mirrors the saver's FTP path logic to download a page and its ".files" folder into the temp News
''' folder.
''' </summary>
Public Class HTML_BG_Reader
    Friend MyFileName As String = ""
    Friend MyTempDir As String = ""
    Friend MyNewName As String = ""
    ''' <summary>
    ''' Filled with the exception message when GetFiles fails.
    ''' </summary>
    Friend ErrMSG As String = ""
    Friend Finished As Boolean = False

    Public Sub New(FileName As String)
        MyFileName = FileName
        MyTempDir = Environ("TEMP") & "\EldaTor"

    End Sub

    <STAThread()> Friend Sub Go()
        On Error Resume Next
        GetFiles()
        ' Finished is set even when GetFiles failed; ErrMSG tells the two cases apart.
        Finished = True
    End Sub


    <STAThread()> Friend Sub GetFiles()


        Try

            ' Only the FTP setting triggers any download; otherwise nothing is fetched.
            If Core.MyParams.WEB_FTP Then
                If Core.MyParams.WEBFolder.ToUpper.Contains("FTP://") = False Then
                    Core.MyParams.WEBFolder = "ftp://" & Core.MyParams.WEBFolder
                End If

                'Прочитать имя папки ftp-сервера куда выкладывать по логину
                Dim Add0 As String = ""
                Dim WEBFolder3 As String
                WEBFolder3 = Mid(Core.MyParams.WEBFolder, 7)
                Dim iz As Integer = InStr(WEBFolder3, "/")
                If iz > 0 Then
                    Add0 = Mid(WEBFolder3, iz + 1).Trim.TrimEnd(CChar("/"))
                End If

                'Замена имени Ftp на то, что в паролях
                Dim RightWeb As String = ""
                If Add0.Length > 0 Then
                    RightWeb = Core.MyParams.WEBFolder.Remove(Core.MyParams.WEBFolder.LastIndexOf(Add0), Add0.Length)
                Else
                    RightWeb = Core.MyParams.WEBFolder
                End If


                Dim MyFTP As FTP.FTPclient = New FTP.FTPclient(RightWeb, Core.MyParams.WEB_FTP_Login, Core.MyParams.WEB_FTP_Pass)

                Dim DirName As String = Mid(MyFileName, 1, MyFileName.Length - 5) & ".files"

                ' Failures creating the local folders are ignored here.
                Try

                    If IO.Directory.Exists(MyTempDir & "\News\") = False Then
                        MkDir(MyTempDir & "\News\")
                    End If
                    If IO.Directory.Exists(MyTempDir & "\News\" & DirName) = False Then MkDir(MyTempDir & "\News\" & DirName)

                Catch ex As Exception
                End Try

                ' The page is stored under a random 6-character name, kept in MyNewName for the
                ' caller.
                MyNewName = Core.GetRandomString(6, Core.MyParams.CharsToLogin0) & ".html"

                MyFTP.Download(Add0 & "/news/" & MyFileName, MyTempDir & "\News\" & MyNewName, True)


                For Each MyFile As String In MyFTP.ListDirectory(Add0 & "/news/" & DirName)
                    Dim p = InStrRev(MyFile, "/")
                    ' This local MyFileName hides the field inside the loop and holds the entry's
                    ' name after its last '/'.
                    Dim MyFileName As String = Mid(MyFile, p + 1)
                    MyFTP.Download(Add0 & "/news/" & DirName & "/" & MyFileName, MyTempDir & "\News\" & DirName & "\" & MyFileName, True)

                Next
            End If
        Catch ex As Exception
            ErrMSG = ex.Message
        End Try


    End Sub

End Class


End Namespace
