' Holds state for the other parts of this partial class: an error text, a test flag with test
' settings, and a config path type.
Namespace ZentaLia
Partial Friend Class WebConfig_Writer

    Friend MyError As String = ""
    Friend IsTest As Boolean = False

    Friend Test_WEBFolder As String = ""
    Friend Test_SFTPFolder As String = ""
    Friend Test_WEB_FTP_Login As String = ""
    Friend Test_WEB_FTP_Pass As String = ""

    Friend ConfigPathType As Settings.ConfigPathTypeInfo = Settings.ConfigPathTypeInfo.Direct

End Class
End Namespace
