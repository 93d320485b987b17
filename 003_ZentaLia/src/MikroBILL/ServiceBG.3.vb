Imports System.Data.Common
Imports System.IO
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports MySqlConnector
Imports Newtonsoft.Json
Imports Renci.SshNet

Namespace ZentaLia
Partial Class ServiceBG
    Friend CrpPHP As Crypto

    Friend Sub Send(ByVal ConnectedAgent As Settings.ConnectedTerminalInfo, ByVal Cmd As String, Optional ByVal Params() As String = Nothing)
        Try
            If IsNothing(ConnectedAgent) = False Then
                If ConnectedAgent.HandShake Then
                    If IsNothing(Params) Then Params = {}
                    Dim A As New Settings.ConnectedTerminalInfo.ActionCommand(Cmd & If(Params.Length > 0, StartParams & Params.MyJoin(StartParams), ""), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Unknown, -1, False)
                    If IsNothing(A) = False Then
                        SyncLock ConnectedAgent.CMD_Stack
                            If ConnectedAgent.CMD_Stack.Count < 2 Or ConnectedAgent.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                ConnectedAgent.CMD_Stack.Add(A)
                            Else
                                Dim Ins As Integer = If(ConnectedAgent.CMD_Stack(1).CMD.Length < 1024 Or Cmd.StartsWith("WAITER"), 2, 1)
                                Try
                                    ConnectedAgent.CMD_Stack.Insert(Ins, A)
                                Catch ex As Exception
                                    Try
                                        ConnectedAgent.CMD_Stack.Add(A)
                                    Catch ex2 As Exception

                                    End Try
                                End Try
                            End If
                        End SyncLock
                    End If
                Else
                    Send2(ConnectedAgent, Cmd, Params, True)
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    Friend Function Send2(ByVal ConnectedAgent As Settings.ConnectedTerminalInfo, ByVal Cmd As String, Optional ByVal Params() As String = Nothing, Optional ByVal SendEndChar As Boolean = True, Optional ByVal NeedFlush As Boolean = False,
                          Optional ActionCMD As Settings.ConnectedTerminalInfo.ActionCommand = Nothing) As Boolean
        If IsNothing(Params) Then Params = {}
        Dim Agent2Stream As NetworkStream = Nothing
        Dim Answ() As Byte = Array.Empty(Of Byte)
        Try
            If IsNothing(ConnectedAgent.Tclient) Then
                Return False
            End If
            If ConnectedAgent.Tclient.Connected Then
                Agent2Stream = ConnectedAgent.Tclient.GetStream()
                Try
                    Agent2Stream.WriteTimeout = 45000
                Catch ex As Exception

                End Try

                If ConnectedAgent.HandShake Then
                    If IsNothing(ActionCMD) Or (IsNothing(ActionCMD) = False AndAlso ActionCMD.byteCMD.Length = 0) Then
                        If ConnectedAgent.NewMode Then
                            Answ = ConnectedAgent.Crp.EncryptBinary4(Cmd & If(Params.Length > 0, StartParams & Params.MyJoin(StartParams), ""), PaddingMode.PKCS7)
                        Else
                            Answ = GetByteMessage(GenerateBASE64_2byte(ConnectedAgent.Crp.EncryptBinary4(Cmd & If(Params.Length > 0, StartParams & Params.MyJoin(StartParams), ""), PaddingMode.PKCS7)) & vbNullChar)
                        End If
                    Else

                        ReDim Answ(ActionCMD.byteCMD.Length + ActionCMD.byteCMD2.Length - 1)
                        Array.Copy(ActionCMD.byteCMD, Answ, ActionCMD.byteCMD.Length)
                        Array.Copy(ActionCMD.byteCMD2, 0, Answ, ActionCMD.byteCMD.Length, ActionCMD.byteCMD2.Length)
                        Answ = ConnectedAgent.Crp.EncryptBinary2(Answ, PaddingMode.PKCS7)
                    End If
                Else
                    Answ = GetByteMessage(Cmd & If(Params.Length > 0, StartParams & Params.MyJoin(StartParams), "") & vbNullChar)
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
        Try
            If IsNothing(Agent2Stream) = False Then
                SyncLock ConnectedAgent.NetworkLock
                    If ConnectedAgent.NewMode Then
                        Dim LenByte() = BitConverter.GetBytes(CType(Answ.Length, UInteger))
                        If ConnectedAgent.InformedAboutNewMode = False Then
                            ConnectedAgent.InformedAboutNewMode = True
                            Dim starter = GetByteMessage(GenerateBASE64_2byte(ConnectedAgent.Crp.EncryptBinary4("NEW_MODE", PaddingMode.PKCS7)))
                            ReDim Preserve starter(starter.Length)
                            Agent2Stream.Write(starter, 0, starter.Length)
                            Agent2Stream.Flush()
                        End If
                        Agent2Stream.Write(LenByte, 0, LenByte.Length)
                        Agent2Stream.Flush()
                    End If
                    Dim ChunkSize As Integer = 1024

                    Dim Sended As Integer = 0
                    Dim PLen As Integer = Answ.Length
                    Agent2Stream.Write(Answ, 0, Answ.Length)
                    Agent2Stream.Flush()
                End SyncLock
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Try
                ConnectedAgent.Tclient.GetStream.Close()
                ConnectedAgent.Tclient.GetStream.Dispose()

            Catch ex2 As Exception

            End Try
            Try
                ConnectedAgent.Tclient.Close()
                ConnectedAgent.Tclient.Dispose()
                ConnectedAgent.Tclient = Nothing
            Catch

            End Try
            Return False
        End Try

    End Function


    Public Function ReadPHPanswer(ConnectedPHPTerminal As Settings.ConnectedPHPTerminalInfo) As String
        Dim Agent2Stream As NetworkStream = Nothing
        Dim Answ As String = ""
        Try
            Agent2Stream = ConnectedPHPTerminal.Tclient.GetStream()
            If Agent2Stream.DataAvailable And Agent2Stream.CanRead Then

                Dim ByteReader As New BinaryReader(Agent2Stream)
                Dim DataLen As UInteger = ByteReader.ReadUInt32

                Dim Data_Bytes0(DataLen - 1) As Byte
                ByteReader.Read(Data_Bytes0, 0, DataLen)
                Data_Bytes0 = CrpPHP.DecryptBinary2(Data_Bytes0, PaddingMode.None)
                TrimZeros(Data_Bytes0)
                Answ = enc.GetString(Data_Bytes0)
            End If
        Catch ex As Exception

            Try
                ConnectedPHPTerminal.Tclient.GetStream.Close()
                ConnectedPHPTerminal.Tclient.GetStream.Dispose()
            Catch ex2 As Exception

            End Try
            Try
                ConnectedPHPTerminal.Tclient.Close()
                ConnectedPHPTerminal.Tclient.Dispose()
                ConnectedPHPTerminal.Tclient = Nothing
            Catch

            End Try
            Try
                ServiceBG_Core.ConnectedPHPTerminals.Remove(ConnectedPHPTerminal)
            Catch

            End Try
            If Core_Base.ClearAfterUS Then
                Core_Base.ClearAfterUS = False
                Core_Base.CleanlUp()
            End If
        End Try
        Return Answ
    End Function

    Public Function Read(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByRef CommandProcessed As Boolean) As String
        Dim Agent2Stream As NetworkStream = Nothing
        Dim Answ As String = ""
        Try
            If IsNothing(ConnectedTerminal.Tclient) Then Return ""
            Agent2Stream = ConnectedTerminal.Tclient.GetStream()

            If Agent2Stream.DataAvailable And Agent2Stream.CanRead Then

                If ConnectedTerminal.NewMode Then
                    If Agent2Stream.CanRead Then
                        Dim nextLen As Integer = 0
                        Dim a4b(3) As Byte
                        Do While nextLen < 4
                            nextLen += Agent2Stream.Read(a4b, nextLen, 4 - nextLen)
                        Loop
                        Dim toRead As Integer = BitConverter.ToInt32(a4b, 0)
                        If toRead < 0 Or toRead > ConnectedTerminal.MaxPacketLen Then
                            '' Fake Packet Protection - Just close connection!
                            Agent2Stream.Close()
                            ConnectedTerminal.Tclient.Close()
                            Return ""
                        End If
                        Dim attempts As Integer = 0
                        Dim readed As Integer = 0
                        Dim fullbuff(toRead - 1) As Byte
                        Do While readed < toRead
                            If attempts > 999 Then
                                WriteToLog("[dbg] Long read! NextLen = " & toRead & ", " & readed)
                                Agent2Stream.Close()
                                ConnectedTerminal.Tclient.Close()
                                Return ""
                            End If
                            readed += Agent2Stream.Read(fullbuff, readed, fullbuff.Length - readed)
                            If readed >= toRead Then Exit Do
                            attempts += 1
                            Thread.Sleep(1)
                        Loop

                        Dim MS As New MemoryStream(fullbuff)
                        Try
                            MS.Flush()
                            Dim Ar As String() = Nothing
                            MS.Position = 0
                            Ar = ConnectedTerminal.Crp.DecryptBinary(MS, 2).Split(StartParams, StringSplitOptions.None)
                            ProcessCommand2(Ar, ConnectedTerminal)
                            If readed > 3 Then
                                CommandProcessed = True
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If
                Else
                    Dim b(8192) As Byte
                    Dim a As Integer = Agent2Stream.Read(b, 0, b.Length - 1)

                    ReDim Preserve b(a - 1)

                    Dim ending As Boolean = False
                    Dim _Sb As New System.Text.StringBuilder
                    _Sb.Append(GetStringFromBytes(b, ending))

                    If ConnectedTerminal.HandShake = False Then
                        Dim Firstmessage As String = Split(_Sb.ToString(), vbNullChar)(0)
                        If Firstmessage.Length > 175 Then
                            WriteToLog("MikroREMOTE [dbg] Droped long hello!")
                            ConnectedTerminal.Tclient.GetStream.Close()
                            ConnectedTerminal.Tclient.Close()
                            GoTo EndOfCode
                        End If
                    End If

                    Do While ending = False And ConnectedTerminal.HandShake
                        b = New Byte(35000) {}
                        Dim l As Integer = Agent2Stream.Read(b, 0, b.Length - 1)
                        ReDim Preserve b(l - 1)
                        a += l
                        _Sb.Append(GetStringFromBytes(b, ending))
                        If ending = True Then Exit Do
                        If a > 100000000 Then Exit Do
                        Thread.Sleep(1)
                    Loop
EndOfCode:
                    Answ = _Sb.ToString()
                    If Answ.Length > 3 Then
                        CommandProcessed = True
                    End If
                    _Sb.Clear()
                    _Sb = Nothing
                End If
            End If
        Catch ex As Exception
            Try
                ConnectedTerminal.Tclient.GetStream.Close()
                ConnectedTerminal.Tclient.GetStream.Dispose()
            Catch ex2 As Exception

            End Try
            Try
                ConnectedTerminal.Tclient.Close()
                ConnectedTerminal.Tclient.Dispose()
                ConnectedTerminal.Tclient = Nothing
            Catch

            End Try
        End Try
        Return Answ
    End Function


    Public Sub SendInit(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional WithGoodLogin As Boolean = False, Optional ByVal CIND As Settings.CashierInfo = Nothing)
        Try
            SendPermissions(ConnectedTerminal)
            SendParams(ConnectedTerminal)
            If WithGoodLogin Then Send(ConnectedTerminal, "GOOD_LOGIN", Nothing)
            If WithGoodLogin Then ConnectedTerminal.GoodLogin = True
            SendFields(ConnectedTerminal)

            SendMoneyAccounts(ConnectedTerminal)

            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Return
            End If
            SendStocksTypes(ConnectedTerminal)
            Send(ConnectedTerminal, "REFRESH_TEMPLATES", New String() {GetFilesStr(MyParams.Templates)})
            Send_WEB_Templates(ConnectedTerminal)
            SendShortcuts(ConnectedTerminal)
            SendPlugins(ConnectedTerminal)

            SendTelnet(ConnectedTerminal, Nothing)
            SendTriggers(ConnectedTerminal, Nothing)
            SendPools(ConnectedTerminal, New String() {})
            GetMikrotiks(ConnectedTerminal, New String() {})
            SendDBParams(ConnectedTerminal)
            GetTarifs(ConnectedTerminal, New String() {})
            GetGroups(ConnectedTerminal, New String() {})
            GetServices(ConnectedTerminal)


            SendTurbos(ConnectedTerminal)
            SendReserv(ConnectedTerminal)

            SendDelayedFee(ConnectedTerminal)

            GetScripts(ConnectedTerminal, New String() {})

            SendCashiers(ConnectedTerminal, New String() {})
            GetLans2(ConnectedTerminal, Nothing)
            GetDeny(ConnectedTerminal)


            SendStatuses(ConnectedTerminal)
            SendDiscounts(ConnectedTerminal)
            SendBonuses(ConnectedTerminal)
            SendMasters(ConnectedTerminal)
            SendNetActivityMasters(ConnectedTerminal)
            SendSMSParams(ConnectedTerminal)
            SendCreateUsersParams(ConnectedTerminal)
            SendAgentParams(ConnectedTerminal)
            SendRenameParams(ConnectedTerminal)
            SendRecentlyUsers(ConnectedTerminal)
            ServiceBG_Core.Service_GET_CLIENTS_EXTRA_PARAMS(ConnectedTerminal, ServiceBG_Core.SVCc, New String() {"", ""}, CIND, True)

            SendDirectMessages(ConnectedTerminal, CIND)

            If OUT_OF_MEMORY_ERROR Then
                Send(ConnectedTerminal, "OUT_OF_MEMORY_ERROR")
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Public Sub SendDirectMessages(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                Dim i As Integer
                For i = DirectMessages.Count - 1 To 0 Step -1
                    Dim DM = DirectMessages(i)
                    If DM.Loaded Then
                        If DM.ShownFor.IndexOf(CIND.GUID) < 0 Then
                            DM.ShownFor.Add(CIND.GUID)
                            If (DM.OnlyForAdmins And CIND.CheckPermission(CashierPermission.Administration)) Or (DM.OnlyForAdmins = False) Then Send(ConnectedTerminal, "DIRECT_MESSAGE", {DM.ID, DM.Title, DM.Message, DM.OK_URL, DM.Cancel_URL, Int(DM.AddPersonalID), DM.OK_Text, DM.Cancel_Text})
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub SendAgentParams(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Return
            End If
            Dim CI = ConnectedTerminal.ParentCashier
            If IsNothing(CI) = False Then
                If CI.CheckPermission(CashierPermission.Administration) = False Then
                    Return
                End If
            Else
                Return
            End If

            With MyParams
                Send(ConnectedTerminal, "SET_AGENT_PARAMS", {Int(.AgentNoChangeIP), Int(.UseAgent), Int(.BlockWithoutAgent), Int(.AgentDateBallance), Int(.BlockedAgentCanConnectPPP), Int(.AgentWithoutCrendentials), Int(.AgentCreatePPP)})
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub SendRenameParams(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Return
            End If
            With MyParams
                Dim ActStr As New StringBuilder
                Dim i As Integer
                For i = MyParams.RenameData.Count - 1 To 0 Step -1
                    ActStr.Append(MyParams.RenameData.Item(i).ObjName & "||" & MyParams.RenameData.Item(i).NewName & "||")
                Next
                Send(ConnectedTerminal, "SET_RENAME_PARAMS" & StartParams & ActStr.ToString(),)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub Send_WEB_Templates(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Return
            End If
            Dim CI = ConnectedTerminal.ParentCashier
            If IsNothing(CI) = False Then
                If CI.CheckPermission(CashierPermission.Administration) = False Then
                    Return
                End If
            Else
                Return
            End If
            With MyParams
                Dim ActStr As New StringBuilder
                For i As Integer = 0 To MyParams.WEB_Templates.Count - 1
                    Dim a = MyParams.WEB_Templates.Item(i)
                    ActStr.Append(a.DB_ID & "~" & a.FileName & ";")
                Next
                Send(ConnectedTerminal, "SET_WEB_TEMPLATES", {ActStr.ToString()})
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    Public Sub SendCreateUsersParams(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Return
            End If
            Dim CI = ConnectedTerminal.ParentCashier
            If IsNothing(CI) = False Then
                If CI.CheckPermission(CashierPermission.Administration) = False Then
                    Return
                End If
            Else
                Return
            End If

            With MyParams
                Send(ConnectedTerminal, "SET_CREATE_USERS_PARAMS", {Int(.BillParams.GenCrendals), Int(.BillParams.GenCrendalsIP), .CharsToLogin.MyJoin(""), CStr(.LoginLenght), CStr(.PassLenght), CStr(CInt(0)),
                    CStr(CInt(0)), CStr(Int(.UniqueAndArchive)), CStr(Int(.ClientContractLen)), CStr(CInt(0)), CStr(.GenLoginType)})

            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
