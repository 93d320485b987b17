' Reconciles one customer group's per-tariff queue tree entries on a router with the given tariff
' list, sending commands over the connection held by the MikroTik object. A first pass scans the
' entries already listed in Tree. For each tariff it records which of eight expected entries
' exist: upload, download, off, credit and turbo, the last three split by direction. Eight later
' passes, one per entry kind, add missing entries or send a set command when an existing entry's
' priority, queue, parent or packet mark differs from what the tariff now requires. All passes
' read the two arrays the scan fills, so the scan must finish first, and a dropped connection ends
' the whole method at once.
Imports MikroCLIENT

Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Tree is matched against by name and parent, and ParentTree is the base name whose _Upload
    ''' and _Download children receive every entry created here. A failure inside one tariff's block
    ''' is logged and only that tariff is skipped for that pass, so the other tariffs and later
    ''' passes still run.
    ''' </summary>
    Sub MakeQueueTree(ByVal Tarifs As List(Of Settings.TarifInfo), ByVal Groups As List(Of Settings.GroupInfo),
                      ByVal MyTik As MikroTik, ByVal MyConnection As Settings.Connection, ByVal Tree As List(Of MTRI),
                      ByVal ParentTree As String, ByVal CurGrp As Settings.GroupInfo)
        Dim CmdList As New List(Of System.Text.StringBuilder)

        Try
            ' Rows 0 to 7 stand for the kinds UP, DOWN, OFF_UP, OFF_DOWN, CREDIT_UP, CREDIT_DOWN,
            ' TURBO_UP and TURBO_DOWN, and columns follow Tarifs indexes. For example,
            ' QueueTreeExist(4, 2) set to True means the third tariff already has its credit
            ' upload entry. QueueTree holds that entry, so its ID and settings can be compared
            ' later. With an empty tariff list no loop body runs and nothing is sent.
            Dim QueueTreeExist(8, Tarifs.Count - 1) As Boolean
            Dim QueueTree(8, Tarifs.Count - 1) As MTRI

            ' The group GUID goes into every entry name, so one tariff used by several groups gets
            ' a separately named entry per group. The group name appears only inside packet marks.
            Dim GrpID As Long = CurGrp.GUID
            Dim GrpName = CurGrp.Name
            ' Without this substitute, a missing or empty group name would leave an empty segment
            ' in every packet mark, giving MikroBILL_Group__Tarif_UP_x.
            If String.IsNullOrEmpty(GrpName) Then GrpName = "NullGroup"

            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)

                    ' These eight names are only lookup keys. Each must equal, character for
                    ' character, the name the matching pass below gives a new entry; otherwise the
                    ' entry is never found and is treated as missing on every run. For group 7 and
                    ' a tariff with NameToMangle Basic and GUID 12, the upload key is
                    ' MikroBILL_Tarif_UP_7_Basic|12.
                    Dim UpName = "MikroBILL_Tarif_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownName = "MikroBILL_Tarif_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim UpNameOff = "MikroBILL_Tarif_OFF_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownNameOff = "MikroBILL_Tarif_OFF_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim UpNameCredit = "MikroBILL_Tarif_CREDIT_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownNameCredit = "MikroBILL_Tarif_CREDIT_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim UpNameTurbo = "MikroBILL_Tarif_TURBO_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownNameTurbo = "MikroBILL_Tarif_TURBO_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID

                    ' Every tree entry is tested against all eight names. If two entries under the
                    ' same parent share a name, the one later in Tree wins, because its slot is
                    ' overwritten.
                    For Each QueueTr In Tree

                        Dim tmpQTrParent = ""
                        ' Parent is cut at its last underscore to drop the direction suffix, so
                        ' children of both ParentTree_Upload and ParentTree_Download match. A
                        ' parent of Main_Upload gives InStrRev 5, and Mid(…, 1, 4) returns Main. A
                        ' parent with no underscore leaves the empty string, which matches only an
                        ' empty ParentTree.
                        Dim indx = InStrRev(QueueTr.Parent, "_")
                        If indx > 0 Then tmpQTrParent = Mid(QueueTr.Parent, 1, indx - 1)

                        If tmpQTrParent = ParentTree Then
                            ' Direction is not checked during the scan, so an upload-named entry
                            ' sitting under _Download is still recorded. The edit pass then sends
                            ' it back to _Upload, because its parent differs from the expected
                            ' one.
                            If QueueTr.Name = UpName Then
                                QueueTreeExist(0, i) = True
                                QueueTree(0, i) = QueueTr
                            ElseIf QueueTr.Name = DownName Then
                                QueueTreeExist(1, i) = True
                                QueueTree(1, i) = QueueTr
                            ElseIf QueueTr.Name = UpNameOff Then
                                QueueTreeExist(2, i) = True
                                QueueTree(2, i) = QueueTr
                            ElseIf QueueTr.Name = DownNameOff Then
                                QueueTreeExist(3, i) = True
                                QueueTree(3, i) = QueueTr
                            ElseIf QueueTr.Name = UpNameCredit Then
                                QueueTreeExist(4, i) = True
                                QueueTree(4, i) = QueueTr
                            ElseIf QueueTr.Name = DownNameCredit Then
                                QueueTreeExist(5, i) = True
                                QueueTree(5, i) = QueueTr
                            ElseIf QueueTr.Name = UpNameTurbo Then
                                QueueTreeExist(6, i) = True
                                QueueTree(6, i) = QueueTr
                            ElseIf QueueTr.Name = DownNameTurbo Then
                                QueueTreeExist(7, i) = True
                                QueueTree(7, i) = QueueTr
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' A failure here can leave this tariff's column partly filled. Later passes
                    ' treat any unrecorded kind as missing and try to add it.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------UPLOAD----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    ' Priority starts at 8 and stays there when the tariff has limits switched
                    ' off. With limits on, a time-billed tariff takes the value for the current
                    ' hour from Priority24h and falls back to its own Priority when that hour
                    ' holds 0. For example, at 14:30 with Priority24h(14) = 0 and Priority 3, the
                    ' result is 3. Every pass recomputes this, so an hour boundary crossed mid-run
                    ' can give one tariff's entries different priorities.
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            ' Now.Hour runs from 0 to 23, so Priority24h must accept every index
                            ' in that range. An out-of-range lookup throws, and the catch skips
                            ' this tariff for this pass.
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    ' The entry name carries the group GUID, but the queue value does not, so
                    ' every group using this tariff points at one queue named after the tariff.
                    Dim UpNameCheck = "MikroBILL_Tarif_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim UpName = "MikroBILL_Tarif_UP_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    ' The packet mark joins the group name and tariff name, so this entry shapes
                    ' only traffic that carries exactly this mark string.
                    Dim UpPacketMark = "MikroBILL_Group_" & GrpName & "_Tarif_UP_" & CurTarif.NameToMangle

                    ' Plain upload and download entries are added whenever they are missing. The
                    ' off, credit and turbo passes first check a tariff flag.
                    If Not QueueTreeExist(0, i) Then
                        'Add QueueTree
                        Dim lt As New List(Of String)
                        lt.Add("/queue/tree/add")
                        lt.Add("=name=" & UpNameCheck)
                        lt.Add("=priority=" & CurTar_Priority)
                        lt.Add("=packet-mark=" & UpPacketMark)
                        lt.Add("=queue=" & UpName)
                        ' The parent is the _Upload child of ParentTree, the same suffix the scan
                        ' strips when matching parents.
                        lt.Add("=parent=" & ParentTree & "_Upload")
                        MyTik.Send3(lt)
                        Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                        ' Each command is followed by ReadToEnd and a Connected check. If the link
                        ' has dropped, the method returns at once and skips the rest of this pass
                        ' and all later passes. Commands already sent before the drop are not
                        ' undone.
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(0, i)) Then
                            ' Any one of the four fields differing triggers a set that rewrites
                            ' all four, addressed by the ID taken from the scanned entry. When all
                            ' four match, no command is sent, so a run with nothing changed sends
                            ' nothing for this entry.
                            If (QueueTree(0, i).Priority <> CurTar_Priority) Or QueueTree(0, i).Queue <> UpName Or QueueTree(0, i).Parent <> ParentTree & "_Upload" Or QueueTree(0, i).PacketMark <> UpPacketMark Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(0, i).ID)
                                lt.Add("=queue=" & UpName)
                                lt.Add("=packet-mark=" & UpPacketMark)
                                lt.Add("=parent=" & ParentTree & "_Upload")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An exception for one tariff is logged, and the loop moves on to the next
                    ' tariff. A lost connection raises no exception here; only the Connected
                    ' checks catch it.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------DOWNLOAD----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    ' Download mirrors upload in priority and edit rules. Only the DOWN tag in the
                    ' name, queue and packet mark and the _Download parent differ.
                    Dim DownNameCheck = "MikroBILL_Tarif_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownName = "MikroBILL_Tarif_DOWN_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownPacketMark = "MikroBILL_Group_" & GrpName & "_Tarif_DOWN_" & CurTarif.NameToMangle

                    ' Row 1 holds download entries. As with upload, a missing one is always added,
                    ' with no tariff flag checked.
                    If Not QueueTreeExist(1, i) Then
                        'Add QueueTree
                        Dim lt As New List(Of String)
                        lt.Add("/queue/tree/add")
                        lt.Add("=name=" & DownNameCheck)
                        lt.Add("=priority=" & CurTar_Priority)
                        lt.Add("=packet-mark=" & DownPacketMark)
                        lt.Add("=queue=" & DownName)
                        ' The parent is the _Download child, so the scan's suffix stripping still
                        ' maps it back to ParentTree.
                        lt.Add("=parent=" & ParentTree & "_Download")
                        MyTik.Send3(lt)
                        Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(1, i)) Then
                            ' The same four-field comparison as upload, but against the _Download
                            ' parent and the DOWN queue and mark.
                            If QueueTree(1, i).Priority <> CurTar_Priority Or QueueTree(1, i).Queue <> DownName Or QueueTree(1, i).Parent <> ParentTree & "_Download" Or QueueTree(1, i).PacketMark <> DownPacketMark Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(1, i).ID)
                                lt.Add("=queue=" & DownName)
                                lt.Add("=packet-mark=" & DownPacketMark)
                                lt.Add("=parent=" & ParentTree & "_Download")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failing tariff is logged and skipped here as well, and the off passes
                    ' below still run for it.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------UPLOAD OFF---------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    Dim UpNameOffCheck = "MikroBILL_Tarif_BLOCKED_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    ' The off entry's queue value uses the BLOCKED tag, while its packet mark uses
                    ' OFF. For tariff Basic|12 in group 7, the queue is
                    ' MikroBILL_Tarif_BLOCKED_UP_Basic|12 and the mark contains
                    ' _Tarif_OFF_UP_Basic.
                    Dim UpNameOff = "MikroBILL_Tarif_BLOCKED_UP_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim UpPacketMarkBlocked = "MikroBILL_Group_" & GrpName & "_Tarif_OFF_UP_" & CurTarif.NameToMangle

                    ' A missing off entry is created only when QueueTree_BLOCKED is set on the
                    ' tariff. An existing one is still edited to match even after that flag is
                    ' cleared, and this method removes nothing.
                    If Not QueueTreeExist(2, i) Then
                        'Add QueueTree
                        If CurTarif.QueueTree_BLOCKED Then
                            ' The new entry is named with the OFF tag, which equals the UpNameOff
                            ' key built in the scan, so the next run finds this entry instead of
                            ' adding it again.
                            Dim UpNameOffCheck1 = "MikroBILL_Tarif_OFF_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                            Dim lt As New List(Of String)
                            lt.Add("/queue/tree/add")
                            lt.Add("=name=" & UpNameOffCheck1)
                            lt.Add("=priority=" & CurTar_Priority)
                            lt.Add("=packet-mark=" & UpPacketMarkBlocked)
                            lt.Add("=queue=" & UpNameOff)
                            lt.Add("=parent=" & ParentTree & "_Upload")
                            MyTik.Send3(lt)
                            Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(2, i)) Then
                            ' The expected queue here is the BLOCKED-tagged name. An entry whose
                            ' queue was set to anything else is rewritten on each run until it
                            ' matches.
                            If (QueueTree(2, i).Priority <> CurTar_Priority) Or QueueTree(2, i).Queue <> UpNameOff Or QueueTree(2, i).Parent <> ParentTree & "_Upload" Or QueueTree(2, i).PacketMark <> UpPacketMarkBlocked Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(2, i).ID)
                                lt.Add("=queue=" & UpNameOff)
                                lt.Add("=packet-mark=" & UpPacketMarkBlocked)
                                lt.Add("=parent=" & ParentTree & "_Upload")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------DOWNLOAD OFF----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    Dim DownNameOffCheck = "MikroBILL_Tarif_BLOCKED_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    ' Download off follows the upload off rules: BLOCKED tag in the queue value,
                    ' OFF tag in the packet mark, _Download parent.
                    Dim DownNameOff = "MikroBILL_Tarif_BLOCKED_DOWN_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim DownPacketMarkBlocked = "MikroBILL_Group_" & GrpName & "_Tarif_OFF_DOWN_" & CurTarif.NameToMangle

                    ' This is row 3 of the scan. Adding it also depends on QueueTree_BLOCKED, and
                    ' editing an existing entry does not.
                    If Not QueueTreeExist(3, i) Then
                        'Add QueueTree
                        If CurTarif.QueueTree_BLOCKED Then
                            ' This OFF-tagged name must match the DownNameOff key from the scan,
                            ' or the entry is re-added on each run.
                            Dim DownNameOffCheck1 = "MikroBILL_Tarif_OFF_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                            Dim lt As New List(Of String)
                            lt.Add("/queue/tree/add")
                            lt.Add("=name=" & DownNameOffCheck1)
                            lt.Add("=priority=" & CurTar_Priority)
                            lt.Add("=packet-mark=" & DownPacketMarkBlocked)
                            lt.Add("=queue=" & DownNameOff)
                            lt.Add("=parent=" & ParentTree & "_Download")
                            MyTik.Send3(lt)
                            Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(3, i)) Then
                            ' All four fields are rewritten when any one differs, using the ID
                            ' recorded during the scan.
                            If QueueTree(3, i).Priority <> CurTar_Priority Or QueueTree(3, i).Queue <> DownNameOff Or QueueTree(3, i).Parent <> ParentTree & "_Download" Or QueueTree(3, i).PacketMark <> DownPacketMarkBlocked Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(3, i).ID)
                                lt.Add("=queue=" & DownNameOff)
                                lt.Add("=packet-mark=" & DownPacketMarkBlocked)
                                lt.Add("=parent=" & ParentTree & "_Download")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failure here is logged and skipped for this tariff, and the credit passes
                    ' below still run.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------UPLOAD CREDIT----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    ' CrName is the same string the scan looks up as UpNameCredit, so the add and
                    ' the lookup agree directly. CrNameMangle drops the group GUID and serves as
                    ' the shared queue value.
                    Dim CrName = "MikroBILL_Tarif_CREDIT_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim CrNameMangle = "MikroBILL_Tarif_CREDIT_UP_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim CrPacketMark = "MikroBILL_Group_" & GrpName & "_Tarif_CREDIT_UP_" & CurTarif.NameToMangle

                    ' Row 4 holds credit upload entries. A missing one is added only when
                    ' QueueTree_CREDIT is set, but an existing one is kept in line regardless of
                    ' that flag.
                    If Not QueueTreeExist(4, i) Then
                        'Add QueueTree
                        If CurTarif.QueueTree_CREDIT Then
                            Dim lt As New List(Of String)
                            lt.Add("/queue/tree/add")
                            lt.Add("=name=" & CrName)
                            lt.Add("=priority=" & CurTar_Priority)
                            lt.Add("=packet-mark=" & CrPacketMark)
                            lt.Add("=queue=" & CrNameMangle)
                            ' Credit upload entries hang under the same _Upload child as the plain
                            ' and off entries. They differ only by packet mark and queue.
                            lt.Add("=parent=" & ParentTree & "_Upload")
                            MyTik.Send3(lt)
                            Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(4, i)) Then
                            ' A difference in any of priority, queue, parent or packet mark leads
                            ' to one set command carrying all four values.
                            If (QueueTree(4, i).Priority <> CurTar_Priority) Or QueueTree(4, i).Queue <> CrNameMangle Or QueueTree(4, i).Parent <> ParentTree & "_Upload" Or QueueTree(4, i).PacketMark <> CrPacketMark Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(4, i).ID)
                                lt.Add("=queue=" & CrNameMangle)
                                lt.Add("=packet-mark=" & CrPacketMark)
                                lt.Add("=parent=" & ParentTree & "_Upload")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------DOWNLOAD CREDIT----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    ' Credit download uses the CREDIT_DOWN tag in all three strings. The entry
                    ' name again includes the group GUID, and the queue value does not.
                    Dim CrName = "MikroBILL_Tarif_CREDIT_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim CrNameMangle = "MikroBILL_Tarif_CREDIT_DOWN_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim CrPacketMark = "MikroBILL_Group_" & GrpName & "_Tarif_CREDIT_DOWN_" & CurTarif.NameToMangle

                    ' This is row 5 of the scan. It is gated on the same QueueTree_CREDIT flag as
                    ' credit upload, so both directions appear or stay absent together for new
                    ' entries.
                    If Not QueueTreeExist(5, i) Then
                        'Add QueueTree
                        If CurTarif.QueueTree_CREDIT Then
                            Dim lt As New List(Of String)
                            lt.Add("/queue/tree/add")
                            lt.Add("=name=" & CrName)
                            lt.Add("=priority=" & CurTar_Priority)
                            lt.Add("=packet-mark=" & CrPacketMark)
                            lt.Add("=queue=" & CrNameMangle)
                            lt.Add("=parent=" & ParentTree & "_Download")
                            MyTik.Send3(lt)
                            Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(5, i)) Then
                            ' The same edit rule as the other passes, against the _Download
                            ' parent.
                            If QueueTree(5, i).Priority <> CurTar_Priority Or QueueTree(5, i).Queue <> CrNameMangle Or QueueTree(5, i).Parent <> ParentTree & "_Download" Or QueueTree(5, i).PacketMark <> CrPacketMark Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(5, i).ID)
                                lt.Add("=queue=" & CrNameMangle)
                                lt.Add("=packet-mark=" & CrPacketMark)
                                lt.Add("=parent=" & ParentTree & "_Download")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A logged failure here leaves this tariff's credit download entry untouched
                    ' until the next call.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------UPLOAD TURBO----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    ' Turbo names follow the credit pattern: TuName matches the scan key
                    ' UpNameTurbo, and TuNameMangle is the queue value without the group GUID.
                    Dim TuName = "MikroBILL_Tarif_TURBO_UP_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim TuNameMangle = "MikroBILL_Tarif_TURBO_UP_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim TuPacketMark = "MikroBILL_Group_" & GrpName & "_Tarif_TURBO_UP_" & CurTarif.NameToMangle

                    ' Row 6 holds turbo upload entries. New ones need QueueTree_TURBO on the
                    ' tariff, and existing ones are edited whatever the flag says.
                    If Not QueueTreeExist(6, i) Then
                        'Add QueueTree
                        If CurTarif.QueueTree_TURBO Then
                            Dim lt As New List(Of String)
                            lt.Add("/queue/tree/add")
                            lt.Add("=name=" & TuName)
                            lt.Add("=priority=" & CurTar_Priority)
                            lt.Add("=packet-mark=" & TuPacketMark)
                            lt.Add("=queue=" & TuNameMangle)
                            lt.Add("=parent=" & ParentTree & "_Upload")
                            MyTik.Send3(lt)
                            Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(6, i)) Then
                            ' Any mismatch rewrites queue, packet mark, parent and priority
                            ' together for the entry with the recorded ID.
                            If (QueueTree(6, i).Priority <> CurTar_Priority) Or QueueTree(6, i).Queue <> TuNameMangle Or QueueTree(6, i).Parent <> ParentTree & "_Upload" Or QueueTree(6, i).PacketMark <> TuPacketMark Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(6, i).ID)
                                lt.Add("=queue=" & TuNameMangle)
                                lt.Add("=packet-mark=" & TuPacketMark)
                                lt.Add("=parent=" & ParentTree & "_Upload")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failing tariff is logged and skipped, and the final turbo download pass
                    ' still runs.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            '-------------DOWNLOAD TURBO----------------
            For i As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim CurTarif = Tarifs(i)
                    Dim CurTar_Priority = 8

                    If CurTarif.LimitsOnOFF Then
                        If CurTarif.UseTimeBilling Then
                            CurTar_Priority = CInt(CurTarif.TimeBilling.Priority24h(Now.Hour))
                            If CurTar_Priority = 0 Then CurTar_Priority = CurTarif.Priority
                        Else
                            CurTar_Priority = CurTarif.Priority
                        End If
                    End If

                    ' This is the last kind, TURBO_DOWN, matching DownNameTurbo from the scan.
                    Dim TdName = "MikroBILL_Tarif_TURBO_DOWN_" & GrpID & "_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim TdNameMangle = "MikroBILL_Tarif_TURBO_DOWN_" & CurTarif.NameToMangle & "|" & CurTarif.GUID
                    Dim TdPacketMark = "MikroBILL_Group_" & GrpName & "_Tarif_TURBO_DOWN_" & CurTarif.NameToMangle

                    ' This is row 7 of the scan. Creation is gated on QueueTree_TURBO, the same
                    ' flag as turbo upload.
                    If Not QueueTreeExist(7, i) Then
                        'Add QueueTree
                        If CurTarif.QueueTree_TURBO Then
                            Dim lt As New List(Of String)
                            lt.Add("/queue/tree/add")
                            lt.Add("=name=" & TdName)
                            lt.Add("=priority=" & CurTar_Priority)
                            lt.Add("=packet-mark=" & TdPacketMark)
                            lt.Add("=queue=" & TdNameMangle)
                            lt.Add("=parent=" & ParentTree & "_Download")
                            MyTik.Send3(lt)
                            Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Else
                        'Edit QueueTree on neeeded
                        If Not IsNothing(QueueTree(7, i)) Then
                            ' The same four-field comparison, with the _Download parent expected.
                            If QueueTree(7, i).Priority <> CurTar_Priority Or QueueTree(7, i).Queue <> TdNameMangle Or QueueTree(7, i).Parent <> ParentTree & "_Download" Or QueueTree(7, i).PacketMark <> TdPacketMark Then
                                Dim lt As New List(Of String)
                                lt.Add("/queue/tree/set")
                                lt.Add("=numbers=" & QueueTree(7, i).ID)
                                lt.Add("=queue=" & TdNameMangle)
                                lt.Add("=packet-mark=" & TdPacketMark)
                                lt.Add("=parent=" & ParentTree & "_Download")
                                lt.Add("=priority=" & CurTar_Priority)
                                MyTik.Send3(lt)
                                Dim st = MyTik.ReadToEnd(False, 0L, False, False)
                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failure on the last pass is logged, and the remaining tariffs are still
                    ' processed.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

        Catch ex As Exception
            ' The outer catch handles failures outside the per-tariff blocks, such as Tarifs or
            ' CurGrp being Nothing before any loop starts. After it is logged, no further commands
            ' are sent.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
