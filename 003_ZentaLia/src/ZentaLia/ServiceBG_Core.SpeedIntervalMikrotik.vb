Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL_FOR_MIKROTIK2(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                            Exit Sub
                        End If
                    End If
                End If
                Dim ClientBD = FindIndexCore.FindTikIndexFromGUID2(CLng(MyCommand(2)))
                If IsNothing(ClientBD) = False Then
                    Dim IFaceIndex = FindIndexCore.FindInterfaceFromGUID(ClientBD, CLng(MyCommand(3)))
                    If IsNothing(IFaceIndex) = False Then
                        Dim TIP_Activation As Long = CLng(MyCommand(4))
                        Core_Base.WriteActionLog(Core_Base.InitiatorAction.MikroTikEdit, Core_Base.InitiatorType.CashierAPI, If(IsNothing(CIND), 0, CIND.GUID), ClientBD.GUID, 0, ClientBD.IP & ":" & ClientBD.Port.ToString)
                        If Int(MyCommand(5)) = 6 Then
                            Dim From As Integer = MyCommand(6)
                            Dim Till As Integer = MyCommand(7)
                            If From > Till Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"}, False) : Exit Sub

                            For km = IFaceIndex.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                Dim tmpStrB() As String = Split(IFaceIndex.TimeBilling.TimeBillingData(km), "||")
                                Dim tmpStr() As String = Split(tmpStrB(0), "  --  ")
                                If tmpStr.Length > 1 Then
                                    Dim tmpFromI As Integer = Split(tmpStr(0), ":")(0)
                                    Dim tmpTillI As Integer = Split(tmpStr(1), ":")(0)

                                    Dim m_chake As Boolean = False
                                    Dim tmpFromI2 As Integer = tmpFromI
                                    Dim tmpTillI2 As Integer = tmpTillI
                                    If tmpFromI >= From And tmpFromI <= Till Then
                                        tmpFromI2 = Till + 1
                                        m_chake = True
                                    End If
                                    If tmpTillI >= From And tmpTillI <= Till Then
                                        tmpTillI2 = From - 1
                                        m_chake = True
                                    End If
                                    If tmpTillI2 < 0 Or tmpTillI2 > 23 Or tmpFromI2 > 23 Or tmpFromI2 < 0 Or From < tmpFromI2 And Till > tmpTillI2 Or tmpFromI2 > tmpTillI2 Then
                                        Dim tmpData() As String = IFaceIndex.TimeBilling.TimeBillingData
                                        ReDim Preserve IFaceIndex.TimeBilling.TimeBillingData(IFaceIndex.TimeBilling.TimeBillingData.Length - 2)
                                        Dim indxc As Integer = 0
                                        For bi = 0 To tmpData.Length - 1
                                            If km <> bi Then
                                                IFaceIndex.TimeBilling.TimeBillingData(indxc) = tmpData(bi)
                                                indxc += 1
                                            End If
                                        Next
                                    Else
                                        If m_chake = True Then
                                            Dim tmpI202 As String = tmpFromI2
                                            Dim tmpI303 As String = tmpTillI2
                                            If tmpI202.Length = 1 Then
                                                tmpI202 = "0" & tmpI202 & ":00"
                                            Else
                                                tmpI202 &= ":00"
                                            End If
                                            If tmpI303.Length = 1 Then
                                                tmpI303 = "0" & tmpI303 & ":00"
                                            Else
                                                tmpI303 &= ":00"
                                            End If
                                            IFaceIndex.TimeBilling.TimeBillingData(km) = IFaceIndex.TimeBilling.TimeBillingData(km).Replace(tmpStr(0) & "  --  " & tmpStr(1), tmpI202 & "  --  " & tmpI303)
                                        End If
                                    End If
                                End If
                            Next

                            ReDim Preserve IFaceIndex.TimeBilling.TimeBillingData(IFaceIndex.TimeBilling.TimeBillingData.Length)
                            If MyCommand(6).Length = 1 Then MyCommand(6) = "0" & MyCommand(6) & ":00" Else MyCommand(6) &= ":00"
                            If MyCommand(7).Length = 1 Then MyCommand(7) = "0" & MyCommand(7) & ":00" Else MyCommand(7) &= ":00"
                            IFaceIndex.TimeBilling.TimeBillingData(IFaceIndex.TimeBilling.TimeBillingData.Length - 1) = MyCommand(6) & "  --  " & MyCommand(7) & "||" & MyCommand(8) & "||" & MyCommand(9) & "||" & MyCommand(10) & "||" & MyCommand(11) & "||" & GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
dsrt2:
                            IFaceIndex.TimeBilling.TopRx24h = New Single(23) {}
                            IFaceIndex.TimeBilling.TopTx24h = New Single(23) {}
                            IFaceIndex.TimeBilling.Priority24h = New Single(23) {}
                            IFaceIndex.TimeBilling.Comment24h = New String(23) {}
                            IFaceIndex.TimeBilling.Useds = New Boolean(23) {}
                            TimeBill(IFaceIndex.TimeBilling.TimeBillingData, IFaceIndex.TimeBilling.TopRx24h, IFaceIndex.TimeBilling.TopTx24h, IFaceIndex.TimeBilling.Priority24h, IFaceIndex.TimeBilling.Comment24h, IFaceIndex.TimeBilling.Useds)
                        Else
                            For km = IFaceIndex.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                Dim tmpStr() As String = Split(IFaceIndex.TimeBilling.TimeBillingData(km), "||")

                                If CLng(tmpStr(5)) = TIP_Activation Then

                                    Dim tmpI() As String = Split(tmpStr(0), "  --  ")

                                    Dim tmpI0 As Long = CLng(tmpStr(1))
                                    Dim tmpI1 As Long = CLng(tmpStr(2))
                                    Dim tmpI2 As Integer = CInt(tmpStr(3))
                                    Dim tmpI4 As String = CStr(tmpStr(4))

                                    Select Case Int(MyCommand(5))
                                        Case 0 '"OPLATA Latin As String = "Limit in
                                            tmpI0 = MyCommand(6)
                                        Case 1 '"STROKA UPLOAD Latin As String = "Limit out
                                            tmpI1 = MyCommand(6)
                                        Case 2 '"PGI Latin As String = "Priority
                                            tmpI2 = MyCommand(6)
                                        Case 3 '"COMMENT Latin As String = "Comment
                                            tmpI4 = MyCommand(6).Replace("||", "ll")
                                        Case 4 '"PERIOD_FROM_ Latin As String = "C_
                                            tmpI(0) = MyCommand(6)
                                            If tmpI(0).Length = 1 Then tmpI(0) = "0" & tmpI(0)
                                            tmpI(0) &= ":00"
                                        Case 5 '"PERIOD_TO_ Latin As String = "DO_
                                            tmpI(1) = MyCommand(6)
                                            If tmpI(1).Length = 1 Then tmpI(1) = "0" & tmpI(1)
                                            tmpI(1) &= ":00"
                                        Case 7
                                            Dim tmpData() As String = IFaceIndex.TimeBilling.TimeBillingData
                                            ReDim Preserve IFaceIndex.TimeBilling.TimeBillingData(IFaceIndex.TimeBilling.TimeBillingData.Length - 2)
                                            Dim indxc As Integer = 0
                                            For bi = 0 To tmpData.Length - 1
                                                If km <> bi Then
                                                    IFaceIndex.TimeBilling.TimeBillingData(indxc) = tmpData(bi)
                                                    indxc += 1
                                                End If
                                            Next
                                            GoTo dsrt2
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
                                            Exit Sub
                                    End Select

                                    IFaceIndex.TimeBilling.TimeBillingData(km) = tmpI(0) & "  --  " & tmpI(1) & "||" & tmpI0 & "||" & tmpI1 & "||" & tmpI2 & "||" & tmpI4 & "||" & TIP_Activation
                                    IFaceIndex.TimeBilling.TopRx24h = New Single(23) {}
                                    IFaceIndex.TimeBilling.TopTx24h = New Single(23) {}
                                    IFaceIndex.TimeBilling.Priority24h = New Single(23) {}
                                    IFaceIndex.TimeBilling.Comment24h = New String(23) {}
                                    IFaceIndex.TimeBilling.Useds = New Boolean(23) {}
                                    TimeBill(IFaceIndex.TimeBilling.TimeBillingData, IFaceIndex.TimeBilling.TopRx24h, IFaceIndex.TimeBilling.TopTx24h, IFaceIndex.TimeBilling.Priority24h, IFaceIndex.TimeBilling.Comment24h, IFaceIndex.TimeBilling.Useds)

                                    GoTo dsrt
                                End If
                            Next
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Time interval not found!"})
                            Exit Sub
dsrt:
                        End If

                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                        SBG.GetMikrotiks(ConnectedTerminal, MyCommand)

                        Core_Base.NeedToResend_MikroTiks = True
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Interface not found!"})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "MikroTik not found!"})
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub


    Friend Sub Service_SET_RENAME_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String)
        Try
            Dim Casher = ConnectedTerminal.ParentCashier
            If Not IsNothing(Casher) Then
                If Casher.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    AddToSQLStack("DELETE FROM `renamed_strings`;", False)
                    MyParams.RenameData.Clear()
                    Dim ttt As New Text.StringBuilder
                    Dim Data = Split(MyCommand(1), "||")
                    For A = 0 To Data.Length - 1 Step 2
                        If Data.Length > A + 1 Then
                            MyParams.RenameData.Add(New Settings.RenameInfo(Data(A), "", Data(A + 1)))
                            ttt.Append("INSERT INTO `renamed_strings` VALUES(" & GetWebKassaStringID(Data(A)) & ",'" & EscapeString(Data(A + 1)) & "',1);")
                        End If
                    Next
                    AddToSQLStack(ttt.ToString, False)
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_MY_VER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Link As String = MyParams.HTTP_Back
                If Not MyCommand(1) = If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 12, 1869.ToString) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If MyCommand(1) > 12 Then
                            SBG.Send(ConnectedTerminal, "ALERT_BAD", New String() {"Version mismatch! Please update MikroBILL."})
                            Exit Sub
                        Else
                            SBG.Send(ConnectedTerminal, "ALERT_BAD", New String() {"Version mismatch! Please update API_Engine."})
                            Exit Sub
                        End If
                    Else
                        If MyCommand.Length < 3 Then
                        Else
                            Dim CASH As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromLogin(MyCommand(2))
                            If IsNothing(CASH) = False Then
                                Try
                                    If Link.Length = 0 Then
                                        Dim sx() As String = Split(CASH.PersonalParams, "||")
                                        Link = sx(37)
                                    End If
                                Catch ex As Exception

                                End Try
                            Else
                                SBG.Send(ConnectedTerminal, "BAD_LOGIN" & Chr(1) & 1)
                                Exit Sub
                            End If
                        End If

                        If Link.Length < 3 Then Link = "http://localhost/"
                        SBG.Send(ConnectedTerminal, "WAIT_CORE_FILE", New String() {1869, Link})

                        If Int(MyCommand(1)) < 2 Then
                        End If
                    End If
                Else
                End If

            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

End Module
End Namespace
