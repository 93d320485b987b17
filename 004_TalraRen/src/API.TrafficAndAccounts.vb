' Client-side request methods that ask the connected billing service to change speed intervals,
' billing dates, traffic limits and counters, authorization accounts, RADIUS attributes and
' scheduled payments. Every method follows the same sequence. It first refuses outright when not
' connected and then draws a numeric request ID. It serializes that ID and its arguments into a
' StringBuilder with AddArgsToString and sends the command name, joined to those arguments by
' ChrW(1), through SVC_Connector. It then blocks on GetWaiter with the same ID and returns element
' 2 of its result. Any exception raised after the connection check is logged through ErrorToLog
' and becomes a failure value instead of propagating.
Partial Public Class API

    ''' <summary>
    ''' Value is read according to SpeedAndTimeIntervalType: it is a single new field value for
    ''' field edits, an indexable set of eight items for AddInterval, and unused for RemoveInterval.
    ''' The method returns the service reply, or False when validation or sending fails.
    ''' </summary>
    Friend Function SetSpeedAndTimeInterval4(MikroTikGUID As Long, InterfaceGUID As Long, TimeInterval As LANInterface.SpeedAndTimeInterval, SpeedAndTimeIntervalType As SpeedAndTimeIntervalType, Value As Object)
        ' The connection check sits outside the Try, so this exception reaches the caller, whereas
        ' the validation exceptions below are caught, logged and turned into a False result.
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            ' The 16 random digits become a Long that is sent as the first argument and later
            ' passed to GetWaiter, which pairs the reply with this request.
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Every type except AddInterval and RemoveInterval changes one field of an existing
            ' interval, identified by TimeInterval._GUID.
            If SpeedAndTimeIntervalType <> SpeedAndTimeIntervalType.AddInterval And SpeedAndTimeIntervalType <> SpeedAndTimeIntervalType.RemoveInterval Then
                ' Hour edits are checked against the other end of the stored interval, so an
                ' accepted edit keeps 0 <= start < end <= 24.
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Or SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    If Int(Value) < 0 Or Int(Value) > 24 Then
                        Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                    End If
                    If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Then
                        If Int(Value) = 24 Then
                            Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                        End If
                        ' Example: with TimeInterval._EndHour = 18, a new start of 18 is rejected
                        ' and 17 is accepted.
                        If Int(Value) >= TimeInterval._EndHour Then
                            Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                        End If
                    End If
                    If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                        If Int(Value) = 0 Then
                            Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                        End If
                        ' Example: with TimeInterval._StartHour = 6, a new end of 6 is rejected
                        ' while 7 passes.
                        If Int(Value) <= TimeInterval._StartHour Then
                            Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                        End If
                    End If
                End If
                ' Field edits send the existing interval GUID plus the single new value; field
                ' types other than the two hours reach this point with no range check.
                AddArgsToString(sb, RequestID, MikroTikGUID, InterfaceGUID, TimeInterval._GUID, SpeedAndTimeIntervalType, Value)
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_MIKROTIK2" & ChrW(1) & sb.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.AddInterval Then
                ' Value must be indexable in this order: start hour, end hour, upload bits,
                ' download bits, weight, comment, enabled flag, day. Each item is converted
                ' implicitly to the declared type, so a wrong item type throws here and is logged.
                Dim StartHour As Integer = Value(0)
                Dim EndHour As Integer = Value(1)
                Dim UploadSpeedInBits As Long = Value(2)
                Dim DownloadSpeedInBits As Long = Value(3)
                Dim Weight As Integer = Value(4)
                Dim Comment As String = Value(5)
                Dim Enabled As Boolean = Value(6)
                Dim Day As Integer = Value(7)


                ' The same hour rules as for field edits apply, but both ends come from Value.
                ' Example: 8 and 20 pass; 20 and 8 fail at the start-before-end check.
                If Int(StartHour) < 0 Or Int(StartHour) > 24 Then
                    Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                End If
                If Int(EndHour) < 0 Or Int(EndHour) > 24 Then
                    Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                End If
                If Int(StartHour) = 24 Then
                    Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                End If
                If Not Int(StartHour) < EndHour Then
                    Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                End If
                If Int(EndHour) = 0 Then
                    Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                End If
                If Not Int(EndHour) > StartHour Then
                    Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                End If

                ' Day is limited to the seven values 0 through 6.
                If Day < 0 Or Day > 6 Then
                    Throw New Exception("Bad value!" & vbNewLine & "Day is value between 0 and 6.")
                End If

                ' GUID 0 is sent in place of an interval GUID because the interval does not exist
                ' yet.
                AddArgsToString(sb, RequestID, MikroTikGUID, InterfaceGUID, 0, SpeedAndTimeIntervalType, StartHour, EndHour, UploadSpeedInBits, DownloadSpeedInBits, Weight, Comment, Enabled, Day)
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_MIKROTIK2" & ChrW(1) & sb.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.RemoveInterval Then
                ' Removal needs only the interval GUID; Value is ignored.
                AddArgsToString(sb, RequestID, MikroTikGUID, InterfaceGUID, TimeInterval._GUID, SpeedAndTimeIntervalType)
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_MIKROTIK2" & ChrW(1) & sb.ToString, Nothing)
            End If
            ' All three branches use the same command name and differ only in their arguments, so
            ' one wait on RequestID covers them.
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Reached only after an exception was logged, including the validation failures above.
        Return False
    End Function
    ''' <summary>
    ''' Value is sent as DateToBinary output rather than as a Date, following ClientGUID and
    ''' BillingDatesParams.
    ''' </summary>
    Friend Function SetBillingDates(ClientGUID As Long, BillingDatesParams As BillingDatesParams, Value As Date)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(sb, RequestID, ClientGUID, BillingDatesParams, DateToBinary(Value))
            SVC_Connector.Send("SET_BILLING_DATE" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    Friend Function SetTrafficLimitInfoForUser(Parent As Client, LimitsType As TrafficLimitsType, LimitsParam As TrafficLimitsSetDataInfo, Value As String)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The 0 placed before the GUID marks the target as a client;
            ' SetTrafficLimitInfoForTariff sends 1 in the same slot under the same command name.
            AddArgsToString(sb, RequestID, 0, Parent._GUID, LimitsType, LimitsParam, Value)
            SVC_Connector.Send("SET_TRAFFIC_LIMIT" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    Friend Function SetTrafficLimitInfoForTariff(Parent As Tariff, LimitsType As TrafficLimitsType, LimitsParam As TrafficLimitsSetDataInfo, Value As String)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The 1 in this slot is the only difference in layout from the client variant, so both
            ' share SET_TRAFFIC_LIMIT.
            AddArgsToString(sb, RequestID, 1, Parent._GUID, LimitsType, LimitsParam, Value)
            SVC_Connector.Send("SET_TRAFFIC_LIMIT" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    Friend Function SetTraffic(ClientGUID As Long, TrafficType As TrafficType, AccountNumber As Integer, Value As Double)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The arguments go out as client GUID, account number, traffic type, value, which is
            ' not the parameter order, because TrafficType comes before AccountNumber in the
            ' signature.
            AddArgsToString(sb, RequestID, ClientGUID, AccountNumber, TrafficType, Value)
            SVC_Connector.Send("USERS_SET_TRAFFIC" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The account is identified by the client GUID together with AccountNumber. The method returns
    ''' False when the reply says so or when any error was logged.
    ''' </summary>
    Friend Function RemoveAccount(ClientGUID As Long, AccountNumber As Integer) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(sb, RequestID, ClientGUID, AccountNumber)
            SVC_Connector.Send("REMOVE_AUTORIZATION_ACCOUNT" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    Friend Function AddRADIUSattr(Parent As Object, AttrGUID As Long, Name As String, Value As String) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The command name is chosen by the runtime type of Parent, and both kinds use the
            ' same argument layout with the owner GUID first.
            If TypeOf Parent Is Tariff Then
                AddArgsToString(sb, RequestID, DirectCast(Parent, Tariff).GUID, AttrGUID, Name, Value)
                SVC_Connector.Send("ADD_RADIUS_ATTR_FOR_TARIFF" & ChrW(1) & sb.ToString, Nothing)
            ElseIf TypeOf Parent Is Group Then
                AddArgsToString(sb, RequestID, DirectCast(Parent, Group).GUID, AttrGUID, Name, Value)
                SVC_Connector.Send("ADD_RADIUS_ATTR_FOR_GROUP" & ChrW(1) & sb.ToString, Nothing)
            End If
            ' For a Parent that is neither Tariff nor Group, nothing is sent, yet this line still
            ' waits on RequestID.
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    Friend Function AddAccount(ClientGUID As Long, Optional IP As String = "", Optional MAC As String = "", Optional Login As String = "", Optional Password As String = "", Optional Comment As String = "") As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            ' At least one of IP, MAC, Login or Password must be non-empty, so a Comment alone is
            ' refused. This exception is logged and yields False rather than reaching the caller.
            If IP.Length = 0 And MAC.Length = 0 And Login.Length = 0 And Password.Length = 0 Then Throw New Exception("Please input IP or MAC or Login or Password!")
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(sb, RequestID, ClientGUID, IP, MAC, Login, Password, Comment)
            SVC_Connector.Send("ADD_AUTORIZATION_ACCOUNT" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    Friend Function RemoveScheduledPay(ClientGUID As Long, ScheduledPay As Client.BillingInfo.ScheduledPayingInfo) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Only the scheduled payment's GUID identifies it; its other fields are not sent.
            AddArgsToString(sb, RequestID, ClientGUID, ScheduledPay.GUID)
            SVC_Connector.Send("REMOVE_SCHEDULED_PAY" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The method returns element 2 of the reply converted to Long, or -1 when an error was logged.
    ''' </summary>
    Friend Function AddScheduledPay(ClientGUID As Long, ScheduledPay As Client.BillingInfo.ScheduledPayingInfo) As Long
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New Text.StringBuilder
            Dim RequestID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' PayDate is serialized through DateToBinary as in SetBillingDates, and the payment's
            ' own GUID is sent along with its comment, size and period type.
            AddArgsToString(sb, RequestID, ClientGUID, ScheduledPay.Comment, ScheduledPay.GUID, DateToBinary(ScheduledPay.PayDate), ScheduledPay.PaySize, ScheduledPay.PeriodType)
            SVC_Connector.Send("ADD_SCHEDULED_PAY" & ChrW(1) & sb.ToString, Nothing)
            Return GetWaiter(RequestID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function


End Class
