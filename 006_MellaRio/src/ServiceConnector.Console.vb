''' <summary>
''' The console's side of the connector: the user list being read and the parser of the lists the
''' server pushes (used by the Service_VERB handlers in ServiceConnector_Core).
''' </summary>
Partial Friend Class ServiceConnector

    Friend MyUsersArray As New List(Of User)
    Friend UsersGuids As New List(Of Long)
    Friend SLC2 As New SaveLoadCore2

    Private Sub LogError(ex As Exception)
        ErrorToLog(ex, "", False, False)
    End Sub

    Private Sub TakeServerVersion()
        Core.Ver = CInt(Val(ServerVersion))
        SLC2.Ver = Core.Ver
    End Sub

End Class
