Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices.Marshal
Imports System.Text.RegularExpressions


Partial Public Class API

#Region "Universal Set Methods"

    ''' <summary>
    ''' Set Script param
    ''' </summary>
    ''' <param name="ScriptObj">Script object</param>
    ''' <param name="ScriptDataType">Script parameter to set</param>
    ''' <param name="Value">Value. Value depends on the parameter</param>
    ''' <returns></returns>
    Friend Function SetScriptParam(ScriptObj As Script, ScriptDataType As ScriptParamsSetInfo, Value As Object) As Boolean
        ' This check is outside the Try, so a missing connection reaches the caller as an
        ' exception. All later errors are logged and turn into False.
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            ' Sixteen random digits become the request number. It fits in a Long because
            ' 9,999,999,999,999,999 is below Long.MaxValue, and any leading zeros are lost. The
            ' same number goes first in the arguments and is passed to GetWaiter.
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim argsStr As New StringBuilder
            If ScriptDataType = ScriptParamsSetInfo.Days Then
                Dim Day As Integer = Value(1)
                ' A Value(1) that cannot convert to Integer throws here. The error is logged and
                ' the function returns False.
                If Day < 1 Or Day > 31 Then Throw New Exception("Day should be in the range from 1 to 31!")
                ' The day is sent zero-based: 1 goes out as 0 and 31 as 30. Hours below go out
                ' unchanged, 0 to 23. Value must be indexable; Value(0) goes through Int(), so a
                ' fraction is cut to a whole number.
                AddArgsToString(argsStr, ReqGuid, ScriptObj.GUID, ScriptDataType, Int(Value(0)), (Value(1) - 1))
                SVC_Connector.Send("SET_SCRIPT_DATA" & Chr(1) & argsStr.ToString, Nothing)
            ElseIf ScriptDataType = ScriptParamsSetInfo.Hours Then
                Dim Hour As Integer = Value(1)
                If Hour < 0 Or Hour > 23 Then Throw New Exception("Hour should be in the range from 0 to 23!")
                AddArgsToString(argsStr, ReqGuid, ScriptObj.GUID, ScriptDataType, Int(Value(0)), (Value(1)))
                SVC_Connector.Send("SET_SCRIPT_DATA" & Chr(1) & argsStr.ToString, Nothing)
            ElseIf ScriptDataType = ScriptParamsSetInfo.Remove Then
                ' Remove and Execute send only the script GUID, so Value is ignored for them.
                AddArgsToString(argsStr, ReqGuid, ScriptObj.GUID)
                SVC_Connector.Send("REMOVE_SCRIPT" & Chr(1) & argsStr.ToString, Nothing)
            ElseIf ScriptDataType = ScriptParamsSetInfo.Execute Then
                AddArgsToString(argsStr, ReqGuid, ScriptObj.GUID)
                SVC_Connector.Send("RUN_SCRIPT" & Chr(1) & argsStr.ToString, Nothing)
            Else
                ' All remaining parameter types send Value as passed, with no range check.
                AddArgsToString(argsStr, ReqGuid, ScriptObj.GUID, ScriptDataType, Value)
                SVC_Connector.Send("SET_SCRIPT_DATA" & Chr(1) & argsStr.ToString, Nothing)
            End If
            Dim ans = GetWaiter(ReqGuid, False, False, False)
            ' Item 2 of the answer holds the result. It is turned into a Boolean implicitly, so if
            ' that conversion fails the Catch runs and False is returned.
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Creates new script
    ''' </summary>
    ''' <param name="Name">Script unique name</param>
    ''' <param name="ScriptText">Script body code</param>
    ''' <returns>API Script object</returns>
    Public Function AddScript(Name As String, ScriptText As String) As Script
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            AddArgsToString(argsStr, ReqGUID, Name, ScriptText)
            SVC_Connector.Send("ADD_SCRIPT" & Chr(1) & argsStr.ToString, Nothing)

            ' The answer is not checked here. The new script is then looked up by Name, so the
            ' name must be unique for the lookup to return this script.
            GetWaiter(ReqGUID, False, False, False)
            Return GetScripts(Name)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Set MikroTik param
    ''' </summary>
    ''' <param name="MikroTikObj">Mikro Tik System object</param>
    ''' <param name="MikroTikDataType">Mikro Tik parameter to set</param>
    ''' <param name="Value">Value. Value depends on the parameter</param>
    ''' <returns></returns>
    Friend Function SetMikroTikParam(MikroTikObj As MikroTik, MikroTikDataType As MikroTikParams, Value As String) As Boolean
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            If MikroTikDataType = MikroTikParams.IP Then
                ' Only the IP parameter is validated before sending. Other parameters go out as
                ' given.
                If Not CheckIP(Value, True) Then Throw New Exception("Bad IP address!")
            End If

            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            AddArgsToString(argsStr, ReqGuid, MikroTikObj.GUID, MikroTikDataType, Value)
            SVC_Connector.Send("SET_MIKROTIK_DATA" & Chr(1) & argsStr.ToString, Nothing)

            Dim ans = GetWaiter(ReqGuid, False, False, False)
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set client tariff
    ''' </summary>
    ''' <param name="ClientGUID">Client GUID</param>
    ''' <param name="Tariff">Tariff object</param>
    ''' <param name="WithActivationFee">Charge activation fee</param>
    ''' <returns></returns>
    Friend Function SetTariff(ClientGUID As Long, Tariff As Tariff, Optional WithActivationFee As Boolean = True) As Boolean
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' The 0 after the client selects the current tariff. SetNextTariff uses 1 on the same
            ' SET_BILLING_DATA command. The activation fee flag is passed as a Boolean here, while
            ' SetNextTariff passes its flags through Int().
            AddArgsToString(argsStr, ReqGuid, ClientGUID, 0, Tariff._GUID, WithActivationFee)
            SVC_Connector.Send("SET_BILLING_DATA" & Chr(1) & argsStr.ToString, Nothing)

            Dim ans = GetWaiter(ReqGuid, False, False, False)
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set client next tariff
    ''' </summary>
    ''' <param name="ClientGUID">Client GUID</param>
    ''' <param name="NextTariff">Tariff object</param>
    ''' <param name="TarifChangeDate">Date of tariff change</param>
    ''' <param name="WithSubscriptionFee">Charge subscription fee</param>
    ''' <param name="NextTariffAtPayTime">Apply next tariff at pay date</param>
    ''' <returns></returns>
    Friend Function SetNextTariff(ClientGUID As Long, NextTariff As Tariff, TarifChangeDate As Date, Optional WithSubscriptionFee As Boolean = True, Optional NextTariffAtPayTime As Boolean = True) As Boolean
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' The change date is encoded with DateToBinary before it is sent. The two flags go
            ' through Int() instead of being passed as Booleans.
            AddArgsToString(argsStr, ReqGuid, ClientGUID, 1, DateToBinary(TarifChangeDate), NextTariff._GUID, Int(WithSubscriptionFee), Int(NextTariffAtPayTime))
            SVC_Connector.Send("SET_BILLING_DATA" & Chr(1) & argsStr.ToString, Nothing)

            Dim ans = GetWaiter(ReqGuid, False, False, False)
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set Tariff data. Return short, long, boolean or True.
    ''' True on general success or boolean on specified request success
    ''' </summary>
    ''' <param name="TariffGUID">Tariff GUID</param>
    ''' <param name="TariffDataClassType">Tariff general param</param>
    ''' <param name="TariffDataType">Tariff specified param data class type</param>
    ''' <param name="Value">New value</param>
    ''' <returns></returns>
    Friend Function SetTariffData(TariffGUID As Long, TariffDataClassType As [Enum], TariffDataType As [Enum], Value As String) As Object
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' A Nothing value is replaced by 0, so the server receives "0" instead of an empty
            ' argument.
            If IsNothing(Value) Then Value = 0
            AddArgsToString(argsStr, ReqGuid, TariffGUID, Convert.ToInt16(TariffDataClassType), Convert.ToInt16(TariffDataType), Value)
            SVC_Connector.Send("SET_TARIFF_DATA" & Chr(1) & argsStr.ToString, Nothing)

            ' Class 0 with type 9 is the only pair whose answer is read as a Long; every other
            ' pair returns a Boolean. Both enums go through Convert.ToInt16, so their values must
            ' fit in a Short.
            If Convert.ToInt16(TariffDataClassType) = 0 And Convert.ToInt16(TariffDataType) = 9 Then Return CLng(GetWaiter(ReqGuid, False, False, False)(2)) 'Long result
            Return CBool(GetWaiter(ReqGuid, False, False, False)(2)) 'True or False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Any failure returns the Boolean False, even for the pair whose success result is a Long.
        ' Callers must check the type before they use the result.
        Return False
    End Function

    ''' <summary>
    ''' Set Group data. Return short, long, boolean or True.
    ''' True on general success or boolean on specified request success
    ''' </summary>
    ''' <param name="GroupGUID">Group GUID</param>
    ''' <param name="GroupDataClassType">Group general param</param>
    ''' <param name="GroupDataType">Group specified param data class type</param>
    ''' <param name="Value">New value</param>
    ''' <returns></returns>
    Friend Function SetGroupData(GroupGUID As Long, GroupDataClassType As [Enum], GroupDataType As [Enum], Value As String) As Object
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' A Nothing value is replaced by 0, so the server receives "0" instead of an empty
            ' argument.
            If IsNothing(Value) Then Value = 0
            AddArgsToString(argsStr, ReqGuid, GroupGUID, Convert.ToInt16(GroupDataClassType), Convert.ToInt16(GroupDataType), Value)
            SVC_Connector.Send("SET_GROUP_DATA" & Chr(1) & argsStr.ToString, Nothing)

            ' Class 0 with type 9 is the only pair whose answer is read as a Long; every other
            ' pair returns a Boolean. Both enums must fit in a Short.
            If Convert.ToInt16(GroupDataClassType) = 0 And Convert.ToInt16(GroupDataType) = 9 Then Return CLng(GetWaiter(ReqGuid, False, False, False)(2)) 'Long result
            Return CBool(GetWaiter(ReqGuid, False, False, False)(2)) 'True or False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set RADIUS data param
    ''' </summary>
    ''' <param name="RADIUS_Attr">RADIUS Attribute info</param>
    ''' <param name="RadiusParam">RADIUS param</param>
    ''' <param name="Value">Value. Length depends on the parameter</param>
    ''' <returns></returns>
    Friend Function SetRadiusData(RADIUS_Attr As RADIUS_Attribute_Info, RadiusParam As RangeParamType, Value As String) As Boolean
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' The parent type picks the command: tariff attributes and group attributes use
            ' different commands with the same argument layout.
            If TypeOf RADIUS_Attr._Parent Is Tariff Then
                AddArgsToString(argsStr, ReqGuid, DirectCast(RADIUS_Attr._Parent, Tariff)._GUID, RADIUS_Attr._GUID, RadiusParam, Value)
                SVC_Connector.Send("SET_TARIFF_RADIUS_DATA" & Chr(1) & argsStr.ToString, Nothing)
            ElseIf TypeOf RADIUS_Attr._Parent Is Group Then
                AddArgsToString(argsStr, ReqGuid, DirectCast(RADIUS_Attr._Parent, Group)._GUID, RADIUS_Attr._GUID, RadiusParam, Value)
                SVC_Connector.Send("SET_GROUP_RADIUS_DATA" & Chr(1) & argsStr.ToString, Nothing)
            End If

            Dim ans = GetWaiter(ReqGuid, False, False, False)
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set Range/Pool/IPbind data
    ''' </summary>
    ''' <param name="Range">Range object</param>
    ''' <param name="RangeParam">Pool Param</param>
    ''' <param name="Value">Value. Length depends on the parameter</param>
    ''' <returns></returns>
    Friend Function SetRangeData(Range As IPRange, RangeParam As RangeParamType, Value As String) As Boolean
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' The parent type picks the command. Tariff, group and DHCP pools share one argument
            ' layout: parent GUID, range GUID, parameter, value.
            If TypeOf Range._Parent Is Tariff Then
                AddArgsToString(argsStr, ReqGuid, DirectCast(Range._Parent, Tariff)._GUID, Range._GUID, RangeParam, Value)
                SVC_Connector.Send("SET_TARIFF_POOL_DATA" & Chr(1) & argsStr.ToString, Nothing)
            ElseIf TypeOf Range._Parent Is Group Then
                AddArgsToString(argsStr, ReqGuid, DirectCast(Range._Parent, Group)._GUID, Range._GUID, RangeParam, Value)
                SVC_Connector.Send("SET_GROUP_POOL_DATA" & Chr(1) & argsStr.ToString, Nothing)
            ElseIf TypeOf Range._Parent Is IPPool Then
                AddArgsToString(argsStr, ReqGuid, DirectCast(Range._Parent, IPPool)._GUID, Range._GUID, RangeParam, Value)
                SVC_Connector.Send("SET_DHCP_POOL_DATA" & Chr(1) & argsStr.ToString, Nothing)
            End If

            Dim ans = GetWaiter(ReqGuid, False, False, False)
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Starts client promised payment
    ''' </summary>
    ''' <param name="ClientGUID">Client GUID</param>
    ''' <param name="PromisedPayment">Service GUID, that will be used as promised payment block. If value is Nothing then use default promised payment service</param>
    ''' <returns></returns>
    Friend Function StartPromisedPayment(ClientGUID As Long, Optional PromisedPayment As Service = Nothing) As Boolean
        If Not isConnected Then Throw New Exception("EldaTor is not connected!")
        Try
            Dim argsStr As New StringBuilder
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' A GUID of 0 asks for the default promised payment service, as the summary above
            ' states.
            Dim PPGuid As Long = 0
            If Not IsNothing(PromisedPayment) Then PPGuid = PromisedPayment._GUID
            AddArgsToString(argsStr, ReqGuid, ClientGUID, PPGuid)
            SVC_Connector.Send("START_DELAYED_FEE" & Chr(1) & argsStr.ToString, Nothing)

            Dim ans = GetWaiter(ReqGuid, False, False, False)
            Return ans(2) 'True or False.
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

#End Region

End Class
