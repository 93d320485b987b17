Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Public WithEvents UsersList As System.Windows.Forms.ListView
    Friend WithEvents StopBTN As System.Windows.Forms.ToolStripButton
    Friend WithEvents TopInformer As System.Windows.Forms.ToolStrip
    Public WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CardsTop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7_777 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyClinetInfoTop As System.Windows.Forms.ToolStripButton
    Friend WithEvents DisconnectBTN As System.Windows.Forms.ToolStripButton
    Friend WithEvents Inform As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИнформерToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddCashMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Additionals0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendSMSmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyClinetInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendMailMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SpeedGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PaymentsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClearFilter As System.Windows.Forms.PictureBox
    Friend WithEvents ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PaymentsMenuTop As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents SpeedGraphTop As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Ref_777 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SpeedGraph2Top As System.Windows.Forms.ToolStripButton
    Friend WithEvents SelectNnetxTariffMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СкриптыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendAgentMessageMenu As ToolStripMenuItem
    Friend WithEvents SelectServices As ToolStripMenuItem
    Friend WithEvents StartPromisedPaymentMenu As ToolStripMenuItem
    Friend WithEvents StartTurboMenu As ToolStripMenuItem
End Class
