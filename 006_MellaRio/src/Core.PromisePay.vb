' Gathers console helpers that share a few patterns. The background SQL waits start a worker
' thread, then spin on the UI thread, pumping messages with DoEvents until the worker sets
' ReadDone or the owning form reports NowClosing. Service requests are strings whose fields are
' separated by ChrW(1) and are pushed onto SVC_Connector.CMD_Stack. Requests that expect an answer
' carry a random numeric waiter id and block in GetWaiter until the reply with that id arrives.
' Other helpers queue delayed SQL, turn LAN list text into IPRange objects, and pick fonts and
' colours.
Partial Module Core

    ''' <summary>
    ''' The unidentified payments (UnknownPaymentsSQL) over the console's own database connection,
    ''' read in the background while Form (its NowClosing) waits; Nothing when there are none.
    ''' </summary>
    Friend Function ReadUnknownPayments(Form As Object) As List(Of Settings.UnknownMoney_DB)
        ' Passes Nothing as StatOut, so no progress text is shown, and passes True for Yell.
        Return WaitBGsql_UnknownMoney(New SQL_BG(New List(Of String) From {UnknownPaymentsSQL}), True, Form, Nothing)
    End Function

    ''' <summary>
    ''' BackLink must expose NowClosing, and StatOut, when given, must expose Text; both are late
    ''' bound. The function returns Nothing when the read is abandoned, fails, or yields an empty
    ''' list, so callers need only a Nothing check.
    ''' </summary>
    Friend Function WaitBGsql_UnknownMoney(ByVal SQL_BGwrk As SQL_BG, ByVal Yell As Boolean, ByVal BackLink As Object, ByVal StatOut As Object) As List(Of Settings.UnknownMoney_DB)
        WaitBGsql_UnknownMoney = Nothing
        Try
            SQL_BGwrk.Yell = Yell
            ' The read runs on its own thread so that this thread can keep pumping window messages
            ' while it waits.
            Dim ReadSQLthr As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL_UnknownMoney)
            ReadSQLthr.Start()
            Dim lstLapsTime As DateTime = Now
            If Not IsNothing(StatOut) Then
                StatOut.Text = Strings(206) 'дожидаемся фоновой загрузки)
            End If
            Do
                Call Threading.Thread.Sleep(3)
                ' Adds one dot to the status text about once a second, so a 4-second load shows
                ' the message followed by roughly four dots.
                If (Now - lstLapsTime).TotalSeconds > 1 Then
                    If Not IsNothing(StatOut) Then StatOut.Text &= "."
                    lstLapsTime = Now
                End If
                ' If the form is closing, the wait ends at once and Nothing is returned; the
                ' worker thread is left running.
                If BackLink.NowClosing Then Return Nothing
                System.Windows.Forms.Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone
            If Not IsNothing(SQL_BGwrk.ReadedData_UnknownMoney) Then
                If SQL_BGwrk.ReadedData_UnknownMoney.Count > 0 Then
                    WaitBGsql_UnknownMoney = SQL_BGwrk.ReadedData_UnknownMoney
                End If
            End If
            If SQL_BGwrk.SQLobj.SQL_Status.Length > 5 Then
                If Not IsNothing(StatOut) Then
                    StatOut = SQL_BGwrk.SQLobj.SQL_Status
                End If
            End If
            SQL_BGwrk = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same wait loop as WaitBGsql_UnknownMoney, but StatOut.Text is written without a
    ''' Nothing check, so StatOut must be supplied; a Nothing lands in the Catch and yields Nothing.
    ''' </summary>
    Friend Function WaitBGsqlFlow2(ByVal SQL_BGwrk As SQL_BG_FLOW, ByVal Yell As Boolean, ByVal BackLink As Object, ByVal StatOut As Object) As FlowStruct2()
        Try
            Dim ReadSQLthr As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL2)
            ReadSQLthr.Start()
            Dim lstLapsTime As DateTime = Now
            StatOut.Text = Strings(206) 'дожидаемся фоновой загрузки)
            Do
                Call Threading.Thread.Sleep(3)
                Dim l As Integer = 0
                If (Now - lstLapsTime).TotalSeconds > 1 Then
                    StatOut.Text &= "."
                    If l > 100 Then
                        StatOut.Text = Strings(206) 'т.к. финальная инфа обновляется при сохранении изменеий в фоне, после целого прохода чтения строк SQL
                        l = 0
                    End If
                    lstLapsTime = Now
                    l += 1
                End If
                If BackLink.NowClosing Then Return Nothing
                System.Windows.Forms.Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone
            ' The rows come back as the worker left them, with no empty-to-Nothing conversion.
            Return SQL_BGwrk.ReadedData2
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Queues SQL to run later through MyParams.SQL_Delayed_Requests; Priority requests are put
    ''' ahead of all queued ones.
    ''' </summary>
    Friend Sub AddToSQLStack(ByVal SQLtext As String, Optional ByVal InfinityStack As Boolean = False, Optional ByVal LogToBusiness As String = "-1", Optional ByVal LogPaymentType As Settings.PaymentTypeID = Settings.PaymentTypeID.BusinessRU, Optional ByVal ReceiptObj As ReceiptObjectInfo = Nothing, Optional ByVal Priority As Boolean = False)
        Try
            ' Drops the request silently only when both limits are exceeded: the memory usage
            ' figure is above 1200 and more than 999999 requests are already queued.
            If MemUsage > 1200 And MyParams.SQL_Delayed_Requests.Count > 999999 Then Exit Sub
            ' Guarantees a terminating semicolon, e.g. "UPDATE t SET a=1" becomes "UPDATE t SET
            ' a=1;". Text that already ends in ";" plus trailing spaces is left unchanged.
            If Not SQLtext.TrimEnd.EndsWith(";") Then SQLtext += ";"
            Dim R As New Settings.SQL_Delayed_RequestsInfo(SQLtext, True, InfinityStack, LogToBusiness, LogPaymentType, ReceiptObj, Priority)
            If Priority Then MyParams.SQL_Delayed_Requests.Insert(0, R) Else MyParams.SQL_Delayed_Requests.Add(R)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every path returns True, including a failure caught and logged, so the result does not tell
    ''' whether the command was sent.
    ''' </summary>
    Friend Function StartPromisePay(ByVal Usr As User, Optional ByVal uid As String = "*", Optional ByVal Forced As Boolean = False, Optional ByVal DelayedPayGUID As Long = 0, Optional ByVal RetServiceMessage As List(Of String) = Nothing) As Boolean
        Try
            If CheckPermission(CashierPermission.PromisePayment) Then
                ' Element 2 of the flags returned by GetTurboAndPromisePay gates the promise
                ' payment; nothing is sent when it is False.
                If GetTurboAndPromisePay(Usr, False, False)(2) Then
                    ' The message fields are the command name, the delayed payment GUID and the
                    ' user's short GUID. With the default DelayedPayGUID the middle field is "0".
                    Dim Outval As String = "START_DELAYED_FEE" & ChrW(1) & DelayedPayGUID & ChrW(1) & Usr.Autorize.ShortGUID
                    ' When the caller supplies a list, the command is collected there for the
                    ' caller to send; it is not pushed to the service stack.
                    If Not IsNothing(RetServiceMessage) Then
                        RetServiceMessage.Add(Outval)
                    Else
                        SVC_Connector.CMD_Stack.Add(Outval)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return True
    End Function

    Friend Function StartFriendlyAccess(ByVal Usr As User) As Boolean
        If CheckPermission(CashierPermission.PromisePayment) Then
            ' Element 15 of the same flags array gates friendly access.
            If GetTurboAndPromisePay(Usr, False, False)(15) Then
                SVC_Connector.CMD_Stack.Add("START_FRIENDLY_ACCESS" & ChrW(1) & Usr.Autorize.ShortGUID)
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Unlike the start call, this one is sent whenever the cashier permission is present, with no
    ''' check of GetTurboAndPromisePay.
    ''' </summary>
    Friend Function StopFriendlyAccess(ByVal Usr As User) As Boolean
        If CheckPermission(CashierPermission.PromisePayment) Then
            SVC_Connector.CMD_Stack.Add("STOP_FRIENDLY_ACCESS" & ChrW(1) & Usr.Autorize.ShortGUID)
        End If
        Return True
    End Function

    Friend Sub StopPromisePay(ByVal Usr As User, ByVal GetBackPromisepayCost As Boolean, Optional ByVal RetServiceMessage As List(Of String) = Nothing)
        Try
            If CheckPermission(CashierPermission.PromisePayment) Then
                ' The refund choice is written as its Boolean text, "True" or "False", in the
                ' middle field.
                Dim Outval As String = "STOP_DELAYED_FEE" & ChrW(1) & GetBackPromisepayCost & ChrW(1) & Usr.Autorize.ShortGUID
                If Not IsNothing(RetServiceMessage) Then
                    RetServiceMessage.Add(Outval)
                Else
                    SVC_Connector.CMD_Stack.Add(Outval)
                End If
                ' Clears the local delayed fee GUID as soon as the stop command has been queued or
                ' collected, without waiting for the service to confirm.
                Usr.Billing.DelayedFeeGUID = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one entry per LF-separated line and skips empty lines. Entries rejected by
    ''' GetAddressRangeFromLan are left out, and if an exception occurs, the ranges parsed so far
    ''' are returned.
    ''' </summary>
    Friend Function GetAddressesRangeFromLanList(ByVal LanListText As String) As List(Of IPRange)
        GetAddressesRangeFromLanList = New List(Of IPRange)
        Try
            Dim qr As String() = LanListText.Split(ControlChars.Lf)
            For Each s As String In qr
                If s.Length > 0 Then
                    Dim SR As IPRange = GetAddressRangeFromLan(s)
                    If Not IsNothing(SR) Then GetAddressesRangeFromLanList.Add(SR)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Function
    ''' <summary>
    ''' Accepts four forms: a host name, giving empty bounds with the host flag set;
    ''' "a.b.c.d-e.f.g.h"; "a.b.c.d/n"; or a single address, used as both bounds. A malformed dash
    ''' or slash entry returns Nothing.
    ''' </summary>
    Friend Function GetAddressRangeFromLan(ByVal Lan As String) As IPRange
        If IsHost(Lan) Then Return (New IPRange("", "", Lan, True, 0))
        Dim SR As String = ""
        Dim ER As String = ""
        If Lan.Contains("-") Then
            ' A throwaway TextBox lets InputCore's validators run. A value counts as invalid when
            ' the validator paints it in Bad_Data_Color.
            Dim wrk As New TextBox
            Dim s As String() = Lan.Split("-")
            wrk.Text = s(0)
            InputCore.CheckIP(wrk, False, -1, -1, False, -1, True, False, Nothing)
            If wrk.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Return Nothing
            wrk.Text = s(1)
            InputCore.CheckIP(wrk, False, -1, -1, False, -1, True, False, Nothing)
            If wrk.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Return Nothing
            Return New IPRange(s(0), s(1), Lan, False, 0)
        ElseIf Lan.Contains("/") Then
            Dim wrk As New TextBox
            Dim s As String() = Lan.Split("/")
            wrk.Text = s(0)
            InputCore.CheckIP(wrk, False, -1, -1, True, -1, True, False, Nothing)
            If wrk.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Return Nothing
            wrk.Text = s(1)
            InputCore.CheckInt(wrk, False, 32, 0)
            If wrk.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Return Nothing
            ' Handles /32 here as a one-address range, so the shift below only ever sees prefix
            ' lengths from 0 to 31.
            If s(1) = 32 Then Return New IPRange(s(0), s(0), Lan, False, 0)
            Dim ipbytes As Byte() = New Byte(3) {}
            Dim index As Integer = 0
            For Each i As String In s(0).Split(".")
                ipbytes(index) = CByte(i)
                index += 1
            Next
            Dim IPnet As New System.Net.IPAddress(ipbytes)
            Dim SubnetSize As Integer = CInt(s(1))
            ' Keeps the top n bits set. For /24, MaxValue >> 24 is 0x000000FF, and inverting it
            ' gives 0xFFFFFF00.
            Dim Mask As UInt32 = Not (UInt32.MaxValue >> SubnetSize) 'чтобы получить маску подсети в обратном порядке, надо инвертировать нужное количество бит начиная со старших разрядов. next.NOT(0xFFFFFFFF >> shift)
            Dim BaseIPinBytes As Byte() = IPnet.GetAddressBytes 'Конвертируем AND IP и SUBNET MASK в массив. next.GetAddressBytes(net.ip)
            Dim InversedMask As Byte() = BitConverter.GetBytes(Mask) 'Конвертируем инвертированную маску подсети. next.GetAddressBytes(shift)
            Array.Reverse(InversedMask) 'Переворачиваем инвертированную маску, чтобы был правильный порядок вхождения октетов. Array.Reverse(next.GetAddressBytes(shift))
            Dim NetAddr As Byte() = New Byte(BaseIPinBytes.Length - 1) {}
            Dim BroadcastAddr As Byte() = New Byte(BaseIPinBytes.Length - 1) {}
            For i As Integer = 0 To BaseIPinBytes.Length - 1
                NetAddr(i) = BaseIPinBytes(i) And InversedMask(i)
                BroadcastAddr(i) = BaseIPinBytes(i) Or (Not InversedMask(i)) 'IP OR NOT subnet mask = Broadcast
            Next
            SR = CStr(NetAddr(0)) & "." & CStr(NetAddr(1)) & "." & CStr(NetAddr(2)) & "." & CStr(NetAddr(3))
            ER = CStr(BroadcastAddr(0)) & "." & CStr(BroadcastAddr(1)) & "." & CStr(BroadcastAddr(2)) & "." & CStr(BroadcastAddr(3))
            Return New IPRange(SR, ER, Lan, False, 0)
        Else
            Return New IPRange(Lan, Lan, Lan, False, 0)
        End If
    End Function


    ''' <summary>
    ''' Returns family names in the order InstalledFontCollection lists them.
    ''' </summary>
    Friend Function GetInstalledFonts() As List(Of String)
        GetInstalledFonts = New List(Of String)
        Dim ifc As New System.Drawing.Text.InstalledFontCollection()
        For Each ff As FontFamily In ifc.Families   ' Get an array of the system's installed font families.
            GetInstalledFonts.Add(ff.Name)
        Next ff
    End Function

    Friend Function CheckRemoteFileExist(ByVal FilePath As String) As Boolean
        Try
            If FilePath.Length = 0 Then Return False
            ' The random 15-digit id is the key that GetWaiter uses to match the service's reply
            ' to this request.
            Dim waiter As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' Doubled backslashes and doubled forward slashes are collapsed to single ones before
            ' sending; the folder check below sends its path unchanged.
            SVC_Connector.CMD_Stack.Add("CHECK_FILE_EXIST" & ChrW(1) & waiter.ToString & ChrW(1) & FilePath.Replace("\\", "\").Replace("//", "/"))
            Dim WaitAnswerSTRING As ServiceConnector.WaiterInfo = GetWaiter(waiter, True, True, 40, False)
            If Not IsNothing(WaitAnswerSTRING) Then
                ' The third field of the reply is converted to Boolean. A reply with fewer fields
                ' falls through to False.
                If WaitAnswerSTRING.Res.Length > 2 Then Return (WaitAnswerSTRING.Res(2))
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    Friend Function CheckRemoteFolderExist(ByVal FilePath As String) As Boolean
        Try
            If FilePath.Length = 0 Then Return False
            Dim waiter As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            SVC_Connector.CMD_Stack.Add("CHECK_FOLDER_EXIST" & ChrW(1) & waiter.ToString & ChrW(1) & FilePath)
            Dim WaitAnswerSTRING As ServiceConnector.WaiterInfo = GetWaiter(waiter, True, True, 40, False)
            If Not IsNothing(WaitAnswerSTRING) Then
                If WaitAnswerSTRING.Res.Length > 2 Then Return (WaitAnswerSTRING.Res(2))
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns the third field of the service's reply as text, or an empty string when no reply
    ''' arrives or the request fails.
    ''' </summary>
    Friend Function GetFirstFreeContract(Optional ByVal Fast As Boolean = True, Optional ByVal N As Integer = 0)
        Dim ReturnVal As String = ""
        Try
            Dim waiter As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            SVC_Connector.CMD_Stack.Add("GET_FIRST_FREE_CONTRACT" & ChrW(1) & CStr(waiter) & ChrW(1) & Fast & ChrW(1) & N)
            Dim WaitAnswerSTRING As ServiceConnector.WaiterInfo = GetWaiter(waiter, True, True, 40, False)
            If Not IsNothing(WaitAnswerSTRING) Then
                If WaitAnswerSTRING.Res.Length > 2 Then ReturnVal = WaitAnswerSTRING.Res(2)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ReturnVal
    End Function
    Friend Function CheckNumeric(ByVal TestVal As String) As Boolean
        ' Accepts any text that parses as a Single under the current culture, e.g. "12" or "1e3";
        ' empty text gives False.
        Return Single.TryParse(TestVal, Nothing)
    End Function

    Friend Sub SetNextTarif(ByVal Usr As User, ByVal Tarif As Settings.TarifInfo, ByVal ChangeDate As DateTime, ByVal ChangeTarifPay As Boolean, ByVal ChangeTarifPay2 As Boolean, ByVal NextTariffAtPayTime As Boolean)
        Try
            ' A Nothing tariff is stored as GUID 0. Every call also marks the change as made by an
            ' administrator.
            Usr.Billing.NextTarif = If(Not IsNothing(Tarif), Tarif.GUID, 0)
            Usr.Billing.NextTarifChangeDate = ChangeDate
            Usr.Billing.AdminsTarifChanged = True
            Usr.Billing.PayWithAdminsChangeTarif = ChangeTarifPay
            Usr.Billing.PayWithAdminsChangeTarif2 = ChangeTarifPay2
            Usr.Billing.NextTariffAtPayTime = NextTariffAtPayTime
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Function GetRNDColor(i As Integer) As Drawing.Color
        Try
            ' Indices 0 to 9 map to fixed, easily told apart colours; any other index gets a
            ' colour built from Rnd values.
            Select Case i
                Case 0
                    Return System.Drawing.Color.Red
                Case 1
                    Return System.Drawing.Color.Blue
                Case 2
                    Return System.Drawing.Color.Olive
                Case 3
                    Return System.Drawing.Color.Green
                Case 4
                    Return System.Drawing.Color.Aqua
                Case 5
                    Return System.Drawing.Color.DarkViolet
                Case 6
                    Return System.Drawing.Color.Navy
                Case 7
                    Return System.Drawing.Color.DeepSkyBlue
                Case 8
                    Return System.Drawing.Color.Lime
                Case 9
                    Return System.Drawing.Color.OrangeRed
                Case Else
                    ' Rnd with a positive argument returns the next value of the random sequence,
                    ' in the range 0 to below 1. Each channel sums two such values and scales by
                    ' 100, giving roughly 0 to 199.
                    Dim mul0 As Single() = {Rnd(255 / 1000), Rnd(255 / 1000), Rnd(255 / 1000)}
                    Dim mul2 As Single() = {Rnd(128 / 1000), Rnd(128 / 1000), Rnd(128 / 1000)}
                    For i = 0 To 2
                        If (mul2(i) + mul0(i) > 255) Then mul2(i) = (255 - mul0(i))
                    Next
                    Return System.Drawing.Color.FromArgb((mul2(0) + mul0(0)) * 100, (mul2(1) + mul0(1)) * 100, (mul2(2) + mul0(2)) * 100)
            End Select
        Catch ex As Exception

        End Try
    End Function
End Module
