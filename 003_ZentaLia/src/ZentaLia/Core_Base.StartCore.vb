Imports System.IO

' The start of the server, shared by the console (start form Init) and the headless core
' (Program.Main with /svc, SplashForm).
Partial Module Core

    Private CoreStarted As Boolean

    ''' <summary>
    ''' Creates the settings, the clients list and the background workers, loads the
    ''' configuration (which also starts the console/API server, the agents' server and the
    ''' payment readers) and the plugins, and starts BG_Class.GO on its own thread. Runs once; a
    ''' second call does nothing. On the first start of the headless core (no MikroBILL.xml yet)
    ''' the first-start wizard asks for the database and the administrator and the configuration
    ''' is saved before it is read, so the read finds the wizard's administrator and adds no
    ''' default one.
    ''' </summary>
    Friend Sub StartCore(ServiceMode As Boolean)
        If CoreStarted Then Exit Sub
        CoreStarted = True
        BILLstartTime = Now
        ExecutableFile = Reflection.Assembly.GetExecutingAssembly().Location
        ExecutablePath = GetProcessPath()
        InitStrings()
        CreateParams(ServiceMode)
        ConfPath = PreparePath(If(IsWin(), Core_Win.GetConfPath(), Core_Unix.GetConfPath()))
        Dim FirstRun As Boolean = Not File.Exists(PreparePath(ConfPath & "\MikroBILL.xml"))
        DevEngine = New DevInfo_New
        SLC = New SaveLoadCore
        SLC2 = New SaveLoadCore2
        SLC3 = New SaveLoadCore3
        NW = New NewWeb
        Agent = New AgentBG
        MT_ThreadController = New List(Of MT_ControllerObject)
        DB_Background = New DBExport
        BG_SQL_Worker = New SQL_BG2
        SaveCFGcore = New SaveCFG_BG
        BG_Fee = New FeeMonitor

        If FirstRun And ServiceMode And Not IsWin() Then
            Directory.CreateDirectory(ConfPath)
            Dim FS As New FirstStart
            FS.ShowDialog()
            MyParams.Initialized = True
            SaveCFGcore.GO()
        End If
        SLC.ReadCFG()
        ' The key and vector of the database's encrypted objects (the clients' files), sent to the
        ' consoles and the web cabinet: made once when the configuration holds none, and saved.
        If String.IsNullOrEmpty(MyParams.DB_Key) Then
            Using R As New Security.Cryptography.RijndaelManaged With {.KeySize = 128}
                MyParams.DB_Key = Convert.ToBase64String(R.Key)
                MyParams.DB_IV = Convert.ToBase64String(R.IV)
            End Using
            SaveCFGcore.SaveNow = True
        End If
        PoolReadEnded = True
        ReadPlugins()

        BG_Worker = New BG_Class
        Dim BG_Thread As New Threading.Thread(AddressOf BG_Worker.GO)
        BG_Thread.Name = "BG_Worker"
        BG_Thread.Start()
    End Sub

    ''' <summary>
    ''' The settings and lists the core starts from, before the configuration is read.
    ''' </summary>
    Friend Sub CreateParams(ServiceMode As Boolean)
        DBCharset = "utf8"
        MyParams = New Settings
        MyParams.CreateLists()
        MyParams.BillParams = New Settings.BillSettings
        MyParams.Activation = New Activation
        MyParams.SMSInformer = New Settings.SMSInformerInfo
        MyParams.MailInfo = New Settings.MailAcc
        MyParams.TIConnectionInfo = New Settings.TIConnect
        MyParams.NullTurbo = New Settings.TurboInfo
        MyParams.NullReservation = New Settings.ReservingInfo
        MyParams.SMSInformer = New Settings.SMSInformerInfo
        MyParams.MailInfo = New Settings.MailAcc
        MyParams.OldTicketsVisible = New Boolean(2) {}
        MyParams.GoodQueueTypes = GetSQkind_List()
        MyParams.GoodTotalQueueTypes = New List(Of String) From {"default", "default-small", "ethernet-default", "hotspot-default", "MikroBILL_PFIFO", "MikroBILL_SFQ", "MikroBILL_CAKE", "MikroBILL_CODEL"}
        MyParams.ServiceMode = ServiceMode
        UsersArray = New List(Of User)
        RecentlyEditedUsers = New List(Of RecentlyUsers)
        ConfName = ""
        ' The saved configuration's path, empty until a save (the console's timer copies it then).
        ActualConfigPath = ""
        ' The PPP services a client's PPP secret may name, in the order of the API's
        ' authorization types from PPP_Any on.
        PPP_Auth = New List(Of String) From {"any", "async", "l2tp", "ovpn", "pppoe", "pptp", "sstp"}
        ActivityWindows = New List(Of ZentaLia.Activity)
        DHCP_POOL2 = New List(Of DHCP)
        GRPForm_BG = New List(Of GRP_BG_info)
        FilesToUpload = New List(Of FilesToUploadInfo)
        NullTarif = New Settings.TarifInfo
        NullGroup = New Settings.GroupInfo
        NullConnection = New Settings.Connection(0)
        MyParams.EtalonChars = Split("0 1 2 3 4 5 6 7 8 9 A B C D E F G H I J K L M N O P Q R S T U V W X Y Z a b c d e f g h i j k l m n o p q r s t u v w x y z")
        MyParams.CharsToLogin = MyParams.EtalonChars
        MyParams.CharsToLogin0 = MyParams.EtalonChars
        MyParams.CharsToLogin2 = MyParams.EtalonChars
    End Sub
End Module
