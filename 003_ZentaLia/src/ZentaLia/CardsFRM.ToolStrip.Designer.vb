Namespace ZentaLia
Partial Class CardsFRM
    Inherits System.Windows.Forms.Form

    Public WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Public WithEvents NewCard As System.Windows.Forms.ToolStripButton
End Class
End Namespace
