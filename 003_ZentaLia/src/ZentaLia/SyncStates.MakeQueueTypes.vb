' Keeps the router's PCQ queue types in step with the tariff list over one router API connection,
' in eight directions: normal, blocked, credit and turbo, each split into an up type classified by
' src-address and a down type classified by dst-address. For each direction a first pass walks the
' queue types already read from the router and matches each one to a tariff through the value
' GetStartIndex returns for its name. It records the router ID on that tariff and sends
' /queue/type/set only when a rate, burst, limit, classifier or name differs. A second pass then
' sends /queue/type/add for every tariff whose Finded cell is still False and stores the ID the
' router replies with. Finded(tariffIndex, column) is the state shared by both passes; columns 0
' to 7 stand for UP, DOWN, BLOCKED_UP, BLOCKED_DOWN, CREDIT_UP, CREDIT_DOWN, TURBO_UP and
' TURBO_DOWN, and its row order must follow Tarifs.
Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Preconditions: the first dimension of Finded must not be longer than Tarifs, because the add
    ''' passes index Tarifs(Ti) for every row of Finded. The second dimension must hold at least 8
    ''' columns once the turbo section runs. Cells set to True by the caller are treated as already
    ''' handled and are neither compared nor added. Each queue list is walked with For Each, so a
    ''' list that is Nothing throws; the outer Catch logs that and ends the method.
    ''' </summary>
    Sub MakeQueueTypes(ByVal Finded(,) As Boolean, ByVal Queue_UP As List(Of MTRI), ByVal Queue_DOWN As List(Of MTRI), ByVal Queue_BLOCKED_UP As List(Of MTRI), ByVal Queue_BLOCKED_DOWN As List(Of MTRI), ByVal Tarifs As List(Of Settings.TarifInfo), ByVal ListName As String, ByVal Queue_CREDIT_UP As List(Of MTRI), ByVal Queue_CREDIT_DOWN As List(Of MTRI), ByVal Queue_TURBO_UP As List(Of MTRI), ByVal Queue_TURBO_DOWN As List(Of MTRI), ByVal MyConnection As Settings.Connection, ByVal MyTik As MikroTik)
        Dim Commands As New List(Of Text.StringBuilder)
        ' This outer Try only catches what the per-queue and per-tariff Try blocks below do not,
        ' such as a queue list or Finded being Nothing. Every such failure ends the whole method
        ' after logging, so the later directions are not processed.
        Try

            ' Update pass for upload types (column 0). Each router queue type is compared against
            ' the values the tariff would produce now, and the type is rewritten only on a
            ' mismatch, so a run where nothing has changed sends no set commands.
            For Each Q In Queue_UP
                Try
                    Dim tarifGUID = -1L
                    ' The first element of the GetStartIndex result is used as the tariff GUID.
                    ' When no tariff matches it, the queue type is left alone here; it is not
                    ' removed and it does not mark any Finded cell.
                    tarifGUID = GetStartIndex(Q.Name)(0)
                    ' A value of -1 or less skips the queue type entirely, so a type whose name
                    ' yields no GUID is ignored by this method.
                    If tarifGUID > -1 Then
                        ' Ti counts the position in Tarifs while scanning, so Finded(Ti, n) and
                        ' Tarifs(Ti) refer to the same tariff; the add pass relies on this
                        ' pairing.
                        Dim Ti = 0
                        For Each Tar In Tarifs
                            If Tar.GUID = tarifGUID Then
                                ' The router ID is registered before the Finded check. A second
                                ' router type carrying the same GUID therefore still reaches this
                                ' call, but it skips the comparison and the set below because the
                                ' cell is already True.
                                Tar.SetPCQ_UP_ID(Q.ID, MyConnection.GUID)
                                ' The expected name joins a fixed prefix, ListName, the direction
                                ' tag, the tariff's NameToMangle, a pipe and the GUID. The
                                ' comparison below rewrites any router type whose name differs, so
                                ' renaming a tariff renames its queue type on the next run.
                                Dim TName = "MikroBILL_" & ListName & "_UP_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                ' Only the first router type per tariff and direction is compared
                                ' and updated; later matches for the same cell fall through to
                                ' Exit For.
                                If Not Finded(Ti, 0) Then
                                    ' These defaults apply when limits are off: a rate of 0 gives
                                    ' pcq-rate 0, and priority 8 gives a pcq-limit of 50 (see the
                                    ' calculation below).
                                    Dim TopTx As Long = 0
                                    Dim Pr As Integer = 8

                                    If Tar.LimitsOnOFF Then
                                        If Tar.UseTimeBilling Then
                                            ' The hourly table is indexed by Now.Hour (0 to 23),
                                            ' so the same tariff can yield a different rate on
                                            ' each run depending on the hour. Each read takes
                                            ' Now.Hour afresh.
                                            TopTx = Tar.TimeBilling.TopTx24h(Now.Hour)
                                            ' An hourly upload rate of 0 falls back to the
                                            ' tariff's flat TopTx. The priority on the next line
                                            ' still comes from the hourly table.
                                            If TopTx = 0 Then TopTx = Tar.TopTx
                                            ' A priority of 0 from the hourly table flows straight
                                            ' into the pcq-limit formula: CInt((0 - 1) * 4.286 +
                                            ' 20) = CInt(15.714) = 16.
                                            Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                        Else
                                            TopTx = Tar.TopTx
                                            Pr = Tar.Priority
                                        End If
                                    End If

                                    ' The burst rate depends on the router's current rate: when
                                    ' Q.PCQ_Rate is 0 the burst starts at 0. Otherwise it is TopTx
                                    ' scaled by Kbit_Size plus TopTx * BurstProz * 10. Example:
                                    ' TopTx 2000, Kbit_Size 1000, BurstProz 50 gives 2,000,000 +
                                    ' 1,000,000 = 3,000,000.
                                    Dim BurstTx As Long = If(Q.PCQ_Rate = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * Tar.BurstProz * 10)
                                    ' With no burst percentage the burst rate ends one above the
                                    ' plain rate, e.g. TopTx 2000 and Kbit_Size 1000 give
                                    ' 2,000,001 against a pcq-rate of 2,000,000. When Q.PCQ_Rate
                                    ' is 0 this leaves a burst of 1.
                                    If Tar.BurstProz = 0 Then BurstTx += 1

                                    ' The burst cap is one greater than the rate cap applied
                                    ' further down, so after both caps the burst rate is still not
                                    ' below the rate.
                                    If BurstTx > 4294967294 Then BurstTx = 4294967294
                                    ' The threshold is TopTx * 900 with no Kbit_Size scaling, e.g.
                                    ' 2000 gives 1,800,000. It is 0 when the router's current rate
                                    ' is 0, matching the burst rule above.
                                    Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopTx * 900)
                                    ' A zero rate stays 0 rather than being scaled; otherwise
                                    ' TopTx is multiplied by Kbit_Size, e.g. 2000 * 1000 =
                                    ' 2,000,000.
                                    Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                                    If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                                    ' Per-user queue length comes from priority: 8 gives CInt(7 *
                                    ' 4.286 + 20) = CInt(50.002) = 50, 4 gives CInt(32.858) = 33,
                                    ' and 1 gives 20. CInt rounds to the nearest whole number,
                                    ' with ties going to the even one.
                                    Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                    Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                    ' The total limit is the per-user limit times the number of
                                    ' users on the tariff, raised to at least 250. For example, 50
                                    ' * 3 = 150 becomes 250, while 50 * 10 = 500 stays.
                                    If T_Users < 250 Then T_Users = 250
                                    ' The rate test compares the router's value with TopTxKbit
                                    ' divided by 1000 and tolerates a gap of up to 999. For
                                    ' example, TopTxKbit 2,000,000 gives 2000, so a stored
                                    ' PCQ_Rate of 1500 passes. Burst rate also has a 999
                                    ' tolerance; threshold, burst time, total limit, per-user
                                    ' limit, classifier and name must match exactly. Any single
                                    ' mismatch rewrites every field.
                                    If Math.Abs(Q.PCQ_Rate - TopTxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "src-address" Or
                                        Math.Abs(Q.PCQ_Burst_Rate - BurstTx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                        Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                        Dim C As New List(Of String)
                                        ' The set command targets the existing entry by its router
                                        ' ID through =numbers= and resends all PCQ attributes, not
                                        ' only the ones that differ.
                                        C.Add("/queue/type/set")
                                        C.Add("=numbers=" + Q.ID)
                                        C.Add("=kind=pcq")
                                        C.Add("=name=" + TName)
                                        C.Add("=pcq-rate=" & TopTxKbit)
                                        C.Add("=pcq-burst-rate=" & BurstTx)
                                        C.Add("=pcq-limit=" & PQCLIMIT)
                                        C.Add("=pcq-total-limit=" & T_Users)
                                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                        ' A burst time below 1 is sent as 1. The comparison above
                                        ' uses the same substitution, so a tariff with BurstTime 0
                                        ' does not trigger a rewrite on every run.
                                        C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                        C.Add("=pcq-classifier=src-address")
                                        ' The command is sent and its reply is read to the end
                                        ' before the next command, which keeps replies paired with
                                        ' their commands on the single connection.
                                        MyTik.Send3(C)
                                        Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                        ' A lost connection ends the whole method at once.
                                        ' Directions not yet reached keep their old router state,
                                        ' and Finded keeps only the cells set so far.
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If
                                    End If
                                    ' The cell is marked only after a successful comparison or
                                    ' update, so the add pass below will not create a second type
                                    ' for this tariff and direction.
                                    Finded(Ti, 0) = True
                                End If

                                ' Scanning stops at the first tariff whose GUID matches, so Ti is
                                ' not advanced further for this queue type.
                                Exit For
                            End If
                            Ti += 1
                        Next
                    End If
                Catch ex As Exception
                    ' A failure on one queue type is logged and the loop moves on to the next, so
                    ' one bad entry does not block the rest of the direction.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next


            ' Update pass for download types (column 1), built the same way as the upload pass but
            ' with the dst-address classifier and the Rx values of the tariff.
            For Each Q In Queue_DOWN
                Try
                    Dim tarifGUID = -1L
                    tarifGUID = GetStartIndex(Q.Name)(0)
                    If tarifGUID > -1 Then
                        Dim Ti = 0
                        For Each Tar In Tarifs
                            If Tar.GUID = tarifGUID Then
                                ' As in the upload pass, the ID is stored on the matching tariff
                                ' even when the cell is already True.
                                Tar.SetPCQ_DOWN_ID(Q.ID, MyConnection.GUID)
                                Dim TName = "MikroBILL_" & ListName & "_DOWN_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                ' The Finded check keeps only the first matching router type per
                                ' tariff eligible for comparison and update.
                                If Not Finded(Ti, 1) Then
                                    Dim TopRx As Long = 0
                                    Dim Pr As Integer = 8
                                    If Tar.LimitsOnOFF Then
                                        If Tar.UseTimeBilling Then
                                            TopRx = Tar.TimeBilling.TopRx24h(Now.Hour)
                                            ' Here the fallback to the flat TopRx is chosen by the
                                            ' hourly priority being 0, not by the hourly rate. An
                                            ' hourly TopRx of 0 with a non-zero priority stays 0,
                                            ' and pcq-rate is then sent as 0.
                                            If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = Tar.TopRx
                                            Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                        Else
                                            TopRx = Tar.TopRx
                                            Pr = Tar.Priority
                                        End If
                                    End If
                                    ' Example: TopRx 4000, Kbit_Size 1000, BurstProz 25 gives
                                    ' 4,000,000 + 4000 * 25 * 10 = 5,000,000, unless the router's
                                    ' current rate is 0, in which case the result is 0 (or 1 with
                                    ' BurstProz 0).
                                    Dim BurstRx As Long = If(Q.PCQ_Rate = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * Tar.BurstProz * 10)
                                    If Tar.BurstProz = 0 Then BurstRx += 1
                                    If BurstRx > 4294967294 Then BurstRx = 4294967294
                                    ' With TopRx 4000 the threshold is 3,600,000; like the burst
                                    ' rate it drops to 0 when Q.PCQ_Rate is 0.
                                    Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopRx * 900)
                                    Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                                    If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                                    ' Same priority-to-limit formula as the upload pass. A
                                    ' priority taken from the hourly table feeds it unchanged,
                                    ' including 0.
                                    Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                    Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                    If T_Users < 250 Then T_Users = 250
                                    ' A router type classified by anything other than dst-address
                                    ' is rewritten. Upload and download types for one tariff
                                    ' therefore differ only in name tag, classifier and the rate
                                    ' values.
                                    If Math.Abs(Q.PCQ_Rate - TopRxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "dst-address" Or
                                        Math.Abs(Q.PCQ_Burst_Rate - BurstRx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                        Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                        Dim C As New List(Of String)
                                        C.Add("/queue/type/set")
                                        C.Add("=numbers=" + Q.ID)
                                        C.Add("=kind=pcq")
                                        C.Add("=name=" + TName)
                                        C.Add("=pcq-burst-rate=" & BurstRx)
                                        C.Add("=pcq-limit=" & PQCLIMIT)
                                        C.Add("=pcq-total-limit=" & T_Users)
                                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                        C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                        C.Add("=pcq-classifier=dst-address")
                                        ' pcq-rate is sent last in this command; each attribute is
                                        ' a separate word in the list, and the set carries the
                                        ' same attribute set as the upload command.
                                        C.Add("=pcq-rate=" & TopRxKbit)
                                        MyTik.Send3(C)
                                        Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                        ' Same early exit as the upload pass: no further
                                        ' comparisons or adds run once the connection is gone.
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If
                                    End If
                                    ' Marks the download type as present so the add pass skips it.
                                    Finded(Ti, 1) = True
                                End If
                            End If
                            ' This loop has no Exit For after a match, so the scan goes on through
                            ' the remaining tariffs and Ti keeps counting. Every tariff sharing
                            ' the GUID is visited and gets the router ID stored.
                            Ti += 1
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Add pass for normal upload and download types, walking every row of Finded. Unlike
            ' the blocked, credit and turbo add passes, nothing but the Finded cell gates these
            ' adds, so each tariff always ends up with both types.
            For Ti = 0 To Finded.GetLength(0) - 1
                Try
                    If Not Finded(Ti, 0) Then
                        ' Tarifs(Ti) throws when Finded has more rows than Tarifs; the Catch logs
                        ' it and the loop continues with the next row, which throws the same way.
                        Dim TarifInfo = Tarifs(Ti)
                        ' The name must be built exactly as in the update pass; otherwise the next
                        ' run would see a name mismatch and rewrite the type it just added.
                        Dim TName = "MikroBILL_" & ListName & "_UP_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                        Dim TopTx As Long = 0
                        Dim Pr As Integer = 8
                        If TarifInfo.LimitsOnOFF Then
                            If TarifInfo.UseTimeBilling Then
                                TopTx = TarifInfo.TimeBilling.TopTx24h(Now.Hour)
                                ' As in the download update pass, the flat TopTx is restored only
                                ' when the hourly priority is 0.
                                If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = TarifInfo.TopTx
                                Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                            Else
                                TopTx = TarifInfo.TopTx
                                Pr = TarifInfo.Priority
                            End If
                        End If
                        ' Here the zero test for burst rate and threshold uses the computed TopTx,
                        ' because there is no router value yet. With TopTx 2000, Kbit_Size 1000
                        ' and BurstProz 50 the add sends 3,000,000; with TopTx 0 it sends 0, or 1
                        ' when BurstProz is 0.
                        Dim BurstTx As Long = If(TopTx = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * TarifInfo.BurstProz * 10)
                        If TarifInfo.BurstProz = 0 Then BurstTx += 1
                        If BurstTx > 4294967294 Then BurstTx = 4294967294
                        Dim BurstThreshold As Long = If(TopTx = 0, 0, TopTx * 900)
                        ' With limits off TopTx is 0, so the type is added with pcq-rate 0 and, by
                        ' the +1 rule above, a burst rate of 1 when BurstProz is 0.
                        Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                        If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                        Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                        ' Total limit gets the same floor of 250 as in the update pass, so the
                        ' values sent here pass the next run's exact comparison when nothing
                        ' changes.
                        If T_Users < 250 Then T_Users = 250
                        Dim C As New List(Of String)
                        ' The add command carries no =numbers= word; the router assigns the ID,
                        ' which is read back from the reply below.
                        C.Add("/queue/type/add")
                        C.Add("=kind=pcq")
                        C.Add("=name=" + TName)
                        C.Add("=pcq-burst-rate=" & BurstTx)
                        C.Add("=pcq-limit=" & PQCLIMIT)
                        C.Add("=pcq-total-limit=" & T_Users)
                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                        C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                        C.Add(("=pcq-classifier=src-address"))
                        C.Add("=pcq-rate=" & TopTxKbit)
                        MyTik.Send3(C)
                        ' The reply is kept here, unlike in the update passes, because its first
                        ' line is needed to learn the new entry's ID.
                        Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        ' An empty reply leaves no ID recorded on the tariff. The type may still
                        ' exist on the router and then shows up in Queue_UP on a later run.
                        If Check.Count > 0 Then
                            ' The first reply line is handed to MTstackF.FindParams, and the ID of
                            ' the result is stored for this tariff and connection.
                            Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                            TarifInfo.SetPCQ_UP_ID(MyMTRI.ID, MyConnection.GUID)
                        End If
                    End If
                    ' Download add for the same row, run independently of the upload add above. A
                    ' tariff missing only its download type gets only that one added.
                    If Not Finded(Ti, 1) Then
                        Dim TarifInfo = Tarifs(Ti)
                        Dim TName = "MikroBILL_" & ListName & "_DOWN_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                        Dim TopRx As Long = 0
                        Dim Pr As Integer = 8
                        If TarifInfo.LimitsOnOFF Then
                            If TarifInfo.UseTimeBilling Then
                                TopRx = TarifInfo.TimeBilling.TopRx24h(Now.Hour)
                                ' Fallback rule as in the download update pass: the flat TopRx is
                                ' used only when the hourly priority is 0.
                                If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = TarifInfo.TopRx
                                Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                            Else
                                TopRx = TarifInfo.TopRx
                                Pr = TarifInfo.Priority
                            End If
                        End If
                        ' Example: TopRx 4000, Kbit_Size 1000, BurstProz 0 gives 4,000,000, then
                        ' 4,000,001 after the +1 on the next line. The cap that follows only acts
                        ' on very large rates.
                        Dim BurstRx As Long = If(TopRx = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * TarifInfo.BurstProz * 10)
                        If TarifInfo.BurstProz = 0 Then BurstRx += 1
                        If BurstRx > 4294967294 Then BurstRx = 4294967294
                        Dim BurstThreshold As Long = If(TopRx = 0, 0, TopRx * 900)
                        Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                        If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                        ' Example: a tariff priority of 2 gives CInt(1 * 4.286 + 20) =
                        ' CInt(24.286) = 24, and with 20 users T_Users = 480.
                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                        Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                        If T_Users < 250 Then T_Users = 250
                        Dim C As New List(Of String)
                        C.Add("/queue/type/add")
                        C.Add("=kind=pcq")
                        C.Add("=name=" + TName)
                        C.Add("=pcq-burst-rate=" & BurstRx)
                        C.Add("=pcq-limit=" & PQCLIMIT)
                        C.Add("=pcq-total-limit=" & T_Users)
                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                        C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                        C.Add("=pcq-classifier=dst-address")
                        C.Add("=pcq-rate=" & TopRxKbit)
                        MyTik.Send3(C)
                        ' A failure inside this row's Try after the upload add has been sent
                        ' leaves the upload type created but the download type missing; the next
                        ' run creates the missing one.
                        Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        If Check.Count > 0 Then
                            Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                            ' The download ID goes to the matching download slot of the tariff,
                            ' keyed by the connection GUID like the other IDs.
                            TarifInfo.SetPCQ_DOWN_ID(MyMTRI.ID, MyConnection.GUID)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-----------------------------------

            For Each Q In Queue_BLOCKED_UP
                Try
                    ' Update pass for blocked upload types (column 2). The rate is first computed
                    ' as for a normal tariff and then reduced according to the tariff's
                    ' blocked-access settings.
                    Dim tarifGUID = -1L
                    tarifGUID = GetStartIndex(Q.Name)(0)
                    If tarifGUID > -1 Then
                        Dim Ti = 0
                        For Each Tar In Tarifs
                            If Tar.GUID = tarifGUID Then
                                ' Registers the router ID in the tariff's blocked upload slot for
                                ' this connection before any comparison.
                                Tar.SetPCQ_Blocled_UP_ID(Q.ID, MyConnection.GUID)
                                ' The _BLOCKED_UP_ tag keeps this name apart from the normal
                                ' upload name of the same tariff, so both types can exist side by
                                ' side.
                                Dim TName = "MikroBILL_" & ListName & "_BLOCKED_UP_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                If Not Finded(Ti, 2) Then
                                    ' Proz starts at 1 but is always replaced by one of the two
                                    ' branches below.
                                    Dim Proz As Single = 1
                                    Dim TopTx As Long = 0
                                    Dim Pr As Integer = 8
                                    If Tar.LimitsOnOFF Then
                                        If Tar.UseTimeBilling Then
                                            TopTx = Tar.TimeBilling.TopTx24h(Now.Hour)
                                            If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = Tar.TopTx
                                            Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                        Else
                                            TopTx = Tar.TopTx
                                            Pr = Tar.Priority
                                        End If
                                    End If
                                    ' Type 0 treats AccessWhenBlockedSpeedPercent as a share of
                                    ' the normal rate. For example, 25 percent of TopTx 2000 gives
                                    ' CLng(2000 * 0.25) = 500.
                                    If Tar.AccessWhenBlockedType = 0 Then
                                        Proz = Tar.AccessWhenBlockedSpeedPercent / 100
                                        ' A percentage of 0 becomes a factor of 1, so the blocked
                                        ' type then gets the full normal rate rather than zero.
                                        If Proz = 0 Then Proz = 1
                                        TopTx = CLng(TopTx * Proz)
                                    Else
                                        ' Any other type replaces the rate with
                                        ' AccessWhenBlockedSpeedPercent * Kbit_Size, ignoring the
                                        ' tariff's normal rate. That value is then multiplied by
                                        ' Kbit_Size again when TopTxKbit is formed below. For
                                        ' example, 2 and Kbit_Size 1000 give TopTx 2000 and
                                        ' TopTxKbit 2,000,000.
                                        Proz = Tar.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                                        ' A zero product becomes 1, so TopTx here is at least 1
                                        ' whatever the configured value.
                                        If Proz = 0 Then Proz = 1
                                        TopTx = CLng(Proz)
                                    End If
                                    ' The burst rate uses the reduced rate, e.g. TopTx 500,
                                    ' Kbit_Size 1000, BurstProz 50 gives 500,000 + 250,000 =
                                    ' 750,000. It is 0 when the router's current rate is 0.
                                    Dim BurstTx As Long = If(Q.PCQ_Rate = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * Tar.BurstProz * 10)
                                    If Tar.BurstProz = 0 Then BurstTx += 1
                                    If BurstTx > 4294967294 Then BurstTx = 4294967294
                                    Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopTx * 900)
                                    Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                                    If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                                    ' Priority for blocked types comes from the same tariff or
                                    ' hourly priority as the normal types; the blocked settings
                                    ' change only the rate.
                                    Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                    Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                    If T_Users < 250 Then T_Users = 250

                                    ' The same tolerance and exact-match rules as the normal
                                    ' upload comparison, applied against the reduced values.
                                    If Math.Abs(Q.PCQ_Rate - TopTxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "src-address" Or
                                        Math.Abs(Q.PCQ_Burst_Rate - BurstTx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                        Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                        Dim C As New List(Of String)
                                        C.Add("/queue/type/set")
                                        C.Add("=numbers=" + Q.ID)
                                        C.Add("=kind=pcq")
                                        C.Add("=name=" + TName)
                                        C.Add("=pcq-burst-rate=" & BurstTx)
                                        C.Add("=pcq-limit=" & PQCLIMIT)
                                        C.Add("=pcq-total-limit=" & T_Users)
                                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                        C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                        C.Add("=pcq-classifier=src-address")
                                        C.Add("=pcq-rate=" & TopTxKbit)
                                        MyTik.Send3(C)
                                        Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If
                                    End If
                                    ' Marks the blocked upload type as handled so the blocked add
                                    ' pass skips this tariff.
                                    Finded(Ti, 2) = True
                                End If
                                ' Stops the tariff scan at the first GUID match, as in the normal
                                ' upload pass.
                                Exit For
                            End If
                            Ti += 1
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Update pass for blocked download types (column 3): blocked reduction applied to the
            ' Rx rate, with dst-address classification.
            For Each Q In Queue_BLOCKED_DOWN
                Try
                    Dim tarifGUID = -1L
                    tarifGUID = GetStartIndex(Q.Name)(0)
                    If tarifGUID > -1 Then
                        Dim Ti = 0
                        For Each Tar In Tarifs
                            If Tar.GUID = tarifGUID Then
                                ' Stores the router ID in the tariff's blocked download slot, even
                                ' when the cell was already marked by an earlier match.
                                Tar.SetPCQ_Blocled_DOWN_ID(Q.ID, MyConnection.GUID)
                                Dim TName = "MikroBILL_" & ListName & "_BLOCKED_DOWN_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                If Not Finded(Ti, 3) Then
                                    Dim Proz As Single = 1
                                    Dim TopRx As Long = 0
                                    Dim Pr As Integer = 8
                                    If Tar.LimitsOnOFF Then
                                        If Tar.UseTimeBilling Then
                                            TopRx = Tar.TimeBilling.TopRx24h(Now.Hour)
                                            ' The flat TopRx fallback is again chosen by an hourly
                                            ' priority of 0.
                                            If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = Tar.TopRx
                                            Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                        Else
                                            TopRx = Tar.TopRx
                                            Pr = Tar.Priority
                                        End If
                                    End If
                                    ' Type 0 scales the download rate. For example, TopRx 4000 at
                                    ' 10 percent gives CLng(4000 * 0.1), with the factor held as a
                                    ' Single, so the product is rounded back to a whole number.
                                    If Tar.AccessWhenBlockedType = 0 Then
                                        Proz = Tar.AccessWhenBlockedSpeedPercent / 100
                                        If Proz = 0 Then Proz = 1
                                        TopRx = CLng(TopRx * Proz)
                                    Else
                                        ' Any other type sets a fixed download rate of
                                        ' AccessWhenBlockedSpeedPercent * Kbit_Size, independent
                                        ' of the tariff's TopRx, with a minimum of 1.
                                        Proz = Tar.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                                        If Proz = 0 Then Proz = 1
                                        TopRx = CLng(Proz)
                                    End If


                                    ' Example: TopRx 400, Kbit_Size 1000, BurstProz 50 gives
                                    ' 400,000 + 200,000 = 600,000 when the router's rate is not 0.
                                    Dim BurstRx As Long = If(Q.PCQ_Rate = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * Tar.BurstProz * 10)
                                    If Tar.BurstProz = 0 Then BurstRx += 1
                                    If BurstRx > 4294967294 Then BurstRx = 4294967294
                                    Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopRx * 900)
                                    Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                                    If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                                    ' The per-user limit follows priority exactly as for the
                                    ' normal download type, so blocked users on a tariff keep that
                                    ' tariff's queue length.
                                    Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                    Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                    If T_Users < 250 Then T_Users = 250

                                    ' The burst part of this comparison is computed inline: when
                                    ' the router's rate is 0 it compares against 0, even though
                                    ' BurstRx itself is 1 in that case whenever BurstProz is 0.
                                    ' Since the gap is within 999, such a type is not rewritten
                                    ' for that reason alone.
                                    If Math.Abs(Q.PCQ_Rate - TopRxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "dst-address" Or
                                        Math.Abs(Q.PCQ_Burst_Rate - (If(Q.PCQ_Rate = 0, 0, BurstRx))) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                        Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                        Dim C As New List(Of String)
                                        C.Add("/queue/type/set")
                                        C.Add("=numbers=" + Q.ID)
                                        C.Add("=kind=pcq")
                                        C.Add("=name=" + TName)
                                        C.Add("=pcq-burst-rate=" & BurstRx)
                                        C.Add("=pcq-limit=" & PQCLIMIT)
                                        C.Add("=pcq-total-limit=" & T_Users)
                                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                        C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                        C.Add("=pcq-classifier=dst-address")
                                        C.Add("=pcq-rate=" & TopRxKbit)
                                        MyTik.Send3(C)
                                        ' The reply is read only to drain it; nothing from it is
                                        ' used on the set path.
                                        MyTik.ReadToEnd(False, 0L, False, False)
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If
                                    End If
                                    ' Marks the blocked download type as handled for the add pass
                                    ' below.
                                    Finded(Ti, 3) = True
                                End If
                            End If
                            ' No Exit For here either, so every tariff with a matching GUID is
                            ' visited and Ti advances through the whole list.
                            Ti += 1
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Add pass for blocked types. Each row is added only when its cell is False and either
            ' the tariff has QueueTree_BLOCKED set or the connection uses PCQ for simple queues.
            For Ti = 0 To Finded.GetLength(0) - 1
                Try
                    ' VB's And evaluates both sides, so Tarifs(Ti) is read even when the cell is
                    ' already True; a row beyond Tarifs therefore throws here and is logged.
                    If Not Finded(Ti, 2) And (Tarifs(Ti).QueueTree_BLOCKED Or MyConnection.UsePCQforSimpleQueues) Then
                        Dim TarifInfo = Tarifs(Ti)
                        Dim TName = "MikroBILL_" & ListName & "_BLOCKED_UP_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                        Dim TopTx As Long = 0
                        Dim Pr As Integer = 8
                        ' Proz starts at 0 in this pass but is overwritten by both branches below,
                        ' so the starting value has no effect.
                        Dim Proz As Single = 0
                        If TarifInfo.LimitsOnOFF Then
                            If TarifInfo.UseTimeBilling Then
                                TopTx = TarifInfo.TimeBilling.TopTx24h(Now.Hour)
                                If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = TarifInfo.TopTx
                                Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                            Else
                                TopTx = TarifInfo.TopTx
                                Pr = TarifInfo.Priority
                            End If
                        End If
                        ' Same blocked rule as the update pass: type 0 scales the normal rate by
                        ' the percentage, with 0 percent meaning full speed; other types use a
                        ' fixed rate.
                        If TarifInfo.AccessWhenBlockedType = 0 Then
                            Proz = TarifInfo.AccessWhenBlockedSpeedPercent / 100
                            If Proz = 0 Then Proz = 1
                            TopTx = CLng(TopTx * Proz)
                        Else
                            Proz = TarifInfo.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                            If Proz = 0 Then Proz = 1
                            TopTx = CLng(Proz)
                        End If
                        ' The zero test here uses the reduced TopTx, so a type-0 tariff with
                        ' limits off (TopTx 0) is added with burst rate 0, or 1 when BurstProz is
                        ' 0.
                        Dim BurstTx As Long = If(TopTx = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * TarifInfo.BurstProz * 10)
                        If TarifInfo.BurstProz = 0 Then BurstTx += 1
                        If BurstTx > 4294967294 Then BurstTx = 4294967294
                        Dim BurstThreshold As Long = If(TopTx = 0, 0, TopTx * 900)
                        Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                        If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                        Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                        If T_Users < 250 Then T_Users = 250
                        ' The add command for blocked upload mirrors the normal upload add except
                        ' for the name tag, so the next update pass compares it by the same rules.
                        Dim C As New List(Of String)
                        C.Add("/queue/type/add")
                        C.Add("=kind=pcq")
                        C.Add("=name=" + TName)
                        C.Add("=pcq-burst-rate=" & BurstTx)
                        C.Add("=pcq-limit=" & PQCLIMIT)
                        C.Add("=pcq-total-limit=" & T_Users)
                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                        C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                        C.Add(("=pcq-classifier=src-address"))
                        C.Add("=pcq-rate=" & TopTxKbit)
                        MyTik.Send3(C)
                        Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        ' The new ID is stored only when the router returned at least one reply
                        ' line.
                        If Check.Count > 0 Then
                            Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                            ' Stores the new blocked upload ID on the tariff for this connection.
                            TarifInfo.SetPCQ_Blocled_UP_ID(MyMTRI.ID, MyConnection.GUID)
                        End If
                    End If
                    ' Blocked download add, gated the same way as the blocked upload add and
                    ' independent of it.
                    If Not Finded(Ti, 3) And (Tarifs(Ti).QueueTree_BLOCKED Or MyConnection.UsePCQforSimpleQueues) Then
                        Dim TarifInfo = Tarifs(Ti)
                        Dim TName = "MikroBILL_" & ListName & "_BLOCKED_DOWN_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                        Dim TopRx As Long = 0
                        Dim Proz As Single = 0
                        Dim Pr As Integer = 8
                        If TarifInfo.LimitsOnOFF Then
                            If TarifInfo.UseTimeBilling Then
                                TopRx = TarifInfo.TimeBilling.TopRx24h(Now.Hour)
                                ' Falls back to the flat TopRx when the hourly priority for the
                                ' current hour is 0.
                                If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = TarifInfo.TopRx
                                Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                            Else
                                TopRx = TarifInfo.TopRx
                                Pr = TarifInfo.Priority
                            End If
                        End If
                        ' Example for type 0: TopRx 3000 at 50 percent gives 1500; at 0 percent
                        ' the factor becomes 1 and the full 3000 is used.
                        If TarifInfo.AccessWhenBlockedType = 0 Then
                            Proz = TarifInfo.AccessWhenBlockedSpeedPercent / 100
                            If Proz = 0 Then Proz = 1
                            TopRx = CLng(TopRx * Proz)
                        Else
                            Proz = TarifInfo.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                            If Proz = 0 Then Proz = 1
                            TopRx = CLng(Proz)
                        End If
                        ' Example: TopRx 1500, Kbit_Size 1000, BurstProz 20 gives 1,500,000 +
                        ' 300,000 = 1,800,000, and the threshold below gives 1,350,000.
                        Dim BurstRx As Long = If(TopRx = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * TarifInfo.BurstProz * 10)
                        If TarifInfo.BurstProz = 0 Then BurstRx += 1
                        If BurstRx > 4294967294 Then BurstRx = 4294967294
                        Dim BurstThreshold As Long = If(TopRx = 0, 0, TopRx * 900)
                        Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                        If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                        Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                        If T_Users < 250 Then T_Users = 250
                        Dim C As New List(Of String)
                        C.Add("/queue/type/add")
                        C.Add("=kind=pcq")
                        C.Add("=name=" + TName)
                        C.Add("=pcq-burst-rate=" & BurstRx)
                        C.Add("=pcq-limit=" & PQCLIMIT)
                        C.Add("=pcq-total-limit=" & T_Users)
                        C.Add("=pcq-burst-threshold=" & BurstThreshold)
                        C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                        C.Add("=pcq-classifier=dst-address")
                        C.Add("=pcq-rate=" & TopRxKbit)
                        MyTik.Send3(C)
                        Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        ' An empty reply skips recording the blocked download ID; the router
                        ' entry, if created, is matched again on a later run by its name.
                        If Check.Count > 0 Then
                            Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                            TarifInfo.SetPCQ_Blocled_DOWN_ID(MyMTRI.ID, MyConnection.GUID)
                        End If

                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-----------------------------------
            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Or MyConnection.UsePCQforSimpleQueues Then
                ' The credit section runs only when the connection creates address lists for
                ' credit tariffs or uses PCQ for simple queues. When neither holds, columns 4 and
                ' 5 are left as they are and no credit types are touched.
                For Each Q In Queue_CREDIT_UP
                    Try
                        Dim tarifGUID = -1L
                        tarifGUID = GetStartIndex(Q.Name)(0)
                        If tarifGUID > -1 Then
                            Dim Ti = 0
                            For Each Tar In Tarifs
                                If Tar.GUID = tarifGUID Then
                                    ' Registers the router ID in the tariff's credit upload slot
                                    ' for this connection.
                                    Tar.SetPCQ_Credit_UP_ID(Q.ID, MyConnection.GUID)
                                    ' The _CREDIT_UP_ tag keeps this name distinct from the normal
                                    ' and blocked upload names of the same tariff.
                                    Dim TName = "MikroBILL_" & ListName & "_CREDIT_UP_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                    If Not Finded(Ti, 4) Then
                                        Dim TopTx As Long = 0
                                        Dim Creditsproz As Single = 1
                                        Dim Pr As Integer = 8
                                        If Tar.LimitsOnOFF Then
                                            If Tar.UseTimeBilling Then
                                                TopTx = Tar.TimeBilling.TopTx24h(Now.Hour)
                                                ' As elsewhere outside the normal upload pass, an
                                                ' hourly priority of 0 restores the flat TopTx.
                                                If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = Tar.TopTx
                                                Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                            Else
                                                TopTx = Tar.TopTx
                                                Pr = Tar.Priority
                                            End If
                                        End If
                                        ' CreditSpeedType 0 scales the rate by CreditSpeedProz
                                        ' percent, e.g. 2000 at 75 percent gives 1500. A
                                        ' percentage of 0 becomes a factor of 1, meaning full
                                        ' speed.
                                        If Tar.CreditSpeedType = 0 Then
                                            Creditsproz = Tar.CreditSpeedProz / 100
                                            If Creditsproz = 0 Then Creditsproz = 1
                                            TopTx = CLng(TopTx * Creditsproz)
                                        Else
                                            ' Any other credit type sets a fixed rate of
                                            ' CreditSpeedProz * Kbit_Size, ignoring TopTx, with 1
                                            ' as the minimum when the product is 0.
                                            Creditsproz = Tar.CreditSpeedProz * MyParams.Kbit_Size
                                            If Creditsproz = 0 Then Creditsproz = 1
                                            TopTx = CLng(Creditsproz)
                                        End If
                                        ' Example: TopTx 1500, Kbit_Size 1000, BurstProz 50 gives
                                        ' 1,500,000 + 750,000 = 2,250,000. It is 0 when the
                                        ' router's current rate is 0.
                                        Dim BurstTx As Long = If(Q.PCQ_Rate = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * Tar.BurstProz * 10)
                                        If Tar.BurstProz = 0 Then BurstTx += 1
                                        If BurstTx > 4294967294 Then BurstTx = 4294967294
                                        Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopTx * 900)
                                        Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                                        If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                                        ' Credit types take their per-user limit from the same
                                        ' priority as the normal types; the credit settings change
                                        ' only the rate.
                                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                        Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                        If T_Users < 250 Then T_Users = 250

                                        ' Same comparison rules as the other upload passes,
                                        ' against the credit-adjusted values.
                                        If Math.Abs(Q.PCQ_Rate - TopTxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "src-address" Or
                                            Math.Abs(Q.PCQ_Burst_Rate - BurstTx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                            Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                            Dim C As New List(Of String)
                                            C.Add("/queue/type/set")
                                            C.Add("=numbers=" + Q.ID)
                                            C.Add("=kind=pcq")
                                            C.Add("=name=" + TName)
                                            C.Add("=pcq-burst-rate=" & BurstTx)
                                            ' The total limit is sent before the per-user limit in
                                            ' this command. Each attribute is its own word, and
                                            ' the values match those the comparison checks.
                                            C.Add("=pcq-total-limit=" & T_Users)
                                            C.Add("=pcq-limit=" & PQCLIMIT)
                                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                            C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                            C.Add("=pcq-classifier=src-address")
                                            C.Add("=pcq-rate=" & TopTxKbit)
                                            MyTik.Send3(C)
                                            Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                            If MyTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                        End If
                                        ' Marks the credit upload type as present for the credit
                                        ' add pass.
                                        Finded(Ti, 4) = True
                                    End If
                                    ' Ends the tariff scan at the first GUID match.
                                    Exit For
                                End If
                                Ti += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Update pass for credit download types (column 5), mirroring the credit upload
                ' pass with Rx values and dst-address.
                For Each Q In Queue_CREDIT_DOWN
                    Try
                        Dim tarifGUID = -1L
                        tarifGUID = GetStartIndex(Q.Name)(0)
                        If tarifGUID > -1 Then
                            Dim Ti = 0
                            For Each Tar In Tarifs
                                If Tar.GUID = tarifGUID Then
                                    ' The router ID is stored in the tariff's credit download slot
                                    ' before the Finded check.
                                    Tar.SetPCQ_Credit_DOWN_ID(Q.ID, MyConnection.GUID)
                                    Dim TName = "MikroBILL_" & ListName & "_CREDIT_DOWN_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                    If Not Finded(Ti, 5) Then
                                        Dim Creditsproz As Single = 1
                                        Dim TopRx As Long = 0
                                        Dim Pr As Integer = 8
                                        If Tar.LimitsOnOFF Then
                                            If Tar.UseTimeBilling Then
                                                TopRx = Tar.TimeBilling.TopRx24h(Now.Hour)
                                                ' The flat TopRx is restored only when the hourly
                                                ' priority is 0.
                                                If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = Tar.TopRx
                                                Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                            Else
                                                TopRx = Tar.TopRx
                                                Pr = Tar.Priority
                                            End If
                                        End If

                                        ' Example for type 0: TopRx 4000 at 50 percent gives 2000.
                                        ' With type 1 and CreditSpeedProz 3, TopRx becomes 3 *
                                        ' Kbit_Size.
                                        If Tar.CreditSpeedType = 0 Then
                                            Creditsproz = Tar.CreditSpeedProz / 100
                                            If Creditsproz = 0 Then Creditsproz = 1
                                            TopRx = CLng(TopRx * Creditsproz)
                                        Else
                                            Creditsproz = Tar.CreditSpeedProz * MyParams.Kbit_Size
                                            If Creditsproz = 0 Then Creditsproz = 1
                                            TopRx = CLng(Creditsproz)
                                        End If
                                        ' Example: TopRx 2000, Kbit_Size 1000, BurstProz 10 gives
                                        ' 2,000,000 + 200,000 = 2,200,000 while the router rate is
                                        ' non-zero.
                                        Dim BurstRx As Long = If(Q.PCQ_Rate = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * Tar.BurstProz * 10)
                                        If Tar.BurstProz = 0 Then BurstRx += 1
                                        If BurstRx > 4294967294 Then BurstRx = 4294967294
                                        Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopRx * 900)
                                        Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                                        If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                        Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                        If T_Users < 250 Then T_Users = 250

                                        ' Any difference in classifier, name, limits, burst time
                                        ' or threshold, or a rate or burst gap above 999, rewrites
                                        ' the credit download type.
                                        If Math.Abs(Q.PCQ_Rate - TopRxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "dst-address" Or
                                            Math.Abs(Q.PCQ_Burst_Rate - BurstRx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                            Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                            Dim C As New List(Of String)
                                            C.Add("/queue/type/set")
                                            C.Add("=numbers=" + Q.ID)
                                            C.Add("=kind=pcq")
                                            C.Add("=name=" + TName)
                                            C.Add("=pcq-burst-rate=" & BurstRx)
                                            C.Add("=pcq-total-limit=" & T_Users)
                                            C.Add("=pcq-limit=" & PQCLIMIT)
                                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                            C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                            C.Add("=pcq-classifier=dst-address")
                                            C.Add("=pcq-rate=" & TopRxKbit)
                                            MyTik.Send3(C)
                                            Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                            If MyTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                        End If
                                        ' Marks the credit download type as handled for the add
                                        ' pass.
                                        Finded(Ti, 5) = True
                                    End If
                                End If
                                ' No Exit For in this loop, so the scan continues through all
                                ' tariffs and each GUID match gets the ID stored.
                                Ti += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next



                ' Add pass for credit types, still inside the credit section condition. Each row
                ' is added only when its cell is False and either the tariff has QueueTree_CREDIT
                ' or the connection uses PCQ for simple queues.
                For Ti = 0 To Finded.GetLength(0) - 1
                    Try
                        ' Both sides of And are evaluated, so Tarifs(Ti) is read for every row of
                        ' Finded.
                        If Not Finded(Ti, 4) And (Tarifs(Ti).QueueTree_CREDIT Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim TarifInfo = Tarifs(Ti)
                            ' Creditsproz starts at 0 but is replaced in both branches below
                            ' before it is used.
                            Dim Creditsproz As Single = 0
                            Dim TName = "MikroBILL_" & ListName & "_CREDIT_UP_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                            Dim TopTx As Long = 0
                            Dim Pr As Integer = 8
                            If TarifInfo.LimitsOnOFF Then
                                If TarifInfo.UseTimeBilling Then
                                    TopTx = TarifInfo.TimeBilling.TopTx24h(Now.Hour)
                                    If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = TarifInfo.TopTx
                                    Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                                Else
                                    TopTx = TarifInfo.TopTx
                                    Pr = TarifInfo.Priority
                                End If
                            End If
                            ' Same credit rule as the update pass, so a newly added type matches
                            ' what the next run's comparison expects.
                            If TarifInfo.CreditSpeedType = 0 Then
                                Creditsproz = TarifInfo.CreditSpeedProz / 100
                                If Creditsproz = 0 Then Creditsproz = 1
                                TopTx = CLng(TopTx * Creditsproz)
                            Else
                                Creditsproz = TarifInfo.CreditSpeedProz * MyParams.Kbit_Size
                                If Creditsproz = 0 Then Creditsproz = 1
                                TopTx = CLng(Creditsproz)
                            End If
                            ' The zero test uses the credit-adjusted TopTx; with type 1 that value
                            ' is at least 1, so a burst rate and threshold are always sent for
                            ' fixed-rate credit types.
                            Dim BurstTx As Long = If(TopTx = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * TarifInfo.BurstProz * 10)
                            If TarifInfo.BurstProz = 0 Then BurstTx += 1
                            If BurstTx > 4294967294 Then BurstTx = 4294967294
                            Dim BurstThreshold As Long = If(TopTx = 0, 0, TopTx * 900)
                            Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                            If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                            Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                            Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                            If T_Users < 250 Then T_Users = 250
                            Dim C As New List(Of String)
                            C.Add("/queue/type/add")
                            C.Add("=kind=pcq")
                            C.Add("=name=" + TName)
                            C.Add("=pcq-burst-rate=" & BurstTx)
                            C.Add("=pcq-limit=" & PQCLIMIT)
                            C.Add("=pcq-total-limit=" & T_Users)
                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                            C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                            C.Add(("=pcq-classifier=src-address"))
                            C.Add("=pcq-rate=" & TopTxKbit)
                            MyTik.Send3(C)
                            Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            ' Records the new credit upload ID only when a reply line came back.
                            If Check.Count > 0 Then
                                Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                                TarifInfo.SetPCQ_Credit_UP_ID(MyMTRI.ID, MyConnection.GUID)
                            End If
                        End If
                        ' Credit download add for the same row, gated like the credit upload add.
                        If Not Finded(Ti, 5) And (Tarifs(Ti).QueueTree_CREDIT Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim TarifInfo = Tarifs(Ti)
                            Dim Creditsproz As Single = 0
                            Dim TName = "MikroBILL_" & ListName & "_CREDIT_DOWN_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                            Dim TopRx As Long = 0
                            Dim Pr As Integer = 8
                            If TarifInfo.LimitsOnOFF Then
                                If TarifInfo.UseTimeBilling Then
                                    TopRx = TarifInfo.TimeBilling.TopRx24h(Now.Hour)
                                    If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = TarifInfo.TopRx
                                    Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                                Else
                                    TopRx = TarifInfo.TopRx
                                    Pr = TarifInfo.Priority
                                End If
                            End If

                            ' Example for type 0: TopRx 1000 at 20 percent gives 200. Type 1
                            ' replaces TopRx with CreditSpeedProz * Kbit_Size.
                            If TarifInfo.CreditSpeedType = 0 Then
                                Creditsproz = TarifInfo.CreditSpeedProz / 100
                                If Creditsproz = 0 Then Creditsproz = 1
                                TopRx = CLng(TopRx * Creditsproz)
                            Else
                                Creditsproz = TarifInfo.CreditSpeedProz * MyParams.Kbit_Size
                                If Creditsproz = 0 Then Creditsproz = 1
                                TopRx = CLng(Creditsproz)
                            End If


                            ' Example: TopRx 200, Kbit_Size 1000, BurstProz 50 gives 200,000 +
                            ' 100,000 = 300,000; the threshold below is 180,000.
                            Dim BurstRx As Long = If(TopRx = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * TarifInfo.BurstProz * 10)
                            If TarifInfo.BurstProz = 0 Then BurstRx += 1
                            If BurstRx > 4294967294 Then BurstRx = 4294967294
                            Dim BurstThreshold As Long = If(TopRx = 0, 0, TopRx * 900)
                            Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                            If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                            Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                            Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                            If T_Users < 250 Then T_Users = 250
                            Dim C As New List(Of String)
                            C.Add("/queue/type/add")
                            C.Add("=kind=pcq")
                            C.Add("=name=" + TName)
                            C.Add("=pcq-burst-rate=" & BurstRx)
                            C.Add("=pcq-limit=" & PQCLIMIT)
                            C.Add("=pcq-total-limit=" & T_Users)
                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                            C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                            C.Add("=pcq-classifier=dst-address")
                            C.Add("=pcq-rate=" & TopRxKbit)
                            MyTik.Send3(C)
                            Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            ' The first reply line yields the new entry's ID, which is stored in
                            ' the tariff's credit download slot.
                            If Check.Count > 0 Then
                                Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                                TarifInfo.SetPCQ_Credit_DOWN_ID(MyMTRI.ID, MyConnection.GUID)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If

            ' The turbo section runs only when the connection creates address lists for turbo or
            ' uses PCQ for simple queues; otherwise columns 6 and 7 are left untouched.
            If MyConnection.Address_Lists_CreateFor_Turbo Or MyConnection.UsePCQforSimpleQueues Then
                For Each Q In Queue_TURBO_UP
                    Try
                        Dim tarifGUID = -1L
                        tarifGUID = GetStartIndex(Q.Name)(0)
                        If tarifGUID > -1 Then
                            Dim Ti = 0
                            For Each Tar In Tarifs
                                If Tar.GUID = tarifGUID Then
                                    ' Registers the router ID in the tariff's turbo upload slot
                                    ' for this connection.
                                    Tar.SetPCQ_Turbo_UP_ID(Q.ID, MyConnection.GUID)
                                    Dim TName = "MikroBILL_" & ListName & "_TURBO_UP_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                    If Not Finded(Ti, 6) Then
                                        ' Turbo settings are read from the tariff's Turbo object,
                                        ' so a tariff whose Turbo is Nothing throws here and is
                                        ' logged by this queue type's Catch.
                                        Dim Turbo As Settings.TurboInfo = Tar.Turbo
                                        Dim TopTx As Long = 0
                                        Dim Pr As Integer = 8
                                        If Tar.LimitsOnOFF Then
                                            If Tar.UseTimeBilling Then
                                                TopTx = Tar.TimeBilling.TopTx24h(Now.Hour)
                                                ' An hourly priority of 0 restores the flat TopTx
                                                ' before the turbo increase is applied.
                                                If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = Tar.TopTx
                                                Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                            Else
                                                TopTx = Tar.TopTx
                                                Pr = Tar.Priority
                                            End If
                                        End If
                                        ' Turbo type 0 raises the rate by TurboProzTx percent on
                                        ' top of the normal rate. For example, 2000 with 50 gives
                                        ' CLng(2000 * 1.5) = 3000. A rate of 0 stays 0 whatever
                                        ' the percentage.
                                        If Turbo.TurboType = 0 Then
                                            TopTx = CLng(TopTx * ((Turbo.TurboProzTx / 100) + 1))
                                        Else
                                            ' Any other turbo type adds a fixed TurboProzTx *
                                            ' Kbit_Size to the normal rate. For example, 2000 plus
                                            ' 5 * 1000 gives 7000, which is scaled by Kbit_Size
                                            ' again for pcq-rate.
                                            TopTx = CLng(TopTx + Turbo.TurboProzTx * MyParams.Kbit_Size)
                                        End If
                                        ' Example: TopTx 3000, Kbit_Size 1000, BurstProz 20 gives
                                        ' 3,000,000 + 600,000 = 3,600,000, or 0 when the router's
                                        ' rate is 0.
                                        Dim BurstTx As Long = If(Q.PCQ_Rate = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * Tar.BurstProz * 10)
                                        If Tar.BurstProz = 0 Then BurstTx += 1
                                        If BurstTx > 4294967294 Then BurstTx = 4294967294
                                        Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopTx * 900)
                                        Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                                        If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                                        ' Priority and so the pcq-limit are not changed by turbo;
                                        ' only the rate is raised.
                                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                        Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                        If T_Users < 250 Then T_Users = 250

                                        ' Same comparison rules as the other upload passes,
                                        ' against the turbo-raised values.
                                        If Math.Abs(Q.PCQ_Rate - TopTxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "src-address" Or
                                            Math.Abs(Q.PCQ_Burst_Rate - BurstTx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                            Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                            Dim C As New List(Of String)
                                            C.Add("/queue/type/set")
                                            C.Add("=numbers=" + Q.ID)
                                            C.Add("=kind=pcq")
                                            C.Add("=name=" + TName)
                                            C.Add("=pcq-burst-rate=" & BurstTx)
                                            C.Add("=pcq-limit=" & PQCLIMIT)
                                            C.Add("=pcq-total-limit=" & T_Users)
                                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                            C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                            C.Add("=pcq-classifier=src-address")
                                            C.Add("=pcq-rate=" & TopTxKbit)
                                            MyTik.Send3(C)
                                            Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                            If MyTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                        End If
                                        ' Marks the turbo upload type as present so the turbo add
                                        ' pass skips it.
                                        Finded(Ti, 6) = True
                                    End If
                                    ' Stops the tariff scan at the first GUID match.
                                    Exit For
                                End If
                                Ti += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Update pass for turbo download types (column 7), mirroring the turbo upload pass
                ' with TurboProzRx and dst-address.
                For Each Q In Queue_TURBO_DOWN
                    Try
                        Dim tarifGUID = -1L
                        tarifGUID = GetStartIndex(Q.Name)(0)
                        If tarifGUID > -1 Then
                            Dim Ti = 0
                            For Each Tar In Tarifs
                                If Tar.GUID = tarifGUID Then
                                    ' Stores the router ID in the tariff's turbo download slot
                                    ' through SetPCQ_PCQ_Turbo_DOWN_ID, the same setter the add
                                    ' pass uses.
                                    Tar.SetPCQ_PCQ_Turbo_DOWN_ID(Q.ID, MyConnection.GUID)
                                    Dim TName = "MikroBILL_" & ListName & "_TURBO_DOWN_" & Tar.NameToMangle & "|" & Tar.GUID.ToString()
                                    If Not Finded(Ti, 7) Then
                                        Dim Pr As Integer = 8
                                        Dim TopRx As Long = 0
                                        If Tar.LimitsOnOFF Then
                                            If Tar.UseTimeBilling Then
                                                TopRx = Tar.TimeBilling.TopRx24h(Now.Hour)
                                                ' The flat TopRx is restored when the hourly
                                                ' priority is 0, before the turbo increase.
                                                If Tar.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRx = Tar.TopRx
                                                Pr = Tar.TimeBilling.Priority24h(Now.Hour)
                                            Else
                                                TopRx = Tar.TopRx
                                                Pr = Tar.Priority
                                            End If
                                        End If
                                        Dim Turbo As Settings.TurboInfo = Tar.Turbo
                                        ' Turbo for downloads uses TurboProzRx, which is separate
                                        ' from the upload percentage, so the two directions can be
                                        ' raised by different amounts.
                                        If Turbo.TurboType = 0 Then
                                            ' Example: TopRx 4000 with 25 percent gives CLng(4000
                                            ' * 1.25) = 5000.
                                            TopRx = CLng(TopRx * ((Turbo.TurboProzRx / 100) + 1))
                                        Else
                                            ' Example: TopRx 4000 plus 2 * Kbit_Size 1000 gives
                                            ' 6000. With limits off this still yields a non-zero
                                            ' rate of 2000.
                                            TopRx = CLng(TopRx + Turbo.TurboProzRx * MyParams.Kbit_Size)
                                        End If
                                        ' Example: TopRx 5000, Kbit_Size 1000, BurstProz 10 gives
                                        ' 5,000,000 + 500,000 = 5,500,000 while the router's rate
                                        ' is non-zero.
                                        Dim BurstRx As Long = If(Q.PCQ_Rate = 0, 0, TopRx * MyParams.Kbit_Size + TopRx * Tar.BurstProz * 10)
                                        If Tar.BurstProz = 0 Then BurstRx += 1
                                        If BurstRx > 4294967294 Then BurstRx = 4294967294
                                        Dim BurstThreshold As Long = If(Q.PCQ_Rate = 0, 0, TopRx * 900)
                                        Dim TopRxKbit As Long = If(TopRx = 0, TopRx, TopRx * MyParams.Kbit_Size)
                                        If TopRxKbit > 4294967293 Then TopRxKbit = 4294967293
                                        Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                                        Dim T_Users As Integer = PQCLIMIT * Tar.UsersFromTarif.Count
                                        If T_Users < 250 Then T_Users = 250

                                        ' Any mismatch beyond the 999 tolerance, or any
                                        ' exact-field difference, rewrites the turbo download
                                        ' type.
                                        If Math.Abs(Q.PCQ_Rate - TopRxKbit * 0.001) > 999 Or Q.PCQ_Classifier <> "dst-address" Or
                                            Math.Abs(Q.PCQ_Burst_Rate - BurstRx) > 999 Or Not Q.PCQ_Burst_Threshold = BurstThreshold Or Not Q.PCQ_Burst_Time = If(Tar.BurstTime < 1, 1, Tar.BurstTime) Or
                                            Not TName = Q.Name Or Not Q.PCQ_Total_Limit = T_Users Or Not Q.PCQ_Limit = PQCLIMIT Then
                                            Dim C As New List(Of String)
                                            C.Add("/queue/type/set")
                                            C.Add("=numbers=" + Q.ID)
                                            C.Add("=kind=pcq")
                                            C.Add("=name=" + TName)
                                            C.Add("=pcq-burst-rate=" & BurstRx)
                                            C.Add("=pcq-limit=" & PQCLIMIT)
                                            C.Add("=pcq-total-limit=" & T_Users)
                                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                                            C.Add("=pcq-burst-time=" & If(Tar.BurstTime < 1, 1, Tar.BurstTime))
                                            C.Add("=pcq-classifier=dst-address")
                                            C.Add("=pcq-rate=" & TopRxKbit)
                                            MyTik.Send3(C)
                                            Dim Check = MyTik.ReadToEnd(False, 0L, False, False)
                                            If MyTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                        End If
                                        ' Marks the turbo download type as handled for the add
                                        ' pass.
                                        Finded(Ti, 7) = True
                                    End If
                                End If
                                ' No Exit For here, so every tariff sharing the GUID is visited.
                                Ti += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next


                ' Add pass for turbo types. Each row is added only when its cell is False and
                ' either the tariff has QueueTree_TURBO or the connection uses PCQ for simple
                ' queues.
                For Ti = 0 To Finded.GetLength(0) - 1
                    Try
                        ' And evaluates both operands, so a Finded row with no matching tariff
                        ' throws and is logged for that row.
                        If Not Finded(Ti, 6) And (Tarifs(Ti).QueueTree_TURBO Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim TarifInfo = Tarifs(Ti)
                            Dim TName = "MikroBILL_" & ListName & "_TURBO_UP_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                            Dim TopTx As Long = 0
                            Dim Pr As Integer = 8
                            If TarifInfo.LimitsOnOFF Then
                                If TarifInfo.UseTimeBilling Then
                                    TopTx = TarifInfo.TimeBilling.TopTx24h(Now.Hour)
                                    If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopTx = TarifInfo.TopTx
                                    Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                                Else
                                    TopTx = TarifInfo.TopTx
                                    Pr = TarifInfo.Priority
                                End If
                            End If
                            ' The same Turbo object drives both the update and the add pass, so an
                            ' added type matches the next comparison as long as the settings and
                            ' the hour do not change.
                            Dim Turbo As Settings.TurboInfo = TarifInfo.Turbo
                            ' Example: TopTx 1000 with TurboProzTx 100 gives CLng(1000 * 2) =
                            ' 2000. Type 1 adds TurboProzTx * Kbit_Size instead.
                            If Turbo.TurboType = 0 Then
                                TopTx = CLng(TopTx * ((Turbo.TurboProzTx / 100) + 1))
                            Else
                                TopTx = CLng(TopTx + Turbo.TurboProzTx * MyParams.Kbit_Size)
                            End If

                            ' With limits off and turbo type 1, TopTx equals the added amount, so
                            ' a non-zero burst rate and threshold are sent even though the tariff
                            ' itself has no rate.
                            Dim BurstTx As Long = If(TopTx = 0, 0, TopTx * MyParams.Kbit_Size + TopTx * TarifInfo.BurstProz * 10)
                            If TarifInfo.BurstProz = 0 Then BurstTx += 1
                            If BurstTx > 4294967294 Then BurstTx = 4294967294
                            Dim BurstThreshold As Long = If(TopTx = 0, 0, TopTx * 900)
                            Dim TopTxKbit As Long = If(TopTx = 0, TopTx, TopTx * MyParams.Kbit_Size)
                            If TopTxKbit > 4294967293 Then TopTxKbit = 4294967293
                            Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                            Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                            If T_Users < 250 Then T_Users = 250
                            Dim C As New List(Of String)
                            C.Add("/queue/type/add")
                            C.Add("=kind=pcq")
                            C.Add("=name=" + TName)
                            C.Add("=pcq-burst-rate=" & BurstTx)
                            C.Add("=pcq-limit=" & PQCLIMIT)
                            C.Add("=pcq-total-limit=" & T_Users)
                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                            C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                            C.Add(("=pcq-classifier=src-address"))
                            C.Add("=pcq-rate=" & TopTxKbit)
                            MyTik.Send3(C)
                            Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            ' Stores the new turbo upload ID only when the router returned a reply
                            ' line.
                            If Check.Count > 0 Then
                                Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                                TarifInfo.SetPCQ_Turbo_UP_ID(MyMTRI.ID, MyConnection.GUID)
                            End If
                        End If

                        ' Turbo download add for the same row, gated like the turbo upload add and
                        ' run whether or not that add succeeded.
                        If Not Finded(Ti, 7) And (Tarifs(Ti).QueueTree_TURBO Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim TarifInfo = Tarifs(Ti)
                            Dim TName = "MikroBILL_" & ListName & "_TURBO_DOWN_" & TarifInfo.NameToMangle & "|" & TarifInfo.GUID.ToString()
                            Dim TopRX As Long = 0
                            Dim Pr As Integer = 8
                            If TarifInfo.LimitsOnOFF Then
                                If TarifInfo.UseTimeBilling Then
                                    TopRX = TarifInfo.TimeBilling.TopRx24h(Now.Hour)
                                    ' The flat TopRx is used when the hourly priority is 0.
                                    If TarifInfo.TimeBilling.Priority24h(Now.Hour) = 0 Then TopRX = TarifInfo.TopRx
                                    Pr = TarifInfo.TimeBilling.Priority24h(Now.Hour)
                                Else
                                    TopRX = TarifInfo.TopRx
                                    Pr = TarifInfo.Priority
                                End If
                            End If
                            ' Example: TopRx 2000, type 0 with TurboProzRx 50, gives 3000; type 1
                            ' with TurboProzRx 3 and Kbit_Size 1000 gives 5000.
                            Dim Turbo As Settings.TurboInfo = TarifInfo.Turbo
                            If Turbo.TurboType = 0 Then
                                TopRX = CLng(TopRX * ((Turbo.TurboProzRx / 100) + 1))
                            Else
                                TopRX = CLng(TopRX + Turbo.TurboProzRx * MyParams.Kbit_Size)
                            End If

                            ' Example: TopRx 3000, Kbit_Size 1000, BurstProz 50 gives 3,000,000 +
                            ' 1,500,000 = 4,500,000; the threshold below gives 2,700,000.
                            Dim BurstRX As Long = If(TopRX = 0, 0, TopRX * MyParams.Kbit_Size + TopRX * TarifInfo.BurstProz * 10)
                            If TarifInfo.BurstProz = 0 Then BurstRX += 1
                            If BurstRX > 4294967294 Then BurstRX = 4294967294
                            Dim BurstThreshold As Long = If(TopRX = 0, 0, TopRX * 900)
                            Dim TopRXKbit As Long = If(TopRX = 0, TopRX, TopRX * MyParams.Kbit_Size)
                            If TopRXKbit > 4294967293 Then TopRXKbit = 4294967293
                            Dim PQCLIMIT As Integer = CInt((Pr - 1) * 4.286 + 20)
                            Dim T_Users As Integer = PQCLIMIT * TarifInfo.UsersFromTarif.Count
                            If T_Users < 250 Then T_Users = 250
                            Dim C As New List(Of String)
                            C.Add("/queue/type/add")
                            C.Add("=kind=pcq")
                            C.Add("=name=" + TName)
                            C.Add("=pcq-burst-rate=" & BurstRX)
                            C.Add("=pcq-limit=" & PQCLIMIT)
                            C.Add("=pcq-total-limit=" & T_Users)
                            C.Add("=pcq-burst-threshold=" & BurstThreshold)
                            C.Add("=pcq-burst-time=" & If(TarifInfo.BurstTime < 1, 1, TarifInfo.BurstTime))
                            C.Add("=pcq-classifier=dst-address")
                            C.Add("=pcq-rate=" & TopRXKbit)
                            MyTik.Send3(C)
                            Dim Check As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            ' The new turbo download ID is taken from the first reply line and
                            ' stored on the tariff for this connection.
                            If Check.Count > 0 Then
                                Dim MyMTRI = MTstackF.FindParams(Check(0), Nothing)
                                TarifInfo.SetPCQ_PCQ_Turbo_DOWN_ID(MyMTRI.ID, MyConnection.GUID)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                '-----------------------------------
            End If

        Catch ex As Exception
            ' Logs anything that escaped the inner handlers. Whatever was sent before the failure
            ' stays applied on the router.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
