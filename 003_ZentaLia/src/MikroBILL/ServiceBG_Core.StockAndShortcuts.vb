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

End Module
End Namespace
