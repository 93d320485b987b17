Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LineLoad
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LineLoad))
        Me.ChoiseBox = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.MyCancelButton = New System.Windows.Forms.Button()
        Me.ChoisePanel = New System.Windows.Forms.Panel()
        Me.ChoiseTime = New System.Windows.Forms.Button()
        Me.Mzoom = New System.Windows.Forms.HScrollBar()
        Me.Mday = New System.Windows.Forms.RadioButton()
        Me.Mhour = New System.Windows.Forms.RadioButton()
        Me.Mnow = New System.Windows.Forms.RadioButton()
        Me.zg1 = New ZedGraph.ZedGraphControl()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.RefBox = New System.Windows.Forms.PictureBox()
        Me.ProgressBox = New System.Windows.Forms.GroupBox()
        Me.LoadPanel = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonForCaptionTool = New System.Windows.Forms.Button()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChoiseBox.SuspendLayout()
        Me.ChoisePanel.SuspendLayout()
        CType(Me.RefBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProgressBox.SuspendLayout()
        Me.LoadPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ChoiseBox
        '
        resources.ApplyResources(Me.ChoiseBox, "ChoiseBox")
        Me.ChoiseBox.Controls.Add(Me.Button2)
        Me.ChoiseBox.Controls.Add(Me.MyCancelButton)
        Me.ChoiseBox.Controls.Add(Me.ChoisePanel)
        Me.ChoiseBox.Name = "ChoiseBox"
        Me.ChoiseBox.TabStop = False
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'MyCancelButton
        '
        Me.MyCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.MyCancelButton, "MyCancelButton")
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.UseVisualStyleBackColor = True
        '
        'ChoisePanel
        '
        Me.ChoisePanel.Controls.Add(Me.ChoiseTime)
        Me.ChoisePanel.Controls.Add(Me.Mzoom)
        Me.ChoisePanel.Controls.Add(Me.Mday)
        Me.ChoisePanel.Controls.Add(Me.Mhour)
        Me.ChoisePanel.Controls.Add(Me.Mnow)
        resources.ApplyResources(Me.ChoisePanel, "ChoisePanel")
        Me.ChoisePanel.Name = "ChoisePanel"
        '
        'ChoiseTime
        '
        Me.ChoiseTime.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ChoiseTime, "ChoiseTime")
        Me.ChoiseTime.Image = My.Resources.Resources.calendar_month_left
        Me.ChoiseTime.Name = "ChoiseTime"
        Me.ChoiseTime.UseVisualStyleBackColor = True
        '
        'Mzoom
        '
        Me.Mzoom.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Mzoom, "Mzoom")
        Me.Mzoom.LargeChange = 1
        Me.Mzoom.Maximum = 24
        Me.Mzoom.Name = "Mzoom"
        Me.Mzoom.Value = 1
        '
        'Mday
        '
        resources.ApplyResources(Me.Mday, "Mday")
        Me.Mday.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mday.Name = "Mday"
        Me.Mday.TabStop = True
        Me.Mday.UseVisualStyleBackColor = True
        '
        'Mhour
        '
        resources.ApplyResources(Me.Mhour, "Mhour")
        Me.Mhour.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mhour.Name = "Mhour"
        Me.Mhour.TabStop = True
        Me.Mhour.UseVisualStyleBackColor = True
        '
        'Mnow
        '
        resources.ApplyResources(Me.Mnow, "Mnow")
        Me.Mnow.Checked = True
        Me.Mnow.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mnow.Name = "Mnow"
        Me.Mnow.TabStop = True
        Me.Mnow.UseVisualStyleBackColor = True
        '
        'zg1
        '
        Me.zg1.AllowDrop = True
        resources.ApplyResources(Me.zg1, "zg1")
        Me.zg1.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg1.IsEnableHPan = False
        Me.zg1.IsEnableHZoom = False
        Me.zg1.IsEnableVPan = False
        Me.zg1.IsEnableVZoom = False
        Me.zg1.IsPrintFillPage = False
        Me.zg1.IsShowCopyMessage = False
        Me.zg1.Name = "zg1"
        Me.zg1.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg1.ScrollGrace = 0R
        Me.zg1.ScrollMaxX = 0R
        Me.zg1.ScrollMaxY = 0R
        Me.zg1.ScrollMaxY2 = 0R
        Me.zg1.ScrollMinX = 0R
        Me.zg1.ScrollMinY = 0R
        Me.zg1.ScrollMinY2 = 0R
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'RefBox
        '
        resources.ApplyResources(Me.RefBox, "RefBox")
        Me.RefBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefBox.Image = My.Resources.Resources.refresh_16
        Me.RefBox.Name = "RefBox"
        Me.RefBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.RefBox, resources.GetString("RefBox.ToolTip"))
        '
        'ProgressBox
        '
        resources.ApplyResources(Me.ProgressBox, "ProgressBox")
        Me.ProgressBox.Controls.Add(Me.LoadPanel)
        Me.ProgressBox.Controls.Add(Me.RefBox)
        Me.ProgressBox.Name = "ProgressBox"
        Me.ProgressBox.TabStop = False
        '
        'LoadPanel
        '
        Me.LoadPanel.Controls.Add(Me.Button1)
        Me.LoadPanel.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.LoadPanel, "LoadPanel")
        Me.LoadPanel.Name = "LoadPanel"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ButtonForCaptionTool
        '
        resources.ApplyResources(Me.ButtonForCaptionTool, "ButtonForCaptionTool")
        Me.ButtonForCaptionTool.Name = "ButtonForCaptionTool"
        Me.ButtonForCaptionTool.UseVisualStyleBackColor = True
        '
        'ToolTip2
        '
        Me.ToolTip2.AutoPopDelay = 25000
        Me.ToolTip2.InitialDelay = 500
        Me.ToolTip2.ReshowDelay = 100
        '
        'LineLoad
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.MyCancelButton
        Me.Controls.Add(Me.ButtonForCaptionTool)
        Me.Controls.Add(Me.ProgressBox)
        Me.Controls.Add(Me.zg1)
        Me.Controls.Add(Me.ChoiseBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "LineLoad"
        Me.ChoiseBox.ResumeLayout(False)
        Me.ChoisePanel.ResumeLayout(False)
        Me.ChoisePanel.PerformLayout()
        CType(Me.RefBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProgressBox.ResumeLayout(False)
        Me.ProgressBox.PerformLayout()
        Me.LoadPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ChoiseBox As System.Windows.Forms.GroupBox
    Friend WithEvents ChoisePanel As System.Windows.Forms.Panel
    Friend WithEvents ChoiseTime As System.Windows.Forms.Button
    Friend WithEvents Mzoom As System.Windows.Forms.HScrollBar
    Friend WithEvents Mday As System.Windows.Forms.RadioButton
    Friend WithEvents Mhour As System.Windows.Forms.RadioButton
    Friend WithEvents Mnow As System.Windows.Forms.RadioButton
    Friend WithEvents zg1 As ZedGraph.ZedGraphControl
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ProgressBox As System.Windows.Forms.GroupBox
    Friend WithEvents LoadPanel As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RefBox As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonForCaptionTool As System.Windows.Forms.Button
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents MyCancelButton As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
