Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' Indexes in UsersArray of the clients on the named tariff (ignoring case). A TikInd above
    ''' -1 keeps only the clients of that router.
    ''' </summary>
    Friend Function FindUSRsIndexFromTarif(TarifName As String, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Result As New List(Of Integer)
        Try
            If TarifName.Length = 0 Then Return Result
            Dim TarifUP = TarifName.ToUpper
            SyncLock UsersArray
                For I As Integer = 0 To UsersArray.Count - 1
                    Dim Obj As User = UsersArray(I)
                    If IsNothing(Obj) Then Continue For
                    If Obj.Billing.Tarif.NameUP <> TarifUP Then Continue For
                    If TikInd > -1 Then If Obj.Billing.LinkedToTik2(TikInd) = False Then Continue For
                    Result.Add(I)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Indexes in UsersArray of the clients that have the service (CurServices).
    ''' </summary>
    Friend Function FindUSRsIndexFromService(ServiceGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Result As New List(Of Integer)
        Try
            SyncLock UsersArray
                For I As Integer = 0 To UsersArray.Count - 1
                    Dim Obj As User = UsersArray(I)
                    If IsNothing(Obj) Then Continue For
                    If TikInd > -1 Then If Obj.Billing.LinkedToTik2(TikInd) = False Then Continue For
                    For Each CSI As CurServiceInfo In Obj.Billing.CurServices
                        If CSI.DstGUID = ServiceGUID Then
                            Result.Add(I)
                            Exit For
                        End If
                    Next
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Indexes in UsersArray of the clients whose reservation of this kind is running.
    ''' </summary>
    Friend Function FindUSRsIndexInReserving(ReservingGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Result As New List(Of Integer)
        Try
            SyncLock UsersArray
                For I As Integer = 0 To UsersArray.Count - 1
                    Dim Obj As User = UsersArray(I)
                    If IsNothing(Obj) Then Continue For
                    If Obj.Billing.ReservingParentGUID <> ReservingGUID Then Continue For
                    If TikInd > -1 Then If Obj.Billing.LinkedToTik2(TikInd) = False Then Continue For
                    If IsReserving(Obj) Then Result.Add(I)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The Tags (GUIDs) of the checked rows of a list.
    ''' </summary>
    Friend Function GetCheckedItems2(ListObj As ListView) As Long()
        Dim Result As New List(Of Long)
        Try
            For Each TmpIndex As Integer In ListObj.CheckedIndices
                Result.Add(CLng(ListObj.Items(TmpIndex).Tag))
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result.ToArray
    End Function

End Module
End Namespace
