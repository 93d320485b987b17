Imports System.IO
Imports System.Windows.Forms
Imports MySqlConnector
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The web cabinet's look (WebPersonalizeForm) and news (News, Add_News), and the update check
''' (UPD, UpdInfo), from the console's main window, on the local MariaDB (database, user and
''' password "billing").
''' </summary>
<Collection("Core state")>
Public Class ConsoleWebNewsUpdatesTests
    Implements IDisposable

    Private Const Db As String = "Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing"
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "web-news-" & Now.Ticks)

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Directory.CreateDirectory(Dir)
        With Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
        ' The tables the server's start makes from the shipped schema (news among them).
        Core.CheckMySQLSchema(Core.GetNewSQLConnection())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try : Directory.Delete(Dir, True) : Catch : End Try
    End Sub

    ''' <summary>
    ''' The cabinet's main picture chosen in the look window (opened from the settings window's
    ''' web page) is copied into the web folder by OK.
    ''' </summary>
    <Fact>
    Public Sub ChosenPictureIsCopiedToTheWebFolder()
        Dim Web As String = Path.Combine(Dir, "www")
        Directory.CreateDirectory(Web)
        Dim Picture As String = Path.Combine(Dir, "logo24.png")
        Using B As New Drawing.Bitmap(8, 8)
            B.Save(Picture, Drawing.Imaging.ImageFormat.Png)
        End Using
        OnWindowThread(Sub()
                           Dim F = SettingsWindow(MainWindow())
                           F.WEBPath.Text = Web
                           F.FTP.Checked = False
                           Dialog(Of WebPersonalizeForm)(Sub() GetType(MyConfig).GetMethod("Label7_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {F.Label7, EventArgs.Empty}),
                                                         Sub(W)
                                                             W.UseWebPersonalize.Checked = True
                                                             WindowAnswers.Answer(Of Form)(Sub(D)
                                                                                               D.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = Picture
                                                                                               D.AcceptButton.PerformClick()
                                                                                           End Sub, "DialogForm")
                                                             W.Button1.PerformClick()
                                                             Assert.Equal(Picture, W.MainImg.Tag)
                                                             W.Button7.PerformClick()
                                                         End Sub)
                       End Sub)
        Assert.True(Core.MyParams.WebPersonalize.UseWebPersonalize)
        Assert.Equal(Picture, Core.MyParams.WebPersonalize.MainImg)
        Assert.True(PumpUntil(Function() File.Exists(Path.Combine(Web, "logo24.png"))), "the picture was not copied")
    End Sub

    ''' <summary>
    ''' A new item from the news window (main window, news menu): its row is made for the
    ''' cabinet's news editor, whose page the window opens; OK without a headline is refused, and
    ''' the window closed without an item drops the row (under Mono the OK's own Close, after the
    ''' refused one, closes it as cancelled).
    ''' </summary>
    <Fact>
    Public Sub NewNewsItemIsMadeForTheEditorAndDroppedWithoutHeadline()
        Core.MyParams.PaySite = "http://127.0.0.1:8" : Core.MyParams.MikroBILL_Secret = "s24"
        Dim Page As String = Nothing, Made As Object = Nothing, Said As String = Nothing
        OnWindowThread(Sub()
                           Dim M = MainWindow()
                           M.NewsMenu.PerformClick()
                           Dim N = Opened(Of News)()
                           Dialog(Of Add_News)(Sub() N.ToolStripButton5.PerformClick(),
                                               Sub(A)
                                                   Page = CStr(A.NewsBrowser.Tag)
                                                   Made = NewsRow(Page.Substring(Page.LastIndexOf("=") + 1))
                                                   ' The OK first shows the link menu with its title and waits until it
                                                   ' is left: a press outside it hides it.
                                                   Dim Outside As New Timer With {.Interval = 200}
                                                   AddHandler Outside.Tick, Sub() Application.OpenForms.OfType(Of MenuForm).Where(Function(W) W.Visible).ToList.ForEach(Sub(W) W.Visible = False)
                                                   Outside.Start()
                                                   Said = MessageShown(Sub() A.OKButton.PerformClick())
                                                   Outside.Stop()
                                               End Sub)
                       End Sub)
        Assert.Matches("^/kassa/newseditor/index\.php\?isnew=1&secret=s24&id=\d+$", Page)
        Assert.Equal(0, CInt(Made))
        Assert.Equal("Strings(232)", Said)
        Assert.Null(NewsRow(Page.Substring(Page.LastIndexOf("=") + 1)))
    End Sub

    ''' <summary>
    ''' The update check of the other options (settings window) shows its outcome when it ends. The
    ''' check reads the program's version from the entry assembly, which an xunit application domain
    ''' does not have under Mono: here it fails before it asks the update server of the settings, and
    ''' says so (Strings(908); in App.exe a newer version's notes open in UpdInfo).
    ''' </summary>
    <Fact>
    Public Sub UpdateChecksOutcomeIsShown()
        Dim Said As String = Nothing
        OnWindowThread(Sub()
                           Dim F = SettingsWindow(MainWindow())
                           Dialog(Of MikroBILL_OtherParams)(Sub() Press(F.Button21),
                                                            Sub(W)
                                                                Press(W.CheckUPD)
                                                                ' The box of the check's thread (GetYesOrNo's window).
                                                                Dim Box As Form = Nothing
                                                                Assert.True(PumpUntil(Function()
                                                                                          Box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Visible AndAlso o.GetType Is GetType(Form))
                                                                                          Return Not IsNothing(Box)
                                                                                      End Function), "the check showed nothing")
                                                                Box.Invoke(Sub()
                                                                               Said = Box.Controls.OfType(Of Label).First.Text
                                                                               Box.DialogResult = DialogResult.OK
                                                                           End Sub)
                                                                W.Button2.PerformClick()
                                                            End Sub)
                       End Sub)
        Assert.Equal("Strings(908)", Said)
    End Sub

    ''' <summary>
    ''' The visibility of the news row of that id (Nothing when there is none).
    ''' </summary>
    Private Shared Function NewsRow(Id As String) As Object
        Using C As New MySqlConnection(Db)
            C.Open()
            Using Q As New MySqlCommand("SELECT `isvisible` FROM `news` WHERE `id` = @id", C)
                Q.Parameters.AddWithValue("@id", Id)
                Return Q.ExecuteScalar()
            End Using
        End Using
    End Function

End Class
