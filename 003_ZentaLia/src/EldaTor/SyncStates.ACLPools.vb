' Reconciles a MikroTik router's wireless access list and IP pools with the program's billing
' users and DHCP pools, and queues PPP secret additions. CheckACL and ProcessPools each print a
' router table while holding MyTik.NetworkLock with API logging briefly off, read the reply, and
' return early if the connection dropped. Matching entries are linked or queued for change through
' AddToActionStack, and missing ones are queued for addition. Stale entries become raw remove or
' set commands, collected in a list that is passed to ProcessDelayed at the end. AddPPP reads the
' PPPprofiles field, so that list must be filled before it runs.
Imports EldaTor.Settings

Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Profile names that AddPPP checks a user's profile against. If this is still Nothing when a
    ''' user has a non-empty profile, IndexOf throws, AddPPP's Catch logs the error, and no action
    ''' is queued.
    ''' </summary>
    Dim PPPprofiles As List(Of String)

    Public Sub CheckACL(MyTik As MikroTik, MyConnection As Settings.Connection, tmp_UsersArray As List(Of User))
        Dim TmpBToDelete As New List(Of System.Text.StringBuilder)
        Try
            Dim REMfromTik As New List(Of String)()
            ' With Quick set, the whole scan is skipped and ProcessDelayed receives an empty list.
            If Not Quick Then
                Dim Found As Boolean = False
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = tmp_UsersArray(i)
                    If Usr.Billing.Group.WriteToACL Then
                        Found = True
                        Exit For
                    End If
                Next
                ' The router is queried only when ACL writing is enabled and at least one user's
                ' group has WriteToACL.
                If NO_ACL Or Found = False Then Return
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock : MyTik.Send("/interface/wireless/access-list/print", True) : End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                REMfromTik = MyTik.ReadToEnd(False, 0, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return
                End If
                Dim MyList As New List(Of MTRI)
                ' Match grid whose rows are IP_MAC slot indexes from 0 to 999 and whose columns
                ' are user indexes. A True cell means the slot already has a router entry, so the
                ' second pass will not add it again. A slot index above 999 throws, and the Catch
                ' after the entry loop ends that loop early.
                Dim MYarray(999, tmp_UsersArray.Count - 1) As Boolean
                Dim tmpB As New System.Text.StringBuilder
                ' One MTRI per reply line, so MyList(i) and REMfromTik(i) stay aligned.
                For i = 0 To REMfromTik.Count - 1
                    MyList.Add(FindParams_HotSpot(REMfromTik(i)))
                Next
                Try
                    ' Walking backwards keeps that alignment valid after REMfromTik.RemoveAt(i).
                    For i = MyList.Count - 1 To 0 Step -1
                        Dim Item As MTRI = MyList(i)
                        Dim Usr As User = Nothing
                        Dim tmpS As Integer = -1, tmp_Index As Integer = -1
                        ' Entries without the "EldaTor_" prefix are only considered when the
                        ' comment contains "(MikroB"; every other entry is left on the router as
                        ' it is.
                        If Item.Comment.StartsWith("EldaTor_") = False Then
                            If Item.Comment.Contains("(MikroB") = False Then Continue For
                            ' These entries need at least one index, and the first is passed both
                            ' as the user index and as a lookup argument. If no user is found, the
                            ' entry stays on the router untouched.
                            Dim Indx() As Long = GetStartIndex(Item.Comment)
                            If Indx.Length > 0 Then tmp_Index = Indx(0) Else Continue For
                            Usr = FindIndexCore.FindUSRindexFromLeaseMAC2(Item.MAC_address2, MyConnection, True, -1, tmp_Index, "", tmp_Index, tmpS)
                            If IsNothing(Usr) Then Continue For
                        Else
                            Dim Indexes() As Long = GetStartIndex(Item.Comment)
                            ' Prefixed entries need at least two indexes; with fewer they are
                            ' skipped, not removed. A prefixed entry with no matching user falls
                            ' through to removal.
                            If Indexes.Length > 1 Then tmp_Index = Indexes(0) Else Continue For

                            Usr = FindIndexCore.FindUSRindexFromLeaseMAC2(Item.MAC_address2, MyConnection, True, -1, tmp_Index, "", -1, tmpS)
                        End If
                        ' A match stores the router .id on the MAC object under this connection's
                        ' GUID and marks the grid cell.
                        If Not IsNothing(Usr) AndAlso Usr.Billing.Group.WriteToACL Then
                            Dim myMAC_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(tmpS)
                            If Not IsNothing(myMAC_Obj) Then
                                myMAC_Obj.SetACLUserID(Item.ID, MyConnection.GUID)
                                MYarray(tmpS, tmp_Index) = True
                                Dim tmpC As String = GetComment(Usr, True)
                                ' A Change is queued when the router's state or comment is out of
                                ' date. For example, with StatusON True and Disabled False the
                                ' states agree, so only a comment mismatch triggers it.
                                If Not (Item.Disabled = Not Usr.Billing.StatusON) Or tmpC <> Item.Comment Then
                                    Dim dd As New DelayedAction2(Nothing, myMAC_Obj, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(dd, Back_MT_Controller.Parent)
                                End If
                                Continue For
                            End If
                        End If
                        ' Reached when no user matched, the group has WriteToACL off, or the slot
                        ' is Nothing. Every such removal is concatenated into the single builder
                        ' tmpB.
                        Dim RemB As New System.Text.StringBuilder
                        RemB.Append(ReturnWithLen("/interface/wireless/access-list/remove"))
                        RemB.Append(ReturnWithLen("=numbers=" & Item.ID) & vbNullChar)
                        tmpB.Append(RemB)
                        REMfromTik.RemoveAt(i)
                    Next
                Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                End Try
                ' tmpB is handed over only when it holds at least one remove command.
                If tmpB.ToString.Length > 10 Then TmpBToDelete.Add(tmpB)
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    Try
                        Dim Usr As User = tmp_UsersArray(i)
                        If Usr.Billing.Group.WriteToACL = False Then Continue For
                        If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Continue For
                        For ii = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Try
                                Dim myMAC_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(ii)
                                ' Column i here is the position in tmp_UsersArray, while the first
                                ' pass set columns from the index parsed from the comment.
                                If MYarray(ii, i) = False Then
                                    ' Unmatched slots get an Add only if they hold a valid MAC.
                                    If myMAC_Obj.IsCorrectMAC Then
                                        Dim dd As New DelayedAction2(Nothing, myMAC_Obj, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                        AddToActionStack(dd, Back_MT_Controller.Parent)
                                    End If
                                End If
                            Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next
                    Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If
        Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
        End Try
        ' Also reached after a caught exception, so commands collected before the failure are
        ' still processed. The Return statements skip this call.
        ProcessDelayed(TmpBToDelete)
    End Sub

    Public Sub ProcessPools(MyTik As MikroTik, MyConnection As Settings.Connection)
        Dim TmpBToDelete As New List(Of System.Text.StringBuilder)
        Try
            ' Pools are synced only for connections that keep them in the router.
            If MyConnection.PoolsInMikroTik = False Then Return
            Dim B As System.Text.StringBuilder
            Dim myNames As New List(Of String)
            MyTik.TemporaryNoWriteAPIlogs = True
            SyncLock MyTik.NetworkLock : MyTik.Send("/ip/pool/print", True) : End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim REMfromTik As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                Return
            End If
            Dim AR_Pools As List(Of MTRI) = GetMTRI(REMfromTik, Back_MT_Controller.Parent)
            For i = MyParams.DHCPPools.Count - 1 To 0 Step -1
                Dim tmpS As New System.Text.StringBuilder
                For Each Rang As IPRange In MyParams.DHCPPools(i).Ranges
                    tmpS.Append(Rang.StartIP & "-" & Rang.StopIP & ",")
                Next
                myNames.Add("EldaTor_" & MyParams.DHCPPools(i).Name)
                Dim PoolFound As Boolean = False
                For Each Poolt In AR_Pools
                    ' Names are matched case-insensitively against the upper-cased local name.
                    If Poolt.Name.ToUpper = "ELDATOR_" & MyParams.DHCPPools(i).NameUP Then
                        ' A set command is queued only when the router's range text differs from
                        ' the built string.
                        If Poolt.Ranges <> tmpS.ToString.TrimEnd(",").Trim Then
                            B = New System.Text.StringBuilder
                            B.Append(ReturnWithLen("/ip/pool/set"))
                            B.Append(ReturnWithLen("=ranges=" & tmpS.ToString.TrimEnd(",").Trim))
                            B.Append(ReturnWithLen("=.id=" & Poolt.ID) & vbNullChar)
                            TmpBToDelete.Add(B)
                        End If
                        PoolFound = True
                        Exit For
                    End If
                Next
                If PoolFound Then Continue For

                ' Reached when no router pool matched, so the pool is created with the prefixed
                ' name.
                B = New System.Text.StringBuilder
                B.Append(ReturnWithLen("/ip/pool/add"))
                B.Append(ReturnWithLen("=ranges=" & tmpS.ToString.TrimEnd(",").Trim))
                B.Append(ReturnWithLen("=name=EldaTor_" & MyParams.DHCPPools(i).Name) & vbNullChar)
                TmpBToDelete.Add(B)
            Next
            For Each Poolt In AR_Pools
                ' The prefix is 8 characters, so only names with at least three characters after
                ' it can be removed.
                If Poolt.Name.Length > 10 Then
                    ' Unlike the lookup above, this prefix test and the myNames lookup are
                    ' case-sensitive.
                    If Poolt.Name.StartsWith("EldaTor_") AndAlso myNames.IndexOf(Poolt.Name) < 0 Then
                        B = New System.Text.StringBuilder
                        B.Append(ReturnWithLen("/ip/pool/remove"))
                        B.Append(ReturnWithLen("=.id=" & Poolt.ID) & vbNullChar)
                        TmpBToDelete.Add(B)
                    End If
                End If
            Next
        Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
        End Try
        ProcessDelayed(TmpBToDelete)
    End Sub

    Public Sub AddPPP(Usr As User, IP_Obj As IP_MAC_Info, ByRef tmpDelayedActions As List(Of System.Text.StringBuilder))
        Try
            Dim Flag As Boolean
            ' Flag is set when the user has a profile that is not in PPPprofiles; an empty profile
            ' never sets it.
            If Usr.Billing.PPPprofile.Length > 0 Then
                If PPPprofiles.IndexOf(Usr.Billing.PPPprofile) < 0 Then Flag = True
            End If

            Dim dd As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Add, False, "")
            ' Tag "1" marks the queued PPP secret Add as using a profile missing from that list.
            If Flag Then dd.Tag = "1"
            AddToActionStack(dd, Back_MT_Controller.Parent)
        Catch ex As Exception : ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
