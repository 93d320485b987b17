' Keeps a router's queue configuration in line with the billing data. Check_SFQ_and_PFIFO_types
' makes sure a fixed set of named queue types exists, sizing the PCQ and CAKE ones from summed WAN
' capacity and the count of active linked users. ManageQueueTree prunes queue-tree entries whose
' group is gone, then hands the pruned list to the tree-building routines; when the queue tree is
' off, it removes every tagged entry instead. Each router command is sent and then drained with
' ReadToEnd, and a lost connection ends the method at once. Tree removals are collected and sent
' together by ProcessDelayed at the very end.
Imports System.Collections.Concurrent
Imports System.Data.SqlTypes
Imports System.Net.Sockets

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Changes queue types in place while walking the parsed type list, and creates only the
    ''' missing ones after the walk, so each type is created or changed at most once per call. The
    ''' type list comes from QueueRAW_Global, and this method does not read it again from the
    ''' router. Any exception goes to ErrorToLog, and whatever steps came before it stay in effect.
    ''' </summary>
    Public Sub Check_SFQ_and_PFIFO_types(MyConnection As Settings.Connection, MyTik As MikroTik, tmp_UsersArray As List(Of User))
        Dim DelayedList As New List(Of System.Text.StringBuilder)
        Try
            ' These presence flags start False and are set only when a type with the exact name
            ' turns up in the loop; any flag still False afterwards triggers an add command for
            ' that type.
            Dim SFQ_IS_OK As Boolean
            Dim PCQ_UP_IS_OK As Boolean
            Dim PCQ_DOWN_IS_OK As Boolean
            Dim CAKE_UP_IS_OK As Boolean
            Dim CAKE_DOWN_IS_OK As Boolean
            Dim PFIFO_IS_OK As Boolean
            Dim PCQ_OK As Boolean
            Dim CAKE_IS_OK As Boolean
            Dim CODEL_IS_OK As Boolean

            'Перевіримо чи є такі типі черг:
            '/queue type print
            'Flags: X - default 
            '0  name="MikroBILL_SFQ" kind=sfq sfq-allot=1514 sfq-perturb=5 
            '1  name="MikroBILL_PCQ_UP" kind=pcq pcq-rate=50M pcq-limit=50 pcq-classifier=src-address pcq-total-limit=2000 pcq-burst-rate=0 pcq-burst-threshold=0 
            'pcq-burst-time=10s pcq-src-address-mask=32 pcq-dst-address-mask=32 pcq-src-address6-mask=128 pcq-dst-address6-mask=128 
            '2  name="MikroBILL_CAKE_UP" kind=cake cake-bandwidth=2G cake-diffserv=diffserv4 cake-flowmode=triple-isolate cake-nat=yes cake-wash=yes 
            'cake-overhead=0 cake-overhead-scheme="" cake-mpu=0 cake-ack-filter=disabled cake-rtt=100ms cake-split-gso=yes 
            '3  name="MikroBILL_PCQ_DOWN" kind=pcq pcq-rate=50M pcq-limit=50 pcq-classifier=dst-address pcq-total-limit=2000 pcq-burst-rate=0 
            'pcq-burst-threshold=0 pcq-burst-time=10s pcq-src-address-mask=32 pcq-dst-address-mask=32 pcq-src-address6-mask=128 
            'pcq-dst-address6-mask=128 
            '4  name="MikroBILL_CAKE_DOWN" kind=cake cake-bandwidth=2G cake-diffserv=diffserv4 cake-flowmode=triple-isolate cake-nat=no cake-wash=no 
            'cake-overhead=0 cake-overhead-scheme="" cake-mpu=0 cake-ack-filter=disabled cake-rtt=100ms cake-split-gso=yes 

            '5  name="default" kind=fifo pfifo-limit=50 
            '6  name="ethernet-default" kind=pcq pcq-rate=0 pcq-limit=50 pcq-classifier=src-address pcq-total-limit=2000 pcq-burst-rate=0 
            'pcq-burst-threshold=0 pcq-burst-time=10s pcq-src-address-mask=32 pcq-dst-address-mask=32 pcq-src-address6-mask=128 
            'pcq-dst-address6-mask=128 
            '7  name="wireless-default" kind=sfq sfq-allot=1514 sfq-perturb=5 
            '8  name="synchronous-default" kind=pcq pcq-rate=0 pcq-limit=50 pcq-classifier=src-address,dst-address pcq-total-limit=2000 
            'pcq-burst-rate=0 pcq-burst-threshold=0 pcq-burst-time=10s pcq-src-address-mask=32 pcq-dst-address-mask=32 
            'pcq-src-address6-mask=128 pcq-dst-address6-mask=128 
            Dim BytesForSeconds_RX As Long = 0
            ' Both totals are in the same units as CurTopRx/CurTopTx multiplied by
            ' MyParams.Kbit_Size, and they sum over all qualifying interfaces, so two WAN links
            ' add together.
            Dim BytesForSeconds_TX As Long = 0
            For i = 0 To MyConnection.InterfaceBallance.Count - 1
                ' Only interfaces that are WAN, alive and visible count, so a dead uplink shrinks
                ' every derived limit on the next run.
                If MyConnection.InterfaceBallance(i).IsWAN And MyConnection.InterfaceBallance(i).Alive And MyConnection.InterfaceBallance(i).IsVisible Then
                    ' An interface with no measured top rate (0) adds a fixed 100000000 instead,
                    ' so the totals are never zero while at least one WAN interface qualifies.
                    BytesForSeconds_RX += If(MyConnection.InterfaceBallance(i).CurTopRx = 0,
                        100000000L, MyConnection.InterfaceBallance(i).CurTopRx * MyParams.Kbit_Size)
                    BytesForSeconds_TX += If(MyConnection.InterfaceBallance(i).CurTopTx = 0,
                        100000000L, MyConnection.InterfaceBallance(i).CurTopTx * MyParams.Kbit_Size)
                End If
            Next
            Dim UsersInActiveStatusCount As Integer = 0
            ' Counts users whose billing status is on and who are linked to this router; nothing
            ' is removed, so the backward order has no effect on the count.
            For i As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                Dim tmpUser As User = tmp_UsersArray.Item(i)
                If tmpUser.Billing.StatusON Then
                    If tmpUser.Billing.LinkedToTik3(MyConnection, False) Then
                        UsersInActiveStatusCount += 1
                    End If
                End If
            Next

            ' Per-flow PCQ limits are 0.000055 of the capacity, with a floor of 500. Example: one
            ' interface with CurTopRx = 0 gives 100000000 × 0.000055 = 5500, while a total of
            ' 5000000 would give 275, which is raised to 500.
            Dim PCQ_DOWN_limit As Long = BytesForSeconds_RX * 0.000055
            Dim PCQ_UP_limit As Long = BytesForSeconds_TX * 0.000055
            If PCQ_DOWN_limit < 500 Then PCQ_DOWN_limit = 500
            If PCQ_UP_limit < 500 Then PCQ_UP_limit = 500
            ' The total queue size grows with the number of active users at 0.47 of a per-flow
            ' limit each. Example: PCQ_UP_limit 5500 with 10 users gives 25850.
            Dim PFIFO_limit As Long = PCQ_UP_limit * UsersInActiveStatusCount * 0.47
            Dim PFIFO_limit_down As Long = PCQ_DOWN_limit * UsersInActiveStatusCount * 0.47

            ' At least ten per-flow limits are kept, whatever the user count. In the example
            ' above, 25850 is raised to 55000, and with 0 active users the result is also 55000.
            If PFIFO_limit < PCQ_UP_limit * 10 Then PFIFO_limit = PCQ_UP_limit * 10
            If PFIFO_limit_down < PCQ_DOWN_limit * 10 Then PFIFO_limit_down = PCQ_DOWN_limit * 10

            ' This absolute floor of 1250 only matters if the ten-limit floor is lower, which the
            ' 500 floor above already prevents.
            If PFIFO_limit < 1250 Then PFIFO_limit = 1250
            If PFIFO_limit_down < 1250 Then PFIFO_limit_down = 1250

            ' Values are capped at UInt32.MaxValue so the numbers written into the API words fit a
            ' 32-bit unsigned field on the router.
            If PFIFO_limit > UInt32.MaxValue Then PFIFO_limit = UInt32.MaxValue
            If PFIFO_limit_down > UInt32.MaxValue Then PFIFO_limit_down = UInt32.MaxValue

            If PCQ_DOWN_limit > UInt32.MaxValue Then PCQ_DOWN_limit = UInt32.MaxValue
            If PCQ_UP_limit > UInt32.MaxValue Then PCQ_UP_limit = UInt32.MaxValue

            ' Every entry is checked against all of the names below. A name that appears twice is
            ' handled twice, and the second entry may be changed as well.
            For Each it In MTstackF.GetMTRI(QueueRAW_Global, Back_MT_Controller.Parent)
                ' For SFQ only the kind is enforced. If the type exists with another kind, only
                ' its kind is switched back, and its other settings are left alone.
                If it.Name = "MikroBILL_SFQ" Then
                    SFQ_IS_OK = True
                    If it.Kind <> "sfq" Then
                        Dim tmpList As New List(Of String)
                        tmpList.Add("/queue/type/set")
                        tmpList.Add("=numbers=" & it.ID)
                        tmpList.Add("=kind=sfq")
                        ' Send3 sends the word list as one command, and ReadToEnd drains the reply
                        ' before the next command goes out. Only the connection state is checked
                        ' afterwards, not the reply contents.
                        MyTik.Send3(tmpList)
                        Dim Ret = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                            Exit Sub
                        End If
                    End If
                End If
                ' Same kind-only repair as SFQ; the pfifo-limit of an existing type is never
                ' touched here.
                If it.Name = "MikroBILL_PFIFO" Then
                    PFIFO_IS_OK = True
                    If it.Kind <> "pfifo" Then
                        Dim tmpList As New List(Of String)
                        tmpList.Add("/queue/type/set")
                        tmpList.Add("=numbers=" & it.ID)
                        tmpList.Add("=kind=pfifo")
                        MyTik.Send3(tmpList)
                        Dim Ret = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                            Exit Sub
                        End If
                    End If
                End If
                ' The plain PCQ type is only looked for, never adjusted, so its settings are
                ' whatever it was created with.
                If it.Name = "MikroBILL_PCQ" Then
                    PCQ_OK = True
                End If
                If it.Name = "MikroBILL_PCQ_UP" Then
                    PCQ_UP_IS_OK = True
                    ' One percent of the router's current total limit, rounded to an Integer. When
                    ' the current total is below about 51, this rounds to 0, the division below
                    ' yields infinity, and the type is always rewritten.
                    Dim deltaPercent As Integer = it.PCQ_Total_Limit / 100
                    ' Relative drift of the router's total limit from the computed one, in
                    ' percent. Example: router 2000, computed 55000 gives 53000 / 20 = 2650, well
                    ' over 10.
                    Dim difference As Single = (Math.Abs(it.PCQ_Total_Limit - PFIFO_limit) / deltaPercent)
                    ' Rewrites on a wrong kind, a rate mismatch, a per-flow limit mismatch or a
                    ' total drift over 10%. The rate is compared against Int(TX × 0.0009), while
                    ' the value sent is TX × 0.9.
                    If it.Kind <> "pcq" Or it.PCQ_Rate <> Int(BytesForSeconds_TX * 0.0009) Or
                        it.PCQ_Limit <> PCQ_UP_limit Or difference > 10 Then
                        Dim tmpList As New List(Of String)
                        tmpList.Add("/queue/type/set")
                        tmpList.Add("=numbers=" & it.ID)
                        ' All four properties are sent in one set command, so a mismatch in any
                        ' one of them also rewrites the other three.
                        tmpList.Add("=pcq-limit=" & PCQ_UP_limit)
                        tmpList.Add("=pcq-total-limit=" & PFIFO_limit)
                        Dim tmp As Long = BytesForSeconds_TX * 0.9
                        If tmp > UInt32.MaxValue Then tmp = UInt32.MaxValue
                        tmpList.Add("=pcq-rate=" & tmp)
                        tmpList.Add("=kind=pcq")
                        MyTik.Send3(tmpList)
                        Dim Ret = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                            Exit Sub
                        End If
                    End If
                End If

                ' Mirror of the UP branch using the RX total and PFIFO_limit_down, with the same
                ' 10% tolerance on the total limit.
                If it.Name = "MikroBILL_PCQ_DOWN" Then
                    PCQ_DOWN_IS_OK = True
                    Dim deltaPercent As Integer = it.PCQ_Total_Limit / 100
                    Dim difference As Single = (Math.Abs(it.PCQ_Total_Limit - PFIFO_limit_down) / deltaPercent)
                    If it.Kind <> "pcq" Or it.PCQ_Rate <> Int(BytesForSeconds_RX * 0.0009) Or
                        it.PCQ_Limit <> PCQ_DOWN_limit Or difference > 10 Then
                        Dim tmpList As New List(Of String)
                        tmpList.Add("/queue/type/set")
                        tmpList.Add("=numbers=" & it.ID)
                        tmpList.Add("=pcq-limit=" & PCQ_DOWN_limit)
                        tmpList.Add("=pcq-total-limit=" & PFIFO_limit_down)
                        Dim tmp As Long = BytesForSeconds_RX * 0.9
                        If tmp > UInt32.MaxValue Then tmp = UInt32.MaxValue
                        tmpList.Add("=pcq-rate=" & tmp)
                        tmpList.Add("=kind=pcq")
                        MyTik.Send3(tmpList)
                        Dim Ret = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                            Exit Sub
                        End If
                    End If
                End If
                'cake
                If MyTik.Ver.Ver_INT >= 700 Then  'якщо микротик 7
                    ' These CAKE and CODEL checks run only on routers whose version is 700 or
                    ' higher. On older routers these flags stay False, but the matching add block
                    ' is gated the same way, so nothing is created there.
                    If it.Name = "MikroBILL_CAKE" Then
                        CAKE_IS_OK = True
                    End If
                    If it.Name = "MikroBILL_CODEL" Then
                        CODEL_IS_OK = True
                    End If
                    ' Only the kind and the bandwidth are enforced. The bandwidth is compared
                    ' against Int(TX × 0.0009) and rewritten as TX × 0.9, capped at
                    ' UInt32.MaxValue.
                    If it.Name = "MikroBILL_CAKE_UP" Then
                        CAKE_UP_IS_OK = True
                        If it.Kind <> "cake" Or it.CakeBandwidth <> Int(BytesForSeconds_TX * 0.0009) Then
                            Dim tmpList As New List(Of String)
                            tmpList.Add("/queue/type/set")
                            tmpList.Add("=numbers=" & it.ID)
                            Dim tmp As Long = BytesForSeconds_TX * 0.9
                            If tmp > UInt32.MaxValue Then tmp = UInt32.MaxValue
                            tmpList.Add("=cake-bandwidth=" & tmp)
                            tmpList.Add("=kind=cake")
                            MyTik.Send3(tmpList)
                            Dim Ret = MyTik.ReadToEnd
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                Exit Sub
                            End If
                        End If
                    End If
                    ' Download counterpart of CAKE_UP, driven by the RX total.
                    If it.Name = "MikroBILL_CAKE_DOWN" Then
                        CAKE_DOWN_IS_OK = True
                        If it.Kind <> "cake" Or it.CakeBandwidth <> Int(BytesForSeconds_RX * 0.0009) Then
                            Dim tmpList As New List(Of String)
                            tmpList.Add("/queue/type/set")
                            tmpList.Add("=numbers=" & it.ID)
                            Dim tmp As Long = BytesForSeconds_RX * 0.9
                            If tmp > UInt32.MaxValue Then tmp = UInt32.MaxValue
                            tmpList.Add("=cake-bandwidth=" & tmp)
                            tmpList.Add("=kind=cake")
                            MyTik.Send3(tmpList)
                            Dim Ret = MyTik.ReadToEnd
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next

            ' Missing types are added only after the whole list has been scanned, so a type is
            ' never added while a same-named one still remains to be seen.
            If MyTik.Ver.Ver_INT >= 700 Then  'якщо микротик 7
                ' Plain CAKE and CODEL are created with only a kind and a name, leaving every
                ' other setting at the router's defaults.
                If Not CAKE_IS_OK Then
                    Dim tmpList As New List(Of String)
                    tmpList.Add("/queue/type/add")
                    tmpList.Add("=kind=cake")
                    tmpList.Add("=name=MikroBILL_CAKE")
                    MyTik.Send3(tmpList)
                    Dim Ret = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Dim ddd = ""
                End If
                If Not CAKE_UP_IS_OK Then
                    Dim tmpList As New List(Of String)
                    tmpList.Add("/queue/type/add")
                    tmpList.Add("=kind=cake")
                    ' Unlike the set branch above, this bandwidth is not capped at UInt32.MaxValue
                    ' before it is sent.
                    Dim tmp As Long = BytesForSeconds_TX * 0.9
                    tmpList.Add("=cake-bandwidth=" & tmp)
                    tmpList.Add("=name=MikroBILL_CAKE_UP")
                    MyTik.Send3(tmpList)
                    Dim Ret = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Dim ddd = ""
                End If
                If Not CAKE_DOWN_IS_OK Then
                    Dim tmpList As New List(Of String)
                    tmpList.Add("/queue/type/add")
                    tmpList.Add("=kind=cake")
                    Dim tmp As Long = BytesForSeconds_RX * 0.9
                    tmpList.Add("=cake-bandwidth=" & tmp)
                    tmpList.Add("=name=MikroBILL_CAKE_DOWN")
                    MyTik.Send3(tmpList)
                    Dim Ret = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                End If
                ' If the connection drops during any add, the types after it in this order are not
                ' created until a later call.
                If Not CODEL_IS_OK Then
                    Dim tmpList As New List(Of String)
                    tmpList.Add("/queue/type/add")
                    tmpList.Add("=kind=codel")
                    tmpList.Add("=name=MikroBILL_CODEL")
                    MyTik.Send3(tmpList)
                    Dim Ret = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Dim ddd = ""
                End If
            End If

            ' The non-CAKE types are added on every router version, in the order SFQ, PCQ, PCQ_UP,
            ' PCQ_DOWN, PFIFO.
            If Not SFQ_IS_OK Then
                Dim tmpList As New List(Of String)
                tmpList.Add("/queue/type/add")
                tmpList.Add("=kind=sfq")
                tmpList.Add("=name=MikroBILL_SFQ")
                MyTik.Send3(tmpList)
                Dim Ret = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Exit Sub
                End If
            End If
            ' The shared PCQ type classifies by source address and carries no rate or limits.
            If Not PCQ_OK Then
                Dim tmpList As New List(Of String)
                tmpList.Add("/queue/type/add")
                tmpList.Add("=kind=pcq")
                tmpList.Add("=pcq-classifier=src-address")
                tmpList.Add("=name=MikroBILL_PCQ")
                MyTik.Send3(tmpList)
                Dim Ret = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Exit Sub
                End If
                Dim ddd = ""
            End If
            ' Upload PCQ classifies by source address and downloads by destination, and each gets
            ' the rate and limits computed above for its direction.
            If Not PCQ_UP_IS_OK Then
                Dim tmpList As New List(Of String)
                tmpList.Add("/queue/type/add")
                tmpList.Add("=kind=pcq")
                tmpList.Add("=pcq-classifier=src-address")
                Dim tmp1 As Long = BytesForSeconds_TX * 0.9
                If tmp1 > UInt32.MaxValue Then tmp1 = UInt32.MaxValue
                tmpList.Add("=pcq-rate=" & tmp1)
                tmpList.Add("=pcq-limit=" & PCQ_UP_limit)
                tmpList.Add("=pcq-total-limit=" & PFIFO_limit)

                tmpList.Add("=name=MikroBILL_PCQ_UP")
                MyTik.Send3(tmpList)
                Dim Ret = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Exit Sub
                End If
                Dim ddd = ""
            End If
            If Not PCQ_DOWN_IS_OK Then
                Dim tmpList As New List(Of String)
                tmpList.Add("/queue/type/add")
                tmpList.Add("=kind=pcq")
                tmpList.Add("=pcq-classifier=dst-address")
                Dim tmp2 As Long = BytesForSeconds_RX * 0.9
                If tmp2 > UInt32.MaxValue Then tmp2 = UInt32.MaxValue
                tmpList.Add("=pcq-rate=" & tmp2)
                tmpList.Add("=pcq-limit=" & PCQ_DOWN_limit)
                tmpList.Add("=pcq-total-limit=" & PFIFO_limit_down)
                tmpList.Add("=name=MikroBILL_PCQ_DOWN")
                MyTik.Send3(tmpList)
                Dim Ret = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Exit Sub
                End If
            End If
            ' PFIFO is created with a fixed limit of 500 that does not depend on the computed
            ' limits.
            If Not PFIFO_IS_OK Then
                Dim tmpList As New List(Of String)
                tmpList.Add("/queue/type/add")
                tmpList.Add("=kind=pfifo")
                tmpList.Add("=pfifo-limit=500")
                tmpList.Add("=name=MikroBILL_PFIFO")

                MyTik.Send3(tmpList)
                Dim Ret = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds removal commands into DelayedList rather than sending them at once, and sends them
    ''' all through ProcessDelayed at the end, after any creation or update done by the called
    ''' routines. An early exit on connection loss skips ProcessDelayed, so the collected removals
    ''' are dropped.
    ''' </summary>
    Public Sub ManageQueueTree(Tarifs As List(Of Settings.TarifInfo), Groups As List(Of Settings.GroupInfo), MyTik As MikroTik, MyConnection As Settings.Connection)
        Dim DelayedList As New List(Of System.Text.StringBuilder)

        ' The enabled path prunes and rebuilds the tree, while the disabled path only deletes
        ' entries tagged in their comment.
        If MyConnection.UseQueueTree Then
            ' API logging is switched off just for the print command, so the full tree listing is
            ' not written to the API log.
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/queue/tree/print", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim QueueRAW = MyTik.ReadToEnd
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                Exit Sub
            End If
            ' This parsed list is the working picture of the router's tree: entries removed below
            ' are dropped from it too, so the later build steps do not see them as existing.
            Dim QueueRAW_Parsed As List(Of MTRI) = MTstackF.GetMTRI(QueueRAW, Back_MT_Controller.Parent)
            Try
                Dim CurrentDate = Now
                'Видаляємо зайві черги
                For i = QueueRAW_Parsed.Count - 1 To 0 Step -1

                    ' The loop walks backwards so RemoveAt(i) does not shift entries that are
                    ' still to be visited. This first case covers direct children of
                    ' MikroBILL_Global other than the Upload and Download roots.
                    If QueueRAW_Parsed(i).Parent = "MikroBILL_Global" And
                        QueueRAW_Parsed(i).Name <> "MikroBILL_Upload" And
                            QueueRAW_Parsed(i).Name <> "MikroBILL_Download" Then
                        Dim newqueuename As String = ""
                        ' The group name comes from stripping the prefix and the direction suffix.
                        ' Example: MikroBILL_Gold_Download gives Gold.
                        newqueuename = QueueRAW_Parsed(i).Name.Replace("MikroBILL_", "")
                        newqueuename = newqueuename.Replace("_Download", "")
                        newqueuename = newqueuename.Replace("_Upload", "")
                        ' An entry is removed when no group with that name is found. NullGroup is
                        ' never removed, since it has no entry in the group list but is still
                        ' built below.
                        If IsNothing(FindIndexCore.FindGroupIndex(newqueuename)) And newqueuename <> "NullGroup" Then
                            Dim StrBuildCommand As New System.Text.StringBuilder
                            StrBuildCommand.Append(ReturnWithLen("/queue/tree/remove"))
                            ' The command is stored as two encoded API words plus a trailing
                            ' Chr(0) that ends the API sentence, ready for ProcessDelayed to send
                            ' as-is.
                            StrBuildCommand.Append(ReturnWithLen("=numbers=" & QueueRAW_Parsed(i).ID) & Chr(0))
                            DelayedList.Add(StrBuildCommand)
                            QueueRAW_Parsed.RemoveAt(i)
                        End If
                    Else
                        ' The second case covers deeper entries that do not hang off Upload or
                        ' Download. Here the group is taken from the Parent, so a child whose
                        ' parent group is gone is removed.
                        If QueueRAW_Parsed(i).Name <> "MikroBILL_Global" And
                            QueueRAW_Parsed(i).Name <> "MikroBILL_Upload" And
                            QueueRAW_Parsed(i).Name <> "MikroBILL_Download" And
                            QueueRAW_Parsed(i).Parent <> "MikroBILL_Upload" And
                            QueueRAW_Parsed(i).Parent <> "MikroBILL_Download" Then
                            Dim newqueuename As String = ""
                            newqueuename = QueueRAW_Parsed(i).Parent.Replace("MikroBILL_", "")
                            newqueuename = newqueuename.Replace("_Download", "")
                            newqueuename = newqueuename.Replace("_Upload", "")
                            If newqueuename <> "NullGroup" Then
                                If IsNothing(FindIndexCore.FindGroupIndex(newqueuename)) Then
                                    Dim StrBuildCommand As New System.Text.StringBuilder
                                    StrBuildCommand.Append(ReturnWithLen("/queue/tree/remove"))
                                    StrBuildCommand.Append(ReturnWithLen("=numbers=" & QueueRAW_Parsed(i).ID) & Chr(0))
                                    DelayedList.Add(StrBuildCommand)
                                    QueueRAW_Parsed.RemoveAt(i)
                                End If
                            End If
                        Else
                            ' The third case covers children of Upload or Download with no packet
                            ' mark, judged by their own name. Marked children are never removed by
                            ' this loop.
                            If (QueueRAW_Parsed(i).Parent = "MikroBILL_Upload" Or
                                QueueRAW_Parsed(i).Parent = "MikroBILL_Download") And
                                String.IsNullOrEmpty(QueueRAW_Parsed(i).PacketMark) Then

                                Dim newqueuename As String = ""
                                newqueuename = QueueRAW_Parsed(i).Name.Replace("MikroBILL_", "")
                                newqueuename = newqueuename.Replace("_Download", "")
                                newqueuename = newqueuename.Replace("_Upload", "")
                                If newqueuename <> "NullGroup" Then
                                    If IsNothing(FindIndexCore.FindGroupIndex(newqueuename)) Then
                                        Dim StrBuildCommand As New System.Text.StringBuilder
                                        StrBuildCommand.Append(ReturnWithLen("/queue/tree/remove"))
                                        StrBuildCommand.Append(ReturnWithLen("=numbers=" & QueueRAW_Parsed(i).ID) & Chr(0))
                                        DelayedList.Add(StrBuildCommand)
                                        QueueRAW_Parsed.RemoveAt(i)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                Dim LogStr As String
                'Ініціалізуємо загальні черги
                BG_Worker.CalculateLimits()
                ' The tree is built in a fixed order: the common root first, then NullGroup, then
                ' each group in list order. Each group's name is handed on as the
                ' MikroBILL_-prefixed parent name.
                InitQueueTree(QueueRAW_Parsed, MyConnection, Tarifs, Groups, MyTik)
                ManageQueueTreeGroups(MyTik, MyConnection, NullGroup, QueueRAW_Parsed, Tarifs, Groups)
                MakeQueueTree(Tarifs, Groups, MyTik, MyConnection, QueueRAW_Parsed, "MikroBILL_NullGroup", NullGroup)
                For Each it In Groups
                    ManageQueueTreeGroups(MyTik, MyConnection, it, QueueRAW_Parsed, Tarifs, Groups)
                    MakeQueueTree(Tarifs, Groups, MyTik, MyConnection, QueueRAW_Parsed, "MikroBILL_" & it.Name, it)
                Next
                LogStr = ""
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Else
            Try
                ' With the queue tree off, every entry whose comment starts with MikroBILL is
                ' removed, whatever its name or parent.
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/queue/tree/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim QueueRAW = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Exit Sub
                End If
                Dim QueueRAW_Parsed As List(Of MTRI) = MTstackF.GetMTRI(QueueRAW, Back_MT_Controller.Parent)
                For Each it In QueueRAW_Parsed
                    ' Entries are not dropped from the parsed list here, because the list is not
                    ' used after this loop.
                    If it.Comment.StartsWith("MikroBILL") Then
                        Dim StrBuildCommand As New System.Text.StringBuilder
                        StrBuildCommand.Append(ReturnWithLen("/queue/tree/remove"))
                        StrBuildCommand.Append(ReturnWithLen("=numbers=" & it.ID) & Chr(0))
                        DelayedList.Add(StrBuildCommand)
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If

        ' Runs after both branches, including after a caught exception, so any removals collected
        ' before the failure are still sent.
        ProcessDelayed(DelayedList)
    End Sub

End Class
End Namespace
