' Two handlers store the online-payment settings for one provider each, taken from a command
' array: index 1 is the enable flag, 2 the commission, 3 the IP-filter flag and 4 a
' semicolon-separated IP list. They act only for a non-null cashier with Administration
' permission, and otherwise do nothing.
Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_SET_ONLINE_PAYMENT_RNKB_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseRNKB = CBool(MyCommand(1))
                        .OnlinePayComm_RNKB = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseRNKBIPFilter = CBool(MyCommand(3))
                        ' Clearing first replaces the list instead of appending to it.
                        .RNKBAllowedIP.Clear()
                        .RNKBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ' The error is only logged, so fields assigned before a failed conversion or a missing
            ' index keep their new values.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_IDRAM_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseiDRAM = CBool(MyCommand(1))
                        ' This parses the same fields as the RNKB handler, into iDRAM settings.
                        .OnlinePayComm_iDRAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseiDRAMIPFilter = CBool(MyCommand(3))
                        .iDRAMAllowedIP.Clear()
                        .iDRAMAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
