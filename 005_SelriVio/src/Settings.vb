''' <summary>
''' The program settings the installer reads from its config file (MyParams).
''' </summary>
Friend Class Settings
    Enum ConfigPathTypeInfo
        Direct = 0
        FTP
        SFTP
    End Enum

    Friend Language As String = ""
    Friend WEBFolder As String = ""
    Friend WEB_CapPort As Integer
    Friend WEB_CapPort2 As Integer
    Friend Magic_Date As Date
    Friend AutoUpdateWEB As Boolean
    Friend ConfigPathType As ConfigPathTypeInfo = ConfigPathTypeInfo.Direct
    Friend WEB_FTP_Login As String = ""
    Friend WEB_FTP_Pass As String = ""
    Friend WEB_FTP_PassiveMode As Boolean
    Friend SFTP_Path As String = ""
End Class
