' Applies an administrator's PayAnyway online-payment settings, read from fixed positions in the
' command array, to the shared MyParams object, then saves the web config and flags online payment
' settings for syncing.
Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Payment Services"

    Friend Sub Service_SET_ONLINE_PAYMENT_PAYANYWAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                ' Callers without the Administration permission, or with no cashier, change
                ' nothing.
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UsePayAnyway = CBool(MyCommand(1))
                        .OnlinePayComm_PayAnyway = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UsePayAnywayIPFilter = CBool(MyCommand(3))
                        .PayAnyway_AllowedIP.Clear()
                        .PayAnyway_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .PayAnyway_AllowedIP.Remove("")
                        .PayAnyway_MinPlat = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .PayAnyway_LinkedGUIDs.Clear()

                        For Each lId As String In MyCommand(6).Split(";"c)
                            ' Non-numeric parts are skipped, so an empty field leaves the linked
                            ' list empty.
                            If IsNumeric(lId) = True Then
                                .PayAnyway_LinkedGUIDs.Add(CLng(lId))
                            End If
                        Next

                        .UsePayAnywayStdTitle = CBool(MyCommand(7))
                        .PayAnywayTitle = MyCommand(8)

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ' A missing or unconvertible field stops here: earlier fields stay changed, but
            ' nothing is written or flagged for sync.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Module
End Namespace
