' Builds requests that change hour-based intervals for one client or for a tariff, sends them over
' SVC_Connector, and hands back the reply matched by a request ID. All three methods share one
' flow. Each refuses to run when not connected, makes a numeric request ID, checks hours and day
' locally, packs the arguments with Core.AddArgsToString, and sends them after a command name and
' a ChrW(1) separator. It then returns element 2 of what GetWaiter gives for that ID. The methods
' differ only in the owner GUID, the interval type read for the current hours, and the command
' name. Any exception inside the Try, check failures included, is logged and turned into a False
' result.
Imports System.Runtime.CompilerServices
Imports System.Text
Partial Public Class API

#Region "Set Settings"
    ''' <summary>
    ''' Changes one speed-and-time interval of a client. For StartHour or EndHour, Value is a single
    ''' hour checked against the interval's other bound. For AddInterval, Value is an eight-item
    ''' indexable collection and TimeInterval is not read, so it can be Nothing.
    ''' </summary>
    Friend Function SetSpeedAndTimeInterval(ClientGUID As Long, TimeInterval As Client.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval, SpeedAndTimeIntervalType As SpeedAndTimeIntervalType, Value As Object) As Object
        ' This check sits outside the Try, so it is the only failure that reaches the caller as an
        ' exception rather than as a logged False.
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim Argumensts As New StringBuilder
            ' The random digit string is implicitly converted to Long. The same ID goes out with
            ' the request and is later passed to GetWaiter to pick out the matching reply.
            Dim ID As Long = Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' Every type except AddInterval enters this branch, RemoveInterval included. Only
            ' StartHour and EndHour get hour checks; for any other type, Value is sent unchecked.
            If SpeedAndTimeIntervalType <> SpeedAndTimeIntervalType.AddInterval Then
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Or SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    ' Int truncates before comparing, so a Value of 23.7 is checked as 23, while
                    ' the untruncated Value is what gets sent.
                    If Int(Value) < 0 Or Int(Value) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                End If
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Then
                    If Int(Value) = 24 Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                    ' Keeps the new start strictly before the stored end. With an interval of 8 to
                    ' 18, a new start of 18 is refused and 17 is accepted, so starts run from 0
                    ' through 23.
                    If Int(Value) >= TimeInterval._EndHour Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                End If
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    If Int(Value) = 0 Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                    ' Mirrors the start check. With an interval of 8 to 18, a new end of 8 is
                    ' refused and 9 is accepted, so ends run from 1 through 24.
                    If Int(Value) <= TimeInterval._StartHour Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                End If
                ' The order is request ID, client GUID, interval GUID, change type, then the new
                ' value. The add branch keeps the same first four positions.
                Core.AddArgsToString(Argumensts, {ID, ClientGUID, TimeInterval._GUID, SpeedAndTimeIntervalType, Value})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL" & ChrW(1) & Argumensts.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.AddInterval Then
                ' Value must hold eight items indexed 0 to 7 in this order. Each assignment
                ' converts its item late-bound, so a missing index or an item that won't convert
                ' throws, is logged, and makes the method return False.
                Dim StartHour As Integer = Value(0)
                Dim EndHour As Integer = Value(1)
                Dim DownloadSpeed As Long = Value(2)
                Dim UploadSpeed As Long = Value(3)
                Dim SpeedSourceType As Integer = Value(4)
                Dim RadiusGuid As String = Value(5)
                Dim ReplySpeeds As Boolean = Value(6)
                Dim Day As Integer = Value(7)
                If Int(StartHour) < 0 Or Int(StartHour) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                If Int(EndHour) < 0 Or Int(EndHour) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                If Int(StartHour) = 24 Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                ' Together these checks allow a start of 0 to 23 and an end of 1 to 24, with the
                ' start strictly below the end. For example, 22 to 24 passes and 10 to 10 fails.
                If Not Int(StartHour) < EndHour Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                If Int(EndHour) = 0 Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                If Not Int(EndHour) > StartHour Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                ' Day must be 0 through 6, so 7 or -1 is refused.
                If Day < 0 Or Day > 6 Then Throw New Exception("Bad value!" & vbNewLine & "Day is value between 0 and 6.")
                ' The interval GUID position carries 0 here, keeping the same leading layout as
                ' the other branch, followed by the eight values in the order they were read.
                Core.AddArgsToString(Argumensts, {ID, ClientGUID, 0, SpeedAndTimeIntervalType, StartHour, EndHour, DownloadSpeed, UploadSpeed, SpeedSourceType, RadiusGuid, ReplySpeeds, Day})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL" & ChrW(1) & Argumensts.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.RemoveInterval Then
                Core.AddArgsToString(Argumensts, {ID, ClientGUID, TimeInterval._GUID, SpeedAndTimeIntervalType})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL" & ChrW(1) & Argumensts.ToString, Nothing)
            End If
            ' Element 2 of what GetWaiter returns for this ID becomes the result, so its type
            ' depends on the reply rather than on this method.
            Return Me.GetWaiter(ID, False, False, False)(2)
        Catch ex As Exception
            ' The "Bad value!" exceptions thrown above also land here, so callers never see them;
            ' they only reach the log.
            Core.ErrorToLog(ex)
        End Try
        ' Because the return type is Object, callers get either the reply value or this Boolean
        ' False and must tell them apart.
        Return False
    End Function
    ''' <summary>
    ''' Same flow as SetSpeedAndTimeInterval, but for a tariff's variable traffic cost interval. The
    ''' owner is a tariff GUID, the current hours come from a VariableTrafficCostInfo, and requests
    ''' go out under SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF.
    ''' </summary>
    Friend Function SetSpeedAndTimeInterval2(TariffGUID As Long, TimeInterval As Tariff.BillingInfo.VariableTrafficCostInfo, SpeedAndTimeIntervalType As SpeedAndTimeIntervalType, Value As Object) As Object
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim Argumensts As New StringBuilder
            Dim ID As Long = Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            If SpeedAndTimeIntervalType <> SpeedAndTimeIntervalType.AddInterval Then
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Or SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    If Int(Value) < 0 Or Int(Value) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                End If
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Then
                    If Int(Value) = 24 Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                    ' The end hour held in the passed TimeInterval bounds the new start, so
                    ' changing both hours needs an order that keeps start below end at each call.
                    ' For example, moving 8–18 to 20–22 means setting the end to 22 first, then
                    ' the start to 20.
                    If Int(Value) >= TimeInterval._EndHour Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                End If
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    If Int(Value) = 0 Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                    If Int(Value) <= TimeInterval._StartHour Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                End If
                Core.AddArgsToString(Argumensts, {ID, TariffGUID, TimeInterval._GUID, SpeedAndTimeIntervalType, Value})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF" & ChrW(1) & Argumensts.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.AddInterval Then
                ' Same eight-item layout as the client version: speeds are read as Long, the flag
                ' item as Boolean and the day as Integer.
                Dim StartHour As Integer = Value(0)
                Dim EndHour As Integer = Value(1)
                Dim DownloadSpeed As Long = Value(2)
                Dim UploadSpeed As Long = Value(3)
                Dim SpeedSourceType As Integer = Value(4)
                Dim RadiusGuid As String = Value(5)
                Dim ReplySpeeds As Boolean = Value(6)
                Dim Day As Integer = Value(7)
                If Int(StartHour) < 0 Or Int(StartHour) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                If Int(EndHour) < 0 Or Int(EndHour) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                If Int(StartHour) = 24 Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                If Not Int(StartHour) < EndHour Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                If Int(EndHour) = 0 Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                If Not Int(EndHour) > StartHour Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                If Day < 0 Or Day > 6 Then Throw New Exception("Bad value!" & vbNewLine & "Day is value between 0 and 6.")
                ' TariffGUID takes the owner position where the client version sends ClientGUID.
                Core.AddArgsToString(Argumensts, {ID, TariffGUID, 0, SpeedAndTimeIntervalType, StartHour, EndHour, DownloadSpeed, UploadSpeed, SpeedSourceType, RadiusGuid, ReplySpeeds, Day})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF" & ChrW(1) & Argumensts.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.RemoveInterval Then
                Core.AddArgsToString(Argumensts, {ID, TariffGUID, TimeInterval._GUID, SpeedAndTimeIntervalType})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF" & ChrW(1) & Argumensts.ToString, Nothing)
            End If
            Return Me.GetWaiter(ID, False, False, False)(2)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same flow again for a tariff's speed-and-time interval, using the tariff SpeedLimitsInfo
    ''' interval type and the SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF2 command. The checks match the
    ''' other two methods, so a change to one rule has to be repeated in all three.
    ''' </summary>
    Friend Function SetSpeedAndTimeInterval3(TariffGUID As Long, TimeInterval As Tariff.BillingInfo.SpeedLimitsInfo.SpeedAndTimeInterval, SpeedAndTimeIntervalType As SpeedAndTimeIntervalType, Value As Object) As Object
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim Argumensts As New StringBuilder
            Dim ID As Long = Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            If SpeedAndTimeIntervalType <> SpeedAndTimeIntervalType.AddInterval Then
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Or SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    If Int(Value) < 0 Or Int(Value) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                End If
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.StartHour Then
                    If Int(Value) = 24 Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                    If Int(Value) >= TimeInterval._EndHour Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                End If
                If SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.EndHour Then
                    If Int(Value) = 0 Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                    If Int(Value) <= TimeInterval._StartHour Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                End If
                ' The argument layout matches SetSpeedAndTimeInterval2. The command name is
                ' therefore the only part of the message that tells these speed-interval changes
                ' apart from the tariff cost-interval changes.
                Core.AddArgsToString(Argumensts, {ID, TariffGUID, TimeInterval._GUID, SpeedAndTimeIntervalType, Value})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF2" & ChrW(1) & Argumensts.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.AddInterval Then
                Dim StartHour As Integer = Value(0)
                Dim EndHour As Integer = Value(1)
                Dim DownloadSpeed As Long = Value(2)
                Dim UploadSpeed As Long = Value(3)
                Dim SpeedSourceType As Integer = Value(4)
                Dim RadiusGuid As String = Value(5)
                Dim ReplySpeeds As Boolean = Value(6)
                Dim Day As Integer = Value(7)
                If Int(StartHour) < 0 Or Int(StartHour) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                If Int(EndHour) < 0 Or Int(EndHour) > 24 Then Throw New Exception("Bad value!" & vbNewLine & "Hour is value between 0 and 24.")
                If Int(StartHour) = 24 Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be 24.")
                If Not Int(StartHour) < EndHour Then Throw New Exception("Bad value!" & vbNewLine & "Start hour can not be more or equal then end hour.")
                If Int(EndHour) = 0 Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be 0.")
                If Not Int(EndHour) > StartHour Then Throw New Exception("Bad value!" & vbNewLine & "End hour can not be more or equal then start hour.")
                If Day < 0 Or Day > 6 Then Throw New Exception("Bad value!" & vbNewLine & "Day is value between 0 and 6.")
                ' The add request carries the same twelve positions as in the other two methods,
                ' with TariffGUID as the owner.
                Core.AddArgsToString(Argumensts, {ID, TariffGUID, 0, SpeedAndTimeIntervalType, StartHour, EndHour, DownloadSpeed, UploadSpeed, SpeedSourceType, RadiusGuid, ReplySpeeds, Day})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF2" & ChrW(1) & Argumensts.ToString, Nothing)
            ElseIf SpeedAndTimeIntervalType = SpeedAndTimeIntervalType.RemoveInterval Then
                Core.AddArgsToString(Argumensts, {ID, TariffGUID, TimeInterval._GUID, SpeedAndTimeIntervalType})
                SVC_Connector.Send("SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF2" & ChrW(1) & Argumensts.ToString, Nothing)
            End If
            Return Me.GetWaiter(ID, False, False, False)(2)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        ' Reached only through the Catch, since every path in the Try ends in a Return or a throw.
        Return False
    End Function
#End Region

End Class
