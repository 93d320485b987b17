Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_SET_BILLING_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If CIND.CheckPermission(CashierPermission.ChangeBallance) = True Then
                    Dim UG_Indx = FindUSRindexFromShortGUID(MyCommand(2))
                    If Not IsNothing(UG_Indx) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, UG_Indx.Autorize.ShortGUID, Client:=UG_Indx.Autorize.Client)
                        Select Case Int(MyCommand(3))
                            Case = 0                       'set tariff
                                Dim indxTariff = FindTarifIndexFromGUID(MyCommand(4))
                                Dim LI = If(IsNothing(indxTariff), -1, CIND.LinkedObjects.IndexOf(indxTariff.GUID))
                                If LI < 0 Then indxTariff = Nothing
                                If IsNothing(indxTariff) = False Then
                                    If UG_Indx.Billing.Tarif.GUID <> indxTariff.GUID Then
                                        UG_Indx.Billing.ChangeTariffInitiator = CIND.GUID
                                        UG_Indx.Billing.SetTarif(indxTariff.Name, Not CBool(MyCommand(5)), False, False, False, False, False, False, False, True, False, False)
                                    End If
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tarif not found!"})
                                    Exit Sub
                                End If
                            Case = 1                        'set next tariff
                                Dim indxTariff = FindTarifIndexFromGUID(MyCommand(5))
                                Dim LI = If(IsNothing(indxTariff), -1, CIND.LinkedObjects.IndexOf(indxTariff.GUID))
                                If LI < 0 Then indxTariff = Nothing
                                If IsNothing(indxTariff) = False Then
                                    UG_Indx.Billing.NextTarif = indxTariff.GUID
                                    UG_Indx.Billing.NextTarifChangeDate = DateFromBinary(MyCommand(4))
                                    UG_Indx.Billing.PayWithAdminsChangeTarif = MyCommand(6)
                                    If MyCommand.Length > 7 Then
                                        UG_Indx.Billing.NextTariffAtPayTime = MyCommand(7)
                                    End If
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tarif not found!"})
                                    Exit Sub
                                End If
                            Case = 2                        'set next tariff change date
                                Dim dt As Date = DateFromBinary(MyCommand(4))
                                UG_Indx.Billing.NextTarifChangeDate = dt
                            Case = 3                        'set group
                                Dim indxGroup = FindGroupIndexFromGUID(CLng(MyCommand(4)))
                                Dim LI = If(IsNothing(indxGroup), -1, CIND.LinkedObjects.IndexOf(indxGroup.GUID))
                                If LI < 0 Then indxGroup = Nothing
                                If IsNothing(indxGroup) = False Then
                                    UG_Indx.Billing.SetGroup(indxGroup.Name, False, False, True)
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"})
                                    Exit Sub
                                End If
                            Case = 4                        'set personal credit
                                MyCommand(4) = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                UG_Indx.Billing.PersonalCredit = MyCommand(4)
                            Case = 5                        'set personal credit algoritm
                                UG_Indx.Billing.PersonalCreditAlgoritm = CInt(MyCommand(4))
                            Case = 6                        'set personal fee
                                MyCommand(4) = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                UG_Indx.Billing.PersonalFee = MyCommand(4)
                            Case = 7                        'set personal fee algoritm
                                UG_Indx.Billing.PersonalFeeAlgoritm = CInt(CSng(MyCommand(4)))
                            Case = 8                        'set interface name
                                For a = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    For b = MyParams.ConnectParams(a).InterfaceBallance.Count - 1 To 0 Step -1
                                        If MyParams.ConnectParams(a).InterfaceBallance(b).GUID = CLng(MyCommand(4)) Then
                                            UG_Indx.Autorize.InterfaseName = MyParams.ConnectParams(a).InterfaceBallance(b).InterfaceName
                                        End If
                                    Next
                                Next
                            Case = 9                        'set personal credit plane disable
                                UG_Indx.Billing.PersonalCreditPlaneDisable = MyCommand(4)
                            Case = 10                       'set personal fee plane disable
                                UG_Indx.Billing.PersonalFeePlaneDisable = MyCommand(4)
                            Case = 11                       'set personal credit period disable data
                                UG_Indx.Billing.PersonalCreditDisableTime = DateFromBinary(MyCommand(4))
                            Case = 12                       'set personal fee period disable data
                                UG_Indx.Billing.PersonalFeeDisableTime = DateFromBinary(MyCommand(4))
                            Case = 13                       'set creation date
                                UG_Indx.Billing.CreationDate = DateFromBinary(MyCommand(4))
                            Case = 14                       'set router name
                                UG_Indx.Billing.WAN_Interface = MyCommand(4)
                            Case = 15                       'set PersonalCreditDisableAtTariffChanged
                                UG_Indx.Billing.PersonalCreditDisableAtTariffChanged = MyCommand(4)
                            Case = 16                       'set PersonalFeeDisableAtTariffChanged
                                UG_Indx.Billing.PersonalFeeDisableAtTariffChanged = MyCommand(4)
                            Case = 17                       'set money account
                                Dim indxMoneyAccount = FindMoneyAccountFromGUID(MyCommand(4))
                                If IsNothing(indxMoneyAccount) = False Then
                                    UG_Indx.Billing.MoneyAccount = indxMoneyAccount.GUID
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Money account not found!"})
                                    Exit Sub
                                End If
                            Case Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown property!"})
                                Exit Sub
                        End Select
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                        Exit Sub
                    End If
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch exc As Exception
            ErrorToLog(exc)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), exc.Message & NewLineConst & exc.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
