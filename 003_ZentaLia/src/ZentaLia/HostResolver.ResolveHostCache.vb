Imports System.Net

Namespace ZentaLia
''' <summary>
''' Resolves the host names written in the LAN lists: each name's addresses go to
''' MyParams.HostIPCache, and the background worker then puts them into the lists
''' (BG_Class.ProcessHostIP). ResolveLanGUID limits the work to one LAN list, LanIndex to the list
''' at that index; -1 and 0 mean all lists.
''' </summary>
Friend Class HostResolver
    Friend ResolveLanGUID As Long = 0
    Private ReadOnly LanIndex As Integer = -1

    Friend Sub New(Caller As Object, LanIndex_ As Integer)
        LanIndex = LanIndex_
    End Sub

    Friend Sub New(Caller As Object, Caller2 As Object, LanIndex_ As Integer)
        LanIndex = LanIndex_
    End Sub

    Friend Sub StartResolveHostCache()
        Try
            If IsNothing(MyParams.HostIPCache) Then MyParams.HostIPCache = New List(Of HostToResolve)
            For L As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                Dim Lan As LanListInfo = MyParams.LansList(L)
                If LanIndex > -1 And L <> LanIndex Then Continue For
                If ResolveLanGUID <> 0 And Lan.GUID <> ResolveLanGUID Then Continue For
                For Each Rng As IPRange In Lan.IpRanges
                    If Not Rng.IsHost Then Continue For
                    Try
                        Dim Entry As IPHostEntry = Dns.GetHostEntry(Rng.OrigString)
                        Dim NewItem As New HostToResolve(Entry, Lan.Name, Rng.OrigString)
                        SyncLock MyParams.HostIPCache
                            For i = MyParams.HostIPCache.Count - 1 To 0 Step -1
                                If MyParams.HostIPCache(i).SrcLanList = NewItem.SrcLanList And MyParams.HostIPCache(i).SrcHostUP = NewItem.SrcHostUP Then MyParams.HostIPCache.RemoveAt(i)
                            Next
                            MyParams.HostIPCache.Add(NewItem)
                        End SyncLock
                    Catch ex As Exception
                        ErrorToLog(ex, Rng.OrigString, True)
                    End Try
                Next
            Next
            If Not IsNothing(BG_Worker) Then BG_Worker.NeedProcessHostIP = True
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
        FirstHostResolvingEnded = True
    End Sub
End Class
End Namespace
