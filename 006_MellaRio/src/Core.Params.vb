' The console's settings and lists, created at its start before the server sends its settings,
' as the server creates its own before it reads its configuration.
Partial Module Core
    Friend Sub CreateParams()
        DBCharset = "utf8"
        MyParams = New Settings
        MyParams.CreateLists()
        MyParams.CreateColumnsList()
        MyParams.BillParams = New Settings.BillSettings
        MyParams.Activation = New Activation
        ' The informer's default texts are entries of the message table, which the start fills first.
        If IsNothing(Strings) Then InitStrings()
        MyParams.SMSInformer = New Settings.SMSInformerInfo
        MyParams.MailInfo = New Settings.MailAcc
        UsersArray = New List(Of User)
        ConfName = ""
        PPP_Auth = New List(Of String)
        ActivityWindows = New List(Of Activity)
        DHCP_POOL = New List(Of DHCP)
        DHCP_POOL2 = New List(Of DHCP)
        GRPForm_BG = New List(Of GRP_BG_info)
        FilesToUpload = New List(Of FilesToUploadInfo)
        NullTarif = New Settings.TarifInfo
        NullGroup = New Settings.GroupInfo
        MyParams.EtalonChars = Split("0 1 2 3 4 5 6 7 8 9 A B C D E F G H I J K L M N O P Q R S T U V W X Y Z a b c d e f g h i j k l m n o p q r s t u v w x y z")
        MyParams.CharsToLogin = MyParams.EtalonChars
        MyParams.CharsToLogin0 = MyParams.EtalonChars
    End Sub
End Module
