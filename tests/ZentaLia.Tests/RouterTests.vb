Imports Xunit
Imports ZentaLia

''' <summary>
''' The router objects kept in line with the router connections, the client list with its licence
''' limit, the contract a new client gets, and the white addresses of the router sync.
''' </summary>
<Collection("Core state")>
Public Class RouterTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    Private Shared Function Client(Contract As String) As User
        Dim U As New User
        U.PersonalInfo.Contract = Contract
        Return U
    End Function

    ''' <summary>
    ''' A router connection that is switched off, so no router thread is started for it.
    ''' </summary>
    Friend Shared Function Router(GUID As Long) As Settings.Connection
        Dim C As New Settings.Connection(GUID)
        C.IP = "127.0.0.1"
        C.Enabled = False
        Return C
    End Function

    <Fact>
    Public Sub RouterObjectsFollowTheConnections()
        Dim PrevConn As New List(Of Settings.Connection)(Core.MyParams.ConnectParams)
        Dim PrevObjs As New List(Of MikroTikObjects)(Core.MyParams.MTikObjects)
        Try
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.MTikObjects.Clear()
            Core.MyParams.ConnectParams.Add(Router(7401000001))
            Core.MyParams.ConnectParams.Add(Router(7401000002))
            Core.ReFillMikroTiks(0, Core.TikActionInfo.Edit)
            Assert.Equal({7401000001L, 7401000002L}, Core.MyParams.MTikObjects.Select(Function(O) O.MTik.ParentGUID).ToArray)
            Dim Second = Core.MyParams.MTikObjects(1)

            Core.MyParams.ConnectParams.RemoveAt(0)
            Core.ReFillMikroTiks(7401000001, Core.TikActionInfo.Remove)
            Assert.Single(Core.MyParams.MTikObjects)
            Assert.Same(Second, Core.MyParams.MTikObjects(0))
        Finally
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.ConnectParams.AddRange(PrevConn)
            Core.MyParams.MTikObjects.Clear()
            Core.MyParams.MTikObjects.AddRange(PrevObjs)
        End Try
    End Sub

    <Fact>
    Public Sub ClientIsListedOnceAndNotBeyondTheLicenceLimit()
        Dim Prev As New List(Of User)(Core.UsersArray)
        Try
            Core.UsersArray.Clear()
            Dim First = Client("1")
            Assert.True(Core.CleanUserAndAdd(First))
            Assert.True(Core.CleanUserAndAdd(First))
            Assert.Single(Core.UsersArray)

            Assert.False(Core.CleanUserAndAdd(Client("2"), True))
            Assert.Single(Core.UsersArray)

            While Core.UsersArray.Count < Core.MyParams.Activation.USR_LIM
                Core.UsersArray.Add(New User)
            End While
            Assert.False(Core.CleanUserAndAdd(Client("3")))
            Assert.Equal(CInt(Core.MyParams.Activation.USR_LIM), Core.UsersArray.Count)
        Finally
            Core.UsersArray.Clear()
            Core.UsersArray.AddRange(Prev)
        End Try
    End Sub

    <Fact>
    Public Sub NewClientGetsTheContractAfterTheHighestOrTheFirstGap()
        Dim Prev As New List(Of User)(Core.UsersArray)
        Try
            Core.UsersArray.Clear()
            Core.UsersArray.AddRange({Client("1"), Client("2"), Client("4")})
            Assert.Equal("5", Core.GetFirstFreeContract(True, 0))
            Assert.Equal("3", Core.GetFirstFreeContract(False, 0))
            Assert.Equal("5", Core.GetFirstFreeContract(False, 1))
        Finally
            Core.UsersArray.Clear()
            Core.UsersArray.AddRange(Prev)
        End Try
    End Sub

    <Fact>
    Public Sub WhiteAddressIsOneInAWhitePool()
        Dim Pool As New DHCPpool("white", New List(Of IPRange) From {New IPRange("198.51.100.1", "198.51.100.20", 7402000002)}, 7402000001, True)
        SyncLock Core.MyParams.DHCPPools
            Core.MyParams.DHCPPools.Add(Pool)
        End SyncLock
        Try
            Dim U As New User
            Dim Inside As New Settings.IP_MAC_Info("198.51.100.7", "", Core.ConvertIPtoINT("198.51.100.7"), "", 0, U)
            Dim Outside As New Settings.IP_MAC_Info("198.51.100.30", "", Core.ConvertIPtoINT("198.51.100.30"), "", 0, U)
            Assert.True(Core.CheckIsWhiteIP(Inside))
            Assert.False(Core.CheckIsWhiteIP(Outside))
            Pool.IsWhitePool = False
            Assert.False(Core.CheckIsWhiteIP(Inside))
        Finally
            SyncLock Core.MyParams.DHCPPools
                Core.MyParams.DHCPPools.Remove(Pool)
            End SyncLock
        End Try
    End Sub

End Class
