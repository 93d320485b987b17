''' <summary>
''' The client's user ID at a TV service (TV_Type), for the client DstUsr. The client list's menu
''' reads TV_User_ID after OK.
''' </summary>
Partial Friend Class AddTrinityUser

    ''' <summary>
    ''' The TV service the ID belongs to.
    ''' </summary>
    Friend TV_Type As Settings.CustomServiceInfo.ServiceTypeInfo

    ''' <summary>
    ''' The client the ID is set for.
    ''' </summary>
    Friend DstUsr As User

End Class
