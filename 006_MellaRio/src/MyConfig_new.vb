' A settings window where menu handlers open the individual settings dialogs, each mostly for an
' online-payment, TV or sync integration. Most handlers follow the same order of steps. First they
' make a 15-digit number. Then they add a "GET_..._PARAMS" command carrying that number to
' SVC_Connector.CMD_Stack. Then they open the matching dialog modally with the same number in its
' Tag, and dispose it once it closes. The discount handler differs: it checks the Administration
' permission and sends no command. The context-menu opening handler recomputes visibility and
' enabled state from MyParams and the cashier's permissions each time the menu opens.
Imports System.ComponentModel

Partial Public Class MyConfig_new
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The part of the settings the window opens on.
    ''' </summary>
    Friend Enum WhatAutoOpenInfo
        FirstTab
    End Enum

    ''' <summary>
    ''' This is the shared pattern, and the other integration handlers repeat it with only the
    ''' command name and dialog type changed. Any exception along the way goes to ErrorToLog, so a
    ''' failed enqueue or form construction never reaches the user as an unhandled error.
    ''' </summary>
    Private Sub ProstoTVToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProstoTVToolStripMenuItem.Click
        Try

            ' The call asks for 15 characters drawn from the digits 0 to 9, and the result is held
            ' as a Long. A 15-digit value such as 482019375610284 fits easily, because Long holds
            ' up to 19 digits.
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The command is the name, then Chr(1) as a separator, then the number, for example
            ' "GET_TV_PROSTO_PARAMS" & Chr(1) & "482019375610284". It is queued before the dialog
            ' is even constructed.
            SVC_Connector.CMD_Stack.Add($"GET_TV_PROSTO_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New ProstoTV_Prefences
            ' The dialog gets the same number that went into the queued command, so the two share
            ' one value for the length of this dialog.
            frm.Tag = nnoo
            frm.ShowDialog()
            ' A form shown with ShowDialog is hidden, not disposed, when it closes, so this
            ' explicit Dispose releases its window resources.
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the only handler here that checks a permission before opening its dialog. It sends
    ''' no command to the service connector.
    ''' </summary>
    Private Sub СкидкиПриСвоевременнойОплатеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СкидкиПриСвоевременнойОплатеToolStripMenuItem.Click
        Try
            ' Without the Administration permission the handler returns silently, and no dialog or
            ' message appears.
            If Not CheckPermission(CashierPermission.Administration) Then Exit Sub
            Dim frm0 As New DiscoutnSettings
            frm0.ShowDialog()
            frm0.Dispose()
            frm0 = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same request-then-dialog sequence, with GosbankSU_Prefences paired to the
    ''' GOSBANKSU command.
    ''' </summary>
    Private Sub GosbanksuToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GosbanksuToolStripMenuItem.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_GOSBANKSU_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New GosbankSU_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for MegogoTV_Prefences. The command name and form type must stay
    ''' paired here, since the number links only these two.
    ''' </summary>
    Private Sub MegogoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MegogoToolStripMenuItem.Click
        Try

            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_TV_MEGOGO_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New MegogoTV_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for the OSMP_SBRF command and dialog.
    ''' </summary>
    Private Sub СбербанкОСМПToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СбербанкОСМПToolStripMenuItem.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)


            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New OSMP_SBRF_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The handler is wired to Kassa24_kz, even though its method name says otherwise.
    ''' </summary>
    Private Sub ToolStripMenuItem5_Click(sender As Object, e As EventArgs) Handles Kassa24_kz.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_KASSA24_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Kassa24_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is Friend rather than Private, so other code in the assembly can open the
    ''' Prodamus dialog by calling it directly. The body never reads sender or e.
    ''' </summary>
    Friend Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles Prodamus_Menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_PRODAMUS_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Prodamus_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence, with GLOBALMONEY paired to GlobalMoney_Prefences.
    ''' </summary>
    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs) Handles GlobalMoneyMenu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New GlobalMoney_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is Friend like the Prodamus handler. It uses GET_BUSINESS_PARAMS, which has no
    ''' ONLINE_PAYMENT prefix.
    ''' </summary>
    Friend Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles Business_ru_Menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_BUSINESS_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New BusinessRU
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub IPTVPORTALToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IPTVPORTALToolStripMenuItem.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_TV_IPTVPORTAL_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New IPTVPORTAL_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ' This handler and several later ones pass True as the third argument to ErrorToLog,
            ' while the others pass only the exception.
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for the LugaPay dialog.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(sender As Object, e As EventArgs) Handles LugaPay_Menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_LUGAPAY_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New LugaPay
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for the SWEET TV command and Sweet_Prefences.
    ''' </summary>
    Private Sub ToolStripMenuItem10_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem10.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_TV_SWEET_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Sweet_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the label toggles the checkbox. That raises CheckedChanged, so the port field
    ''' follows through the handler below, and any exception is swallowed silently.
    ''' </summary>
    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click
        Try
            PHP_API_Check.Checked = Not PHP_API_Check.Checked
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The port field is editable only while the checkbox is checked. This runs on any change to
    ''' Checked, including the toggle made from Label4.
    ''' </summary>
    Private Sub PHP_API_Check_CheckedChanged(sender As Object, e As EventArgs) Handles PHP_API_Check.CheckedChanged
        Try
            PHP_API_Port.Enabled = PHP_API_Check.Checked
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for the RADIUS sync settings. Access is also governed by the
    ''' Enabled state set in SyncContext_Opening.
    ''' </summary>
    Private Sub СинхронизацияСFreeRADIUSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СинхронизацияСFreeRADIUSToolStripMenuItem.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_RADIUS_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New RADIUS_Pref
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' This runs on every opening of the sync context menu, so the unlock flag, platform and
    ''' permissions are read fresh each time instead of once at load.
    ''' </summary>
    Private Sub SyncContext_Opening(sender As Object, e As CancelEventArgs) Handles SyncContext.Opening
        Try
            СинхронизацияСZajzevToolStripMenuItem.Visible = MyParams.UNLOCK_ZAJZEV

            ' The grey colour depends only on MyParams.IsWin, while Enabled depends only on the
            ' permission. On a non-Windows setup with Administration rights, the item looks grey
            ' but can still be clicked.
            ToolStripMenuItem3.ForeColor = If(MyParams.IsWin, Color.Black, Color.Gray)
            ToolStripMenuItem3.Enabled = CheckPermission(CashierPermission.Administration)
            ToolStripMenuItem4.Enabled = CheckPermission(CashierPermission.Administration)
            СинхронизацияСUserSideToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
            СинхронизацияСFreeRADIUSToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
            УправлениеMegafonSIMToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
            СинхронизацияСZajzevToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for MobiDRAM_Prefences, and it logs with the extra True argument.
    ''' </summary>
    Private Sub ToolStripMenuItem11_Click(sender As Object, e As EventArgs) Handles MobiDram_Menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_MOBIDRAM_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New MobiDRAM_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' This is Friend, so it can be called from elsewhere in the assembly. It uses the CLICK
    ''' command, which is not the same as the CLICK2 command used below.
    ''' </summary>
    Friend Sub ToolStripMenuItem12_Click(sender As Object, e As EventArgs) Handles Clik_uz_Memnu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_CLICK_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Click_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for iPay_Prefences and is reachable as Friend.
    ''' </summary>
    Friend Sub ToolStripMenuItem13_Click(sender As Object, e As EventArgs) Handles iPay_ua_Menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_IPAYUA_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New iPay_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This handler sends CLICK2, not CLICK, and opens a different form, Click2_Prefences.
    ''' </summary>
    Private Sub ToolStripMenuItem14_Click(sender As Object, e As EventArgs) Handles Click2Money_menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_CLICK2_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Click2_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same sequence for the SISTEMA command and Sistema_Prefences.
    ''' </summary>
    Private Sub ToolStripMenuItem15_Click(sender As Object, e As EventArgs) Handles fc_sistema_ua_menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_ONLINE_PAYMENT_SISTEMA_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Sistema_Prefences
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try

    End Sub

    ''' <summary>
    ''' This is Friend like the other directly callable handlers. Like the Business command,
    ''' GET_INITPRO_PARAMS has no ONLINE_PAYMENT prefix.
    ''' </summary>
    Friend Sub ToolStripMenuItem16_Click(sender As Object, e As EventArgs) Handles InitPro_Menu.Click
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_INITPRO_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New InitPRO
            frm.Tag = nnoo
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
