Namespace ZentaLia
''' <summary>
''' The LiqPay account dialog of LiqPayPrefences: name, merchant phone, merchant ID (key 1) and
''' merchant key (key 2); OK or Cancel.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddLiqpay
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.MerchantTel = New System.Windows.Forms.TextBox()
        Me.MerchantID = New System.Windows.Forms.TextBox()
        Me.MerchantKey = New System.Windows.Forms.TextBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Dim Y As Integer = 12
        For Each T As System.Windows.Forms.TextBox In {Me.NameText, Me.MerchantTel, Me.MerchantID, Me.MerchantKey}
            T.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            T.Location = New System.Drawing.Point(12, Y)
            T.Size = New System.Drawing.Size(318, 20)
            T.TabIndex = Y \ 26
            Y += 26
        Next
        Me.NameText.Name = "NameText"
        Me.MerchantTel.Name = "MerchantTel"
        Me.MerchantID.Name = "MerchantID"
        Me.MerchantKey.Name = "MerchantKey"
        '
        'CButton
        '
        Me.CButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Location = New System.Drawing.Point(250, Y + 8)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(80, 23)
        Me.CButton.TabIndex = 5
        Me.CButton.Text = "Отмена"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(164, Y + 8)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(80, 23)
        Me.OKButton.TabIndex = 4
        Me.OKButton.Text = "Ок"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'AddLiqpay
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(342, Y + 43)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.MerchantTel)
        Me.Controls.Add(Me.MerchantID)
        Me.Controls.Add(Me.MerchantKey)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddLiqpay"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents MerchantTel As System.Windows.Forms.TextBox
    Friend WithEvents MerchantID As System.Windows.Forms.TextBox
    Friend WithEvents MerchantKey As System.Windows.Forms.TextBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
