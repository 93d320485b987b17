' Reconciles a router's queue tree with one group's billing tariffs, keeping up to eight tree
' entries per tariff: an upload and a download leg for each of the normal, OFF, CREDIT and TURBO
' kinds. MakeQueueTree first scans the Tree list it is given. For each kind and tariff it records
' the entry whose name matches and whose parent sits under ParentTree. Eight passes follow, one
' per kind and direction. Each pass sends an add command for a missing entry, and a set command
' for a found entry whose priority, queue, parent or packet mark differs. Priorities come from the
' tariff, optionally from its weekday-by-hour table for the current local time, and a lost
' connection ends the whole run at once.
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports System.Text

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Tree is the caller's snapshot of existing queue-tree entries and is only read here. It is
    ''' not updated after an add, so entries added in this call are only seen once the caller passes
    ''' a fresh list. ParentTree is the stem of the two parent entries: upload entries hang under
    ''' ParentTree &amp; "_Upload" and download entries under ParentTree &amp; "_Download". Those
    ''' parents are referenced by name only and are not created here. CurGrp supplies the group GUID
    ''' used in entry names and the group name used in packet marks.
    ''' </summary>
    Public Sub MakeQueueTree(Tarifs As List(Of Settings.TarifInfo), Groups As List(Of Settings.GroupInfo), MyTik As MikroTik, MyConnection As Settings.Connection, Tree As List(Of MTRI), ParentTree As String, CurGrp As Settings.GroupInfo)
        Dim Commands As New List(Of StringBuilder)

        Try
            ' The row index is the entry kind and the column index is the tariff's position in
            ' Tarifs. Rows 0/1 are normal up/down, 2/3 are OFF up/down, 4/5 are CREDIT up/down and
            ' 6/7 are TURBO up/down. A cell becomes True once a matching entry is found in Tree.
            ' With an empty Tarifs list the second dimension has length zero and every loop below
            ' runs no times.
            Dim InTreee(8, Tarifs.Count - 1) As Boolean
            ' Holds the matching MTRI for each True cell of InTreee, so the update step can read
            ' its ID and current settings. If Tree holds two entries with the same name under the
            ' same parent stem, the later one in the list overwrites the earlier.
            Dim TreeInfo(8, Tarifs.Count - 1) As MTRI

            ' The group GUID goes into every tree entry name, so the same tariff gets a distinct
            ' entry per group; the group name goes into the packet marks instead.
            Dim GroupBase As Long = CurGrp.GUID
            Dim GroupName As String = CurGrp.Name
            ' An empty or Nothing group name is replaced so that packet marks keep a non-empty
            ' group segment, e.g. "MikroBILL_Group_NullGroup_Tarif_UP_" followed by the mangled
            ' tariff name.
            If String.IsNullOrEmpty(GroupName) Then
                GroupName = "NullGroup"
            End If

            ' Time is read once, so all eight passes use the same weekday and hour even if the
            ' clock crosses an hour boundary during the run. Now is local time.
            Dim Hour As Integer = Now.Hour
            ' DayOfWeek counts from Sunday = 0; subtracting one and wrapping -1 to 6 makes Monday
            ' 0 and Sunday 6. Example: Wednesday gives 3 - 1 = 2, and Sunday gives -1, which
            ' becomes 6.
            Dim WeekDay As Integer = Now.DayOfWeek - 1 ' 0 based
            If WeekDay < 0 Then WeekDay = 6

            ' Load existent queues
            For iq As Integer = 0 To Tarifs.Count - 1
                ' If one tariff throws during the scan, the error is logged and the scan moves to
                ' the next tariff. That tariff's rows not yet matched stay False, so the passes
                ' below treat those entries as missing.
                Try
                    Dim TarifItem As Settings.TarifInfo = Tarifs(iq)

                    ' These are the names a tariff's entries carry on the router: prefix, group
                    ' GUID, mangled tariff name, then "|" and the tariff GUID. Example with
                    ' GroupBase 12, NameToMangle "Basic" and GUID 7:
                    ' "MikroBILL_Tarif_UP_12_Basic|7". The add commands below build the same
                    ' strings. A format change must be made in both places, or existing entries
                    ' stop being recognised and are added again on each run.
                    Dim UPLD_QT_NAME As String = "MikroBILL_Tarif_UP_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID
                    Dim DOWN_QT_NAME As String = "MikroBILL_Tarif_DOWN_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID
                    ' The OFF names use the word OFF. In the OFF passes below, BLOCKED appears
                    ' only in the queue type name. The entry they add is named with OFF, so it
                    ' matches this string.
                    Dim UPLD_OFF_QT_NAME As String = "MikroBILL_Tarif_OFF_UP_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID
                    Dim DOWN_OFF_QT_NAME As String = "MikroBILL_Tarif_OFF_DOWN_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID

                    Dim UPLD_QT_NAME_CREDIT As String = "MikroBILL_Tarif_CREDIT_UP_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID
                    Dim DOWN_QT_NAME_CREDIT As String = "MikroBILL_Tarif_CREDIT_DOWN_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID
                    Dim UPLD_QT_NAME_TURBO As String = "MikroBILL_Tarif_TURBO_UP_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID
                    Dim DOWN_QT_NAME_TURBO As String = "MikroBILL_Tarif_TURBO_DOWN_" & GroupBase & "_" & TarifItem.NameToMangle & "|" & TarifItem.GUID

                    ' Every tree entry is checked against all eight names of this tariff, so the
                    ' scan makes Tarifs.Count times Tree.Count comparisons.
                    For Each TreeItem As MTRI In Tree
                        Dim TIParent As String = ""
                        ' The parent stem is everything before the last underscore of the entry's
                        ' parent. Example: parent "Core_Upload" gives "Core", and a parent with no
                        ' underscore gives an empty stem. Both the _Upload and the _Download
                        ' parents reduce to the same stem, so direction is told apart only by the
                        ' entry name.
                        Dim Pos As Integer = InStrRev(TreeItem.Parent, "_")
                        If Pos > 0 Then TIParent = Mid(TreeItem.Parent, 1, Pos - 1)

                        ' Entries under any other parent stem are ignored even when their names
                        ' match, and the passes below then treat them as missing.
                        If TIParent = ParentTree Then
                            ' Names are compared exactly. The ElseIf chain stops at the first hit,
                            ' and each name maps to one fixed row.
                            If TreeItem.Name = UPLD_QT_NAME Then
                                InTreee(0, iq) = True : TreeInfo(0, iq) = TreeItem
                            ElseIf TreeItem.Name = DOWN_QT_NAME Then
                                InTreee(1, iq) = True : TreeInfo(1, iq) = TreeItem
                            ElseIf TreeItem.Name = UPLD_OFF_QT_NAME Then
                                InTreee(2, iq) = True : TreeInfo(2, iq) = TreeItem
                            ElseIf TreeItem.Name = DOWN_OFF_QT_NAME Then
                                InTreee(3, iq) = True : TreeInfo(3, iq) = TreeItem
                            ElseIf TreeItem.Name = UPLD_QT_NAME_CREDIT Then
                                InTreee(4, iq) = True : TreeInfo(4, iq) = TreeItem
                            ElseIf TreeItem.Name = DOWN_QT_NAME_CREDIT Then
                                InTreee(5, iq) = True : TreeInfo(5, iq) = TreeItem
                            ElseIf TreeItem.Name = UPLD_QT_NAME_TURBO Then
                                InTreee(6, iq) = True : TreeInfo(6, iq) = TreeItem
                            ElseIf TreeItem.Name = DOWN_QT_NAME_TURBO Then
                                InTreee(7, iq) = True : TreeInfo(7, iq) = TreeItem
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' Logged without rethrowing; every handler in this method passes the same
                    ' empty message and three False flags.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Upload Rules
            For it As Integer = 0 To Tarifs.Count - 1
                ' Pass for row 0, the normal upload entry. This entry is created whenever it is
                ' missing, with no tariff flag to check, unlike the OFF, CREDIT and TURBO entries.
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' This is the priority sent to the router. It stays 8 unless limits are on for
                    ' the tariff. With limits on and time billing, the table is read at [WeekDay,
                    ' Hour], and a table value of 0 falls back to Tarif.Priority. Example: at
                    ' Wednesday 14:00 the code reads Priority24h(2, 14); a value of 3 gives
                    ' priority 3, and a value of 0 gives Tarif.Priority. Each of the eight passes
                    ' repeats this calculation.
                    Dim UplinkSpeedLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            ' A fractional table value is rounded by CInt to the nearest integer,
                            ' with halves going to even. A value out of Integer range throws, and
                            ' the per-tariff Catch below logs it.
                            UplinkSpeedLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If UplinkSpeedLimit = 0 Then UplinkSpeedLimit = Tarif.Priority
                        Else
                            UplinkSpeedLimit = Tarif.Priority
                        End If
                    End If

                    ' These are three different strings. The tree entry name carries the group
                    ' GUID and the tariff GUID. The queue type name carries only the tariff, so
                    ' every group uses the same queue type per tariff and direction. Example with
                    ' NameToMangle "Basic" and GUID 7: queue "MikroBILL_Tarif_UP_Basic|7".
                    Dim NAME_TARIF As String = "MikroBILL_Tarif_UP_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_UP_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    ' The mark carries the group name but no GUID. Example with GroupName
                    ' "Office": "MikroBILL_Group_Office_Tarif_UP_Basic". The mark therefore stays
                    ' distinct per tariff only while NameToMangle is distinct within the group.
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_UP_" & Tarif.NameToMangle

                    ' Not found in the scan, so a new entry is added. This decision rests only on
                    ' the Tree list, not on the router's live state, so Tree must be current for
                    ' the call.
                    If Not InTreee(0, it) Then
                        Dim Cmd As New List(Of String)
                        Dim R As List(Of String)

                        ' The command path comes first, followed by one "=key=value" word per
                        ' attribute in the RouterOS API sentence form.
                        Cmd.Add("/queue/tree/add")
                        Cmd.Add("=name=" & NAME_TARIF)
                        Cmd.Add("=priority=" & UplinkSpeedLimit)
                        Cmd.Add("=packet-mark=" & PACKET_MARK)
                        Cmd.Add("=queue=" & QUEUE_NAME)
                        ' The parent is named by ParentTree plus a fixed suffix, matching the stem
                        ' test used in the scan.
                        Cmd.Add("=parent=" & ParentTree & "_Upload")

                        ' The reply is read right after each command, which keeps commands and
                        ' replies paired one to one on the connection. R receives the reply, and
                        ' only the connection state is tested afterwards.
                        MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                        ' A lost connection leaves the method at once, skipping every later tariff
                        ' and pass, and the outer Catch is not reached. Entries sent before this
                        ' point remain on the router.
                        If Not MyTik.Connected Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                            Exit Sub
                        End If
                    Else
                        ' Found in the scan: the four managed fields are compared, and a set is
                        ' sent only when one differs, so an unchanged tree causes no commands.
                        If Not IsNothing(TreeInfo(0, it)) Then
                            ' Only priority, queue, parent and packet mark are compared and set.
                            ' The entry name is never changed. Parent is compared against the full
                            ' parent name, not the stem, so an upload entry that sits under the
                            ' _Download parent is moved back under _Upload.
                            If TreeInfo(0, it).Priority <> UplinkSpeedLimit Or TreeInfo(0, it).Queue <> QUEUE_NAME Or TreeInfo(0, it).Parent <> ParentTree & "_Upload" Or TreeInfo(0, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                ' The router entry is addressed by the ID captured during the
                                ' scan, not by its name.
                                Cmd.Add("=numbers=" & TreeInfo(0, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Upload")
                                Cmd.Add("=priority=" & UplinkSpeedLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch: the failure is logged and the next tariff in this pass
                    ' still runs.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Download Rules
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' The priority rules are the same as in the upload pass, and both directions
                    ' read the same table cell and Priority, so they get the same value.
                    Dim DownlinkSpeddLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            DownlinkSpeddLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If DownlinkSpeddLimit = 0 Then DownlinkSpeddLimit = Tarif.Priority
                        Else
                            DownlinkSpeddLimit = Tarif.Priority
                        End If
                    End If

                    ' These are the same three name forms as in the upload pass, with DOWN in
                    ' place of UP. They map to row 1 and the _Download parent.
                    Dim NAME_TARIF As String = "MikroBILL_Tarif_DOWN_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_DOWN_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_DOWN_" & Tarif.NameToMangle

                    ' Like the normal upload entry, the download entry is added without checking
                    ' any tariff flag.
                    If Not InTreee(1, it) Then
                        Dim Cmd As New List(Of String)
                        Dim R As List(Of String)

                        Cmd.Add("/queue/tree/add")
                        Cmd.Add("=name=" & NAME_TARIF)
                        Cmd.Add("=priority=" & DownlinkSpeddLimit)
                        Cmd.Add("=packet-mark=" & PACKET_MARK)
                        Cmd.Add("=queue=" & QUEUE_NAME)
                        Cmd.Add("=parent=" & ParentTree & "_Download")

                        MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                        If Not MyTik.Connected Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                            Exit Sub
                        End If
                    Else
                        ' This is the row 1 update, with the same four-field comparison as row 0
                        ' but against the _Download parent.
                        If Not IsNothing(TreeInfo(1, it)) Then
                            If TreeInfo(1, it).Priority <> DownlinkSpeddLimit Or TreeInfo(1, it).Queue <> QUEUE_NAME Or TreeInfo(1, it).Parent <> ParentTree & "_Download" Or TreeInfo(1, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(1, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Download")
                                Cmd.Add("=priority=" & DownlinkSpeddLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failure on one tariff does not stop the OFF passes that follow.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' OFF Upload Rules
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' OFF upload pass, row 2, with the same priority calculation as the normal
                    ' entries.
                    Dim UplinkSpeedLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            UplinkSpeedLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If UplinkSpeedLimit = 0 Then UplinkSpeedLimit = Tarif.Priority
                        Else
                            UplinkSpeedLimit = Tarif.Priority
                        End If
                    End If

                    Dim NAME_TARIF As String = "MikroBILL_Tarif_BLOCKED_UP_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    ' The queue type name uses BLOCKED, while the packet mark and the added entry
                    ' name use OFF. Example: queue "MikroBILL_Tarif_BLOCKED_UP_Basic|7" and mark
                    ' "MikroBILL_Group_Office_Tarif_OFF_UP_Basic".
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_BLOCKED_UP_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_OFF_UP_" & Tarif.NameToMangle

                    ' An OFF entry is added only when QueueTree_BLOCKED is set, and nothing is
                    ' sent when the flag is clear. An OFF entry that already exists is not
                    ' removed. The Else branch below keeps it in sync whatever the flag says.
                    If Not InTreee(2, it) Then
                        If Tarif.QueueTree_BLOCKED Then
                            ' This is built from the same pieces as UPLD_OFF_QT_NAME in the scan,
                            ' so a later scan finds this entry in row 2 and updates it instead of
                            ' adding another.
                            Dim NAME_NEW As String = "MikroBILL_Tarif_OFF_UP_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                            Dim Cmd As New List(Of String)
                            Dim R As List(Of String)

                            Cmd.Add("/queue/tree/add")
                            Cmd.Add("=name=" & NAME_NEW)
                            Cmd.Add("=priority=" & UplinkSpeedLimit)
                            Cmd.Add("=packet-mark=" & PACKET_MARK)
                            Cmd.Add("=queue=" & QUEUE_NAME)
                            Cmd.Add("=parent=" & ParentTree & "_Upload")

                            MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Row 2 update: an existing OFF upload entry is brought in line with the
                        ' BLOCKED queue type, the OFF mark and the _Upload parent.
                        If Not IsNothing(TreeInfo(2, it)) Then
                            If TreeInfo(2, it).Priority <> UplinkSpeedLimit Or TreeInfo(2, it).Queue <> QUEUE_NAME Or TreeInfo(2, it).Parent <> ParentTree & "_Upload" Or TreeInfo(2, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(2, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Upload")
                                Cmd.Add("=priority=" & UplinkSpeedLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch for the OFF upload pass.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' OFF Download Rules
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' OFF download pass, row 3, with the priority worked out as in every other
                    ' pass.
                    Dim DownlinkSpeddLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            DownlinkSpeddLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If DownlinkSpeddLimit = 0 Then DownlinkSpeddLimit = Tarif.Priority
                        Else
                            DownlinkSpeddLimit = Tarif.Priority
                        End If
                    End If

                    Dim NAME_TARIF As String = "MikroBILL_Tarif_BLOCKED_DOWN_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_BLOCKED_DOWN_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    ' The mark uses OFF_DOWN, while the queue type above keeps BLOCKED_DOWN.
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_OFF_DOWN_" & Tarif.NameToMangle

                    If Not InTreee(3, it) Then
                        ' This is gated by the same QueueTree_BLOCKED flag as the OFF upload
                        ' entry.
                        If Tarif.QueueTree_BLOCKED Then
                            ' This has the same form as DOWN_OFF_QT_NAME, so a later scan finds
                            ' this entry in row 3.
                            Dim NAME_NEW As String = "MikroBILL_Tarif_OFF_DOWN_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                            Dim Cmd As New List(Of String)
                            Dim R As List(Of String)
                            Cmd.Add("/queue/tree/add")
                            Cmd.Add("=name=" & NAME_NEW)
                            Cmd.Add("=priority=" & DownlinkSpeddLimit)
                            Cmd.Add("=packet-mark=" & PACKET_MARK)
                            Cmd.Add("=queue=" & QUEUE_NAME)
                            Cmd.Add("=parent=" & ParentTree & "_Download")

                            MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If
                        End If
                    Else
                        If Not IsNothing(TreeInfo(3, it)) Then

                            ' As in the other passes, QUEUE_NAME here has the "|" & GUID part, so
                            ' it is compared and set with one.
                            If TreeInfo(3, it).Priority <> DownlinkSpeddLimit Or TreeInfo(3, it).Queue <> QUEUE_NAME Or TreeInfo(3, it).Parent <> ParentTree & "_Download" Or TreeInfo(3, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(3, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Download")
                                Cmd.Add("=priority=" & DownlinkSpeddLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch for the OFF download pass.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next


            ' Upload Rules Credit
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' CREDIT upload pass, row 4.
                    Dim UplinkSpeedLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            UplinkSpeedLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If UplinkSpeedLimit = 0 Then UplinkSpeedLimit = Tarif.Priority
                        Else
                            UplinkSpeedLimit = Tarif.Priority
                        End If
                    End If

                    ' For CREDIT, the entry name, the queue type name and the mark all use the
                    ' word CREDIT. This name equals UPLD_QT_NAME_CREDIT from the scan.
                    Dim NAME_TARIF As String = "MikroBILL_Tarif_CREDIT_UP_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_CREDIT_UP_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_CREDIT_UP_" & Tarif.NameToMangle

                    If Not InTreee(4, it) Then
                        ' A CREDIT entry is added only when QueueTree_CREDIT is set. An existing
                        ' CREDIT entry is still updated when the flag is clear.
                        If Tarif.QueueTree_CREDIT Then
                            Dim Cmd As New List(Of String)
                            Dim R As List(Of String)

                            Cmd.Add("/queue/tree/add")
                            Cmd.Add("=name=" & NAME_TARIF)
                            Cmd.Add("=priority=" & UplinkSpeedLimit)
                            Cmd.Add("=packet-mark=" & PACKET_MARK)
                            Cmd.Add("=queue=" & QUEUE_NAME)
                            Cmd.Add("=parent=" & ParentTree & "_Upload")

                            MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Row 4 update against the _Upload parent, addressed by the scanned ID.
                        If Not IsNothing(TreeInfo(4, it)) Then
                            If TreeInfo(4, it).Priority <> UplinkSpeedLimit Or TreeInfo(4, it).Queue <> QUEUE_NAME Or TreeInfo(4, it).Parent <> ParentTree & "_Upload" Or TreeInfo(4, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(4, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Upload")
                                Cmd.Add("=priority=" & UplinkSpeedLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch for the CREDIT upload pass.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Download Rules Credit
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' CREDIT download pass, row 5, with the same priority value as the other
                    ' passes.
                    Dim DownlinkSpeedLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            DownlinkSpeedLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If DownlinkSpeedLimit = 0 Then DownlinkSpeedLimit = Tarif.Priority
                        Else
                            DownlinkSpeedLimit = Tarif.Priority
                        End If
                    End If

                    ' This mirrors DOWN_QT_NAME_CREDIT from the scan, so a CREDIT download entry
                    ' added here is found in row 5 next time.
                    Dim NAME_TARIF As String = "MikroBILL_Tarif_CREDIT_DOWN_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_CREDIT_DOWN_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_CREDIT_DOWN_" & Tarif.NameToMangle

                    ' The add is gated by QueueTree_CREDIT, and the update in the Else branch is
                    ' not.
                    If Not InTreee(5, it) Then
                        If Tarif.QueueTree_CREDIT Then
                            Dim Cmd As New List(Of String)
                            Dim R As List(Of String)
                            Cmd.Add("/queue/tree/add")
                            Cmd.Add("=name=" & NAME_TARIF)
                            Cmd.Add("=priority=" & DownlinkSpeedLimit)
                            Cmd.Add("=packet-mark=" & PACKET_MARK)
                            Cmd.Add("=queue=" & QUEUE_NAME)
                            Cmd.Add("=parent=" & ParentTree & "_Download")

                            MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Row 5 update against the _Download parent.
                        If Not IsNothing(TreeInfo(5, it)) Then
                            If TreeInfo(5, it).Priority <> DownlinkSpeedLimit Or TreeInfo(5, it).Queue <> QUEUE_NAME Or TreeInfo(5, it).Parent <> ParentTree & "_Download" Or TreeInfo(5, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(5, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Download")
                                Cmd.Add("=priority=" & DownlinkSpeedLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch for the CREDIT download pass.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' TURBO Upload Rules
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' TURBO upload pass, row 6. TURBO entries get the same priority as the normal
                    ' ones, because nothing in this method sets a different priority for TURBO.
                    Dim UplinkSpeedLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            UplinkSpeedLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If UplinkSpeedLimit = 0 Then UplinkSpeedLimit = Tarif.Priority
                        Else
                            UplinkSpeedLimit = Tarif.Priority
                        End If
                    End If

                    ' This equals UPLD_QT_NAME_TURBO from the scan, and the queue type and mark
                    ' also use TURBO.
                    Dim NAME_TARIF As String = "MikroBILL_Tarif_TURBO_UP_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_TURBO_UP_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_TURBO_UP_" & Tarif.NameToMangle

                    If Not InTreee(6, it) Then
                        ' A TURBO entry is added only when QueueTree_TURBO is set. An existing
                        ' TURBO entry is updated regardless of the flag.
                        If Tarif.QueueTree_TURBO Then
                            Dim Cmd As New List(Of String)
                            Dim R As List(Of String)

                            Cmd.Add("/queue/tree/add")
                            Cmd.Add("=name=" & NAME_TARIF)
                            Cmd.Add("=priority=" & UplinkSpeedLimit)
                            Cmd.Add("=packet-mark=" & PACKET_MARK)
                            Cmd.Add("=queue=" & QUEUE_NAME)
                            Cmd.Add("=parent=" & ParentTree & "_Upload")

                            MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Row 6 update against the _Upload parent.
                        If Not IsNothing(TreeInfo(6, it)) Then
                            If TreeInfo(6, it).Priority <> UplinkSpeedLimit Or TreeInfo(6, it).Queue <> QUEUE_NAME Or TreeInfo(6, it).Parent <> ParentTree & "_Upload" Or TreeInfo(6, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(6, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Upload")
                                Cmd.Add("=priority=" & UplinkSpeedLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch for the TURBO upload pass.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' TURBO Download Rules
            For it As Integer = 0 To Tarifs.Count - 1
                Try
                    Dim Tarif As Settings.TarifInfo = Tarifs(it)

                    ' TURBO download pass, row 7, which is the last pass.
                    Dim DownlinkSpeddLimit As Integer = 8
                    If Tarif.LimitsOnOFF Then
                        If Tarif.UseTimeBilling Then
                            DownlinkSpeddLimit = CInt(Tarif.TimeBilling.Priority24h(WeekDay, Hour))
                            If DownlinkSpeddLimit = 0 Then DownlinkSpeddLimit = Tarif.Priority
                        Else
                            DownlinkSpeddLimit = Tarif.Priority
                        End If
                    End If

                    ' This has the same form as DOWN_QT_NAME_TURBO in the scan.
                    Dim NAME_TARIF As String = "MikroBILL_Tarif_TURBO_DOWN_" & GroupBase & "_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim QUEUE_NAME As String = "MikroBILL_Tarif_TURBO_DOWN_" & Tarif.NameToMangle & "|" & Tarif.GUID
                    Dim PACKET_MARK As String = "MikroBILL_Group_" & GroupName & "_Tarif_TURBO_DOWN_" & Tarif.NameToMangle

                    ' The add is gated by QueueTree_TURBO, the same flag as the TURBO upload
                    ' entry.
                    If Not InTreee(7, it) Then
                        If Tarif.QueueTree_TURBO Then
                            Dim Cmd As New List(Of String)
                            Dim R As List(Of String)
                            Cmd.Add("/queue/tree/add")
                            Cmd.Add("=name=" & NAME_TARIF)
                            Cmd.Add("=priority=" & DownlinkSpeddLimit)
                            Cmd.Add("=packet-mark=" & PACKET_MARK)
                            Cmd.Add("=queue=" & QUEUE_NAME)
                            Cmd.Add("=parent=" & ParentTree & "_Download")

                            MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Row 7 update against the _Download parent.
                        If Not IsNothing(TreeInfo(7, it)) Then

                            If TreeInfo(7, it).Priority <> DownlinkSpeddLimit Or TreeInfo(7, it).Queue <> QUEUE_NAME Or TreeInfo(7, it).Parent <> ParentTree & "_Download" Or TreeInfo(7, it).PacketMark <> PACKET_MARK Then

                                Dim Cmd As New List(Of String)
                                Dim R As List(Of String)

                                Cmd.Add("/queue/tree/set")
                                Cmd.Add("=numbers=" & TreeInfo(7, it).ID)
                                Cmd.Add("=queue=" & QUEUE_NAME)
                                Cmd.Add("=packet-mark=" & PACKET_MARK)
                                Cmd.Add("=parent=" & ParentTree & "_Download")
                                Cmd.Add("=priority=" & DownlinkSpeddLimit)

                                MyTik.Send3(Cmd) : R = MyTik.ReadToEnd(False, 0L, False, False)

                                If Not MyTik.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    ' Leaving here skips only the remaining tariffs of this last
                                    ' pass.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Per-tariff catch for the TURBO download pass.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            Next

        Catch ex As Exception
            ' The outer catch is reached only for failures outside the per-tariff handlers. One
            ' example is Tarifs being Nothing, which makes reading Tarifs.Count throw before any
            ' pass runs.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
