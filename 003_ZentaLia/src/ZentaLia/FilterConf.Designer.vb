Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterConf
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilterConf))
        Me.ColumnsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DownPanel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.DownPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ColumnsList
        '
        Me.ColumnsList.AllowDrop = True
        resources.ApplyResources(Me.ColumnsList, "ColumnsList")
        Me.ColumnsList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ColumnsList.CheckBoxes = True
        Me.ColumnsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.ColumnsList.FullRowSelect = True
        Me.ColumnsList.GridLines = True
        Me.ColumnsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ColumnsList.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("ColumnsList.Items"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items1"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items2"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items3"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items4"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items5"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items6"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items7"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items8"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items9"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items10"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items11"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items12"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("ColumnsList.Items13"), System.Windows.Forms.ListViewItem)})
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
        'DownPanel
        '
        resources.ApplyResources(Me.DownPanel, "DownPanel")
        Me.DownPanel.BackColor = System.Drawing.Color.White
        Me.DownPanel.Controls.Add(Me.PictureBox1)
        Me.DownPanel.Controls.Add(Me.Label28)
        Me.DownPanel.Name = "DownPanel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.My.Resources.Resources.information
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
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
        'FilterConf
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.DownPanel)
        Me.Controls.Add(Me.ColumnsList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilterConf"
        Me.DownPanel.ResumeLayout(False)
        Me.DownPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ColumnsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents DownPanel As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
End Namespace
