Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents StatusesMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem59 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TVToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetTriniTyID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem53 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem57 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem56 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ActivateProgramBTN_777 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ПроверитьАктивациюОнлайнToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗапуститьАбонентаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ОстановитьАбонентаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РазъединитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NewsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClientsOnMap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem35 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents КартыОплатыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Logic_777 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents NotEq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CondOr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondAnd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents НастроитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ID_Menu1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ID_Menu0 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents FastCommandMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem61 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents НастроитьБыстрыеКомандыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShortAddressContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ИзменитьИдентификаторВUserSideToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StockMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ДополнительнынПоляToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem58 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem62 As ToolStripMenuItem
    Friend WithEvents ПерсональныйДеньОплатыToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЛогоЗамеровСкоростиToolStripMenuItem As ToolStripMenuItem
End Class
