Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TIconf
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TIconf))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.TISrvPass = New System.Windows.Forms.TextBox()
        Me.TISrvText = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.TISrvLogin = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TIBoss = New System.Windows.Forms.RadioButton()
        Me.MTBoss = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TIlims = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.DeleteTIUsers = New System.Windows.Forms.CheckBox()
        Me.CreateTIUsers = New System.Windows.Forms.CheckBox()
        Me.ReadMac = New System.Windows.Forms.Button()
        Me.AllGroups = New System.Windows.Forms.CheckBox()
        Me.GroupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.Button3 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'TISrvPass
        '
        Me.TISrvPass.BackColor = System.Drawing.Color.White
        Me.TISrvPass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TISrvPass.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.TISrvPass, "TISrvPass")
        Me.TISrvPass.Name = "TISrvPass"
        '
        'TISrvText
        '
        Me.TISrvText.BackColor = System.Drawing.Color.White
        Me.TISrvText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TISrvText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.TISrvText, "TISrvText")
        Me.TISrvText.Name = "TISrvText"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'TISrvLogin
        '
        Me.TISrvLogin.BackColor = System.Drawing.Color.White
        Me.TISrvLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TISrvLogin.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.TISrvLogin, "TISrvLogin")
        Me.TISrvLogin.Name = "TISrvLogin"
        Me.ToolTip1.SetToolTip(Me.TISrvLogin, resources.GetString("TISrvLogin.ToolTip"))
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Label38)
        Me.GroupBox1.Controls.Add(Me.TISrvPass)
        Me.GroupBox1.Controls.Add(Me.TISrvText)
        Me.GroupBox1.Controls.Add(Me.Label39)
        Me.GroupBox1.Controls.Add(Me.Label40)
        Me.GroupBox1.Controls.Add(Me.TISrvLogin)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.TIBoss)
        Me.GroupBox5.Controls.Add(Me.MTBoss)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'TIBoss
        '
        resources.ApplyResources(Me.TIBoss, "TIBoss")
        Me.TIBoss.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TIBoss.Name = "TIBoss"
        Me.TIBoss.TabStop = True
        Me.ToolTip1.SetToolTip(Me.TIBoss, resources.GetString("TIBoss.ToolTip"))
        Me.TIBoss.UseVisualStyleBackColor = True
        '
        'MTBoss
        '
        resources.ApplyResources(Me.MTBoss, "MTBoss")
        Me.MTBoss.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MTBoss.Name = "MTBoss"
        Me.MTBoss.TabStop = True
        Me.ToolTip1.SetToolTip(Me.MTBoss, resources.GetString("MTBoss.ToolTip"))
        Me.MTBoss.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TIlims)
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Controls.Add(Me.ReadMac)
        Me.GroupBox3.Controls.Add(Me.AllGroups)
        Me.GroupBox3.Controls.Add(Me.GroupsList)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'TIlims
        '
        resources.ApplyResources(Me.TIlims, "TIlims")
        Me.TIlims.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TIlims.Name = "TIlims"
        Me.ToolTip1.SetToolTip(Me.TIlims, resources.GetString("TIlims.ToolTip"))
        Me.TIlims.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.DeleteTIUsers)
        Me.GroupBox4.Controls.Add(Me.CreateTIUsers)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'DeleteTIUsers
        '
        resources.ApplyResources(Me.DeleteTIUsers, "DeleteTIUsers")
        Me.DeleteTIUsers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DeleteTIUsers.Name = "DeleteTIUsers"
        Me.DeleteTIUsers.UseVisualStyleBackColor = True
        '
        'CreateTIUsers
        '
        resources.ApplyResources(Me.CreateTIUsers, "CreateTIUsers")
        Me.CreateTIUsers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreateTIUsers.Name = "CreateTIUsers"
        Me.ToolTip1.SetToolTip(Me.CreateTIUsers, resources.GetString("CreateTIUsers.ToolTip"))
        Me.CreateTIUsers.UseVisualStyleBackColor = True
        '
        'ReadMac
        '
        Me.ReadMac.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadMac.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ReadMac, "ReadMac")
        Me.ReadMac.Name = "ReadMac"
        Me.ToolTip1.SetToolTip(Me.ReadMac, resources.GetString("ReadMac.ToolTip"))
        Me.ReadMac.UseVisualStyleBackColor = True
        '
        'AllGroups
        '
        resources.ApplyResources(Me.AllGroups, "AllGroups")
        Me.AllGroups.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllGroups.Name = "AllGroups"
        Me.ToolTip1.SetToolTip(Me.AllGroups, resources.GetString("AllGroups.ToolTip"))
        Me.AllGroups.UseVisualStyleBackColor = True
        '
        'GroupsList
        '
        Me.GroupsList.AllowColumnReorder = True
        Me.GroupsList.CheckBoxes = True
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.GroupsList.FullRowSelect = True
        Me.GroupsList.GridLines = True
        Me.GroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.GroupsList.HideSelection = False
        resources.ApplyResources(Me.GroupsList, "GroupsList")
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.ShowItemToolTips = True
        Me.GroupsList.SmallImageList = Me.SmallImageList
        Me.GroupsList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ToolTip1.SetToolTip(Me.GroupsList, resources.GetString("GroupsList.ToolTip"))
        Me.GroupsList.UseCompatibleStateImageBehavior = False
        Me.GroupsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "ManyPeoples.ico")
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Image = My.Resources.Resources.checkedbox
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.TabStop = False
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'TIconf
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "TIconf"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents TISrvPass As System.Windows.Forms.TextBox
    Friend WithEvents TISrvText As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents TISrvLogin As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Public WithEvents GroupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents AllGroups As System.Windows.Forms.CheckBox
    Friend WithEvents ReadMac As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents DeleteTIUsers As System.Windows.Forms.CheckBox
    Friend WithEvents CreateTIUsers As System.Windows.Forms.CheckBox
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents TIBoss As System.Windows.Forms.RadioButton
    Friend WithEvents MTBoss As System.Windows.Forms.RadioButton
    Friend WithEvents TIlims As System.Windows.Forms.CheckBox
End Class
End Namespace
