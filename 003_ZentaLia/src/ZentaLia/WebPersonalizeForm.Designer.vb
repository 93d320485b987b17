Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WebPersonalizeForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WebPersonalizeForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.MainImg = New System.Windows.Forms.PictureBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.LogonImg = New System.Windows.Forms.PictureBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.ClearObject = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Button14 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Button5 = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button8 = New System.Windows.Forms.Button
        Me.PortalName = New System.Windows.Forms.TextBox
        Me.WEB_Basement = New System.Windows.Forms.TextBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.StyleFile = New System.Windows.Forms.Label
        Me.TemplateDef = New System.Windows.Forms.Label
        Me.TemplateClear = New System.Windows.Forms.Label
        Me.StaticPages = New System.Windows.Forms.Label
        Me.OtherPath = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.UseWebPersonalize = New System.Windows.Forms.CheckBox
        Me.PersonalizeGroup = New System.Windows.Forms.GroupBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Button9 = New System.Windows.Forms.Button
        Me.favicon = New System.Windows.Forms.PictureBox
        Me.SelTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.MainImg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogonImg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClearObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PersonalizeGroup.SuspendLayout()
        CType(Me.favicon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'MainImg
        '
        resources.ApplyResources(Me.MainImg, "MainImg")
        Me.MainImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainImg.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.MainImg.Name = "MainImg"
        Me.MainImg.TabStop = False
        Me.ToolTip1.SetToolTip(Me.MainImg, resources.GetString("MainImg.ToolTip"))
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Gray
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'LogonImg
        '
        resources.ApplyResources(Me.LogonImg, "LogonImg")
        Me.LogonImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LogonImg.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.LogonImg.Name = "LogonImg"
        Me.LogonImg.TabStop = False
        Me.ToolTip1.SetToolTip(Me.LogonImg, resources.GetString("LogonImg.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ClearObject
        '
        resources.ApplyResources(Me.ClearObject, "ClearObject")
        Me.ClearObject.BackColor = System.Drawing.Color.Transparent
        Me.ClearObject.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearObject.Name = "ClearObject"
        Me.ClearObject.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ClearObject, resources.GetString("ClearObject.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label3.ForeColor = System.Drawing.Color.Gray
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'Button14
        '
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button14.Name = "Button14"
        Me.ToolTip1.SetToolTip(Me.Button14, resources.GetString("Button14.ToolTip"))
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label4.ForeColor = System.Drawing.Color.Gray
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label5.ForeColor = System.Drawing.Color.Gray
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Button5
        '
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label6.ForeColor = System.Drawing.Color.Gray
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Button8
        '
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'PortalName
        '
        resources.ApplyResources(Me.PortalName, "PortalName")
        Me.PortalName.BackColor = System.Drawing.Color.White
        Me.PortalName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortalName.ForeColor = System.Drawing.Color.Black
        Me.PortalName.Name = "PortalName"
        Me.ToolTip1.SetToolTip(Me.PortalName, resources.GetString("PortalName.ToolTip"))
        '
        'WEB_Basement
        '
        resources.ApplyResources(Me.WEB_Basement, "WEB_Basement")
        Me.WEB_Basement.BackColor = System.Drawing.Color.White
        Me.WEB_Basement.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WEB_Basement.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.WEB_Basement.ForeColor = System.Drawing.Color.Black
        Me.WEB_Basement.Name = "WEB_Basement"
        Me.WEB_Basement.TabStop = False
        Me.ToolTip1.SetToolTip(Me.WEB_Basement, resources.GetString("WEB_Basement.ToolTip"))
        '
        'Button6
        '
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'StyleFile
        '
        resources.ApplyResources(Me.StyleFile, "StyleFile")
        Me.StyleFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StyleFile.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.StyleFile.Name = "StyleFile"
        Me.ToolTip1.SetToolTip(Me.StyleFile, resources.GetString("StyleFile.ToolTip"))
        '
        'TemplateDef
        '
        resources.ApplyResources(Me.TemplateDef, "TemplateDef")
        Me.TemplateDef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TemplateDef.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TemplateDef.Name = "TemplateDef"
        Me.ToolTip1.SetToolTip(Me.TemplateDef, resources.GetString("TemplateDef.ToolTip"))
        '
        'TemplateClear
        '
        resources.ApplyResources(Me.TemplateClear, "TemplateClear")
        Me.TemplateClear.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TemplateClear.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TemplateClear.Name = "TemplateClear"
        Me.ToolTip1.SetToolTip(Me.TemplateClear, resources.GetString("TemplateClear.ToolTip"))
        '
        'StaticPages
        '
        resources.ApplyResources(Me.StaticPages, "StaticPages")
        Me.StaticPages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StaticPages.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.StaticPages.Name = "StaticPages"
        Me.ToolTip1.SetToolTip(Me.StaticPages, resources.GetString("StaticPages.ToolTip"))
        '
        'OtherPath
        '
        resources.ApplyResources(Me.OtherPath, "OtherPath")
        Me.OtherPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OtherPath.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.OtherPath.Name = "OtherPath"
        Me.ToolTip1.SetToolTip(Me.OtherPath, resources.GetString("OtherPath.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.Label8.ForeColor = System.Drawing.Color.Gray
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        Me.ToolTip1.SetToolTip(Me.Label15, resources.GetString("Label15.ToolTip"))
        '
        'UseWebPersonalize
        '
        resources.ApplyResources(Me.UseWebPersonalize, "UseWebPersonalize")
        Me.UseWebPersonalize.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseWebPersonalize.Name = "UseWebPersonalize"
        Me.ToolTip1.SetToolTip(Me.UseWebPersonalize, resources.GetString("UseWebPersonalize.ToolTip"))
        Me.UseWebPersonalize.UseVisualStyleBackColor = True
        '
        'PersonalizeGroup
        '
        resources.ApplyResources(Me.PersonalizeGroup, "PersonalizeGroup")
        Me.PersonalizeGroup.Controls.Add(Me.Label21)
        Me.PersonalizeGroup.Controls.Add(Me.WEB_Basement)
        Me.PersonalizeGroup.Controls.Add(Me.Label7)
        Me.PersonalizeGroup.Controls.Add(Me.Button9)
        Me.PersonalizeGroup.Controls.Add(Me.Label15)
        Me.PersonalizeGroup.Controls.Add(Me.PortalName)
        Me.PersonalizeGroup.Controls.Add(Me.Label8)
        Me.PersonalizeGroup.Controls.Add(Me.Button8)
        Me.PersonalizeGroup.Controls.Add(Me.ClearObject)
        Me.PersonalizeGroup.Controls.Add(Me.StaticPages)
        Me.PersonalizeGroup.Controls.Add(Me.TemplateClear)
        Me.PersonalizeGroup.Controls.Add(Me.TemplateDef)
        Me.PersonalizeGroup.Controls.Add(Me.StyleFile)
        Me.PersonalizeGroup.Controls.Add(Me.MainImg)
        Me.PersonalizeGroup.Controls.Add(Me.Label6)
        Me.PersonalizeGroup.Controls.Add(Me.Button3)
        Me.PersonalizeGroup.Controls.Add(Me.Label5)
        Me.PersonalizeGroup.Controls.Add(Me.Button5)
        Me.PersonalizeGroup.Controls.Add(Me.Label4)
        Me.PersonalizeGroup.Controls.Add(Me.Button4)
        Me.PersonalizeGroup.Controls.Add(Me.Label3)
        Me.PersonalizeGroup.Controls.Add(Me.Button14)
        Me.PersonalizeGroup.Controls.Add(Me.Label2)
        Me.PersonalizeGroup.Controls.Add(Me.LogonImg)
        Me.PersonalizeGroup.Controls.Add(Me.Button2)
        Me.PersonalizeGroup.Controls.Add(Me.Label1)
        Me.PersonalizeGroup.Controls.Add(Me.Button1)
        Me.PersonalizeGroup.Controls.Add(Me.OtherPath)
        Me.PersonalizeGroup.Controls.Add(Me.favicon)
        Me.PersonalizeGroup.Name = "PersonalizeGroup"
        Me.PersonalizeGroup.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PersonalizeGroup, resources.GetString("PersonalizeGroup.ToolTip"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.ToolTip1.SetToolTip(Me.Label21, resources.GetString("Label21.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label7.ForeColor = System.Drawing.Color.Gray
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'Button9
        '
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.Name = "Button9"
        Me.ToolTip1.SetToolTip(Me.Button9, resources.GetString("Button9.ToolTip"))
        Me.Button9.UseVisualStyleBackColor = True
        '
        'favicon
        '
        resources.ApplyResources(Me.favicon, "favicon")
        Me.favicon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.favicon.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.favicon.Name = "favicon"
        Me.favicon.TabStop = False
        Me.ToolTip1.SetToolTip(Me.favicon, resources.GetString("favicon.ToolTip"))
        '
        'SelTimer
        '
        Me.SelTimer.Interval = 50
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 10
        '
        'WebPersonalizeForm
        '
        Me.AcceptButton = Me.Button7
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button6
        Me.Controls.Add(Me.PersonalizeGroup)
        Me.Controls.Add(Me.UseWebPersonalize)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button7)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WebPersonalizeForm"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.MainImg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogonImg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClearObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PersonalizeGroup.ResumeLayout(False)
        Me.PersonalizeGroup.PerformLayout()
        CType(Me.favicon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MainImg As System.Windows.Forms.PictureBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LogonImg As System.Windows.Forms.PictureBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ClearObject As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents StyleFile As System.Windows.Forms.Label
    Friend WithEvents TemplateDef As System.Windows.Forms.Label
    Friend WithEvents TemplateClear As System.Windows.Forms.Label
    Friend WithEvents StaticPages As System.Windows.Forms.Label
    Friend WithEvents OtherPath As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents SelTimer As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents PortalName As System.Windows.Forms.TextBox
    Friend WithEvents UseWebPersonalize As System.Windows.Forms.CheckBox
    Friend WithEvents PersonalizeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents favicon As System.Windows.Forms.PictureBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents WEB_Basement As System.Windows.Forms.TextBox
End Class
End Namespace
