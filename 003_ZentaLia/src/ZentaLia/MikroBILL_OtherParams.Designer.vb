Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroBILL_OtherParams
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MikroBILL_OtherParams))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.BetaUpdate = New System.Windows.Forms.CheckBox()
        Me.CheckUPD = New System.Windows.Forms.Button()
        Me.CheckUpdates = New System.Windows.Forms.CheckBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.AnonymStat = New System.Windows.Forms.CheckBox()
        Me.LogsShow = New System.Windows.Forms.Button()
        Me.WriteLogs = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.GroupBox9)
        Me.GroupBox1.Controls.Add(Me.GroupBox8)
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.BetaUpdate)
        Me.GroupBox9.Controls.Add(Me.CheckUPD)
        Me.GroupBox9.Controls.Add(Me.CheckUpdates)
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'BetaUpdate
        '
        resources.ApplyResources(Me.BetaUpdate, "BetaUpdate")
        Me.BetaUpdate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BetaUpdate.Name = "BetaUpdate"
        Me.BetaUpdate.UseVisualStyleBackColor = True
        '
        'CheckUPD
        '
        Me.CheckUPD.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.CheckUPD, "CheckUPD")
        Me.CheckUPD.Name = "CheckUPD"
        Me.CheckUPD.UseVisualStyleBackColor = True
        '
        'CheckUpdates
        '
        resources.ApplyResources(Me.CheckUpdates, "CheckUpdates")
        Me.CheckUpdates.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckUpdates.Name = "CheckUpdates"
        Me.CheckUpdates.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Button18)
        Me.GroupBox8.Controls.Add(Me.Button6)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'Button18
        '
        Me.Button18.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button18, "Button18")
        Me.Button18.Name = "Button18"
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.AnonymStat)
        Me.GroupBox5.Controls.Add(Me.LogsShow)
        Me.GroupBox5.Controls.Add(Me.WriteLogs)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'AnonymStat
        '
        resources.ApplyResources(Me.AnonymStat, "AnonymStat")
        Me.AnonymStat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AnonymStat.Name = "AnonymStat"
        Me.ToolTip1.SetToolTip(Me.AnonymStat, resources.GetString("AnonymStat.ToolTip"))
        Me.AnonymStat.UseVisualStyleBackColor = True
        '
        'LogsShow
        '
        Me.LogsShow.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LogsShow, "LogsShow")
        Me.LogsShow.Name = "LogsShow"
        Me.LogsShow.UseVisualStyleBackColor = True
        '
        'WriteLogs
        '
        resources.ApplyResources(Me.WriteLogs, "WriteLogs")
        Me.WriteLogs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WriteLogs.Name = "WriteLogs"
        Me.WriteLogs.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'MikroBILL_OtherParams
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MikroBILL_OtherParams"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents LogsShow As System.Windows.Forms.Button
    Friend WithEvents WriteLogs As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckUPD As System.Windows.Forms.Button
    Friend WithEvents CheckUpdates As System.Windows.Forms.CheckBox
    Friend WithEvents BetaUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents AnonymStat As System.Windows.Forms.CheckBox
End Class
End Namespace
