' Reconciles a router's queue tree with the billing settings over the connection held in MyTik.
' InitQueueTree walks the cached Tree list and deletes tariff queues whose encoded group or tariff
' no longer resolves. It then makes sure the MikroBILL_Global root and its MikroBILL_Download and
' MikroBILL_Upload children exist, with a max-limit derived from the live WAN interfaces.
' ManageQueueTreeGroups then adds or updates one download and one upload queue per group beneath
' those children and stores their IDs on the group. Every command is sent with Send3, its reply is
' drained with ReadToEnd, and the method returns early once the connection drops.
Imports System.Text

Namespace ZentaLia
Partial Friend Class SyncStates
    ''' <summary>
    ''' Tree is the caller's cached copy of the queue tree, and stale tariff entries are removed
    ''' from it as they are deleted on the router, so the caller sees the pruned list. Root nodes
    ''' are detected by name prefix, so an entry whose name merely begins with MikroBILL_Global,
    ''' MikroBILL_Download or MikroBILL_Upload counts as present and is not added again.
    ''' </summary>
    Public Sub InitQueueTree(ByRef Tree As List(Of MTRI), MyConnection As Settings.Connection, Tarifs As List(Of Settings.TarifInfo), Groups As List(Of Settings.GroupInfo), MyTik As MikroTik)
        Dim Commands As New List(Of StringBuilder)
        Dim bGlobal As Boolean, UpFull As Boolean, DownFull As Boolean
        Try
            Dim Global_Obj As MTRI
            Dim Up_Obj As MTRI = Nothing
            Dim Down_Obj As MTRI = Nothing
            ' An exception in the pruning loop lands in the outer catch and skips the root-node
            ' phase entirely; failures in that phase are logged by its own inner catch instead.
            Try
                ' Walks backwards so that Tree.RemoveAt(r) only shifts entries already visited and
                ' every remaining index stays valid.
                For r = Tree.Count - 1 To 0 Step -1
                    With Tree(r)
                        Dim Tar_Obj As Settings.TarifInfo = Nothing

                        If .Name.StartsWith("MikroBILL_Global") Then
                            bGlobal = True
                            Global_Obj = Tree(r)
                        ElseIf .Name.StartsWith("MikroBILL_Download") Then
                            DownFull = True
                            Down_Obj = Tree(r)
                        ElseIf .Name.StartsWith("MikroBILL_Upload") Then
                            UpFull = True
                            Up_Obj = Tree(r)
                        End If

                        ' Tariff queues carry the group GUID and the tariff name inside their own
                        ' name; any entry that cannot be parsed or resolved is removed from the
                        ' router and from Tree.
                        If .Name.StartsWith("MikroBILL_Tarif_") Then
                            Dim tmp_Tar As String = ""
                            Dim tmp_Grp As String = ""
                            ' The 16-character prefix is cut off and the direction or state
                            ' markers are stripped wherever they appear. For example,
                            ' MikroBILL_Tarif_UP_5_Basic|x becomes 5_Basic|x, so sInstr is 2,
                            ' tmp_Grp is 5, and tmp_Tar becomes Basic once everything from the bar
                            ' on is dropped.
                            tmp_Tar = Mid(.Name, 17).Replace("UP_", "").Replace("DOWN_", "").Replace("OFF_", "").Replace("CREDIT_", "").Replace("TURBO_", "")
                            Dim sInstr As Integer = InStr(tmp_Tar, "_")

                            ' Without an underscore there is no group part, so the entry is
                            ' treated as unparseable and deleted.
                            If sInstr <= 0 Then GoTo SearchNow

                            tmp_Grp = Mid(tmp_Tar, 1, sInstr - 1)
                            tmp_Tar = Mid(tmp_Tar.Split("|"c)(0), sInstr + 1)

                            ' The group part must be numeric before CLng converts it; otherwise
                            ' the entry is deleted instead of raising a conversion error.
                            If Not IsNumeric(tmp_Grp) Then GoTo SearchNow

                            Tar_Obj = FindIndexCore.FindTarifIndex(tmp_Tar, False, Tarifs)
                            Dim nwGrp As Settings.GroupInfo = Nothing
                            ' NullGroup is matched on its GUID directly instead of being looked up
                            ' in Groups.
                            If CLng(tmp_Grp) = NullGroup.GUID Then
                                nwGrp = NullGroup
                            Else
                                nwGrp = FindIndexCore.FindGroupIndexFromGUID(CLng(tmp_Grp), Groups)
                            End If
                            ' The entry is kept only when both the tariff and the group resolve.
                            ' Or evaluates both checks, and if either result is Nothing, control
                            ' falls through to the removal.
                            If Not (IsNothing(Tar_Obj) Or IsNothing(nwGrp)) Then Continue For

' Reached by GoTo for malformed names and by fall-through for unresolved ones; the queue is
' removed by its router ID.
SearchNow:                  Dim MyCMD2 As New List(Of String)

                            MyCMD2.Add("/queue/tree/remove")
                            MyCMD2.Add("=numbers=" & .ID)
                            MyTik.Send3(MyCMD2)
                            ' The reply is read to clear the stream, but its contents are not
                            ' checked; only the connection state decides whether to continue.
                            Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)

                            ' If the link dropped during the removal, the method stops at once,
                            ' and Tree keeps only the removals made so far.
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If

                            ' The entry leaves Tree only after the router call returned with the
                            ' connection still up.
                            Tree.RemoveAt(r)
                        End If
                    End With
                Next

                Try
                    Dim DownBall As Long = 0
                    Dim UpBall As Long = 0
                    ' Only WAN interfaces that are alive and visible contribute. A zero top rate
                    ' counts as 100000000 instead of the scaled CurTopRx or CurTopTx.
                    For r = 0 To MyConnection.InterfaceBallance.Count - 1
                        If MyConnection.InterfaceBallance(r).IsWAN = True And MyConnection.InterfaceBallance(r).Alive = True And MyConnection.InterfaceBallance(r).IsVisible = True Then
                            DownBall += If(MyConnection.InterfaceBallance(r).CurTopRx = 0, 100000000, MyConnection.InterfaceBallance(r).CurTopRx * MyParams.Kbit_Size)
                            UpBall += If(MyConnection.InterfaceBallance(r).CurTopTx = 0, 100000000, MyConnection.InterfaceBallance(r).CurTopTx * MyParams.Kbit_Size)
                        End If
                    Next

                    ' Limits are set to 90 percent of the summed capacity. Two qualifying WANs
                    ' with zero top rates give 200000000, so DownBall becomes 180000000, with the
                    ' Long passing through Double and back. With no qualifying interface both stay
                    ' 0.
                    DownBall *= 0.9
                    UpBall *= 0.9
                    If bGlobal = False Then
                        Dim MyCMD2 As New List(Of String)

                        MyCMD2.Add("/queue/tree/add")
                        MyCMD2.Add("=burst-limit=0")
                        MyCMD2.Add("burst-threshold=0")
                        MyCMD2.Add("=burst-time=0s")
                        MyCMD2.Add("=limit-at=0")
                        MyCMD2.Add("=max-limit=0")
                        MyCMD2.Add("=name=MikroBILL_Global")
                        MyCMD2.Add("=priority=8")
                        ' The parent of the root depends on the major version reported by
                        ' Back_MT_Controller.Parent.MTik, not by MyTik. Version 6 or later uses
                        ' global, older versions use global-in, and an unknown version falls back
                        ' to global.
                        If Not IsNothing(Back_MT_Controller.Parent.MTik.Ver) Then
                            MyCMD2.Add("=parent=" & If(Back_MT_Controller.Parent.MTik.Ver.MajorVer >= 6, "global", "global-in"))
                        Else
                            MyCMD2.Add("=parent=global")
                        End If
                        MyTik.Send3(MyCMD2)
                        Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    End If

                    ' A missing download node is created under MikroBILL_Global with DownBall as
                    ' its max-limit; an existing one is only set again when its cached limit
                    ' differs.
                    If DownFull = False Then
                        Dim MyCMD2 As New List(Of String)

                        MyCMD2.Add("/queue/tree/add")
                        MyCMD2.Add("=burst-limit=0")
                        MyCMD2.Add("burst-threshold=0")
                        MyCMD2.Add("=burst-time=0s")
                        MyCMD2.Add("=limit-at=0")
                        MyCMD2.Add("=max-limit=" & DownBall)
                        MyCMD2.Add("=name=MikroBILL_Download")
                        MyCMD2.Add("=priority=8")
                        MyCMD2.Add("=parent=MikroBILL_Global")
                        MyTik.Send3(MyCMD2)
                        Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    Else
                        If Not IsNothing(Down_Obj) Then
                            ' The cached MaxRx is compared with DownBall divided by 1000 and
                            ' rounded by CInt, so 180000000 matches a stored 180000 and no command
                            ' is sent. The set also re-parents the node to MikroBILL_Global.
                            If Not Down_Obj.MaxLimits.MaxRx = CInt(DownBall / 1000) Then
                                Dim MyCMD2 As New List(Of String)

                                MyCMD2.Add("/queue/tree/set")
                                MyCMD2.Add("=max-limit=" & DownBall)
                                MyCMD2.Add("=numbers=" & Down_Obj.ID)
                                MyCMD2.Add("=parent=MikroBILL_Global")
                                MyTik.Send3(MyCMD2)
                                Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)

                                If Not MyTik.Connected Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                    ' Same create-or-update step for the upload node, using UpBall.
                    If UpFull = False Then
                        Dim MyCMD2 As New List(Of String)

                        MyCMD2.Add("/queue/tree/add")
                        MyCMD2.Add("=burst-limit=0")
                        MyCMD2.Add("burst-threshold=0")
                        MyCMD2.Add("=burst-time=0s")
                        MyCMD2.Add("=limit-at=0")
                        MyCMD2.Add("=max-limit=" & UpBall)
                        MyCMD2.Add("=name=MikroBILL_Upload")
                        MyCMD2.Add("=priority=8")
                        MyCMD2.Add("=parent=MikroBILL_Global")
                        MyTik.Send3(MyCMD2)
                        Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    Else
                        If Not IsNothing(Up_Obj) Then
                            If Not Up_Obj.MaxLimits.MaxRx = CInt(UpBall / 1000) Then
                                Dim MyCMD2 As New List(Of String)

                                MyCMD2.Add("/queue/tree/set")
                                MyCMD2.Add("=numbers=" & Up_Obj.ID)
                                MyCMD2.Add("=max-limit=" & UpBall)
                                MyCMD2.Add("=parent=MikroBILL_Global")
                                MyTik.Send3(MyCMD2)
                                Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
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
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller carries on after a partial update.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Ensures one download and one upload queue for ParentGrp, named MikroBILL_ plus the group
    ''' name plus _Download or _Upload, and parented by name to the MikroBILL_Download and
    ''' MikroBILL_Upload nodes that InitQueueTree creates. Found IDs are stored on the group for
    ''' this connection's GUID. Tree is only read here, and newly added queues are not appended to
    ''' it.
    ''' </summary>
    Public Sub ManageQueueTreeGroups(MyTik As MikroTik, MyConnection As Settings.Connection, ParentGrp As Settings.GroupInfo, ByRef Tree As List(Of MTRI), Tarifs As List(Of Settings.TarifInfo), Groups As List(Of Settings.GroupInfo))
        Dim Commands As New List(Of StringBuilder)
        Try
            Dim Calc_GroupName As String = ParentGrp.Name
            Dim UpFull As Boolean, DownFull As Boolean
            Dim Up_Obj As MTRI = Nothing
            Dim Down_Obj As MTRI = Nothing

            ' A group with no name is addressed as NullGroup, so its queues become
            ' MikroBILL_NullGroup_Download and MikroBILL_NullGroup_Upload.
            If String.IsNullOrEmpty(Calc_GroupName) Then Calc_GroupName = "NullGroup"

            Try
                ' Matching is by prefix. When several entries match, the reverse loop leaves the
                ' lowest-index entry in Down_Obj or Up_Obj, and that entry supplies the last ID
                ' passed to SetDownloadTreeID or SetUploadTreeID.
                For r = Tree.Count - 1 To 0 Step -1
                    With Tree(r)
                        If .Name.StartsWith("MikroBILL_" & Calc_GroupName & "_Download") Then
                            DownFull = True
                            Down_Obj = Tree(r)
                            ParentGrp.SetDownloadTreeID(.ID, MyConnection.GUID)
                        ElseIf .Name.StartsWith("MikroBILL_" & Calc_GroupName & "_Upload") Then
                            UpFull = True
                            Up_Obj = Tree(r)
                            ParentGrp.SetUploadTreeID(.ID, MyConnection.GUID)
                        End If
                    End With
                Next
            Catch ex As Exception
                ' A failure while scanning is only logged, and the method still continues to the
                ' create-or-update step with whatever was found.
                ErrorToLog(ex, "", False, False, False)
            End Try

            Try
                ' A zero SetRx or SetTx is treated as no cap and becomes 1000000000; any other
                ' value is scaled by MyParams.Kbit_Size.
                Dim DRx As Long = If(ParentGrp.SetRx = 0, 1000000000, ParentGrp.SetRx * MyParams.Kbit_Size)
                Dim DTx As Long = If(ParentGrp.SetTx = 0, 1000000000, ParentGrp.SetTx * MyParams.Kbit_Size)

                If Not IsNothing(Down_Obj) Then
                    ' A cached limit of zero is replaced by 1000000000 on the found entry before
                    ' the comparisons below.
                    If Down_Obj.MaxLimits.MaxRx = 0 Then Down_Obj.MaxLimits.MaxRx = 1000000000
                End If
                If Not IsNothing(Up_Obj) Then
                    If Up_Obj.MaxLimits.MaxTx = 0 Then Up_Obj.MaxLimits.MaxTx = 1000000000
                End If

                ' Creates the group's download queue with DRx when none was found.
                If DownFull = False Then
                    Dim MyCMD2 As New List(Of String)

                    MyCMD2.Add("/queue/tree/add")
                    MyCMD2.Add("=burst-limit=0")
                    MyCMD2.Add("burst-threshold=0")
                    MyCMD2.Add("=burst-time=0s")
                    MyCMD2.Add("=limit-at=0")
                    MyCMD2.Add("=max-limit=" & DRx)
                    MyCMD2.Add("=name=MikroBILL_" & Calc_GroupName & "_Download")
                    MyCMD2.Add("=priority=8")
                    MyCMD2.Add("=parent=MikroBILL_Download")
                    MyTik.Send3(MyCMD2)
                    Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Else
                    If Not IsNothing(Down_Obj) Then
                        ' An existing node that still hangs under MikroBILL_Global is left alone.
                        ' Otherwise it is set again only if its cached MaxRx differs from DRx
                        ' divided by 1000; for example, DRx 20000000 is compared with 20000. The
                        ' set also moves the node under MikroBILL_Download.
                        If Not Down_Obj.Parent = "MikroBILL_Global" And Not Down_Obj.MaxLimits.MaxRx = CInt(DRx / 1000) Then
                            Dim MyCMD2 As New List(Of String)

                            MyCMD2.Add("/queue/tree/set")
                            MyCMD2.Add("=max-limit=" & DRx)
                            MyCMD2.Add("=numbers=" & Down_Obj.ID)
                            MyCMD2.Add("=parent=MikroBILL_Download")
                            MyTik.Send3(MyCMD2)
                            Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                ' Same step for the upload queue, using DTx and the parent MikroBILL_Upload.
                If UpFull = False Then
                    Dim MyCMD2 As New List(Of String)

                    MyCMD2.Add("/queue/tree/add")
                    MyCMD2.Add("=burst-limit=0")
                    MyCMD2.Add("burst-threshold=0")
                    MyCMD2.Add("=burst-time=0s")
                    MyCMD2.Add("=limit-at=0")
                    MyCMD2.Add("=max-limit=" & DTx)
                    MyCMD2.Add("=name=MikroBILL_" & Calc_GroupName & "_Upload")
                    MyCMD2.Add("=priority=8")
                    MyCMD2.Add("=parent=MikroBILL_Upload")
                    MyTik.Send3(MyCMD2)
                    Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Else
                    If Not IsNothing(Up_Obj) Then
                        ' An upload node still under MikroBILL_Global is not touched; otherwise it
                        ' is set with DTx and moved under MikroBILL_Upload.
                        If Not Up_Obj.Parent = "MikroBILL_Global" And Not Up_Obj.MaxLimits.MaxRx = CInt(DTx / 1000) Then
                            Dim MyCMD2 As New List(Of String)

                            MyCMD2.Add("/queue/tree/set")
                            MyCMD2.Add("=numbers=" & Up_Obj.ID)
                            MyCMD2.Add("=max-limit=" & DTx)
                            MyCMD2.Add("=parent=MikroBILL_Upload")
                            MyTik.Send3(MyCMD2)
                            Dim tmpA As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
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
        Catch ex As Exception
            ' Errors are logged and not rethrown, so queues created before a failure stay on the
            ' router.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
