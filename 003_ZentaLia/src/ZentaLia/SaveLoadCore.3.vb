Imports System.Text

Namespace ZentaLia
Partial Class SaveLoadCore
    Public Sub AddParam(ByRef SB As StringBuilder, ParamName As String, ParamValue As Object, Optional AddComma As Boolean = True)
        Try
            If TypeOf (ParamValue) Is String Then
                ParamValue = """" & EncodeJSON(EscapeString(CStr(ParamValue))) & """"
            ElseIf TypeOf (ParamValue) Is Boolean Then
                ' Boolean.ToString gives "True"/"False", but JSON needs lowercase literals.
                ParamValue = ParamValue.ToString.ToLower
            ElseIf TypeOf (ParamValue) Is Single Or TypeOf (ParamValue) Is Decimal Then
                ' ToString follows the current culture, which may use a comma as the decimal
                ' separator. JSON needs a dot.
                ParamValue = ParamValue.ToString.Replace(",", ".")
            End If
            ' Only strings are quoted. Every other value is appended as its plain text.
            SB.Append("""" & EncodeJSON(EscapeString(ParamName)) & """:" & ParamValue & If(AddComma, ",", ""))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes "Name":"value" followed by "NameOBJ":{"Option":[{text,value},...]}.
    ''' </summary>
    Public Sub GetDropboxSB(ByRef SB As StringBuilder, Obj As Object, ParamName As String, ParamValue As String, ByRef tmpSB As StringBuilder, Optional AddComma As Boolean = True)
        Try
            ' The option list is built only on the first call and handed back through tmpSB. Later
            ' calls reuse it and ignore Obj, so one list can serve many rows.
            If IsNothing(tmpSB) Then
                tmpSB = New StringBuilder
                Dim MaxInt As Integer = Obj.Count - 1
                For i1 As Integer = 0 To MaxInt
                    If TypeOf (Obj(i1)) Is String Then
                        Dim xInfo As String = EncodeJSON(EscapeString(CStr(Obj(i1))))
                        tmpSB.Append("{""text"":""" & xInfo & """, ""value"":""" & xInfo & """},")
                    Else
                        ' Non-string items use Name as the text and append GUID unquoted as the
                        ' value.
                        tmpSB.Append("{""text"":""" & EncodeJSON(EscapeString(CStr(Obj(i1).Name))) & """, ""value"":" & Obj(i1).GUID & "},")
                    End If
                Next
            End If
            ParamName = EncodeJSON(EscapeString(ParamName))
            SB.Append("""" & ParamName & """:""" & EncodeJSON(EscapeString(ParamValue)) & """,")
            ' Dropping the trailing comma keeps the array valid. An empty Obj gives "Option":[].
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
    ''' <summary>
    ''' Threads start only when not importing. Both run on the same ServiceBG instance.
    ''' </summary>
    Public Sub InitServicePort(IsImport As Boolean)
        Try
            If IsImport = False Then
                SVCc = New ServiceBG
                SVC_Connector_Thread = New Threading.Thread(AddressOf SVCc.GoConector)
                ' A failure to set the name is ignored so the thread still starts.
                Try
                    SVC_Connector_Thread.Name = "SVC_connector"
                Catch ex As Exception
                End Try
                SVC_Connector_Thread.Priority = Threading.ThreadPriority.AboveNormal
                SVC_Connector_Thread.Start()

                SVC_Connector_Thread2 = New Threading.Thread(AddressOf SVCc.GoTCPTransport)
                Try
                    SVC_Connector_Thread2.Name = "SVC_transport"
                Catch ex As Exception
                End Try
                SVC_Connector_Thread2.Priority = Threading.ThreadPriority.AboveNormal
                SVC_Connector_Thread2.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The field order and the "||" separators make up the stored format, so whatever reads it back
    ''' must use the same order. TimeBillingData stays unset when the source list is Nothing. Any
    ''' exception is logged and Nothing is returned.
    ''' </summary>
    Public Function GetTarifString(GRP As TarifInfo) As GroupReturnInfo
        Try
            Dim GR As New GroupReturnInfo
            Dim xInfo As New Text.StringBuilder
            xInfo.Append(GRP.TopRx)
            xInfo.Append("||")
            xInfo.Append(GRP.TopTx)
            xInfo.Append("||")
            ' Int on a Boolean gives -1 for True and 0 for False, so flags are written as -1 or 0,
            ' not 1.
            xInfo.Append(Int(GRP.UseTimeBilling))
            xInfo.Append("||")
            xInfo.Append(GRP.BurstProz)
            xInfo.Append("||")
            xInfo.Append(GRP.BurstTime)
            xInfo.Append("||")
            xInfo.Append(Int(GRP.LimitsOnOFF))
            xInfo.Append("||")
            xInfo.Append(GRP.Priority)
            xInfo.Append("||")
            xInfo.Append(GRP.OutInterface)
            xInfo.Append("||")
            xInfo.Append(GRP.SQkind)
            xInfo.Append("||")
            xInfo.Append(Int(GRP.UseFakeLimits))
            xInfo.Append("||")
            xInfo.Append(GRP.FakeTopRx)
            xInfo.Append("||")
            xInfo.Append(GRP.FakeTopTx)
            xInfo.Append("||")
            xInfo.Append(Int(GRP.HideTrafficLimits))
            GR.General = xInfo.ToString

            xInfo.Clear()
            xInfo.Append(GRP.MonthTrafLimits.MaxMonthTraffic) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.MinStepedPriority) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.MinStepedRx) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.MinStepedTx) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.StepPriority) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.StepRx) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.StepTx) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.CurMonthTraffic) : xInfo.Append("||")
            xInfo.Append(GRP.MonthTrafLimits.CurMonthStart) : xInfo.Append("||")
            xInfo.Append(Int(GRP.MonthTrafLimits.ResetTrafficOn1stDayInMonth)) : xInfo.Append("||")
            xInfo.Append(Int(GRP.MonthTrafLimits.BlockOnZero)) : xInfo.Append("||")
            GR.MonthTrafLimits = xInfo.ToString

            xInfo.Clear()
            xInfo.Append(GRP.DayTrafLimits.MaxDayTraffic) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.MinStepedPriority) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.MinStepedRx) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.MinStepedTx) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.StepPriority) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.StepRx) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.StepTx) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.CurDayTraffic) : xInfo.Append("||")
            xInfo.Append(GRP.DayTrafLimits.CurDayStart) : xInfo.Append("||")
            xInfo.Append(Int(GRP.DayTrafLimits.BlockOnZero))
            GR.DayTrafLimits = xInfo.ToString

            xInfo.Clear()
            If (Not IsNothing(GRP.TimeBilling.TimeBillingData)) Then
                For Each pp In GRP.TimeBilling.TimeBillingData
                    xInfo.Append(pp & "/\")
                Next
                ' Without this, an empty list gives Length-2 = -2 and Mid throws. Two spaces leave
                ' a zero-length cut, so the result is "". A single empty entry gives "/\" (length
                ' 2) and also ends as "".
                If xInfo.Length < 3 Then xInfo.Clear() : xInfo.Append("  ")
                ' Example: entries "a" and "b" build "a/\b/\" (6 chars), and the first 4 chars
                ' "a/\b" are kept.
                GR.TimeBillingData = Mid(xInfo.ToString, 1, xInfo.Length - 2) ' cut last 2 chars - "/\"
            End If

            Return GR
        Catch ex As Exception : ErrorToLog(ex) : End Try
        Return Nothing
    End Function
End Class
End Namespace
