Imports MikroTikSystem_V2
Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports ZentaLia.Settings
Imports System.ServiceModel
Imports System.Data.OleDb
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings_AddOns
Imports System.Web.Script.Serialization


Namespace ZentaLia
Partial Class ServiceBG
    Public ConnectedTerminals As List(Of ConnectedTerminalInfo) = ServiceBG_Core.ConnectedTerminals 'Список подключённых касс с программной частью
    Public ConnectedPHPTerminals As List(Of ConnectedPHPTerminalInfo) = ServiceBG_Core.ConnectedPHPTerminals

    Dim My_Hash As String = ""
    Friend LastConnectionTime As DateTime = Now 'Время последнего подключения терминалов

    Friend VR As Boolean = False
   
    Dim StartTime As DateTime = Now 'Время включения фрейма

    Dim LastCheckRecentlyUsers As DateTime = Now
    Friend LastCheckInterfaces As DateTime = Date.MinValue
    Friend InterfacesList As String = ""
    Friend LastRefLists As DateTime = Date.MinValue


    Private MAX_SEND_CHUNK As Integer = 1024 * 1024 / 4
    Private EditedUsersAfterReboot As Integer = 0
    Enum PHP_State
        GoodAction
        JSON_parse_error
        PHP_API_is_disabled
        Cashier_not_found
        Wrong_login_or_password
        Invalid_data
        Not_found
        Bad_ID
        Bad_Path
        ReadonlyErr
        Permissoins
        Value_Not_Set
        Activation
        Bad_Number
        Bad_Credentials
        Other
        Bad_Date
        Already_processed
        Deny_ip_or_host
        Other_Critical = Other
    End Enum
    Friend NSlT As Date = Date.MinValue

   


    ''' <summary>
    ''' Получить список микротиков
    ''' </summary>
    ''' <param name="ConnectedTerminal">Терминал, которому нужно ответить на команду</param>
    ''' <param name="MyCommand">массив с данными полученными от подключённого терминала</param>
    ''' <remarks></remarks>
    Public Sub GetMikrotiks(ConnectedTerminal As ConnectedTerminalInfo, MyCommand() As String, Optional ByRef Ret As String = "")
        Try
            'раз подключился - надо дать ему список всех интерфейсов и список микротиков
            SendInterfaces(ConnectedTerminal, MyCommand, "")
            'Если подключается не админ, то не засылаем микротики. 
            Dim CC As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CC) Then
                If (ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Or (ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine And CC.CheckPermission(CashierPermission.Administration)) Then


                    Dim ZX As New StringBuilder
                    ZX.Append("<MikroTiks>")

                    For Each Mtk As Connection In MyParams.ConnectParams
                        If Not IsNothing(Mtk) Then
                            Dim Cmtk As New MikroTikObjects(Mtk)
                            ZX.Append(SLC3.GetMikrotikString2(Cmtk))
                        End If
                    Next
                    ZX.Append("</MikroTiks>")
                    If Ret.Length > 0 Then
                        Ret &= ZX.ToString
                        Exit Sub
                    Else
                        'отошлём список микротиков только если это не часть листа пользователей
                        Send(ConnectedTerminal, "MIKROTIKS_LIST", {Waiter_BG.PackList(Enc.GetBytes(ZX.ToString), "MikroTiks.xml")}, False)
                        If MyCommand.Length > 1 Then
                            Send(ConnectedTerminal, "WAITER", {MyCommand(1)}, False)
                        End If

                    End If
                End If
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If MyCommand.Length > 1 Then
                        If IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub GetUsersDiff(ConnectedTerminal As ConnectedTerminalInfo, MyCommands() As String)
        Try
            If ConnectedTerminal.ActiveActions.IndexOf(TerminalActiveActionsInfo.UsersList) < 0 Then
                ConnectedTerminal.ActiveActions.Add(TerminalActiveActionsInfo.UsersList)
                'если терминал с User_Engine, то запускаем отправку новой командой
                Dim U As New Waiter_BG(ConnectedTerminal, MyCommands, Nothing)
                Dim thrR As New Threading.Thread(AddressOf U.GetUsersDiff)
                thrR.Start()
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Отправляем в ПО список групп и клиентских сервисов, а также список микротиков сгруппированных по группам
    ''' </summary>
    ''' <param name="ConnectedTerminal">информация о подключённом терминале</param>
    ''' <remarks></remarks>
    Public Sub GetGroups(ConnectedTerminal As ConnectedTerminalInfo, MyCommand() As String)
        Try
            Dim CC As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CC) Then

                Dim S As New Text.StringBuilder
                S.Append("<GroupsItems>")
                For Each Gr As GroupInfo In MyParams.Groups
                    S.Append(SLC3.GetGroupString2(Gr))
                Next
                S.Append("</GroupsItems>")
                Send(ConnectedTerminal, "GROUPS_LIST", {Waiter_BG.PackList(Enc.GetBytes(S.ToString), "Groups.xml")}, False)
              
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If MyCommand.Length > 1 Then
                        If IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Формируем и отправляем HandShake терминалу
    ''' </summary>
    ''' <param name="ParamsA"></param>
    ''' <param name="ConnectedTerminal"></param>
    ''' <remarks></remarks>
    Public Sub ProcessHandShake(ParamsA() As String, ConnectedTerminal As ConnectedTerminalInfo)
        Try
            If ParamsA.Length >= 18 Then
                ConnectedTerminal.HelloTime = Now()
                Dim b As Integer
                Dim temp() As Byte = {SecureNext(255), SecureNext(255), SecureNext(127), SecureNext(255),
                                        SecureNext(255), SecureNext(255), SecureNext(85), SecureNext(255),
                                        SecureNext(255), SecureNext(255), SecureNext(255), SecureNext(63),
                                        SecureNext(255), SecureNext(255), SecureNext(255), SecureNext(255)}
                ParamsA(6) = Int(ParamsA(6)) / 2
                ParamsA(9) = Int(ParamsA(9)) / 3
                ParamsA(16) = Int(ParamsA(16)) / 4

                Dim KB() As Byte = {temp(7), temp(4), temp(11), temp(3), temp(0), temp(14), temp(9), temp(8), temp(2), temp(1), temp(13), temp(5), temp(15), temp(6), temp(12), temp(10)}
                Dim KV As Byte() = New Byte() {ParamsA(6), ParamsA(13), ParamsA(7), ParamsA(9), ParamsA(5), ParamsA(14), ParamsA(16), ParamsA(2), ParamsA(4), ParamsA(12), ParamsA(1), ParamsA(11), ParamsA(15), ParamsA(3), ParamsA(8), ParamsA(10)}
                ConnectedTerminal.Crp = New Crypto(KB, KV)
                Dim MESD As New StringBuilder()
                For b = 0 To 15
                    Select Case b
                        Case 2
                            MESD.Append((temp(b) * 2).ToString & StartParams)
                        Case 6
                            MESD.Append((temp(b) * 3).ToString & StartParams)
                        Case 11
                            MESD.Append((temp(b) * 4).ToString & StartParams)
                        Case Else
                            MESD.Append(temp(b).ToString & StartParams)
                    End Select
                Next
                Dim M As String = GenerateBASE64_2byte(ConnectedTerminal.Crp.EncryptBinary4("MY_VER" & StartParams & 1869 & StartParams, PaddingMode.PKCS7))
                MESD.Append(M & StartParams)
                Send(ConnectedTerminal, "ACCEPT", {MESD.ToString}, False)
                ConnectedTerminal.HandShake = True
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Случайное число от 0 до MaxValue - 1 из криптографического генератора
    ''' </summary>
    Private Shared Function SecureNext(MaxValue As Integer) As Integer
        Dim Buf(3) As Byte
        Using Rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            Rng.GetBytes(Buf)
        End Using
        Return CInt(BitConverter.ToUInt32(Buf, 0) Mod CUInt(MaxValue))
    End Function

    Public Function GetByteMessage(Msg As String, Optional ByteToByte As Boolean = False) As Byte()
        If Not ByteToByte Then
            Return Encoding.GetEncoding(1251).GetBytes(Msg)
        Else
            Dim res(0 To Msg.Length - 1) As Byte
            For i As Integer = 0 To Msg.Length - 1
                res(i) = Asc(Msg(i))
            Next
            Return res
        End If

    End Function
    Private Function GetStringFromBytes(Bbuf() As Byte, Optional ByRef EndSentence As Boolean = False) As String
        If Bbuf.Length = 0 Then Return ""
        If Bbuf(Bbuf.Length - 1) = 0 Then EndSentence = True
        Return Encoding.GetEncoding(1251).GetString(Bbuf)
    End Function


    Public Sub GetDeny(ConnectedTerminal As ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim S As New Text.StringBuilder
            S.Append("<LansDeny>")
            For Each R As DenyListInfo In MyParams.DenyList
                S.Append(SLC3.GetDenyXMLstring(R))
            Next
            S.Append("</LansDeny>")
            Send(ConnectedTerminal, "DENY_LIST", {S.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub GetSpeedTest(ConnectedTerminal As ConnectedTerminalInfo, MyCommand() As String)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim S As New Text.StringBuilder
            S.Append("<SpeedTest>")
            For Each R As SpeedTestInfo In MyParams.SpeedTest
                S.Append(SLC3.GetSpeedTestXMLstring(R))
            Next
            S.Append("</SpeedTest>")
            Send(ConnectedTerminal, "SPEEDTEST_LIST", {S.ToString}, False)
            If Not IsNothing(MyCommand) Then Send(ConnectedTerminal, "WAITER", {MyCommand(1)}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub SendUpdParams(ConnectedTerminal As ConnectedTerminalInfo, Optional MyCommand() As String = Nothing)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            With MyParams
                Send(ConnectedTerminal, "SET_UPD_PARAMS", {
                          Int(.WriteLogs),
                          Int(.CheckUpdates),
                          Int(.BetaUpdate),
                          Int(.AnonymStat),
                          .MaxLogFileSize,
                          Int(.EverydayUpdates),
                          Int(.DebugLogMode),
                          .MinSpaceForLogs,
                          Int(.UseFullLogs)
                        }, False)
            End With
            If Not IsNothing(MyCommand) Then Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub
    ''' <summary>
    ''' Отправляем в ПО зону мониторинга и запрещённых хостов
    ''' </summary>
    ''' <param name="ConnectedTerminal">информация о подключённом терминале</param>
    ''' <param name="MyCommand">Команда; если второй элемент равен 1, списки отправляются без сжатия</param>
    ''' <remarks></remarks>
    Public Sub GetLans2(ConnectedTerminal As ConnectedTerminalInfo, Optional MyCommand() As String = Nothing)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Try
                Dim CC As CashierInfo = CType(ConnectedTerminal.ParentCashier, CashierInfo)
                If Not IsNothing(CC) Then
                    'возможно страницы касс не было. как правило первая отправляется 
                    If CC.CheckPermission(CashierPermission.ProcessLanLists) Then
                        Dim Compress As Boolean = True
                        If Not IsNothing(MyCommand) Then
                            If MyCommand.Length > 1 Then
                                If (MyCommand(1) = 1) Then Compress = False
                            End If
                        End If
                        Dim S As New Text.StringBuilder
                        S.Append("<Lans>")
                        For Each R As LanListInfo In MyParams.LansList
                            S.Append(SLC3.GetLanListXMLstring(R, If(R.Name <> "BadHosts", Compress, True)))
                        Next
                        S.Append("</Lans>")
                        Send(ConnectedTerminal, "LANS_LIST", {S.ToString}, False)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Отправляем в ПО список скриптов
    ''' </summary>
    ''' <param name="ConnectedTerminal">информация о подключённом терминале</param>
    ''' <remarks></remarks>
    Public Sub GetScripts(ConnectedTerminal As ConnectedTerminalInfo, MyCommand() As String, Optional ByRef Ret As String = "")
        Try
            Dim S As New Text.StringBuilder
            S.Append("<Scripts>")
            For Each R As ScriptInfo In MyParams.ScriptsList
                S.Append(SLC3.GetScriptXMLstring(R))
            Next
            S.Append("</Scripts>")
            If Ret.Length > 0 Then
                Ret &= S.ToString
            Else
                Send(ConnectedTerminal, "SCRIPTS_LIST", {S.ToString}, False)
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Отправляем список клиентских сервисов при обновлении
    ''' </summary>
    ''' <param name="ConnectedTerminal">информация о подключённом терминале</param>
    ''' <remarks></remarks>
    Public Sub GetServices(ConnectedTerminal As ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim S As New Text.StringBuilder
            S.Append("<CustomServices>")
            For Each R As CustomServiceInfo In MyParams.ClientServices
                S.Append(SLC3.GetServiceXMLstring(R))
            Next
            S.Append("</CustomServices>")
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                'если клиент подключён через API-engine, собираем все элементы по новому протоколу и отсылаем строкой
                Ret &= S.ToString
            Else
                Send(ConnectedTerminal, "SERVICES_LIST", {S.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Отправляем список тарифов в ПО
    ''' </summary>
    ''' <param name="ConnectedTerminal">информация о подключённом терминале</param>
    ''' <remarks></remarks>
    Public Sub GetTarifs(ConnectedTerminal As ConnectedTerminalInfo, MyCommand() As String)
        Try

            Dim CC As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CC) Then
                Dim S As New Text.StringBuilder
                S.Append("<Tarifs>")
                For Each R As TarifInfo In MyParams.Tarifs
                    If R.Archive = False Then

                        S.Append(SLC3.GetTarifString2(R))
                    End If
                Next

                S.Append("</Tarifs>")
                Send(ConnectedTerminal, "TARIFS_LIST", {Waiter_BG.PackList(Enc.GetBytes(S.ToString), "Tarifs.xml")}, False)
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If MyCommand.Length > 1 Then
                        If IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub


End Class
End Namespace
