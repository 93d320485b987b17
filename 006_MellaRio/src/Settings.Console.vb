Namespace ZentaLia
' The console's own pieces of the settings model that 003 links in (Settings) and of 003's
' message dialog (ScriptMSG): the types only the console reads from the server.
Partial Class Settings
    ''' <summary>
    ''' A group of cashiers (MyParams.CashierGroups).
    ''' </summary>
    Friend Class CashierGroupInfo
    End Class

    ''' <summary>
    ''' A router type the server knows (the connection's ConnectionTypeObj).
    ''' </summary>
    Friend Class RouterTypeInfo
    End Class

    ''' <summary>
    ''' A chat with a client and its messages.
    ''' </summary>
    Friend Class ChatInfo
        Friend Class MessageInfo
        End Class
    End Class

    ''' <summary>
    ''' A ticket as the tickets window reads it.
    ''' </summary>
    Friend Class Ticket_DB
    End Class

    ''' <summary>
    ''' A payment that no client could be found for.
    ''' </summary>
    Friend Class UnknownMoney_DB
    End Class
End Class

''' <summary>
''' A router of the server (Settings.MTikObjects). The console holds no router connections: the
''' settings model it shares with the server names this type, the console never creates one.
''' </summary>
Partial Class MikroTikObjects
End Class

Partial Class ScriptMSG
    Friend Enum ReturnObjInfo
        NoReturn
    End Enum
    Friend ReturnType As ReturnObjInfo
    Friend Alert As Boolean
    Friend OkCancel As Boolean
    Friend ShowAfter As Integer = -1
End Class
End Namespace
