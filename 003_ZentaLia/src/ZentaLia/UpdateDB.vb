' Lets the user pick a starting version, runs a database update from it on a background thread,
' then reports the result and closes the window. The Shown handler preselects the start version.
' The Button1 handler, also reached by Ctrl+Enter from the timer handler, starts the worker and
' waits for it. The shared GlobalStopDB flag stays True from that click until the update ends or
' the form closes.
Namespace ZentaLia
Class UpdateDB
    Inherits Form
    Friend ShowAlert As Boolean = False
    Friend NoChangeDB_Ver As Boolean = False
    Friend NoQuestionWithStartUpdate As Boolean = False
    Public ALTER_Error As Boolean = False
    Public NowClosing As Boolean
    Private Sub UpdateDB_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Core.Locked is set, checked again on each activation.
        Me.Enabled = Not Core.Locked
    End Sub
    Private Sub UpdateDB_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Clears the flag raised by the update click so closing the window does not leave it set.
        GlobalStopDB = False
    End Sub
    Private Sub UpdateDB_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub UpdateDB_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        On Error Resume Next
        ' The previous version becomes the combo text, but if it equals the running
        ' Major.Minor.Build, for example 3.1.40 against 3.1.40, the first entry is chosen instead.
        If Not NoChangeDB_Ver Then
            StartVer.Text = MyParams.PrevMikroBILLver
            If MyParams.PrevMikroBILLver = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build Then StartVer.SelectedIndex = 0
        End If

        ' Falls back to the first entry when nothing matched.
        If StartVer.SelectedIndex = -1 Then StartVer.SelectedIndex = 0

        ProgressBar1.Value = 0
        AppActivate(Me.Text)
        If ShowAlert Then
            ' Reset first, so this alert appears only once per setting.
            ShowAlert = False
            MsgBox(Strings(675), MsgBoxStyle.Exclamation)
        End If
    End Sub

    Friend Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        GlobalStopDB = True

        MyParams.DB_UnknownColumError = False
        If NoQuestionWithStartUpdate OrElse MsgBox(Strings(661), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim t As System.Threading.Thread
            ' The update runs from the version chosen in the window.
            Dim BGW = New UpdateDBWorker With {.StartVer = StartVer.Text}
            t = New System.Threading.Thread(AddressOf BGW.Go)
            t.Name = "BG_Upd"
            t.Start()
            ' Polls until the thread leaves Running or WaitSleepJoin, with DoEvents keeping the
            ' window responsive and the 1 ms sleep avoiding a busy spin.
            While t.ThreadState = Threading.ThreadState.Running Or t.ThreadState = Threading.ThreadState.WaitSleepJoin
                Application.DoEvents()
                Call Threading.Thread.Sleep(1)
            End While
            If ALTER_Error Then
                MsgBox(System.String.Format(Strings(662), MyParams.MySQL_Login), MsgBoxStyle.Exclamation)
            Else
                ' Success is reported only if the worker's connection is still open.
                If BGW.SQLobj.con.State = ConnectionState.Open Then
                    If Not NoQuestionWithStartUpdate Then MsgBox(Strings(663), MsgBoxStyle.Information)
                End If
            End If
            Me.Close()
        End If
        ' Runs whether or not the update ran.
        Me.ControlBox = True
        Me.Button1.Enabled = True
        Me.Button2.Enabled = True
        UpdInfo.Text = ""

        MyParams.DB_UnknownColumError = False
        GlobalStopDB = False
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As Control
        Dim resources As System.ComponentModel.ComponentResourceManager
        For Each ctrl In Me.Controls
            resources = New System.ComponentModel.ComponentResourceManager(GetType(UpdateDB))
            resources.ApplyResources(ctrl, ctrl.Name, New System.Globalization.CultureInfo("en"))
        Next
    End Sub

    Public Sub New()

        ' The translation is read before the designer builds the controls.
        SLC.ReadTranslation(Me)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Me.Handle Then
            ' Ctrl+Enter in the foreground window acts as a click, and clearing the Enter flag
            ' stops the next tick from repeating it.
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub Button1_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Button1.ControlAdded

    End Sub
End Class
End Namespace
