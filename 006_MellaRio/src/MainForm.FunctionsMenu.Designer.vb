Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripMenuItem23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ОтображатьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ЗаДеньToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВесьToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИсходящийToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ФункцииToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СервисныеToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПерезагрузитьMikroTikToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИмпортЭкспортToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИмпортироватьОльзователейToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PersonalPaymentMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigureFilter As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripDropDownButton2_777 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ClearFilter2 As System.Windows.Forms.PictureBox
    Friend WithEvents СкрыватьЗарезервированныхКлиентовToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИзменитьДатуПоследнейАктивностиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewsTop As System.Windows.Forms.ToolStripButton
    Friend WithEvents SmallImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents RollContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents РазвернутьВсеЭлементыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СвернутьВсеЭлементыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ErrorWithSMS As System.Windows.Forms.ToolStripButton
    Friend WithEvents ErrorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ГруппыToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EckeubToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersonalGuarantedSpeedMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeCommentsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Комментарий1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Комментарий2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Комментарий3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoPromisedPaymentMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TicketsMenuTop As Windows.Forms.ToolStripSplitButton
    Friend WithEvents ErrorWithDB As System.Windows.Forms.ToolStripButton
    Friend WithEvents StartReservingMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem24 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents Other As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem30 As System.Windows.Forms.ToolStripMenuItem
End Class
