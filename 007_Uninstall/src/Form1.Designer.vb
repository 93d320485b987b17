<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ApacheRemove = New System.Windows.Forms.CheckBox()
        Me.MySQLRemove = New System.Windows.Forms.CheckBox()
        Me.MikroBILLremove = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ApacheRemove
        '
        Me.ApacheRemove.AutoSize = True
        Me.ApacheRemove.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ApacheRemove.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ApacheRemove.Location = New System.Drawing.Point(97, 25)
        Me.ApacheRemove.Name = "ApacheRemove"
        Me.ApacheRemove.Size = New System.Drawing.Size(145, 20)
        Me.ApacheRemove.TabIndex = 0
        Me.ApacheRemove.Text = "Удалить Apache"
        Me.ApacheRemove.UseVisualStyleBackColor = True
        '
        'MySQLRemove
        '
        Me.MySQLRemove.AutoSize = True
        Me.MySQLRemove.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MySQLRemove.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.MySQLRemove.Location = New System.Drawing.Point(97, 51)
        Me.MySQLRemove.Name = "MySQLRemove"
        Me.MySQLRemove.Size = New System.Drawing.Size(141, 20)
        Me.MySQLRemove.TabIndex = 2
        Me.MySQLRemove.Text = "Удалить MySQL"
        Me.MySQLRemove.UseVisualStyleBackColor = True
        '
        'MikroBILLremove
        '
        Me.MikroBILLremove.AutoSize = True
        Me.MikroBILLremove.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MikroBILLremove.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.MikroBILLremove.Location = New System.Drawing.Point(97, 77)
        Me.MikroBILLremove.Name = "MikroBILLremove"
        Me.MikroBILLremove.Size = New System.Drawing.Size(160, 20)
        Me.MikroBILLremove.TabIndex = 3
        Me.MikroBILLremove.Text = "Удалить MikroBILL"
        Me.MikroBILLremove.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button1.Location = New System.Drawing.Point(290, 25)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(83, 70)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Удалить"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CButton
        '
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Location = New System.Drawing.Point(-349, 11)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(75, 23)
        Me.CButton.TabIndex = 5
        Me.CButton.TabStop = False
        Me.CButton.Text = "Button2"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 116)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(361, 26)
        Me.ProgressBar1.TabIndex = 6
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 25)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(70, 70)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(389, 115)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MikroBILLremove)
        Me.Controls.Add(Me.MySQLRemove)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ApacheRemove)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Удаление MikroBILL"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ApacheRemove As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MySQLRemove As System.Windows.Forms.CheckBox
    Friend WithEvents MikroBILLremove As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

End Class
