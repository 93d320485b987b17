Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ActionHUB As ToolStripButton
    Friend WithEvents ToolStripMenuItem65 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem66 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem67 As ToolStripMenuItem
    Friend WithEvents DoubleMikroTikAlert As ToolStripButton
    Friend WithEvents SetSweetID As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem68 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem69 As ToolStripMenuItem
    Friend WithEvents ОфертаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GroupsCashAcc As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem70 As ToolStripMenuItem
    Friend WithEvents ДниАктивностиКлиентаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ПомесячныйОтчётОбАктивностиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem64 As ToolStripMenuItem
    Friend WithEvents НеопознанныеПлатежиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents S00 As ToolStripLabel
    Friend WithEvents storage_bad As ToolStripButton
    Friend WithEvents BG_Action_Info As ToolStripButton
    Friend WithEvents GoodHostError As ToolStripButton
    Friend WithEvents ToolStripMenuItem71 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem63 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem72 As ToolStripMenuItem
    Friend WithEvents MoneyMove As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem73 As ToolStripMenuItem
    Friend WithEvents ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ВыполнитьСкриптДляАбонентовToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ОтправленныеОповещенияToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WEB_ALLERT2 As ToolStripLabel
    Friend WithEvents ToolStripMenuItem74 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem76 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem75 As ToolStripMenuItem
    Friend WithEvents LostPayments_777 As ToolStripButton
    Friend WithEvents ToolStripMenuItem60 As ToolStripSeparator
    Friend WithEvents ResetPrePayment As ToolStripMenuItem
    Friend WithEvents TmpMenu As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem77 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem78 As ToolStripSeparator
    Friend WithEvents СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem79 As ToolStripMenuItem
    Friend WithEvents ЛогиДействийToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem80 As ToolStripMenuItem
End Class
