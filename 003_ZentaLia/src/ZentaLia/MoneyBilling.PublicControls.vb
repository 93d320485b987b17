' Declares public fields on the MoneyBilling form for a list view and two tool strip text boxes.
Imports MySql.Data.MySqlClient
Imports MySql.Data
Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form


#Region "Меню Контекстное"

    Public WithEvents BillingList As System.Windows.Forms.ListView

    ''' <summary>
    ''' WithEvents lets methods of this class bind to these boxes' events through Handles clauses.
    ''' </summary>
    Public WithEvents DataText1 As System.Windows.Forms.ToolStripTextBox
    Public WithEvents DataText2 As System.Windows.Forms.ToolStripTextBox

#End Region


End Class
End Namespace
