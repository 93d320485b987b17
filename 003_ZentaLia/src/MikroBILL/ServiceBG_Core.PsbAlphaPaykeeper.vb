' Applies online-payment settings for three payment providers, one routine each, from a command
' array sent by a connected terminal. Each routine follows the same path: check the cashier's
' administration permission, copy fields 1 to 8 of the command into the shared MyParams object,
' call WriteWEBConfig(True), and then set the online-payment sync flag. Every exception is caught
' and passed to ErrorToLog, so callers receive no error.
Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Element 0 of MyCommand is never read; fields 1 to 8 map in order to enable flag, commission,
    ''' IP-filter flag, allowed IP list, minimum payment, linked IDs, standard-title flag and title.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PSB_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' With no cashier, or a cashier without administration permission, nothing is changed
            ' and no error is reported.
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePSB = MyCommand(1)
                        ' Numeric text has BadDecimalSeparator replaced with GoodDecimalSeparator
                        ' before it is stored.
                        .OnlinePayComm_PSB = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePSBIPFilter = MyCommand(3)
                        .PSBAllowedIP.Clear()
                        .PSBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        ' Remove("") drops a single empty item, such as the one from a doubled
                        ' separator or an empty field.
                        .PSBAllowedIP.Remove("")
                        .PSB_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PSB_LinkedGUIDs.Clear()
                        ' Only numeric tokens are kept, so "12;ab;;7" leaves 12 and 7.
                        For Each s As String In MyCommand(6).Split(";"c)
                            If IsNumeric(s) Then
                                .PSB_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UsePSBStdTitle = MyCommand(7)
                        .PSBTitle = MyCommand(8)
                        ' The config is written before the sync flag is raised.
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ' If the command has fewer than nine elements, an exception is thrown at the first
            ' missing index. Fields assigned before that point keep their new values, and the
            ' config is not written.
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the PSB routine, applied to the Alphabank fields.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_ALPHABANK_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseAlphabank = MyCommand(1)
                        .OnlinePayComm_Alphabank = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseAlphabankIPFilter = MyCommand(3)
                        .AlphabankAllowedIP.Clear()
                        .AlphabankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        .AlphabankAllowedIP.Remove("")
                        .Alphabank_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Alphabank_LinkedGUIDs.Clear()
                        For Each s As String In MyCommand(6).Split(";"c)
                            If IsNumeric(s) Then
                                .Alphabank_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UseAlphabankStdTitle = MyCommand(7)
                        .AlphabankTitle = MyCommand(8)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the PSB routine, applied to the PayKeeper fields.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYKEEPER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePayKeeper = MyCommand(1)
                        .OnlinePayComm_PayKeeper = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayKeeperIPFilter = MyCommand(3)
                        .PayKeeper_AllowedIP.Clear()
                        ' The PayKeeper IP list receives the same trimming and splitting shown in
                        ' the example above.
                        .PayKeeper_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        .PayKeeper_AllowedIP.Remove("")
                        .PayKeeper_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayKeeper_LinkedGUIDs.Clear()
                        For Each s As String In MyCommand(6).Split(";"c)
                            If IsNumeric(s) Then
                                .PayKeeper_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UsePayKeeperStdTitle = MyCommand(7)
                        .PayKeeperTitle = MyCommand(8)
                        WriteWEBConfig(True)
                        ' The sync flag is reached only after every step above succeeds.
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
End Namespace
