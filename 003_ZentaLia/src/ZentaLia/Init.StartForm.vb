Namespace ZentaLia
''' <summary>
''' The console's start form (My.Forms.Init): it starts the core, opens the main window MainForm
''' and hides itself; it closes, and so ends the program, when the main window closes.
''' </summary>
Public Class Init
    Inherits Form

    Public Sub New()
        ShowInTaskbar = False
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        Size = New Size(1, 1)
    End Sub

    Private Sub Init_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StartCore(False)
        ' The client list's columns, as the remote console makes them at its start, where the
        ' configuration holds none.
        If MyParams.Columns.Count = 0 Then MyParams.CreateColumnsList()
        MainFRM = New MainForm
        AddHandler MainFRM.FormClosed, Sub() Close()
        MainFRM.Show()
    End Sub

    Private Sub Init_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Hide()
    End Sub
End Class
End Namespace
