' Brings the router's PCQ queue types into line with the billing tariffs, for eight kinds of type
' per tariff: normal, blocked, credit and turbo, each with an upload (src-address) and a download
' (dst-address) form. For each existing queue type passed in, the tariff is found by matching a
' GUID taken from the queue name. The expected rate, burst, limits and name are then worked out
' from the tariff and the current weekday and hour, and a /queue/type/set is sent only when the
' router's values differ. The Finded matrix has one row per tariff position and one column per
' kind, and it records which pairs were matched; later passes send /queue/type/add for each
' unmarked pair and store the new ID on the tariff. Credit and turbo sections run only when their
' connection flags ask for them, and a lost connection ends the whole run at once.
Imports System.Text
Imports MySqlConnector

Namespace ZentaLia
Partial Friend Class SyncStates
    ''' <summary>
    ''' Finded is indexed as Finded(u, c): row u stands for Tarifs(u), so both must share the same
    ''' order. Columns 0 to 7 mean UP, DOWN, BLOCKED_UP, BLOCKED_DOWN, CREDIT_UP, CREDIT_DOWN,
    ''' TURBO_UP and TURBO_DOWN, so the matrix needs at least eight columns. A cell that is already
    ''' True on entry counts as done, so that type is neither checked nor added. The Queue_* lists
    ''' hold the router's current types of each kind, ListName goes into every generated name,
    ''' MyConnection supplies the GUID stored with every ID plus the feature flags, and MyTik
    ''' carries every command.
    ''' </summary>
    Sub MakeQueueTypes(Finded As Boolean(,), Queue_UP As List(Of MTRI), Queue_DOWN As List(Of MTRI), Queue_BLOCKED_UP As List(Of MTRI), Queue_BLOCKED_DOWN As List(Of MTRI), Tarifs As List(Of Settings.TarifInfo), ListName As String, Queue_CREDIT_UP As List(Of MTRI), Queue_CREDIT_DOWN As List(Of MTRI), Queue_TURBO_UP As List(Of MTRI), Queue_TURBO_DOWN As List(Of MTRI), MyConnection As Settings.Connection, MyTik As MikroTik)
        Dim Commands As New List(Of StringBuilder)
        Try
            ' .NET's DayOfWeek counts Sunday as 0. Shifting by one and wrapping -1 to 6 gives
            ' Monday 0, Tuesday 1 ... Saturday 5 and Sunday 6, which is the first index into the
            ' 24-hour time-billing tables used throughout.
            Dim dayOfWeek = CInt(Now.DayOfWeek) - 1
            If dayOfWeek < 0 Then dayOfWeek = 6
            ' Hour 0 to 23 is the second index into those tables. Day and hour are read once, so
            ' every tariff and every kind of type in this call uses the same time slot, even if
            ' the run takes a while.
            Dim hours = Now.Hour
            '================
            '------PCQ UP----
            For Each iQ In Queue_UP
                ' Each queue gets its own Try, so an exception while handling one queue is logged
                ' and the loop carries on with the next queue instead of abandoning the remaining
                ' kinds.
                Try
                    Dim startIndex = -1L
                    ' Element 0 of Core_Base.GetStartIndex for the queue name is the value
                    ' compared with tariff GUIDs. Only values of zero or more are looked up, so a
                    ' queue whose result is negative is left untouched, marks no Finded cell and
                    ' gets no ID stored.
                    startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                    If startIndex > -1 Then

                        ' u follows the position of iT in Tarifs so it can address the matching
                        ' Finded row. It is advanced after each non-matching tariff; on a match
                        ' the Exit For leaves u at the matched position.
                        Dim u = 0
                        For Each iT In Tarifs
                            If iT.GUID = startIndex Then
                                ' The router's ID is stored on the tariff for this connection
                                ' before the Finded check. If two queues carry the same GUID, both
                                ' IDs reach SetPCQ_UP_ID, the later one last, while only the first
                                ' has its parameters compared.
                                iT.SetPCQ_UP_ID(iQ.ID, MyConnection.GUID)
                                ' Expected name: the MikroBILL_ prefix, the list name, the kind,
                                ' NameToMangle, then a bar and the GUID. For example, ListName
                                ' "L", NameToMangle "Basic" and GUID 7 give
                                ' "MikroBILL_L_UP_Basic|7". A differing name alone is enough to
                                ' trigger a set, which renames the type.
                                Dim tarifName = "MikroBILL_" & ListName & "_UP_" & iT.NameToMangle & "|" & iT.GUID


                                ' True means this tariff's UP type was already handled by an
                                ' earlier queue in this call, or was marked by the caller. A
                                ' duplicate queue for the same tariff is then neither compared nor
                                ' updated.
                                If Not Finded(u, 0) Then

                                    ' d is the speed figure and p the priority used for the queue
                                    ' limits. With LimitsOnOFF off they stay at 0 and 8, which
                                    ' later gives a rate of 0 and a per-flow limit of 50.
                                    Dim d As Long = 0I
                                    Dim p As Integer = 8


                                    If iT.LimitsOnOFF Then
                                        If iT.UseTimeBilling Then
                                            ' With time billing, speed and priority come from the
                                            ' [dayOfWeek, hours] slot of the 24-hour tables
                                            ' instead of the fixed TopTx and Priority values.
                                            d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                            ' In this UP update loop, a zero speed slot falls back
                                            ' to the fixed TopTx while the priority is still taken
                                            ' from the slot. The other loops fall back to the
                                            ' fixed speed when the priority slot is zero instead.
                                            If d = 0 Then d = iT.TopTx
                                            p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                        Else
                                            d = iT.TopTx
                                            p = iT.Priority
                                        End If
                                    End If

                                    ' Burst rate is the base rate d × Kbit_Size plus a burst share
                                    ' of d × BurstProz × 10. For example, d = 1000 and BurstProz =
                                    ' 20 give 1000 × Kbit_Size + 200000. It is forced to 0 when
                                    ' the router's current pcq-rate is 0, so a type that has no
                                    ' rate on the router is expected to have no burst rate either.
                                    Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                    ' With no burst percentage the burst rate is set one above the
                                    ' base. For example, d = 1000 gives 1000 × Kbit_Size + 1, or
                                    ' just 1 when it was forced to 0 above. This happens before
                                    ' the cap, so the cap still bounds the result.
                                    If iT.BurstProz = 0 Then burst_rate += 1L

                                    ' The cap holds the burst rate at 4294967294, two below 2^32.
                                    ' The rate cap below is one lower, so when both are capped the
                                    ' burst rate still stays one above the rate.
                                    If burst_rate > 4294967294L Then
                                        burst_rate = 4294967294L
                                    End If
                                    ' The threshold is d × 900; for example, d = 1000 gives
                                    ' 900000. Like the burst rate, it is 0 whenever the router's
                                    ' current pcq-rate is 0.
                                    Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                    ' Rate is d × Kbit_Size. The d = 0 branch yields 0, which
                                    ' happens when LimitsOnOFF is off or the chosen speed is zero.
                                    Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                    If rate > 4294967293L Then
                                        rate = 4294967293L
                                    End If

                                    ' The per-flow queue limit grows linearly with the priority
                                    ' number. p = 1 gives 20, p = 8 gives CInt(50.002) = 50, and a
                                    ' priority of 0 from an empty time slot gives CInt(15.714) =
                                    ' 16.
                                    Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                    ' The total limit is the per-flow limit times the tariff's
                                    ' user count, with a floor of 250. For example, 50 × 3 = 150
                                    ' is raised to 250, 50 × 10 = 500 stays, and a tariff with no
                                    ' users gets 250.
                                    Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                    If p_total_limit < 250 Then p_total_limit = 250

                                    ' A set is sent when any router value differs from the
                                    ' expected one. The expected rate is divided by 1000 before
                                    ' comparing, with a tolerance of 999, so an expected 5000000
                                    ' matches a stored 5000 up to 5999. Burst rate is compared
                                    ' unscaled with the same tolerance. Threshold, burst time
                                    ' (expected to be at least 1), name, classifier and both
                                    ' limits must match exactly.
                                    If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                    iQ.PCQ_Classifier <> "src-address" Or
                                    Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                            iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                            iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                        ' The set addresses the type by its router ID and rewrites
                                        ' every PCQ parameter, not only the one that differed.
                                        ' Burst time is sent as at least 1, in line with the
                                        ' comparison above.
                                        Dim queue = New List(Of String)
                                        queue.Add("/queue/type/set")
                                        queue.Add("=numbers=" & iQ.ID)
                                        queue.Add("=kind=pcq")
                                        queue.Add("=name=" & tarifName)
                                        queue.Add("=pcq-rate=" & rate)
                                        queue.Add("=pcq-burst-rate=" & burst_rate)
                                        queue.Add("=pcq-limit=" & p_limit)
                                        queue.Add("=pcq-total-limit=" & p_total_limit)
                                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                        queue.Add("=pcq-classifier=src-address")
                                        ' Send3 transmits the command and ReadToEnd consumes the
                                        ' reply. The reply is not examined, so a set the router
                                        ' refuses still leads to the cell being marked.
                                        MyTik.Send3(queue)
                                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                        ' If the connection is lost, the sub returns at once.
                                        ' Later queues, the add passes and the credit and turbo
                                        ' sections do not run in this call, and cells not yet
                                        ' marked stay False.
                                        If Not MyTik.Connected Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Return
                                        End If
                                    End If

                                    ' The cell is marked whether or not a set was needed, so the
                                    ' add pass below skips this tariff's UP type.
                                    Finded(u, 0) = True
                                End If

                                ' The first tariff with this GUID wins; later tariffs sharing the
                                ' GUID are not looked at for this queue.
                                Exit For
                            End If
                            u += 1
                        Next
                    End If
                Catch ex As Exception
                    ' The error is logged without rethrowing, and the loop moves on to the next
                    ' queue.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            '=================
            '=============
            '------PCQ DOWN----
            For Each iQ In Queue_DOWN
                ' Same procedure as the UP loop, but with column 1, the TopRx speeds,
                ' SetPCQ_DOWN_ID and the dst-address classifier.
                Try
                    Dim startIndex = -1L
                    startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                    If startIndex > -1 Then

                        Dim u = 0
                        For Each iT In Tarifs
                            If iT.GUID = startIndex Then
                                ' As with UP, the ID is stored before the Finded check, so a
                                ' duplicate queue for an already marked tariff still has its ID
                                ' passed on.
                                iT.SetPCQ_DOWN_ID(iQ.ID, MyConnection.GUID)
                                Dim tarifName = "MikroBILL_" & ListName & "_DOWN_" & iT.NameToMangle & "|" & iT.GUID


                                ' Column 1 tracks the DOWN type. Once it is marked, another queue
                                ' naming the same tariff is skipped apart from the ID store above.
                                If Not Finded(u, 1) Then

                                    Dim d As Long = 0I
                                    Dim p As Integer = 8


                                    If iT.LimitsOnOFF Then
                                        If iT.UseTimeBilling Then
                                            d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                            ' For download, the fixed TopRx replaces the slot
                                            ' speed when the priority slot is zero, not when the
                                            ' speed slot is zero. The priority is still read from
                                            ' the slot, so p becomes 0 and p_limit becomes 16.
                                            If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                d = iT.TopRx
                                            End If
                                            p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                        Else
                                            d = iT.TopRx
                                            p = iT.Priority
                                        End If
                                    End If


                                    ' The burst maths is the same as for UP; with the router's
                                    ' pcq-rate at 0, it gives 0, or 1 when BurstProz is 0.
                                    Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                    If iT.BurstProz = 0 Then burst_rate += 1L
                                    If burst_rate > 4294967294L Then
                                        burst_rate = 4294967294L
                                    End If
                                    Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                    Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                    If rate > 4294967293L Then
                                        rate = 4294967293L
                                    End If

                                    ' For example, priority 3 gives CInt(2 × 4.286 + 20) =
                                    ' CInt(28.572) = 29. With 12 users the total limit is 348,
                                    ' which is above the 250 floor.
                                    Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                    Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                    If p_total_limit < 250 Then p_total_limit = 250

                                    ' The download type expects the dst-address classifier. Any
                                    ' other value, src-address included, forces a set even when
                                    ' all numbers agree.
                                    If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                    iQ.PCQ_Classifier <> "dst-address" Or
                                    Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                            iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                            iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                        Dim queue = New List(Of String)
                                        queue.Add("/queue/type/set")
                                        queue.Add("=numbers=" & iQ.ID)
                                        queue.Add("=kind=pcq")
                                        queue.Add("=name=" & tarifName)
                                        queue.Add("=pcq-burst-rate=" & burst_rate)
                                        queue.Add("=pcq-limit=" & p_limit)
                                        queue.Add("=pcq-total-limit=" & p_total_limit)
                                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                        queue.Add("=pcq-classifier=dst-address")
                                        ' pcq-rate is sent last here. The attribute order differs
                                        ' from the UP set, but every parameter is still present.
                                        queue.Add("=pcq-rate=" & rate)
                                        MyTik.Send3(queue)
                                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                        If Not MyTik.Connected Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Return
                                        End If
                                    End If

                                    ' Marks the DOWN type of this tariff, so the add pass leaves
                                    ' it alone.
                                    Finded(u, 1) = True
                                End If
                            End If

                            ' This loop has no Exit For, so scanning continues after a match and u
                            ' keeps counting. Another tariff sharing the GUID would be handled
                            ' with its own row and also get this ID.
                            u += 1
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next


            ' Add pass for normal types. Every row whose UP or DOWN cell is still False gets a new
            ' type. Unlike the blocked, credit and turbo passes, no tariff or connection flag is
            ' checked first. Rows run over Finded's first dimension, so Tarifs(u) must exist for
            ' each row.
            For u = 0 To Finded.GetLength(0) - 1
                Try
                    If Not Finded(u, 0) Then
                        Dim iT = Tarifs(u)
                        ' The name is built the same way as in the update loop, so after this add
                        ' the next call's update loop can find the new type and compare it.
                        Dim tarifName = "MikroBILL_" & ListName & "_UP_" & iT.NameToMangle & "|" & iT.GUID

                        Dim d As Long = 0I
                        Dim p As Integer = 8

                        If iT.LimitsOnOFF Then
                            If iT.UseTimeBilling Then
                                ' Here, as in the download loop, a zero priority slot selects the
                                ' fixed TopTx. This differs from the UP update loop, which checks
                                ' the speed slot.
                                d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                    d = iT.TopTx
                                End If
                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                            Else
                                d = iT.TopTx
                                p = iT.Priority
                            End If
                        End If


                        ' With no existing queue, the zero cases depend on d rather than the
                        ' router's pcq-rate. A zero speed gives a burst rate of 0 (then 1 if
                        ' BurstProz is 0) and a threshold of 0, while any nonzero d gets the full
                        ' burst values.
                        Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                        If iT.BurstProz = 0 Then burst_rate += 1L
                        If burst_rate > 4294967294L Then
                            burst_rate = 4294967294L
                        End If
                        Dim burst_threshold = If(d = 0, 0I, d * 900I)
                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                        If rate > 4294967293L Then
                            rate = 4294967293L
                        End If

                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                        If p_total_limit < 250 Then p_total_limit = 250

                        Dim queue = New List(Of String)
                        ' An add has no numbers attribute; the router assigns the ID, which comes
                        ' back in the reply read below.
                        queue.Add("/queue/type/add")
                        queue.Add("=kind=pcq")
                        queue.Add("=name=" & tarifName)
                        queue.Add("=pcq-burst-rate=" & burst_rate)
                        queue.Add("=pcq-limit=" & p_limit)
                        queue.Add("=pcq-total-limit=" & p_total_limit)
                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                        queue.Add("=pcq-classifier=src-address")
                        queue.Add("=pcq-rate=" & rate)
                        MyTik.Send3(queue)
                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                        ' A lost connection stops the run here too. Rows after this one get no
                        ' types in this call.
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Return
                        End If
                        ' The first reply sentence goes through MTstackF.FindParams, and its ID is
                        ' stored on the tariff for this connection. With an empty reply, no ID is
                        ' stored.
                        If ret.Count > 0 Then
                            Dim q = MTstackF.FindParams(ret(0), Nothing)
                            iT.SetPCQ_UP_ID(q.ID, MyConnection.GUID)
                        End If
                    End If

                    ' The DOWN add for the same row runs inside the same Try. An exception while
                    ' adding the UP type therefore also skips this tariff's DOWN add in this call.
                    If Not Finded(u, 1) Then
                        Dim iT = Tarifs(u)
                        Dim tarifName = "MikroBILL_" & ListName & "_DOWN_" & iT.NameToMangle & "|" & iT.GUID

                        Dim d As Long = 0I
                        Dim p As Integer = 8

                        If iT.LimitsOnOFF Then
                            If iT.UseTimeBilling Then
                                d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                    d = iT.TopRx
                                End If
                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                            Else
                                d = iT.TopRx
                                p = iT.Priority
                            End If
                        End If


                        ' Same derivation as for UP, using the download speeds. For example, d =
                        ' 2000 with BurstProz = 10 gives 2000 × Kbit_Size + 200000 and a threshold
                        ' of 1800000.
                        Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                        If iT.BurstProz = 0 Then burst_rate += 1L
                        If burst_rate > 4294967294L Then
                            burst_rate = 4294967294L
                        End If
                        Dim burst_threshold = If(d = 0, 0I, d * 900I)
                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                        If rate > 4294967293L Then
                            rate = 4294967293L
                        End If

                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                        If p_total_limit < 250 Then p_total_limit = 250

                        Dim queue = New List(Of String)
                        queue.Add("/queue/type/add")
                        queue.Add("=kind=pcq")
                        queue.Add("=name=" & tarifName)
                        queue.Add("=pcq-burst-rate=" & burst_rate)
                        queue.Add("=pcq-limit=" & p_limit)
                        queue.Add("=pcq-total-limit=" & p_total_limit)
                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                        ' The download type classifies by dst-address, matching what the DOWN
                        ' update loop expects, so the next call will not reissue a set just for
                        ' the classifier.
                        queue.Add("=pcq-classifier=dst-address")
                        queue.Add("=pcq-rate=" & rate)
                        MyTik.Send3(queue)
                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Return
                        End If
                        If ret.Count > 0 Then
                            Dim q = MTstackF.FindParams(ret(0), Nothing)
                            ' Stores the new download ID with SetPCQ_DOWN_ID, the same store the
                            ' DOWN update loop uses for existing types.
                            iT.SetPCQ_DOWN_ID(q.ID, MyConnection.GUID)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '============
            '------PCQ BLOCKED UP ---
            For Each iQ In Queue_BLOCKED_UP
                ' Blocked types follow the normal flow with column 2, the BLOCKED_UP name and
                ' SetPCQ_Blocled_UP_ID. The speed is replaced by the blocked-access speed before
                ' the rate maths.
                Try
                    Dim startIndex = -1L
                    startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                    If startIndex > -1 Then

                        Dim u = 0
                        For Each iT In Tarifs
                            If iT.GUID = startIndex Then
                                ' As in the other loops, the ID is stored for any queue with this
                                ' GUID, before the Finded check.
                                iT.SetPCQ_Blocled_UP_ID(iQ.ID, MyConnection.GUID)
                                Dim tarifName = "MikroBILL_" & ListName & "_BLOCKED_UP_" & iT.NameToMangle & "|" & iT.GUID

                                If Not Finded(u, 2) Then

                                    ' kB is the blocked-access factor or absolute speed. It is
                                    ' Single, so products with large d are rounded to Single
                                    ' precision before CLng.
                                    Dim kB As Single = 1.0

                                    Dim d As Long = 0I
                                    Dim p As Integer = 8

                                    If iT.LimitsOnOFF Then
                                        If iT.UseTimeBilling Then
                                            ' The base speed is picked as in the download loops:
                                            ' the fixed TopTx takes over only when the priority
                                            ' slot is zero.
                                            d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                            If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                d = iT.TopTx
                                            End If
                                            p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                        Else
                                            d = iT.TopTx
                                            p = iT.Priority
                                        End If
                                    End If


                                    ' Type 0 treats AccessWhenBlockedSpeedPercent as a percentage
                                    ' of the base speed. For example, d = 10000 and 25 give kB
                                    ' 0.25 and d 2500. A setting of 0 becomes factor 1, leaving d
                                    ' unchanged. CLng rounds halves to even.
                                    If iT.AccessWhenBlockedType = 0 Then
                                        kB = iT.AccessWhenBlockedSpeedPercent / 100.0F
                                        If kB = 0 Then kB = 1.0
                                        d = CLng(d * kB)
                                    Else
                                        kB = iT.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                                        If kB = 0 Then kB = 1.0
                                        d = CLng(kB)
                                    End If

                                    ' Burst and threshold are built from the blocked d. For
                                    ' example, d 2500 with BurstProz 20 gives 2500 × Kbit_Size +
                                    ' 500000 and a threshold of 2250000, unless the router's
                                    ' pcq-rate is 0.
                                    Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                    If iT.BurstProz = 0 Then burst_rate += 1L

                                    If burst_rate > 4294967294L Then
                                        burst_rate = 4294967294L
                                    End If
                                    Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                    Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                    If rate > 4294967293L Then
                                        rate = 4294967293L
                                    End If

                                    ' The priority comes from the tariff as usual and is not
                                    ' changed by blocking, so blocked and normal types of one
                                    ' tariff share the same limits.
                                    Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                    Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                    If p_total_limit < 250 Then p_total_limit = 250

                                    ' Same comparison rules as the normal UP loop, against the
                                    ' blocked rate and the BLOCKED_UP name.
                                    If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                    iQ.PCQ_Classifier <> "src-address" Or
                                    Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                            iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                            iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                        Dim queue = New List(Of String)
                                        queue.Add("/queue/type/set")
                                        queue.Add("=numbers=" & iQ.ID)
                                        queue.Add("=kind=pcq")
                                        queue.Add("=name=" & tarifName)
                                        queue.Add("=pcq-burst-rate=" & burst_rate)
                                        queue.Add("=pcq-limit=" & p_limit)
                                        queue.Add("=pcq-total-limit=" & p_total_limit)
                                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                        queue.Add("=pcq-classifier=src-address")
                                        queue.Add("=pcq-rate=" & rate)
                                        MyTik.Send3(queue)
                                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                        If Not MyTik.Connected Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Return
                                        End If
                                    End If

                                    ' Marks column 2 so the blocked add pass does not create a
                                    ' second type for this tariff.
                                    Finded(u, 2) = True
                                End If

                                ' The first match ends the tariff scan, as in the normal UP loop.
                                Exit For
                            End If
                            u += 1
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            '================
            '=================
            '------PCQ BLOCKED DOWN----
            For Each iQ In Queue_BLOCKED_DOWN
                ' Mirror of the blocked upload loop for column 3, TopRx and dst-address. Like the
                ' normal download loop, it keeps scanning after a match.
                Try
                    Dim startIndex = -1L
                    startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                    If startIndex > -1 Then

                        Dim u = 0
                        For Each iT In Tarifs
                            If iT.GUID = startIndex Then
                                ' The ID is stored for any queue carrying this GUID, even when
                                ' column 3 is already marked.
                                iT.SetPCQ_Blocled_DOWN_ID(iQ.ID, MyConnection.GUID)
                                Dim tarifName = "MikroBILL_" & ListName & "_BLOCKED_DOWN_" & iT.NameToMangle & "|" & iT.GUID

                                If Not Finded(u, 3) Then
                                    Dim kB As Single = 1.0
                                    Dim d As Long = 0I
                                    Dim p As Integer = 8

                                    If iT.LimitsOnOFF Then
                                        If iT.UseTimeBilling Then
                                            d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                            If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                d = iT.TopRx
                                            End If
                                            p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                        Else
                                            d = iT.TopRx
                                            p = iT.Priority
                                        End If
                                    End If

                                    ' Same blocked-speed rule as for upload. For example,
                                    ' percentage mode with TopRx 8000 and 50 gives d 4000, while
                                    ' absolute mode ignores TopRx.
                                    If iT.AccessWhenBlockedType = 0 Then
                                        kB = iT.AccessWhenBlockedSpeedPercent / 100.0F
                                        If kB = 0 Then kB = 1.0
                                        d = CLng(d * kB)
                                    Else
                                        kB = iT.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                                        If kB = 0 Then kB = 1.0
                                        d = CLng(kB)
                                    End If

                                    Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                    If iT.BurstProz = 0 Then burst_rate += 1L
                                    If burst_rate > 4294967294L Then
                                        burst_rate = 4294967294L
                                    End If
                                    Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                    Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                    If rate > 4294967293L Then
                                        rate = 4294967293L
                                    End If

                                    Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                    Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                    If p_total_limit < 250 Then p_total_limit = 250

                                    ' In the burst comparison, the If yields 0 when the router's
                                    ' pcq-rate is 0. In that case burst_rate is already 0 or 1, so
                                    ' the outcome can differ from the other loops' form by at most
                                    ' 1.
                                    If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                    iQ.PCQ_Classifier <> "dst-address" Or
                                    Math.Abs(iQ.PCQ_Burst_Rate - (If(iQ.PCQ_Rate = 0, 0I, burst_rate))) > 999 Or
                                            iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                            iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                        Dim queue = New List(Of String)
                                        queue.Add("/queue/type/set")
                                        queue.Add("=numbers=" & iQ.ID)
                                        queue.Add("=kind=pcq")
                                        queue.Add("=name=" & tarifName)
                                        queue.Add("=pcq-burst-rate=" & burst_rate)
                                        queue.Add("=pcq-limit=" & p_limit)
                                        queue.Add("=pcq-total-limit=" & p_total_limit)
                                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                        queue.Add("=pcq-classifier=dst-address")
                                        queue.Add("=pcq-rate=" & rate)
                                        MyTik.Send3(queue)
                                        ' The reply is read so the next command starts on a clean
                                        ' stream; its content is not used.
                                        MyTik.ReadToEnd(False, 0L, False, False)
                                        If Not MyTik.Connected Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Return
                                        End If
                                    End If

                                    ' Marks the BLOCKED_DOWN type of this tariff as handled.
                                    Finded(u, 3) = True
                                End If
                            End If

                            ' No Exit For here, so u keeps matching the position in Tarifs for any
                            ' further tariff sharing the GUID.
                            u += 1
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Add pass for blocked types. A row's blocked types are added only when the tariff has
            ' QueueTree_BLOCKED set or the connection uses PCQ for simple queues. And does not
            ' short-circuit, so Tarifs(u) is read even for a marked cell, which needs the row to
            ' exist.
            For u = 0 To Finded.GetLength(0) - 1
                Try
                    If Not Finded(u, 2) And (Tarifs(u).QueueTree_BLOCKED Or MyConnection.UsePCQforSimpleQueues) Then
                        Dim iT = Tarifs(u)
                        Dim tarifName = "MikroBILL_" & ListName & "_BLOCKED_UP_" & iT.NameToMangle & "|" & iT.GUID

                        Dim d As Long = 0I
                        Dim p As Integer = 8
                        ' kB starts at 0 here rather than 1, but both branches below assign it
                        ' before use.
                        Dim kB As Single = 0

                        If iT.LimitsOnOFF Then
                            If iT.UseTimeBilling Then
                                d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                    d = iT.TopTx
                                End If
                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                            Else
                                d = iT.TopTx
                                p = iT.Priority
                            End If
                        End If


                        ' Percentage or absolute blocked speed, as in the update loop. With
                        ' LimitsOnOFF off, percentage mode leaves d at 0, so the new type gets a
                        ' rate of 0.
                        If iT.AccessWhenBlockedType = 0 Then
                            kB = iT.AccessWhenBlockedSpeedPercent / 100.0F
                            If kB = 0 Then kB = 1.0
                            d = CLng(d * kB)
                        Else
                            kB = iT.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                            If kB = 0 Then kB = 1.0
                            d = CLng(kB)
                        End If

                        ' Keyed on d as in the normal add pass. For example, absolute mode with a
                        ' setting of 0 gives d = 1 and thus a nonzero burst and a threshold of
                        ' 900.
                        Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                        If iT.BurstProz = 0 Then burst_rate += 1L
                        If burst_rate > 4294967294L Then
                            burst_rate = 4294967294L
                        End If
                        Dim burst_threshold = If(d = 0, 0I, d * 900I)
                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                        If rate > 4294967293L Then
                            rate = 4294967293L
                        End If

                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                        If p_total_limit < 250 Then p_total_limit = 250

                        Dim queue = New List(Of String)
                        ' Creates the BLOCKED_UP type with the src-address classifier and every
                        ' parameter worked out above.
                        queue.Add("/queue/type/add")
                        queue.Add("=kind=pcq")
                        queue.Add("=name=" & tarifName)
                        queue.Add("=pcq-burst-rate=" & burst_rate)
                        queue.Add("=pcq-limit=" & p_limit)
                        queue.Add("=pcq-total-limit=" & p_total_limit)
                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                        queue.Add("=pcq-classifier=src-address")
                        queue.Add("=pcq-rate=" & rate)
                        MyTik.Send3(queue)
                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Return
                        End If
                        ' The new ID from the first reply sentence is stored with
                        ' SetPCQ_Blocled_UP_ID so the next run updates rather than re-adds.
                        If ret.Count > 0 Then
                            Dim q = MTstackF.FindParams(ret(0), Nothing)
                            iT.SetPCQ_Blocled_UP_ID(q.ID, MyConnection.GUID)
                        End If
                    End If

                    ' Blocked download add, under the same condition. It shares the row's Try with
                    ' the upload add, so a failure there skips this add too.
                    If Not Finded(u, 3) And (Tarifs(u).QueueTree_BLOCKED Or MyConnection.UsePCQforSimpleQueues) Then
                        Dim iT = Tarifs(u)
                        Dim tarifName = "MikroBILL_" & ListName & "_BLOCKED_DOWN_" & iT.NameToMangle & "|" & iT.GUID

                        Dim kB As Single = 0
                        Dim d As Long = 0I
                        Dim p As Integer = 8

                        If iT.LimitsOnOFF Then
                            If iT.UseTimeBilling Then
                                d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                    d = iT.TopRx
                                End If
                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                            Else
                                d = iT.TopRx
                                p = iT.Priority
                            End If
                        End If

                        ' Same percentage or absolute choice, applied to the download speed.
                        If iT.AccessWhenBlockedType = 0 Then
                            kB = iT.AccessWhenBlockedSpeedPercent / 100.0F
                            If kB = 0 Then kB = 1.0
                            d = CLng(d * kB)
                        Else
                            kB = iT.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size
                            If kB = 0 Then kB = 1.0
                            d = CLng(kB)
                        End If

                        Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                        If iT.BurstProz = 0 Then burst_rate += 1L

                        If burst_rate > 4294967294L Then
                            burst_rate = 4294967294L
                        End If
                        Dim burst_threshold = If(d = 0, 0I, d * 900I)
                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                        If rate > 4294967293L Then
                            rate = 4294967293L
                        End If

                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                        If p_total_limit < 250 Then p_total_limit = 250

                        ' Creates the BLOCKED_DOWN type with dst-address classification.
                        Dim queue = New List(Of String)
                        queue.Add("/queue/type/add")
                        queue.Add("=kind=pcq")
                        queue.Add("=name=" & tarifName)
                        queue.Add("=pcq-burst-rate=" & burst_rate)
                        queue.Add("=pcq-limit=" & p_limit)
                        queue.Add("=pcq-total-limit=" & p_total_limit)
                        queue.Add("=pcq-burst-threshold=" & burst_threshold)
                        queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                        queue.Add("=pcq-classifier=dst-address")
                        queue.Add("=pcq-rate=" & rate)
                        MyTik.Send3(queue)
                        Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Return
                        End If
                        ' Stores the returned ID; an empty reply leaves this tariff without a new
                        ' ID for this connection.
                        If ret.Count > 0 Then
                            Dim q = MTstackF.FindParams(ret(0), Nothing)
                            iT.SetPCQ_Blocled_DOWN_ID(q.ID, MyConnection.GUID)
                        End If
                    End If
                Catch ex As Exception
                    ' Errors in one row's blocked adds are logged and the next row is tried.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            '============
            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Or MyConnection.UsePCQforSimpleQueues Then
                '------PCQ CREDIT UP ---
                For Each iQ In Queue_CREDIT_UP
                    ' Credit types are processed only when the connection creates credit address
                    ' lists or uses PCQ for simple queues. Otherwise columns 4 and 5 stay as they
                    ' came in, and no credit type is checked or added.
                    Try
                        Dim startIndex = -1L
                        startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                        If startIndex > -1 Then

                            Dim u = 0
                            For Each iT In Tarifs
                                If iT.GUID = startIndex Then
                                    ' The credit upload ID is stored for each queue with this GUID
                                    ' before the Finded check.
                                    iT.SetPCQ_Credit_UP_ID(iQ.ID, MyConnection.GUID)
                                    Dim tarifName = "MikroBILL_" & ListName & "_CREDIT_UP_" & iT.NameToMangle & "|" & iT.GUID

                                    If Not Finded(u, 4) Then
                                        Dim d As Long = 0I
                                        ' k holds the credit factor or absolute credit speed, as a
                                        ' Single.
                                        Dim k As Single = 1.0
                                        Dim p As Integer = 8

                                        If iT.LimitsOnOFF Then
                                            If iT.UseTimeBilling Then
                                                d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                    d = iT.TopTx
                                                End If
                                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                            Else
                                                d = iT.TopTx
                                                p = iT.Priority
                                            End If
                                        End If

                                        ' CreditSpeedType 0 scales the base speed by
                                        ' CreditSpeedProz percent. For example, d 8000 and 50 give
                                        ' 4000, and 0 % keeps d. Any other type makes d equal
                                        ' CreditSpeedProz × Kbit_Size regardless of the tariff
                                        ' speed, with 0 giving d = 1.
                                        If iT.CreditSpeedType = 0 Then
                                            k = iT.CreditSpeedProz / 100.0F
                                            If k = 0 Then k = 1
                                            d = CLng(d * k)
                                        Else
                                            k = iT.CreditSpeedProz * MyParams.Kbit_Size
                                            If k = 0 Then k = 1
                                            d = CLng(k)
                                        End If

                                        ' Burst uses the credit d and is zeroed when the router's
                                        ' pcq-rate is 0, as in every update loop.
                                        Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)

                                        If iT.BurstProz = 0 Then burst_rate += 1L

                                        If burst_rate > 4294967294L Then
                                            burst_rate = 4294967294L
                                        End If
                                        Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                        If rate > 4294967293L Then
                                            rate = 4294967293L
                                        End If

                                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                        If p_total_limit < 250 Then p_total_limit = 250

                                        ' Same comparison as the other upload loops, against the
                                        ' credit values and the CREDIT_UP name.
                                        If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                        iQ.PCQ_Classifier <> "src-address" Or
                                        Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                                iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                                iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                    tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                            Dim queue = New List(Of String)
                                            queue.Add("/queue/type/set")
                                            queue.Add("=numbers=" & iQ.ID)
                                            queue.Add("=kind=pcq")
                                            queue.Add("=name=" & tarifName)
                                            queue.Add("=pcq-burst-rate=" & burst_rate)
                                            ' This set sends pcq-total-limit before pcq-limit; the
                                            ' values are the same as elsewhere.
                                            queue.Add("=pcq-total-limit=" & p_total_limit)
                                            queue.Add("=pcq-limit=" & p_limit)
                                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                            queue.Add("=pcq-classifier=src-address")
                                            queue.Add("=pcq-rate=" & rate)
                                            MyTik.Send3(queue)
                                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                            If Not MyTik.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Return
                                            End If
                                        End If

                                        ' Marks column 4 so the credit add pass skips this tariff.
                                        Finded(u, 4) = True
                                    End If

                                    ' The first matching tariff ends the scan.
                                    Exit For
                                End If
                                u += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                '================
                '=================
                '------PCQ CREDIT DOWN----
                For Each iQ In Queue_CREDIT_DOWN
                    ' Credit download mirrors the upload loop with column 5, TopRx and
                    ' dst-address, and keeps scanning after a match.
                    Try
                        Dim startIndex = -1L
                        startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                        If startIndex > -1 Then

                            Dim u = 0
                            For Each iT In Tarifs
                                If iT.GUID = startIndex Then
                                    iT.SetPCQ_Credit_DOWN_ID(iQ.ID, MyConnection.GUID)
                                    Dim tarifName = "MikroBILL_" & ListName & "_CREDIT_DOWN_" & iT.NameToMangle & "|" & iT.GUID

                                    ' An already marked column 5 means a repeated queue for this
                                    ' tariff gets only its ID stored.
                                    If Not Finded(u, 5) Then
                                        Dim k As Single = 1.0
                                        Dim d As Long = 0I
                                        Dim p As Integer = 8

                                        If iT.LimitsOnOFF Then
                                            If iT.UseTimeBilling Then
                                                d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                    d = iT.TopRx
                                                End If
                                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                            Else
                                                d = iT.TopRx
                                                p = iT.Priority
                                            End If
                                        End If


                                        ' Same credit speed rule as for upload, applied to the
                                        ' download speed.
                                        If iT.CreditSpeedType = 0 Then
                                            k = iT.CreditSpeedProz / 100.0F
                                            If k = 0 Then k = 1
                                            d = CLng(d * k)
                                        Else
                                            k = iT.CreditSpeedProz * MyParams.Kbit_Size
                                            If k = 0 Then k = 1
                                            d = CLng(k)
                                        End If

                                        Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                        If iT.BurstProz = 0 Then burst_rate += 1L
                                        If burst_rate > 4294967294L Then
                                            burst_rate = 4294967294L
                                        End If
                                        Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                        If rate > 4294967293L Then
                                            rate = 4294967293L
                                        End If

                                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                        If p_total_limit < 250 Then p_total_limit = 250

                                        ' Expects dst-address and the CREDIT_DOWN name; a mismatch
                                        ' in either forces a set.
                                        If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                        iQ.PCQ_Classifier <> "dst-address" Or
                                        Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                                iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                                iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                    tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                            Dim queue = New List(Of String)
                                            queue.Add("/queue/type/set")
                                            queue.Add("=numbers=" & iQ.ID)
                                            queue.Add("=kind=pcq")
                                            queue.Add("=name=" & tarifName)
                                            queue.Add("=pcq-burst-rate=" & burst_rate)
                                            queue.Add("=pcq-total-limit=" & p_total_limit)
                                            queue.Add("=pcq-limit=" & p_limit)
                                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                            queue.Add("=pcq-classifier=dst-address")
                                            queue.Add("=pcq-rate=" & rate)
                                            MyTik.Send3(queue)
                                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                            If Not MyTik.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Return
                                            End If
                                        End If

                                        ' Marks the credit download type as handled.
                                        Finded(u, 5) = True
                                    End If
                                End If

                                ' u advances for every tariff, matched or not, since this loop has
                                ' no Exit For.
                                u += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Add pass for credit types: only rows whose tariff has QueueTree_CREDIT, or all
                ' rows when the connection uses PCQ for simple queues.
                For u = 0 To Finded.GetLength(0) - 1
                    Try
                        If Not Finded(u, 4) And (Tarifs(u).QueueTree_CREDIT Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim iT = Tarifs(u)
                            ' k starts at 0, but both credit branches set it before it is used.
                            Dim k As Single = 0
                            Dim tarifName = "MikroBILL_" & ListName & "_CREDIT_UP_" & iT.NameToMangle & "|" & iT.GUID
                            Dim d As Long = 0I
                            Dim p As Integer = 8

                            If iT.LimitsOnOFF Then
                                If iT.UseTimeBilling Then
                                    d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                    If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                        d = iT.TopTx
                                    End If
                                    p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                Else
                                    d = iT.TopTx
                                    p = iT.Priority
                                End If
                            End If

                            ' Percentage or absolute credit speed. For example, absolute mode with
                            ' CreditSpeedProz 5 gives d = 5 × Kbit_Size, and the rate is that
                            ' times Kbit_Size.
                            If iT.CreditSpeedType = 0 Then
                                k = iT.CreditSpeedProz / 100.0F
                                If k = 0 Then k = 1
                                d = CLng(d * k)
                            Else
                                k = iT.CreditSpeedProz * MyParams.Kbit_Size
                                If k = 0 Then k = 1
                                d = CLng(k)
                            End If

                            ' With d never 0 in absolute mode, the burst and threshold always take
                            ' their full values there.
                            Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)

                            If iT.BurstProz = 0 Then burst_rate += 1L
                            If burst_rate > 4294967294L Then
                                burst_rate = 4294967294L
                            End If
                            Dim burst_threshold = If(d = 0, 0I, d * 900I)
                            Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                            If rate > 4294967293L Then
                                rate = 4294967293L
                            End If

                            Dim p_limit = CInt((p - 1) * 4.286 + 20)
                            Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                            If p_total_limit < 250 Then p_total_limit = 250

                            Dim queue = New List(Of String)
                            ' Creates the CREDIT_UP type with the src-address classifier.
                            queue.Add("/queue/type/add")
                            queue.Add("=kind=pcq")
                            queue.Add("=name=" & tarifName)
                            queue.Add("=pcq-burst-rate=" & burst_rate)
                            queue.Add("=pcq-limit=" & p_limit)
                            queue.Add("=pcq-total-limit=" & p_total_limit)
                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                            queue.Add("=pcq-classifier=src-address")
                            queue.Add("=pcq-rate=" & rate)
                            MyTik.Send3(queue)
                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Return
                            End If
                            ' Stores the router's new ID with SetPCQ_Credit_UP_ID.
                            If ret.Count > 0 Then
                                Dim q = MTstackF.FindParams(ret(0), Nothing)
                                iT.SetPCQ_Credit_UP_ID(q.ID, MyConnection.GUID)
                            End If
                        End If

                        ' Credit download add, under the same condition and in the same Try as the
                        ' upload add.
                        If Not Finded(u, 5) And (Tarifs(u).QueueTree_CREDIT Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim iT = Tarifs(u)
                            Dim tarifName = "MikroBILL_" & ListName & "_CREDIT_DOWN_" & iT.NameToMangle & "|" & iT.GUID
                            Dim k As Single = 0
                            Dim d As Long = 0I
                            Dim p As Integer = 8

                            If iT.LimitsOnOFF Then
                                If iT.UseTimeBilling Then
                                    d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                    If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                        d = iT.TopRx
                                    End If
                                    p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                Else
                                    d = iT.TopRx
                                    p = iT.Priority
                                End If
                            End If


                            ' Same credit speed choice for the download direction.
                            If iT.CreditSpeedType = 0 Then
                                k = iT.CreditSpeedProz / 100.0F
                                If k = 0 Then k = 1
                                d = CLng(d * k)
                            Else
                                k = iT.CreditSpeedProz * MyParams.Kbit_Size
                                If k = 0 Then k = 1
                                d = CLng(k)
                            End If

                            Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                            If iT.BurstProz = 0 Then burst_rate += 1L
                            If burst_rate > 4294967294L Then
                                burst_rate = 4294967294L
                            End If
                            Dim burst_threshold = If(d = 0, 0I, d * 900I)
                            Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                            If rate > 4294967293L Then
                                rate = 4294967293L
                            End If

                            Dim p_limit = CInt((p - 1) * 4.286 + 20)
                            Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                            If p_total_limit < 250 Then p_total_limit = 250

                            Dim queue = New List(Of String)
                            ' Creates the CREDIT_DOWN type classified by dst-address.
                            queue.Add("/queue/type/add")
                            queue.Add("=kind=pcq")
                            queue.Add("=name=" & tarifName)
                            queue.Add("=pcq-burst-rate=" & burst_rate)
                            queue.Add("=pcq-limit=" & p_limit)
                            queue.Add("=pcq-total-limit=" & p_total_limit)
                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                            queue.Add("=pcq-classifier=dst-address")
                            queue.Add("=pcq-rate=" & rate)
                            MyTik.Send3(queue)
                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Return
                            End If
                            ' Stores the new credit download ID if the router returned a reply.
                            If ret.Count > 0 Then
                                Dim q = MTstackF.FindParams(ret(0), Nothing)
                                iT.SetPCQ_Credit_DOWN_ID(q.ID, MyConnection.GUID)
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors in one row's credit adds are logged and the next row is tried.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If
            '========================
            If MyConnection.Address_Lists_CreateFor_Turbo Or MyConnection.UsePCQforSimpleQueues Then
                '------PCQ TURBO UP ---
                For Each iQ In Queue_TURBO_UP
                    ' Turbo types are processed only when the connection creates turbo address
                    ' lists or uses PCQ for simple queues. Otherwise columns 6 and 7 are left as
                    ' they are.
                    Try
                        Dim startIndex = -1L
                        startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                        If startIndex > -1 Then

                            Dim u = 0
                            For Each iT In Tarifs
                                If iT.GUID = startIndex Then
                                    ' The turbo upload ID is stored for each queue carrying this
                                    ' GUID.
                                    iT.SetPCQ_Turbo_UP_ID(iQ.ID, MyConnection.GUID)
                                    Dim tarifName = "MikroBILL_" & ListName & "_TURBO_UP_" & iT.NameToMangle & "|" & iT.GUID

                                    If Not Finded(u, 6) Then
                                        ' t holds the tariff's Turbo settings and is applied after
                                        ' the base speed is chosen.
                                        Dim t = iT.Turbo

                                        Dim d As Long = 0I
                                        Dim p As Integer = 8

                                        If iT.LimitsOnOFF Then
                                            If iT.UseTimeBilling Then
                                                d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                    d = iT.TopTx
                                                End If
                                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                            Else
                                                d = iT.TopTx
                                                p = iT.Priority
                                            End If
                                        End If

                                        ' TurboType 0 raises the speed by TurboProzTx percent; for
                                        ' example, d 10000 with 50 gives 10000 × 1.5 = 15000. Any
                                        ' other type adds TurboProzTx × Kbit_Size to d. Turbo
                                        ' builds on the base speed, so with LimitsOnOFF off and
                                        ' type 0, d stays 0.
                                        If t.TurboType = 0 Then d = CLng(d * (((t.TurboProzTx) / 100.0F) + 1)) Else d = CLng(d + t.TurboProzTx * MyParams.Kbit_Size)

                                        ' Burst is worked out from the boosted d and zeroed when
                                        ' the router's pcq-rate is 0.
                                        Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                        If iT.BurstProz = 0 Then burst_rate += 1L
                                        If burst_rate > 4294967294L Then
                                            burst_rate = 4294967294L
                                        End If
                                        Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                        If rate > 4294967293L Then
                                            rate = 4294967293L
                                        End If

                                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                        If p_total_limit < 250 Then p_total_limit = 250

                                        ' Same comparison rules as the other upload loops, against
                                        ' the turbo values and the TURBO_UP name.
                                        If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                        iQ.PCQ_Classifier <> "src-address" Or
                                        Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                                iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                                iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                    tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                            Dim queue = New List(Of String)
                                            queue.Add("/queue/type/set")
                                            queue.Add("=numbers=" & iQ.ID)
                                            queue.Add("=kind=pcq")
                                            queue.Add("=name=" & tarifName)
                                            queue.Add("=pcq-burst-rate=" & burst_rate)
                                            queue.Add("=pcq-limit=" & p_limit)
                                            queue.Add("=pcq-total-limit=" & p_total_limit)
                                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                            queue.Add("=pcq-classifier=src-address")
                                            queue.Add("=pcq-rate=" & rate)
                                            MyTik.Send3(queue)
                                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                            If Not MyTik.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Return
                                            End If
                                        End If

                                        ' Marks column 6 so the turbo add pass skips this tariff.
                                        Finded(u, 6) = True
                                    End If

                                    ' The scan stops at the first tariff with this GUID.
                                    Exit For
                                End If
                                u += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                '================
                '=================
                '------PCQ TURBO DOWN----
                For Each iQ In Queue_TURBO_DOWN
                    ' Turbo download mirrors the upload loop with column 7, TopRx, TurboProzRx and
                    ' dst-address, without stopping at the first match.
                    Try
                        Dim startIndex = -1L
                        startIndex = Core_Base.GetStartIndex(iQ.Name)(0)
                        If startIndex > -1 Then

                            Dim u = 0
                            For Each iT In Tarifs
                                If iT.GUID = startIndex Then
                                    ' The ID is stored through SetPCQ_PCQ_Turbo_DOWN_ID, also for
                                    ' queues whose tariff is already marked.
                                    iT.SetPCQ_PCQ_Turbo_DOWN_ID(iQ.ID, MyConnection.GUID)
                                    Dim tarifName = "MikroBILL_" & ListName & "_TURBO_DOWN_" & iT.NameToMangle & "|" & iT.GUID

                                    If Not Finded(u, 7) Then
                                        Dim p As Integer = 8
                                        Dim d As Long = 0I
                                        If iT.LimitsOnOFF Then
                                            If iT.UseTimeBilling Then
                                                d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                                If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                                    d = iT.TopRx
                                                End If
                                                p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                            Else
                                                d = iT.TopRx
                                                p = iT.Priority
                                            End If
                                        End If


                                        Dim t = iT.Turbo

                                        ' The download boost uses TurboProzRx. For example, type 0
                                        ' with 20 turns d 5000 into 6000, while other types add
                                        ' TurboProzRx × Kbit_Size.
                                        If t.TurboType = 0 Then d = CLng(d * (((t.TurboProzRx) / 100.0F) + 1)) Else d = CLng(d + t.TurboProzRx * MyParams.Kbit_Size)

                                        Dim burst_rate = If(iQ.PCQ_Rate = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                                        If iT.BurstProz = 0 Then burst_rate += 1L
                                        If burst_rate > 4294967294L Then
                                            burst_rate = 4294967294L
                                        End If
                                        Dim burst_threshold = If(iQ.PCQ_Rate = 0, 0I, d * 900I)
                                        Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                                        If rate > 4294967293L Then
                                            rate = 4294967293L
                                        End If

                                        Dim p_limit = CInt((p - 1) * 4.286 + 20)
                                        Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                                        If p_total_limit < 250 Then p_total_limit = 250

                                        ' Expects the dst-address classifier and the TURBO_DOWN
                                        ' name.
                                        If Math.Abs(iQ.PCQ_Rate - rate * 0.001) > 999.0 Or
                                        iQ.PCQ_Classifier <> "dst-address" Or
                                        Math.Abs(iQ.PCQ_Burst_Rate - burst_rate) > 999 Or
                                                iQ.PCQ_Burst_Threshold <> burst_threshold Or
                                                iQ.PCQ_Burst_Time <> If(iT.BurstTime < 1, 1I, iT.BurstTime) Or
                                                    tarifName <> iQ.Name Or
                                                                iQ.PCQ_Total_Limit <> p_total_limit Or
                                                iQ.PCQ_Limit <> p_limit Then

                                            Dim queue = New List(Of String)
                                            queue.Add("/queue/type/set")
                                            queue.Add("=numbers=" & iQ.ID)
                                            queue.Add("=kind=pcq")
                                            queue.Add("=name=" & tarifName)
                                            queue.Add("=pcq-burst-rate=" & burst_rate)
                                            queue.Add("=pcq-limit=" & p_limit)
                                            queue.Add("=pcq-total-limit=" & p_total_limit)
                                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                                            queue.Add("=pcq-classifier=dst-address")
                                            queue.Add("=pcq-rate=" & rate)
                                            MyTik.Send3(queue)
                                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                                            If Not MyTik.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Return
                                            End If
                                        End If

                                        ' Marks the turbo download type as handled.
                                        Finded(u, 7) = True
                                    End If
                                End If

                                ' u keeps counting through every tariff, since this loop has no
                                ' Exit For.
                                u += 1
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Add pass for turbo types: rows whose tariff has QueueTree_TURBO, or all rows
                ' when the connection uses PCQ for simple queues.
                For u = 0 To Finded.GetLength(0) - 1
                    Try
                        If Not Finded(u, 6) And (Tarifs(u).QueueTree_TURBO Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim iT = Tarifs(u)
                            Dim tarifName = "MikroBILL_" & ListName & "_TURBO_UP_" & iT.NameToMangle & "|" & iT.GUID
                            Dim d As Long = 0I
                            Dim p As Integer = 8

                            If iT.LimitsOnOFF Then
                                If iT.UseTimeBilling Then
                                    d = CLng(iT.TimeBilling.TopTx24h(dayOfWeek, hours))
                                    If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                        d = iT.TopTx
                                    End If
                                    p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                Else
                                    d = iT.TopTx
                                    p = iT.Priority
                                End If
                            End If

                            Dim t = iT.Turbo

                            ' Same upload boost as the update loop. A type-1 boost on a zero base
                            ' speed still gives a nonzero d of TurboProzTx × Kbit_Size.
                            If t.TurboType = 0 Then d = CLng(d * (((t.TurboProzTx) / 100.0F) + 1)) Else d = CLng(d + t.TurboProzTx * MyParams.Kbit_Size)

                            Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                            If iT.BurstProz = 0 Then burst_rate += 1L
                            If burst_rate > 4294967294L Then
                                burst_rate = 4294967294L
                            End If
                            Dim burst_threshold = If(d = 0, 0I, d * 900I)
                            Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                            If rate > 4294967293L Then
                                rate = 4294967293L
                            End If

                            Dim p_limit = CInt((p - 1) * 4.286 + 20)
                            Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                            If p_total_limit < 250 Then p_total_limit = 250

                            Dim queue = New List(Of String)
                            ' Creates the TURBO_UP type with src-address classification.
                            queue.Add("/queue/type/add")
                            queue.Add("=kind=pcq")
                            queue.Add("=name=" & tarifName)
                            queue.Add("=pcq-burst-rate=" & burst_rate)
                            queue.Add("=pcq-limit=" & p_limit)
                            queue.Add("=pcq-total-limit=" & p_total_limit)
                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                            queue.Add("=pcq-classifier=src-address")
                            queue.Add("=pcq-rate=" & rate)
                            MyTik.Send3(queue)
                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Return
                            End If
                            ' Stores the router's new ID with SetPCQ_Turbo_UP_ID so the next call
                            ' updates this type.
                            If ret.Count > 0 Then
                                Dim q = MTstackF.FindParams(ret(0), Nothing)
                                iT.SetPCQ_Turbo_UP_ID(q.ID, MyConnection.GUID)
                            End If
                        End If

                        ' Turbo download add, sharing the row's Try with the upload add.
                        If Not Finded(u, 7) And (Tarifs(u).QueueTree_TURBO Or MyConnection.UsePCQforSimpleQueues) Then
                            Dim iT = Tarifs(u)
                            Dim tarifName = "MikroBILL_" & ListName & "_TURBO_DOWN_" & iT.NameToMangle & "|" & iT.GUID
                            Dim d As Long = 0I
                            Dim p As Integer = 8

                            If iT.LimitsOnOFF Then
                                If iT.UseTimeBilling Then
                                    d = CLng(iT.TimeBilling.TopRx24h(dayOfWeek, hours))
                                    If iT.TimeBilling.Priority24h(dayOfWeek, hours) = 0 Then
                                        d = iT.TopRx
                                    End If
                                    p = CInt(iT.TimeBilling.Priority24h(dayOfWeek, hours))
                                Else
                                    d = iT.TopRx
                                    p = iT.Priority
                                End If
                            End If

                            Dim t = iT.Turbo

                            ' Same download boost rule as the turbo download update loop.
                            If t.TurboType = 0 Then d = CLng(d * (((t.TurboProzRx) / 100.0F) + 1)) Else d = CLng(d + t.TurboProzRx * MyParams.Kbit_Size)

                            Dim burst_rate = If(d = 0, 0I, d * MyParams.Kbit_Size + d * iT.BurstProz * 10I)
                            If iT.BurstProz = 0 Then burst_rate += 1L
                            If burst_rate > 4294967294L Then
                                burst_rate = 4294967294L
                            End If
                            Dim burst_threshold = If(d = 0, 0I, d * 900I)
                            Dim rate = If(d = 0, d, d * MyParams.Kbit_Size)
                            If rate > 4294967293L Then
                                rate = 4294967293L
                            End If

                            Dim p_limit = CInt((p - 1) * 4.286 + 20)
                            Dim p_total_limit = CInt(p_limit * iT.UsersFromTarif.Count)
                            If p_total_limit < 250 Then p_total_limit = 250

                            Dim queue = New List(Of String)
                            ' Creates the TURBO_DOWN type with dst-address classification.
                            queue.Add("/queue/type/add")
                            queue.Add("=kind=pcq")
                            queue.Add("=name=" & tarifName)
                            queue.Add("=pcq-burst-rate=" & burst_rate)
                            queue.Add("=pcq-limit=" & p_limit)
                            queue.Add("=pcq-total-limit=" & p_total_limit)
                            queue.Add("=pcq-burst-threshold=" & burst_threshold)
                            queue.Add("=pcq-burst-time=" & If(iT.BurstTime < 1I, 1I, iT.BurstTime))
                            queue.Add("=pcq-classifier=dst-address")
                            queue.Add("=pcq-rate=" & rate)
                            MyTik.Send3(queue)
                            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Return
                            End If
                            ' Stores the new ID through the same setter the update loop uses for
                            ' existing turbo download types.
                            If ret.Count > 0 Then
                                Dim q = MTstackF.FindParams(ret(0), Nothing)
                                iT.SetPCQ_PCQ_Turbo_DOWN_ID(q.ID, MyConnection.GUID)
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors in one row's turbo adds are logged, and the pass continues with
                        ' the next row.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If
            '======================
        Catch ex As Exception
            ' Catches anything thrown outside the inner Try blocks, for example while reading
            ' MyConnection's flags, logs it and ends the sub. Remaining sections are not retried
            ' in this call.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
