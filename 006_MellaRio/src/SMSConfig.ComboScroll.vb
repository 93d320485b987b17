' Routes mouse-wheel events from the SMS configuration form's combo boxes through one shared
' helper. Each non-empty wheel handler passes the event, together with TabControl1's height plus
' 70 pixels, to Core.StopComboScroll. Any exception is logged through Core.ErrorToLog instead of
' leaving the handler. The selection-change handlers have empty bodies, so choosing an item
' triggers no code in this part of the class. Handlers with a Handles clause are wired through
' WithEvents fields, while those without one run only if attached elsewhere with AddHandler.
Partial Friend Class SMSConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so its events can be bound by Handles clauses; the wheel handlers read
    ''' its Height at event time, so resizing the tab control changes the value they pass on.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl

    ''' <summary>
    ''' Wired through its Handles clause, and its body matches the other wheel handlers, so a change
    ''' to the offset or to the logging call should be made in all of them together.
    ''' </summary>
    Private Sub DelayedFeeEndSMSText3_2_MouseWheel(sender As Object, e As MouseEventArgs) Handles DelayedFeeEndSMSText3_2.MouseWheel
        Try
            ' The first argument is recomputed on each event: a tab control 400 pixels high yields
            ' 470, which is handed to StopComboScroll along with the original MouseEventArgs.
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            ' Catching here keeps an exception from escaping the WinForms event dispatch; the
            ' error is recorded and the wheel event simply ends.
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so this empty handler runs only if subscribed elsewhere with
    ''' AddHandler, and even then it does nothing.
    ''' </summary>
    Private Sub StartClientSMSText3_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Also lacks a Handles clause; its body matches the wired wheel handlers, so attaching it
    ''' gives the same StopComboScroll call and logging.
    ''' </summary>
    Private Sub StartClientSMSText3_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Bound through Handles, but the empty body means item changes on this combo run no code here.
    ''' </summary>
    Private Sub StartClientSMSText3_2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StartClientSMSText3_2.SelectedIndexChanged

    End Sub

    Private Sub StartClientSMSText3_2_MouseWheel(sender As Object, e As MouseEventArgs) Handles StartClientSMSText3_2.MouseWheel
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StopClientSMSText3_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub StopClientSMSText3_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StopClientSMSText3_2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StopClientSMSText3_2.SelectedIndexChanged

    End Sub

    Private Sub StopClientSMSText3_2_MouseWheel(sender As Object, e As MouseEventArgs) Handles StopClientSMSText3_2.MouseWheel
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ChangeTelTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChangeTelTextMessageGateway.SelectedIndexChanged

    End Sub

    Private Sub ChangeTelTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs) Handles ChangeTelTextMessageGateway.MouseWheel
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub RestorePassSMSText3_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub RestorePassSMSText3_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StopClientSMSTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StopClientSMSTextMessageGateway.SelectedIndexChanged

    End Sub

    Private Sub StopClientSMSTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs) Handles StopClientSMSTextMessageGateway.MouseWheel
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StartClientSMSTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub StartClientSMSTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub DelayedFeeEndSMSTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub DelayedFeeEndSMSTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub DelayedFeeSMSTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub DelayedFeeSMSTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub AddPaySMSTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Unlike the other wheel handlers, this body is empty, so neither a StopComboScroll call nor
    ''' logging happens for this control.
    ''' </summary>
    Private Sub AddPaySMSTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs)

    End Sub

    Private Sub SMSAlarmTextMessageGateway_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Uses the same offset of 70 over the tab control height as every other non-empty wheel
    ''' handler in this class.
    ''' </summary>
    Private Sub SMSAlarmTextMessageGateway_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SMStypeSelect_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Last of the repeated wheel handlers; a failure here is logged through the same
    ''' Core.ErrorToLog call with identical arguments as the rest.
    ''' </summary>
    Private Sub SMStypeSelect_MouseWheel(sender As Object, e As MouseEventArgs)
        Try
            Core.StopComboScroll(TabControl1.Height + 70, e)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
