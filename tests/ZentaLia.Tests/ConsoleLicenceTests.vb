Imports System.Net
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' Licence and support from the console's settings window: an activation request (ActFRM0 and
''' ActivationFinal), after which the install stays unlicensed with its client limit, and a bug
''' report sent to the report page of the settings (here a listener on 127.0.0.1).
''' </summary>
<Collection("Core state")>
Public Class ConsoleLicenceTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Core.DevEngine = New DevInfo_New
    End Sub

    <Fact>
    Public Sub ActivationRequestLeavesTheInstallUnlicensed()
        ' The licence check of the server's start: no licence is held for this machine's disks.
        Call New ReCheckLicense().Go()
        Assert.False(Core.MyParams.Activation.NoProblem)
        Dim Request As String = Nothing, Said As String = Nothing
        OnWindowThread(Sub()
                           Dim F = SettingsWindow(MainWindow())
                           Dialog(Of ActFRM0)(Sub() Press(F.ActivatePayModule),
                                              Sub(W)
                                                  W.RadioButton1.Checked = True
                                                  Dialog(Of ActivationFinal)(Sub() Said = MessageShown(Sub() W.Button1.PerformClick()),
                                                                             Sub(A)
                                                                                 Request = A.BaseCMD
                                                                                 A.Button2.PerformClick()
                                                                                 A.Button3.PerformClick()
                                                                             End Sub)
                                                  W.HideButton.PerformClick()
                                              End Sub)
                       End Sub)
        ' Unlicensed, the payment module's request says so first; the request, which names this
        ' machine's device ID, is copied.
        Assert.Equal("Strings(218) | Strings(216)", Said)
        Assert.StartsWith("Strings(29)", Request)
        Assert.EndsWith(If(Core.DevEngine.AutorizedID.Length > 0, Core.DevEngine.AutorizedID, Core.DevEngine.AutorizedID2).ToUpper, Request)
        Assert.False(Core.MyParams.Activation.NoProblem)
        Assert.Equal(10, CInt(Core.MyParams.Activation.USR_LIM))
    End Sub

    ''' <summary>
    ''' A report without an e-mail address is refused by the window; with one it goes to the
    ''' report page, and the page's answer is shown.
    ''' </summary>
    <Fact>
    Public Sub BugReportGoesToTheReportPage()
        Dim Port As Integer = FreePort()
        Dim Page As New HttpListener
        Page.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Page.Start()
        Dim Got As Specialized.NameValueCollection = Nothing
        Page.BeginGetContext(Sub(ar)
                                 Dim C = Page.EndGetContext(ar)
                                 Got = C.Request.QueryString
                                 Dim Answer As Byte() = Text.Encoding.UTF8.GetBytes("report 17 taken")
                                 C.Response.OutputStream.Write(Answer, 0, Answer.Length)
                                 C.Response.Close()
                             End Sub, Nothing)
        Core.MyParams.BugReportURL = "http://127.0.0.1:" & Port & "/addbug.php"
        Dim Refused As String = Nothing, Answered As String = Nothing
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Press(F.Button6)
                               ' The report window runs on a thread of its own.
                               Dim W = Opened(Of AddBug)()
                               Assert.NotNull(W)
                               ' The window's layout puts the saved name and mail back into the boxes, so each
                               ' is typed just before the press, as a user's typing is.
                               Try
                                   Refused = CloseMessageBox(Sub() W.BeginInvoke(Sub()
                                                                                     W.FIO.Text = "Иван Петров"
                                                                                     W.BugText.Text = "the list does not refresh"
                                                                                     W.Email.Text = "x"
                                                                                     W.OKButton.PerformClick()
                                                                                 End Sub))
                                   Assert.True(W.Visible)
                                   Answered = CloseMessageBox(Sub() W.BeginInvoke(Sub()
                                                                                      W.Email.Text = "ivan@example.org"
                                                                                      W.OKButton.PerformClick()
                                                                                  End Sub))
                                   Assert.True(PumpUntil(Function() W.IsDisposed OrElse Not W.Visible))
                               Finally
                                   ' The window runs on a thread of its own that would keep the run alive.
                                   CloseOnItsThread(W)
                               End Try
                           End Sub)
        Finally
            Page.Close()
        End Try
        Assert.Equal("Strings(239)", Refused)
        Assert.Equal("report 17 taken", Answered)
        Assert.Equal("ivan@example.org", Got("mail"))
        Assert.Equal("Иван Петров", Got("fio"))
        Assert.EndsWith("the list does not refresh", Got("bugtext"))
        Assert.Equal("ivan@example.org", Core.MyParams.ClientEmail)
    End Sub

    ''' <summary>
    ''' The text of the message box a window on another thread shows after Start, closed on that
    ''' window's thread.
    ''' </summary>
    Private Shared Function CloseMessageBox(Start As Action) As String
        Start()
        Dim Box As Form = Nothing
        Assert.True(PumpUntil(Function()
                                  Box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.GetType.Name = "MessageBoxForm" AndAlso o.Visible)
                                  Return Not IsNothing(Box)
                              End Function), "no message came")
        Dim Text As String = CStr(Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
        CloseOnItsThread(Box)
        Return Text
    End Function

End Class
