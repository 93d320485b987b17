Imports System.Data.SqlClient
Imports System.Math
Imports System.Text
Imports System.Xml
Imports Renci.SshNet
Imports ZentaLia.Core_Base
Imports ZentaLia.Payments
Imports ZentaLia.Settings
Imports ZentaLia.MikroBILL_Common
Imports ZentaLia.ServiceBG

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_SET_CASHIER_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCashiers) = True Then
                        Dim tCC As CashierInfo = FindCashierIndexFromGUID(CLng(MyCommand(2)))

                        If Not IsNothing(tCC) Then
                            Select Case Int(MyCommand(3))
                                Case 0
                                    'One param
                                    tCC.CashierFIO = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 1
                                    For i As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                                        Dim CC As CashierInfo = MyParams.CashiersList(i)
                                        If CC.GUID = tCC.GUID Then Continue For
                                        If MyCommand(4) = CC.CashierLogin Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), $"Cashier with login '{MyCommand(4)}' already exist!"})
                                            Exit Sub
                                        End If
                                    Next
                                    'One param
                                    tCC.CashierLogin = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 2
                                    'One param
                                    tCC.CashierPassword = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 3
                                    'One param
                                    tCC.CashierTel = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 4
                                    'One param
                                    tCC.CashierTel = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 5
                                    'One param
                                    tCC.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 6
                                    'One param
                                    tCC.UseMikroREMOTE = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 7
                                    'One param
                                    tCC.UseAPI_Engine = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 8
                                    'One param
                                    tCC.Comment = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 9
                                    'One param
                                    tCC.UsePHP_API = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 10
                                    'One param
                                    tCC.AvailableFrom = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 11
                                    For i As Integer = tCC.CashierGroups.Count - 1 To 0 Step -1
                                        Dim tGRP As Long = 0
                                        If IsNumeric(tCC.CashierGroups(i)) = True Then
                                            tGRP = CLng(tCC.CashierGroups(i))
                                        Else
                                            tGRP = CLng(Split(tCC.CashierGroups(i), "**")(0))
                                        End If

                                        Dim RadGroupInArrayIND As TarifInfo = FindTarifIndexFromGUID(tGRP)
                                        If Not IsNothing(RadGroupInArrayIND) Then
                                            tCC.CashierGroups.RemoveAt(i)
                                        End If
                                    Next

                                    For Each prt In MyCommand(4).Split("~")
                                        If IsNumeric(prt) = True Then
                                            If CDbl(prt) > 1000 Then
                                                If tCC.CashierGroups.IndexOf(prt) < 0 Then tCC.CashierGroups.Add(prt)
                                            End If
                                        End If
                                    Next
                                    tCC.ProcessCashierGroups()
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case 12
                                    For i As Integer = tCC.CashierGroups.Count - 1 To 0 Step -1
                                        Dim tGRP As Long = 0
                                        If IsNumeric(tCC.CashierGroups(i)) = True Then
                                            tGRP = CLng(tCC.CashierGroups(i))
                                        Else
                                            tGRP = CLng(Split(tCC.CashierGroups(i), "**")(0))
                                        End If

                                        Dim RadGroupInArrayIND As GroupInfo = FindGroupIndexFromGUID(tGRP)
                                        If Not IsNothing(RadGroupInArrayIND) Then
                                            tCC.CashierGroups.RemoveAt(i)
                                        End If
                                    Next

                                    For Each prt In MyCommand(4).Split("~")
                                        Dim tResult As New StringBuilder
                                        For Each prt2 In prt.Split("*")
                                            If IsNumeric(prt2) = True Then
                                                tResult.Append(prt2 & "**")
                                            End If
                                        Next
                                        If tResult.Length > 0 Then tCC.CashierGroups.Add(tResult.ToString.TrimEnd("*"c))
                                        tResult.Length = 0
                                        tResult = Nothing
                                    Next
                                    tCC.ProcessCashierGroups()
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
                            End Select

                            NeedToResend_Cashiers = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), $"Cashier not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_GROUP(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) = True Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim xDoc As New XmlDocument
                            xDoc.LoadXml(MyCommand(1))

                            Dim NeedToReconfig(2) As Boolean
                            Dim NewGroup As GroupInfo = SLC2.GetGroupFromXML(xDoc.FirstChild, False, 999, NeedToReconfig)
                            If Not IsNothing(NewGroup) Then
                                Dim G As GroupInfo = FindGroupIndexFromGUID(NewGroup.GUID)
                                If IsNothing(G) Then
                                    'add group
                                    CIND.CashierGroups.Add(NewGroup.GUID)
                                    CIND.ProcessCashierGroups()
                                    ' The consoles learn the cashier's new group with the cashiers.
                                    NeedToResend_Cashiers = True
                                    WriteActionLog(InitiatorAction.GroupAdd, InitiatorType.Cashier, CIND.GUID, NewGroup.GUID, 0, NewGroup.Name)

                                    MyParams.Groups.Add(NewGroup)
                                    NewGroup.NeedToSync = True
                                    Dim ToSQL As New List(Of String)
                                    Dim MassivSQLData_SendIndex As New List(Of Object)
                                    Dim MassivSQLData_SendType As New List(Of Integer)
                                    NW.MakeGroupString(MyParams.Groups.Count - 1, MassivSQLData_SendIndex, MassivSQLData_SendType, ToSQL)
                                    NW.MakeGroupString2(NewGroup, ToSQL)
                                    Try
                                        If ToSQL.Count > 0 Then AddToSQLStack(ToSQL(0))
                                        If ToSQL.Count > 1 Then AddToSQLStack(ToSQL(1))
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                Else
                                    WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.Cashier, CIND.GUID, NewGroup.GUID, 0, NewGroup.Name)
                                    'edit group
                                    Dim GIND As Integer = FindGroupIndexFromGUID2(G.GUID)
                                    If GIND > -1 Then
                                        NewGroup.NeedToSync = True
                                        Dim ToSQL As New List(Of String)
                                        Dim MassivSQLData_SendIndex As New List(Of Object)
                                        Dim MassivSQLData_SendType As New List(Of Integer)
                                        NW.MakeGroupString(GIND, MassivSQLData_SendIndex, MassivSQLData_SendType, ToSQL)
                                        NW.MakeGroupString2(NewGroup, ToSQL)
                                        Try
                                            If ToSQL.Count > 0 Then AddToSQLStack(ToSQL(0))
                                            If ToSQL.Count > 1 Then AddToSQLStack(ToSQL(1))
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try

                                        If NeedToReconfig(0) = True Or NeedToReconfig(1) = True Or NeedToReconfig(2) = True Then
                                            For iu = 0 To UsersArray.Count - 1
                                                Dim tUSR As User = UsersArray(iu)

                                                If tUSR.Billing.Group.GUID = NewGroup.GUID Then
                                                    '1. exlude user from radius 
                                                    ClearUserInRADIUS(tUSR)


                                                    For m As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                                        Try
                                                            Dim MT As MikroTikObjects = MyParams.MTikObjects(m)
                                                            For k As Integer = tUSR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                                Dim ARP_Page As IP_MAC_Info = tUSR.Autorize.IP_MAC(k)
                                                                If NeedToReconfig(0) = True Then
                                                                    ARP_Page.CheckARPrecordID(MT)
                                                                    ARP_Page.CheckDHCPrecordID(MT)
                                                                End If

                                                                If NeedToReconfig(1) = True Then
                                                                    If k = 0 Then
                                                                        If NewGroup.SyncToUserManager = True Then
                                                                            Dim CurrentID As String = ARP_Page.GetUserManagerID(MT.MyConnection.GUID)
                                                                            If CurrentID.Length > 0 Then
                                                                                Dim DA As New DelayedAction2(Nothing, tUSR.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.UserManager, Nothing, Core_Base.DelayedAction2.ActionType.Change, False)
                                                                                Core_Base.AddToActionStack(DA, MT)
                                                                            End If
                                                                        End If

                                                                    End If
                                                                End If


                                                                If NeedToReconfig(2) = True Then
                                                                    Dim CurrentID As String = ARP_Page.GetDHCPrecordID(MT.MyConnection.GUID)
                                                                    If CurrentID.Length > 0 Then
                                                                        Dim DA As New DelayedAction2(Nothing, tUSR.Autorize.IP_MAC(k), DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False)
                                                                        Core_Base.AddToActionStack(DA, MT)
                                                                    End If
                                                                End If

                                                            Next

                                                        Catch ex As Exception
                                                            ErrorToLog(ex, "", True)
                                                        End Try
                                                    Next
                                                    '2. include user to radius
                                                    InsertUserToRADIUS(tUSR)
                                                    tUSR.Billing.NeedToUpdateRecomendations = True
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                NeedToResend_Groups = True

                                For m As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MT As MikroTikObjects = MyParams.MTikObjects(m)

                                    If IsNothing(MT.MT_Sync) Then
                                        MT.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MT)}
                                    End If

                                    If Not IsNothing(MT.MT_Sync) Then
                                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                        MT.NeedToSync = True
                                    End If
                                Next
                            End If
                        Else
                            'is new group exist?
                            Dim NewGroup As GroupInfo = FindGroupIndex(MyCommand(2))
                            If IsNothing(NewGroup) Then
                                NewGroup = New GroupInfo(MyCommand(2), GetRandomString(15, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), "", 0, 0)
                                'add group
                                WriteActionLog(InitiatorAction.GroupAdd, InitiatorType.CashierAPI, CIND.GUID, NewGroup.GUID, 0, NewGroup.Name)

                                ' The group joins the cashier's groups, as the console's add does, so the
                                ' link is saved and the cashier's consoles are sent it.
                                CIND.CashierGroups.Add(NewGroup.GUID)
                                CIND.ProcessCashierGroups()
                                MyParams.Groups.Add(NewGroup)
                                SBG.SendPermissions(ConnectedTerminal)
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), $"Group with name '{MyCommand(2)}' already exist!"})
                            End If
                        End If
                        NeedToResend_Groups = True
                        ' Groups are kept in the configuration only, as tariffs are: it is saved at once.
                        SLC.SaveCFG(True)
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If

        End Try
    End Sub


End Module
End Namespace
