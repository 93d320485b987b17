Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroBILL_InterfaceConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MikroBILL_InterfaceConfig))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ShowTicketsAlert = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.LngList = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.InOutTraf = New System.Windows.Forms.CheckBox()
        Me.ShowAllTraffic = New System.Windows.Forms.CheckBox()
        Me.ShowMonthTraffic = New System.Windows.Forms.CheckBox()
        Me.ShowDayTraffic = New System.Windows.Forms.CheckBox()
        Me.BillPassBox = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.AutoBlockAfter = New System.Windows.Forms.TextBox()
        Me.UseAutoBlock = New System.Windows.Forms.CheckBox()
        Me.BillPassText2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BillPassText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BillPass = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ColumnsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SpeedInCap = New System.Windows.Forms.CheckBox()
        Me.HidePassCheck = New System.Windows.Forms.CheckBox()
        Me.HideStartCheck = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.BillPassBox.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.ShowTicketsAlert)
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.BillPassBox)
        Me.GroupBox1.Controls.Add(Me.BillPass)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.SpeedInCap)
        Me.GroupBox1.Controls.Add(Me.HidePassCheck)
        Me.GroupBox1.Controls.Add(Me.HideStartCheck)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ShowTicketsAlert
        '
        resources.ApplyResources(Me.ShowTicketsAlert, "ShowTicketsAlert")
        Me.ShowTicketsAlert.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowTicketsAlert.Name = "ShowTicketsAlert"
        Me.ShowTicketsAlert.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.LngList)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'LngList
        '
        resources.ApplyResources(Me.LngList, "LngList")
        Me.LngList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LngList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LngList.FormattingEnabled = True
        Me.LngList.Items.AddRange(New Object() {resources.GetString("LngList.Items"), resources.GetString("LngList.Items1")})
        Me.LngList.Name = "LngList"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.InOutTraf)
        Me.GroupBox3.Controls.Add(Me.ShowAllTraffic)
        Me.GroupBox3.Controls.Add(Me.ShowMonthTraffic)
        Me.GroupBox3.Controls.Add(Me.ShowDayTraffic)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'InOutTraf
        '
        resources.ApplyResources(Me.InOutTraf, "InOutTraf")
        Me.InOutTraf.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InOutTraf.Name = "InOutTraf"
        Me.InOutTraf.UseVisualStyleBackColor = True
        '
        'ShowAllTraffic
        '
        resources.ApplyResources(Me.ShowAllTraffic, "ShowAllTraffic")
        Me.ShowAllTraffic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowAllTraffic.Name = "ShowAllTraffic"
        Me.ShowAllTraffic.UseVisualStyleBackColor = True
        '
        'ShowMonthTraffic
        '
        resources.ApplyResources(Me.ShowMonthTraffic, "ShowMonthTraffic")
        Me.ShowMonthTraffic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowMonthTraffic.Name = "ShowMonthTraffic"
        Me.ShowMonthTraffic.UseVisualStyleBackColor = True
        '
        'ShowDayTraffic
        '
        resources.ApplyResources(Me.ShowDayTraffic, "ShowDayTraffic")
        Me.ShowDayTraffic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowDayTraffic.Name = "ShowDayTraffic"
        Me.ShowDayTraffic.UseVisualStyleBackColor = True
        '
        'BillPassBox
        '
        resources.ApplyResources(Me.BillPassBox, "BillPassBox")
        Me.BillPassBox.Controls.Add(Me.Label3)
        Me.BillPassBox.Controls.Add(Me.AutoBlockAfter)
        Me.BillPassBox.Controls.Add(Me.UseAutoBlock)
        Me.BillPassBox.Controls.Add(Me.BillPassText2)
        Me.BillPassBox.Controls.Add(Me.Label2)
        Me.BillPassBox.Controls.Add(Me.BillPassText)
        Me.BillPassBox.Controls.Add(Me.Label1)
        Me.BillPassBox.Name = "BillPassBox"
        Me.BillPassBox.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'AutoBlockAfter
        '
        resources.ApplyResources(Me.AutoBlockAfter, "AutoBlockAfter")
        Me.AutoBlockAfter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AutoBlockAfter.Name = "AutoBlockAfter"
        Me.AutoBlockAfter.ShortcutsEnabled = False
        '
        'UseAutoBlock
        '
        resources.ApplyResources(Me.UseAutoBlock, "UseAutoBlock")
        Me.UseAutoBlock.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseAutoBlock.Name = "UseAutoBlock"
        Me.UseAutoBlock.UseVisualStyleBackColor = True
        '
        'BillPassText2
        '
        resources.ApplyResources(Me.BillPassText2, "BillPassText2")
        Me.BillPassText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BillPassText2.Name = "BillPassText2"
        Me.BillPassText2.ShortcutsEnabled = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'BillPassText
        '
        resources.ApplyResources(Me.BillPassText, "BillPassText")
        Me.BillPassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BillPassText.Name = "BillPassText"
        Me.BillPassText.ShortcutsEnabled = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'BillPass
        '
        resources.ApplyResources(Me.BillPass, "BillPass")
        Me.BillPass.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BillPass.Name = "BillPass"
        Me.BillPass.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.ColumnsList)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'ColumnsList
        '
        resources.ApplyResources(Me.ColumnsList, "ColumnsList")
        Me.ColumnsList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ColumnsList.CheckBoxes = True
        Me.ColumnsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.ColumnsList.FullRowSelect = True
        Me.ColumnsList.GridLines = True
        Me.ColumnsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ColumnsList.MultiSelect = False
        Me.ColumnsList.Name = "ColumnsList"
        Me.ColumnsList.ShowGroups = False
        Me.ColumnsList.UseCompatibleStateImageBehavior = False
        Me.ColumnsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'SpeedInCap
        '
        resources.ApplyResources(Me.SpeedInCap, "SpeedInCap")
        Me.SpeedInCap.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SpeedInCap.Name = "SpeedInCap"
        Me.SpeedInCap.UseVisualStyleBackColor = True
        '
        'HidePassCheck
        '
        resources.ApplyResources(Me.HidePassCheck, "HidePassCheck")
        Me.HidePassCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HidePassCheck.Name = "HidePassCheck"
        Me.HidePassCheck.UseVisualStyleBackColor = True
        '
        'HideStartCheck
        '
        resources.ApplyResources(Me.HideStartCheck, "HideStartCheck")
        Me.HideStartCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HideStartCheck.Name = "HideStartCheck"
        Me.HideStartCheck.UseVisualStyleBackColor = True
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
        'MikroBILL_InterfaceConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "MikroBILL_InterfaceConfig"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.BillPassBox.ResumeLayout(False)
        Me.BillPassBox.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents InOutTraf As System.Windows.Forms.CheckBox
    Friend WithEvents SpeedInCap As System.Windows.Forms.CheckBox
    Friend WithEvents HidePassCheck As System.Windows.Forms.CheckBox
    Friend WithEvents HideStartCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents BillPassBox As System.Windows.Forms.GroupBox
    Friend WithEvents BillPassText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BillPass As System.Windows.Forms.CheckBox
    Friend WithEvents BillPassText2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ShowAllTraffic As System.Windows.Forms.CheckBox
    Friend WithEvents ShowMonthTraffic As System.Windows.Forms.CheckBox
    Friend WithEvents ShowDayTraffic As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents LngList As System.Windows.Forms.ComboBox
    Friend WithEvents UseAutoBlock As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents AutoBlockAfter As System.Windows.Forms.TextBox
    Friend WithEvents ShowTicketsAlert As System.Windows.Forms.CheckBox
End Class
End Namespace
