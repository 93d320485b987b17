Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

''' <summary>
''' The local console's main window as the jobs of routers, scripts, web cabinet, backups,
''' settings, agents, TV, licence and the blocked-sites register start from it: the window on a
''' thread of its own, its menus clicked, and the dialogs they open worked as a user would.
''' </summary>
Friend Class ConsoleWindows

    ''' <summary>
    ''' Runs Body on a window thread of its own (MyConfigTests.OnWindowThread); the windows it
    ''' left open are disposed at its end.
    ''' </summary>
    Friend Shared Sub OnWindowThread(Body As Action, Optional Seconds As Integer = 60)
        MyConfigTests.OnWindowThread(Sub()
                                         ' An exception a window's handler lets out ends the program's message loop
                                         ' (Application.Exit under Mono): it fails the test.
                                         Dim Unhandled As Exception = Nothing
                                         Dim OnException As Threading.ThreadExceptionEventHandler = Sub(o, e) If IsNothing(Unhandled) Then Unhandled = e.Exception
                                         AddHandler Application.ThreadException, OnException
                                         Try
                                             Body()
                                             If Not IsNothing(Unhandled) Then Throw New Exception("a window's handler", Unhandled)
                                         Finally
                                             RemoveHandler Application.ThreadException, OnException
                                             Core.MainFRM = Nothing
                                             For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                                 Try : F.Dispose() : Catch : End Try
                                             Next
                                         End Try
                                     End Sub, Seconds)
    End Sub

    Friend Shared Function PumpUntil(Done As Func(Of Boolean), Optional Seconds As Integer = 20) As Boolean
        Return MyConfigTests.PumpUntil(Done, Seconds)
    End Function

    ''' <summary>
    ''' The main window, shown (the start's MainFRM).
    ''' </summary>
    Friend Shared Function MainWindow() As MainForm
        Dim M As New MainForm
        Core.MainFRM = M
        M.Show()
        Application.DoEvents()
        Return M
    End Function

    ''' <summary>
    ''' The lists window, opened from the main window's scripts item on its scripts page.
    ''' </summary>
    Friend Shared Function ListsWindow(M As MainForm) As GRPForm
        M.СкриптыToolStripMenuItem.PerformClick()
        Dim G = Opened(Of GRPForm)()
        Assert.NotNull(G)
        Assert.Equal(5, G.TabControl1.SelectedIndex)
        Return G
    End Function

    ''' <summary>
    ''' A button clicked as a user clicks it: the tab pages it stands on are brought to the front
    ''' first (a button on a hidden page takes no click).
    ''' </summary>
    Friend Shared Sub Press(B As Button)
        Dim P As Control = B.Parent
        Do Until IsNothing(P)
            If TypeOf P Is TabPage AndAlso TypeOf P.Parent Is TabControl Then CType(P.Parent, TabControl).SelectedTab = CType(P, TabPage)
            P = P.Parent
        Loop
        Application.DoEvents()
        Assert.True(B.CanSelect, B.Name & " cannot be clicked")
        B.PerformClick()
    End Sub

    ''' <summary>
    ''' The first visible open window of type T once it is there (Nothing after the wait).
    ''' </summary>
    Friend Shared Function Opened(Of T As Form)(Optional Seconds As Integer = 20) As T
        Dim W As T = Nothing
        PumpUntil(Function()
                      W = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(o) o.Visible)
                      Return Not IsNothing(W)
                  End Function, Seconds)
        Return W
    End Function

    ''' <summary>
    ''' The settings window, opened from the main window's settings menu and filled (OK is enabled
    ''' as the last step of the fill).
    ''' </summary>
    Friend Shared Function SettingsWindow(M As MainForm) As MyConfig
        M.НастройкиToolStripMenuItem.PerformClick()
        Dim F = Opened(Of MyConfig)()
        Assert.NotNull(F)
        Assert.True(PumpUntil(Function() F.Button1.Enabled), "the settings window was not filled")
        Return F
    End Function

    ''' <summary>
    ''' Works the modal window of type T that Open brings up: Work gets it once it is on the
    ''' screen (and closes it, as a user would with OK or Cancel). A window still open after Work
    ''' or after the time limit is cancelled, so the test never waits on it. False when no such
    ''' window came up.
    ''' </summary>
    Friend Shared Function Dialog(Of T As Form)(Open As Action, Work As Action(Of T), Optional Seconds As Integer = 20) As Boolean
        Dim Worked As Boolean = False
        Dim Failure As Exception = Nothing
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        WhileOpen(Open, Sub()
                                Dim W As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(o) o.Visible)
                                If IsNothing(W) Then Return
                                If Worked Or Now > Deadline Then
                                    W.DialogResult = DialogResult.Cancel
                                    Return
                                End If
                                Worked = True
                                Try
                                    Work(W)
                                Catch ex As Exception
                                    Failure = ex
                                    W.DialogResult = DialogResult.Cancel
                                End Try
                            End Sub)
        If Not IsNothing(Failure) Then Throw New Exception(GetType(T).Name, Failure)
        If Not Worked Then Assert.Fail(GetType(T).Name & " did not open")
        Return Worked
    End Function

    ''' <summary>
    ''' The texts of the message boxes (Mono's MessageBoxForm) that Open shows, each closed as its
    ''' reader closes it (or with the button of Answer), joined by " | "; Nothing when none comes
    ''' up.
    ''' </summary>
    Friend Shared Function MessageShown(Open As Action, Optional Answer As DialogResult = DialogResult.None) As String
        Dim Shown As String = Nothing, Seen As New List(Of Form)
        WhileOpen(Open, Sub()
                                Dim Box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Visible AndAlso o.GetType.Name = "MessageBoxForm")
                                If IsNothing(Box) Then Return
                                ' Under a window manager a box may need a second close: its text counts once.
                                If Not Seen.Contains(Box) Then
                                    Seen.Add(Box)
                                    Dim Text As String = CStr(Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                                    Shown = If(IsNothing(Shown), Text, Shown & " | " & Text)
                                End If
                                ' Mono's box names its buttons Yes, No, OK, Cancel… (its Yes button has no
                                ' DialogResult of its own).
                                Dim Choice As Button = Box.Controls.OfType(Of Button).FirstOrDefault(Function(B) B.Text = Answer.ToString)
                                If Answer <> DialogResult.None And Not IsNothing(Choice) Then Choice.PerformClick() Else Box.Close()
                            End Sub)
        Return Shown
    End Function

    ''' <summary>
    ''' Closes W, a window shown on a thread of its own, through that thread, again while it stays
    ''' on the screen (under a window manager a close may be lost, as a box's may): one left open
    ''' keeps its thread's messages running against the next tests' windows, which then lock.
    ''' </summary>
    Friend Shared Sub CloseOnItsThread(W As Form)
        Dim Till As Date = Now.AddSeconds(20)
        Do While W.Visible And Not W.IsDisposed And Now < Till
            Try
                W.Invoke(Sub() W.Close())
            Catch ex As InvalidOperationException
            End Try
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>
    ''' A TCP port free on 127.0.0.1 now.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim P As Integer = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        Return P
    End Function

    ''' <summary>
    ''' Runs Open (which shows a modal window) with Tick called every 100 ms meanwhile.
    ''' </summary>
    Private Shared Sub WhileOpen(Open As Action, Tick As Action)
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub() Tick()
        Tm.Start()
        Try
            Open()
        Finally
            Tm.Stop()
            Tm.Dispose()
        End Try
    End Sub

End Class
