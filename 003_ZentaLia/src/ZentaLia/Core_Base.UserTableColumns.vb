' Column numbers in the user table that the core functions shared with the console use.
Partial Module Core
    Friend Const ClientDate_2 As Integer = 12
End Module
