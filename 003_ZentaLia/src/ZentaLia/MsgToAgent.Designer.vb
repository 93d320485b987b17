Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgToAgent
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MsgToAgent))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.Fsize = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.MsgRich = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВставитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВырезатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЖирныйШрифтToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.НаклонныйШрифтToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПодчёрнкутыйToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗачёркнутыйToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПоЛевомуКраюToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПоЦентруToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПоПравомуКраюToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВыбратьЦветToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertPictureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.FontsBOX = New System.Windows.Forms.ComboBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Fsize, Me.ToolStripSeparator4, Me.ToolStripLabel5, Me.ToolStripSeparator3, Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3, Me.ToolStripButton8, Me.ToolStripSeparator1, Me.ToolStripButton4, Me.ToolStripSeparator2, Me.ToolStripButton5, Me.ToolStripButton6, Me.ToolStripButton7, Me.ToolStripSeparator6, Me.ToolStripButton10})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'Fsize
        '
        resources.ApplyResources(Me.Fsize, "Fsize")
        Me.Fsize.Items.AddRange(New Object() {resources.GetString("Fsize.Items"), resources.GetString("Fsize.Items1"), resources.GetString("Fsize.Items2"), resources.GetString("Fsize.Items3"), resources.GetString("Fsize.Items4"), resources.GetString("Fsize.Items5"), resources.GetString("Fsize.Items6"), resources.GetString("Fsize.Items7"), resources.GetString("Fsize.Items8"), resources.GetString("Fsize.Items9"), resources.GetString("Fsize.Items10"), resources.GetString("Fsize.Items11"), resources.GetString("Fsize.Items12"), resources.GetString("Fsize.Items13"), resources.GetString("Fsize.Items14"), resources.GetString("Fsize.Items15"), resources.GetString("Fsize.Items16")})
        Me.Fsize.Margin = New System.Windows.Forms.Padding(10, 0, 1, 0)
        Me.Fsize.Name = "Fsize"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ToolStripLabel5
        '
        resources.ApplyResources(Me.ToolStripLabel5, "ToolStripLabel5")
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.Image = My.Resources.Resources.Color
        Me.ToolStripButton4.Name = "ToolStripButton4"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = My.Resources.Resources.Left
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = My.Resources.Resources.Center
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.Right
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.inline_image_9231
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'MsgRich
        '
        Me.MsgRich.AcceptsTab = True
        resources.ApplyResources(Me.MsgRich, "MsgRich")
        Me.MsgRich.ContextMenuStrip = Me.ContextMenuStrip1
        Me.MsgRich.HideSelection = False
        Me.MsgRich.Name = "MsgRich"
        Me.MsgRich.ShowSelectionMargin = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КопироватьToolStripMenuItem, Me.ВставитьToolStripMenuItem, Me.ВырезатьToolStripMenuItem, Me.ToolStripMenuItem1, Me.ЖирныйШрифтToolStripMenuItem, Me.НаклонныйШрифтToolStripMenuItem, Me.ПодчёрнкутыйToolStripMenuItem, Me.ЗачёркнутыйToolStripMenuItem, Me.ToolStripMenuItem2, Me.ПоЛевомуКраюToolStripMenuItem, Me.ПоЦентруToolStripMenuItem, Me.ПоПравомуКраюToolStripMenuItem, Me.ToolStripSeparator5, Me.ВыбратьЦветToolStripMenuItem, Me.ToolStripMenuItem3, Me.InsertPictureToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'КопироватьToolStripMenuItem
        '
        Me.КопироватьToolStripMenuItem.Image = My.Resources.Resources.page_2_copy_6168
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        '
        'ВставитьToolStripMenuItem
        '
        Me.ВставитьToolStripMenuItem.Image = My.Resources.Resources.page_paste_5993
        Me.ВставитьToolStripMenuItem.Name = "ВставитьToolStripMenuItem"
        resources.ApplyResources(Me.ВставитьToolStripMenuItem, "ВставитьToolStripMenuItem")
        '
        'ВырезатьToolStripMenuItem
        '
        Me.ВырезатьToolStripMenuItem.Image = My.Resources.Resources.cut_6573
        Me.ВырезатьToolStripMenuItem.Name = "ВырезатьToolStripMenuItem"
        resources.ApplyResources(Me.ВырезатьToolStripMenuItem, "ВырезатьToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ЖирныйШрифтToolStripMenuItem
        '
        Me.ЖирныйШрифтToolStripMenuItem.Image = My.Resources.Resources.FontBold16
        Me.ЖирныйШрифтToolStripMenuItem.Name = "ЖирныйШрифтToolStripMenuItem"
        resources.ApplyResources(Me.ЖирныйШрифтToolStripMenuItem, "ЖирныйШрифтToolStripMenuItem")
        '
        'НаклонныйШрифтToolStripMenuItem
        '
        Me.НаклонныйШрифтToolStripMenuItem.Image = My.Resources.Resources.FontSlope16
        Me.НаклонныйШрифтToolStripMenuItem.Name = "НаклонныйШрифтToolStripMenuItem"
        resources.ApplyResources(Me.НаклонныйШрифтToolStripMenuItem, "НаклонныйШрифтToolStripMenuItem")
        '
        'ПодчёрнкутыйToolStripMenuItem
        '
        Me.ПодчёрнкутыйToolStripMenuItem.Image = My.Resources.Resources.FontUnderline16
        Me.ПодчёрнкутыйToolStripMenuItem.Name = "ПодчёрнкутыйToolStripMenuItem"
        resources.ApplyResources(Me.ПодчёрнкутыйToolStripMenuItem, "ПодчёрнкутыйToolStripMenuItem")
        '
        'ЗачёркнутыйToolStripMenuItem
        '
        Me.ЗачёркнутыйToolStripMenuItem.Image = My.Resources.Resources.r16
        Me.ЗачёркнутыйToolStripMenuItem.Name = "ЗачёркнутыйToolStripMenuItem"
        resources.ApplyResources(Me.ЗачёркнутыйToolStripMenuItem, "ЗачёркнутыйToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ПоЛевомуКраюToolStripMenuItem
        '
        Me.ПоЛевомуКраюToolStripMenuItem.Image = My.Resources.Resources.Left16
        Me.ПоЛевомуКраюToolStripMenuItem.Name = "ПоЛевомуКраюToolStripMenuItem"
        resources.ApplyResources(Me.ПоЛевомуКраюToolStripMenuItem, "ПоЛевомуКраюToolStripMenuItem")
        '
        'ПоЦентруToolStripMenuItem
        '
        Me.ПоЦентруToolStripMenuItem.Image = My.Resources.Resources.Center16
        Me.ПоЦентруToolStripMenuItem.Name = "ПоЦентруToolStripMenuItem"
        resources.ApplyResources(Me.ПоЦентруToolStripMenuItem, "ПоЦентруToolStripMenuItem")
        '
        'ПоПравомуКраюToolStripMenuItem
        '
        Me.ПоПравомуКраюToolStripMenuItem.Image = My.Resources.Resources.Right16
        Me.ПоПравомуКраюToolStripMenuItem.Name = "ПоПравомуКраюToolStripMenuItem"
        resources.ApplyResources(Me.ПоПравомуКраюToolStripMenuItem, "ПоПравомуКраюToolStripMenuItem")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ВыбратьЦветToolStripMenuItem
        '
        Me.ВыбратьЦветToolStripMenuItem.Image = My.Resources.Resources.Color16
        Me.ВыбратьЦветToolStripMenuItem.Name = "ВыбратьЦветToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьЦветToolStripMenuItem, "ВыбратьЦветToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'InsertPictureToolStripMenuItem
        '
        Me.InsertPictureToolStripMenuItem.Image = My.Resources.Resources.inline_image_9231
        resources.ApplyResources(Me.InsertPictureToolStripMenuItem, "InsertPictureToolStripMenuItem")
        Me.InsertPictureToolStripMenuItem.Name = "InsertPictureToolStripMenuItem"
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
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'FontsBOX
        '
        Me.FontsBOX.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.FontsBOX.DropDownHeight = 300
        Me.FontsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontsBOX.DropDownWidth = 200
        resources.ApplyResources(Me.FontsBOX, "FontsBOX")
        Me.FontsBOX.FormattingEnabled = True
        Me.FontsBOX.Name = "FontsBOX"
        Me.FontsBOX.TabStop = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'MsgToAgent
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.FontsBOX)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.MsgRich)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "MsgToAgent"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Fsize As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MsgRich As System.Windows.Forms.RichTextBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents КопироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВставитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВырезатьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЖирныйШрифтToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents НаклонныйШрифтToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПодчёрнкутыйToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗачёркнутыйToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПоЛевомуКраюToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПоЦентруToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПоПравомуКраюToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВыбратьЦветToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FontsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertPictureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
End Namespace
