' Finds the MAC address behind a client IP by querying a MikroTik router over its API, and leaves
' the answer in the MAC and IsStaticMac fields. The caller fills MyConnection, IP and Usr before
' calling Go. Go tries DHCP leases first, then the ARP table, then active PPP sessions, and stops
' at the first source that yields a non-empty MAC. A static ARP entry is removed, its stored
' record ID is dropped from the user's IP_MAC list, and the entry is added again with a user
' comment. Errors are logged rather than thrown, and the Finally block closes the router
' connection.
Imports ZentaLia.Core_Base
Imports ZentaLia.Core_Base.IDsAndTiks
Imports ZentaLia.Settings

Namespace ZentaLia
Class MacRetr
    ''' <summary>
    ''' Supplies the router GUID and the login credentials. If it is Nothing, Go returns without
    ''' doing anything or logging.
    ''' </summary>
    Friend MyConnection As Connection = Nothing
    Friend IP As String = ""
    ''' <summary>
    ''' Output of Go. It stays empty if no source yields an address.
    ''' </summary>
    Friend MAC As String = ""
    ''' <summary>
    ''' Needed only on the static-ARP path, where Usr.Autorize.IP_MAC is cleaned and GetComment
    ''' builds the new entry's comment. If it is Nothing there, the exception is caught and logged.
    ''' </summary>
    Friend Usr As User = Nothing
    Friend MyThread As Threading.Thread
    Friend Property IsStaticMac As Boolean = False


    Public Sub Go()
        Dim MK As MikroTik = Nothing
        Try
            If IsNothing(MyConnection) Then Exit Sub

            If CheckIPCorrect(IP) Then
                MK = New MikroTik(MyConnection.GUID)
                MK.ParentGUID = MyConnection.GUID
                If Not IsNothing(MK.ConnectToMikroTik(True)) Then
                    If Not MK.Login(MyConnection.Login, MyConnection.Pass, True, False) Then
                        WriteToLog("Incorrect login or password!" & IP & NewLineConst & GetStackTrace(), False)
                        MK.Close()
                    End If
                Else
                    WriteToLog("Can`t connect to MikroTik!" & IP & NewLineConst & GetStackTrace(), False)
                End If

                ' On login failure MK was closed above, and this guard is what skips every query
                ' when the connection or login has failed.
                If MK.Connected Then

                    'Если запись динамическая, то
                    'работает запись адреса в ip/arp от запроса адреса на mikrotik
                    ' а Также Smb;'принудительное Указание Ip-Mac
                    MK.Send("/ip/dhcp-server/lease/print", False)
                    ' The proplist limits the reply to the three fields read below.
                    MK.Send("=.proplist=mac-address,active-mac-address,dynamic", False)
                    MK.Send("?=address=" & IP, False)
                    MK.Send("?=active-address=" & IP, False)
                    ' In the RouterOS query stack, "?#|" ORs the two preceding conditions. A lease
                    ' therefore matches if either its address or its active-address equals IP, and
                    ' True ends the command.
                    MK.Send("?#|", True)

                    Dim s As List(Of String) = MK.ReadToEnd(False, 0, False, False)

                    For Each rec In MTstackF.GetMTRI(s, Nothing)

                        ' This is overwritten for each record, so it reflects the record the loop
                        ' stopped on, or the last one if none had a MAC.
                        IsStaticMac = Not rec.Dynamic

                        Dim m As String = ""
                        m = rec.MAC_address
                        ' The fallback to the MAC field applies only when MAC_address is nearly
                        ' empty. For example, MAC_address "" and MAC "AA:BB:CC:DD:EE:FF" give m =
                        ' "AA:BB:CC:DD:EE:FF".
                        If rec.MAC.Length > 5 And m.Length < 5 Then
                            m = rec.MAC
                        End If

                        MAC = m
                        If MAC.Length > 0 Then Exit For
                    Next

                    ' A dynamic lease that produced a MAC ends the search here, and the ARP and
                    ' PPP lookups are skipped.
                    If IsStaticMac Or MAC.Length = 0 Then
                        ' API logging is suppressed for the ARP and PPP commands that follow and
                        ' is switched back on at the end of the IP branch.
                        MK.TemporaryNoWriteAPIlogs = True

                        'В MicroTik/Arp
                        MK.Send("/ip/arp/print", False)
                        MK.Send("=.proplist=mac-address,address,interface,.id", False)
                        MK.Send("?=address=" + IP, True)

                        Dim s2 As List(Of String) = MK.ReadToEnd(False, 0, False, False)

                        Dim s2List As List(Of MTRI) = MTstackF.GetMTRI(s2, Nothing)
                        For Each rec In s2List
                            'находим запись, если она единственная то обнуляем.
                            'Проверяем подключение
                            'Заносим запись

                            If rec.MAC_address.Length > 0 Then
                                MAC = rec.MAC_address
                            Else
                                MAC = rec.MAC
                            End If


                            ' Only static ARP entries are removed and re-added. A dynamic entry
                            ' just supplies the MAC.
                            If rec.Dynamic = False Then

                                Dim MTTmp As Settings.IP_MAC_Info = Nothing
                                Dim Current_IP = rec.address
                                Dim InterfaceName = rec.InterfaceName
                                ' The MAC is captured before removal because MAC may be
                                ' overwritten by the polling loop below.
                                Dim NewMAC = MAC
                                MK.Send("/ip/arp/remove", False)
                                MK.Send("=numbers=" & rec.ID, True)
                                MK.ReadToEnd(False, 0, False, False)

                                'clean Old records

                                For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim imr As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)

                                    ' Walking backwards keeps RemoveAt from shifting unvisited
                                    ' indices. Exit For removes at most one match per IP_MAC
                                    ' entry, while the outer loop still checks every entry.
                                    For O = imr.ARPrecordIDs.Count - 1 To 0 Step -1
                                        Dim rec2 = imr.ARPrecordIDs(O)

                                        ' ARP IDs are only unique per router, so the match needs
                                        ' both the router GUID and the ID.
                                        If rec2.TikName = MyConnection.GUID AndAlso rec2.ID = rec.ID Then
                                            imr.ARPrecordIDs.RemoveAt(O)
                                            MTTmp = imr
                                            Exit For
                                        End If
                                    Next
                                Next

                                Threading.Thread.Sleep(111)

                                Dim bolNewMAC = False
                                ' The loop polls at most twice. If the first pass finds no MAC,
                                ' bolNewMAC is forced to True, the loop sleeps 1500 ms, and the
                                ' second pass exits whatever it finds.
                                Do
                                    'проверяем подключение

                                    'записываем, только если появилось новое подключение
                                    MK.Send("/ip/arp/print", False)
                                    MK.Send("=.proplist=mac-address,.id", False)
                                    MK.Send("?=address=" & IP, True)

                                    Dim s3 As List(Of String) = MK.ReadToEnd(False, 0, False, False)

                                    For Each rec3 In MTstackF.GetMTRI(s3, Nothing)
                                        If rec3.MAC_address.Length > 0 Then
                                            MAC = rec3.MAC_address
                                            bolNewMAC = True
                                        ElseIf rec3.MAC.Length > 0 Then
                                            MAC = rec3.MAC
                                            bolNewMAC = True
                                        End If
                                    Next

                                    ' The second lookup by the entry's own address runs only when
                                    ' that address differs from IP and the first query found
                                    ' nothing.
                                    If Current_IP <> IP Then
                                        If bolNewMAC = False Then
                                            Threading.Thread.Sleep(1500) 'wait for client request
                                            MK.Send("/ip/arp/print", False)
                                            MK.Send("=.proplist=mac-address,.id", False)
                                            MK.Send("?=address=" & Current_IP, True)

                                            Dim s3t As List(Of String) = MK.ReadToEnd(False, 0, False, False)

                                            For Each rec3 In MTstackF.GetMTRI(s3t, Nothing)
                                                If rec3.MAC_address.Length > 0 Then
                                                    MAC = rec3.MAC_address
                                                    bolNewMAC = True
                                                ElseIf rec3.MAC.Length > 0 Then
                                                    MAC = rec3.MAC
                                                    bolNewMAC = True
                                                End If
                                            Next
                                        End If
                                    End If

                                    If bolNewMAC = True Then Exit Do
                                    bolNewMAC = True

                                    Threading.Thread.Sleep(1500)
                                Loop

                                ' The re-added entry keeps the removed entry's address, interface
                                ' and pre-removal MAC (NewMAC), not any MAC seen while polling.
                                MK.Send("/ip/arp/add", False)
                                MK.Send("=address=" & Current_IP, False)
                                MK.Send("=mac-address=" & NewMAC, False)
                                MK.Send("=interface=" & InterfaceName, False)
                                MK.Send("=comment=" & GetComment(Usr, False) & " (MikroBill)", True)
                                MK.ReadToEnd(False, 0, False, False)


                            End If


                            ' Once any ARP record yields a MAC, later records are ignored.
                            If MAC.Length > 0 Then
                                Exit For
                            End If

                        Next

                        ' Last resort: the PPP caller-id counts as a MAC only if it has 12 hex
                        ' digits once colons are removed. For example, "AA:BB:CC:DD:EE:FF"
                        ' becomes 12 digits. MAC keeps the form with colons.
                        If MAC.Length = 0 Then

                            'В MicroTik/Ppp/active
                            MK.Send("/ppp/active/print", False)
                            MK.Send("=.proplist=caller-id", False)
                            MK.Send("?=address=" & IP, True)

                            Dim LStr = MK.ReadToEnd(False, 0, False, False)

                            Dim lstrik = MTstackF.GetMTRI(LStr, Nothing)
                            If lstrik.Count > 0 Then
                                ' Only the first active PPP session for the IP is considered.
                                Dim ReCallerID = (lstrik.Item(0).CallerID).Replace(":", "")
                                If ReCallerID.Trim.Length = 12 Then
                                    Dim V As Long = 0
                                    ' Twelve hex digits fit in a Long (at most FFFFFFFFFFFF), so
                                    ' TryParse only fails on non-hex characters.
                                    If Long.TryParse(ReCallerID, Globalization.NumberStyles.HexNumber, Nothing, V) Then
                                        MAC = lstrik.Item(0).CallerID
                                    End If
                                End If
                            End If

                        End If

                    End If
                End If
                ' This runs for every valid IP, including when connecting or logging in failed.
                MK.TemporaryNoWriteAPIlogs = False
            Else
                ' An IP rejected by CheckIPCorrect is only logged, and no router connection is
                ' made.
                WriteToLog("Bad addres: " & IP & NewLineConst & GetStackTrace(), False)
            End If
        Catch ex As Exception
            ' Any exception, including a null Usr or a failed API call, ends the lookup with
            ' whatever MAC was found so far.
            ErrorToLog(ex, "", False, False, False)
        Finally
            Try
                ' Closing is attempted only for a created and still connected MK. Its own errors
                ' are logged so they cannot escape Go.
                If Not IsNothing(MK) AndAlso MK.Connected Then MK.Close()
            Catch ex2 As Exception
                ErrorToLog(ex2, "", False, False, False)
            End Try
        End Try

    End Sub


End Class
End Namespace
