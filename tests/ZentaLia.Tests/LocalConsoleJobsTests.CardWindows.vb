Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' The card of the main window's add item, where two clients of the Home tariff and the North
    ''' group were added (client1 10.0.0.1, client2 10.0.0.2).
    ''' </summary>
    Private Shared Function CardOfTwoNewClients(F As MainForm) As AddUsr
        F.AddClientMenu.PerformClick()
        Dim Card = Opened(Of AddUsr)()
        For Each N In {1, 2}
            Card.NameText.Text = "client" & N
            Card.LoginText.Text = "login" & N
            Card.PassText.Text = "pass" & N
            Card.TarifsBOX.Text = "Home"
            Card.GroupsBOX.Text = "North"
            Card.IpText.Text = "10.0.0." & N
            Card.Button1.PerformClick()
        Next
        Return Card
    End Function

    ''' <summary>
    ''' Two clients made in the card of the main window's add item; the first one's card opened
    ''' again from the list for Body.
    ''' </summary>
    Private Shared Sub WithFirstClientsCard(Body As Action(Of MainForm, AddUsr))
        WithMainWindow(
            Sub(F)
                CardOfTwoNewClients(F).Close()
                F.ProcessColumns()
                F.FillUsersList()
                F.UsersList.SelectedIndices.Add(Enumerable.Range(0, 2).Single(Function(i) F.UsersList.Items(i).Text = "client1"))
                F.EditClientMenu.PerformClick()
                Body(F, Opened(Of AddUsr)())
            End Sub)
    End Sub

    ''' <summary>
    ''' The client's strings written to the database as the server keeps them, and the client
    ''' read back from there as a new start reads it.
    ''' </summary>
    Private Shared Function SavedAndReadBack(U As User) As User
        Sql("DELETE FROM `users_list`")
        Core.UpdateUserInDB(U, True, "", False, True)
        Return ReadFromDatabase().Single
    End Function

    ''' <summary>
    ''' The clients a new start reads from `users_list`; the removed ones go to RemovedUsers.
    ''' </summary>
    Private Shared Function ReadFromDatabase() As List(Of User)
        Dim Read As New List(Of User)
        Dim Kept = Core.UsersArray
        Core.UsersArray = Read
        ' The versions the server's save writes in its configuration (SaveCFG_BG).
        Core.Ver = 300
        Try
            Core.GetDBUsers(New SQL("", False, False, False, True, False, False, False, True, False, 0), 1, 98)
        Finally
            Core.UsersArray = Kept
            Core.Ver = 0
        End Try
        Return Read
    End Function

    ''' <summary>
    ''' IP: the card's address window adds a second address with its comment to the first
    ''' client (its editor refuses a bad address); OK in the card and the server's client holds
    ''' both, also after its save and read, and after its card is opened and OK'd again.
    ''' </summary>
    <Fact>
    Public Sub AnAddressIsAddedInTheCardsAddressWindow()
        WithFirstClientsCard(
            Sub(F, Card)
                Dim Refused As List(Of Form) = Nothing
                Answer(Of AddIP)(Sub(W)
                                     Answer(Of IP2)(Sub(I)
                                                        I.IpText.Text = "10.0.0.9"
                                                        I.CommentText.Text = "office"
                                                        I.Button1.PerformClick()
                                                    End Sub)
                                     W.ToolStripButton1.PerformClick()
                                     W.IPList.SelectedIndices.Add(0)
                                     Answer(Of IP2)(Sub(I)
                                                        I.IpText.Text = "10.0.0.300"
                                                        Refused = ConfirmMessage()
                                                        I.Button1.PerformClick()
                                                        I.CButton.PerformClick()
                                                    End Sub)
                                     W.ToolStripButton3.PerformClick()
                                     W.Button1.PerformClick()
                                 End Sub)
                Card.AddIP.PerformClick()
                Assert.Single(Refused)
                Card.Button1.PerformClick()
                Dim U = Core.UsersArray.Single(Function(X) X.Autorize.Client = "client1")
                Dim Addresses = Function(C As User) C.Autorize.IP_MAC.Select(Function(A) A.IP & " " & A.Comment).ToArray
                Assert.Equal({"10.0.0.1 ", "10.0.0.9 office"}, Addresses(U))
                Assert.Equal({"10.0.0.1 ", "10.0.0.9 office"}, Addresses(SavedAndReadBack(U)))
                F.EditClientMenu.PerformClick()
                Opened(Of AddUsr)().Button1.PerformClick()
                Assert.Equal({"10.0.0.1 ", "10.0.0.9 office"}, Addresses(U))
            End Sub)
    End Sub

    ''' <summary>
    ''' IP: a range typed in the card's address window over the end of a third octet gives every
    ''' address from its first to its last one, each with its own entry in all the window's lists.
    ''' </summary>
    <Fact>
    Public Sub ARangeOverAThirdOctetIsAddedWhole()
        WithFirstClientsCard(
            Sub(F, Card)
                Dim Added As String() = Nothing
                Dim Counts As Integer() = Nothing
                Answer(Of AddIP)(Sub(W)
                                     Answer(Of IP2)(Sub(I)
                                                        I.IpText.Text = "10.0.5.254"
                                                        I.IpText2.Text = "10.0.6.3"
                                                        I.Button1.PerformClick()
                                                    End Sub)
                                     W.ToolStripButton1.PerformClick()
                                     Added = W.AddintionalIP.ToArray
                                     Counts = {W.AddintionalMAC.Count, W.AddintionalComments.Count, W.AddintionalCreationDate.Count,
                                               W.AddintionalLastactivityDate.Count, W.AdditionalGUIDs.Count, W.Acc_Indixes.Count}
                                     W.Button2.PerformClick()
                                 End Sub)
                Card.AddIP.PerformClick()
                Assert.Equal({"10.0.5.254", "10.0.5.255", "10.0.6.0", "10.0.6.1", "10.0.6.2", "10.0.6.3"}, Added.Skip(Added.Length - 6).ToArray)
                Assert.All(Counts, Sub(N) Assert.Equal(Added.Length, N))
            End Sub)
    End Sub

    ''' <summary>
    ''' Comment: the comment of the client's address, from the card's address box menu, in the
    ''' comment window; OK in the card and the server's client holds it, also after its save and
    ''' read; the comment window of the card opened again shows it.
    ''' </summary>
    <Fact>
    Public Sub TheAddressCommentIsSetInTheCardsCommentWindow()
        WithFirstClientsCard(
            Sub(F, Card)
                Answer(Of ChangeComment)(Sub(C)
                                             C.CommentText.Text = "flat 12"
                                             C.OKButton.PerformClick()
                                         End Sub)
                Card.КомментарифйДляШЗToolStripMenuItem.PerformClick()
                Card.Button1.PerformClick()
                Dim U = Core.UsersArray.Single(Function(X) X.Autorize.Client = "client1")
                Assert.Equal("flat 12", U.Autorize.IP_MAC(0).Comment)
                Assert.Equal("flat 12", SavedAndReadBack(U).Autorize.IP_MAC(0).Comment)
                F.EditClientMenu.PerformClick()
                Dim Shown As String = Nothing
                Answer(Of ChangeComment)(Sub(C)
                                             Shown = C.CommentText.Text
                                             C.CButton.PerformClick()
                                         End Sub)
                Opened(Of AddUsr)().КомментарифйДляШЗToolStripMenuItem.PerformClick()
                Assert.Equal("flat 12", Shown)
            End Sub)
    End Sub

    ''' <summary>
    ''' Files: the card's files window (its button is in the card's personal part and shows
    ''' once the module is unlocked); a file of the test added in the add window (chosen in its
    ''' file dialog) is a row of `objects` and of the list; opened, the file is read back from its
    ''' row and written out (Mono then cannot hand it to the desktop: README); its comment changed
    ''' in the comment window; removed from the client and the list.
    ''' </summary>
    <Fact>
    Public Sub AFileIsAddedOpenedCommentedAndRemovedInTheCardsFilesWindow()
        Sql("DELETE FROM `objects`")
        Dim Dir As String = "/tmp/zentalia-files-" & Process.GetCurrentProcess.Id
        IO.Directory.CreateDirectory(Dir)
        Dim FileName As String = IO.Path.Combine(Dir, "contract.txt")
        IO.File.WriteAllText(FileName, "contract of client1")
        Core.UNLOCK_V180 = True
        ' The objects' key and vector, as the server's start makes them.
        Using R As New Security.Cryptography.RijndaelManaged With {.KeySize = 128}
            Core.MyParams.DB_Key = Convert.ToBase64String(R.Key)
            Core.MyParams.DB_IV = Convert.ToBase64String(R.IV)
        End Using
        Try
            WithFirstClientsCard(
                Sub(F, Card)
                    Dim U = Core.UsersArray.Single(Function(X) X.Autorize.Client = "client1")
                    Dim Done As Boolean = False
                    Answer(Of UserFilesForm)(
                        Sub(W)
                            Answer(Of AddFile)(Sub(A)
                                                   Answer(Of Form)(Sub(D)
                                                                       D.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                                                                       D.AcceptButton.PerformClick()
                                                                   End Sub, "DialogForm")
                                                   A.Button31.PerformClick()
                                                   A.OKButton.PerformClick()
                                               End Sub)
                            W.ToolStripButton1.PerformClick()
                            Assert.Equal({"contract.txt"}, Column("SELECT `object_name` FROM `objects`"))
                            Assert.Equal(CStr(U.PersonalInfo.UserFiles.Single.ID), Column("SELECT `id` FROM `objects`").Single)
                            Assert.Equal(1, W.FilesList.VirtualListSize)
                            Assert.Equal("contract.txt", W.FilesList.Items(0).SubItems(1).Text)

                            W.FilesList.SelectedIndices.Add(0)
                            Dim Before = IO.Directory.GetFiles(IO.Path.GetTempPath, "contract_*.txt")
                            W.ToolStripButton3.PerformClick()
                            Dim Copy As String = IO.Directory.GetFiles(IO.Path.GetTempPath, "contract_*.txt").Except(Before).Single
                            Assert.Equal("contract of client1", IO.File.ReadAllText(Copy))
                            IO.File.Delete(Copy)
                            Assert.Contains("StartWithShellExecuteEx", Core.MyParams.ErrorsStack.Single)
                            Core.MyParams.ErrorsStack.Clear()

                            Answer(Of ChangeComment)(Sub(C)
                                                         C.CommentText.Text = "signed"
                                                         C.OKButton.PerformClick()
                                                     End Sub)
                            W.ИзменитьКомментарийToolStripMenuItem.PerformClick()
                            Assert.Equal("signed", U.PersonalInfo.UserFiles.Single.Comment)
                            Assert.Equal("contract.txt signed", SavedAndReadBack(U).PersonalInfo.UserFiles.Select(Function(X) X.FileName & " " & X.Comment).Single)

                            ConfirmMessage()
                            W.ToolStripButton2.PerformClick()
                            Assert.Empty(U.PersonalInfo.UserFiles)
                            Assert.Equal(0, W.FilesList.VirtualListSize)
                            ' Its row goes with the server's next pass of its SQL queue.
                            Dim DB As New SQL("", , , , True, , , , True, , 0)
                            Call New SQL_BG2().Action2(DB)
                            DB.ConnectionClose()
                            Assert.Empty(Column("SELECT `id` FROM `objects`"))
                            Done = True
                            W.Close()
                        End Sub)
                    Card.PersonalCheck.Checked = True
                    FormEventsTests.Activate(Card)
                    Card.FilesAndObjects.PerformClick()
                    Assert.True(Done)
                End Sub)
        Finally
            Core.UNLOCK_V180 = False
            IO.Directory.Delete(Dir, True)
        End Try
    End Sub

End Class
