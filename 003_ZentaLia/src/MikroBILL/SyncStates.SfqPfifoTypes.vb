' Keeps the router's traffic-shaping setup in line with the billing data over the API.
' Check_SFQ_and_PFIFO_types derives shaping rates from the live WAN interfaces and the number of
' active users. It walks the router's queue types once to correct any MikroBILL_ entry whose kind
' or limits have drifted, then adds each expected type it did not see; CAKE and CODEL types are
' handled only when Ver_INT is 700 or more. ManageQueueTree reads the queue tree and either prunes
' entries tied to groups that no longer exist and rebuilds the tree per group, or, when
' UseQueueTree is off, drops every entry whose comment starts with MikroBILL; its removals are
' queued and sent together by ProcessDelayed at the end. Each API request is followed by ReadToEnd
' and a Connected check, and a lost connection ends the method at once, skipping all remaining
' steps.
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Work runs in two passes. The loop over existing types only repairs entries and records which
    ''' names it saw in the Has flags. The blocks after it add only the names whose flag stayed
    ''' False, so one call never both sets and adds the same type. Types are matched by exact name,
    ''' so a renamed type on the router counts as missing and a new one is added.
    ''' </summary>
    Public Sub Check_SFQ_and_PFIFO_types(MyConnection As Connection, MyTik As MikroTik, tmp_UsersArray As List(Of User))
        Dim ScriptsArray As New List(Of System.Text.StringBuilder)
        Dim HasSFQ_Calculated As Boolean
        Dim HasCODEL As Boolean
        Dim HasCAKE_Calculated As Boolean
        Dim HasCAKE_Common_Calculated As Boolean
        Dim HasCAKE_Common_Kostil As Boolean
        Dim HasPCQ As Boolean
        Dim HasPCQ_UP As Boolean
        Dim HasPCQ_DOWN As Boolean
        Dim HasPFIFO As Boolean

        ' Any exception is caught at the end and logged with ErrorToLog. A failure part way
        ' through leaves earlier set/add commands applied and skips the rest.
        Try
            Dim CakeRateDown As Long = 0
            Dim CakeRateUp As Long = 0
            ' Sums capacity over WAN interfaces that are both Alive and IsVisible. An interface
            ' reporting a CurTopRx or CurTopTx of 0 counts as 100000000 instead of being scaled by
            ' Kbit_Size. With no qualifying interface, both sums stay 0.
            For i = 0 To MyConnection.InterfaceBallance.Count - 1
                If MyConnection.InterfaceBallance(i).IsWAN And MyConnection.InterfaceBallance(i).Alive And MyConnection.InterfaceBallance(i).IsVisible Then
                    CakeRateDown += If(MyConnection.InterfaceBallance(i).CurTopRx = 0, 100000000, MyConnection.InterfaceBallance(i).CurTopRx * MyParams.Kbit_Size)
                    CakeRateUp += If(MyConnection.InterfaceBallance(i).CurTopTx = 0, 100000000, MyConnection.InterfaceBallance(i).CurTopTx * MyParams.Kbit_Size)
                End If
            Next

            ' Counts users with Billing.StatusON for which LinkedToTik3(MyConnection, False) is
            ' true; this count only scales the PCQ total limits below. The loop runs backward but
            ' removes nothing.
            Dim UserCount As Integer = 0
            For i = tmp_UsersArray.Count - 1 To 0 Step -1
                Dim tmp_User = tmp_UsersArray.Item(i)
                If tmp_User.Billing.StatusON Then
                    If tmp_User.Billing.LinkedToTik3(MyConnection, False) Then
                        UserCount += 1
                    End If
                End If
            Next

            ' Assigning the Double product to a Long rounds it to a whole number. Example: one WAN
            ' link with CurTopRx 0 gives CakeRateDown 100000000, and 100000000 * 0.000055 gives
            ' 5500.
            Dim CalculatedCakeRateDown As Long = CakeRateDown * 0.000055
            Dim CalculatedCakeRateUp As Long = CakeRateUp * 0.000055

            ' The floor of 500 keeps the per-stream PCQ limit above zero even when no WAN
            ' interface qualified and the sums are 0.
            If CalculatedCakeRateDown < 500 Then CalculatedCakeRateDown = 500
            If CalculatedCakeRateUp < 500 Then CalculatedCakeRateUp = 500

            ' The total limit is 0.47 of the per-stream limit per counted user, raised to at least
            ' ten times the per-stream limit. Example: 5500 with 20 users gives 51700, which is
            ' below 55000, so 55000 is used; with 30 users, 77550 is kept.
            Dim PCQ_TotalLimit_for_ReducedUpload As Long = CalculatedCakeRateUp * UserCount * 0.47
            Dim PCQ_TotalLimit_for_ReducedDownload As Long = CalculatedCakeRateDown * UserCount * 0.47
            If PCQ_TotalLimit_for_ReducedUpload < CalculatedCakeRateUp * 10 Then PCQ_TotalLimit_for_ReducedUpload = CalculatedCakeRateUp * 10
            If PCQ_TotalLimit_for_ReducedDownload < CalculatedCakeRateDown * 10 Then PCQ_TotalLimit_for_ReducedDownload = CalculatedCakeRateDown * 10

            ' Final bounds are at least 1250 and at most 4294967295, the unsigned 32-bit maximum.
            ' They are applied after the user-based and tenfold rules.
            If PCQ_TotalLimit_for_ReducedUpload < 1250 Then PCQ_TotalLimit_for_ReducedUpload = 1250 '1.3 MB - min total limit
            If PCQ_TotalLimit_for_ReducedDownload < 1250 Then PCQ_TotalLimit_for_ReducedDownload = 1250 '1.3 MB - min total limit
            If PCQ_TotalLimit_for_ReducedUpload > 4294967295 Then PCQ_TotalLimit_for_ReducedUpload = 4294967295
            If PCQ_TotalLimit_for_ReducedDownload > 4294967295 Then PCQ_TotalLimit_for_ReducedDownload = 4294967295

            ' The per-stream limits get the same 32-bit cap, but only after the total limits above
            ' were computed from the uncapped values.
            If CalculatedCakeRateDown > 4294967295 Then CalculatedCakeRateDown = 4294967295
            If CalculatedCakeRateUp > 4294967295 Then CalculatedCakeRateUp = 4294967295

            ' Single pass over the parsed queue types. Each MikroBILL_ name sets its Has flag, and
            ' a mismatching entry is rewritten in place with /queue/type/set, addressed by its ID.
            For Each queueI In MTstackF.GetMTRI(QueueRAW_Global, Back_MT_Controller.Parent) 'Mod 2.0.5.0
                If queueI.Name = "MikroBILL_SFQ" Then
                    HasSFQ_Calculated = True
                    ' Only the kind is forced here; other settings on an existing SFQ entry stay
                    ' as the router has them.
                    If queueI.Kind <> "sfq" Then
                        Dim ScriptToExecute As New List(Of String)
                        ScriptToExecute.Add("/queue/type/set")
                        ScriptToExecute.Add("=numbers=" & queueI.ID)
                        ScriptToExecute.Add("=kind=sfq")
                        MyTik.Send3(ScriptToExecute)
                        ' The reply is drained before the next command. Only the Connected state
                        ' afterwards decides whether the method continues.
                        Dim Rez = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                            Exit Sub
                        End If
                    End If
                End If

                If queueI.Name = "MikroBILL_PFIFO" Then
                    HasPFIFO = True
                    If queueI.Kind <> "pfifo" Then
                        Dim ScriptToExecute As New List(Of String)
                        ScriptToExecute.Add("/queue/type/set")
                        ScriptToExecute.Add("=numbers=" & queueI.ID)
                        ScriptToExecute.Add("=kind=pfifo")
                        MyTik.Send3(ScriptToExecute)
                        Dim Rez = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                            Exit Sub
                        End If
                    End If
                End If

                ' The plain PCQ type is only recorded, never corrected, so an existing
                ' MikroBILL_PCQ keeps whatever kind and classifier it has.
                If queueI.Name = "MikroBILL_PCQ" Then
                    HasPCQ = True
                End If

                If queueI.Name = "MikroBILL_PCQ_UP" Then
                    HasPCQ_UP = True
                    ' StepLimit is 1% of the router's current total limit, so CoefLimit measures
                    ' the drift in percent. Example: a router value of 10000 against a computed
                    ' 12000 gives a step of 100 and a drift of 20, above 10, so the entry is
                    ' rewritten; a computed 10800 gives 8 and leaves it.
                    Dim StepLimit As Integer = queueI.PCQ_Total_Limit / 100
                    Dim CoefLimit As Single = Math.Abs(queueI.PCQ_Total_Limit - PCQ_TotalLimit_for_ReducedUpload) / StepLimit

                    ' A rewrite happens when any of four checks fails: the kind is not pcq,
                    ' PCQ_Rate differs from Int(CakeRateUp * 0.0009), PCQ_Limit differs from the
                    ' per-stream limit, or the total-limit drift is above 10. The set then always
                    ' sends all four values together.
                    If queueI.Kind <> "pcq" Or queueI.PCQ_Rate <> Int(CakeRateUp * 0.0009) Or queueI.PCQ_Limit <> CalculatedCakeRateUp Or CoefLimit > 10 Then 'PCQ rate 0.9 of Cake rate
                        Dim ScriptToExecute As New List(Of String)
                        ScriptToExecute.Add("/queue/type/set")
                        ScriptToExecute.Add("=numbers=" & queueI.ID)
                        ScriptToExecute.Add("=pcq-limit=" & CalculatedCakeRateUp)
                        ScriptToExecute.Add("=pcq-total-limit=" & PCQ_TotalLimit_for_ReducedUpload)
                        ' The rate sent is 0.9 of the summed WAN upload, capped at 4294967295; for
                        ' 100000000 this is 90000000.
                        Dim CakeRateUp_07 As Long = CakeRateUp * 0.9
                        If CakeRateUp_07 > 4294967295 Then CakeRateUp_07 = 4294967295
                        ScriptToExecute.Add("=pcq-rate=" & CakeRateUp_07)
                        ScriptToExecute.Add("=kind=pcq")
                        MyTik.Send3(ScriptToExecute)
                        Dim Rez = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                            Exit Sub
                        End If
                    End If
                End If

                ' Mirrors the upload branch using the download sums. Between the two types, only
                ' the classifier chosen at creation differs.
                If queueI.Name = "MikroBILL_PCQ_DOWN" Then
                    HasPCQ_DOWN = True
                    Dim StepLimit As Integer = queueI.PCQ_Total_Limit / 100
                    Dim CoefLimit As Single = Math.Abs(queueI.PCQ_Total_Limit - PCQ_TotalLimit_for_ReducedDownload) / StepLimit

                    If queueI.Kind <> "pcq" Or queueI.PCQ_Rate <> Int(CakeRateDown * 0.0009) Or queueI.PCQ_Limit <> CalculatedCakeRateDown Or CoefLimit > 10 Then 'PCQ rate 0.9 of Cake rate
                        Dim ScriptToExecute As New List(Of String)
                        ScriptToExecute.Add("/queue/type/set")
                        ScriptToExecute.Add("=numbers=" & queueI.ID)
                        ScriptToExecute.Add("=pcq-limit=" & CalculatedCakeRateDown)
                        ScriptToExecute.Add("=pcq-total-limit=" & PCQ_TotalLimit_for_ReducedDownload)
                        Dim CakeRateDown_07 As Long = CakeRateDown * 0.9
                        If CakeRateDown_07 > 4294967295 Then CakeRateDown_07 = 4294967295
                        ScriptToExecute.Add("=pcq-rate=" & CakeRateDown_07)
                        ScriptToExecute.Add("=kind=pcq")
                        MyTik.Send3(ScriptToExecute)
                        Dim Rez = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                            Exit Sub
                        End If
                    End If
                End If

                ' CAKE and CODEL names are recognized only when Ver_INT is 700 or more. On older
                ' routers their flags stay False, and the add blocks below are skipped by the same
                ' version check.
                If MyTik.Ver.Ver_INT >= 700 Then
                    ' MikroBILL_CAKE and MikroBILL_CODEL are only detected, never corrected.
                    If queueI.Name = "MikroBILL_CAKE" Then
                        HasCAKE_Calculated = True
                    End If


                    If queueI.Name = "MikroBILL_CODEL" Then
                        HasCODEL = True
                    End If

                    ' The flag names do not follow the queue names: HasCAKE_Common_Calculated
                    ' tracks MikroBILL_CAKE_UP and HasCAKE_Common_Kostil tracks
                    ' MikroBILL_CAKE_DOWN. Bandwidth is compared with Int(CakeRateUp * 0.0009)
                    ' and, when rewritten, set to 0.9 of CakeRateUp capped at 4294967295.
                    If queueI.Name = "MikroBILL_CAKE_UP" Then
                        HasCAKE_Common_Calculated = True
                        If queueI.Kind <> "cake" Or queueI.CakeBandwidth <> Int(CakeRateUp * 0.0009) Then
                            Dim ScriptToExecute As New List(Of String)
                            ScriptToExecute.Add("/queue/type/set")
                            ScriptToExecute.Add("=numbers=" & queueI.ID)
                            Dim CakeRateUp_07 As Long = CakeRateUp * 0.9
                            If CakeRateUp_07 > 4294967295 Then CakeRateUp_07 = 4294967295
                            ScriptToExecute.Add("=cake-bandwidth=" & CakeRateUp_07)
                            ScriptToExecute.Add("=kind=cake")
                            MyTik.Send3(ScriptToExecute)
                            Dim Rez = MyTik.ReadToEnd
                            If Not MyTik.Connected Then
                                WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                                Exit Sub
                            End If
                        End If
                    End If

                    ' Same check as for CAKE_UP, made against the download sum.
                    If queueI.Name = "MikroBILL_CAKE_DOWN" Then
                        HasCAKE_Common_Kostil = True
                        If queueI.Kind <> "cake" Or queueI.CakeBandwidth <> Int(CakeRateDown * 0.0009) Then
                            Dim ScriptToExecute As New List(Of String)
                            ScriptToExecute.Add("/queue/type/set")
                            ScriptToExecute.Add("=numbers=" & queueI.ID)
                            Dim CakeRateDown_07 As Long = CakeRateDown * 0.9
                            If CakeRateDown_07 > 4294967295 Then CakeRateDown_07 = 4294967295
                            ScriptToExecute.Add("=cake-bandwidth=" & CakeRateDown_07)
                            ScriptToExecute.Add("=kind=cake")
                            MyTik.Send3(ScriptToExecute)
                            Dim Rez = MyTik.ReadToEnd
                            If Not MyTik.Connected Then
                                WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next

            ' Missing types are added only after the scan has finished, so each is created at most
            ' once per call.
            If MyTik.Ver.Ver_INT >= 700 Then
                If Not HasCAKE_Calculated Then
                    Dim ScriptToExecute As New List(Of String)
                    ScriptToExecute.Add("/queue/type/add")
                    ScriptToExecute.Add("=kind=cake")
                    ScriptToExecute.Add("=name=MikroBILL_CAKE")
                    MyTik.Send3(ScriptToExecute)
                    Dim Rez = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                        Exit Sub
                    End If
                    Dim RezStr As String = ""
                End If

                If Not HasCAKE_Common_Calculated Then
                    Dim ScriptToExecute As New List(Of String)
                    ScriptToExecute.Add("/queue/type/add")
                    ScriptToExecute.Add("=kind=cake")
                    ' The bandwidth is 0.9 of the summed WAN upload, written as the text of the
                    ' product.
                    ScriptToExecute.Add("=cake-bandwidth=" & CakeRateUp * 0.9)
                    ScriptToExecute.Add("=name=MikroBILL_CAKE_UP")
                    MyTik.Send3(ScriptToExecute)
                    Dim Rez = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                        Exit Sub
                    End If
                    Dim RezStr As String = ""
                End If

                If Not HasCAKE_Common_Kostil Then
                    Dim ScriptToExecute As New List(Of String)
                    ScriptToExecute.Add("/queue/type/add")
                    ScriptToExecute.Add("=kind=cake")
                    ScriptToExecute.Add("=cake-bandwidth=" & CakeRateDown * 0.9)
                    ScriptToExecute.Add("=name=MikroBILL_CAKE_DOWN")
                    MyTik.Send3(ScriptToExecute)
                    Dim Rez = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                        Exit Sub
                    End If
                End If

                If Not HasCODEL Then
                    Dim ScriptToExecute As New List(Of String)
                    ScriptToExecute.Add("/queue/type/add")
                    ScriptToExecute.Add("=kind=codel")
                    ScriptToExecute.Add("=name=MikroBILL_CODEL")
                    MyTik.Send3(ScriptToExecute)
                    Dim Rez = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                        Exit Sub
                    End If
                    Dim RezStr As String = ""
                End If
            End If

            ' SFQ, PCQ and PFIFO types are added whatever the router version.
            If Not HasSFQ_Calculated Then
                Dim ScriptToExecute As New List(Of String)
                ScriptToExecute.Add("/queue/type/add")
                ScriptToExecute.Add("=kind=sfq")
                ScriptToExecute.Add("=name=MikroBILL_SFQ")
                MyTik.Send3(ScriptToExecute)
                Dim Rez = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                    Exit Sub
                End If
            End If

            If Not HasPCQ Then
                Dim ScriptToExecute As New List(Of String)
                ScriptToExecute.Add("/queue/type/add")
                ScriptToExecute.Add("=kind=pcq")
                ' MikroBILL_PCQ classifies by source address and is given no rate or limits,
                ' unlike the UP and DOWN types.
                ScriptToExecute.Add("=pcq-classifier=src-address")
                ScriptToExecute.Add("=name=MikroBILL_PCQ")
                MyTik.Send3(ScriptToExecute)
                Dim Rez = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                    Exit Sub
                End If
                Dim RezStr As String = ""
            End If

            If Not HasPCQ_UP Then
                Dim ScriptToExecute As New List(Of String)
                ScriptToExecute.Add("/queue/type/add")
                ScriptToExecute.Add("=kind=pcq")
                ' Upload PCQ splits streams by src-address and download PCQ by dst-address. Both
                ' are created with the same rate, per-stream limit and total limit that the repair
                ' branch writes.
                ScriptToExecute.Add("=pcq-classifier=src-address")
                Dim CakeRateUp_07 As Long = CakeRateUp * 0.9
                If CakeRateUp_07 > 4294967295 Then CakeRateUp_07 = 4294967295
                ScriptToExecute.Add("=pcq-rate=" & CakeRateUp_07)
                ScriptToExecute.Add("=pcq-limit=" & CalculatedCakeRateUp)
                ScriptToExecute.Add("=pcq-total-limit=" & PCQ_TotalLimit_for_ReducedUpload)
                ScriptToExecute.Add("=name=MikroBILL_PCQ_UP")
                MyTik.Send3(ScriptToExecute)
                Dim Rez = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                    Exit Sub
                End If
                Dim RezStr As String = ""
            End If

            If Not HasPCQ_DOWN Then
                Dim ScriptToExecute As New List(Of String)
                ScriptToExecute.Add("/queue/type/add")
                ScriptToExecute.Add("=kind=pcq")
                ScriptToExecute.Add("=pcq-classifier=dst-address")
                Dim CakeRateDown_0_9 As Long = CakeRateDown * 0.9
                If CakeRateDown_0_9 > 4294967295 Then CakeRateDown_0_9 = 4294967295
                ScriptToExecute.Add("=pcq-rate=" & CakeRateDown_0_9)
                ScriptToExecute.Add("=pcq-limit=" & CalculatedCakeRateDown)
                ScriptToExecute.Add("=pcq-total-limit=" & PCQ_TotalLimit_for_ReducedDownload)
                ScriptToExecute.Add("=name=MikroBILL_PCQ_DOWN")
                MyTik.Send3(ScriptToExecute)
                Dim Rez = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                    Exit Sub
                End If
            End If

            If Not HasPFIFO Then
                Dim ScriptToExecute As New List(Of String)
                ScriptToExecute.Add("/queue/type/add")
                ScriptToExecute.Add("=kind=pfifo")
                ' PFIFO is created with a fixed limit of 500 packets; the repair branch above
                ' resets only its kind, not this limit.
                ScriptToExecute.Add("=pfifo-limit=500")
                ScriptToExecute.Add("=name=MikroBILL_PFIFO")

                MyTik.Send3(ScriptToExecute)
                Dim Rez = MyTik.ReadToEnd
                If Not MyTik.Connected Then
                    WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    'Выставляем QueueTree на микрот
    'DelayedScripts - собираем скрипты в лист DelayedScripts и отправляем на мкрот после перешета на новый баланс   
    Public Sub ManageQueueTree(Tarifs As List(Of TarifInfo), Groups As List(Of GroupInfo), MyTik As MikroTik, ByVal MyConnection As Connection)
        ' Removal commands collect here as pre-encoded API sentences and are sent once by
        ' ProcessDelayed after the queue-tree work. This happens in both branches, even after a
        ' caught exception; only the lost-connection exits skip it.
        Dim ScriptsArray As New List(Of System.Text.StringBuilder)

        If MyConnection.UseQueueTree Then
            Dim tmp_QueueTreeRAW As List(Of String)
            Dim tmp_queueTree As List(Of MTRI)
            ' API logging is muted only around the print request, so the full tree dump is not
            ' written to the API log; the flag is restored before the reply is read.
            MyTik.TemporaryNoWriteAPIlogs = True
            Dim GlobalLock As Object = MyTik.NetworkLock
            ' Only the send is held under the router's NetworkLock; ReadToEnd runs after the lock
            ' is released.
            SyncLock GlobalLock
                MyTik.Send("/queue/tree/print", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False
            tmp_QueueTreeRAW = MyTik.ReadToEnd()
            If Not MyTik.Connected Then
                WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                Exit Sub
            End If
            ' tmp_queueTree is the working copy later passed to InitQueueTree,
            ' ManageQueueTreeGroups and MakeQueueTree. Entries pruned from it here are therefore
            ' treated as absent by those calls.
            tmp_queueTree = MTstackF.GetMTRI(tmp_QueueTreeRAW, Back_MT_Controller.Parent)

            '_____________________________________________________________________
            Try
                'удаляем все старые очереди, чтобы не стояли хвосты, если баланс недоступен
                Dim CleanupStartTime As Date = Now
                ' Walks backward so that RemoveAt on the current index never shifts an entry still
                ' to be visited.
                For mtI = tmp_queueTree.Count - 1 To 0 Step -1
                    ' Case one: a direct child of MikroBILL_Global, other than the Upload and
                    ' Download roots, takes its group from its own name. Example:
                    ' MikroBILL_Office_Download becomes Office.
                    If tmp_queueTree(mtI).Parent = "MikroBILL_Global" And tmp_queueTree(mtI).Name <> "MikroBILL_Upload" And tmp_queueTree(mtI).Name <> "MikroBILL_Download" Then
                        Dim curGroup As String = ""
                        curGroup = tmp_queueTree(mtI).Name.Replace("MikroBILL_", "")
                        curGroup = curGroup.Replace("_Download", "")
                        curGroup = curGroup.Replace("_Upload", "")
                        ' A queue is removed only when FindGroupIndex returns Nothing for the
                        ' derived name. NullGroup is excluded explicitly, so its queues survive
                        ' regardless of that lookup.
                        If IsNothing(FindGroupIndex(curGroup)) And curGroup <> "NullGroup" Then
                            ' The remove command is built from ReturnWithLen words with a Chr(0)
                            ' terminator and queued, not sent now. The entry is also dropped from
                            ' the local list straight away.
                            Dim StringToSend As New System.Text.StringBuilder
                            StringToSend.Append(ReturnWithLen("/queue/tree/remove"))
                            'Body
                            StringToSend.Append(ReturnWithLen("=numbers=" & tmp_queueTree(mtI).ID) & Chr(0))
                            ScriptsArray.Add(StringToSend)
                            tmp_queueTree.RemoveAt(mtI)
                        End If
                    Else
                        ' Case two: any other entry that is not a root and not directly under
                        ' Upload or Download takes its group from its parent's name. Children of a
                        ' deleted group's queue are therefore removed too.
                        If tmp_queueTree(mtI).Name <> "MikroBILL_Global" And tmp_queueTree(mtI).Name <> "MikroBILL_Upload" And tmp_queueTree(mtI).Name <> "MikroBILL_Download" And tmp_queueTree(mtI).Parent <> "MikroBILL_Upload" And tmp_queueTree(mtI).Parent <> "MikroBILL_Download" Then
                            Dim curGroup As String = ""
                            curGroup = tmp_queueTree(mtI).Parent.Replace("MikroBILL_", "")
                            curGroup = curGroup.Replace("_Download", "")
                            curGroup = curGroup.Replace("_Upload", "")
                            If curGroup <> "NullGroup" Then
                                If IsNothing(FindGroupIndex(curGroup)) Then
                                    Dim StringToSend As New System.Text.StringBuilder
                                    StringToSend.Append(ReturnWithLen("/queue/tree/remove"))
                                    'Body
                                    StringToSend.Append(ReturnWithLen("=numbers=" & tmp_queueTree(mtI).ID) & Chr(0))
                                    ScriptsArray.Add(StringToSend)
                                    tmp_queueTree.RemoveAt(mtI)
                                End If
                            End If
                        ElseIf (tmp_queueTree(mtI).Parent = "MikroBILL_Upload" Or tmp_queueTree(mtI).Parent = "MikroBILL_Download") And String.IsNullOrEmpty(tmp_queueTree(mtI).PacketMark) Then
                            Dim curGroup As String = ""
                            curGroup = tmp_queueTree(mtI).Name.Replace("MikroBILL_", "")
                            curGroup = curGroup.Replace("_Download", "")
                            curGroup = curGroup.Replace("_Upload", "")
                            If curGroup <> "NullGroup" Then
                                If IsNothing(FindGroupIndex(curGroup)) Then
                                    Dim StringToSend As New System.Text.StringBuilder
                                    StringToSend.Append(ReturnWithLen("/queue/tree/remove"))
                                    'Body
                                    StringToSend.Append(ReturnWithLen("=numbers=" & tmp_queueTree(mtI).ID) & Chr(0))
                                    ScriptsArray.Add(StringToSend)
                                    tmp_queueTree.RemoveAt(mtI)
                                End If
                            End If
                        End If
                    End If
                Next
                ' CalculateLimits runs after pruning and before any part of the tree is checked or
                ' rebuilt.
                BG_Worker.CalculateLimits()

                'Проверяем существование очереди для новичков 
                InitQueueTree(tmp_queueTree, MyConnection, Tarifs, Groups, MyTik)

                ' NullGroup is always processed first, under the name MikroBILL_NullGroup,
                ' followed by each group in list order under MikroBILL_ plus its Name. This naming
                ' is what the cleanup above reverses.
                ManageQueueTreeGroups(MyTik, MyConnection, NullGroup, tmp_queueTree, Tarifs, Groups) 'NullGroup нужен для пользователей, которые не добавлены в группы
                MakeQueueTree(Tarifs, Groups, MyTik, MyConnection, tmp_queueTree, "MikroBILL_NullGroup", NullGroup)

                For Each group In Groups
                    ManageQueueTreeGroups(MyTik, MyConnection, group, tmp_queueTree, Tarifs, Groups)
                    MakeQueueTree(Tarifs, Groups, MyTik, MyConnection, tmp_queueTree, "MikroBILL_" & group.Name, group)
                Next
                Dim CleanupStats As String = ""
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            '_____________________________________________________________________
        Else
            Try
                Dim tmp_QueueTreeRAW As List(Of String)
                Dim tmp_queueTree As List(Of MTRI)

                ' With the queue tree disabled, nothing is rebuilt. Every entry whose Comment
                ' starts with MikroBILL is queued for removal, whatever its parent.
                MyTik.TemporaryNoWriteAPIlogs = True
                Dim GlobalLock As Object = MyTik.NetworkLock
                SyncLock GlobalLock
                    MyTik.Send("/queue/tree/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                tmp_QueueTreeRAW = MyTik.ReadToEnd()
                If Not MyTik.Connected Then
                    WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{vbNewLine}{JsonConversionExtensions.GetStackTrace}")
                    Exit Sub
                End If
                tmp_queueTree = MTstackF.GetMTRI(tmp_QueueTreeRAW, Back_MT_Controller.Parent)

                '_____________________________________________________________________
                For Each q In tmp_queueTree
                    If q.Comment.StartsWith("MikroBILL") Then
                        Dim StringToSend As New System.Text.StringBuilder
                        StringToSend.Append(ReturnWithLen("/queue/tree/remove"))
                        'Body
                        StringToSend.Append(ReturnWithLen("=numbers=" & q.ID) & Chr(0))
                        ScriptsArray.Add(StringToSend)
                    End If
                Next
                '_____________________________________________________________________
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If

        ProcessDelayed(ScriptsArray)
    End Sub

End Class
End Namespace
