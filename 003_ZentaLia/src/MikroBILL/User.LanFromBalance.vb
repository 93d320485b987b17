' Keeps two lock-guarded lists, one current and one previous, that map a Long key to a destination
' interface name. Each list has an add-or-remove method and a lookup. Writers and readers lock the
' same list object, so a lookup does not run in the middle of a change. An empty interface name
' removes the entry for that key. Setting the last cash change time also clears three unblock
' flags once core parameters are initialized.
Imports System.Collections.ObjectModel

Namespace ZentaLia
Partial Class User
    Implements ICloneable
    Friend Partial Class BillingInfo
        Implements ICloneable
        ''' <summary>
        ''' Scans from the end and updates the first entry whose ParentTik matches, then returns; an
        ''' empty Dstinterface deletes that entry instead. A new entry is added only when nothing
        ''' matches and the name is non-empty, so Add(5, "") with no entry for 5 changes nothing. A
        ''' Nothing Dstinterface throws on Length, and the exception is logged and swallowed.
        ''' </summary>
        Friend Sub AddLanFromBallance(GUID As Long, Dstinterface As String)
            Try
                SyncLock _LansFromBallance
                    For i As Integer = _LansFromBallance.Count - 1 To 0 Step -1
                        If _LansFromBallance(i).ParentTik = GUID Then
                            If Dstinterface.Length > 0 Then
                                _LansFromBallance(i).DstInterface = Dstinterface
                            Else
                                _LansFromBallance.RemoveAt(i)
                            End If
                            Return
                        End If
                    Next
                    If Dstinterface.Length > 0 Then _LansFromBallance.Add(New User.BillingInfo.LansAndTiks(GUID, Dstinterface))
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns "" both when no entry matches and when an error is logged, so callers cannot
        ''' tell these cases apart.
        ''' </summary>
        Friend Function GetLanFromBallance(GUID As Long) As String
            Try
                SyncLock _LansFromBallance
                    For i As Integer = _LansFromBallance.Count - 1 To 0 Step -1
                        If _LansFromBallance(i).ParentTik = GUID Then Return _LansFromBallance(i).DstInterface
                    Next
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Follows the same add-or-remove rules as AddLanFromBallance, applied to the
        ''' previous-interface list under that list's own lock.
        ''' </summary>
        Friend Sub AddPrevLanFromBallance(GUID As Long, Dstinterface As String)
            Try
                SyncLock _PrevLanFromBallance
                    For i As Integer = _PrevLanFromBallance.Count - 1 To 0 Step -1
                        If _PrevLanFromBallance(i).ParentTik = GUID Then
                            If Dstinterface.Length > 0 Then
                                _PrevLanFromBallance(i).DstInterface = Dstinterface
                            Else
                                _PrevLanFromBallance.RemoveAt(i)
                            End If
                            Return
                        End If
                    Next
                    If Dstinterface.Length > 0 Then _PrevLanFromBallance.Add(New User.BillingInfo.LansAndTiks(GUID, Dstinterface))
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        Friend Function GetPrevLanFromBallance(GUID As Long) As String
            Try
                SyncLock _PrevLanFromBallance
                    For i As Integer = _PrevLanFromBallance.Count - 1 To 0 Step -1
                        If _PrevLanFromBallance(i).ParentTik = GUID Then Return _PrevLanFromBallance(i).DstInterface
                    Next
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function
        Friend Property LastCashChange As Date
            Get
                Return _LastCashChange
            End Get
            Set(value As Date)
                _LastCashChange = value
                ' The flags are left alone until parameters are initialized, so assigning the
                ' stored value during loading does not reset unblock state.
                If Core_Base.MyParams.Initialized Then
                    AfterUnblockActions = False
                    UnblockProcessed = False
                    CheckUnblockAfterChangeBalance = False
                End If
            End Set
        End Property
    End Class
End Class
End Namespace
