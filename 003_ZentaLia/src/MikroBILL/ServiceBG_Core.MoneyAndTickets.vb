Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Text.RegularExpressions
Imports System.Diagnostics
Imports Newtonsoft.Json
Imports System.ServiceModel
Imports System.Security

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Удаляет клиента из хадлера блокировки фидов после отключения тарифа
    ''' </summary>
    ''' <param name="MyCommand"></param>
    ''' <remarks></remarks>
    Friend Sub Waiter_REMOVE_FROM_BLOCK_TARIFF(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCahs As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCahs) Then
                    If ParentCahs.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i As Integer = 1 To MyCommand.Length - 1

                                Dim qcid As Long = CLng(MyCommand(i))
                                Dim usridx As User = FindIndexCore.FindUSRindexFromShortGUID(qcid, 0, Nothing, -1)
                                If Not IsNothing(usridx) Then
                                    Core_Base.RemoveFromBlockTarif(usridx, InitiatorType.Cashier, ParentCahs.GUID)
                                End If
                            Next
                        Else
                            Dim CID As Long = CLng(MyCommand(2))
                            Dim usridx As User = FindIndexCore.FindUSRindexFromShortGUID(CID, 0, Nothing, -1)
                            If Not IsNothing(usridx) Then
                                Core_Base.RemoveFromBlockTarif(usridx, InitiatorType.CashierAPI, ParentCahs.GUID)
                                WBG.Send(ConnectedTerminal, "WAITER" & BadSplitter & MyCommand(1) & BadSplitter & True, False, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & "Client not found!", False, Nothing, Nothing)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & String.Format(Core_Base.Strings(1125), ParentCahs.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Установает следующие дополнительные компоненты адреса
    ''' >"Параметры адреса" [Длина коротого адреса] [Использовать префикс номера квартиры] [Префикс номера квартиры]
    ''' </summary>
    ''' <param name="MyCommand"></param>
    ''' <remarks></remarks>
    Friend Sub Waiter_SET_ADDRESS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCahs As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If ParentCahs.CheckPermission(CashierPermission.ShowPersonalInfo) Then
                    If IsNumeric(MyCommand(1)) Then
                        Dim NewDataAvail As Boolean = If(MyParams.ShortAddressSize <> CDbl(MyCommand(1)), True, False) _
                        Or If(MyParams.UseApartmentPrefix <> CBool(MyCommand(2)), True, False) _
                        Or If(MyParams.ApartmentPrefix <> MyCommand(3), True, False)
                        If NewDataAvail Then
                            MyParams.ShortAddressSize = CInt(MyCommand(1))
                            MyParams.UseApartmentPrefix = CBool(MyCommand(2))
                            MyParams.ApartmentPrefix = MyCommand(3)

                            ''Надо бы пересчитать адреса
                            For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                Dim UI As User = UsersArray(i)
                                Core_Base.GetAddressFromComponents(UI, False, False)
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' меняет настрокий биллинговой системы
    ''' >"Конфигурация денег" [Имя валюты] [Размер блокировочного платежа] [Время списания периодики] [Печатать оплаченные расчетные периоды (месяцы.года) вместо тарифа]
    ''' [Округлять рекомендации в сторону кредита] [Округлять рекомендации до целых] [Округлять рекомендации выше стоимости тарифа] [Количество дней до платежа, когда пользователь получает рекомендации]
    ''' [Накрутка на рекомендации] [Интервал сохранения денег за трафик] [VAT %] [Режим предоставления скидок] [Разрешать доступ к интернет на выходных]
    ''' </summary>
    Friend Sub Waiter_SET_MONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim ParentCahs As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(ParentCahs) Then
                If ParentCahs.CheckPermission(CashierPermission.Administration) Then
                    MyParams.CurrencyName = MyCommand(1)
                    MyParams.BlockMoneySize = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                    Dim NeedToUpdate As Boolean = MyParams.FeeTime <> MyCommand(3)
                    MyParams.FeeTime = MyCommand(3)
                    MyParams.PrintPaymentMonth = CBool(MyCommand(4))
                    MyParams.RocomendedSummWithCredit = CBool(MyCommand(5))
                    MyParams.RocomendedSummOnInteger = CBool(MyCommand(6))
                    MyParams.RocomendedSummGretherTariff = CBool(MyCommand(7))
                    MyParams.DaysBeforePay = CInt(MyCommand(8))
                    MyParams.RecMarkup = CSng(MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    MyParams.TrafficMoneySaveInterval = CInt(MyCommand(10))
                    MyParams.GlobalVAT = CSng(MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    MyParams.MonthDiscountType = CInt(MyCommand(12))
                    Dim SyncAPI As Boolean = MyParams.AllowAccessOnWeekend <> CBool(MyCommand(13))
                    MyParams.AllowAccessOnWeekend = CBool(MyCommand(13))
                    If MyParams.TrafficMoneySaveInterval < 5 Then MyParams.TrafficMoneySaveInterval = 5
                    Core_Base.WriteActionLog(InitiatorAction.MoneyConfigChanged, InitiatorType.Cashier, ParentCahs.GUID, 0, 0, "", "", "")
                    If SyncAPI Then
                        Try
                            For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim UI As MikroTikObjects = MyParams.MTikObjects(i)
                                UI.NeedToSync = True
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                    ''Пересчитываем рекомендации если нужно
                    If NeedToUpdate Then
                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                            Dim U As User = UsersArray(i)
                            U.Billing.NeedToUpdateRecomendations = True
                            If U.Billing.Tarif.TarifFeeTime = Settings.TarifInfo.TarifFeeTimeType.ModeDefault Then
                                Dim DaysNegtive As New List(Of Date)
                                Dim DaysPositive As New List(Of Date)
                                DaysNegtive.AddRange(U.Billing.DaysInLastMonthWithNegativeBallance2)
                                DaysPositive.AddRange(U.Billing.DaysInLastMonthWithPositiveBallance2)
                                BG_Fee.CheckTariffFeeExist(U, DaysNegtive, DaysPositive, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)
                                Core_Base.UpdateUserInREMOTE(U, Nothing, -1)
                            End If
                        Next
                    Else
                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                            Dim U As User = UsersArray(i)
                            U.Billing.NeedToUpdateRecomendations = True
                        Next
                    End If
                    MyParams.NeedToSync_Config_Finance = True

                    Core_Base.WriteWEBConfig(True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    Friend Sub Waiter_RENEW_IP(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim ParentCahs As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                For i As Integer = 1 To MyCommand.Length - 1
                    Dim CID As Long = CLng(MyCommand(i))
                    Dim usridx As User = FindIndexCore.FindUSRindexFromShortGUID(CID, 0, Nothing, -1)
                    If Not IsNothing(usridx) Then
                        Core_Base.WriteActionLog(InitiatorAction.ClientIPrefreshed, InitiatorType.Cashier, ParentCahs.GUID, usridx.Autorize.ShortGUID, 0, usridx.Autorize.Client, "", "")
                        Core_Base.RenewClientIP(usridx, 0, -1)
                    End If
                Next
            Else
                For i As Integer = 2 To MyCommand.Length - 2 Step 2
                    Dim CID As Long = CLng(MyCommand(i))
                    Dim usridx As User = FindIndexCore.FindUSRindexFromShortGUID(CID, 0, Nothing, -1)
                    If Not IsNothing(usridx) Then
                        Dim accidx As Integer = FindIndexCore.FindAccIndex2(usridx, CInt(MyCommand(i + 1)))
                        If accidx > -1 Then
                            Dim SS As String = Core_Base.RenewClientIP(usridx, 0, accidx)
                            Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, ParentCahs.GUID, usridx.Autorize.ShortGUID, accidx, usridx.Autorize.Client, "", "")
                            WBG.Send(ConnectedTerminal, "WAITER" & BadSplitter & MyCommand(1) & BadSplitter & True & BadSplitter & SS, False, Nothing, Nothing)
                        Else
                            Dim qE As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & "Unknown parameter!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1, False)
                            If Not IsNothing(qE) Then
                                ConnectedTerminal.CMD_Stack.Add(qE)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & "Client not found!", False, Nothing, Nothing)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & BadSplitter & MyCommand(1) & BadSplitter & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Отправляет у пдоключенных клиентов новый список типов талона у облолком
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="MyCommand"></param>
    ''' <remarks></remarks>
    Friend Sub Waiter_SET_TICKETS_TYPE(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)

        Try
            Dim SQL As New SQL("", False, False, False, True, False, False, False, True, False, 0)
            Dim CID As New List(Of Long)
            For i As Integer = 1 To MyCommand.Length - 1
                If MyCommand(i).Trim.Length > 0 Then
                    Dim ArrT() As String = Split(MyCommand(i), "**")
                    If ArrT.Length > 3 Then
                        If IsNumeric(ArrT(1)) And IsNumeric(ArrT(3)) Then
                            If CLng(ArrT(3)) >= 0 Then
                                CID.Add(CLng(ArrT(3)))
                                Dim pp As List(Of Object()) = SQL.ReadSQLQuery("SELECT `id` FROM `ticket_types` WHERE `pos` = '" & ArrT(3) & "';", False)
                                If pp.Count > 0 Then
                                    SQL.ExecuteSQL("UPDATE `ticket_types` SET `name` = '" & Core_Base.EscapeString(ArrT(0)) & "', `days_to_expired` = '" & ArrT(1) & "', `visible` = '" & Core_Base.EscapeString(ArrT(2)) & "', `pos` = '" & ArrT(3) & "' WHERE `id` = '" & pp(0)(0) & "';", False)
                                Else
                                    SQL.ExecuteSQL(String.Format("INSERT INTO `ticket_types` (`name`,`days_to_expired`,`visible`,`pos`) VALUES ('{0}','{1}','{2}','{3}')", Core_Base.EscapeString(ArrT(0)), ArrT(1), Core_Base.EscapeString(ArrT(2)), ArrT(3)), False)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            Dim VR As List(Of Object()) = SQL.ReadSQLQuery("SELECT `id`, `name`,`days_to_expired`,`visible`,`pos` FROM `ticket_types` ORDER BY `pos` ASC;", False)
            If Not IsNothing(VR) Then
                MyParams.TicketsTypes.Clear()
                For i As Integer = 0 To VR.Count - 1
                    Try
                        Dim CT As New Settings.TicketsTypeInfo(CStr(VR(i)(1)), CInt(VR(i)(2)), CBool(VR(i)(3)))
                        MyParams.TicketsTypes.Add(CT)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If
            VR = SQL.ReadSQLQuery("SELECT `id`, `pos` FROM `ticket_types`;", False)
            For i As Integer = 0 To VR.Count - 1
                If CID.IndexOf(CLng(VR(i)(1))) < 0 Then
                    SQL.ReadSQLQuery("DELETE FROM `ticket_types` WHERE `id` = '" & VR(i)(0) & "';", False)
                End If
            Next
            Core_Base.WriteWEBConfig(True)

            '' отправляем обновленные типы талонов
            Dim st As String = ""
            For Each CTicket As Settings.TicketsTypeInfo In MyParams.TicketsTypes
                st &= CTicket.Name & "**" & CTicket.DaysToExpired & "**" & Int(CTicket.IsVisible) & "**" & CTicket.ID & ";"
            Next
            st = st.TrimEnd(";"c)
            If IsNothing(st) Then st = ""
            For i As Integer = ConnectedTerminals.Count - 1 To 0 Step -1
                Try
                    If Not ConnectedTerminals(i).TerminalGUID = ConnectedTerminal.TerminalGUID Then
                        WBG.Send(ConnectedTerminals(i), "SET_TICKETS_TYPE" & BadSplitter & st, False, Nothing, Nothing)
                    End If
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
End Module
End Namespace
