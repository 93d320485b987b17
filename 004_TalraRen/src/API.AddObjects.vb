' Sends requests to a server through SVC_Connector to add tariffs, groups, services, telnet
' connections and cashiers, to remove a tariff, and to set client comments, personal data and
' client or tariff speed limits. Each method follows the same path. It checks isConnected, builds
' a numeric request id and packs the id and arguments with Core.AddArgsToString. It then sends the
' command name joined to them by Chr(1) and blocks in GetWaiter until the reply with that id
' arrives. Add methods then find the new object by name through the matching Get method, while the
' other methods return element 2 of the waiter's result. The not-connected check sits outside each
' Try, so it reaches the caller, whereas any later exception is logged and turned into Nothing or
' False.
Imports System.Text

Partial Public Class API

    Friend Function RemoveTariff(Tariff As API.Tariff) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New StringBuilder()
            ' The id ties this request to its reply in GetWaiter. If the 16-character string holds
            ' only decimal digits, CLng parses it safely, since sixteen digits stay below
            ' Long.MaxValue (about 9.2e18).
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            Core.AddArgsToString(sb, {CStr(requestId), CStr(Tariff._GUID)})
            ' Send gets Nothing as its second argument here; the reply is read through GetWaiter
            ' instead.
            SVC_Connector.Send("REMOVE_TARIF" & Chr(1) & sb.ToString(), Nothing)
            Tariff = Nothing
            ' Element 2 of the waiter's result is converted with CBool; if it cannot be converted,
            ' the exception is caught and the method returns False.
            Return CBool(GetWaiter(requestId, False, False, False)(2))
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        ' Reached only after an exception has been logged.
        Return False
    End Function

    Public Function AddTariff(TariffName As String, Optional InputTrafficCost As Single = 0, Optional OutputTrafficCost As Single = 0, Optional InputSpeedLimit As Long = 0, Optional OutputSpeedLimit As Long = 0, Optional Credit As Single = 0, Optional DefaultBalance As Single = 0, Optional DefaultBalanceType As API.TariffDefaultBalanceType = API.TariffDefaultBalanceType.BalanceAfterDebitingSubscriptionFee, Optional SubscriptionFee As Single = 0, Optional PortFee As Single = 0, Optional PaymentType As API.TariffPaymentType = API.TariffPaymentType.PrePayment, Optional TarifficationPeriod As API.TarifficationPeriodType = API.TarifficationPeriodType.Everymonth) As API.Tariff
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            ' Arguments are positional, so their order must match what the command expects. The
            ' three enums go as their Integer values rather than their names. The Single values
            ' pass through CStr, which formats them with the current culture.
            Core.AddArgsToString(sb, {CStr(requestId), TariffName, CStr(InputTrafficCost), CStr(OutputTrafficCost), CStr(InputSpeedLimit), CStr(OutputSpeedLimit), CStr(Credit), CStr(DefaultBalance), CStr(CInt(DefaultBalanceType)), CStr(SubscriptionFee), CStr(PortFee), CStr(CInt(PaymentType)), CStr(CInt(TarifficationPeriod))})
            SVC_Connector.Send("ADD_TARIFF" & Chr(1) & sb.ToString(), Nothing)
            ' Waiting before GetTariffs keeps the lookup from running before the server has
            ' handled ADD_TARIFF. Failures here give Nothing.
            GetWaiter(requestId, False, False, False)
            ' The returned tariff is whatever GetTariffs finds for this name, so the result
            ' depends entirely on that lookup, including when the name already existed.
            Return GetTariffs(TariffName)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function AddGroup(GroupName As String) As API.Group
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            Core.AddArgsToString(sb, {CStr(requestId), GroupName})
            SVC_Connector.Send("ADD_GROUP" & Chr(1) & sb.ToString(), Nothing)
            ' Only the wait matters here and the reply itself is discarded; the result comes from
            ' GetGroups finding the name afterwards.
            GetWaiter(requestId, False, False, False)
            Return GetGroups(GroupName)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function AddService(ServiceName As String, ServiceType As API.ServiceTypeInfo) As API.Service
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            ' Unlike the other Add methods, the service type is sent as its Integer value ahead of
            ' the name.
            Core.AddArgsToString(sb, {CStr(requestId), CStr(CInt(ServiceType)), ServiceName})
            SVC_Connector.Send("ADD_SERVICE" & Chr(1) & sb.ToString(), Nothing)
            GetWaiter(requestId, False, False, False)
            Return GetServices(ServiceName)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function AddTelnetConnection(ConnectionName As String, IP As String, Login As String, Password As String, Optional Port As Short = 23, Optional Comment As String = "", Optional IsEnabled As Boolean = True, Optional Timeout As Integer = 10) As API.TelnetConnection
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            ' The Short port is widened to Integer text, so the default 23 is sent as "23". The
            ' server reads the connection's timeout (seconds) after the enabled flag.
            Core.AddArgsToString(sb, {CStr(requestId), ConnectionName, IP, CStr(CInt(Port)), Login, Password, Comment, CStr(IsEnabled), CStr(Timeout)})
            SVC_Connector.Send("ADD_TELNET" & Chr(1) & sb.ToString(), Nothing)
            GetWaiter(requestId, False, False, False)
            ' The new connection is looked up by ConnectionName once the server has replied.
            Return GetTelnets(ConnectionName)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function AddCashier(Name As String, Login As String, Password As String, Optional Comment As String = "", Optional IsEnabled As Boolean = True) As API.Cashier
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            ' The packed arguments start with Login after the request id.
            Core.AddArgsToString(sb, {CStr(requestId), Login, Password, Comment, CStr(IsEnabled)})
            SVC_Connector.Send("ADD_CASHIER" & Chr(1) & sb.ToString(), Nothing)
            GetWaiter(requestId, False, False, False)
            ' The cashier is looked up by Login, not by Name.
            Return GetCashiers(Login)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function SetClientComment(ClientGUID As Long, CommentText As String, Optional CommentNumber As Integer = 0) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            ' This range check sits inside the Try, so a number outside 0..4 is logged and gives
            ' False instead of reaching the caller.
            If CommentNumber > 4 Or CommentNumber < 0 Then Throw New Exception("Bad comment number!")
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            Core.AddArgsToString(sb, {CStr(requestId), CStr(ClientGUID), CommentText})
            ' Comment number 0 uses the plain SET_COMMENT command, while 1 to 4 append the digit,
            ' so 3 sends SET_COMMENT3.
            SVC_Connector.Send(CStr("SET_COMMENT" & If(CommentNumber = 0, "", CommentNumber) & Chr(1) & sb.ToString()), Nothing)
            Return CBool(GetWaiter(requestId, False, False, False)(2))
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return False
    End Function

    Friend Function SetPersonalInfo(ClientGUID As Long, PersonalInfoType As API.Client.PersonalDataInfo.PersonalDataType, Value As Object) As Object
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            If PersonalInfoType = API.Client.PersonalDataInfo.PersonalDataType.Contract Then
                ' Contract values must pass IsNumeric. A value like "12a" throws here, is logged,
                ' and the method returns False.
                If Not IsNumeric(Value) Then Throw New Exception("Contract value must be a number!")
            End If
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            ' Every type other than Field sends CStr(Value) as the single value argument.
            If Not PersonalInfoType = API.Client.PersonalDataInfo.PersonalDataType.Field Then
                Core.AddArgsToString(sb, {CStr(requestId), CStr(ClientGUID), CStr(CInt(PersonalInfoType)), CStr(Value)})
            Else
                ' For Field, Value is indexed through late binding. Element 0 must be the
                ' FieldInfo and element 1 the raw value.
                Dim field As API.Client.PersonalDataInfo.FieldInfo = CType(Value(0), API.Client.PersonalDataInfo.FieldInfo)
                Dim fieldValue As String = ""
                ' The parent field's type decides how the value is encoded. A type matched by none
                ' of the branches leaves fieldValue empty, and the empty string is sent.
                If field._ParentField.FieldType = API.FieldTypeInfo.TextValue Or field._ParentField.FieldType = API.FieldTypeInfo.ListValue Then
                    fieldValue = CStr(Value(1))
                ElseIf field._ParentField.FieldType = API.FieldTypeInfo.NumValue Then
                    fieldValue = CStr(Value(1))
                ElseIf field._ParentField.FieldType = API.FieldTypeInfo.DateValue Then
                    ' Dates are sent as the text of Core.DateToBinary's result rather than as a
                    ' formatted date.
                    fieldValue = CStr(Core.DateToBinary(CDate(Value(1))))
                ElseIf field._ParentField.FieldType = API.FieldTypeInfo.FlagValue Then
                    ' Flags are rounded by CInt and then clamped to 0..1, so 5 becomes "1" and -2
                    ' becomes "0".
                    fieldValue = CStr(CInt(Value(1)))
                    If CDbl(fieldValue) < 0 Then
                        fieldValue = CStr(0)
                    ElseIf CDbl(fieldValue) > 1 Then
                        fieldValue = CStr(1)
                    End If
                End If
                ' The field's GUID goes between the type code and the encoded value.
                Core.AddArgsToString(sb, {CStr(requestId), CStr(ClientGUID), CStr(CInt(PersonalInfoType)), CStr(field.GUID), fieldValue})
            End If
            SVC_Connector.Send("SET_PERSONAL_INFO" & Chr(1) & sb.ToString(), Nothing)
            ' Returns element 2 of the reply without conversion, while failures return the Boolean
            ' False, so callers receive an Object.
            Return GetWaiter(requestId, False, False, False)(2)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return False
    End Function

    Friend Function SetSpeedLimits(ClientGUID As Long, SpeedLimitsInfoType As API.SpeedLimitsInfoParams, Value As String) As Object
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            If SpeedLimitsInfoType = API.SpeedLimitsInfoParams.GuaranteedSpeedAlgoritm Then
                ' Int floors the value for this check only, and Value is still sent exactly as
                ' written. For example, "1.5" passes as 1 and "1.5" is sent.
                If Int(CObj(Value)) < 0 Or Int(CObj(Value)) > 1 Then Throw New Exception("Bad value!")
            End If
            If SpeedLimitsInfoType = API.SpeedLimitsInfoParams.Priority Then
                ' Priority is accepted from 0 through 8 inclusive by this check.
                If Int(CObj(Value)) < 0 Or Int(CObj(Value)) > 8 Then Throw New Exception("Bad value!" & vbCrLf & "Priority is value between 1 and 8")
            End If
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            ' The speed-limit parameter goes as its Integer value, followed by the text value.
            Core.AddArgsToString(sb, {CStr(requestId), CStr(ClientGUID), CStr(CInt(SpeedLimitsInfoType)), Value})
            SVC_Connector.Send("SET_SPEED_LIMITS" & Chr(1) & sb.ToString(), Nothing)
            Return GetWaiter(requestId, False, False, False)(2)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses the same checks, packing and reply handling as SetSpeedLimits, but is keyed by tariff
    ''' GUID and sends SET_SPEED_LIMITS_TARIFF.
    ''' </summary>
    Friend Function SetSpeedLimits2(TariffGUID As Long, SpeedLimitsInfoType As API.SpeedLimitsInfoParams, Value As String) As Object
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            If SpeedLimitsInfoType = API.SpeedLimitsInfoParams.GuaranteedSpeedAlgoritm Then
                ' As in SetSpeedLimits, only 0 and 1 pass after flooring.
                If Int(CObj(Value)) < 0 Or Int(CObj(Value)) > 1 Then Throw New Exception("Bad value!")
            End If
            If SpeedLimitsInfoType = API.SpeedLimitsInfoParams.Priority Then
                If Int(CObj(Value)) < 0 Or Int(CObj(Value)) > 8 Then Throw New Exception("Bad value!" & vbCrLf & "Priority is value between 1 and 8")
            End If
            Dim sb As New StringBuilder()
            Dim requestId As Long = CLng(Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
            Core.AddArgsToString(sb, {CStr(requestId), CStr(TariffGUID), CStr(CInt(SpeedLimitsInfoType)), Value})
            SVC_Connector.Send("SET_SPEED_LIMITS_TARIFF" & Chr(1) & sb.ToString(), Nothing)
            ' Returns the reply's element 2 unconverted; on any logged exception it returns False.
            Return GetWaiter(requestId, False, False, False)(2)
        Catch ex As Exception
            Core.ErrorToLog(ex)
        End Try
        Return False
    End Function

End Class
