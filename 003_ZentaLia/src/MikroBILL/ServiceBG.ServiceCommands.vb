Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Payment Services"

    ''' <summary>
    ''' Applies PayAnyway settings from a positional command. MyCommand(1) to MyCommand(8) hold the
    ''' fields in the order read below, and index 0 is not read. If there is no cashier, or the
    ''' cashier lacks the Administration right, the call returns with nothing changed and no reply.
    ''' A bad field throws part-way through: a missing index, text that CBool or CSng cannot
    ''' convert, or a linked id too large for Long. Fields already assigned keep their new values,
    ''' but the web configuration is not rewritten and no sync is flagged. The other handlers here
    ''' follow the same rules.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYANYWAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UsePayAnyway = CBool(MyCommand(1))
                        ' Swapping the separator before CSng lets a value sent with the other
                        ' decimal mark convert under the server's culture, so 2.5 and 2,5 both
                        ' give the same commission.
                        .OnlinePayComm_PayAnyway = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UsePayAnywayIPFilter = CBool(MyCommand(3))
                        .PayAnyway_AllowedIP.Clear()
                        .PayAnyway_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        ' Remove drops only the first "" entry. That covers the empty-field case,
                        ' but an inner ";;" still leaves further empty entries.
                        .PayAnyway_AllowedIP.Remove("")
                        .PayAnyway_MinPlat = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        ' Cleared before the loop so the sent ids replace the stored list instead
                        ' of adding to it.
                        .PayAnyway_LinkedGUIDs.Clear()

                        ' Empty and non-numeric parts are skipped, so "12;abc;;7" gives 12 and 7,
                        ' and duplicates are kept. IsNumeric also passes text such as "1.5", which
                        ' CLng rounds. It also passes values beyond the Long range, which make
                        ' CLng throw and end the update early.
                        For Each lId As String In MyCommand(6).Split(";"c)
                            If IsNumeric(lId) = True Then
                                .PayAnyway_LinkedGUIDs.Add(CLng(lId))
                            End If
                        Next

                        .UsePayAnywayStdTitle = CBool(MyCommand(7))
                        .PayAnywayTitle = MyCommand(8)

                        ' Called only after every field is assigned, so the rewritten
                        ' configuration carries the whole new set. The sync flag is set after the
                        ' write, so if the write throws the flag stays unset.
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' NonStop fields sit at MyCommand(1) to MyCommand(6). The permission and partial-update rules
    ''' are the same as for PayAnyway.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_NONSTOP_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseNonStop = CBool(MyCommand(1))
                        .NonStop_SecretCode = MyCommand(2)
                        .OnlinePayComm_NonStop = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .NonStop_Service = MyCommand(4)
                        .UseNonStopIPFilter = CBool(MyCommand(5))
                        .NonStopAllowedIP.Clear()
                        ' Empty entries are not removed here, so an empty field leaves one ""
                        ' entry in NonStopAllowedIP. The same holds for the other allowed-IP lists
                        ' below, which PayAnyway alone filters.
                        .NonStopAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' CitypaySU fields sit at MyCommand(1) to MyCommand(5), with the minimum payment read before
    ''' the commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITYPAYSU_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseCitypaySU = CBool(MyCommand(1))
                        .CitypaySU_MinPlat = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .OnlinePayComm_CitypaySU = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseCityPaySUIPFilter = CBool(MyCommand(4))
                        .CitypaySUAllowedIP.Clear()
                        .CitypaySUAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_TELCELL_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseTelCell = CBool(MyCommand(1))
                        .OnlinePayComm_TelCell = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseTelCellIPFilter = CBool(MyCommand(3))
                        .TelCellAllowedIP.Clear()
                        .TelCellAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_CITYPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseCitypay = CBool(MyCommand(1))
                        .Citypay_SecretCode = MyCommand(2)
                        .OnlinePayComm_Citypay = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .Citypay_Service = MyCommand(4)
                        .UseCityPayIPFilter = CBool(MyCommand(5))
                        .CitypayAllowedIP.Clear()
                        .CitypayAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_LUGAPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseLugaPay = CBool(MyCommand(1))
                        .OnlinePayComm_LugaPay = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseLugaPayIPFilter = CBool(MyCommand(3))
                        .LugaPayAllowedIP.Clear()
                        .LugaPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_CITY24_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseCity24 = CBool(MyCommand(1))
                        .OnlinePayComm_City24 = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseCity24IPFilter = CBool(MyCommand(3))
                        .City24AllowedIP.Clear()
                        .City24AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_MOBIDRAM_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseMobiDRAM = CBool(MyCommand(1))
                        .OnlinePayComm_MobiDRAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseMobiDramIPFilter = CBool(MyCommand(3))
                        .MobiDramAllowedIP.Clear()
                        .MobiDramAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .MobiDRAM_Token = MyCommand(5)

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' EasyPay takes eleven fields, MyCommand(1) to MyCommand(11). Minimum and maximum payment each
    ''' go through the same separator swap as the commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_EASYPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseEasypaySU = CBool(MyCommand(1))
                        .OnlinePayComm_EasypaySU = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseEasyPayIPFilter = CBool(MyCommand(3))
                        .EasyPayAllowedIP.Clear()
                        .EasyPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .EasyPayServiceID = MyCommand(5)
                        .EasyPay_MinPlat = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .EasyPay_MaxPlat = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .EasyPayInWEB = CBool(MyCommand(8))
                        .EasyPayShopID = MyCommand(9)
                        .UseEasyPayStdTitle = CBool(MyCommand(10))
                        .EasyPayTitle = MyCommand(11)

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_HAYPOST_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseHayPost = CBool(MyCommand(1))
                        .HayPostToken = MyCommand(2)
                        .OnlinePayComm_HayPost = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseHayPostIPFilter = CBool(MyCommand(4))
                        .HayPostAllowedIP.Clear()
                        .HayPostAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Tinkoff takes eleven fields. The commission is read twice, into OnlinePayComm_Tinkoff from
    ''' MyCommand(4) and into OnlinePayComm_Tinkoff2 from MyCommand(11).
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_TINKOFF_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseTinkoff = CBool(MyCommand(1))
                        .TinkoffPassword = MyCommand(2)
                        .TinkoffTerminalID = MyCommand(3)
                        .OnlinePayComm_Tinkoff = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseTinkoffIPFilter = CBool(MyCommand(5))
                        .TinkoffAllowedIP.Clear()
                        .TinkoffAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                        .TinkoffMinPlat = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        ' Cleared before the loop so the ids in MyCommand(8) replace the stored
                        ' list.
                        .Tinkoff_LinkedGUIDs.Clear()

                        ' Parsed the same way as the PayAnyway ids: non-numeric parts are skipped
                        ' and duplicates are kept.
                        For Each lId As String In MyCommand(8).Split(";"c)
                            If IsNumeric(lId) = True Then
                                .Tinkoff_LinkedGUIDs.Add(CLng(lId))
                            End If
                        Next

                        .UseTinkoffStdTitle = CBool(MyCommand(9))
                        .TinkoffTitle = MyCommand(10)
                        .OnlinePayComm_Tinkoff2 = CSng(MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Krasplat keeps two secret words, taken from MyCommand(2) and MyCommand(3).
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_KRASPLAT_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseKrasplat = CBool(MyCommand(1))
                        .KrasplatSecretWord = MyCommand(2)
                        .KrasplatSecretWord2 = MyCommand(3)
                        .OnlinePayComm_Krasplat = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseKrasplatIPFilter = CBool(MyCommand(5))
                        .KrasplatAllowedIP.Clear()
                        .KrasplatAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gorod74 takes eleven fields. The linked ids are at MyCommand(7), and the minimum payment
    ''' comes late, at MyCommand(10).
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GOROD74_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseGorod74 = CBool(MyCommand(1))
                        .Gorod74Login = MyCommand(2)
                        .Gorod74Password = MyCommand(3)
                        .OnlinePayComm_Gorod74 = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseGorod74IPFilter = CBool(MyCommand(5))
                        .Gorod74_AllowedIP.Clear()
                        .Gorod74_AllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))

                        ' Cleared before the loop so the ids in MyCommand(7) replace the stored
                        ' list.
                        .Gorod74_LinkedGUIDs.Clear()

                        ' Parsed the same way as the PayAnyway ids: non-numeric parts are skipped
                        ' and duplicates are kept.
                        For Each lId As String In MyCommand(7).Split(";"c)
                            If IsNumeric(lId) = True Then
                                .Gorod74_LinkedGUIDs.Add(CLng(lId))
                            End If
                        Next

                        .UseGorod74StdTitle = CBool(MyCommand(8))
                        .Gorod74Title = MyCommand(9)
                        .Gorod74MinPlat = CSng(MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .Gorod74ServiceID = MyCommand(11)

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Comepay fields sit at MyCommand(1) to MyCommand(5). The commission is stored in
    ''' OnlinePayComm_Compay.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_COMEPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseComepay = CBool(MyCommand(1))
                        .ComepaySecretWord = MyCommand(2)
                        .OnlinePayComm_Compay = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .UseComepayIPFilter = CBool(MyCommand(4))
                        .ComepayAllowedIP.Clear()
                        .ComepayAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Module
End Namespace
