' Each function sends one command to a remote service over SVC_Connector and blocks until the
' reply tagged with the same transaction ID arrives. Every method follows the same order: check
' isConnected, make a random 16-digit numeric trID, put trID and the arguments into a
' StringBuilder with AddArgsToString, prefix the command name and vbSOH, send, then read the third
' element of what GetWaiter returns. Errors inside the Try are logged and become False, or Nothing
' for the SMS functions. The two SMS functions also parse that reply as XML into an SMSscheduler.
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml

Partial Public Class API

    ''' <summary>
    ''' <para>Set specific scheduled pay parameter</para>
    ''' <para>Установить параметры запланнированного платежа</para>
    ''' </summary>
    ''' <param name="ClientGUID">User/Клиент</param>
    ''' <param name="ScheduledPayGUID">Scheduled pay GUID</param>
    ''' <param name="ScheduledPayParamType">Parameter to change/Какой ПАРАМ необходимо изменить</param>
    ''' <param name="Value">New parameter value/Новое значение</param>
    Friend Function SetScheduledPayingParam(ClientGUID As Long, ScheduledPayGUID As Long, ScheduledPayParamType As ScheduledPayingType, Value As Object) As Boolean
        ' The connection check sits outside the Try, so this exception reaches the caller instead
        ' of being logged. Every function here repeats it.
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            ' A 16-digit decimal value fits in a Long, whose maximum has 19 digits. The same Long
            ' goes into the arguments and into GetWaiter, which pairs the reply with this request.
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' Coerces Value to the type each parameter is sent as. Types not listed pass
            ' unchanged. For example, "12.5" with PaySize becomes Single 12.5, while "abc" fails
            ' in CSng, is caught, and the function returns False.
            Select Case ScheduledPayParamType
                Case ScheduledPayingType.PayDate : Value = Core.DateToBinary(Value)
                Case ScheduledPayingType.PaySize : Value = CSng(Value)
                Case ScheduledPayingType.Comment : Value = CStr(Value)
                Case ScheduledPayingType.Period : Value = CInt(Value)
            End Select
            ' trID comes first, then client, scheduled pay and the enum as its Integer value
            ' rather than its name, and last the coerced value.
            AddArgsToString(commandText, {trID, ClientGUID, ScheduledPayGUID, CInt(ScheduledPayParamType), Value})
            ' The wire text is the command name, the vbSOH control character, then the arguments
            ' as AddArgsToString laid them out.
            SVC_Connector.Send("EDIT_SCHEDULED_PAY" & vbSOH & commandText.ToString, Nothing)
            ' The third element of the waiter's result is converted implicitly to Boolean. A reply
            ' that cannot convert throws inside the Try and ends as False.
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ' After logging, control falls through to Return False. The caller cannot tell a
            ' refused request from a failed one.
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Переместить пользователя в архивную группу</para>
    ''' <para>Move user to ARCHIVE</para>
    ''' </summary>
    ''' <param name="ClientGUID">Клиент</param>
    Friend Function MoveToArchive(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' Only trID and the client ID are sent. ReturnFromArchive, ReturnFromBlockTariff,
            ' ResetBallancingInterface, ResetStaticMAC and ResetDynamicMAC have the same shape and
            ' differ only in the command name.
            AddArgsToString(commandText, {trID, ClientGUID})
            SVC_Connector.Send("MOVE_TO_ARCHIVE" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Вернуть клиента из архивной группы</para>
    ''' <para>Return user from ARCHIVE group</para>
    ''' </summary>
    ''' <param name="ClientGUID">Клиент</param>
    Friend Function ReturnFromArchive(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            AddArgsToString(commandText, {trID, ClientGUID})
            ' REMOVE_FROM_ARCHIVE is the counterpart of the MOVE_TO_ARCHIVE command sent by
            ' MoveToArchive.
            SVC_Connector.Send("REMOVE_FROM_ARCHIVE" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Вернуть клиента из группы блокировки по превышению лимита</para>
    ''' <para>Return user from BLOCK_TARIFF group</para>
    ''' </summary>
    ''' <param name="ClientGUID">Клиент</param>
    Friend Function ReturnFromBlockTariff(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            AddArgsToString(commandText, {trID, ClientGUID})
            ' Same two arguments as the archive commands. Only the command name selects the
            ' block-tariff group.
            SVC_Connector.Send("REMOVE_FROM_BLOCK_TARIFF" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Отправить сообщение в Mikro_Agent</para>
    ''' <para>SEND MESSAGE TO Mikro_Agent</para>
    ''' </summary>
    ''' <param name="ClientGUID">Клиент</param>
    ''' <param name="RichText">Сообщение</param>
    Friend Function SendMessageToMikroAgent(ClientGUID As Long, RichText As RichTextBox) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' Sends the Rtf property, the full RTF markup with formatting, not the plain Text. A
            ' Nothing RichText throws NullReferenceException inside the Try and yields False.
            AddArgsToString(commandText, {trID, ClientGUID, RichText.Rtf})
            SVC_Connector.Send("MSG_TO_AGENT" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Задать дату списания абонплаты</para>
    ''' <para>Set service LAST FEE DATE</para>
    ''' </summary>
    ''' <param name="ClientGUID">Клиент</param>
    ''' <param name="SVC_GUID">GUID доп. услуги</param>
    ''' <param name="FeeDate">Дата списания</param>
    Friend Function SetServiceLastFeeDate(ClientGUID As Long, SVC_GUID As Long, FeeDate As DateTime) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' The date goes through Core.DateToBinary like every other date here. In this command
            ' it comes before SVC_GUID, while SetServiceHandlerData puts the service GUID before
            ' its values.
            AddArgsToString(commandText, {trID, ClientGUID, Core.DateToBinary(FeeDate), SVC_GUID})
            SVC_Connector.Send("SET_LAST_SERVICE_FEE_DATE" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Задать параметр услуги основной тарифный план абонента</para>
    ''' <para>Set service data</para>
    ''' </summary>
    ''' <param name="ClientGUID">Клиент</param>
    ''' <param name="SVC_GUID">GUID доп. услуги (если 0 то основной тарифный план)</param>
    Friend Function SetServiceHandlerData(ClientGUID As Long, SVC_GUID As Long, Action As ServiceHandlerDataInfo, value As Object) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            ' Only this action gets its value converted. For every other action the value is sent
            ' exactly as the caller passed it, so the caller must supply the right type.
            If Action = ServiceHandlerDataInfo.PersonalFeeAutoDisableDate Then value = Core.DateToBinary(value)
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' Action is sent as its Integer value, after the client and service GUIDs.
            AddArgsToString(commandText, {trID, ClientGUID, SVC_GUID, CInt(Action), value})
            SVC_Connector.Send("SET_SERVICE_HANDLER_DATA" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>Сбросить состояние абонента на ОПЛАЧЕНО. Возврат в состояние до блокировки при остаточном балансе.</para>
    ''' <para>RESET ballancing interface</para>
    ''' </summary>
    ''' <param name="ClientGUID">Пользователь</param>
    Friend Function ResetBallancingInterface(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' Only the client is sent. The reply is read the same way as for every other Boolean
            ' command here.
            AddArgsToString(commandText, {trID, ClientGUID})
            SVC_Connector.Send("RESET_BALLANCE_INTERFACE" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>RESET static MACs</para>
    ''' </summary>
    ''' <param name="ClientGUID">Пользователь</param>
    Friend Function ResetStaticMAC(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            AddArgsToString(commandText, {trID, ClientGUID})
            ' RESET_STATIC_MAC and RESET_DYNAMIC_MAC below take identical arguments and differ
            ' only in the command name.
            SVC_Connector.Send("RESET_STATIC_MAC" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' <para>RESET dynamical MAC</para>
    ''' <para>ОЧИСТИТЬ ДИНАМИЧЕСКИЕ MAC</para>
    ''' </summary>
    ''' <param name="ClientGUID">Пользователь</param>
    Friend Function ResetDynamicMAC(ClientGUID As Long) As Boolean
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            AddArgsToString(commandText, {trID, ClientGUID})
            ' Same request shape as ResetStaticMAC, so both can be called in turn for one client.
            SVC_Connector.Send("RESET_DYNAMIC_MAC" & vbSOH & commandText.ToString, Nothing)
            Return GetWaiter(trID, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' <para>Send SMS to user</para>
    ''' <para>Отправка SMS</para>
    ''' </summary>
    ''' <param name="ClientLogin_or_MobileNumber">User MOBILE_NUMBER or [USER-LOGIN]</param>
    ''' <param name="SMS_Text">SMS</param>
    ''' <param name="SendTime">SEND TIME</param>
    ''' <param name="IgnoreQuietTime">Ignore quiet time</param>
    ''' <param name="Translit">User Translit</param>
    ''' <param name="OnlyToMessangers">Try to send only to messengers</param>
    Public Function SendSMS(ClientLogin_or_MobileNumber As String, SMS_Text As String, Optional SendTime As DateTime = #12:00:00 AM#, Optional IgnoreQuietTime As Boolean = False, Optional Translit As Boolean = False, Optional OnlyToMessangers As Boolean = False) As SMSscheduler
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            ' Whitespace-only text is rejected. Because this throw is inside the Try, it is logged
            ' and the function returns Nothing instead of propagating. A Nothing SMS_Text also
            ' ends the same way, through a NullReferenceException.
            If SMS_Text.Trim.Length = 0 Then Throw New Exception("Put SMS text!")
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' Eight arguments are sent. The Boolean flags pass through Int as objects, so they go
            ' as numbers. The third flag is the literal False here, while SendSMS2 sends raw
            ' Booleans and True in that position. SendTime defaults to DateTime.MinValue and is
            ' converted like any other date.
            AddArgsToString(commandText, {trID, ClientLogin_or_MobileNumber, SMS_Text, Core.DateToBinary(SendTime), Int(CObj(IgnoreQuietTime)), Int(CObj(Translit)), Int(CObj(False)), Int(CObj(OnlyToMessangers))})
            SVC_Connector.Send("ADD_SMS" & vbSOH & commandText.ToString, Nothing)
            Dim dXML As New Xml.XmlDocument
            ' The reply is wrapped in a root element so that LoadXml accepts it even when it holds
            ' only SMS_STACK_Item elements. A malformed reply throws XmlException, which is caught
            ' and gives Nothing.
            dXML.LoadXml("<SMS_STACK_Items>" & GetWaiter(trID, False, False, False)(2) & "</SMS_STACK_Items>")
            Dim NODExml As XmlNodeList = dXML.SelectNodes("/SMS_STACK_Items/SMS_STACK_Item")
            ' Only the first SMS_STACK_Item becomes the returned SMSscheduler. Any further items
            ' are ignored.
            Return Get_SMS_STACK_FromXML(NODExml(0), False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' <para>Send SMS to user</para>
    ''' <para>Отправка SMS</para>
    ''' </summary>
    ''' <param name="ClientGUID">User</param>
    ''' <param name="SMS_Text">SMS</param>
    ''' <param name="SendTime">SEND TIME</param>
    ''' <param name="IgnoreQuietTime">Ignore quiet time</param>
    ''' <param name="Translit">User Translit</param>
    Friend Function SendSMS2(ClientGUID As Long, SMS_Text As String, Optional SendTime As DateTime = #12:00:00 AM#, Optional IgnoreQuietTime As Boolean = False, Optional Translit As Boolean = False) As SMSscheduler
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            If SMS_Text.Trim.Length = 0 Then Throw New Exception("Put SMS text!")
            Dim commandText As New StringBuilder
            Dim trID As Long = GetRandomString(16, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            ' The second argument is the numeric ClientGUID where SendSMS sends a login or mobile
            ' number string. Only seven arguments go out, with no OnlyToMessangers value, the
            ' flags as raw Booleans and True fixed in the third flag's place.
            AddArgsToString(commandText, {trID, ClientGUID, SMS_Text, Core.DateToBinary(SendTime), IgnoreQuietTime, Translit, True})
            SVC_Connector.Send("ADD_SMS" & vbSOH & commandText.ToString, Nothing)
            Dim dXML As New Xml.XmlDocument
            ' The reply is parsed exactly as in SendSMS: wrapped in a root element, then only the
            ' first item is used.
            dXML.LoadXml("<SMS_STACK_Items>" & GetWaiter(trID, False, False, False)(2) & "</SMS_STACK_Items>")
            Dim NODExml As XmlNodeList = dXML.SelectNodes("/SMS_STACK_Items/SMS_STACK_Item")
            Return Get_SMS_STACK_FromXML(NODExml(0), False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Reached only after an exception has been logged, so Nothing means the SMS was not
        ' confirmed.
        Return Nothing
    End Function
End Class
