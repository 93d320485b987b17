Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_ADD_TELNET(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        If MyCommand.Length > 1 Then
                            Dim xmlDoc As New XmlDocument
                            xmlDoc.LoadXml(MyCommand(1))
                            Dim TLConnection As TelnetConnectionInfo = SLC2.GetTelnetFromXML(xmlDoc.FirstChild, False, 999)
                            If Not IsNothing(TLConnection) Then
                                Dim ind As Integer = -1
                                ind = FindTelnetIndexFromGUID(TLConnection.GUID)
                                If ind < 0 Then
                                    WriteActionLog(InitiatorAction.TelnetAdd, InitiatorType.Cashier, CIND.GUID, TLConnection.GUID, 0, TLConnection.Name, TLConnection.IP & ":" & TLConnection.Port, "")
                                    MyParams.MyTelnetConnections.Add(TLConnection)
                                Else
                                    WriteActionLog(InitiatorAction.TelnetEdit, InitiatorType.Cashier, CIND.GUID, TLConnection.GUID, 0, TLConnection.Name, TLConnection.IP & ":" & TLConnection.Port, "")
                                    MyParams.MyTelnetConnections(ind) = TLConnection
                                End If
                                NeedToResend_Telnets = True
                            End If
                        End If
                    End If
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        MyCommand(3) = MyCommand(3).Trim
                        MyCommand(4) = MyCommand(4).Trim
                        For i As Integer = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                            Dim gg As TelnetConnectionInfo = MyParams.MyTelnetConnections(i)
                            If gg.Name = MyCommand(2) Then
                                'Телнет подключение с именем 'xxx' уже существует!
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Telnet connection with name '{0}' already exist!", MyCommand(2))})
                                Exit Sub
                            End If
                            If gg.IP & ":" & gg.Port = MyCommand(3) & ":" & MyCommand(4) Then
                                'Телнет подключение с IP xxx уже сущетсвует!
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Telnet connection with IP '{0}' already exist!", MyCommand(3) & ":" & MyCommand(4))})
                                Exit Sub
                            End If
                        Next
                        Dim TINF As New TelnetConnectionInfo(MyCommand(3), CInt(MyCommand(4)), MyCommand(5), MyCommand(6), 0, MyCommand(7), CType(MyCommand(8), Boolean), MyCommand(2), True, False, CInt(MyCommand(9)))
                        WriteActionLog(InitiatorAction.TelnetAdd, InitiatorType.CashierAPI, CIND.GUID, TINF.GUID, 0, TINF.Name, TINF.IP & ":" & TINF.Port, "")
                        MyParams.MyTelnetConnections.Add(TINF)
                        NeedToResend_Telnets = True
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
                UpdTarifsInDB2()
                UpdGroupsInDB2()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_ENABLE_TELNET(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        If MyCommand.Length > 1 Then
                            Dim TL As TelnetConnectionInfo = FindTelnetIndexFromGUID2(CLng(MyCommand(1)))
                            If Not IsNothing(TL) Then TL.Enabled = CBool(MyCommand(2))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_GET_ONE_TELNET(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        Dim TL As TelnetConnectionInfo = FindTelnetIndexFromGUID2(CLng(MyCommand(2)))
                        If Not IsNothing(TL) Then
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SLC3.GetTelnetConnectionXMLstring(TL)})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Telnet connection not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_SEND_EMAIL(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                        Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim th As New Thread(AddressOf WB.Go)
                        th.Start()
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_SMS_STACK_ITEM2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    Dim SB As New StringBuilder
                    SB.Append("<SMS_STACK_Items>")
                    Dim ID As Long = MyCommand(2)
                    For Each SM As SMS_SEND_INFO In MyParams.SMS_Stack
                        If Not IsNothing(SM.Usr) AndAlso SM.Usr.Autorize.ShortGUID = ID Then SB.Append(SLC3.Get_SMS_STACK_XMLstring(SM))
                    Next
                    SB.Append("</SMS_STACK_Items>")
                    If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                        SBG.Send(ConnectedTerminal, "SMS_STACK_LIST", New String() {SB.ToString})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SB.ToString})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_GET_SMS_STACK_ITEM(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    Dim SB As New StringBuilder
                    SB.Append("<SMS_STACK_Items>")
                    Dim USR As User = FindUSRindex2(MyCommand(2), Nothing, False, -1L, False)
                    If IsNothing(USR) Then MyCommand(2) = MyCommand(2).Trim
                    For Each SM As SMS_SEND_INFO In MyParams.SMS_Stack
                        If Not IsNothing(USR) And Not IsNothing(SM.Usr) Then
                            If USR.Autorize.ShortGUID = SM.Usr.Autorize.ShortGUID Then SB.Append(SLC3.Get_SMS_STACK_XMLstring(SM))
                        Else
                            Dim CellPhone As String = SM.Tel
                            If Not IsNothing(SM.Usr) Then CellPhone = SM.Usr.PersonalInfo.MobileTel.Trim
                            If MyCommand(2) = CellPhone Then
                                SB.Append(SLC3.Get_SMS_STACK_XMLstring(SM))
                            End If
                        End If
                    Next
                    SB.Append("</SMS_STACK_Items>")
                    If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                        SBG.Send(ConnectedTerminal, "SMS_STACK_LIST", New String() {SB.ToString})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SB.ToString})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_GET_SMS_STACK(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    Dim SB As New StringBuilder
                    SB.Append("<SMS_STACK_Items>")
                    For Each SM As SMS_SEND_INFO In MyParams.SMS_Stack
                        SB.Append(SLC3.Get_SMS_STACK_XMLstring(SM))
                    Next
                    SB.Append("</SMS_STACK_Items>")
                    If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                        SBG.Send(ConnectedTerminal, "SMS_STACK_LIST", New String() {SB.ToString})
                        If MyCommand.Length > 1 Then SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1)})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SB.ToString})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_REMOVE_SMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    If MyCommand.Length > 1 Then
                        If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                            For i As Integer = 1 To MyCommand.Length - 1
                                Dim ind As Integer = -1
                                ind = FindSMSinStackFromGUID(CLng(MyCommand(i)))
                                If ind > -1 Then
                                    MyParams.SMS_Stack.RemoveAt(ind)
                                End If
                            Next
                        Else
                            Dim ind As Integer = -1
                            ind = FindSMSinStackFromGUID(CLng(MyCommand(2)))
                            If ind > -1 Then
                                MyParams.SMS_Stack.RemoveAt(ind)
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "SMS not found!"})
                            End If
                        End If
                    End If
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_EDIT_SMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    Dim ind As Integer = -1
                    ind = FindSMSinStackFromGUID(CLng(MyCommand(2)))
                    If ind > -1 Then
                        Dim SM As SMS_SEND_INFO = MyParams.SMS_Stack(ind)
                        Select Case CInt(MyCommand(3))
                            Case 0 'Text
                                SM.Text = MyCommand(4)
                            Case 1 'Usr
                                SM.Usr = FindUSRindex2(MyCommand(4), Nothing, False, -1L, False)
                                SM.Tel = MyCommand(4)
                            Case 2 'SendTime
                                SM.SendTime = DateFromBinary(CLng(MyCommand(4)))
                            Case 3 'Forced
                                SM.Forced = CBool(MyCommand(4))
                            Case 4 'Tel
                                SM.Tel = MyCommand(4)
                            Case 5 'OnlyMessangers
                                SM.OnlyToMessangers = CBool(MyCommand(5))
                        End Select
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SLC3.Get_SMS_STACK_XMLstring(SM)})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "SMS not found!"})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_ADD_SMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                If (MyCommand.Length > 3 AndAlso CBool(MyCommand(3))) OrElse (Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.SendSMSorEmail) AndAlso MyCommand.Length > 1) Then
                    Dim xmlDoc As New XmlDocument
                    xmlDoc.LoadXml(MyCommand(2))
                    Dim TLConnection As SMS_SEND_INFO = SLC2.Get_SMS_STACK_FromXML(xmlDoc.FirstChild, False)
                    If Not IsNothing(TLConnection) Then
                        Dim ind As Integer = -1
                        ind = FindSMSinStackFromGUID(TLConnection.GUID)
                        If ind < 0 Then
                            MyParams.SMS_Stack.Add(TLConnection)
                        Else
                            MyParams.SMS_Stack(ind) = TLConnection
                        End If
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1)})
                    End If
                End If
            Else
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                        Dim USR As User
                        If Not CBool(MyCommand(7)) Then
                            USR = FindUSRindex2(MyCommand(2), Nothing, False, -1L, False)
                        Else
                            Dim SGUID As Long = CLng(MyCommand(2))
                            Dim sInd As Integer = 0
                            Dim UsrInd As Integer = -1
                            USR = FindUSRindexFromShortGUID(SGUID, sInd, Nothing, UsrInd)
                        End If
                        If Not IsNothing(USR) Or IsNumeric(MyCommand(2).Trim.TrimStart("+"c)) Then
                            If MyParams.Activation.NoProblem Then
                                If CBool(MyCommand(6)) Then MyCommand(3) = Translit(MyCommand(3))
                                If Int(MyCommand(4)) = 0 Then MyCommand(4) = DateToBinary(Now)
                                Dim SM As New SMS_SEND_INFO(0, MyCommand(3), USR, -1, If(IsNothing(USR), MyCommand(2), ""), True, DateFromBinary(CLng(MyCommand(4))), CBool(MyCommand(5)), -1, CBool(MyCommand(8)), False, False)
                                MyParams.SMS_Stack.Add(SM)
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SLC3.Get_SMS_STACK_XMLstring(SM)})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Activate MikroBILL to use SMS functions."})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found or bad mobile number!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_REMOVE_SMS_CARD(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        For i As Integer = 1 To MyCommand.Length - 1
                            Dim TMPSMSC As SMSCardsInfo = FindSMSCardIndexFromGUID(CLng(MyCommand(i)))
                            If Not IsNothing(TMPSMSC) Then
                                WriteActionLog(InitiatorAction.SMScardRemove, InitiatorType.Cashier, CIND.GUID, TMPSMSC.GUID, 0, TMPSMSC.Name, "", "")
                                MyParams.SMSCards.Remove(TMPSMSC)
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_ADD_SMS_CARD(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim th As New Thread(AddressOf WB.Go)
                    th.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
End Module
End Namespace
