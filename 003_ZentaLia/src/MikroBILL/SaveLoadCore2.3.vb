Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Returns Nothing when any attribute fails to convert; the error is logged.
    ''' </summary>
    Friend Function GetLanListFromXML(LANs_Node As XmlNode, Optional IsImport As Boolean = False, Optional ByRef LinkedToTikExt As List(Of Long) = Nothing) As LanListInfo
        Try
            Dim LanName As String = ""
            Dim Lan_GUID As Long = 0
            Dim LinkedToTik As New List(Of Long)
            Dim TrafficIn_CurDay As ULong = 0
            Dim TrafficIn_CurMonth As ULong = 0
            Dim TrafficIn_Total As ULong = 0
            Dim TrafficOut_CurDay As ULong = 0
            Dim TrafficOut_CurMonth As ULong = 0
            Dim TrafficOut_Total As ULong = 0
            Dim IsNoWrFlow As Boolean = False
            Dim TrCorrRx As String
            Dim TrCorrTx As String
            Dim LIPs As String
            Dim UseTrCorr As Boolean
            If Not IsNothing(LANs_Node.Attributes("LanName")) Then LanName = LANs_Node.Attributes("LanName").Value
            If Not IsNothing(LANs_Node.Attributes("GUID")) Then Lan_GUID = LANs_Node.Attributes("GUID").Value
            TrCorrRx = ""
            ' The separator is swapped before the IsNumeric checks below, so they test the
            ' converted text.
            If Not IsNothing(LANs_Node.Attributes("TrafCostCorrectionRx")) Then TrCorrRx = LANs_Node.Attributes("TrafCostCorrectionRx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            TrCorrTx = ""
            If Not IsNothing(LANs_Node.Attributes("TrafCostCorrectionTx")) Then TrCorrTx = LANs_Node.Attributes("TrafCostCorrectionTx").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            LIPs = ""
            If Not IsNothing(LANs_Node.Attributes("IPs")) Then LIPs = LANs_Node.Attributes("IPs").Value
            If Not IsNothing(LANs_Node.Attributes("UseTrafCost")) Then UseTrCorr = LANs_Node.Attributes("UseTrafCost").Value
            ' A missing, empty or non-numeric correction falls back to 100, kept as the string
            ' "100".
            If Not IsNumeric(TrCorrRx) Then TrCorrRx = 100
            If Not IsNumeric(TrCorrTx) Then TrCorrTx = 100
            Dim RxTrCor As Single = 100
            Dim TxTrCor As Single = 100
            ' Unlike the cost corrections above, a non-numeric value here has no fallback: the
            ' implicit conversion to Single throws, and the catch returns Nothing for the whole
            ' list.
            If Not IsNothing(LANs_Node.Attributes("RxTrafCorrection")) Then RxTrCor = LANs_Node.Attributes("RxTrafCorrection").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(LANs_Node.Attributes("TxTrafCorrection")) Then TxTrCor = LANs_Node.Attributes("TxTrafCorrection").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(LANs_Node.Attributes("LinkedToTik")) Then
                Dim LTT = Split(LANs_Node.Attributes("LinkedToTik").Value, "||")
                For Each CLTT In LTT
                    ' Parts of two characters or fewer are dropped, including the empty pieces
                    ' between doubled separators. For example, "123||||45" splits into "123", ""
                    ' and "45", and only 123 is kept.
                    If CLTT.Length > 2 Then
                        If IsNumeric(CLTT) Then LinkedToTik.Add(CLTT)
                    End If
                Next
            End If
            ' The counters are ULong, so a negative or non-numeric value throws, and the list is
            ' lost through the catch.
            If Not IsNothing(LANs_Node.Attributes("CurDayTraffic")) Then TrafficIn_CurDay = LANs_Node.Attributes("CurDayTraffic").Value
            If Not IsNothing(LANs_Node.Attributes("CurMonthTraffic")) Then TrafficIn_CurMonth = LANs_Node.Attributes("CurMonthTraffic").Value
            If Not IsNothing(LANs_Node.Attributes("Traffic")) Then TrafficIn_Total = LANs_Node.Attributes("Traffic").Value
            If Not IsNothing(LANs_Node.Attributes("CurDayTrafficOut")) Then TrafficOut_CurDay = LANs_Node.Attributes("CurDayTrafficOut").Value
            If Not IsNothing(LANs_Node.Attributes("CurMonthTrafficOut")) Then TrafficOut_CurMonth = LANs_Node.Attributes("CurMonthTrafficOut").Value
            If Not IsNothing(LANs_Node.Attributes("TrafficOut")) Then TrafficOut_Total = LANs_Node.Attributes("TrafficOut").Value
            If Not IsNothing(LANs_Node.Attributes("NoWriteFlow")) Then IsNoWrFlow = LANs_Node.Attributes("NoWriteFlow").Value
            ' A LAN already known by this GUID is updated in place under its lock; otherwise a new
            ' one is built. A missing GUID looks up 0.
            Dim Lan As LanListInfo = FindLanIndexFromGUID2(Lan_GUID)
            If IsNothing(Lan) Then
                Lan = New LanListInfo(LanName, LIPs, UseTrCorr, TrCorrRx, TrCorrTx, RxTrCor, TxTrCor, Lan_GUID, LinkedToTik, TrafficIn_CurDay, TrafficIn_CurMonth, TrafficIn_Total, TrafficOut_CurDay, TrafficOut_CurMonth, TrafficOut_Total)
                ' NoWriteFlow is not a constructor argument, so it is set after creation.
                Lan.NoWriteFlow = IsNoWrFlow
            Else
                SyncLock Lan
                    ' Before the links are replaced, the caller's list receives the links this LAN
                    ' held before the load.
                    If Not IsNothing(LinkedToTikExt) Then
                        LinkedToTikExt.AddRange(Lan.LinkedToTik)
                    End If
                    Lan.Name = LanName
                    ' When IsBadHosts is set, the existing address text and ranges are kept and
                    ' the saved IPs are ignored.
                    If Not Lan.IsBadHosts Then
                        Lan.LanText = LIPs
                        Lan.IpRanges = GetAddressesRangeFromLanList(LIPs)
                    End If
                    Lan.UseTrafCost = UseTrCorr
                    Lan.TrafCostCorrectionRx = TrCorrRx
                    Lan.TrafCostCorrectionTx = TrCorrTx
                    Lan.RxTrafCorrection = RxTrCor
                    Lan.TxTrafCorrection = TxTrCor
                    ' The old list is emptied before the new one replaces it, so any other holder
                    ' of the old list sees it empty. The AddRange above must run before this, or
                    ' the caller's list would get nothing.
                    Lan.LinkedToTik.Clear()
                    Lan.LinkedToTik = LinkedToTik
                    Lan.NoWriteFlow = IsNoWrFlow
                End SyncLock
            End If
            RefDBoj()
            Return Lan
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    Friend Function GetSpeedTestFromXML(SPDs_Node As XmlNode, Optional IsImport As Boolean = False) As SpeedTestInfo
        Try
            Dim SPDName As String = ""   'Название списка
            Dim SPDGuid As Long = 0   'Guid списка
            Dim SPDURL As String = ""
            Dim SPDSize As SpeedTestInfo.SpeedTestSizeInfo = SpeedTestInfo.SpeedTestSizeInfo.Medium
            If Not IsNothing(SPDs_Node.Attributes("Name")) Then SPDName = SPDs_Node.Attributes("Name").Value
            If Not IsNothing(SPDs_Node.Attributes("GUID")) Then SPDGuid = SPDs_Node.Attributes("GUID").Value
            If Not IsNothing(SPDs_Node.Attributes("URL")) Then SPDURL = SPDs_Node.Attributes("URL").Value
            ' The integer is cast to the enum without a range check.
            If Not IsNothing(SPDs_Node.Attributes("SpeedTestSize")) Then SPDSize = CInt(SPDs_Node.Attributes("SpeedTestSize").Value)
            Dim SL As SpeedTestInfo = FindSpeedTestFromGUID(SPDGuid)
            If IsNothing(SL) Then
                Return New SpeedTestInfo(SPDGuid, SPDName, SPDURL, SPDSize)
            Else
                SL.Name = SPDName
                SL.URL = SPDURL
                SL.SpeedTestSize = SPDSize
                Return SL
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A Nothing node returns Nothing without logging. A missing GUID or user stays -1, and a
    ''' missing Time leaves the current time.
    ''' </summary>
    Friend Function GetPaymentFromXML(Payment_Node As XmlNode, Optional IsImport As Boolean = False) As PaymentInfo
        Try
            Dim Nd_GUID As Long = -1
            Dim Nd_Usr As Long = -1
            Dim Nd_From As PaymentTypeID = 0
            Dim Nd_PSz As Single = 0.0F
            Dim Nd_Comm As String = ""
            Dim Nd_Time As DateTime = Now
            If Not IsNothing(Payment_Node) Then
                If Not IsNothing(Payment_Node.Attributes("GUID")) Then Nd_GUID = Payment_Node.Attributes("GUID").Value
                If Not IsNothing(Payment_Node.Attributes("Usr")) Then Nd_Usr = Payment_Node.Attributes("Usr").Value
                If Not IsNothing(Payment_Node.Attributes("From")) Then Nd_From = CInt(Payment_Node.Attributes("From").Value)
                If Not IsNothing(Payment_Node.Attributes("Comment")) Then Nd_Comm = Payment_Node.Attributes("Comment").Value
                If Not IsNothing(Payment_Node.Attributes("PaySize")) Then
                    Nd_PSz = Payment_Node.Attributes("PaySize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                End If
                If Not IsNothing(Payment_Node.Attributes("Time")) Then Nd_Time = DateFromBinary(Payment_Node.Attributes("Time").Value)
                Dim ReturnPayment As New PaymentInfo(Nd_GUID, Nd_Usr, Nd_From, Nd_Comm, Nd_PSz)
                If Not IsNothing(ReturnPayment) Then
                    ReturnPayment.Time = Nd_Time
                End If
                Return ReturnPayment
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    Friend Function GetBinaryDataFromXML(BDs_Node As XmlNode, Optional IsImport As Boolean = False) As BinaryDataInfo
        Try
            Dim BDName As String = ""
            Dim CashierGuid As Long = 0
            Dim BDData As String = ""

            If Not IsNothing(BDs_Node.Attributes("Name")) Then BDName = BDs_Node.Attributes("Name").Value
            If Not IsNothing(BDs_Node.Attributes("CashierGUID")) Then CashierGuid = BDs_Node.Attributes("CashierGUID").Value
            ' Data is base64 text; invalid input throws and the method returns Nothing.
            If Not IsNothing(BDs_Node.Attributes("Data")) Then BDData = BASE64ToUTF8String(BDs_Node.Attributes("Data").Value)

            Return New BinaryDataInfo(CashierGuid, BDName, BDData)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    Friend Function GetTelnetFromXML(TelnetItem As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As TelnetConnectionInfo
        Try
            Dim Guid As Long = 0
            Dim IP As String = ""
            Dim Port As Integer = 23
            Dim Login As String = ""
            Dim Pass As String = ""
            Dim Comment As String = ""
            Dim Enabled As Boolean = True
            Dim Name As String = ""
            Dim IsSSH As Boolean = False
            Dim Timeout As Integer = 10
            If Not IsNothing(TelnetItem.Attributes("GUID")) Then Guid = TelnetItem.Attributes("GUID").Value
            If Not IsNothing(TelnetItem.Attributes("Name")) Then Name = TelnetItem.Attributes("Name").Value
            If Not IsNothing(TelnetItem.Attributes("IP")) Then IP = TelnetItem.Attributes("IP").Value
            ' The port stays 23 when the attribute is absent.
            If Not IsNothing(TelnetItem.Attributes("Port")) Then Port = TelnetItem.Attributes("Port").Value
            If Not IsNothing(TelnetItem.Attributes("Login")) Then Login = TelnetItem.Attributes("Login").Value
            ' Crp must be set before this call; otherwise the exception is caught and Nothing is
            ' returned.
            If Not IsNothing(TelnetItem.Attributes("Pass")) Then Pass = Crp.Decrypt(TelnetItem.Attributes("Pass").Value, False)
            If Not IsNothing(TelnetItem.Attributes("Comment")) Then Comment = TelnetItem.Attributes("Comment").Value
            If Not IsNothing(TelnetItem.Attributes("Enabled")) Then Enabled = TelnetItem.Attributes("Enabled").Value
            If Not IsNothing(TelnetItem.Attributes("IsSSH")) Then IsSSH = TelnetItem.Attributes("IsSSH").Value
            If Not IsNothing(TelnetItem.Attributes("Timeout")) Then Timeout = TelnetItem.Attributes("Timeout").Value
            ' Returns Nothing when IP, Login, Pass and Name are all empty.
            If IP.Length > 0 Or Login.Length > 0 Or Pass.Length > 0 Or Name.Length > 0 Then
                If Not IsNothing(SLC.OldTelnetConnections) Then
                    If Not IsNumeric(Guid) Then
                        Dim NewGuid As Long = GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                        SLC.OldTelnetConnections.Add(New String() {Guid, NewGuid})
                        Guid = NewGuid
                    End If
                End If
                If CFG_VER < 6 Then Name = IP & ":" & Port
                ' A timeout outside 1 to 99 is reset to 10.
                If Timeout < 1 Or Timeout > 99 Then Timeout = 10
                Dim TelnetLinkItem = FindTelnetIndexFromGUID2(Guid)
                If IsNothing(TelnetLinkItem) Then
                    ' The flag is True when CFG_VER keeps its default of 999 or MyParams is not
                    ' yet initialized.
                    TelnetLinkItem = New TelnetConnectionInfo(IP, Port, Login, Pass, Guid, Comment, Enabled, Name, (CFG_VER = 999 Or (Not MyParams.Initialized)), IsSSH, Timeout)
                Else
                    TelnetLinkItem.IP = IP
                    TelnetLinkItem.Port = Port
                    TelnetLinkItem.Login = Login
                    TelnetLinkItem.Pass = Pass
                    TelnetLinkItem.Comment = Comment
                    TelnetLinkItem.Enabled = Enabled
                    TelnetLinkItem.Name = Name
                    TelnetLinkItem.IsSSH = IsSSH
                    TelnetLinkItem.Timeout = Timeout
                End If
                RefDBoj()
                Return TelnetLinkItem
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
