Imports System.IO

Namespace ZentaLia
' The server's handlers of the remote console's commands that had none: each reads the fields in
' the order the console's caller writes them and answers the command's tag (WAITER) where the
' caller waits for one.
Partial Module ServiceBG_Core

#Region "Edits the add handlers take"
    ''' <summary>
    ''' The console's cashier, group and router windows send their edits as EDIT_…; the add
    ''' handlers take a record whose GUID is known as an edit.
    ''' </summary>
    Friend Sub Service_EDIT_CASHIER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Service_ADD_CASHIER(ConnectedTerminal, SBG, MyCommand, CIND)
    End Sub

    ''' <summary>
    ''' COLUMNS_LIST from a console: the client list's layout its column picker left
    ''' ("ColumnID||width||position||…"), kept as the cashier's and sent back at the next logon.
    ''' </summary>
    Friend Sub Service_COLUMNS_LIST(ConnectedTerminal As Settings.ConnectedTerminalInfo, MyCommand() As String, CIND As Settings.CashierInfo)
        If Not IsNothing(CIND) And MyCommand.Length > 1 Then CIND.InitialColumnsParams = MyCommand(1)
    End Sub

    Friend Sub Service_EDIT_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Service_ADD_GROUP(ConnectedTerminal, SBG, MyCommand, CIND)
    End Sub

    Friend Sub Service_EDIT_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Service_ADD_MIKROTIK(ConnectedTerminal, SBG, MyCommand, CIND)
    End Sub

    ''' <summary>
    ''' EDIT_CASHIER_GROUP (CashierGroupItem XML): the group replaces the one of its GUID or is
    ''' added, and the consoles get the cashiers and their groups again.
    ''' </summary>
    Friend Sub Service_EDIT_CASHIER_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.ProcessCashiers) Then Exit Sub
            Dim Doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
            Doc.LoadXml(MyCommand(1))
            Dim G As Settings.CashierGroupInfo = SLC2.GetCashierGroupFromXML(Doc.FirstChild)
            If IsNothing(G) Then Exit Sub
            SyncLock MyParams.CashierGroups
                MyParams.CashierGroups.RemoveAll(Function(X) X.GUID = G.GUID)
                MyParams.CashierGroups.Add(G)
            End SyncLock
            SyncLock SBG.ConnectedTerminals
                For Each T In SBG.ConnectedTerminals
                    SBG.SendCashiers(T, {})
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Payments"
    ''' <summary>
    ''' CORRECT_PAYMENT (tag, row, client, new sum, recalculate, comment, date as DateToBinary,
    ''' set operator): the row of `moneys` takes the new sum, date and comment; with recalculate
    ''' the client's balance changes by the difference to the sum the row had.
    ''' </summary>
    Friend Sub Service_CORRECT_PAYMENT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.EditMoneyStat) Then Exit Sub
            Dim U As User = FindUSRindexFromShortGUID(CLng(MyCommand(3)))
            If IsNothing(U) Then Exit Sub
            Dim SQLobj As New SQL("")
            Dim Old As List(Of Object()) = SQLobj.ReadSQLQueryParams("SELECT `cash` FROM `moneys` WHERE `uid` = @p0;", False, CLng(MyCommand(2)))
            Dim OldSumm As String = If(IsNothing(Old) OrElse Old.Count = 0, MyCommand(4), CStr(Old(0)(0)))
            Dim Values As Object() = {MyCommand(4), OldSumm, Nothing, Nothing, Nothing, DateFromBinary(CLng(MyCommand(7))), Nothing, Nothing, MyCommand(6)}
            CorrectPayment(MyCommand(2), U, Values, SQLobj, CBool(MyCommand(5)), "moneys", True, CIND.GUID, CBool(MyCommand(8)))
            SQLobj.ConnectionClose()
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' INSERT_PAYMENT (tag, clients "GUID|GUID…" — a client's ShortGUID or a money account's GUID,
    ''' -1 for every client the cashier sees —, recalculate, date and previous date as Unix time,
    ''' previous sum, sum, comment): a payment row for each client, with recalculate on its balance.
    ''' </summary>
    Friend Sub Service_INSERT_PAYMENT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.EditMoneyStat) Then Exit Sub
            Dim Visible As List(Of User) = Waiter_BG.VisibleUsers(UsersArray, CIND)
            Dim Usrs As New List(Of User)
            If MyCommand(2) = "-1" Then
                Usrs.AddRange(Visible)
            Else
                For Each ID In MyCommand(2).Split("|"c)
                    Dim G As Long = CLng(ID)
                    Usrs.AddRange(Visible.Where(Function(U) U.Autorize.ShortGUID = G Or U.Billing.MoneyAccount = G))
                Next
            End If
            InsertPayment(Nothing, Nothing, Usrs, CBool(MyCommand(3)), DateFromUNIXtime(CLng(MyCommand(4))), DateFromUNIXtime(CLng(MyCommand(5))),
                          CDec(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CDec(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)), MyCommand(8), CIND.GUID)
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Clients"
    ''' <summary>
    ''' GET_FIRST_FREE_LOGIN (tag, number): the first free client name and login, "name||login".
    ''' </summary>
    Friend Sub Service_GET_FIRST_FREE_LOGIN(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), Join(GetFirstLogin(CInt(MyCommand(2))), "||")}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' GET_FIRST_FREE_CONTRACT (tag, fast, number): the first free contract number.
    ''' </summary>
    Friend Sub Service_GET_FIRST_FREE_CONTRACT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), GetFirstFreeContract(CBool(MyCommand(2)), CInt(MyCommand(3)))}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' REMOVE_USER_FIELDS (client, field GUID): the client's value of that field (a stock field
    ''' taken off the client card) is removed.
    ''' </summary>
    Friend Sub Service_REMOVE_USER_FIELDS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.EditClient) Then Exit Sub
            Dim U As User = FindUSRindexFromShortGUID(CLng(MyCommand(1)))
            If IsNothing(U) Then Exit Sub
            U.PersonalInfo.Fields.RemoveAll(Function(F) F.FieldGUID = CLng(MyCommand(2)))
            UpdateUserInWEB(U)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' SET_USER_BLOCK_WEB (deny, client, client…): the clients' access to the web cabinet.
    ''' </summary>
    Friend Sub Service_SET_USER_BLOCK_WEB(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.Administration) Or Not CIND.CheckPermission(CashierPermission.EditClient) Then Exit Sub
            For i = 2 To MyCommand.Length - 1
                Dim U As User = FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                If IsNothing(U) Then Continue For
                U.Billing.DenyWEBaccess = CBool(MyCommand(1))
                UpdateUserInWEB(U)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' SET_SWEET_TV_USER_PARAMS (client, SweetTV user ID).
    ''' </summary>
    Friend Sub Service_SET_SWEET_TV_USER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) OrElse Not (CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.Administration)) Then Exit Sub
            Dim U As User = FindUSRindexFromShortGUID(CLng(MyCommand(1)))
            If IsNothing(U) Then Exit Sub
            U.Billing.Sweet_UserID = CInt(MyCommand(2))
            UpdateUserInWEB(U)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' CREATE_TICKET (client or 0, text, ticket): a console has written a ticket; the consoles
    ''' read their ticket lists again.
    ''' </summary>
    Friend Sub Service_CREATE_TICKET(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) Then Exit Sub
        NeedRefreshTickets = True
    End Sub
#End Region

#Region "Settings windows"
    ''' <summary>
    ''' CHECK_FILE_EXIST and CHECK_FOLDER_EXIST (tag, path on the server): True or False.
    ''' </summary>
    Friend Sub Service_CHECK_FILE_EXIST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(File.Exists(MyCommand(2)))}, False)
    End Sub

    Friend Sub Service_CHECK_FOLDER_EXIST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(Directory.Exists(MyCommand(2)))}, False)
    End Sub

    ''' <summary>
    ''' The settings of two payment systems, in the order their SET_ONLINE_PAYMENT_… reads them:
    ''' on, address filter, allowed addresses (";"), commission.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_GOSBANKSU_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
        With MyParams
            SendPaymentParams(ConnectedTerminal, SBG, MyCommand, "GOSBANKSU", .UseGosBankSU, .UseGosBankSU_IPFilter, .GosBankSU_AllowedIP, .OnlinePayComm_GosBankSU)
        End With
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_KASSA24_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
        With MyParams
            SendPaymentParams(ConnectedTerminal, SBG, MyCommand, "KASSA24", .UseKassa24, .UseKassa24IPFilter, .Kassa24AllowedIP, .OnlinePayComm_Kassa24)
        End With
    End Sub

    Private Sub SendPaymentParams(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, Name As String, Use As Boolean, IPFilter As Boolean, AllowedIP As List(Of String), Commission As Object)
        Dim SB As New Text.StringBuilder
        AddArgsToString(SB, Int(Use), Int(IPFilter), Join(AllowedIP.ToArray, ";"), CStr(Commission))
        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_" & Name & "_PARAMS", {SB.ToString}, False)
        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
    End Sub
#End Region

#Region "Licence and updates"
    ''' <summary>
    ''' ACTIVATE_ME (tag, kind, login, password): no activation service answers here, so the
    ''' activation is refused (1) and the licence stays as it is.
    ''' </summary>
    Friend Sub Service_ACTIVATE_ME(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) Then Exit Sub
        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), "1"}, False)
    End Sub

    ''' <summary>
    ''' CHECK_UPDATES (tag): the update server is not asked from here, so the answer is the one for
    ''' no newer version (3).
    ''' </summary>
    Friend Sub Service_CHECK_UPDATES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) Then Exit Sub
        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), "3"}, False)
    End Sub

    ''' <summary>
    ''' START_UPDATE (kind 0 to 2): the administrator starts the updater.
    ''' </summary>
    Friend Sub Service_START_UPDATE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        If IsNothing(CIND) OrElse Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
        Core_Win.StartUpdate(CInt(MyCommand(1)), CIND.GUID)
    End Sub
#End Region

End Module
End Namespace
