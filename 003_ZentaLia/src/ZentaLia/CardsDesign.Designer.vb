Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CardsDesign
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CardsDesign))
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.CardN = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыводитьНаПечатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ТекстToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ШрифтToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЦветToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Nominal = New System.Windows.Forms.Label()
        Me.Tarif = New System.Windows.Forms.Label()
        Me.Password = New System.Windows.Forms.Label()
        Me.Login = New System.Windows.Forms.Label()
        Me.LoginValue = New System.Windows.Forms.Label()
        Me.PasswordValue = New System.Windows.Forms.Label()
        Me.NominalValue = New System.Windows.Forms.Label()
        Me.CardNValue = New System.Windows.Forms.Label()
        Me.TarifValue = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'CardN
        '
        resources.ApplyResources(Me.CardN, "CardN")
        Me.CardN.BackColor = System.Drawing.Color.Transparent
        Me.CardN.ContextMenuStrip = Me.ContextMenuStrip1
        Me.CardN.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.CardN.Name = "CardN"
        Me.CardN.Tag = "True"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыводитьНаПечатьToolStripMenuItem, Me.ТекстToolStripMenuItem, Me.ToolStripMenuItem1, Me.ШрифтToolStripMenuItem, Me.ЦветToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ВыводитьНаПечатьToolStripMenuItem
        '
        Me.ВыводитьНаПечатьToolStripMenuItem.Name = "ВыводитьНаПечатьToolStripMenuItem"
        resources.ApplyResources(Me.ВыводитьНаПечатьToolStripMenuItem, "ВыводитьНаПечатьToolStripMenuItem")
        '
        'ТекстToolStripMenuItem
        '
        Me.ТекстToolStripMenuItem.Image = Global.My.Resources.Resources.text_editor_3991
        Me.ТекстToolStripMenuItem.Name = "ТекстToolStripMenuItem"
        resources.ApplyResources(Me.ТекстToolStripMenuItem, "ТекстToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ШрифтToolStripMenuItem
        '
        Me.ШрифтToolStripMenuItem.Image = Global.My.Resources.Resources.Font16
        Me.ШрифтToolStripMenuItem.Name = "ШрифтToolStripMenuItem"
        resources.ApplyResources(Me.ШрифтToolStripMenuItem, "ШрифтToolStripMenuItem")
        '
        'ЦветToolStripMenuItem
        '
        Me.ЦветToolStripMenuItem.Image = Global.My.Resources.Resources.Color16
        Me.ЦветToolStripMenuItem.Name = "ЦветToolStripMenuItem"
        resources.ApplyResources(Me.ЦветToolStripMenuItem, "ЦветToolStripMenuItem")
        '
        'Nominal
        '
        resources.ApplyResources(Me.Nominal, "Nominal")
        Me.Nominal.BackColor = System.Drawing.Color.Transparent
        Me.Nominal.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Nominal.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.Nominal.Name = "Nominal"
        Me.Nominal.Tag = "True"
        '
        'Tarif
        '
        resources.ApplyResources(Me.Tarif, "Tarif")
        Me.Tarif.BackColor = System.Drawing.Color.Transparent
        Me.Tarif.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Tarif.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.Tarif.Name = "Tarif"
        Me.Tarif.Tag = "True"
        '
        'Password
        '
        resources.ApplyResources(Me.Password, "Password")
        Me.Password.BackColor = System.Drawing.Color.Transparent
        Me.Password.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Password.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.Password.Name = "Password"
        Me.Password.Tag = "True"
        '
        'Login
        '
        resources.ApplyResources(Me.Login, "Login")
        Me.Login.BackColor = System.Drawing.Color.Transparent
        Me.Login.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Login.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.Login.Name = "Login"
        Me.Login.Tag = "True"
        '
        'LoginValue
        '
        resources.ApplyResources(Me.LoginValue, "LoginValue")
        Me.LoginValue.BackColor = System.Drawing.Color.Transparent
        Me.LoginValue.ContextMenuStrip = Me.ContextMenuStrip1
        Me.LoginValue.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.LoginValue.Name = "LoginValue"
        Me.LoginValue.Tag = "True"
        Me.ToolTip1.SetToolTip(Me.LoginValue, resources.GetString("LoginValue.ToolTip"))
        '
        'PasswordValue
        '
        resources.ApplyResources(Me.PasswordValue, "PasswordValue")
        Me.PasswordValue.BackColor = System.Drawing.Color.Transparent
        Me.PasswordValue.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PasswordValue.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.PasswordValue.Name = "PasswordValue"
        Me.PasswordValue.Tag = "True"
        Me.ToolTip1.SetToolTip(Me.PasswordValue, resources.GetString("PasswordValue.ToolTip"))
        '
        'NominalValue
        '
        resources.ApplyResources(Me.NominalValue, "NominalValue")
        Me.NominalValue.BackColor = System.Drawing.Color.Transparent
        Me.NominalValue.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NominalValue.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.NominalValue.Name = "NominalValue"
        Me.NominalValue.Tag = "True"
        Me.ToolTip1.SetToolTip(Me.NominalValue, resources.GetString("NominalValue.ToolTip"))
        '
        'CardNValue
        '
        resources.ApplyResources(Me.CardNValue, "CardNValue")
        Me.CardNValue.BackColor = System.Drawing.Color.Transparent
        Me.CardNValue.ContextMenuStrip = Me.ContextMenuStrip1
        Me.CardNValue.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.CardNValue.Name = "CardNValue"
        Me.CardNValue.Tag = "True"
        Me.ToolTip1.SetToolTip(Me.CardNValue, resources.GetString("CardNValue.ToolTip"))
        '
        'TarifValue
        '
        resources.ApplyResources(Me.TarifValue, "TarifValue")
        Me.TarifValue.BackColor = System.Drawing.Color.Transparent
        Me.TarifValue.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TarifValue.Cursor = System.Windows.Forms.Cursors.NoMove2D
        Me.TarifValue.Name = "TarifValue"
        Me.TarifValue.Tag = "True"
        Me.ToolTip1.SetToolTip(Me.TarifValue, resources.GetString("TarifValue.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'CardsDesign
        '
        Me.AcceptButton = Me.Button4
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button3
        Me.Controls.Add(Me.TarifValue)
        Me.Controls.Add(Me.LoginValue)
        Me.Controls.Add(Me.PasswordValue)
        Me.Controls.Add(Me.NominalValue)
        Me.Controls.Add(Me.CardNValue)
        Me.Controls.Add(Me.Login)
        Me.Controls.Add(Me.Password)
        Me.Controls.Add(Me.Tarif)
        Me.Controls.Add(Me.Nominal)
        Me.Controls.Add(Me.CardN)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button4)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CardsDesign"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents CardN As System.Windows.Forms.Label
    Friend WithEvents Nominal As System.Windows.Forms.Label
    Friend WithEvents Tarif As System.Windows.Forms.Label
    Friend WithEvents Password As System.Windows.Forms.Label
    Friend WithEvents Login As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыводитьНаПечатьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ШрифтToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЦветToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoginValue As System.Windows.Forms.Label
    Friend WithEvents PasswordValue As System.Windows.Forms.Label
    Friend WithEvents NominalValue As System.Windows.Forms.Label
    Friend WithEvents CardNValue As System.Windows.Forms.Label
    Friend WithEvents TarifValue As System.Windows.Forms.Label
    Friend WithEvents ТекстToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
