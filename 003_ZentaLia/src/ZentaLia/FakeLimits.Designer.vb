Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FakeLimits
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FakeLimits))
        Me.LimitsOnOFF = New System.Windows.Forms.CheckBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SpeedPanel = New System.Windows.Forms.Panel()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.SpeedPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LimitsOnOFF
        '
        resources.ApplyResources(Me.LimitsOnOFF, "LimitsOnOFF")
        Me.LimitsOnOFF.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LimitsOnOFF.Name = "LimitsOnOFF"
        Me.LimitsOnOFF.UseVisualStyleBackColor = True
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'SpeedPanel
        '
        Me.SpeedPanel.Controls.Add(Me.TxText)
        Me.SpeedPanel.Controls.Add(Me.RxText)
        Me.SpeedPanel.Controls.Add(Me.Label27)
        Me.SpeedPanel.Controls.Add(Me.Label26)
        resources.ApplyResources(Me.SpeedPanel, "SpeedPanel")
        Me.SpeedPanel.Name = "SpeedPanel"
        '
        'TxText
        '
        Me.TxText.AcceptsTab = True
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.Name = "TxText"
        '
        'RxText
        '
        Me.RxText.AcceptsTab = True
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.Name = "RxText"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'FakeLimits
        '
        Me.AcceptButton = Me.OKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.SpeedPanel)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.LimitsOnOFF)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FakeLimits"
        Me.SpeedPanel.ResumeLayout(False)
        Me.SpeedPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LimitsOnOFF As System.Windows.Forms.CheckBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents SpeedPanel As System.Windows.Forms.Panel
    Friend WithEvents TxText As System.Windows.Forms.TextBox
    Friend WithEvents RxText As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
End Class
End Namespace
