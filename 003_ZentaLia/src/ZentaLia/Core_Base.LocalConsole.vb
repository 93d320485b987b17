' What the windows both consoles share ask of the local console: who works in it and where its
' commands go.
Partial Module Core

    ''' <summary>
    ''' The local console's commands, run in this process (ServiceConnector.Local.vb).
    ''' </summary>
    Friend SVC_Connector As New ServiceConnector

    ''' <summary>
    ''' The local console works as the administrator: the first enabled cashier with the
    ''' Administration right (the start keeps one, AddAdminCashier).
    ''' </summary>
    Friend ReadOnly Property MyCashier As Settings.CashierInfo
        Get
            If IsNothing(MyParams) Then Return Nothing
            SyncLock MyParams.CashiersList
                Return MyParams.CashiersList.Find(Function(C) C.Enabled AndAlso C.CheckPermission(CashierPermission.Administration))
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The local console holds every right.
    ''' </summary>
    Friend Function CheckPermission(Permission As CashierPermission) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The quick command of this GUID for each of the clients, run here as the administrator's.
    ''' </summary>
    Friend Sub StartShortcut(ByVal Usrs() As User, ByVal GUID As Long, ByRef NowClosing As Boolean)
        Dim Sh As Settings.ShortcutInfo = FindIndexCore.FindShortcuts(GUID)
        For Each Usr As User In Usrs
            StartShortcut(Usr, Sh, InitiatorType.Cashier, MyCashier.GUID, SVC_Connector.Terminal)
        Next
    End Sub

End Module
