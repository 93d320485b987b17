' What the windows both consoles share ask of the local console: who works in it and where its
' commands go.
Partial Module Core

    ''' <summary>
    ''' The local console's commands, run in this process (ServiceConnector.Local.vb).
    ''' </summary>
    Friend SVC_Connector As New ServiceConnector

    ''' <summary>
    ''' The local console works as the administrator: the first enabled cashier with the
    ''' Administration right (the start keeps one, AddAdminCashier).
    ''' </summary>
    Friend ReadOnly Property MyCashier As Settings.CashierInfo
        Get
            If IsNothing(MyParams) Then Return Nothing
            SyncLock MyParams.CashiersList
                Return MyParams.CashiersList.Find(Function(C) C.Enabled AndAlso C.CheckPermission(CashierPermission.Administration))
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The local console holds every right.
    ''' </summary>
    Friend Function CheckPermission(Permission As CashierPermission) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The quick command of this GUID for each of the clients, run here as the administrator's.
    ''' </summary>
    Friend Sub StartShortcut(ByVal Usrs() As User, ByVal GUID As Long, ByRef NowClosing As Boolean)
        Dim Sh As Settings.ShortcutInfo = FindIndexCore.FindShortcuts(GUID)
        For Each Usr As User In Usrs
            StartShortcut(Usr, Sh, InitiatorType.Cashier, MyCashier.GUID, SVC_Connector.Terminal)
        Next
    End Sub

    ''' <summary>
    ''' The client's balance corrected by PaySize with no payment, as the server's
    ''' USERS_SET_CASH_DIFF does.
    ''' </summary>
    Friend Sub SetCashDiff(ByVal Usr As User, ByVal PaySize As Decimal)
        SetCash(Usr, Usr.Billing.Money + PaySize, , MyCashier)
    End Sub

    ''' <summary>
    ''' The clients' export columns (MyParams.ColumnsToExport) joined by the export separator.
    ''' </summary>
    Friend Function ExportUsrData(IndArr() As User) As String
        Dim Columns As New List(Of Long)
        For Each S As String In Split(MyParams.ColumnsToExport, "*")
            If IsNumeric(S) Then Columns.Add(CLng(S))
        Next
        Return ExportUsrData(IndArr, Columns, MyParams.ExportDataSerarationChar)
    End Function

    ''' <summary>
    ''' The unidentified payments (UnknownPaymentsSQL), read in this process; Nothing when the
    ''' database cannot be read.
    ''' </summary>
    Friend Function ReadUnknownPayments(Form As Object) As List(Of Settings.UnknownMoney_DB)
        Dim SQLobj As SQL = GetNewSQLConnection(False)
        If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then Return Nothing
        ReadUnknownPayments = SQLobj.ReadUnknownMoneyQuery(UnknownPaymentsSQL)
        SQLobj.ConnectionClose()
    End Function

    ''' <summary>
    ''' The service of this GUID enabled for the client, as the administrator's.
    ''' </summary>
    Friend Sub ProcessServiceEnable(SVC_GUID As Long, Usr As User, Quantity As Decimal)
        ProcessServiceEnable(FindIndexCore.FindServiceIndexFromGUID(SVC_GUID), Usr, Quantity:=Quantity, InitiatorGUID:=MyCashier.GUID)
    End Sub

    Friend Sub ProcessServiceDisable(SVC_GUID As Long, Usr As User)
        ProcessServiceDisable(FindIndexCore.FindServiceIndexFromGUID(SVC_GUID), Usr, InitiatorGUID:=MyCashier.GUID)
    End Sub

    ''' <summary>
    ''' A message to the client's agent: queued for the agent's next connection and kept in
    ''' agent_msgs.
    ''' </summary>
    Friend Sub SendMessageToAgent(ByVal Usr As User, ByVal MsgRTF As String)
        Try
            Dim MsgGUID As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Usr.ActiveState.MSGtoSend.Add(CStr(MsgGUID) & "/*\" & MsgRTF)
            Dim PlainText As String = MsgRTF
            Dim RTFconv As New System.Windows.Forms.RichTextBox
            ' The RichTextBox only converts RTF to plain text for the stored summary.
            RTFconv.Rtf = MsgRTF
            PlainText = RTFconv.Text
            RTFconv.Dispose()
            RTFconv = Nothing
            ' Mid is 1-based, so the plain-text column gets at most the first 254 characters.
            AddToSQLStack(String.Format("INSERT INTO `agent_msgs` VALUES('{0}','{1}','{2}','{3}','{4}','{5}', '{6}')", Usr.Autorize.Client, Usr.Autorize.ShortGUID, Now.ToString("yyyy-MM-dd HH:mm:ss"), EscapeString(MsgRTF), EscapeString(Mid(PlainText, 1, 254)), MsgGUID, 0), False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
