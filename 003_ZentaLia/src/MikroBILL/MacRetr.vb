' Finds the MAC address for IP by querying a MikroTik router over its API, trying sources in
' order. DHCP leases come first. ARP rows are checked next, when the lease is static or gave no
' MAC. Active PPP sessions are the last resort, when ARP also gave nothing. The result is left in
' MAC and IsStaticMac. When a static ARP row is found, Go removes it from the router, drops its
' record id from Usr's IP_MAC entries, and pings IP so a fresh entry can appear. MyConnection, IP
' and Usr must be set before Go runs. Every request is sent inside NetworkLock, and its reply is
' read after the lock is released.
Imports System.Threading
Imports MikroBILL
Namespace ZentaLia
Class MacRetr
    Friend MyConnection As Settings.Connection = Nothing
    Friend IP As String = ""
    ''' <summary>
    ''' Holds the result. It stays empty when no source yields an address. Its text is whatever the
    ''' router returned, so a PPP result keeps the caller-id's own format.
    ''' </summary>
    Friend MAC As String = ""
    Friend Usr As User = Nothing
    Friend MyThread As Thread
    Friend Property IsStaticMac As Boolean = False


    Public Sub Go() 'Арп-листинг глухарится при одном запросе. Теперь чтобы получить МАК, добавляется пинговка и повторный запрос апр листа. Работаем скопом, как бригада
        Try
            ' Without connection settings, Go returns at once and leaves MAC untouched.
            If IsNothing(MyConnection) Then Exit Sub
            If CheckIPCorrect(IP) Then
                Dim MyMikroTik As New MikroTik(MyConnection.GUID)
                MyMikroTik.ParentGUID = MyConnection.GUID
                ' A login failure closes the connection. Connected is then false, so every lookup
                ' below is skipped and Go goes straight to cleanup.
                If Not IsNothing(MyMikroTik.ConnectToMikroTik(True)) Then
                    If Not MyMikroTik.Login(MyConnection.Login, MyConnection.Pass, True, False) Then
                        WriteToLog("Incorrect login or password!" & IP & NewLineConst & GetStackTrace(), False)
                        MyMikroTik.Close()
                    End If
                Else
                    WriteToLog("Can`t connect to MikroTik!" & IP & NewLineConst & GetStackTrace(), False)
                End If

                If MyMikroTik.Connected Then
                    Dim lstmacToFind As Generic.List(Of String)
                    ' The lock keeps each request's words together against other senders on the
                    ' same connection. In every request, the last Send is the only one passed
                    ' True.
                    SyncLock MyMikroTik.NetworkLock
                        MyMikroTik.Send("/ip/dhcp-server/lease/print", False)
                        MyMikroTik.Send("=.proplist=mac-address,active-mac-address,dynamic", False)
                        MyMikroTik.Send("?=address=" & IP, False)
                        MyMikroTik.Send("?=active-address=" & IP, False)

                        ' In the RouterOS API query syntax, "?#|" ORs the two preceding
                        ' conditions, so a lease matches when either its address or its active
                        ' address equals IP.
                        MyMikroTik.Send("?#|", True)
                    End SyncLock
                    lstmacToFind = MyMikroTik.ReadToEnd(False, 0, False, False)
                    ' Each lease seen overwrites IsStaticMac, and the loop stops at the first
                    ' lease that yields a MAC. The flag therefore describes the lease the MAC came
                    ' from, or the last lease when none did.
                    For Each mtii In GetMTRI(lstmacToFind, Nothing)
                        'Добавляем в Usr адрес, статика отдельно
                        IsStaticMac = Not mtii.Dynamic
                        Dim foundMac As String = ""
                        foundMac = mtii.MAC_address
                        ' MAC_address is preferred. The MAC field is used only when MAC_address is
                        ' shorter than 5 characters and MAC is longer than 5.
                        If mtii.MAC.Length > 5 And foundMac.Length < 5 Then
                            foundMac = mtii.MAC
                        End If
                        MAC = foundMac
                        If MAC.Length > 0 Then Exit For
                    Next

                    ' A MAC from a static lease does not end the search: the ARP table is still
                    ' read and may overwrite it.
                    If IsStaticMac Or MAC.Length = 0 Then 'Через DHCP server не нашлось, ищем в ARP
                        Dim info As Generic.List(Of String)
                        ' Set back to False just before the connection is closed.
                        MyMikroTik.TemporaryNoWriteAPIlogs = True
                        SyncLock MyMikroTik.NetworkLock
                            MyMikroTik.Send("/ip/arp/print", False)
                            MyMikroTik.Send("=.proplist=mac-address,address,interface,.id", False)
                            MyMikroTik.Send("?=address=" & IP, True)
                        End SyncLock


                        info = MyMikroTik.ReadToEnd(False, 0, False, False)
                        Dim lst = GetMTRI(info, Nothing)
                        For Each ArpSearchrResult In lst
                            If ArpSearchrResult.MAC_address.Length > 0 Then
                                MAC = ArpSearchrResult.MAC_address
                            Else
                                MAC = ArpSearchrResult.MAC
                            End If
                            ' A static ARP row is deleted by its .id. Its address is saved first,
                            ' because the ping loop below rechecks that address when it differs
                            ' from IP.
                            If Not ArpSearchrResult.Dynamic Then  'найдена статик запись, меняем её
                                Dim IPMacInfo2 As Settings.IP_MAC_Info = Nothing
                                Dim oldAddress = ArpSearchrResult.address
                                Dim oldInterface = ArpSearchrResult.InterfaceName
                                Dim oldMAC = MAC
                                SyncLock MyMikroTik.NetworkLock
                                    MyMikroTik.Send("/ip/arp/remove", False)
                                    MyMikroTik.Send("=numbers=" & ArpSearchrResult.ID, True)
                                End SyncLock
                                ' The reply to the remove request is read and discarded.
                                MyMikroTik.ReadToEnd(False, 0, False, False)
                                'удаляем IDшник из абона в файле
                                For i1 = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim IP_MAC = Usr.Autorize.IP_MAC(i1)
                                    For i3 = IP_MAC.ARPrecordIDs.Count - 1 To 0 Step -1
                                        If IP_MAC.ARPrecordIDs(i3).TikName = MyConnection.GUID AndAlso IP_MAC.ARPrecordIDs(i3).ID = ArpSearchrResult.ID Then
                                            IP_MAC.ARPrecordIDs.RemoveAt(i3)
                                            IPMacInfo2 = IP_MAC
                                            Exit For
                                        End If
                                    Next
                                Next

                                ' Waits 3.333 s after the removal before the first probe.
                                Thread.Sleep(3333)
                                Dim SizePing As Integer
                                Dim infoPingOK As Boolean = False
                                Dim lstPing As Generic.List(Of String)

                                ' One 1024-byte ping, then a fresh ARP read for IP, or the old
                                ' address. If no row carries a MAC, one more attempt follows
                                ' after a 3.3 s pause, then the loop ends.
                                While True
                                    SizePing = 1024
                                    SyncLock MyMikroTik.NetworkLock
                                        MyMikroTik.Send("/ping", False)
                                        MyMikroTik.Send("=address=" & IP, False)
                                        MyMikroTik.Send("=size=" & SizePing, False)
                                        MyMikroTik.Send("=interval=0.11", False)
                                        MyMikroTik.Send("=count=1", True)
                                    End SyncLock
                                    lstPing = MyMikroTik.ReadToEnd(False, 0, False, False)
                                    SyncLock MyMikroTik.NetworkLock
                                        MyMikroTik.Send("/ip/arp/print", False)
                                        MyMikroTik.Send("=.proplist=mac-address,.id", False)
                                        MyMikroTik.Send("?=address=" & IP, True)
                                    End SyncLock
                                    ' Every returned row is examined, and a later row with a MAC
                                    ' overwrites an earlier one.
                                    lst = GetMTRI(MyMikroTik.ReadToEnd(False, 0, False, False), Nothing)
                                    For Each ArpSearchrResult2 In lst
                                        If ArpSearchrResult2.MAC_address.Length > 0 Then 'Наверняка Динамик запись
                                            MAC = ArpSearchrResult2.MAC_address
                                            infoPingOK = True
                                        ElseIf ArpSearchrResult2.MAC.Length > 0 Then 'Наверняка Статик запись
                                            MAC = ArpSearchrResult2.MAC
                                            infoPingOK = True
                                        End If
                                    Next

                                    ' The ARP query above filtered on IP, so the old address
                                    ' usually equals IP and this recheck is skipped.
                                    If oldAddress <> IP Then
                                        If Not infoPingOK Then 'Если старый адресс (до пинга) отличался, то проверить его
                                            Thread.Sleep(3333)
                                            SyncLock MyMikroTik.NetworkLock
                                                MyMikroTik.Send("/ip/arp/print", False)
                                                MyMikroTik.Send("=.proplist=mac-address,.id", False)
                                                MyMikroTik.Send("?=address=" & oldAddress, True)
                                            End SyncLock
                                            lst = GetMTRI(MyMikroTik.ReadToEnd(False, 0, False, False), Nothing)
                                            For Each ArpSearchrResultp In lst
                                                If ArpSearchrResultp.MAC_address.Length > 0 Then 'Наверняка Динамик запись
                                                    MAC = ArpSearchrResultp.MAC_address
                                                    infoPingOK = True
                                                ElseIf ArpSearchrResultp.MAC.Length > 0 Then 'Наверняка Статик запись
                                                    MAC = ArpSearchrResultp.MAC
                                                    infoPingOK = True
                                                End If
                                            Next
                                        End If
                                    End If
                                    If infoPingOK Then Exit While
                                    ' Forcing the flag true means the next pass always exits. For
                                    ' example, an empty first pass sleeps 3.3 s and retries, and
                                    ' the second pass ends the loop even if MAC is still empty.
                                    infoPingOK = True
                                    Thread.Sleep(3333)
                                End While
                            End If
                            ' Stops at the first ARP row that leaves a non-empty MAC.
                            If MAC.Length > 0 Then Exit For
                        Next

                        If MAC.Length = 0 Then 'Через ARP-лист тоже не нашлось, ищем в PPP
                            Dim lstPPP As Generic.List(Of String)
                            SyncLock MyMikroTik.NetworkLock
                                MyMikroTik.Send("/ppp/active/print", False)
                                MyMikroTik.Send("=.proplist=caller-id", False)
                                MyMikroTik.Send("?=address=" & IP, True)
                            End SyncLock
                            lstPPP = MyMikroTik.ReadToEnd(False, 0, False, False)
                            Dim o = GetMTRI(lstPPP, Nothing)
                            ' Only the first active PPP session is used.
                            If o.Count > 0 Then
                                Dim call_id As String = o(0).CallerID.Replace(":", "")
                                If call_id.Trim.Length = 12 Then
                                    Dim lng As Long = 0
                                    If Long.TryParse(call_id, Globalization.NumberStyles.HexNumber, Nothing, lng) Then
                                        MAC = o(0).CallerID
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                MyMikroTik.TemporaryNoWriteAPIlogs = False
                ' Only a connection that is still open is closed. A failed login has already
                ' closed it.
                If MyMikroTik.Connected Then MyMikroTik.Close()
            Else
                ' An IP that fails the format check is only logged, and no connection is made.
                WriteToLog("Bad addres: " & IP & NewLineConst & GetStackTrace(), False)
            End If
        Catch ex As Exception
            ' Any exception ends the lookup, and MAC keeps whatever value it held at that moment.
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
End Class
End Namespace
