<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddTik
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ConnectionName = New System.Windows.Forms.TextBox()
        Me.MTSrvText = New System.Windows.Forms.TextBox()
        Me.MTSrvPort = New System.Windows.Forms.TextBox()
        Me.MTSrvLogin = New System.Windows.Forms.TextBox()
        Me.MTSrvPass = New System.Windows.Forms.TextBox()
        Me.CommentText = New System.Windows.Forms.TextBox()
        Me.LocationInfo = New System.Windows.Forms.TextBox()
        Me.TrafficSource = New System.Windows.Forms.ComboBox()
        Me.SpeedLimitsType = New System.Windows.Forms.ComboBox()
        Me.TarifsBOX = New System.Windows.Forms.ComboBox()
        Me.NetFlow10Mode = New System.Windows.Forms.ComboBox()
        Me.FlowPort = New System.Windows.Forms.TextBox()
        Me.UseNetFlow = New System.Windows.Forms.CheckBox()
        Me.OnlyStaticPortNetFlow = New System.Windows.Forms.CheckBox()
        Me.NoCreateNetFlowTarget = New System.Windows.Forms.CheckBox()
        Me.AfterPayGetOutFromBlockTariff = New System.Windows.Forms.CheckBox()
        Me.UseHotSpotRedirect = New System.Windows.Forms.CheckBox()
        Me.TikForActivation = New System.Windows.Forms.CheckBox()
        Me.TarifsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ConnectionName
        '
        Me.ConnectionName.Location = New System.Drawing.Point(10, 10)
        Me.ConnectionName.Name = "ConnectionName"
        Me.ConnectionName.Width = 260
        '
        'MTSrvText
        '
        Me.MTSrvText.Location = New System.Drawing.Point(10, 36)
        Me.MTSrvText.Name = "MTSrvText"
        Me.MTSrvText.Width = 260
        '
        'MTSrvPort
        '
        Me.MTSrvPort.Location = New System.Drawing.Point(10, 62)
        Me.MTSrvPort.Name = "MTSrvPort"
        Me.MTSrvPort.Width = 260
        '
        'MTSrvLogin
        '
        Me.MTSrvLogin.Location = New System.Drawing.Point(10, 88)
        Me.MTSrvLogin.Name = "MTSrvLogin"
        Me.MTSrvLogin.Width = 260
        '
        'MTSrvPass
        '
        Me.MTSrvPass.Location = New System.Drawing.Point(10, 114)
        Me.MTSrvPass.Name = "MTSrvPass"
        Me.MTSrvPass.Width = 260
        Me.MTSrvPass.UseSystemPasswordChar = True
        '
        'CommentText
        '
        Me.CommentText.Location = New System.Drawing.Point(10, 140)
        Me.CommentText.Name = "CommentText"
        Me.CommentText.Width = 260
        '
        'LocationInfo
        '
        Me.LocationInfo.Location = New System.Drawing.Point(10, 166)
        Me.LocationInfo.Name = "LocationInfo"
        Me.LocationInfo.Width = 260
        '
        'TrafficSource
        '
        Me.TrafficSource.Location = New System.Drawing.Point(10, 192)
        Me.TrafficSource.Name = "TrafficSource"
        Me.TrafficSource.Width = 260
        Me.TrafficSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TrafficSource.Items.AddRange(New Object() {"1", "2", "3"})
        '
        'SpeedLimitsType
        '
        Me.SpeedLimitsType.Location = New System.Drawing.Point(10, 218)
        Me.SpeedLimitsType.Name = "SpeedLimitsType"
        Me.SpeedLimitsType.Width = 260
        Me.SpeedLimitsType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SpeedLimitsType.Items.AddRange(New Object() {"Simple queues", "Simple queues + PCQ", "Queue tree"})
        '
        'TarifsBOX
        '
        Me.TarifsBOX.Location = New System.Drawing.Point(10, 244)
        Me.TarifsBOX.Name = "TarifsBOX"
        Me.TarifsBOX.Width = 260
        Me.TarifsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'NetFlow10Mode
        '
        Me.NetFlow10Mode.Location = New System.Drawing.Point(10, 270)
        Me.NetFlow10Mode.Name = "NetFlow10Mode"
        Me.NetFlow10Mode.Width = 260
        Me.NetFlow10Mode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NetFlow10Mode.Items.AddRange(New Object() {"5", "10"})
        '
        'FlowPort
        '
        Me.FlowPort.Location = New System.Drawing.Point(10, 296)
        Me.FlowPort.Name = "FlowPort"
        Me.FlowPort.Width = 260
        '
        'UseNetFlow
        '
        Me.UseNetFlow.AutoSize = True
        Me.UseNetFlow.Location = New System.Drawing.Point(10, 322)
        Me.UseNetFlow.Name = "UseNetFlow"
        '
        'OnlyStaticPortNetFlow
        '
        Me.OnlyStaticPortNetFlow.AutoSize = True
        Me.OnlyStaticPortNetFlow.Location = New System.Drawing.Point(10, 348)
        Me.OnlyStaticPortNetFlow.Name = "OnlyStaticPortNetFlow"
        '
        'NoCreateNetFlowTarget
        '
        Me.NoCreateNetFlowTarget.AutoSize = True
        Me.NoCreateNetFlowTarget.Location = New System.Drawing.Point(10, 374)
        Me.NoCreateNetFlowTarget.Name = "NoCreateNetFlowTarget"
        '
        'AfterPayGetOutFromBlockTariff
        '
        Me.AfterPayGetOutFromBlockTariff.AutoSize = True
        Me.AfterPayGetOutFromBlockTariff.Location = New System.Drawing.Point(10, 400)
        Me.AfterPayGetOutFromBlockTariff.Name = "AfterPayGetOutFromBlockTariff"
        '
        'UseHotSpotRedirect
        '
        Me.UseHotSpotRedirect.AutoSize = True
        Me.UseHotSpotRedirect.Location = New System.Drawing.Point(10, 426)
        Me.UseHotSpotRedirect.Name = "UseHotSpotRedirect"
        '
        'TikForActivation
        '
        Me.TikForActivation.AutoSize = True
        Me.TikForActivation.Location = New System.Drawing.Point(10, 452)
        Me.TikForActivation.Name = "TikForActivation"
        '
        'TarifsList
        '
        Me.TarifsList.CheckBoxes = True
        Me.TarifsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.TarifsList.FullRowSelect = True
        Me.TarifsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.TarifsList.HideSelection = False
        Me.TarifsList.Location = New System.Drawing.Point(290, 10)
        Me.TarifsList.Name = "TarifsList"
        Me.TarifsList.Size = New System.Drawing.Size(260, 462)
        Me.TarifsList.UseCompatibleStateImageBehavior = False
        Me.TarifsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 236
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(390, 484)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 26)
        Me.OKButton.Text = "OK"
        '
        'CButton
        '
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Location = New System.Drawing.Point(475, 484)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(75, 26)
        '
        'AddTik
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(560, 520)
        Me.Controls.Add(Me.ConnectionName)
        Me.Controls.Add(Me.MTSrvText)
        Me.Controls.Add(Me.MTSrvPort)
        Me.Controls.Add(Me.MTSrvLogin)
        Me.Controls.Add(Me.MTSrvPass)
        Me.Controls.Add(Me.CommentText)
        Me.Controls.Add(Me.LocationInfo)
        Me.Controls.Add(Me.TrafficSource)
        Me.Controls.Add(Me.SpeedLimitsType)
        Me.Controls.Add(Me.TarifsBOX)
        Me.Controls.Add(Me.NetFlow10Mode)
        Me.Controls.Add(Me.FlowPort)
        Me.Controls.Add(Me.UseNetFlow)
        Me.Controls.Add(Me.OnlyStaticPortNetFlow)
        Me.Controls.Add(Me.NoCreateNetFlowTarget)
        Me.Controls.Add(Me.AfterPayGetOutFromBlockTariff)
        Me.Controls.Add(Me.UseHotSpotRedirect)
        Me.Controls.Add(Me.TikForActivation)
        Me.Controls.Add(Me.TarifsList)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddTik"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ConnectionName As System.Windows.Forms.TextBox
    Friend WithEvents MTSrvText As System.Windows.Forms.TextBox
    Friend WithEvents MTSrvPort As System.Windows.Forms.TextBox
    Friend WithEvents MTSrvLogin As System.Windows.Forms.TextBox
    Friend WithEvents MTSrvPass As System.Windows.Forms.TextBox
    Friend WithEvents CommentText As System.Windows.Forms.TextBox
    Friend WithEvents LocationInfo As System.Windows.Forms.TextBox
    Friend WithEvents TrafficSource As System.Windows.Forms.ComboBox
    Friend WithEvents SpeedLimitsType As System.Windows.Forms.ComboBox
    Friend WithEvents TarifsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents NetFlow10Mode As System.Windows.Forms.ComboBox
    Friend WithEvents FlowPort As System.Windows.Forms.TextBox
    Friend WithEvents UseNetFlow As System.Windows.Forms.CheckBox
    Friend WithEvents OnlyStaticPortNetFlow As System.Windows.Forms.CheckBox
    Friend WithEvents NoCreateNetFlowTarget As System.Windows.Forms.CheckBox
    Friend WithEvents AfterPayGetOutFromBlockTariff As System.Windows.Forms.CheckBox
    Friend WithEvents UseHotSpotRedirect As System.Windows.Forms.CheckBox
    Friend WithEvents TikForActivation As System.Windows.Forms.CheckBox
    Friend WithEvents TarifsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
