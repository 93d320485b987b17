Namespace ZentaLia
Partial Class ServiceBG
    Enum PHP_State
        GoodAction = 0
        JSON_parse_error = 1
        PHP_API_is_disabled = 2
        Cashier_not_found = 3
        Wrong_login_or_password = 4
        Invalid_data = 5
        Not_found = 6
        Bad_ID = 7
        Bad_Path = 8
        ReadonlyErr = 9
        Permissoins = 10
        Value_Not_Set = 11
        Activation = 12
        Bad_Number = 13
        Bad_Credentials = 14
        Other = 15
        Bad_Date = 16
        Already_processed = 17
        Deny_ip_or_host = 18
        InternalError = 99
    End Enum


    Private My_Hash As String = ""
    Friend LastConnectionTime As Date = Now ' время последнего коннекта

    Friend VR As Boolean = False

    Private StartTime As Date = Now

    Private LastCheckRecentlyUsers As Date = Now

    Friend DSTterminal As Settings.ConnectedTerminalInfo = Nothing ' последний подключенный терминал для сброса защиты от вторичной активации

    Friend InterfacesList As String = ""
    Friend LastRefLists As Date = Nothing ' время последнего обновления I списков интерфейса
    Dim MAX_SEND_CHUNK As Integer = 256 * 1024


    Dim LastRemoteFlush As Date = Nothing

    Dim EditedUsersAfterReboot As Integer = 0

    Friend NSlT As Date = Nothing


#Region "Communication"
    Sub ProcessHandShake(ByVal ParamsA() As String, ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ParamsA.Length >= 18 Then ' проверяем кол-во параметров команды
                ConnectedTerminal.HelloTime = Now ' запоминаем время получения ВВЕДИТЕ (учитывая время задержки сервера)
                Dim RndGen As Func(Of Integer, Integer) = Function(MaxValue As Integer) Security.Cryptography.RandomNumberGenerator.GetInt32(MaxValue)
                Dim NumberBuffer() As Byte = New Byte() {RndGen(255), RndGen(255), RndGen(127), RndGen(255), RndGen(255), RndGen(255), RndGen(85), RndGen(255), RndGen(255), RndGen(255), RndGen(255), RndGen(63), RndGen(255), RndGen(255), RndGen(255), RndGen(255)}
                ParamsA(6) = Int(ParamsA(6)) / 2
                ParamsA(9) = Int(ParamsA(9)) / 3
                ParamsA(16) = Int(ParamsA(16)) / 4
                Dim NewKey() As Byte = New Byte() {NumberBuffer(7), NumberBuffer(4), NumberBuffer(11), NumberBuffer(3), NumberBuffer(0), NumberBuffer(14), NumberBuffer(9), NumberBuffer(8), NumberBuffer(2), NumberBuffer(1), NumberBuffer(13), NumberBuffer(5), NumberBuffer(15), NumberBuffer(6), NumberBuffer(12), NumberBuffer(10)}
                ConnectedTerminal.Crp = New Crypto(NewKey, New Byte() {ParamsA(6), ParamsA(13), ParamsA(7), ParamsA(9), ParamsA(5), ParamsA(14), ParamsA(16), ParamsA(2), ParamsA(4), ParamsA(12), ParamsA(1), ParamsA(11), ParamsA(15), ParamsA(3), ParamsA(8), ParamsA(10)}) ' инициализируем первоначальные ключи шифрования
                Dim Buff As New Text.StringBuilder
                For I As Integer = 0 To 15
                    Select Case I
                        Case 2 : Buff.Append(Math.Round(NumberBuffer(I) * 2) & StartParams) ' @0@
                        Case 6 : Buff.Append(Math.Round(NumberBuffer(I) * 3) & StartParams) ' @1@
                        Case 11 : Buff.Append(Math.Round(NumberBuffer(I) * 4) & StartParams) ' @2@
                        Case Else
                            Buff.Append(NumberBuffer(I) & StartParams)
                    End Select
                Next
                Dim b64buff As String = GenerateBASE64_2byte(ConnectedTerminal.Crp.EncryptBinary4("MY_VER" & StartParams & Ver & StartParams, Security.Cryptography.PaddingMode.PKCS7))
                Buff.Append(b64buff & StartParams)
                Send(ConnectedTerminal, "ACCEPT", New String() {Buff.ToString})
                ConnectedTerminal.HandShake = True
                Dim SP = CSng((Now - ConnectedTerminal.ConnectTime).TotalMilliseconds)
                Dim SPS As String = ""
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    Function GetByteMessage(ByVal Msg As String) As Byte()
        Try
            Dim Res(Msg.Length - 1) As Byte
            For I As Integer = 0 To Msg.Length - 1
                Res(I) = Asc(Msg(I))
            Next
            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return {}
    End Function


    Private Function GetStringFromBytes(ByVal Bbuf() As Byte, Optional ByRef EndSentence As Boolean = False) As String
        If Bbuf.Length = 0 Then Return ""
        If Bbuf(Bbuf.Length - 1) = 0 Then EndSentence = True
        Return Text.Encoding.GetEncoding(1251).GetString(Bbuf)
    End Function
#End Region

End Class
End Namespace
