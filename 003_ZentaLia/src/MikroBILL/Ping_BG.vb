' Builds a ping report for one user's address by pinging it from every logged-in router linked to
' that user and queues the report as a database row keyed by the given UID. The constructor only
' stores the user and UID, so Go does all the work and can run once construction is done. Routers
' where the user's session was last seen are collected first, then other linked routers. Each
' router gets a fresh connection for ten single pings, and the output uses #b# and #br# tokens as
' markup.
Imports System.Text
Imports MySqlConnector

Namespace ZentaLia
Class Ping_BG
    Dim U As User
    Dim UID As String = ""
    Friend Result As String = ""
    Dim Received As Integer = 0
    Dim Loss As Integer = 0
    Sub New(_U As User, _UID As String)

        U = _U
        UID = _UID
    End Sub
    ''' <summary>
    ''' Errors never escape this method: any exception is logged and "Error!" is written for the UID
    ''' instead of the report.
    ''' </summary>
    Friend Sub Go()
        Try

            Dim SB As New StringBuilder
            Dim ConErr = ""
            Dim CP As New List(Of Settings.Connection)
            Dim LastActivityTikGUID As New List(Of Long)
            ' A local copy of the last-activity GUIDs is used both to order the candidate routers
            ' and, below, to skip routers already added.
            LastActivityTikGUID.AddRange(U.ActiveState.LastActivityTiksGUID)
            'Если известны последние роутеры где сидит сессия юзера то проверяем сначала их
            For Each Katya In LastActivityTikGUID
                Dim Murka = FindIndexCore.FindTikIndexFromGUID2(Katya)

                If Not IsNothing(Murka) Then
                    Dim MTik = FindIndexCore.FindTikIndexFromGUID3(Murka.GUID)
                    If Not IsNothing(MTik) Then
                        If MTik.MTik.LogedIn Then
                            CP.Add(Murka)
                        End If
                    End If
                End If
            Next



            ' Walks the connection list backwards and adds linked routers whose existing session
            ' is logged in, skipping those already taken from the last-activity list.
            For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If U.Billing.LinkedToTik3(MyParams.ConnectParams(i), False) Then
                    If LastActivityTikGUID.IndexOf(MyParams.ConnectParams(i).GUID) < 0 Then
                        Dim Res = FindIndexCore.FindTikIndexFromGUID3(MyParams.ConnectParams(i).GUID)
                        If Not IsNothing(Res) Then
                            If Res.MTik.LogedIn Then
                                CP.Add(MyParams.ConnectParams(i))
                            End If
                        End If
                    End If

                End If
            Next


            ' An empty first IP leaves SB empty, which falls through to the connection-error text
            ' below; index 0 must exist in IP_MAC.
            If U.Autorize.IP_MAC(0).IP.Length < 1 Then

            Else
                SB.AppendLine($"#b#Ping - {U.Autorize.Client} ({U.Autorize.IP_MAC(0).IP})#/b#")


                For i As Integer = 0 To CP.Count - 1
                    Dim Conp = CP(i)

                    ' A separate connection is opened per router for pinging; the Finally below
                    ' closes it even when Continue For skips the router.
                    Dim Tik = New MikroTik(Conp.GUID) With {.ParentGUID = Conp.GUID}
                    Try
                    Dim Client = Tik.ConnectToMikroTik(False)
                    If Not IsNothing(Client) Then
                        Dim LogResult = Tik.Login(Conp.Login, Conp.Pass, False, False)
                        If Not LogResult Then
                            Tik.Close()
                        End If
                    End If
                    ' The header uses the connection name if set, otherwise the IP, with ":port"
                    ' added only when the port is not 8728.
                    SB.Append($"#br##b#[{If(Conp.ConnectionName.Length > 0, Conp.ConnectionName, $"{Conp.IP}{If(Conp.Port = 8728, "", $":{Conp.Port}")}")}]#/b##br#")
                    If Not Tik.Connected Then
                        SB.Append($"Can`t connect...#br#")
                        Continue For
                    End If
                    Dim SucesfullPinged As Integer = 0
                    Dim PacketLoss As Integer = 0
                    ' Ten one-packet pings are sent as separate commands; the received and loss
                    ' counters are never reset between pings, so each printed line shows running
                    ' totals.
                    For i2 As Integer = 0 To 9
                        Dim _ReadList As List(Of String)
                        ' The words of one command are sent under NetworkLock so they are not
                        ' interleaved with other sends on this router; only the last word passes
                        ' True.
                        SyncLock Tik.NetworkLock
                            Tik.Send("/ping", False)
                            Tik.Send("=address=" & U.Autorize.IP_MAC(0).IP, False)
                            Tik.Send("=size=1024", False)
                            Tik.Send("=interval=0.11", False)
                            Tik.Send("=count=1", True)
                        End SyncLock
                        _ReadList = Tik.ReadToEnd(False, 0L, False, False)
                        For Each xx In _ReadList
                            Dim RI = MTstackF.FindParams(xx, Nothing)
                            If IsNumeric(RI.received) Then SucesfullPinged += RI.received

                            ' Leading zeros are stripped and any non-numeric value counts as zero
                            ' loss.
                            Dim PL = RI.packet_loss.TrimStart("0")
                            If Not IsNumeric(PL) Then PL = 0

                            PacketLoss += PL

                            ' Copies digits up to the first non-digit, then further non-digits,
                            ' and stops at the next digit, so "12ms345us" yields "12ms".
                            Dim ResTime = ""
                            Dim StartLock As Boolean = False
                            For iX = 0 To RI.Time.Length - 1
                                If StartLock = False Then
                                    ResTime &= RI.Time(iX)
                                Else
                                    If IsNumeric(RI.Time(iX)) Then
                                        Exit For
                                    Else
                                        ResTime &= RI.Time(iX)
                                    End If
                                End If
                                If Not IsNumeric(RI.Time(iX)) Then StartLock = True
                            Next
                            ' If nothing was extracted, the raw time is used, then " - " as a last
                            ' resort.
                            If ResTime.Trim.Length = 0 Then ResTime = RI.Time
                            If ResTime.Trim.Length = 0 Then ResTime = " - "
                            ' Template 1039 gets its <b> tags converted to the #b# markup; Str
                            ' adds a leading space before the ping number.
                            SB.AppendLine(String.Format(Strings(1039).Replace("<b>", "#b#").Replace("</b>", "#/b#"), ResTime, RI.size, Str(i2 + 1), SucesfullPinged, PacketLoss))
                        Next
                    Next
                    Finally
                        If Tik.Connected Then Tik.Close()
                    End Try
                Next

            End If

            Dim ResS = ""
            ' SB is empty only when the user has no IP, since every router writes at least its
            ' header.
            If SB.Length = 0 Then
                SB.Append("[Connection error!]" & NewLineConst & ConErr)
                ResS = SB.ToString.Replace(NewLineConst, "#br#")
            Else
                ResS = $"{SB.ToString.Replace(NewLineConst, "#br#")}#br##br##b#{Strings(517)}: #/b#{Now.ToString}"
            End If
            ' The UID and report are escaped before being embedded in the queued INSERT.
            Core_Base.AddToSQLStack($"INSERT INTO `workparams` VALUES('{MySqlHelper.EscapeString(UID)}','{MySqlHelper.EscapeString(ResS)}');", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Core_Base.AddToSQLStack($"INSERT INTO `workparams` VALUES('{MySqlHelper.EscapeString(UID)}','Error!');", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
        End Try

    End Sub
End Class
End Namespace
