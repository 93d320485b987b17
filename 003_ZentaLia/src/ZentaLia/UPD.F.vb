Namespace ZentaLia
Partial Class UPD

    ''' <summary>
    ''' Set when the user asked for the check from the settings window (the check's outcome is for
    ''' the user to see).
    ''' </summary>
    Friend ShowUpdateStatus As Boolean

End Class
End Namespace
