''' <summary>
''' The settings window's menus of payment systems, fiscal devices and services. A system the server
''' keeps settings of opens those settings (OpenServerParams: GET_…_PARAMS, shown, sent back as
''' SET_…_PARAMS); a payment plug-in or fiscal device opens its plug-in's window (AddPayment).
''' </summary>
Partial Public Class MyConfig_new

    ''' <summary>
    ''' The plug-in window of PaymentType, on the first plug-in of that payment system there is (a
    ''' new one when there is none).
    ''' </summary>
    Private Sub OpenPayment(PaymentType As PaymentTypeID)
        Try
            ReadPaymentParams(Nothing, False)
            Using frm As New AddPayment
                frm.EditPayment(PaymentType, FindIndexCore.GetPaymentsByType(PaymentType).FirstOrDefault)
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

#Region "Payment systems"
    Private Sub Gorod74_Menu_Click(sender As Object, e As EventArgs) Handles Gorod74_Menu.Click
        OpenServerParams("ONLINE_PAYMENT_GOROD74")
    End Sub

    Private Sub PayBerry_Menu_Click(sender As Object, e As EventArgs) Handles PayBerry_Menu.Click
        OpenServerParams("ONLINE_PAYMENT_PAYBERRY")
    End Sub

    Private Sub Paycom_uz_Menu_Click(sender As Object, e As EventArgs) Handles Paycom_uz_Menu.Click
        OpenServerParams("ONLINE_PAYMENT_PAYME")
    End Sub

    Private Sub PaynetuzToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PaynetuzToolStripMenuItem.Click
        OpenServerParams("ONLINE_PAYMENT_UZPAYNET")
    End Sub

    Private Sub RNKB_Menu_Click(sender As Object, e As EventArgs) Handles RNKB_Menu.Click
        OpenServerParams("ONLINE_PAYMENT_RNKB")
    End Sub

    Private Sub iDRAMMenuItem_Click(sender As Object, e As EventArgs) Handles iDRAMMenuItem.Click
        OpenServerParams("ONLINE_PAYMENT_IDRAM")
    End Sub

    Private Sub DushanbeCityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DushanbeCityToolStripMenuItem.Click
        OpenServerParams("ONLINE_PAYMENT_DCBANK")
    End Sub

    ''' <summary>
    ''' Alif Bank (Tajikistan).
    ''' </summary>
    Private Sub AlifBankMenu_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        OpenServerParams("ONLINE_PAYMENT_ALIFBANK")
    End Sub

    ''' <summary>
    ''' Donate Stream (the window's "other" systems).
    ''' </summary>
    Private Sub DonateStreamMenu_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem7.Click
        OpenServerParams("ONLINE_PAYMENT_DONATE_STREAM")
    End Sub

    Private Sub СамозанятыеselfworkruToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СамозанятыеselfworkruToolStripMenuItem.Click
        OpenServerParams("ONLINE_PAYMENT_SELFWORK")
    End Sub

    Private Sub ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem.Click
        OpenServerParams("DEFAULT_PAYMENT")
    End Sub

    Private Sub ModulBankk_Menu_Click(sender As Object, e As EventArgs) Handles ModulBankk_Menu.Click
        OpenPayment(PaymentTypeID.Modulbank)
    End Sub

    Private Sub PSB_Menu_Click(sender As Object, e As EventArgs) Handles PSB_Menu.Click
        OpenPayment(PaymentTypeID.PSB)
    End Sub

    Private Sub PayAnywayToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PayAnywayToolStripMenuItem.Click
        OpenPayment(PaymentTypeID.PayAnyWay)
    End Sub

    Private Sub PayHub_ua_Menu_Click(sender As Object, e As EventArgs) Handles PayHub_ua_Menu.Click
        OpenPayment(PaymentTypeID.PayHUB)
    End Sub

    ''' <summary>
    ''' Alfa-Bank.
    ''' </summary>
    Private Sub AlphabankMenu_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        OpenPayment(PaymentTypeID.Alphabank)
    End Sub

    ''' <summary>
    ''' PayKeeper.
    ''' </summary>
    Private Sub PayKeeperMenu_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem5.Click
        OpenPayment(PaymentTypeID.PayKeeper)
    End Sub

    ''' <summary>
    ''' The country menu opens its list of payment systems.
    ''' </summary>
    Private Sub ТаджикистанToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ТаджикистанToolStripMenuItem.Click
        ТаджикистанToolStripMenuItem.ShowDropDown()
    End Sub
#End Region

#Region "Fiscal devices"
    ''' <summary>
    ''' The fiscal module is not activated: its activation request (module 3, after payments 1 and
    ''' TV 2).
    ''' </summary>
    Private Sub FiscalizeEngineAct1_Click(sender As Object, e As EventArgs) Handles FiscalizeEngineAct1.Click
        StartActivation(3, False)
    End Sub

    Private Sub KITonline_Click(sender As Object, e As EventArgs) Handles KITonline.Click
        OpenServerParams("KITONLINE")
    End Sub

    Private Sub KITterminalFA_Click(sender As Object, e As EventArgs) Handles KITterminalFA.Click
        OpenPayment(PaymentTypeID.KITterminalFA)
    End Sub

    Private Sub HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem.Click
        OpenPayment(PaymentTypeID.GreeceGov)
    End Sub
#End Region

#Region "TV and services"
    Private Sub TVIPMediaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TVIPMediaToolStripMenuItem.Click
        OpenServerParams("TV_IPTVMEDIA")
    End Sub

    Private Sub TvimeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TvimeToolStripMenuItem.Click
        OpenServerParams("TV_TVIME")
    End Sub

    Private Sub WinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WinkToolStripMenuItem.Click
        OpenServerParams("TV_WINK")
    End Sub

    Private Sub СинхронизацияСZajzevToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СинхронизацияСZajzevToolStripMenuItem.Click
        OpenServerParams("ZAJZEV")
    End Sub

    ''' <summary>
    ''' The program has no window or command of the Megafon SIM management: the item, which the
    ''' sync menu enables for administrators, opens nothing.
    ''' </summary>
    Private Sub УправлениеMegafonSIMToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УправлениеMegafonSIMToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' The buttons of the window's menus show their menu under them: the map button its outside
    ''' services (the map, company data), the coins the finance menu, the payment button the payment
    ''' systems and fiscal devices, the button beside it the TV services, the package the sync with
    ''' other programs, the people the clients' settings.
    ''' </summary>
    Private Sub MenuButtons_Click(sender As Object, e As EventArgs) Handles Button16.Click, FinanceButton.Click, Button4.Click, Button5.Click, Button12.Click, Button6.Click
        Dim Menus As New Dictionary(Of Control, ContextMenuStrip) From {{Button16, ContextMenuStrip2}, {FinanceButton, FinanceContext}, {Button4, OnlinePaymentContext},
                                                                        {Button5, TVContext}, {Button12, SyncContext}, {Button6, ClientsContext}}
        Menus(sender).Show(sender, New Point(0, sender.Height))
    End Sub

    ''' <summary>
    ''' The cash desk: the server's cashiers as the console holds them (Kassirs).
    ''' </summary>
    Private Sub KashiersButton_Click(sender As Object, e As EventArgs) Handles KashiersButton.Click
        Using F As New Kassirs
            F.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The permitted-hosts settings (the main window's permitted-hosts alert has the same picture).
    ''' </summary>
    Private Sub Button17_Click(sender As Object, e As EventArgs) Handles Button17.Click
        OpenServerParams("GOODHOSTS")
    End Sub
#End Region

End Class
