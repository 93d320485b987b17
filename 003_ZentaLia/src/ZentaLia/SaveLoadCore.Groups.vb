Namespace ZentaLia
' A group's traffic limits and time billing as the configuration stores them; the remote console
' (006_MellaRio) links this piece for the settings model's XML writer (SaveLoadCore3).
Partial Class SaveLoadCore
    ''' <summary>
    ''' Same field order as GetTarifString. Errors are logged and Nothing is returned.
    ''' </summary>
    Friend Function GetGroupString(GRP As GroupInfo) As GroupReturnInfo
        Try
            Dim xInfo As String = ""
            Dim GR As New GroupReturnInfo

            xInfo = GRP.MonthTrafLimits.MaxMonthTraffic & "||" & GRP.MonthTrafLimits.MinStepedPriority & "||" & GRP.MonthTrafLimits.MinStepedRx & "||" & GRP.MonthTrafLimits.MinStepedTx & "||" & GRP.MonthTrafLimits.StepPriority & "||" & GRP.MonthTrafLimits.StepRx & "||" & GRP.MonthTrafLimits.StepTx & "||" & GRP.MonthTrafLimits.CurMonthTraffic & "||" & GRP.MonthTrafLimits.CurMonthStart & "||" & Int(GRP.MonthTrafLimits.ResetTrafficOn1stDayInMonth) & "||" & Int(GRP.MonthTrafLimits.BlockOnZero)
            GR.MonthTrafLimits = xInfo
            xInfo = GRP.DayTrafLimits.MaxDayTraffic & "||" & GRP.DayTrafLimits.MinStepedPriority & "||" & GRP.DayTrafLimits.MinStepedRx & "||" & GRP.DayTrafLimits.MinStepedTx & "||" & GRP.DayTrafLimits.StepPriority & "||" & GRP.DayTrafLimits.StepRx & "||" & GRP.DayTrafLimits.StepTx & "||" & GRP.DayTrafLimits.CurDayTraffic & "||" & GRP.DayTrafLimits.CurDayStart & "||" & Int(GRP.DayTrafLimits.BlockOnZero)
            GR.DayTrafLimits = xInfo
            If (Not IsNothing(GRP.TimeBilling.TimeBillingData)) Then
                xInfo = ""
                For Each pp In GRP.TimeBilling.TimeBillingData
                    xInfo &= pp & "/\"
                Next
                ' Guards Mid against a negative length when there are no entries, as above.
                If xInfo.Length < 3 Then xInfo = "  "
                GR.TimeBillingData = Mid(xInfo, 1, xInfo.Length - 2) ' cut last 2 chars - "/\"
            End If

            Return GR
        Catch ex As Exception : ErrorToLog(ex) : End Try
        Return Nothing
    End Function
End Class
End Namespace
