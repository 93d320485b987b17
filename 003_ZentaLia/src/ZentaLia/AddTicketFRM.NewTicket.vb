Namespace ZentaLia
''' <summary>
''' A new ticket: the client (ClientsBOX, with NewUsr the client found by that name and Address
''' taken from the client), the text (prichina), the theme (Theme, from the ticket types) and the
''' technician (Master, filled by the caller). The caller creates the ticket after OK.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class AddTicketFRM
    Inherits System.Windows.Forms.Form

    Friend WithEvents ClientsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Address As System.Windows.Forms.TextBox
    Friend WithEvents Theme As System.Windows.Forms.ComboBox
    Friend WithEvents Master As System.Windows.Forms.ComboBox
    Friend WithEvents prichina As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    ''' <summary>The client whose name is in ClientsBOX, or Nothing.</summary>
    Friend NewUsr As User

    Friend Sub New()
        InitializeComponent()
        SLC.ReadTranslation(Me)
        BreakFillClinetsList = False
        FillClientsBox(ClientsBOX, True)
        For Each TType In MyParams.TicketsTypes
            Theme.Items.Add(TType.Name)
        Next
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClientsBOX = New System.Windows.Forms.ComboBox()
        Me.Address = New System.Windows.Forms.TextBox()
        Me.Theme = New System.Windows.Forms.ComboBox()
        Me.Master = New System.Windows.Forms.ComboBox()
        Me.prichina = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.ClientsBOX.Location = New System.Drawing.Point(12, 12)
        Me.ClientsBOX.Size = New System.Drawing.Size(456, 21)
        Me.ClientsBOX.TabIndex = 0
        Me.ClientsBOX.Name = "ClientsBOX"
        Me.Address.Location = New System.Drawing.Point(12, 40)
        Me.Address.Size = New System.Drawing.Size(456, 20)
        Me.Address.TabIndex = 1
        Me.Address.Name = "Address"
        Me.Theme.Location = New System.Drawing.Point(12, 67)
        Me.Theme.Size = New System.Drawing.Size(224, 21)
        Me.Theme.TabIndex = 2
        Me.Theme.Name = "Theme"
        Me.Master.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Master.Location = New System.Drawing.Point(244, 67)
        Me.Master.Size = New System.Drawing.Size(224, 21)
        Me.Master.TabIndex = 3
        Me.Master.Name = "Master"
        Me.prichina.Location = New System.Drawing.Point(12, 95)
        Me.prichina.Multiline = True
        Me.prichina.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.prichina.Size = New System.Drawing.Size(456, 150)
        Me.prichina.TabIndex = 4
        Me.prichina.Name = "prichina"
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(356, 253)
        Me.Button1.Size = New System.Drawing.Size(54, 30)
        Me.Button1.TabIndex = 5
        Me.Button1.Name = "Button1"
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(414, 253)
        Me.Button2.Size = New System.Drawing.Size(54, 30)
        Me.Button2.TabIndex = 6
        Me.Button2.Name = "Button2"
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(480, 295)
        Me.Controls.Add(Me.ClientsBOX)
        Me.Controls.Add(Me.Address)
        Me.Controls.Add(Me.Theme)
        Me.Controls.Add(Me.Master)
        Me.Controls.Add(Me.prichina)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "AddTicketFRM"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' The client of the chosen name becomes NewUsr and gives the ticket its address; a name of no
    ''' client leaves NewUsr Nothing and the address as it is.
    ''' </summary>
    Friend Sub ClientsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ClientsBOX.SelectedIndexChanged
        Try
            NewUsr = Nothing
            If ClientsBOX.Text.Length = 0 Then Exit Sub
            NewUsr = FindIndexCore.FindUSRindex(ClientsBOX.Text, False, -1, False)
            If Not IsNothing(NewUsr) Then Address.Text = NewUsr.PersonalInfo.Address
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>NewUsr follows a typed name too; the address stays as it is.</summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        NewUsr = If(ClientsBOX.Text.Length = 0, Nothing, FindIndexCore.FindUSRindex(ClientsBOX.Text, False, -1, False))
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
End Namespace
