''' <summary>
''' The client's user ID, login and password at IPTVPORTAL, for the client DstUsr. The client list's menu
''' reads the three boxes after OK.
''' </summary>
Partial Friend Class Add_IPTVPORTAL_User

    ''' <summary>
    ''' The client the account is set for.
    ''' </summary>
    Friend DstUsr As User

End Class
