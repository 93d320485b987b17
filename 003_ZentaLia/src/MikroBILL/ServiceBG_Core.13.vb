Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_REMOVE_SHORTCUT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'REMOVE_SHORTCUT
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim SHC As ShortcutInfo = FindShortcuts(MyCommand(1))
                        If Not IsNothing(SHC) Then
                            WriteActionLog(InitiatorAction.ShortcutRemove, InitiatorType.Cashier, CIND.GUID, SHC.GUID, 0, SHC.Name)
                            MyParams.Shortcuts.Remove(SHC)
                        End If
                        NeedToResend_Shortcuts = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_SHORTCUT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'ADD_SHORTCUT
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim XDoc As New Xml.XmlDocument : XDoc.LoadXml(MyCommand(1))
                        Dim NewShortcut As ShortcutInfo = SLC2.GetShortcutFromXML(XDoc.FirstChild, False)
                        If Not IsNothing(NewShortcut) Then
                            Dim SHC As ShortcutInfo = FindShortcuts(NewShortcut.GUID)
                            If Not IsNothing(SHC) Then
                                WriteActionLog(InitiatorAction.ShortcutEdit, InitiatorType.Cashier, CIND.GUID, SHC.GUID, 0, SHC.Name)
                            Else
                                WriteActionLog(InitiatorAction.ShortcutAdd, InitiatorType.Cashier, CIND.GUID, NewShortcut.GUID, 0, NewShortcut.Name)
                                MyParams.Shortcuts.Add(NewShortcut)
                            End If
                            NeedToResend_Shortcuts = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_REFRESH_STOCK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'REFRESH_STOCK
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessStock) Then NeedToResend_Stock = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_REMOVE_SKLAD_TYPE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'REMOVE_SKLAD_TYPE 
        Try
            If Not IsNothing(CIND) Then
                WriteActionLog(InitiatorAction.StockItemRemove, InitiatorType.Cashier, CIND.GUID, CLng(MyCommand(1)), 0, MyCommand(2))
                NeedToResend_StockTypes = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_EDIT_SKLAD_TYPE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'EDIT_SKLAD_TYPE 
        Try
            If Not IsNothing(CIND) Then WriteActionLog(InitiatorAction.StockItemEdit, InitiatorType.Cashier, CIND.GUID, CLng(MyCommand(1)), 0, MyCommand(2))
            NeedToResend_StockTypes = True
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_SKLAD_TYPE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'ADD_SKLAD_TYPE 
        Try
            If Not IsNothing(CIND) Then WriteActionLog(InitiatorAction.StockItemAdd, InitiatorType.Cashier, CIND.GUID, CLng(MyCommand(1)), 0, MyCommand(2))
            NeedToResend_StockTypes = True
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_MOVE_FIELD(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'MOVE_FIELD 
        Try
            Dim LastIndex As Integer = FindFields3(MyCommand(1))
            Dim NewIndex As Integer = FindFields3(MyCommand(2))
            If (LastIndex > -1) And (NewIndex > -1) Then
                Dim TMPField As Fields = MyParams.FieldsList.Item(LastIndex)
                MyParams.FieldsList.Item(LastIndex) = MyParams.FieldsList.Item(NewIndex)
                MyParams.FieldsList.Item(NewIndex) = TMPField
                NeedToResend_Fields = True
                AddToSQLStack("UPDATE `fields` SET `pos`=" & LastIndex & " WHERE `id`=" & MyParams.FieldsList(LastIndex).GUID & ";")
                AddToSQLStack("UPDATE `fields` SET `pos`=" & NewIndex & " WHERE `id`=" & MyParams.FieldsList(NewIndex).GUID & ";")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_REMOVE_FIELD(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'REMOVE_FIELD
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim FoundedField As Fields = FindFields(MyCommand(1))
                        If Not IsNothing(FoundedField) Then
                            WriteActionLog(InitiatorAction.FieldRemove, InitiatorType.Cashier, CIND.GUID, FoundedField.GUID, 0, FoundedField.FieldName)
                            AddToSQLStack("DELETE FROM `fields` WHERE `id`=" & FoundedField.GUID & ";")
                            MyParams.FieldsList.Remove(FoundedField)
                        End If
                        UpdateFields(New SQL("", False, False, False, True, False, False, False, True, False, 0), Nothing, 1, False)
                        NeedToResend_Fields = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_FIELD(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'ADD_FIELD
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim XDoc As New Xml.XmlDocument : XDoc.LoadXml(MyCommand(1))
                        Dim NewField As Fields = SLC2.GetFieldsFromXML(XDoc.FirstChild, False)
                        If Not IsNothing(NewField) Then
                            SyncLock MyParams.FieldsList
                                Dim SF As Fields = FindFields(NewField.GUID)
                                If Not IsNothing(SF) Then
                                    SF.FieldName = NewField.FieldName
                                    WriteActionLog(InitiatorAction.FieldEdit, InitiatorType.Cashier, CIND.GUID, NewField.GUID, 0, NewField.FieldName)
                                Else
                                    WriteActionLog(InitiatorAction.FieldAdd, InitiatorType.Cashier, CIND.GUID, NewField.GUID, 0, NewField.FieldName)
                                    MyParams.FieldsList.Add(NewField)
                                End If
                                UpdateFields(Nothing, NewField, 1, False)
                            End SyncLock
                            NeedToResend_Fields = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_SET_FIELD_VALUE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'SET_FIELD_VALUE
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessStock) Then
                    If MyCommand.Length > 4 Then
                        Dim IDX As User = FindUSRindexFromShortGUID(MyCommand(1))
                        If Not IsNothing(IDX) Then
                            Dim F As User.PersonalInfo2.FieldsAndValues = FindFieldInUser(IDX, CLng(MyCommand(2)))
                            Dim Splits As Object = Split(MyCommand(3), "||")
                            Dim NewFieldValue As Object = {""}
                            If Splits.Length = 3 Then
                                Splits(2) = Splits(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                If IsNumeric(Splits(1)) And IsNumeric(Splits(2)) Then
                                    NewFieldValue = {Splits(0), CLng(Splits(1)), CDec(Splits(2))}
                                End If
                            ElseIf Splits.Length = 2 Then
                                If IsNumeric(Splits(1)) Then
                                    NewFieldValue = {Splits(0), CLng(Splits(1)), 1}
                                End If
                            End If
                            If Not IsNothing(F) Then
                                F.FieldValue = NewFieldValue
                            Else
                                Dim NewFV As New User.PersonalInfo2.FieldsAndValues(CLng(MyCommand(2)), NewFieldValue, CInt(MyCommand(4)))
                                If Not IsNothing(NewFV) Then IDX.PersonalInfo.Fields.Add(NewFV)
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_MOVE_SPEEDTEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'MOVE_SPEEDTEST
        Try
            Dim LastIndex As Integer = FindSpeedTestFromGUID2(MyCommand(1))
            Dim NewIndex As Integer = FindSpeedTestFromGUID2(MyCommand(2))
            If (LastIndex > -1) And (NewIndex > -1) Then
                Dim TMPSpeedTest As SpeedTestInfo = MyParams.SpeedTest.Item(LastIndex)
                MyParams.SpeedTest.Item(LastIndex) = MyParams.SpeedTest.Item(NewIndex)
                MyParams.SpeedTest.Item(NewIndex) = TMPSpeedTest
            End If
            NeedToUpdate_SpeedTests = True
            WriteWEBConfig(True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_REMOVE_SPEEDTEST(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'REMOVE_SPEEDTEST
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim ST As SpeedTestInfo = FindSpeedTestFromGUID(MyCommand(1))
                        If Not IsNothing(ST) Then
                            WriteActionLog(InitiatorAction.SpeedTestRemove, InitiatorType.Cashier, CIND.GUID, ST.GUID, 0, ST.URL, ST.Name)
                            MyParams.SpeedTest.Remove(ST)
                        End If
                        NeedToUpdate_SpeedTests = True
                        WriteWEBConfig(True)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_SPEEDTEST(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'ADD_SPEEDTEST
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim XDoc As New Xml.XmlDocument : XDoc.LoadXml(MyCommand(1))
                        Dim NewSpeedTest As SpeedTestInfo = SLC2.GetSpeedTestFromXML(XDoc.FirstChild, False)
                        If Not IsNothing(NewSpeedTest) Then
                            Dim OLD_ST As SpeedTestInfo = FindSpeedTestFromGUID(NewSpeedTest.GUID)
                            If IsNothing(OLD_ST) Then
                                WriteActionLog(InitiatorAction.SpeedTestAdd, InitiatorType.Cashier, CIND.GUID, NewSpeedTest.GUID, 0, NewSpeedTest.URL, NewSpeedTest.Name)
                                MyParams.SpeedTest.Add(NewSpeedTest)
                            Else
                                WriteActionLog(InitiatorAction.SpeedTestEdit, InitiatorType.Cashier, CIND.GUID, OLD_ST.GUID, 0, OLD_ST.URL, OLD_ST.Name)
                            End If
                            NeedToUpdate_SpeedTests = True
                            WriteWEBConfig(True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_GET_SPEEDTESTS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'GET_SPEEDTESTS
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        SBG.GetSpeedTest(ConnectedTerminal, MyCommand)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    Friend Sub Service_REMOVE_BONUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'REMOVE_BONUS
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim B As Integer = -1
                        B = FindPayBonusFromGUID(MyCommand(1))
                        If B > -1 Then
                            WriteActionLog(InitiatorAction.BonusRemove, InitiatorType.Cashier, CIND.GUID, MyParams.PayBonuses(B).GUID, 0, CStr(Math.Round(MyParams.PayBonuses(B).PaySize, 2, MidpointRounding.AwayFromZero)))
                            MyParams.PayBonuses.RemoveAt(B)
                        End If
                        NeedToResend_Bonuses = True
                        MyParams.NeedToSync_Config_Finance = True
                        WriteWEBConfig(True)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_BONUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo) 'ADD_BONUS
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim XDoc As New Xml.XmlDocument : XDoc.LoadXml(MyCommand(1))
                        Dim NewBonus As BonusInfo = SLC2.GetPayBonusFromXML(XDoc.FirstChild, False)
                        If Not IsNothing(NewBonus) Then
                            Dim B As Integer = -1
                            B = FindPayBonusFromGUID(NewBonus.GUID)
                            If B < 0 Then
                                WriteActionLog(InitiatorAction.BonusAdd, InitiatorType.Cashier, CIND.GUID, NewBonus.GUID, 0, CStr(Math.Round(NewBonus.PaySize, 2, MidpointRounding.AwayFromZero)))
                                MyParams.PayBonuses.Add(NewBonus)
                            Else
                                WriteActionLog(InitiatorAction.BonusEdit, InitiatorType.Cashier, CIND.GUID, NewBonus.GUID, 0, CStr(Math.Round(NewBonus.PaySize, 2, MidpointRounding.AwayFromZero)))
                                MyParams.PayBonuses.Item(B) = NewBonus
                            End If
                            NeedToResend_Bonuses = True
                            MyParams.NeedToSync_Config_Finance = True
                            WriteWEBConfig(True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
