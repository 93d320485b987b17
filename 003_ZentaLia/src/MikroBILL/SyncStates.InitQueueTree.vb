' Keeps a MikroTik router's queue tree in the layout the billing code expects, sending RouterOS
' API commands through MyTik and reading each reply before the next. InitQueueTree walks the
' router's current queue entries in Tree. It deletes tariff queues whose group ID or tariff name
' no longer resolves, then makes sure the MikroBILL_Global root and its MikroBILL_Download and
' MikroBILL_Upload children exist, sizing the children from the live WAN links.
' ManageQueueTreeGroups adds or resizes one download and one upload queue per group beneath those
' children, and records the router IDs of the ones it finds on the group. Both methods stop at the
' first lost connection and log exceptions instead of rethrowing them.
Imports System.Linq.Enumerable
Imports System.Text
Imports Renci.SshNet.Common
Imports MikroBILL.Settings
Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' Tree is ByRef, and entries deleted on the router are also removed from it, so the caller
    ''' sees the removals; queues created here are not added to Tree.
    ''' </summary>
    Public Sub InitQueueTree(ByRef Tree As List(Of MTRI), MyConnection As Connection, Tarifs As List(Of TarifInfo), Groups As List(Of GroupInfo), MyTik As MikroTik)
        Dim Sb As New List(Of StringBuilder)
        Try

            Dim Root As MTRI
            Dim Download As MTRI = Nothing
            Dim Upload As MTRI = Nothing
            Dim gCheck As Boolean
            Dim uCheck As Boolean
            Dim dCheck As Boolean

            ' The loop runs backwards so that Tree.RemoveAt(x) only shifts entries already
            ' visited. If several names share a root prefix, the lowest-index match ends up in
            ' Root, Download or Upload because it is assigned last.
            For x = (Tree.Count - 1) To 0 Step -1

                If Tree(x).Name.StartsWith("MikroBILL_Global") Then
                    gCheck = True
                    Root = Tree(x)
                ElseIf Tree(x).Name.StartsWith("MikroBILL_Download") Then
                    dCheck = True
                    Download = Tree(x)
                ElseIf Tree(x).Name.StartsWith("MikroBILL_Upload") Then
                    uCheck = True
                    Upload = Tree(x)
                End If
                If Tree(x).Name.StartsWith("MikroBILL_Tarif_") Then
                    Dim strP As String = ""
                    Dim IDP As String = ""
                    ' Mid from position 17 drops the 16-character "MikroBILL_Tarif_" prefix, and
                    ' the direction and state markers are stripped wherever they occur. For
                    ' example, "MikroBILL_Tarif_UP_12_Basic|a" becomes "12_Basic|a", which gives
                    ' IDP "12" before the first underscore and, after cutting at "|", the tariff
                    ' name "Basic".
                    strP = Mid(Tree(x).Name, 17).Replace("UP_", "").Replace("DOWN_", "").Replace("OFF_", "").Replace("CREDIT_", "").Replace("TURBO_", "")
                    Dim indx As Integer = InStr(strP, "_")
                    If indx > 0 Then
                        IDP = Mid(strP, 1, indx - 1)
                        strP = Mid(strP.Split("|"c)(0), indx + 1)
                        ' A group part that is not numeric (the Else below) or a name with no
                        ' underscore (the outer Else) also gets the queue removed.
                        If IsNumeric(IDP) Then
                            Dim TrfInd = FindIndexCore.FindTarifIndex(strP, False, Tarifs)
                            Dim GrpInd As GroupInfo = Nothing


                            ' NullGroup is matched by its GUID before the group list is searched,
                            ' so queues of ungrouped tariffs survive.
                            If CLng(IDP) = NullGroup.GUID Then
                                GrpInd = NullGroup
                            Else
                                GrpInd = FindIndexCore.FindGroupIndexFromGUID(CLng(IDP), Groups)
                            End If


                            ' The queue is deleted when either lookup returns Nothing: an unknown
                            ' tariff name or a GUID that matches no group.
                            If (IsNothing(TrfInd) Or IsNothing(GrpInd)) Then
                                Dim GrpCMD As New List(Of String)

                                GrpCMD.Add("/queue/tree/remove")
                                GrpCMD.Add("=numbers=" & Tree(x).ID)
                                ' The reply is drained with ReadToEnd before the connection check.
                                ' A lost connection exits the whole Sub, so the root and child
                                ' queues below are not checked or created on that pass.
                                MyTik.Send3(GrpCMD)
                                Dim s2 = MyTik.ReadToEnd(False)
                                If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                                ' The entry is dropped from the list only after the remove command
                                ' was sent and the link was still up.
                                Tree.RemoveAt(x)
                            End If

                        Else
                            Dim GrpCMD As New List(Of String)

                            GrpCMD.Add("/queue/tree/remove")
                            GrpCMD.Add("=numbers=" & Tree(x).ID)
                            MyTik.Send3(GrpCMD)
                            Dim s2 = MyTik.ReadToEnd(False)
                            If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                            Tree.RemoveAt(x)
                        End If

                    Else
                        Dim GrpCMD As New List(Of String)

                        GrpCMD.Add("/queue/tree/remove")
                        GrpCMD.Add("=numbers=" & Tree(x).ID)
                        MyTik.Send3(GrpCMD)
                        Dim s2 = MyTik.ReadToEnd(False)
                        If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                        Tree.RemoveAt(x)
                    End If


                End If

            Next

            Try

                Dim SetDown As Long = 0
                Dim SetUp As Long = 0

                ' Sums capacity over interfaces that are WAN, alive and visible. A zero CurTop
                ' value counts as 100,000,000 for that link; otherwise the value is scaled by
                ' Kbit_Size.
                For z = 0 To MyConnection.InterfaceBallance.Count - 1
                    If MyConnection.InterfaceBallance(z).IsWAN And MyConnection.InterfaceBallance(z).Alive And MyConnection.InterfaceBallance(z).IsVisible Then
                        SetDown = SetDown + If(MyConnection.InterfaceBallance(z).CurTopRx = 0, 100000000, MyConnection.InterfaceBallance(z).CurTopRx * MyParams.Kbit_Size)
                        SetUp = SetUp + If(MyConnection.InterfaceBallance(z).CurTopTx = 0, 100000000, MyConnection.InterfaceBallance(z).CurTopTx * MyParams.Kbit_Size)
                    End If
                Next
                ' Leaves 10% headroom. With a Kbit_Size of 1000, WAN links reporting 50000 and 0
                ' give 50,000,000 + 100,000,000 = 150,000,000, which becomes 135,000,000 here.
                SetDown = SetDown * 0.9
                SetUp = SetUp * 0.9
                ' The root is only created when missing, and it has no limit of its own; the two
                ' children below carry the WAN limits.
                If Not gCheck Then


                    Dim GrpCMD As New List(Of String)

                    GrpCMD.Add("/queue/tree/add")
                    GrpCMD.Add("=burst-limit=0")
                    GrpCMD.Add("burst-threshold=0")
                    GrpCMD.Add("=burst-time=0s")
                    GrpCMD.Add("=limit-at=0")
                    GrpCMD.Add("=max-limit=0")
                    GrpCMD.Add("=name=MikroBILL_Global")
                    GrpCMD.Add("=priority=8")


                    ' The parent name depends on the major version stored on
                    ' Back_MT_Controller.Parent.MTik, not on MyTik. It falls back to "global" when
                    ' no version is known.
                    If Not IsNothing(Back_MT_Controller.Parent.MTik.Ver) Then
                        GrpCMD.Add("=parent=" & If(Back_MT_Controller.Parent.MTik.Ver.MajorVer >= 6, "global", "global-in"))
                    Else
                        GrpCMD.Add("=parent=global")
                    End If

                    MyTik.Send3(GrpCMD)
                    Dim s = MyTik.ReadToEnd(False)
                    If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                End If

                ' A newly created child gets SetDown straight away. An existing one is only
                ' rewritten when its stored limit differs.
                If Not dCheck Then


                    Dim GrpCMD As New List(Of String)

                    GrpCMD.Add("/queue/tree/add")
                    GrpCMD.Add("=burst-limit=0")
                    GrpCMD.Add("burst-threshold=0")
                    GrpCMD.Add("=burst-time=0s")
                    GrpCMD.Add("=limit-at=0")
                    GrpCMD.Add("=max-limit=" & SetDown)
                    GrpCMD.Add("=name=MikroBILL_Download")
                    GrpCMD.Add("=priority=8")
                    GrpCMD.Add("=parent=MikroBILL_Global")

                    MyTik.Send3(GrpCMD)
                    Dim s = MyTik.ReadToEnd(False)
                    If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                Else
                    If Not IsNothing(Download) Then
                        ' The stored MaxRx is compared with SetDown divided by 1000, so
                        ' 135,000,000 compares as 135,000. Only a mismatch sends a set, which
                        ' avoids rewriting the router on every pass.
                        If Download.MaxLimits.MaxRx <> CInt(SetDown / 1000) Then
                            Dim GrpCMD As New List(Of String)
                            GrpCMD.Add("/queue/tree/set")
                            GrpCMD.Add("=max-limit=" & SetDown)
                            GrpCMD.Add("=numbers=" & Download.ID)
                            GrpCMD.Add("=parent=MikroBILL_Global")


                            MyTik.Send3(GrpCMD)
                            Dim s = MyTik.ReadToEnd(False)
                            If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                        End If
                    End If

                End If

                If Not uCheck Then

                    Dim GrpCMD As New List(Of String)

                    GrpCMD.Add("/queue/tree/add")
                    GrpCMD.Add("=burst-limit=0")
                    GrpCMD.Add("burst-threshold=0")
                    GrpCMD.Add("=burst-time=0s")
                    GrpCMD.Add("=limit-at=0")
                    GrpCMD.Add("=max-limit=" & SetUp)
                    GrpCMD.Add("=name=MikroBILL_Upload")
                    GrpCMD.Add("=priority=8")
                    GrpCMD.Add("=parent=MikroBILL_Global")



                    MyTik.Send3(GrpCMD)
                    Dim s = MyTik.ReadToEnd(False)
                    If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                Else
                    If Not IsNothing(Upload) Then
                        ' The upload child follows the same rule, comparing the node's MaxRx field
                        ' with SetUp / 1000.
                        If Upload.MaxLimits.MaxRx <> CInt(SetUp / 1000) Then
                            Dim GrpCMD As New List(Of String)
                            GrpCMD.Add("/queue/tree/set")
                            GrpCMD.Add("=numbers=" & Upload.ID)
                            GrpCMD.Add("=max-limit=" & SetUp)
                            GrpCMD.Add("=parent=MikroBILL_Global")


                            MyTik.Send3(GrpCMD)
                            Dim s = MyTik.ReadToEnd(False)
                            If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An error while sizing or creating the root queues is logged here, and since
                ' nothing follows, the method then ends.
                ErrorToLog(ex)
            End Try


        Catch ex As Exception
            ' Errors in the scan and removal loop land here and skip the sizing block entirely.
            ErrorToLog(ex)
        End Try

    End Sub
    ''' <summary>
    ''' The group queues are created with MikroBILL_Download and MikroBILL_Upload as parents, so
    ''' they rely on InitQueueTree having made those nodes on the router.
    ''' </summary>
    Public Sub ManageQueueTreeGroups(MyTik As MikroTik, MyConnection As Connection, ParentGrp As GroupInfo, ByRef Tree As List(Of MTRI), Tarifs As List(Of TarifInfo), Groups As List(Of GroupInfo))
        Dim Sb As New List(Of StringBuilder)
        Try
            Dim GName As String = ParentGrp.Name

            Dim Upload As MTRI = Nothing
            Dim Download As MTRI = Nothing
            Dim uCheck As Boolean
            Dim dCheck As Boolean


            ' An unnamed group uses the literal "NullGroup", so its queue names still have a
            ' middle part to match on.
            If String.IsNullOrEmpty(GName) Then GName = "NullGroup"

            Try

                ' Nothing is removed in this scan. It only finds the group's queues, and the
                ' lowest-index match wins, as in InitQueueTree. Their router IDs are stored on the
                ' group per connection GUID for later use.
                For x = (Tree.Count - 1) To 0 Step -1

                    If Tree(x).Name.StartsWith("MikroBILL_" & GName & "_Download") Then
                        dCheck = True
                        Download = Tree(x)
                        ParentGrp.SetDownloadTreeID(Tree(x).ID, MyConnection.GUID)
                    ElseIf Tree(x).Name.StartsWith("MikroBILL_" & GName & "_Upload") Then
                        uCheck = True
                        Upload = Tree(x)
                        ParentGrp.SetUploadTreeID(Tree(x).ID, MyConnection.GUID)
                    End If

                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try

                ' A zero SetRx or SetTx means no group limit and becomes 1,000,000,000. Otherwise,
                ' with a Kbit_Size of 1000, a SetRx of 20000 gives 20,000,000.
                Dim SetDown As Long = If(ParentGrp.SetRx = 0, 1000000000, ParentGrp.SetRx * MyParams.Kbit_Size)
                Dim SetUp As Long = If(ParentGrp.SetTx = 0, 1000000000, ParentGrp.SetTx * MyParams.Kbit_Size)
                ' An existing node that reads back with no limit gets 1,000,000,000 in the
                ' in-memory MTRI only; nothing is sent to the router by these two lines.
                If Not IsNothing(Download) Then If Download.MaxLimits.MaxRx = 0 Then Download.MaxLimits.MaxRx = 1000000000
                If Not IsNothing(Upload) Then If Upload.MaxLimits.MaxTx = 0 Then Upload.MaxLimits.MaxTx = 1000000000
                ' A missing download queue is created under MikroBILL_Download with the group's
                ' limit.
                If Not dCheck Then
                    Dim GrpCMD As New List(Of String)

                    GrpCMD.Add("/queue/tree/add")
                    GrpCMD.Add("=burst-limit=0")
                    GrpCMD.Add("burst-threshold=0")
                    GrpCMD.Add("=burst-time=0s")
                    GrpCMD.Add("=limit-at=0")
                    GrpCMD.Add("=max-limit=" & SetDown)
                    GrpCMD.Add("=name=MikroBILL_" & GName & "_Download")
                    GrpCMD.Add("=priority=8")
                    GrpCMD.Add("=parent=MikroBILL_Download")


                    MyTik.Send3(GrpCMD)
                    Dim s = MyTik.ReadToEnd(False)
                    If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                Else
                    If Not IsNothing(Download) Then
                        ' A node whose parent is MikroBILL_Global is never touched here. Any other
                        ' node whose limit differs from SetDown / 1000 is resized and also
                        ' re-parented under MikroBILL_Download by the same set command.
                        If Download.Parent <> "MikroBILL_Global" And Download.MaxLimits.MaxRx <> CInt(SetDown / 1000) Then
                            Dim GrpCMD As New List(Of String)
                            GrpCMD.Add("/queue/tree/set")
                            GrpCMD.Add("=max-limit=" & SetDown)
                            GrpCMD.Add("=numbers=" & Download.ID)

                            GrpCMD.Add("=parent=MikroBILL_Download")
                            MyTik.Send3(GrpCMD)
                            Dim s = MyTik.ReadToEnd(False)
                            If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub

                        End If
                    End If

                End If

                ' The upload queue mirrors the download handling, using SetUp and the
                ' MikroBILL_Upload parent.
                If Not uCheck Then


                    Dim GrpCMD As New List(Of String)

                    GrpCMD.Add("/queue/tree/add")
                    GrpCMD.Add("=burst-limit=0")
                    GrpCMD.Add("burst-threshold=0")
                    GrpCMD.Add("=burst-time=0s")
                    GrpCMD.Add("=limit-at=0")
                    GrpCMD.Add("=max-limit=" & SetUp)
                    GrpCMD.Add("=name=MikroBILL_" & GName & "_Upload")
                    GrpCMD.Add("=priority=8")
                    GrpCMD.Add("=parent=MikroBILL_Upload")


                    MyTik.Send3(GrpCMD)
                    Dim s = MyTik.ReadToEnd(False)
                    If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                Else
                    If Not IsNothing(Upload) Then
                        ' The same parent exclusion applies, and the node's MaxRx field is
                        ' compared with SetUp / 1000.
                        If Upload.Parent <> "MikroBILL_Global" And Upload.MaxLimits.MaxRx <> CInt(SetUp / 1000) Then
                            Dim GrpCMD As New List(Of String)
                            GrpCMD.Add("/queue/tree/set")
                            GrpCMD.Add("=numbers=" & Upload.ID)
                            GrpCMD.Add("=max-limit=" & SetUp)

                            GrpCMD.Add("=parent=MikroBILL_Upload")


                            MyTik.Send3(GrpCMD)
                            Dim s = MyTik.ReadToEnd(False)
                            If Not MyTik.Connected Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False) : Exit Sub
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Failures while adding or resizing are logged, and the method then returns.
                ErrorToLog(ex)
            End Try


        Catch ex As Exception
            ' This outer catch only covers the group name read, because the scan and update blocks
            ' each log their own exceptions.
            ErrorToLog(ex)
        End Try

    End Sub

End Class
End Namespace
