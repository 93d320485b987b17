Partial Module Core
    ''' <summary>
    ''' Gives the client Days days through the server (USERS_ADD_DAYS: the client, the days,
    ''' DaysToMoney, StartOn1st, ZeroBallance, the comment, NoSendSMS), as AddCash sends money; the
    ''' server takes the cashier of this console's logon.
    ''' </summary>
    Friend Sub AddDays(Usr As User, Days As Single, DaysToMoney As Boolean, StartOn1st As Boolean, ZeroBallance As Boolean, ByRef NoDaysExit As Boolean, ByRef ElseNoNumeric As Boolean, ByRef Add As Boolean, Comment As String, Cashier As Settings.CashierInfo, NoSendSMS As Boolean)
        Try
            Dim NewCmd As New System.Text.StringBuilder
            AddArgsToString(NewCmd, {Usr.Autorize.ShortGUID, Days, DaysToMoney, StartOn1st, ZeroBallance, Comment, NoSendSMS})
            Dim CMDGUID As Long = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            SyncLock SVC_Connector.CMD_Stack2
                SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info("USERS_ADD_DAYS" & Chr(1) & CMDGUID & Chr(1) & NewCmd.ToString, CMDGUID))
            End SyncLock
        Catch ex As Exception
            ElseNoNumeric = True
            Add = False
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Module
