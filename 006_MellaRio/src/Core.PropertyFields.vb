' Three separate helpers sit here: one maps a control name to an integer, one writes an action-log
' row as an SQL insert, and one finds a user's next tariff fee date from the scheduled payments.
' They share no state. Each one sends exceptions to ErrorToLog and then returns a default result.
Imports System.Data.SqlClient
Imports System.Net.Sockets

Partial Module Core

    'USER_PROPERTY FIELDS

    Public Function AccociateRemoved(ObjName As String) As Integer
        Try
            ' Only an exact match on a listed name gives a value. Any other name, including
            ' Nothing, falls through to -1.
            Select Case ObjName
                Case "Label25" : Return 16
                Case "Label23" : Return 103
                Case "Label28" : Return 17
                Case "Label37" : Return User_Cash
                Case "Label27" : Return 24
                Case "Label26" : Return User_BillState
                Case "Label46" : Return 47
                Case "Label24" : Return User_BillBall
                Case "Label47" : Return ClientRx
                Case "Label48" : Return ClientTx
                Case "Label31" : Return User_TxCurrSpeed
                Case "Label22" : Return 60
                Case "Label32" : Return User_ClientIP
                Case "Label45" : Return 73
                Case "ContactPerson" : Return 97
                Case "Label49" : Return 74
                Case "Label55" : Return User_IsDialIn
                Case "Label56" : Return 98
                Case "Label57" : Return 99
                Case "Label42" : Return User_LastAnyTraffActive
                Case "Label38" : Return 76
                Case "Label40" : Return User_AttrPart
                Case "Label54" : Return 94
                Case "Label41" : Return 95
                Case "Label44" : Return 79
                Case "Label43" : Return 96
                Case "Label34" : Return 80
                Case "Label50" : Return 81
                Case "Label51" : Return 82
                Case "Label52" : Return 83
                Case "Label53" : Return 84
                Case "Label30" : Return 85
                Case "Label33" : Return 86
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

        ' -1 means the name has no mapping. It is also the result after an exception.
        Return -1
    End Function

    ''' <summary>
    ''' Builds one INSERT into actionslog2 and passes it to AddToSQLStack. The enum arguments are
    ''' stored as integers, the time as UNIX time, and the three comments are escaped before they
    ''' are quoted.
    ''' </summary>
    Friend Sub WriteActionLog(Action As InitiatorAction, Initiator_type As InitiatorType, InitiatorGUID As Long, Target As Long, Obj As Long, Comment As String, Comment2 As String, Optional Comment3 As String = "")
        Try
            If Not MyParams.ActionsLog Then Exit Sub    'не пишем лог если не установлено
            If (Initiator_type = InitiatorType.NoLog) Then Exit Sub 'не пишем лог если инициатор не логируется
            'весь лог ведется в UNIXTIME
            AddToSQLStack(String.Format("INSERT INTO `actionslog2` (`timeval`,`action`,`initiator_type`,`initiator`,`target`,`object`,`comment`,`comment2`,`comment3`) VALUES ({0},{1},{2},{3},{4},{5},'{6}','{7}','{8}');", DateToUNIXtime(Now), Int(Action), Int(Initiator_type), InitiatorGUID, Target, Obj, EscapeString(Comment), EscapeString(Comment2), EscapeString(Comment3)), False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Walks ScheduledPaying from the last entry to the first and returns the PayDate of the first
    ''' system, balance-changing, tariff-initiated entry, so later entries win. For example, if
    ''' entries 1 and 3 qualify, entry 3's date is returned.
    ''' </summary>
    Public Function GetRealNextFeeDate(Usr As User) As Date
        Try
            Dim lastIndex As Integer = Usr.Billing.ScheduledPaying.Count - 1
            For i As Integer = lastIndex To 0 Step -1
                Dim p As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                If IsNothing(p) Then Continue For
                If Not p.IsSystemPayment Then Continue For
                If p.SystemPayAction <> User.BillingInfo.ScheduledPayingInfoActions.ChangeBalance Then Continue For
                If p.SystemPayInitializer <> User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then Continue For
                Return p.PayDate
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ' An empty list, no matching entry or an exception all give Now.
        Return Now
    End Function

End Module
