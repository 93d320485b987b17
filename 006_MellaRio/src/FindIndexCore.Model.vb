' Searches the shared settings model (Settings: a client's address and MAC setters, a router
' connection's thread) calls in the server's form.
Partial Module FindIndexCore

    ''' <summary>
    ''' The router object of the connection with this GUID, or Nothing.
    ''' </summary>
    Public Function FindTikIndexFromGUID3(GUID As Long) As MikroTikObjects
        Try
            For Count = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(Count)
                If Not IsNothing(MT_Obj.MyConnection) AndAlso MT_Obj.MyConnection.GUID = GUID Then Return MT_Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The client's address record: FindIPIndexNew, then with AlsoInFields an address field of the
    ''' client (FindIPIndex).
    ''' </summary>
    Friend Function FindIPIndex(Usr As User, IP As Integer, FindInPPP As Boolean, IPs As String, ByRef AccIndex As Integer, ByRef IP_Obj As Settings.IP_MAC_Info, AlsoInFields As Boolean) As Settings.IP_MAC_Info
        Dim Found As Settings.IP_MAC_Info = FindIPIndexNew(Usr, IP, FindInPPP, IPs, AccIndex, IP_Obj)
        If IsNothing(Found) And AlsoInFields Then Found = FindIPIndex(Usr, IP, False, IPs, True)
        Return Found
    End Function

    ''' <summary>
    ''' Every client holding the address (in a record or an address field), only those linked to
    ''' one of the connections when they are given, archived tariffs only with SearchInArchive (or
    ''' UniqueAndArchive). Nothing for address 0 or on an error.
    ''' </summary>
    Public Function FindUsersFromIP5(ByVal IP As Integer, Optional ByVal StartPoint As Integer = 0, Optional MyConnection As List(Of Settings.Connection) = Nothing, Optional SearchInArchive As Boolean = False) As List(Of User)
        Try
            If IP = 0 Then Return Nothing
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            Dim Found As New List(Of User)
            SyncLock UsersArray
                For Each U As User In UsersArray
                    If IsNothing(U) Then Continue For
                    If Not SearchInArchive AndAlso U.Billing.Tarif.Archive Then Continue For
                    If IsNothing(FindIPIndex(U, IP, False, "", -1, Nothing, True)) Then Continue For
                    If IsNothing(MyConnection) Then
                        Found.Add(U)
                    ElseIf MyConnection.Exists(Function(Conn) U.Billing.LinkedToTik3(Conn, False)) Then
                        Found.Add(U)
                    End If
                Next
            End SyncLock
            Return Found
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Every client holding the MAC (as a number) but the one with ShortGUID ExeptGUID, only those
    ''' linked to the connection when it is given; archived tariffs only with SearchInArchive (or
    ''' UniqueAndArchive), never with ExeptArchive.
    ''' </summary>
    Public Function FindUsersFromMAC(ByVal MAC As Long, Optional ByVal StartPoint As Integer = 0, Optional MyConnection As Settings.Connection = Nothing, Optional SearchInArchive As Boolean = False, Optional ExeptGUID As Long = -1, Optional ByVal ExeptArchive As Boolean = False) As List(Of User)
        Dim Found As New List(Of User)
        Try
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            If ExeptArchive Then SearchInArchive = False
            SyncLock UsersArray
                For Each U As User In UsersArray
                    If IsNothing(U) Then Continue For
                    If Not SearchInArchive AndAlso U.Billing.Tarif.Archive Then Continue For
                    If U.Autorize.ShortGUID = ExeptGUID Then Continue For
                    If Not IsNothing(MyConnection) AndAlso Not U.Billing.LinkedToTik3(MyConnection, False) Then Continue For
                    If Not IsNothing(FindMACIndex(U, MAC)) Then Found.Add(U)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Found
    End Function

    ''' <summary>
    ''' The lease of the address in the pool with this GUID, or Nothing.
    ''' </summary>
    Friend Function FindPoolIndex2(IP_INT As Integer, PoolGUID As Long) As DHCP
        Try
            For i = Core.DHCP_POOL.Count - 1 To 0 Step -1
                Dim Lease As DHCP = Core.DHCP_POOL.Item(i)
                If Not IsNothing(Lease) AndAlso Lease.PoolGUID = PoolGUID AndAlso Lease.IP_INT = IP_INT Then Return Lease
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The lease of the address in any pool (FindPoolIndex2), or Nothing.
    ''' </summary>
    Friend Function FindPoolIndex(IP_INT As Integer) As DHCP
        Return FindPoolIndex2(IP_INT)
    End Function
End Module
