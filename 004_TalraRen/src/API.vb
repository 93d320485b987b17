' Sends client-management commands to a remote billing service and reads back each command's
' outcome. Every method runs in the same order: it throws if isConnected is false, draws a fresh
' 16-digit RandomSID, and appends that SID and its arguments with AddArgsToString. It then sends
' the command name and the argument string, separated by ASCII.SOH, through SVC_Connector and
' waits on that same SID with GetWaiter. Connection checks and the IP and MAC checks throw to the
' caller. Any failure inside the Try, including a reply that can't be converted, is logged through
' ErrorToLog and becomes a default value: False, Nothing or an empty string.
Imports System.Windows.Forms
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports TalraRen.Core

Partial Public Class API

    ''' <summary>
    ''' Every method below sends its commands through this field, always passing Nothing as the
    ''' second argument to Send. If the field is Nothing, Send throws inside the Try, so the method
    ''' logs the error and returns its default value.
    ''' </summary>
    Friend SVC_Connector As ServiceConnector

    'Обновление пароля клиента
    ''' <summary>
    ''' Обновление пароля клиента
    ''' </summary>
    ''' <param name="ClientGUID">УИН клиента</param>
    ''' <param name="NewPassword">Новый пароль</param>
    ''' <param name="AccountNumber">Номер лицевого счета</param>
    ''' <returns>Результат обновления пароля</returns>
    Friend Function SetPass(ClientGUID As Long, NewPassword As String, Optional AccountNumber As Integer = 0) As Boolean
        ' The connection check sits outside the Try, so a disconnected API raises this exception
        ' to the caller instead of logging it and returning False.
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            ' The result is stored in a Long, so it must convert to a number; sixteen digits stay
            ' below Long.MaxValue, which is about 9.22×10^18. The same SID is sent as the first
            ' command argument and is also handed to GetWaiter, which is what ties the reply to
            ' this request.
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(SB, RandomSID, ClientGUID, NewPassword, AccountNumber)
            SVC_Connector.Send("SET_PASS" & ASCII.SOH & SB.ToString, Nothing)
            ' Element 2 of the waiter result holds the outcome. It is converted to Boolean
            ' late-bound, so a reply that won't convert throws into the Catch and the method
            ' returns False.
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller can't tell a refused change
            ' from a transport error: both end in False.
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Обновление последней даты списания
    ''' <summary>
    ''' Обновление последней даты списания
    ''' </summary>
    ''' <param name="ClientGUID">УИН клиента</param>
    ''' <param name="NewFeeDate">Последняя дата списания</param>
    ''' <returns>Результат обновления</returns>
    Friend Function SetFeeDate(ClientGUID As Long, NewFeeDate As Date) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The date goes through DateToBinary first, while every other argument in this file is
            ' passed to AddArgsToString as it is.
            AddArgsToString(SB, RandomSID, ClientGUID, DateToBinary(NewFeeDate))
            SVC_Connector.Send("SET_LAST_FEE_DATE" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Ренью IP адреса
    ''' <summary>
    ''' Ренью IP адреса
    ''' </summary>
    ''' <param name="ClientGUID">УИН клиента</param>
    ''' <param name="AccountNumber">Номер лицевого счёта</param>
    ''' <returns>Результат обновления</returns>
    Friend Function RenewIP(ClientGUID As String, Optional AccountNumber As Integer = 0) As WaiterInfo
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(SB, RandomSID, ClientGUID, AccountNumber)
            SVC_Connector.Send("RENEW_IP" & ASCII.SOH & SB.ToString, Nothing)
            ' This command differs from the others in two ways: it returns the whole waiter object
            ' rather than element 2, and it passes True as GetWaiter's first flag. Callers must
            ' therefore expect Nothing when the request fails.
            Return GetWaiter(RandomSID, True, False, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ' Сброс трафика
    ''' <summary>
    ''' Сброс трафика
    ''' </summary>
    ''' <param name="ClientGUID">УИН Клиента</param>
    ''' <param name="Period">Период сброса</param>
    ''' <returns>Результат сброса трафика</returns>
    Friend Function ResetClientTraffic(ClientGUID As String, Period As ResetTrafficPeriod) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Period is passed as the enum value itself; AddArgsToString decides how it is
            ' written.
            AddArgsToString(SB, RandomSID, ClientGUID, Period)
            SVC_Connector.Send("RESET_TRAFFIC" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Получение IP 
    ''' <summary>
    ''' Получение первого свободного IP адреса
    ''' </summary>
    ''' <param name="IPpool">Пул IP адресов</param>
    ''' <param name="IP_Number">Номер IP адреса в пуле</param>
    ''' <param name="Tariff">Тариф для поиска</param>
    ''' <param name="Group">Группа тарифов для поиска</param>
    ''' <returns>Первый свободный IP адрес</returns>
    Public Function GetFirstFreeIP(Optional IPpool As IPPool = Nothing, Optional IP_Number As Integer = 0, Optional Tariff As Tariff = Nothing, Optional Group As Tariff = Nothing) As String
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' A missing pool, tariff or group is sent as GUID 0L. For example, a call with only
            ' IP_Number = 5 sends 5, 0, 0, 0 after the SID. IP_Number goes first on the wire even
            ' though it is the second parameter.
            AddArgsToString(SB, RandomSID, IP_Number, If(Not IsNothing(IPpool), IPpool._GUID, 0L), If(Not IsNothing(Tariff), Tariff._GUID, 0L), If(Not IsNothing(Group), Group._GUID, 0L))
            SVC_Connector.Send("GET_FIRST_FREE_IP" & ASCII.SOH & SB.ToString, Nothing)
            ' Element 2 is returned as the address string. On failure the caller gets an empty
            ' string, not Nothing.
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    'Получение первого свободного контракта
    ''' <summary>
    ''' Получение первого свободного контракта из базы
    ''' </summary>
    ''' <param name="Contract_Number">Номер контракта</param>
    ''' <returns>Номер контракта</returns>
    Public Function GetFirstFreeContract(Optional Contract_Number As Integer = 0) As String
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' A constant False is sent ahead of Contract_Number, so the server receives two
            ' arguments after the SID.
            AddArgsToString(SB, RandomSID, False, Contract_Number)
            SVC_Connector.Send("GET_FIRST_FREE_CONTRACT" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    'Проверка ping клиентом по UID
    Friend Function CheckPing(ClientGUID As Long,
                              Optional AccountNumber As Integer = 0,
                              Optional ByRef PingText As String = "") As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(SB, RandomSID, ClientGUID, AccountNumber)
            SVC_Connector.Send("GET_PING" & ASCII.SOH & SB.ToString, Nothing)
            Dim Wait As Object = GetWaiter(RandomSID, False, False, False)
            ' This command reads two reply elements: element 2 is copied into the ByRef PingText
            ' and element 3 becomes the Boolean result. If anything throws before this line,
            ' PingText keeps whatever value the caller passed in.
            PingText = Wait(2)
            Return Wait(3)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Обновление IP по Внутреннему ID
    Friend Function SetIP(ClientGUID As Long,
                          NewIP As String,
                          Optional AccountNumber As Integer = 0) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        ' The address is validated before the Try, so a bad IP throws to the caller instead of
        ' returning False.
        If Not CheckIP(NewIP, True) Then Throw New Exception("Bad IP address!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(SB, RandomSID, ClientGUID, NewIP, AccountNumber)
            SVC_Connector.Send("SET_IP" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Обновление MAC по Внутреннему ID
    Friend Function SetMAC(ClientGUID As Long,
                           Optional NewMAC As String = "",
                           Optional AccountNumber As Integer = 0) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        ' An empty NewMAC skips CheckMAC and is sent unchanged, so the default call sends an empty
        ' string. A non-empty MAC that fails CheckMAC throws outside the Try.
        If NewMAC.Length > 0 Then If Not CheckMAC(NewMAC) Then Throw New Exception("Bad MAC address!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            AddArgsToString(SB, RandomSID, ClientGUID, NewMAC, AccountNumber)
            SVC_Connector.Send("SET_MAC" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Добавление дней
    Friend Function AddDays(ClientGUID As Long, Days As Single,
                            Comment As String,
                            Optional DaysToMoney As Boolean = False,
                            Optional ZeroBalance As Boolean = False,
                            Optional StartOn1st As Boolean = False) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' The wire order differs from the parameter list: DaysToMoney, StartOn1st and
            ' ZeroBalance come before Comment, and a constant False ends the list. Keep this order
            ' when adding arguments.
            AddArgsToString(SB, RandomSID, ClientGUID, Days, DaysToMoney, StartOn1st, ZeroBalance, Comment, False)
            SVC_Connector.Send("USERS_ADD_DAYS" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Внесение средств
    Friend Function AddCash(ClientGUID As Long, Summ As Single,
                            Comment As String,
                            Optional ZeroBalance As Boolean = False,
                            Optional StartOn1st As Boolean = False,
                            Optional NoSendSMS As Boolean = False,
                            Optional Fiscalize As Boolean = True) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Summ is a Single, good to about 7 significant digits. For example, 123456.78 is
            ' stored as 123456.78125.
            ' The six fields a payment has on the server (Waiter_USERS_ADD_CASH), as the console sends them.
            AddArgsToString(SB, RandomSID, ClientGUID, Summ, ZeroBalance, StartOn1st, Comment, NoSendSMS)
            SVC_Connector.Send("USERS_ADD_CASH" & ASCII.SOH & SB.ToString, Nothing)
            ' As in the other setters, element 2 of the reply is the Boolean result.
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Установка баланса 
    Friend Function SetCash(ClientGUID As Long, Summ As Single, Comment As String) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' Here the amount comes first, then a constant True, then ClientGUID and Comment. In
            ' AddCash, ClientGUID leads, so the two commands can't share one argument builder.
            AddArgsToString(SB, RandomSID, Summ, True, ClientGUID, Comment)
            SVC_Connector.Send("USERS_SET_CASH" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ' Обновление типа аутентификации по Внутреннему ID
    Friend Function SetAuthorization(ClientGUID As Long, AuthorizationType As AuthorizationType) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim SB As New Text.StringBuilder
            Dim RandomSID As Long = GetRandomString(16, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            ' AuthorizationType is passed as the enum value, and the reply again yields its result
            ' from element 2.
            AddArgsToString(SB, RandomSID, ClientGUID, AuthorizationType)
            SVC_Connector.Send("SET_AUTHORIZATION" & ASCII.SOH & SB.ToString, Nothing)
            Return GetWaiter(RandomSID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
End Class
