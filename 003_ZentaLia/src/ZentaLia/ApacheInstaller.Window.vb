Namespace ZentaLia
''' <summary>
''' The installer window of the web server (Apache). Installing that Windows service is not part of this
''' program's build: the window installs nothing and closes at once when AutoStart is set.
''' Quit (no questions) and FindedService (the service is there already) are kept as the caller
''' sets them.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class ApacheInstaller
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button1 As System.Windows.Forms.Button

    Friend Quit As Boolean
    Friend FindedService As Boolean
    Friend AutoStart As Boolean

    Friend Sub New()
        InitializeComponent()
        SLC.ReadTranslation(Me)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button1.Location = New System.Drawing.Point(254, 40)
        Me.Button1.Size = New System.Drawing.Size(54, 30)
        Me.Button1.TabIndex = 0
        Me.Button1.Name = "Button1"
        Me.CancelButton = Me.Button1
        Me.ClientSize = New System.Drawing.Size(320, 82)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "ApacheInstaller"
        Me.ResumeLayout(False)
    End Sub

    Private Sub ApacheInstaller_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If AutoStart Then Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

End Class
End Namespace
