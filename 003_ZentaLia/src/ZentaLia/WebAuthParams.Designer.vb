Namespace ZentaLia
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class WebAuthParams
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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WebAuthParams))
            Me.Button2 = New System.Windows.Forms.Button()
            Me.Button1 = New System.Windows.Forms.Button()
            Me.Timeout = New System.Windows.Forms.TextBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
            Me.WEBAuthAutoAddMaxNums = New System.Windows.Forms.TextBox()
            Me.AutoWEBAuth = New System.Windows.Forms.CheckBox()
            Me.WEBAuthAutoAdd = New System.Windows.Forms.CheckBox()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'Button2
            '
            resources.ApplyResources(Me.Button2, "Button2")
            Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
            Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Button2.Name = "Button2"
            Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
            Me.Button2.UseVisualStyleBackColor = True
            '
            'Button1
            '
            resources.ApplyResources(Me.Button1, "Button1")
            Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
            Me.Button1.Name = "Button1"
            Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
            Me.Button1.UseVisualStyleBackColor = True
            '
            'Timeout
            '
            Me.Timeout.AcceptsTab = True
            resources.ApplyResources(Me.Timeout, "Timeout")
            Me.Timeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Timeout.Name = "Timeout"
            Me.ToolTip1.SetToolTip(Me.Timeout, resources.GetString("Timeout.ToolTip"))
            '
            'Label1
            '
            resources.ApplyResources(Me.Label1, "Label1")
            Me.Label1.Name = "Label1"
            Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
            '
            'Label2
            '
            resources.ApplyResources(Me.Label2, "Label2")
            Me.Label2.Name = "Label2"
            Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
            '
            'ToolTip1
            '
            Me.ToolTip1.AutoPopDelay = 25000
            Me.ToolTip1.InitialDelay = 500
            Me.ToolTip1.ReshowDelay = 100
            '
            'WEBAuthAutoAddMaxNums
            '
            Me.WEBAuthAutoAddMaxNums.AcceptsTab = True
            resources.ApplyResources(Me.WEBAuthAutoAddMaxNums, "WEBAuthAutoAddMaxNums")
            Me.WEBAuthAutoAddMaxNums.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.WEBAuthAutoAddMaxNums.Name = "WEBAuthAutoAddMaxNums"
            Me.ToolTip1.SetToolTip(Me.WEBAuthAutoAddMaxNums, resources.GetString("WEBAuthAutoAddMaxNums.ToolTip"))
            '
            'AutoWEBAuth
            '
            resources.ApplyResources(Me.AutoWEBAuth, "AutoWEBAuth")
            Me.AutoWEBAuth.Cursor = System.Windows.Forms.Cursors.Hand
            Me.AutoWEBAuth.Name = "AutoWEBAuth"
            Me.ToolTip1.SetToolTip(Me.AutoWEBAuth, resources.GetString("AutoWEBAuth.ToolTip"))
            Me.AutoWEBAuth.UseVisualStyleBackColor = True
            '
            'WEBAuthAutoAdd
            '
            resources.ApplyResources(Me.WEBAuthAutoAdd, "WEBAuthAutoAdd")
            Me.WEBAuthAutoAdd.Cursor = System.Windows.Forms.Cursors.Hand
            Me.WEBAuthAutoAdd.Name = "WEBAuthAutoAdd"
            Me.ToolTip1.SetToolTip(Me.WEBAuthAutoAdd, resources.GetString("WEBAuthAutoAdd.ToolTip"))
            Me.WEBAuthAutoAdd.UseVisualStyleBackColor = True
            '
            'Label4
            '
            resources.ApplyResources(Me.Label4, "Label4")
            Me.Label4.Name = "Label4"
            Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
            '
            'WebAuthParams
            '
            Me.AcceptButton = Me.Button1
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.Button2
            Me.Controls.Add(Me.WEBAuthAutoAddMaxNums)
            Me.Controls.Add(Me.Label4)
            Me.Controls.Add(Me.WEBAuthAutoAdd)
            Me.Controls.Add(Me.AutoWEBAuth)
            Me.Controls.Add(Me.Label2)
            Me.Controls.Add(Me.Timeout)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.Button2)
            Me.Controls.Add(Me.Button1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "WebAuthParams"
            Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents Button2 As System.Windows.Forms.Button
        Friend WithEvents Button1 As System.Windows.Forms.Button
        Friend WithEvents Timeout As System.Windows.Forms.TextBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents AutoWEBAuth As System.Windows.Forms.CheckBox
        Friend WithEvents WEBAuthAutoAdd As System.Windows.Forms.CheckBox
        Friend WithEvents WEBAuthAutoAddMaxNums As System.Windows.Forms.TextBox
        Friend WithEvents Label4 As System.Windows.Forms.Label
    End Class
End Namespace
