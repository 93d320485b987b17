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
                            Dim got As Integer = Agent2Stream.Read(a4b, nextLen, 4 - nextLen)
                            If got = 0 Then Throw New EndOfStreamException()
                            nextLen += got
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
                            Ar = ConnectedTerminal.Crp.DecryptBinary(MS, 2).Split({StartParams}, StringSplitOptions.None)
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
                        If l = 0 Then Throw New EndOfStreamException()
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

End Class
End Namespace
