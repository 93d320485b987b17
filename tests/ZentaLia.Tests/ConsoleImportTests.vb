Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' Import and export from the main window's import/export menu: the clients to an XML file and
''' back through the XML import (XMLImport), a text file's balances through the text import's
''' columns (TXTDataExportParams).
''' </summary>
<Collection("Core state")>
Public Class ConsoleImportTests
    Implements IDisposable

    Private ReadOnly FileName As String = Path.Combine(Path.GetTempPath(), "import-n-" & Now.Ticks & ".xml")
    Private ReadOnly PrevConfPath As String = Core.ConfPath

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Core.SLC2 = New SaveLoadCore2
        Core.SLC3 = New SaveLoadCore3
        Core.AddAdminCashier()
        Core.MyParams.CreateColumnsList()
        Core.ConfPath = Path.GetTempPath()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Core.ConfPath = PrevConfPath
        If File.Exists(FileName) Then File.Delete(FileName)
    End Sub

    ''' <summary>
    ''' Answers the next open dialog with FileName; Then runs once it is answered.
    ''' </summary>
    Private Sub AnswerOpenDialog(Optional [Then] As Action = Nothing)
        Answer(Of Form)(Sub(D)
                            D.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                            If Not IsNothing([Then]) Then [Then]()
                            D.AcceptButton.PerformClick()
                        End Sub, "DialogForm")
    End Sub

    <Fact>
    Public Sub ClientsExportedToXMLComeBackThroughTheImport()
        Dim U As New User
        U.Autorize.Login = "xml24"
        U.PersonalInfo.Contract = "2403"
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        Core.UsersArray.Add(U)
        Dim Told As String = ExportedAndImported()
        Assert.Equal("Strings(46)", Told)
        Dim Back = Assert.Single(Core.UsersArray)
        Assert.Equal("xml24", Back.Autorize.Login)
        Assert.Equal("2403", Back.PersonalInfo.Contract)
        ' Kept at once in the configuration file (this server has no database).
        Assert.Contains("xml24", File.ReadAllText(Core.GetConfigName()))
    End Sub

    ''' <summary>
    ''' A client with a value of a custom field of Master type (his master's GUID and name),
    ''' exported to XML and imported back: the client has the field once.
    ''' </summary>
    <Fact>
    Public Sub MasterFieldComesBackOnceThroughTheImport()
        Dim F As New Settings.Fields(7490000000000011, "Master", Core.FieldTypeInfo.Master, {})
        Core.MyParams.FieldsList.Add(F)
        Dim U As New User
        U.Autorize.Login = "master24"
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        U.PersonalInfo.Fields.Add(New User.PersonalInfo2.FieldsAndValues(F.GUID, New Object() {5L, "Ivanov"}, Core.FieldTypeInfo.Master))
        Core.UsersArray.Add(U)
        ExportedAndImported()
        Dim Back = Assert.Single(Core.UsersArray)
        Assert.Single(Back.PersonalInfo.Fields, Function(X) X.FieldGUID = F.GUID)
    End Sub

    ''' <summary>
    ''' The clients exported from the main window's menu to FileName, the list emptied, and the
    ''' file's clients imported through the same menu; returns the message the import showed.
    ''' </summary>
    Private Function ExportedAndImported() As String
        Dim Told As String = Nothing
        OnWindowThread(Sub()
                           Dim M = MainWindow()
                           AnswerSaveDialog(FileName)
                           M.ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem.PerformClick()
                           Core.UsersArray.Clear()
                           AnswerOpenDialog(Sub() Answer(Of XMLImport)(Sub(W)
                                                                           W.ConfigImport.Checked = False
                                                                           W.ClientsImport.Checked = True
                                                                           Answer(Of Form)(Sub(B)
                                                                                               Told = B.Controls.OfType(Of Label).First.Text
                                                                                               B.Close()
                                                                                           End Sub, "Form")
                                                                           W.Button1.PerformClick()
                                                                       End Sub))
                           M.ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem.PerformClick()
                       End Sub)
        Return Told
    End Function

    ''' <summary>
    ''' An XML import on a server whose agents' server runs (UseAgent) leaves that server: the
    ''' configuration's read starts no second one on the agents' port.
    ''' </summary>
    <Fact>
    Public Sub ImportLeavesTheRunningAgentsServer()
        Dim U As New User
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        Core.UsersArray.Add(U)
        Dim Running As New Threading.Thread(Sub()
                                            End Sub)
        Core.MyParams.UseAgent = True
        Core.Agent = New AgentBG
        Core.Agent_Connector = Running
        Core.SLC.InitServicePort(False)
        Try
            ExportedAndImported()
            Assert.Same(Running, Core.Agent_Connector)
            ' The console/API server is restarted: the running one ended, a new one listens.
            Threading.Thread.Sleep(500)
            Assert.True(Core.SVC_Connector_Thread.IsAlive, "no console/API server after the import")
        Finally
            RestartTests.StopServer()
            Core.Agent_Connector = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The text export's "uncheck all" leaves column 7 ticked, one of the two columns the
    ''' window always keeps, and OK saves it.
    ''' </summary>
    <Fact>
    Public Sub UncheckAllKeepsColumn7OfTheTextExport()
        Core.MyParams.ColumnsToExport = "7*4"
        OnWindowThread(Sub()
                           Dim W As New TXTDataExportParams
                           W.Show()
                           Assert.True(PumpUntil(Function() W.ColumnsData.Count > 0))
                           W.ToolStripMenuItem2.PerformClick()
                           W.OKButton.PerformClick()
                       End Sub)
        Assert.Equal("7", Core.MyParams.ColumnsToExport)
    End Sub

    ''' <summary>
    ''' The text import with the login column (as saved before) and the balance column ticked by a
    ''' click on its box, in a window away from the screen's corner, the lines split by the
    ''' separator typed in the window: each line's client found by the login gets the balance of
    ''' the line; a line of an unknown login is passed over.
    ''' </summary>
    <Fact>
    Public Sub BalancesFromATextFileThroughTheImportColumns()
        Dim U As New User
        U.Autorize.Login = "txt24"
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        Core.UsersArray.Add(U)
        Core.MyParams.ColumnsToImport = "7"
        File.WriteAllLines(FileName, {"txt24;150", "nobody24;70"})
        Dim Columns As String() = Nothing
        OnWindowThread(Sub()
                           Dim M = MainWindow()
                           Answer(Of TXTDataExportParams)(Sub(W)
                                                              W.Location = New Drawing.Point(200, 150)
                                                              ' The window manager moves the window a moment later (from where it placed it
                                                              ' first, right of 200 too when other windows are on the screen).
                                                              PumpUntil(Function() W.PointToScreen(Drawing.Point.Empty).X >= 200 And W.PointToScreen(Drawing.Point.Empty).X < 230, 5)
                                                              Dim Box As Drawing.Rectangle = W.ColumnsList.Items(W.ColumnsData.FindIndex(Function(C) C.ColumnID = 4)).Bounds
                                                              Cursor.Position = W.ColumnsList.PointToScreen(New Drawing.Point(8, Box.Top + Box.Height \ 2))
                                                              W.GetType.GetMethod("ColumnsList_MouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(W, {W.ColumnsList, New MouseEventArgs(MouseButtons.Left, 1, 8, Box.Top, 0)})
                                                              Columns = W.ColumnsData.Where(Function(C) C.Checked).Select(Function(C) CStr(C.ColumnID)).ToArray
                                                              W.TabChar.Text = ";"
                                                              W.BallanceOption1.Checked = True
                                                              AnswerOpenDialog()
                                                              W.OKButton.PerformClick()
                                                          End Sub)
                           M.ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem.PerformClick()
                       End Sub)
        Assert.Equal({"7", "4"}, Columns)
        Assert.False(Core.MyParams.BallanceImportType)
        Assert.Equal(150D, CDec(U.Billing.Money))
        Assert.Single(Core.UsersArray)
    End Sub

End Class
