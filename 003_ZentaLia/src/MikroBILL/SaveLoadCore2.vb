' Builds one delimited text record of a user's live state. Its sections are: per-address traffic,
' credentials and details; last activity; PPP uptimes; speed and traffic fields; remaining
' friendly-access seconds; the caller's NumID; the balance; and activity IDs. DvD separates the
' sections. Inside a section "/\" separates values, and "/|\" ends each address entry. An empty
' string comes back when ExitInitialized is set or an outer exception occurs.
Imports System.ServiceModel
Imports System.ServiceModel.Dispatcher
Imports RouterOS
Imports System.Text
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.Reflection.PropertyInfo
Imports Newtonsoft.Json
Imports MySqlConnector
Namespace ZentaLia
Partial Class SaveLoadCore2
    Friend Function GetUsersStates3(USR As User, NumID As Integer) As String
        Try
            ' Bails out before any work, so callers get the same result as on failure.
            If ExitInitialized Then Return ""
            Dim sbIP_MAC1 As New System.Text.StringBuilder(128)
            With USR
                ' Walks addresses from last to first, so index 0 is written last. Only index 0
                ' carries the main login and password, while the others carry their own additional
                ' credential.
                For x1 = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim addL = .Autorize.IP_MAC(x1)

                    sbIP_MAC1.Append($"{addL.CurRx}/\{addL.CurTx}/\{addL.CurDayTraffic}/\{addL.CurDayTrafficOut}/\{addL.CurMonthTraffic}/\{addL.CurMonthTrafficOut}/\{addL.Traffic}/\{addL.TrafficOut}/\{addL.PPP_IP}/\")
                    If x1 = 0 Then
                        sbIP_MAC1.Append($"{USR.Autorize.Login}/\{USR.Autorize.Pass}/\")
                    Else
                        sbIP_MAC1.Append($"{addL.AdditionalCrendential.Login}/\{addL.AdditionalCrendential.Pass}/\")
                    End If
                    sbIP_MAC1.Append($"{addL._IP}/\{addL.MAC}/\{addL.Comment}/\{Int(addL.IsWhiteIP)}/\{addL.GUID}/\{addL.CallerID}/\{DateToBinary(addL.CreationDate)}/\{DateToBinary(addL.LastActiveTime)}/\{addL.Acc_index}/|\")
                Next
                Dim sb As New System.Text.StringBuilder
                sb.Append(.Autorize.ShortGUID)
                sb.Append(DvD)
                sb.Append(sbIP_MAC1)
                ' Clearing lets the same builder be reused for each following section.
                sbIP_MAC1.Clear()

                sb.Append(DvD)
                sb.Append(DateToBinary(.ActiveState.LastActiveTime))
                sb.Append(DvD)

                ' Uptimes use the same reverse order, joined by "*" with none after index 0, so
                ' three addresses give u2*u1*u0.
                For IptrX = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                    sbIP_MAC1.Append(DateToBinary(.Autorize.IP_MAC(IptrX).PPP_Uptime))
                    If IptrX <> 0 Then sbIP_MAC1.Append("*")
                Next
                sb.Append(sbIP_MAC1)
                sb.Append(DvD)
                sbIP_MAC1.Clear()
                ' Errors here are logged, and the record still continues with whatever fields were
                ' appended before the failure.
                Try
                    For IptrX = .PersonalInfo.Fields.Count - 1 To 0 Step -1
                        Dim adFF = .PersonalInfo.Fields(IptrX)
                        Dim tipeS = ""
                        If adFF.FieldType = FieldTypeInfo.Speed Then
                            Dim sre = adFF.SpeedField
                            tipeS = $"{DateToBinary(sre.RxDate)}||{DateToBinary(sre.TxDate)}||{sre.RxTraf}||{sre.TxTraf}||{sre.CurRx}||{sre.CurTx}"
                        ElseIf adFF.FieldType = FieldTypeInfo.Traffic Then
                            Dim sTra = adFF.TrafField
                            tipeS = $"{sTra.CurDayTraffic}||{sTra.CurDayTrafficOut}||{sTra.CurMonthTraffic}||{sTra.CurMonthTrafficOut}||{sTra.Traffic}||{sTra.TrafficOut}"
                        Else
                            ' Fields that are neither Speed nor Traffic are left out entirely.
                            Continue For
                        End If
                        sbIP_MAC1.Append($"{adFF.FieldGUID}*{tipeS}/\")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                sb.Append(sbIP_MAC1)
                sbIP_MAC1.Clear()

                sb.Append(DvD)
                Dim isFriesAccess = IsFriendlyAccess(USR)

                If isFriesAccess Then
                    ' Remaining seconds are start plus the previous period in minutes, minus now.
                    ' For example, a start 10 minutes ago with a 30-minute period gives 1200, and
                    ' an expired period is clamped to 0.
                    Dim tospareTime As Long = CLng(.Billing.FriendlyAccessLastStarted.AddMinutes(.Billing.FriendlyAccessPrevPeriod).Subtract(Now).TotalSeconds)

                    If tospareTime < 0 Then tospareTime = 0
                    sb.Append(tospareTime)
                Else
                    sb.Append(0)
                End If
                sb.Append(DvD)
                sb.Append(NumID)
                sb.Append(DvD)
                sb.Append(.Billing.Money)
                sb.Append(DvD)

                ' IDs are copied into a list and joined with "*", and the trailing star is
                ' trimmed. An empty list leaves the last section empty.
                Dim BanStr = ""
                Dim BanL As New List(Of Long)
                BanL.AddRange(.ActiveState.LastActivityTiksGUID)
                For Each ID In BanL
                    BanStr &= ID & "*"
                Next
                sb.Append(BanStr.TrimEnd("*"c))

                Return sb.ToString
            End With
        Catch ex As Exception
            ' Outer failures are logged, and the method falls through to return "".
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
End Class
End Namespace
