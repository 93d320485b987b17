' Sends subscriber service commands to the billing side and turns each reply into a Boolean. Every
' method follows one pattern. It refuses to run when isConnected is false, draws a transaction id
' TID and packs TID and its arguments with AddArgsToString. It then sends the command name joined
' to that packed string by ChrW(1) through SVC_Connector, blocks on GetWaiter with the same TID
' and takes element 2 of its result. Any failure after the connection check is logged through
' ErrorToLog and reported as False, so False can mean either a negative answer or an error.
Imports System.Text

Partial Public Class API

    ''' <summary>
    ''' Останавливает обещанный платеж абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    ''' <param name="GetBackPromisepayCost">true - возвращать стоимость обещанного платежа обратно абоненту</param>
    Friend Function StopPromisedPayment(ClientGUID As Long, Optional GetBackPromisepayCost As Boolean = False) As Boolean
        ' The connection check sits outside the Try block, so this exception reaches the caller
        ' instead of being logged, unlike every later failure in this method; every other method
        ' here follows the same rule.
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            ' The transaction id is requested as 16 characters from the digits 0 to 9 and
            ' converted to Long on assignment; a 16-digit number is at most 9,999,999,999,999,999,
            ' which is below the Long maximum of 9,223,372,036,854,775,807, so it fits.
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' Argument order is TID first, then the client id, then the refund flag; the same TID
            ' is handed to GetWaiter below, so the two must stay in step.
            AddArgsToString(ServiceString, TID, ClientGUID, GetBackPromisepayCost)

            ' The message is the command name, the separator ChrW(1), then the packed arguments;
            ' Nothing is passed as the second argument of Send.
            SVC_Connector.Send("STOP_DELAYED_FEE" & ChrW(1) & ServiceString.ToString, Nothing)
            ' GetWaiter receives the TID that was packed into the request; element 2 of what it
            ' returns becomes this method's Boolean through implicit conversion, and if that
            ' conversion throws, the Catch below turns it into False.
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ' Errors from packing, sending or waiting all end here: they are logged and the method
            ' falls through to return False.
            ErrorToLog(ex)
        End Try
        ' Reached only after an exception was logged, because every successful path returns from
        ' inside Try.
        Return False
    End Function
    ''' <summary>
    ''' Проверяет разрешен ли абоненту обещанный платеж 
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function IsPromisedPaymentAllowed(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' Only TID and the client id are sent; the same two-argument form is used by
            ' IsTurboAllowed, StopTurbo, IsReservationAllowed, StopReservation and both
            ' temporary-access methods.
            AddArgsToString(ServiceString, TID, ClientGUID)

            SVC_Connector.Send("IS_PROMISED_PAYMENT_ALLOWED" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Доступен ли турбо-платеж абоненту
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function IsTurboAllowed(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            AddArgsToString(ServiceString, TID, ClientGUID)

            ' IS_TURBO_ALLOWED only asks; nothing is started here, and a False result may also
            ' come from a logged error.
            SVC_Connector.Send("IS_TURBO_ALLOWED" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Включает услугу БЕЗОПАСНЫЙ ПЛАТЕЖ\ОБЕЩАННЫЙ ПЛАТЕЖ\КРЕДИТ "ОБЕЩАЮ ЗАПЛАТИТЬ" для абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    ''' <param name="Turbo">БЕЗОПАСНЫЙ ПЛАТЕЖ\ОБЕЩАННЫЙ ПЛАТЕЖ\КРЕДИТ "ОБЕЩАЮ ЗАПЛАТИТЬ"</param>
    Friend Function StartTurbo(ClientGUID As Long, Optional Turbo As Service = Nothing) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' When Turbo is omitted, TurboGUID stays 0 and 0 is sent as the third argument instead
            ' of a service GUID.
            Dim TurboGUID As Long = 0
            If Not IsNothing(Turbo) Then TurboGUID = Turbo._GUID
            AddArgsToString(ServiceString, TID, ClientGUID, TurboGUID)

            SVC_Connector.Send("START_TURBO" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Выключает услугу БЕЗОПАСНЫЙ ПЛАТЕЖ\ОБЕЩАННЫЙ ПЛАТЕЖ\КРЕДИТ "ОБЕЩАЮ ЗАПЛАТИТЬ" для абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function StopTurbo(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            AddArgsToString(ServiceString, TID, ClientGUID)

            ' Stopping takes no service id, unlike START_TURBO, so the request names only the
            ' subscriber.
            SVC_Connector.Send("STOP_TURBO" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Доступна ли абоненту услуга бронирования IP-адресов?
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function IsReservationAllowed(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            AddArgsToString(ServiceString, TID, ClientGUID)

            SVC_Connector.Send("IS_RESERVATION_ALLOWED" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Включает услугу бронирования IP-адресов для абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    ''' <param name="Reservation">Бронирование IP-адресов</param>
    Friend Function StartReservation(ClientGUID As Long, Optional Reservation As Service = Nothing) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' Same rule as StartTurbo: an omitted Reservation sends 0 as the service argument.
            Dim ReservationGUID As Long = 0
            If Not IsNothing(Reservation) Then ReservationGUID = Reservation._GUID
            AddArgsToString(ServiceString, TID, ClientGUID, ReservationGUID)

            SVC_Connector.Send("START_RESERV" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Выключает услугу бронирования IP-адресов для абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function StopReservation(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            AddArgsToString(ServiceString, TID, ClientGUID)

            SVC_Connector.Send("STOP_RESERV" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Включает услугу временного доступа к сети для абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function StartTemporaryAccess(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            AddArgsToString(ServiceString, TID, ClientGUID)

            ' The command sent is START_FRIENDLY_ACCESS, not a name built from the method;
            ' StopTemporaryAccess sends the matching STOP_FRIENDLY_ACCESS.
            SVC_Connector.Send("START_FRIENDLY_ACCESS" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Выключает услугу временного доступа к сети для абонента
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    Friend Function StopTemporaryAccess(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            AddArgsToString(ServiceString, TID, ClientGUID)

            SVC_Connector.Send("STOP_FRIENDLY_ACCESS" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Подключает абоненту указанную услугу
    ''' </summary>
    ''' <param name="ClientGUID">Внутренний идентификатор абонента</param>
    ''' <param name="Service">Услуга</param>
    Friend Function AddService(ClientGUID As Long, Service As Service) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' Service is not checked for Nothing; a missing service makes reading _GUID throw,
            ' which the Catch logs and turns into False.
            AddArgsToString(ServiceString, TID, ClientGUID, Service._GUID)

            SVC_Connector.Send("START_SERVICE" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Отключает услугу у абонента
    ''' </summary>
    Friend Function RemoveService(ClientGUID As Long, Service As Client.BillingInfo.ConnectedServiceInfo) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' Disconnecting sends the connected-service record's _DstGUID, not a Service _GUID as
            ' AddService does, so callers must pass the entry from the client's billing info
            ' rather than a Service object.
            AddArgsToString(ServiceString, TID, ClientGUID, Service._DstGUID)

            SVC_Connector.Send("STOP_SERVICE" & ChrW(1) & ServiceString.ToString, Nothing)
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Отключает услугу
    ''' </summary>
    Friend Function RemoveSVC(SVC As Service) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ServiceString As New StringBuilder
            Dim TID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            ' No client id is sent: REMOVE_SERVICE carries only TID and the service's own _GUID,
            ' unlike STOP_SERVICE, which targets one subscriber.
            AddArgsToString(ServiceString, TID, SVC._GUID)

            SVC_Connector.Send("REMOVE_SERVICE" & ChrW(1) & ServiceString.ToString, Nothing)
            SVC = Nothing
            ' The reply is awaited after the request has already gone out, so a False here does
            ' not show whether the removal was applied.
            Return GetWaiter(TID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
End Class
