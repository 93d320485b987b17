Namespace ZentaLia
Partial Class UsrMessages
    Inherits System.Windows.Forms.Form

    Friend WithEvents ЗаВсёВремяToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПредыдущийГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cButton As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SMSМастеруСТекстомЗаявкиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SMSМастеруToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ClearFilter2 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ВсеЗаявкиКлиентаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MyProgress As System.Windows.Forms.ToolStripLabel
    Friend WithEvents НапечататьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents SelectColumnBTN As System.Windows.Forms.Button
    Friend WithEvents ColumnsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents Status1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents S1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Status2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents S2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Status3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents S3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Status4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents S4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Status5 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents S5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents РедактироватьКлиентаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
