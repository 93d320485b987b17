Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class CardsFRM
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CardsFRM))
        Me.CardsList = New System.Windows.Forms.ListView()
        Me.No = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LoginText = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PassText = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Par = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Par2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Currency = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CreationDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ActivationDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Activator = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToTariff = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToGroup = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToSell = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SeriesH = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ИзменитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.НоваяКарточкаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВыбратьПунктПродажиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПечатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.NewCard = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ВсеКартыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.НеиспользованныеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИспользованныеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПунктыПродажToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СерииToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Conf = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.SearchBOX = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.FilterTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CloseBTN = New System.Windows.Forms.Button()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CardsList
        '
        Me.CardsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.CardsList, "CardsList")
        Me.CardsList.BackColor = System.Drawing.Color.White
        Me.CardsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.No, Me.LoginText, Me.PassText, Me.Par, Me.Par2, Me.Currency, Me.CreationDate, Me.ActivationDate, Me.Activator, Me.ToTariff, Me.ToGroup, Me.ToSell, Me.SeriesH})
        Me.CardsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.CardsList.FullRowSelect = True
        Me.CardsList.GridLines = True
        Me.CardsList.HideSelection = False
        Me.CardsList.Name = "CardsList"
        Me.CardsList.SmallImageList = Me.ImageList1
        Me.CardsList.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.CardsList.TabStop = False
        Me.CardsList.UseCompatibleStateImageBehavior = False
        Me.CardsList.View = System.Windows.Forms.View.Details
        Me.CardsList.VirtualMode = True
        '
        'No
        '
        resources.ApplyResources(Me.No, "No")
        Me.No.Tag = "No"
        '
        'LoginText
        '
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.Tag = "LoginText"
        '
        'PassText
        '
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.Tag = "PassText"
        '
        'Par
        '
        resources.ApplyResources(Me.Par, "Par")
        Me.Par.Tag = "Par"
        '
        'Par2
        '
        resources.ApplyResources(Me.Par2, "Par2")
        Me.Par2.Tag = "Par2"
        '
        'Currency
        '
        resources.ApplyResources(Me.Currency, "Currency")
        Me.Currency.Tag = "Currency"
        '
        'CreationDate
        '
        resources.ApplyResources(Me.CreationDate, "CreationDate")
        Me.CreationDate.Tag = "CreationDate"
        '
        'ActivationDate
        '
        resources.ApplyResources(Me.ActivationDate, "ActivationDate")
        Me.ActivationDate.Tag = "ActivationDate"
        '
        'Activator
        '
        resources.ApplyResources(Me.Activator, "Activator")
        Me.Activator.Tag = "Activator"
        '
        'ToTariff
        '
        resources.ApplyResources(Me.ToTariff, "ToTariff")
        Me.ToTariff.Tag = "ToTariff"
        '
        'ToGroup
        '
        resources.ApplyResources(Me.ToGroup, "ToGroup")
        Me.ToGroup.Tag = "ToGroup"
        '
        'ToSell
        '
        resources.ApplyResources(Me.ToSell, "ToSell")
        Me.ToSell.Tag = "SelPoint"
        '
        'SeriesH
        '
        resources.ApplyResources(Me.SeriesH, "SeriesH")
        Me.SeriesH.Tag = "Series"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ИзменитьToolStripMenuItem, Me.ToolStripMenuItem2, Me.НоваяКарточкаToolStripMenuItem, Me.УдалитьToolStripMenuItem, Me.ToolStripMenuItem3, Me.ВыбратьПунктПродажиToolStripMenuItem, Me.ToolStripMenuItem4, Me.ВExcelToolStripMenuItem, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.КопироватьToolStripMenuItem, Me.ПечатьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ИзменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьToolStripMenuItem, "ИзменитьToolStripMenuItem")
        Me.ИзменитьToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.ИзменитьToolStripMenuItem.Name = "ИзменитьToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'НоваяКарточкаToolStripMenuItem
        '
        Me.НоваяКарточкаToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.НоваяКарточкаToolStripMenuItem.Name = "НоваяКарточкаToolStripMenuItem"
        resources.ApplyResources(Me.НоваяКарточкаToolStripMenuItem, "НоваяКарточкаToolStripMenuItem")
        '
        'УдалитьToolStripMenuItem
        '
        Me.УдалитьToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьToolStripMenuItem.Name = "УдалитьToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьToolStripMenuItem, "УдалитьToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ВыбратьПунктПродажиToolStripMenuItem
        '
        Me.ВыбратьПунктПродажиToolStripMenuItem.Image = My.Resources.Resources.shopping_basketyellow_4830
        Me.ВыбратьПунктПродажиToolStripMenuItem.Name = "ВыбратьПунктПродажиToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьПунктПродажиToolStripMenuItem, "ВыбратьПунктПродажиToolStripMenuItem")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'ВExcelToolStripMenuItem
        '
        Me.ВExcelToolStripMenuItem.Image = My.Resources.Resources.excel_icon
        Me.ВExcelToolStripMenuItem.Name = "ВExcelToolStripMenuItem"
        resources.ApplyResources(Me.ВExcelToolStripMenuItem, "ВExcelToolStripMenuItem")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Image = My.Resources.Resources.txt_9281
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'КопироватьToolStripMenuItem
        '
        Me.КопироватьToolStripMenuItem.Image = My.Resources.Resources.editpaste
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        '
        'ПечатьToolStripMenuItem
        '
        Me.ПечатьToolStripMenuItem.Image = My.Resources.Resources.print_printer1
        Me.ПечатьToolStripMenuItem.Name = "ПечатьToolStripMenuItem"
        resources.ApplyResources(Me.ПечатьToolStripMenuItem, "ПечатьToolStripMenuItem")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "credit_cardgreen.png")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ToolStrip1.CanOverflow = False
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewCard, Me.ToolStripSplitButton1, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.Conf, Me.ToolStripButton3, Me.ToolStripProgressBar1, Me.SearchBOX, Me.ToolStripSeparator3, Me.ToolStripButton8})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'NewCard
        '
        Me.NewCard.BackColor = System.Drawing.SystemColors.ButtonFace
        resources.ApplyResources(Me.NewCard, "NewCard")
        Me.NewCard.ForeColor = System.Drawing.Color.Black
        Me.NewCard.Name = "NewCard"
        Me.NewCard.Tag = ""
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВсеКартыToolStripMenuItem, Me.ToolStripMenuItem1, Me.НеиспользованныеToolStripMenuItem, Me.ИспользованныеToolStripMenuItem, Me.ToolStripMenuItem7, Me.ПунктыПродажToolStripMenuItem, Me.СерииToolStripMenuItem})
        resources.ApplyResources(Me.ToolStripSplitButton1, "ToolStripSplitButton1")
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        '
        'ВсеКартыToolStripMenuItem
        '
        Me.ВсеКартыToolStripMenuItem.Checked = True
        Me.ВсеКартыToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.ВсеКартыToolStripMenuItem, "ВсеКартыToolStripMenuItem")
        Me.ВсеКартыToolStripMenuItem.Name = "ВсеКартыToolStripMenuItem"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'НеиспользованныеToolStripMenuItem
        '
        Me.НеиспользованныеToolStripMenuItem.Name = "НеиспользованныеToolStripMenuItem"
        resources.ApplyResources(Me.НеиспользованныеToolStripMenuItem, "НеиспользованныеToolStripMenuItem")
        '
        'ИспользованныеToolStripMenuItem
        '
        Me.ИспользованныеToolStripMenuItem.Name = "ИспользованныеToolStripMenuItem"
        resources.ApplyResources(Me.ИспользованныеToolStripMenuItem, "ИспользованныеToolStripMenuItem")
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        '
        'ПунктыПродажToolStripMenuItem
        '
        Me.ПунктыПродажToolStripMenuItem.Name = "ПунктыПродажToolStripMenuItem"
        resources.ApplyResources(Me.ПунктыПродажToolStripMenuItem, "ПунктыПродажToolStripMenuItem")
        '
        'СерииToolStripMenuItem
        '
        Me.СерииToolStripMenuItem.Name = "СерииToolStripMenuItem"
        resources.ApplyResources(Me.СерииToolStripMenuItem, "СерииToolStripMenuItem")
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'Conf
        '
        Me.Conf.Image = My.Resources.Resources.configure1
        resources.ApplyResources(Me.Conf, "Conf")
        Me.Conf.Name = "Conf"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripProgressBar1, "ToolStripProgressBar1")
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Value = 50
        '
        'SearchBOX
        '
        Me.SearchBOX.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBOX, "SearchBOX")
        Me.SearchBOX.AutoToolTip = True
        Me.SearchBOX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBOX.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX.Name = "SearchBOX"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.Image = My.Resources.Resources.shopping_basketyellow_4830
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel3})
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        resources.ApplyResources(Me.ToolStripStatusLabel3, "ToolStripStatusLabel3")
        '
        'Status
        '
        Me.Status.BackColor = System.Drawing.Color.LightGray
        resources.ApplyResources(Me.Status, "Status")
        Me.Status.Name = "Status"
        Me.Status.Spring = True
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.BackColor = System.Drawing.Color.LightGray
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        resources.ApplyResources(Me.ToolStripStatusLabel2, "ToolStripStatusLabel2")
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.Color.LightGray
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'FilterTimer
        '
        Me.FilterTimer.Enabled = True
        '
        'CloseBTN
        '
        Me.CloseBTN.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.CloseBTN, "CloseBTN")
        Me.CloseBTN.Name = "CloseBTN"
        Me.CloseBTN.UseVisualStyleBackColor = True
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'CardsFRM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CancelButton = Me.CloseBTN
        Me.Controls.Add(Me.ClearFilter2)
        Me.Controls.Add(Me.CloseBTN)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.CardsList)
        Me.Name = "CardsFRM"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CardsList As System.Windows.Forms.ListView
    Friend WithEvents LoginText As System.Windows.Forms.ColumnHeader
    Friend WithEvents PassText As System.Windows.Forms.ColumnHeader
    Friend WithEvents Par As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ВсеКартыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents НеиспользованныеToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИспользованныеToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreationDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ActivationDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Activator As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents НоваяКарточкаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УдалитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ИзменитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Currency As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents КопироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SearchBOX As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FilterTimer As System.Windows.Forms.Timer
    Friend WithEvents ПечатьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Conf As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToTariff As System.Windows.Forms.ColumnHeader
    Friend WithEvents No As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CloseBTN As System.Windows.Forms.Button
    Friend WithEvents Par2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClearFilter2 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToSell As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ВыбратьПунктПродажиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SeriesH As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ПунктыПродажToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СерииToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToGroup As System.Windows.Forms.ColumnHeader

    Friend Cards As List(Of Object())
    Public NowClosing As Boolean

    Private SQLobj2 As SQL
    Friend Ret As List(Of Object())
    Friend AllCardsReaded As Boolean
    Friend SQLobj As SQL
    Private NowFiltering As Boolean

    Public NeedSelectFilter As Boolean
    Friend components_ As System.ComponentModel.IContainer
End Class
End Namespace
