Imports System.Text

' The console's handlers of the verbs the server sends at a console's logon (ServiceBG.SendInit,
' Service_Logon, SendActivationInfo), pushes later (CheckResend, alerts) or answers its requests
' with. Each reads the fields in the order the server writes them.
Partial Module ServiceConnector_Core

    ''' <summary>
    ''' Server states the main window shows (its error buttons and the integrity alert), as
    ''' ACTIVATION_INFO, SET_PARAMS and SET_INTEGRITY_STATE carry them.
    ''' </summary>
    Friend FlowError As Boolean
    Friend SMSError As Boolean
    Friend SaveCFG_Error As Boolean
    Friend IntegrityCheckFiled As Boolean
    Friend IntegrityBadFile As String = ""
    ''' <summary>
    ''' The server's own network addresses (SET_ADDRESSES) and its routers' PPP profiles
    ''' (PPP_PROFILES_LIST).
    ''' </summary>
    Friend InterfacesList As String = ""
    Friend PPP_Profiles As New List(Of String)

#Region "Logon"
    ''' <summary>
    ''' The cashier's permissions ("True||False||…"), again after a change (a new tariff).
    ''' </summary>
    Friend Sub Service_SET_PERMISSIONS(SBG As ServiceConnector, MyCommand() As String)
        If IsNothing(MyCashier) Then Exit Sub
        MyCashier.CashierPermissions = MyCommand(1)
        ' The setter takes the flags the windows read from the permissions again.
        MyCashier = MyCashier
    End Sub

    ''' <summary>
    ''' The objects (tariffs, groups) the cashier is linked to, "GUID||GUID||…".
    ''' </summary>
    Friend Sub Service_SET_PERMISSIONS2(SBG As ServiceConnector, MyCommand() As String)
        If IsNothing(MyCashier) Then Exit Sub
        MyCashier.LinkedObjects.Clear()
        ReadLongs(MyCashier.LinkedObjects, MyCommand(1).Replace("||", ";"))
    End Sub

    Friend Sub Service_USERS_TOTAL(SBG As ServiceConnector, MyCommand() As String)
        USERS_TOTAL = CInt(MyCommand(1))
    End Sub

    ''' <summary>
    ''' The server is still reading its configuration (0), or could not read its clients from the
    ''' database (1, the error): shown in the main window's tray.
    ''' </summary>
    Friend Sub Service_INIT_STATUS(SBG As ServiceConnector, MyCommand() As String)
        If MyCommand(1) = "1" Then ShowAlert(MyCommand(2), ToolTipIcon.Error)
    End Sub

    ''' <summary>
    ''' The cashier's column layout ("ColumnID||width||position||…"): the listed columns are shown
    ''' with their width and position, the others hidden; an empty layout keeps the defaults.
    ''' </summary>
    Friend Sub Service_COLUMNS_LIST(SBG As ServiceConnector, MyCommand() As String)
        If Not MainForm.ReadColumnsLayout(MyCommand(1)) Then Exit Sub
        If Not IsNothing(MainFRM) Then MainFRM.BeginInvoke(Sub() MainFRM.ProcessColumns())
    End Sub

    ''' <summary>
    ''' The licence and the server's error states (SendActivationInfo): the client limit, the
    ''' modules, the licence end, and the flags of the main window's error buttons.
    ''' </summary>
    Friend Sub Service_ACTIVATION_INFO(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .Activation.USR_LIM = CLng(MyCommand(4))
            .Activation.ETALON_USR_LIM = CLng(MyCommand(5))
            .Activation.NoProblem = CBool(MyCommand(6))
            .Activation.NoProblemPayEngine = CBool(MyCommand(7))
            .Activation.NoProblemTV = CBool(MyCommand(10))
            .Activation.NoProblemMikroEXPORT = CBool(MyCommand(11))
            IsActTest = CBool(MyCommand(12))
            EndLicDate = DateFromBinary(CLng(MyCommand(13)))
            .BadHostError = CBool(MyCommand(14))
            .DB_UnknownColumError = CBool(MyCommand(15))
            FlowError = CBool(MyCommand(16))
            SMSError = CBool(MyCommand(17))
            .SaveWEBConfError = CBool(MyCommand(18))
            SaveCFG_Error = CBool(MyCommand(19))
            NeedInformAboutPurchaseUpdates = CBool(MyCommand(20))
            GLOBAL_M = CInt(MyCommand(21))
            .WEB_OLD_ALLERT = CBool(MyCommand(22))
            .RefreshTime = CInt(MyCommand(24))
            .Activation.NoProblemSoft = CBool(MyCommand(25))
            .Activation.NoProblemStock = CBool(MyCommand(26))
            LicenseChecked = CBool(MyCommand(27))
            .GoodHostError = CBool(MyCommand(29))
            .Activation.Login = MyCommand(30)
            IntegrityCheckFiled = CBool(MyCommand(31))
            IntegrityBadFile = MyCommand(32)
        End With
        ShowServerState()
    End Sub

    ''' <summary>
    ''' The main window's buttons of the server's states: activation, router host lists, database,
    ''' flows, SMS, config and web config saves, integrity.
    ''' </summary>
    Private Sub ShowServerState()
        If IsNothing(MainFRM) Then Exit Sub
        MainFRM.BeginInvoke(Sub()
                                With MainFRM
                                    .ActivateProgramBTN_777.Visible = Not MyParams.Activation.NoProblem
                                    .BadHostError.Visible = MyParams.BadHostError
                                    .GoodHostError.Visible = MyParams.GoodHostError
                                    .ErrorWithDB.Visible = MyParams.DB_UnknownColumError
                                    .ErrorWithNetFlow.Visible = FlowError
                                    .ErrorWithSMS.Visible = SMSError
                                    .SaveCFG_Error_Label.Visible = SaveCFG_Error
                                    .SaveWEB_Error.Visible = MyParams.SaveWEBConfError
                                    .storage_bad.Visible = IntegrityCheckFiled
                                End With
                            End Sub)
    End Sub

    Friend Sub Service_SET_INTEGRITY_STATE(SBG As ServiceConnector, MyCommand() As String)
        IntegrityCheckFiled = CBool(MyCommand(1))
        IntegrityBadFile = MyCommand(2)
        ShowServerState()
    End Sub

    Friend Sub Service_BONUSES_CONFIG(SBG As ServiceConnector, MyCommand() As String)
        MyParams.ManyBonuses = CBool(MyCommand(1))
    End Sub

    ''' <summary>
    ''' The server's own network addresses, as the settings window lists them.
    ''' </summary>
    Friend Sub Service_SET_ADDRESSES(SBG As ServiceConnector, MyCommand() As String)
        InterfacesList = MyCommand(1)
    End Sub

    ''' <summary>
    ''' The routers' balancing interfaces (InterfacesBallance/InterfaceItem), each put in its
    ''' router's list.
    ''' </summary>
    Friend Sub Service_INTERFACES_LIST(SBG As ServiceConnector, MyCommand() As String)
        Dim Doc As New Xml.XmlDocument
        Doc.LoadXml(MyCommand(1))
        ReadInterfaces(SBG, Doc.DocumentElement)
    End Sub

    Private Sub ReadInterfaces(SBG As ServiceConnector, List As Xml.XmlNode)
        For Each C As Settings.Connection In MyParams.ConnectParams
            C.InterfaceBallance.Clear()
        Next
        For Each N As Xml.XmlNode In List.ChildNodes
            Dim Tik = FindTikIndexFromGUID2(CLng(N.Attributes("ParentMikroTikGUID").Value))
            If IsNothing(Tik) Then Continue For
            Dim I = SBG.SLC2.GetInterfaceFromXML(N, Tik)
            If Not IsNothing(I) Then Tik.InterfaceBallance.Add(I)
        Next
    End Sub

    ''' <summary>
    ''' The print templates (stored files: "ID/*\date/*\name/*\comment/*\parent/|\…").
    ''' </summary>
    Friend Sub Service_REFRESH_TEMPLATES(SBG As ServiceConnector, MyCommand() As String)
        MyParams.Templates.Clear()
        AddFilesToObj(MyParams.Templates, MyCommand(1))
    End Sub

    ''' <summary>
    ''' The clients other consoles have open ("GUID|since|session*…").
    ''' </summary>
    Friend Sub Service_SET_TEMP_USERS(SBG As ServiceConnector, MyCommand() As String)
        Dim L As New List(Of RecentlyUsers)
        For Each R In MyCommand(1).Split({"*"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim F = R.Split("|"c)
            If F.Length > 2 Then L.Add(New RecentlyUsers With {.GUID = CLng(F(0)), .TimeVal = CLng(F(1)), .SessionID = F(2)})
        Next
        RecentlyEditedUsers = L
    End Sub

    ''' <summary>
    ''' The SMS informer's settings sent at the logon; their first fields are those of
    ''' SET_SMS_PARAMS, then the e-mail flag's place, archive SMS, automatic SMS and e-mail,
    ''' transliteration, the signature, the phone prefixes and the send interval.
    ''' </summary>
    Friend Sub Service_SMS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            SetSMSInformerParams(MyCommand)
            .AutoEmailService = MyCommand(26)
            .SMSInformer.Signature = Split(MyCommand(27), "/|\")
            .SMS_Tel_RemovePrefix = MyCommand(28)
            .SMS_Tel_AddPrefix = MyCommand(29)
            .SMS_Send_Interval = MyCommand(30)
        End With
    End Sub

    ''' <summary>
    ''' The server's settings the console works with (SendParams, 185 fields joined by "||"):
    ''' the databases the console reads directly, the web cabinet, the login and password rules,
    ''' mail, the payment systems and TV services in use, tickets, the server's time and the
    ''' program's switches.
    ''' </summary>
    Friend Sub Service_SET_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Dim A() As String = Split(MyCommand(1), "||")
        If A.Length < 185 Then Exit Sub
        With MyParams
            .MySQLSrv = A(1)
            .MySQL_Port = A(2)
            .MySQL_Login = A(3)
            .MySQL_Pass = A(4)
            .MySQL_DB_Name = A(5)
            .UseOhterMySQL_NetFlow = A(6)
            .MySQLSrv_NetFlow = A(7)
            .MySQL_Port_NetFlow = A(8)
            .MySQL_Login_NetFlow = A(9)
            .MySQL_Pass_NetFlow = A(10)
            .MySQL_DB_Name_NetFlow = A(11)
            .PaySite = A(12)
            .MikroBILL_Secret = A(13)
            .BlockMoneySize = A(14)
            .ClientContractLen = A(15)
            .CharsToLogin = ToChars(A(16))
            .LoginLenght = A(17)
            .PassLenght = A(18)
            .BillParams.GenCrendals = A(21)
            .CashiersCanSeeAllTickets = A(23)
            .KashiersCanSeeMoneyStat = A(24)
            .BillParams.GenCrendalsIP = A(25)
            .CurrencyName = A(26)
            .MailInfo.SrvAdr = A(27)
            .MailInfo.SrvPass = A(28)
            .MailInfo.SrvPort = A(29)
            .MailInfo.SrvAcc = A(30)
            .MailInfo.Theme = A(31)
            .MailInfo.SenderName = A(32)
            .MailInfo.UseSSL = A(33)
            .GenIPifSelectInGroup = A(34)
            DBCharset = A(35)
            .SaveSpeeds = A(36)
            NoTik = A(37)
            .MastersSMStranslit = A(38)
            .FreeArchiveIP = A(39)
            NEW_FLOW_ALGORITM = A(40)
            NEW_NEWS = A(41)
            .WEB_OLD_ALLERT = A(42)
            .EmailsToTickets = A(43)
            .DB_IV = A(44)
            .DB_Key = A(45)
            .BadHostError = A(46)
            .Templates.Clear()
            AddFilesToObj(.Templates, A(48))
            .SmotreshkaNeedFIO = A(49)
            .MikroREMOTE_Port = A(50)
            .CAN_DEMO = A(51)
            .PrevMikroBILLver = A(52)
            .CharsToLogin2 = ToChars(A(53))
            .UseSMSPayment = A(54)
            .UseEmailPayment = A(55)
            .UseYa = A(56)
            .Use_ROBOKASSA = A(57)
            .EnablePayWithPayeer = A(58)
            .EnablePayCreditCards = A(59)
            .UsePayplug = A(60)
            .UseQiwiBox = A(61)
            .UseQiwi = A(62)
            .UsePrivat24 = A(63)
            .UseOnpay = A(64)
            .UseComepay = A(65)
            .UseKrasplat = A(66)
            .UseTinkoff = A(67)
            .UseHayPost = A(68)
            .UseEasypaySU = A(69)
            .UseCity24 = A(70)
            .UseCitypay = A(71)
            .UseTelCell = A(72)
            .UseCitypaySU = A(73)
            .UseNonStop = A(74)
            .EnablePayCards = A(75)
            .TicketsToEmail = A(76)
            .WebAuthorityTimeout = A(77)
            .SelectOldTickets = A(78)
            .OldTicketsRemontTime = A(79)
            .OldTicketsConnectTime = A(80)
            .OldTicketsOtherTime = A(81)
            .UseSmotreshka = A(82)
            UPTIME = A(83)
            NEW_PAY_ENGINE = A(84)
            .UsePayBonus = A(85)
            .UseEasypayAM = A(86)
            .UseOmegaTV = A(87)
            .Use24hTV = A(88)
            .OmegaTVNeedFIO = A(89)
            .TV24hNeedFIO = A(90)
            .UseTrinityTV = A(91)
            .TrinityTVNeedFIO = A(92)
            .ServerTime = DateFromBinary(CLng(A(93)))
            .PHP_API_Port = A(94)
            .UseYaKassa = A(95)
            .UseSberbank = A(96)
            .ServerTimeHoursDiff = CInt(A(97))
            .UseKASPI = A(98)
            .UseOSMP = A(100)
            .UseKASService = A(101)
            .UseVivaWallet = A(102)
            x64 = A(103)
            .AllowAutoCredit = A(104)
            .Magic_Date = DateFromBinary(CLng(A(105)))
            .UseTimelyPaymentDiscount = A(106)
            .ShortAddressSize = A(107)
            .Kbit_SizeExt = A(108)
            .MySQL_SSL = A(109)
            .MySQL_SSL_NetFlow = A(110)
            ReadTicketsTypes(A(111).Split(";"c))
            .UseGosBankSU = A(112)
            .UseOSMP_SBRF = A(113)
            .UseProstoTV = A(114)
            .UseMegogoTV = A(115)
            .UseKassa24 = A(116)
            .HTTP_Back = A(117)
            .UseProdamus = A(118)
            .UseGlobalMoney = A(119)
            UNLOCK_USER_LENGHT = A(120)
            .UseAccidentMode = A(121)
            .AccidentUseAutoDisable = A(122)
            .AccidentModeEndTime = Now.AddSeconds(CLng(A(123)))
            .FieldsAndTypes.Clear()
            Dim T() As String = A(124).Split("~"c)
            For i = 0 To T.Length - 2 Step 2
                .FieldsAndTypes.Add(New Settings.FieldsAndTypesInfo(CInt(T(i + 1)), CLng(T(i))))
            Next
            .UseBusinessRU = A(125)
            UNLOCK_BUSINESS = A(126)
            .AccidentLinkedGUIDs.Clear()
            ReadLongs(.AccidentLinkedGUIDs, A(127))
            .NetFlowWideStatForLAW = A(128)
            .UseIPTVPORTAL = A(129)
            .UseLugaPay = A(130)
            .UseSweetTV = A(131)
            .SweetTVNeedFIO = A(132)
            .UsePHPapi = A(133)
            .UseMobiDRAM = A(135)
            .UseClick = A(136)
            .UseiPay = A(137)
            .UseClick2 = A(138)
            .CashFromUsersToMoneyAcc = A(139)
            .TikForActivation = A(140)
            .RequiredFields.Clear()
            .RequiredFields.AddRange(A(141).Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
            .UseInitPRO = A(142)
            .UsePayMe = A(143)
            .UNLOCK_ZAJZEV = A(144)
            .OnePoolForAll = A(145)
            .UseWink = A(146)
            .UseCkassa = A(147)
            .GlobalVAT = A(148)
            .UsePayHUB = A(149)
            .UseApartmentPrefix = A(151)
            .ApartmentPrefix = A(152)
            TerminalSessionID = A(153)
            .DefMasterGUID = A(154)
            .UsePayBerry = A(155)
            .UseGorod74 = A(156)
            .NewUserSide = A(157)
            .DefaultTicketMaster = A(158)
            .IncorrectLoad = A(159)
            .OldTicketsVisible = {CBool(A(160)), CBool(A(161)), CBool(A(162))}
            .IsWin = A(163)
            .UseModulbank = A(164)
            ULOCKED_p500_LIC = A(165)
            .LockStockItemsToMasters = A(166)
            IntegrityCheckFiled = A(167)
            IntegrityBadFile = A(168)
            .UseSistema = A(169)
            .UseKITonline = A(171)
            .UseRNKB = A(172)
            .UsePSB = A(173)
            .Language = A(174)
            .UseAlphabank = A(175)
            .FullPayRecomendationOnMoneyAccAdmin = A(176)
            .UseiDRAM = A(178)
            .DeletedMasters.Clear()
            Dim M() As String = Split(A(179), "**")
            For i = 0 To M.Length - 2 Step 2
                .DeletedMasters.Add(New Settings.DeletedMasterInfo(CLng(M(i)), M(i + 1)))
            Next
            .GenLoginType = CInt(A(180))
            .UsePayAnyway = A(181)
            .LogScriptsStartStack = A(182)
            .UsePayKeeper = A(183)
            .AutoCompleateTicketsAddress = A(184)
        End With
        ShowServerState()
    End Sub

    ''' <summary>
    ''' A login's characters, one per entry, from their joined text.
    ''' </summary>
    Private Function ToChars(S As String) As String()
        Return S.Select(Function(C) CStr(C)).ToArray
    End Function

    ''' <summary>
    ''' Adds the numbers of a ";"-separated text; other pieces are skipped.
    ''' </summary>
    Private Sub ReadLongs(L As List(Of Long), S As String)
        For Each P In S.Split(";"c)
            If IsNumeric(P) Then L.Add(CLng(P))
        Next
    End Sub
#End Region

#Region "Settings the server answers with"
    Friend Sub Service_SET_BUSINESS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.UseBusinessRU = CBool(MyCommand(1))
        MyParams.BusinessLogs = CBool(MyCommand(2))
    End Sub

    Friend Sub Service_SET_INITPRO_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.UseInitPRO = CBool(MyCommand(1))
        MyParams.InitPROLogs = CBool(MyCommand(2))
        MyParams.InitPRO_SMSafterPay = CBool(MyCommand(3))
        MyParams.InitPRO_SMSafterPayText = MyCommand(4)
    End Sub

    Friend Sub Service_SET_KITONLINE_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.UseKITonline = CBool(MyCommand(1))
        MyParams.KITonlineLogs = CBool(MyCommand(2))
        MyParams.KITonline_SMSafterPay = CBool(MyCommand(3))
        MyParams.KITonline_SMSafterPayText = MyCommand(4)
    End Sub

    Friend Sub Service_SET_CHATRA_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.UseChatra = CBool(MyCommand(1))
        MyParams.OpenChatraWindowOnHelpPage = CBool(MyCommand(2))
        MyParams.ChatraKEY = MyCommand(3)
    End Sub

    Friend Sub Service_SET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        FillIntegerArr(MyParams.SMSInformer.RestorePassEmailText3, MyCommand(1))
    End Sub

    Friend Sub Service_SET_CLIENTS_RESTORE_WITH_SMS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.SMSInformer.RestorePassSMSText = Split(MyCommand(1), "/|\")
    End Sub

    ''' <summary>
    ''' The services a new client gets, the card's required fields and the first contract number.
    ''' </summary>
    Friend Sub Service_SET_CREATE_CLIENT_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.AutoAddServices.Clear()
        ReadLongs(MyParams.AutoAddServices, MyCommand(1))
        MyParams.RequiredFields.Clear()
        MyParams.RequiredFields.AddRange(MyCommand(2).Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
        MyParams.ContractStart = MyCommand(3)
    End Sub

    Friend Sub Service_SET_DB_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .MySQLSrv = MyCommand(1)
            .MySQL_Port = CInt(MyCommand(2))
            .MySQL_Login = MyCommand(3)
            .MySQL_Pass = MyCommand(4)
            .MySQL_DB_Name = MyCommand(5)
            .WEB_FTP = CBool(MyCommand(6))
            .WEBFolder = MyCommand(7)
            .DBsyncTime = CInt(MyCommand(8))
            .WEB_FTP_Login = MyCommand(9)
            .WEB_FTP_Pass = MyCommand(10)
            .AutoUpdateWEB = CBool(MyCommand(11))
            .FullHTTPlogs = CBool(MyCommand(12))
            .WEB_FTP_PassiveMode = CBool(MyCommand(13))
            .ConfigPathType = MyCommand(14)
            .SFTP_Path = MyCommand(15)
            .MySQL_SSL = CBool(MyCommand(16))
            .UseMySQLpooling = CBool(MyCommand(17))
            .IntegrityCheck = CBool(MyCommand(18))
            .IntegrityStopApache = CBool(MyCommand(19))
            .EvristicAnaliz = CBool(MyCommand(20))
        End With
    End Sub

    Friend Sub Service_SET_DB_NETFLOW_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .MySQLSrv_NetFlow = MyCommand(1)
            .MySQL_Port_NetFlow = CInt(MyCommand(2))
            .MySQL_Login_NetFlow = MyCommand(3)
            .MySQL_Pass_NetFlow = MyCommand(4)
            .MySQL_DB_Name_NetFlow = MyCommand(5)
            .UseOhterMySQL_NetFlow = CBool(MyCommand(6))
            .CleanStatTime = CInt(MyCommand(7))
            .FlowCollectorTime = CInt(MyCommand(8))
            .AutoResolveHostsInFlow = CBool(MyCommand(9))
            .MySQL_SSL_NetFlow = CBool(MyCommand(10))
        End With
    End Sub

    ''' <summary>
    ''' What a master's SMS of a ticket holds (SendMasterTicketSMS), thirteen flags.
    ''' </summary>
    Friend Sub Service_SET_MASTER_TICKET_SMS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Dim F = MyCommand.Skip(1).Select(Function(S) CBool(S)).ToArray
        With MyParams
            .SMS_To_Master_FIO = F(0) : .SMS_To_Master_Contract = F(1) : .SMS_To_Master_Address = F(2)
            .SMS_To_Master_Address2 = F(3) : .SMS_To_Master_HomeTel = F(4) : .SMS_To_Master_MobTel = F(5)
            .SMS_To_Master_Email = F(6) : .MastersSMStranslit = F(7) : .SMS_To_Master_IP = F(8)
            .SMS_To_Master_MAC = F(9) : .SMS_To_Master_AlertTime = F(10) : .SMS_To_Master_TicketN = F(11)
            .SMS_To_Master_OnlyToMessangers = F(12)
        End With
    End Sub

    Friend Sub Service_SET_MONEY_ACCOUNTS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.CashFromUsersToMoneyAcc = CBool(MyCommand(1))
        MyParams.FullPayRecomendationOnMoneyAcc = CBool(MyCommand(2))
    End Sub

    Friend Sub Service_SET_NEWS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.ShowNews = CBool(MyCommand(1))
        MyParams.LKStartWithNews = CBool(MyCommand(2))
    End Sub

    ''' <summary>
    ''' freeRADIUS: on, its database, PPP always, and the attributes ("GUID||name||value**…").
    ''' </summary>
    Friend Sub Service_SET_RADIUS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .UseFreeRADIUS = CBool(MyCommand(1))
            .MySQLSrv_RADIUS = MyCommand(2)
            .MySQL_Port_RADIUS = CInt(MyCommand(3))
            .MySQL_DB_Name_RADIUS = MyCommand(4)
            .MySQL_Login_RADIUS = MyCommand(5)
            .MySQL_Pass_RADIUS = MyCommand(6)
            .freeRADIUS_AlwaysPPP = CBool(MyCommand(7))
            .RADIUS_Attributes.Clear()
            For Each R In Split(MyCommand(8), "**")
                Dim P = Split(R, "||")
                If P.Length = 3 AndAlso IsNumeric(P(0)) Then .RADIUS_Attributes.Add(New Settings.RADIUS_Attribute_Info(CInt(P(0)), P(1), P(2)))
            Next
        End With
    End Sub

    ''' <summary>
    ''' SKAT DPI: its SSH address, login, password and port, then the four flags.
    ''' </summary>
    Friend Sub Service_SET_SKAT_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .SkatSSH_IP = MyCommand(1)
            .SkatSSH_Login = MyCommand(2)
            .SkatSSH_Pass = MyCommand(3)
            .SkatSSH_Port = CInt(MyCommand(4))
            .SkatSyncEnabled = CBool(MyCommand(5))
            .SkatUsesLogin = CBool(MyCommand(6))
            .NewSkatAlgoritm = CBool(MyCommand(7))
            .UseSkatLogs = CBool(MyCommand(8))
        End With
    End Sub

    Friend Sub Service_SET_USERSIDE_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .UseUserSide = CBool(MyCommand(1))
            .UserSideAddress = MyCommand(2)
            .UserSideKey = MyCommand(3)
            .UserSideBillingID = MyCommand(4)
            .UseUserSideLogs = CBool(MyCommand(5))
            .UseUserSideTariffs = CBool(MyCommand(6))
            .NewUserSide = CBool(MyCommand(7))
            .UseUserSideIPFilter = CBool(MyCommand(8))
            .UserSide_AllowedIP.Clear()
            .UserSide_AllowedIP.AddRange(MyCommand(9).Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
            .UserSideCashier = MyCommand(10)
            .TalraRen_IP = MyCommand(11)
            .UsersideAddresses.Clear()
            For Each A In MyCommand(12).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                .UsersideAddresses.Add(CShort(A))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Zajzev: on, the key, the linked objects (";"), logs, and its base ("name~ID^…").
    ''' </summary>
    Friend Sub Service_SET_ZAJZEV_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        With MyParams
            .UseZajzev = CBool(MyCommand(1))
            .ZajzevKEY = MyCommand(2)
            .ZajzevObjects.Clear()
            ReadLongs(.ZajzevObjects, MyCommand(3))
            .ZajzevLogs = CBool(MyCommand(4))
            .ZajzevBase.Clear()
            For Each B In MyCommand(5).Split("^"c)
                Dim P = B.Split("~"c)
                If P.Length > 1 Then .ZajzevBase.Add(New Settings.TrinitYBaseInfo(P(0), P(1)))
            Next
        End With
    End Sub

    Friend Sub Service_SET_TELEGRAM_ALLOWED_IP(SBG As ServiceConnector, MyCommand() As String)
        MyParams.UseTelegramIPFilter = CBool(MyCommand(1))
        MyParams.TelegramAllowedIP.Clear()
        MyParams.TelegramAllowedIP.AddRange(MyCommand(2).Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    ''' <summary>
    ''' The worker threads: manual, their number, manual slow ones, their number.
    ''' </summary>
    Friend Sub Service_SET_THREADS_CONFIG(SBG As ServiceConnector, MyCommand() As String)
        MyParams.UseManualSlowThreads = CBool(MyCommand(1))
        MyParams.MaxThreadsCount = CInt(MyCommand(2))
        MyParams.UseManualSlowThreads = CBool(MyCommand(3))
        MyParams.MaxSlowThreads = CInt(MyCommand(4))
    End Sub

    ''' <summary>
    ''' The ticket types ("name**days**visible[**ID];…"), after another console changed them.
    ''' </summary>
    Friend Sub Service_SET_TICKETS_TYPE(SBG As ServiceConnector, MyCommand() As String)
        ReadTicketsTypes(MyCommand(1).Split(";"c))
    End Sub

    Private Sub ReadTicketsTypes(Items As String())
        MyParams.TicketsTypes.Clear()
        For Each I In Items
            Dim Z = Split(I, "**")
            If Z.Length > 2 AndAlso IsNumeric(Z(1)) Then
                Dim T As New Settings.TicketsTypeInfo(Z(0), CInt(Z(1)), CBool(Z(2)))
                If Z.Length > 3 AndAlso IsNumeric(Z(3)) Then T.ID = CLng(Z(3))
                MyParams.TicketsTypes.Add(T)
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the tickets of the three kinds get old, and whether old ones are shown.
    ''' </summary>
    Friend Sub Service_SET_TICKETS_TYPE2(SBG As ServiceConnector, MyCommand() As String)
        MyParams.OldTicketsRemontTime = CInt(MyCommand(1))
        MyParams.OldTicketsConnectTime = CInt(MyCommand(2))
        MyParams.OldTicketsOtherTime = CInt(MyCommand(3))
        MyParams.OldTicketsVisible = {CBool(MyCommand(4)), CBool(MyCommand(5)), CBool(MyCommand(6))}
    End Sub

    Friend Sub Service_SET_DEFAULT_MASTER(SBG As ServiceConnector, MyCommand() As String)
        MyParams.DefMasterGUID = CLng(MyCommand(1))
    End Sub

    ''' <summary>
    ''' A script's run count ("GUID|count"), as the scripts window shows it.
    ''' </summary>
    Friend Sub Service_RUNS_COUNT(SBG As ServiceConnector, MyCommand() As String)
        Dim P = MyCommand.First(Function(S) S.Contains("|")).Split("|"c)
        Dim S1 = MyParams.ScriptsList.Find(Function(S) S.GUID = CLng(P(0)))
        If Not IsNothing(S1) Then S1.RunsCount = CLng(P(1))
    End Sub

    ''' <summary>
    ''' What a tariff and a group refer to, in one document: interfaces, pools, telnet connections,
    ''' scripts and services, each read as its own list message is (the routers come packed in
    ''' MIKROTIKS_LIST).
    ''' </summary>
    Friend Sub Service_TARIFF_DEPENDENCE_LIST(SBG As ServiceConnector, MyCommand() As String)
        Dim Doc As New Xml.XmlDocument
        Doc.LoadXml(MyCommand(1))
        Dim Root = Doc.DocumentElement
        Service_POOLS_LIST(SBG, {"", Root.SelectSingleNode("DHCPpools").OuterXml})
        Service_TELNET_LIST(SBG, {"", Root.SelectSingleNode("TelnetConnections").OuterXml})
        Service_SCRIPTS_LIST(SBG, {"", Root.SelectSingleNode("Scripts").OuterXml})
        Service_SERVICES_LIST(SBG, {"", Root.SelectSingleNode("Services/CustomServices").OuterXml})
        ReadInterfaces(SBG, Root.SelectSingleNode("InterfacesBallance"))
    End Sub

    ''' <summary>
    ''' The PPP profiles of the routers, for the tariff and group windows.
    ''' </summary>
    Friend Sub Service_PPP_PROFILES_LIST(SBG As ServiceConnector, MyCommand() As String)
        PPP_Profiles = MyCommand.Skip(1).Where(Function(P) P.Length > 0).ToList
    End Sub
#End Region

#Region "Pushed states and refreshes"
    ''' <summary>
    ''' The server's messages to the operator, in the main window's tray ("#STRINGS_n#" are
    ''' texts of the message table); NO_ALERTS keeps them back.
    ''' </summary>
    Friend Sub Service_ALERT_BAD(SBG As ServiceConnector, MyCommand() As String)
        ShowAlert(MyCommand(1), ToolTipIcon.Warning)
    End Sub

    Friend Sub Service_ALERT_GOOD(SBG As ServiceConnector, MyCommand() As String)
        ShowAlert(MyCommand(1), ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' A client's payment came in (date, client, sum).
    ''' </summary>
    Friend Sub Service_ALERT_PAY(SBG As ServiceConnector, MyCommand() As String)
        ShowAlert(MyCommand(2) & ": " & MyCommand(3), ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' The days left of the update subscription; the main window's menu shows the purchase item.
    ''' </summary>
    Friend Sub Service_ALERT_SUBSCRIPTION(SBG As ServiceConnector, MyCommand() As String)
        ALERT_SUBSCRIPTION = True
    End Sub

    ''' <summary>
    ''' The server's disk runs out (1) or has room again (0); the second field is the free space.
    ''' </summary>
    Friend Sub Service_HDD_FREE_SPACE_ALERT(SBG As ServiceConnector, MyCommand() As String)
        If MyCommand(1) = "1" Then ShowAlert("#STRINGS_1402#" & MyCommand(2) & " #STRINGS_1401#", ToolTipIcon.Warning)
    End Sub

    Friend Sub Service_NO_ALERTS(SBG As ServiceConnector, MyCommand() As String)
        NO_ALERTS = True
    End Sub

    Friend Sub Service_SHOW_MYSQL_ERRORS(SBG As ServiceConnector, MyCommand() As String)
        ShowAlert(MyCommand(1), ToolTipIcon.Error)
    End Sub

    Private Sub ShowAlert(Text As String, Icon As ToolTipIcon)
        If NO_ALERTS Or IsNothing(MainFRM) Then Exit Sub
        MainFRM.BeginInvoke(Sub() MainFRM.NotifyIcon1.ShowBalloonTip(10000, MainFRM.Text, ReplaceResourceStrings(Text), Icon))
    End Sub

    ''' <summary>
    ''' A message for the cashiers (ID, title, text, OK and Cancel addresses, personal ID, button
    ''' texts), shown once: OK opens its address.
    ''' </summary>
    Friend Sub Service_DIRECT_MESSAGE(SBG As ServiceConnector, MyCommand() As String)
        If IsNothing(DirectMessageShown) Then DirectMessageShown = New List(Of Long)
        Dim M As New DirectMesageInfo With {.ID = CLng(MyCommand(1)), .Title = MyCommand(2), .Message = MyCommand(3), .OK_URL = MyCommand(4), .Cancel_URL = MyCommand(5), .AddPersonalID = CBool(MyCommand(6)), .OK_Text = MyCommand(7), .Cancel_Text = MyCommand(8), .Loaded = True}
        If DirectMessageShown.Contains(M.ID) Then Exit Sub
        DirectMessageShown.Add(M.ID)
        DirectMessage = M
        If IsNothing(MainFRM) Then Exit Sub
        MainFRM.BeginInvoke(Sub()
                                Dim URL = If(MsgBox(M.Message, MsgBoxStyle.OkCancel, M.Title) = MsgBoxResult.Ok, M.OK_URL, M.Cancel_URL)
                                If URL.Length > 0 Then Process.Start(URL)
                            End Sub)
    End Sub

    ''' <summary>
    ''' The server's devices for the activation request ("ID||clean ID||True||name||…**…").
    ''' </summary>
    Friend Sub Service_DEV_INFO(SBG As ServiceConnector, MyCommand() As String)
        MyParams.Activation.DevLayout.Clear()
        For Each D In Split(MyCommand(1), "**")
            Dim P = Split(D, "||")
            If P.Length > 3 Then MyParams.Activation.DevLayout.Add(New Activation.ActDev(P(0), P(3)))
        Next
    End Sub

    ''' <summary>
    ''' The licence's client limit, shown once to the administrator with the activation window.
    ''' </summary>
    Friend Sub Service_SHOW_LIC(SBG As ServiceConnector, MyCommand() As String)
        MyParams.Activation.ETALON_USR_LIM = CLng(MyCommand(1))
        If Not IsNothing(MainFRM) Then MainFRM.BeginInvoke(Sub() StartActivation(0))
    End Sub

    ''' <summary>
    ''' The offer to send anonymous statistics: the settings window opens on its page.
    ''' </summary>
    Friend Sub Service_OFFER_ANON_STAT(SBG As ServiceConnector, MyCommand() As String)
        If Not IsNothing(MainFRM) Then MainFRM.BeginInvoke(Sub() MainFRM.Show_ToolStripButton1_Click(MyConfig_new.WhatAutoOpenInfo.FirstTab))
    End Sub

    ''' <summary>
    ''' The money accounts changed: each client takes its account again.
    ''' </summary>
    Friend Sub Service_RECALCULATE_MONEY_USERS(SBG As ServiceConnector, MyCommand() As String)
        SyncLock UsersArray
            For Each U In UsersArray
                U.Billing.MoneyAccountObj = FindMoneyAccountFromGUID(U.Billing.MoneyAccount)
            Next
        End SyncLock
        If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
    End Sub

    ''' <summary>
    ''' The LiqPay, Yandex or payment plug-in accounts, the toponyms or the stock changed on the
    ''' server: the console's copy is read again when next used (as the server marks its own
    ''' copies); an open stock window reads the stock again at once, on the window's thread.
    ''' </summary>
    Friend Sub Service_UPDATE_LIQPAYS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.LiqpaysInitialized = False
    End Sub

    Friend Sub Service_UPDATE_YANDEXES(SBG As ServiceConnector, MyCommand() As String)
        MyParams.YandexesInitialized = False
    End Sub

    Friend Sub Service_UPDATE_PAYMENT_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        MyParams.PaymentParamsInitialized = False
    End Sub

    Friend Sub Service_REFRESH_TOPONYMS(SBG As ServiceConnector, MyCommand() As String)
        If Not IsNothing(MyParams.Toponyms) Then MyParams.Toponyms.Clear()
    End Sub

    Friend Sub Service_REFRESH_STOCK(SBG As ServiceConnector, MyCommand() As String)
        If NO_SKLAD_UPDATE Then Exit Sub
        MyParams.StockInitialized = False
        If IsNothing(MainFRM) OrElse IsNothing(MainFRM.StocksWindows) Then Exit Sub
        For Each W In MainFRM.StocksWindows.ToArray
            W.BeginInvoke(Sub() W.ReloadStock())
        Next
    End Sub

    Friend Sub Service_REFRESH_STOCK_TYPES(SBG As ServiceConnector, MyCommand() As String)
        Service_REFRESH_STOCK(SBG, MyCommand)
    End Sub

    ''' <summary>
    ''' The SMS templates changed; the console keeps no copy of them (its windows read the table
    ''' when they open), so there is nothing to read again.
    ''' </summary>
    Friend Sub Service_REFRESH_SMS_TEMPLATES(SBG As ServiceConnector, MyCommand() As String)
    End Sub

    ''' <summary>
    ''' The server asks for the console's program file (version check): the answer is the address
    ''' the new version is downloaded from (WAIT_CORE_FILE: version, address), or an empty
    ''' CORE_FILE when the server has none; the console shows the address.
    ''' </summary>
    Friend Sub Service_WAIT_CORE_FILE(SBG As ServiceConnector, MyCommand() As String)
        ShowAlert(MyCommand(2), ToolTipIcon.Info)
    End Sub

    Friend Sub Service_CORE_FILE(SBG As ServiceConnector, MyCommand() As String)
    End Sub
#End Region

End Module
