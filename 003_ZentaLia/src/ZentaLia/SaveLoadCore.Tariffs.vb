Namespace ZentaLia
' A tariff's traffic limits and time billing as the configuration stores them; the remote console
' (006_MellaRio) links this piece for the tariff's XML writer (SaveLoadCore3), as it does the groups'.
Partial Class SaveLoadCore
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
