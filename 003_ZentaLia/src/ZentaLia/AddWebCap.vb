' Dialog that takes a web camera address and port, shows invalid input through the text colour and
' accepts only when neither box carries Bad_Data_Color. Port 80 is marked bad even though it
' passes the numeric check. A 10 ms timer watches for Ctrl+Enter while the dialog is the
' foreground window and then runs the same OK path. A separate button opens the "WhiteHosts" list
' for editing and creates it first if it is missing.
Namespace ZentaLia
Friend Class AddWebCap
    Private Sub FIO_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Iptext.TextChanged
        InputCore.CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub PortText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PortText.KeyPress
        CheckMyInt2(sender, e)
        ' The port is checked again after each key press, not only on text change.
        Email_TextChanged(sender, Nothing)
    End Sub
    Private Sub Email_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortText.TextChanged
        On Error Resume Next
        ' Validated against 65000 and 1; On Error Resume Next covers late-bound access to sender.
        InputCore.CheckInt(sender, False, 65000%, 1)
        If IsNumeric(sender.text) Then
            ' Example: "80" passes the range check, and then its colour is overwritten with
            ' Bad_Data_Color, so OK shows Strings(313).
            If CInt(sender.text) = 80 Then
                sender.forecolor = Bad_Data_Color
            End If
        End If
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' ToArgb compares only the colour value, so two colours with the same value but created
        ' differently still match.
        If Iptext.ForeColor.ToArgb() = Bad_Data_Color.ToArgb() Then
            MsgBox(Strings(312), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If PortText.ForeColor.ToArgb() = Bad_Data_Color.ToArgb() Then
            MsgBox(Strings(313), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
        Exit Sub
    End Sub
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Sub New()

        ' Этот вызов является обязательным.
        Timer1 = New Timer
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Добавьте все функции инициализации после вызова InitializeComponent().

    End Sub

    Private Sub AddWebCap_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    Private Sub AddWebCap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the flag keeps an Enter press left over from earlier from confirming the dialog
        ' as soon as it opens.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub AddWebCap_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        On Error Resume Next
        ' The polling timer runs only while the dialog is visible.
        Timer1.Enabled = Visible
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If IsDisposed Then Exit Sub
        If GetForegroundWindow = Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared first, so one Enter press confirms only once; the colour
                ' checks in OKButton_Click still apply.
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim LanID As Integer = FindLanIndex("WhiteHosts")
            Dim l As Settings.LanListInfo
            ' A negative index means the list is absent, so a new "WhiteHosts" entry with empty
            ' and zero fields is added to MyParams.LansList before editing.
            If LanID < 0 Then
                l = New Settings.LanListInfo("WhiteHosts", "", False, 0, 0, 0, 0, 0L, New List(Of Long), 0, 0, 0, 0, 0, 0)
                MyParams.LansList.Add(l)
            Else
                l = MyParams.LansList(LanID)
            End If
            Dim FRM As GRPForm = New GRPForm
            FRM.EditLan(FRM.GetLanListLVI(l))
            FRM.Dispose()
            FRM = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
End Class
End Namespace
