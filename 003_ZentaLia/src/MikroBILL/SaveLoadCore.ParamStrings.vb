' Turns billing settings into text for the service side: JSON fragments for parameters and
' dropdown options, and "||"-delimited strings for tariff and group traffic limits. AddParam and
' GetDropboxSB append to a StringBuilder the caller owns, so the caller builds the surrounding
' JSON object. InitServicePort starts one ServiceBG instance on two background threads, and those
' threads share it. Every method catches its own exceptions and sends them to ErrorToLog, so a
' failure leaves a partial or empty result rather than throwing.
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports MikroBILL.ServiceBG_Core
Imports MikroBILL.FunctionsAndSubs
Imports System.Data.Common
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Friend Class SaveLoadCore
#Region "savecode"

    ''' <summary>
    ''' Appends one "name":value pair to SB, with a trailing comma unless AddComma is False, so the
    ''' last pair of an object must pass False.
    ''' </summary>
    Public Sub AddParam(ByRef SB As StringBuilder, ParamName As String, ParamValue As Object, Optional AddComma As Boolean = True)
        Try
            ' Strings are escaped and quoted, Booleans become lowercase true/false, and Single or
            ' Decimal values have a comma decimal separator swapped for a dot. For example, 1,5
            ' under a comma locale becomes 1.5. Any other type is concatenated as its default
            ' string form without quotes.
            If TypeOf ParamValue Is String Then ParamValue = """" & EncodeJSON(EscapeString(ParamValue)) & """" Else If TypeOf ParamValue Is Boolean Then ParamValue = ParamValue.ToString.ToLower() Else If TypeOf ParamValue Is Single Or TypeOf ParamValue Is Decimal Then ParamValue = ParamValue.ToString.Replace(",", ".")
            SB.Append("""" & EncodeJSON(EscapeString(ParamName)) & """:" & ParamValue & If(AddComma, ",", ""))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a selected value plus a sibling "&lt;name&gt;OBJ" object that holds the option list.
    ''' tmpSB is ByRef and is built only when Nothing, so a caller can reuse one option list across
    ''' several calls.
    ''' </summary>
    Public Sub GetDropboxSB(ByRef SB As StringBuilder, Obj As Object, ParamName As String, ParamValue As String, ByRef tmpSB As StringBuilder, Optional AddComma As Boolean = True)
        Try
            If IsNothing(tmpSB) Then
                tmpSB = New StringBuilder
                ' Obj must be indexable and expose Count. Each element is either a String, used as
                ' both text and value, or an object with Name and GUID.
                For i As Integer = 0 To Obj.Count - 1
                    If TypeOf Obj(i) Is String Then
                        Dim Vals = EncodeJSON(EscapeString(Obj(i)))
                        tmpSB.Append("{""text"":""" & Vals & """, ""value"":""" & Vals & """},")
                    Else
                        ' GUID is emitted unquoted, so it must already be valid JSON as written.
                        tmpSB.Append("{""text"":""" & EncodeJSON(EscapeString(Obj(i).Name)) & """, ""value"":" & Obj(i).GUID & "},")
                    End If
                Next
            End If
            ' ParamName is escaped once here and reused for both keys below.
            ParamName = EncodeJSON(EscapeString(ParamName))
            SB.Append("""" & ParamName & """:""" & EncodeJSON(EscapeString(ParamValue)) & """,")
            ' TrimEnd removes the comma after the last option. An empty Obj yields "Option":[].
            SB.Append("""" & ParamName & "OBJ"":{""Option"":[" & tmpSB.ToString.TrimEnd(","c) & "]")
            SB.Append("}" & If(AddComma, ",", ""))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub AddDbgCashier()
        Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region
#Region "ServicePort"

    ''' <summary>
    ''' Import runs skip the service connection entirely.
    ''' </summary>
    Public Sub InitServicePort(IsImport As Boolean)
        Try
            If IsImport = False Then
                ' Both threads receive the same SVCc instance, so GoConector and GoTCPTransport
                ' share its state.
                SVCc = New ServiceBG
                SVC_Connector_Thread = New Thread(AddressOf SVCc.GoConector)
                Try
                    ' Setting a thread's Name twice throws, so failures here are ignored instead
                    ' of aborting startup.
                    SVC_Connector_Thread.Name = "SVC_connector"
                Catch
                End Try
                SVC_Connector_Thread.Priority = ThreadPriority.AboveNormal
                SVC_Connector_Thread.Start()
                SVC_Connector_Thread2 = New Thread(AddressOf SVCc.GoTCPTransport)
                Try
                    SVC_Connector_Thread2.Name = "SVC_transport"
                Catch
                End Try
                SVC_Connector_Thread2.Priority = ThreadPriority.AboveNormal
                SVC_Connector_Thread2.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Function GetParamString() As String
        Return MyParams.GetParamString
    End Function

#End Region
#Region "New Functions"

    ''' <summary>
    ''' Packs a tariff into three positional "||"-joined strings (general, month limits, day limits)
    ''' and a "/\"-joined TimeBillingData list. Readers split by position, so field order must not
    ''' change.
    ''' </summary>
    Public Function GetTarifString(GRP As TarifInfo) As GroupReturnInfo
        Try
            Dim _res As New GroupReturnInfo
            Dim sb As New StringBuilder
            sb.Append(GRP.TopRx)
            sb.Append("||")
            sb.Append(GRP.TopTx)
            sb.Append("||")
            ' Boolean flags go through Int so that they are written as numbers, not True/False.
            sb.Append(Int(GRP.UseTimeBilling))
            sb.Append("||")
            sb.Append(GRP.BurstProz)
            sb.Append("||")
            sb.Append(GRP.BurstTime)
            sb.Append("||")
            sb.Append(Int(GRP.LimitsOnOFF))
            sb.Append("||")
            sb.Append(GRP.Priority)
            sb.Append("||")
            sb.Append(GRP.OutInterface)
            sb.Append("||")
            sb.Append(GRP.SQkind)
            sb.Append("||")
            sb.Append(Int(GRP.UseFakeLimits))
            sb.Append("||")
            sb.Append(GRP.FakeTopRx)
            sb.Append("||")
            sb.Append(GRP.FakeTopTx)
            sb.Append("||")
            sb.Append(Int(GRP.HideTrafficLimits))
            _res.General = sb.ToString
            ' The same builder is cleared and reused for each section.
            sb.Clear()
            sb.Append(GRP.MonthTrafLimits.MaxMonthTraffic)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.MinStepedPriority)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.MinStepedRx)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.MinStepedTx)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.StepPriority)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.StepRx)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.StepTx)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.CurMonthTraffic)
            sb.Append("||")
            sb.Append(GRP.MonthTrafLimits.CurMonthStart)
            sb.Append("||")
            sb.Append(Int(GRP.MonthTrafLimits.ResetTrafficOn1stDayInMonth))
            sb.Append("||")
            sb.Append(Int(GRP.MonthTrafLimits.BlockOnZero))
            sb.Append("||")
            _res.MonthTrafLimits = sb.ToString
            sb.Clear()
            sb.Append(GRP.DayTrafLimits.MaxDayTraffic)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.MinStepedPriority)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.MinStepedRx)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.MinStepedTx)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.StepPriority)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.StepRx)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.StepTx)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.CurDayTraffic)
            sb.Append("||")
            sb.Append(GRP.DayTrafLimits.CurDayStart)
            sb.Append("||")
            sb.Append(Int(GRP.DayTrafLimits.BlockOnZero))
            _res.DayTrafLimits = sb.ToString
            sb.Clear()
            ' When TimeBillingData is Nothing, _res.TimeBillingData is left unset.
            If Not IsNothing(GRP.TimeBilling.TimeBillingData) Then
                For Each _t In GRP.TimeBilling.TimeBillingData
                    sb.Append(_t & "/\")
                Next
                ' An empty list would make the Mid length -2, so the builder is padded to two
                ' characters to get length 0 and an empty result.
                If sb.Length < 3 Then
                    sb.Clear()
                    sb.Append("  ")
                End If
                ' Drops the final "/\". For example, items a and b give "a/\b/\" (length 6), and
                ' Mid(…,1,4) returns "a/\b". One item "x" gives "x/\" (length 3, not padded),
                ' which returns "x".
                _res.TimeBillingData = Mid(sb.ToString, 1, sb.Length - 2)
            End If
            Return _res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Reached only after an exception, so callers get Nothing here, unlike GetGroupString.
        Return Nothing
    End Function

    ''' <summary>
    ''' Group counterpart of GetTarifString. It fills only the month, day and time-billing parts and
    ''' leaves General unset.
    ''' </summary>
    Friend Function GetGroupString(GRP As GroupInfo) As GroupReturnInfo
        Try
            Dim tmp = ""
            Dim _res As New GroupReturnInfo
            ' Uses the same field order as the month section of GetTarifString, with flags
            ' converted through Int.
            tmp = CStr(GRP.MonthTrafLimits.MaxMonthTraffic) &
               "||" & CStr(GRP.MonthTrafLimits.MinStepedPriority) &
               "||" & CStr(GRP.MonthTrafLimits.MinStepedRx) &
               "||" & CStr(GRP.MonthTrafLimits.MinStepedTx) &
               "||" & CStr(GRP.MonthTrafLimits.StepPriority) &
               "||" & CStr(GRP.MonthTrafLimits.StepRx) &
               "||" & CStr(GRP.MonthTrafLimits.StepTx) &
               "||" & CStr(GRP.MonthTrafLimits.CurMonthTraffic) &
               "||" & CStr(GRP.MonthTrafLimits.CurMonthStart) &
               "||" & Int(GRP.MonthTrafLimits.ResetTrafficOn1stDayInMonth) &
               "||" & Int(GRP.MonthTrafLimits.BlockOnZero)
            _res.MonthTrafLimits = tmp
            tmp = CStr(GRP.DayTrafLimits.MaxDayTraffic) &
               "||" & CStr(GRP.DayTrafLimits.MinStepedPriority) &
               "||" & CStr(GRP.DayTrafLimits.MinStepedRx) &
               "||" & CStr(GRP.DayTrafLimits.MinStepedTx) &
               "||" & CStr(GRP.DayTrafLimits.StepPriority) &
               "||" & CStr(GRP.DayTrafLimits.StepRx) &
               "||" & CStr(GRP.DayTrafLimits.StepTx) &
               "||" & CStr(GRP.DayTrafLimits.CurDayTraffic) &
               "||" & CStr(GRP.DayTrafLimits.CurDayStart) &
               "||" & Int(GRP.DayTrafLimits.BlockOnZero)
            _res.DayTrafLimits = tmp
            If Not IsNothing(GRP.TimeBilling.TimeBillingData) Then
                tmp = ""
                For Each _t In GRP.TimeBilling.TimeBillingData
                    tmp &= _t & "/\"
                Next
                ' Applies the same padding rule as in GetTarifString, so an empty list yields an
                ' empty string instead of a negative Mid length.
                If tmp.Length < 3 Then tmp = "  "
                _res.TimeBillingData = Mid(tmp, 1, tmp.Length - 2)
            End If
            Return _res
        Catch ex As Exception
            ErrorToLog(ex)
            ' On failure this returns an empty GroupReturnInfo rather than Nothing.
            Return New GroupReturnInfo
        End Try
    End Function

#End Region
End Class
End Namespace
