Partial Class AddPayment
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
<System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddPayment))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.PayeerShopKey = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PayeerShopID = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PayeerNameText = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.InitPROPanel = New System.Windows.Forms.Panel()
        Me.InitPRO_SNO = New System.Windows.Forms.ComboBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.InitPRO_VAT = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.InitPRO_INN = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.InitPRO_Email = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.InitPROGroupCode = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.InitPROpaymentSystemsBTN = New System.Windows.Forms.Button()
        Me.InitPROsecret = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.InitPROappID = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.InitPRONameText = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.ModulKassaPanel = New System.Windows.Forms.Panel()
        Me.ModulKassa_VAT = New System.Windows.Forms.ComboBox()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ModulKassa_isTest = New System.Windows.Forms.CheckBox()
        Me.ModulKassa_Login = New System.Windows.Forms.TextBox()
        Me.Label139 = New System.Windows.Forms.Label()
        Me.ModulKassa_RetailPointUUID = New System.Windows.Forms.TextBox()
        Me.Label136 = New System.Windows.Forms.Label()
        Me.ModulKassaNameText = New System.Windows.Forms.TextBox()
        Me.ModulKassa_Pass = New System.Windows.Forms.TextBox()
        Me.Label137 = New System.Windows.Forms.Label()
        Me.Label138 = New System.Windows.Forms.Label()
        Me.AlphabankPanel = New System.Windows.Forms.Panel()
        Me.Alphabank_isTest = New System.Windows.Forms.CheckBox()
        Me.AlphabankMerchant = New System.Windows.Forms.TextBox()
        Me.AlphabankNameText = New System.Windows.Forms.TextBox()
        Me.AlphabankPassword = New System.Windows.Forms.TextBox()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.OzonPanel = New System.Windows.Forms.Panel()
        Me.OzonNotificationSecretKey = New System.Windows.Forms.TextBox()
        Me.Label134 = New System.Windows.Forms.Label()
        Me.OzonAccessKey = New System.Windows.Forms.TextBox()
        Me.OzonNameText = New System.Windows.Forms.TextBox()
        Me.OzonSecretKey = New System.Windows.Forms.TextBox()
        Me.Label135 = New System.Windows.Forms.Label()
        Me.SecretKeyLBL = New System.Windows.Forms.Label()
        Me.AccessKeyLBL = New System.Windows.Forms.Label()
        Me.YaKassaPanel = New System.Windows.Forms.Panel()
        Me.YaKassaPayType = New System.Windows.Forms.ComboBox()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.YaKassaVAT = New System.Windows.Forms.ComboBox()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.YaKassaShopID = New System.Windows.Forms.TextBox()
        Me.YaKassaNameText = New System.Windows.Forms.TextBox()
        Me.YaKassaShopKey = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Privat24Panel = New System.Windows.Forms.Panel()
        Me.Privat24_Token = New System.Windows.Forms.TextBox()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.Privat24_ServiceName = New System.Windows.Forms.TextBox()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.Privat24_ServiceID = New System.Windows.Forms.TextBox()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.Privat24_CompanyID = New System.Windows.Forms.TextBox()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.Privat24_NameText = New System.Windows.Forms.TextBox()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.BusinessPanel = New System.Windows.Forms.Panel()
        Me.BusinessRU_NDS = New System.Windows.Forms.TextBox()
        Me.BusinessRUuseNDS = New System.Windows.Forms.CheckBox()
        Me.BusinessRUpaymentSystemsBTN = New System.Windows.Forms.Button()
        Me.BusinessRUsecret = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.BusinessRUappID = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.BusinessNameText = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.CryptoCloudPanel = New System.Windows.Forms.Panel()
        Me.CryptoCloudSecretKey = New System.Windows.Forms.TextBox()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.CryptoCloudShopID = New System.Windows.Forms.TextBox()
        Me.CryptoCloudNameText = New System.Windows.Forms.TextBox()
        Me.CryptoCloudAPIkey = New System.Windows.Forms.TextBox()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.SelfWorkPanel = New System.Windows.Forms.Panel()
        Me.SelfWorkServiceName = New System.Windows.Forms.TextBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.SelfWorkSecretCode = New System.Windows.Forms.TextBox()
        Me.SelfWorkNameText = New System.Windows.Forms.TextBox()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.GreeceGovPanel = New System.Windows.Forms.Panel()
        Me.GreeceGovRadioVatCategory = New System.Windows.Forms.TextBox()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.GreeceGovUserPass = New System.Windows.Forms.TextBox()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.GreeceGovUserID = New System.Windows.Forms.TextBox()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.GreeceGov_IsTest = New System.Windows.Forms.CheckBox()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.GreeceGovPymentComment = New System.Windows.Forms.TextBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.GreeceGovSeria = New System.Windows.Forms.TextBox()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.GreeceGovRadioVat = New System.Windows.Forms.TextBox()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.GreeceGovVatValue = New System.Windows.Forms.TextBox()
        Me.GreeceGovNameText = New System.Windows.Forms.TextBox()
        Me.GreeceGovVatNumber = New System.Windows.Forms.TextBox()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.TinkoffPanel = New System.Windows.Forms.Panel()
        Me.TinkoffService = New System.Windows.Forms.TextBox()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Tinkoff_VAT = New System.Windows.Forms.ComboBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Tinkoff_SNO = New System.Windows.Forms.ComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.TinkoffTerminalID = New System.Windows.Forms.TextBox()
        Me.TinkoffNameText = New System.Windows.Forms.TextBox()
        Me.TinkoffPassword = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.KITterminalFApanel = New System.Windows.Forms.Panel()
        Me.KITterminalFAcashier = New System.Windows.Forms.TextBox()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.KITterminalFApayType = New System.Windows.Forms.ComboBox()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.KITterminalFAvat = New System.Windows.Forms.ComboBox()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.KITterminalFAtovar = New System.Windows.Forms.TextBox()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.KITterminalFAprovider = New System.Windows.Forms.TextBox()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.KITterminalFAportPanel = New System.Windows.Forms.Panel()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.KITterminalFAcomPort = New System.Windows.Forms.ComboBox()
        Me.KITfaConnectionTCPIP = New System.Windows.Forms.RadioButton()
        Me.KITfaConnectionCOM = New System.Windows.Forms.RadioButton()
        Me.KITterminalPort = New System.Windows.Forms.TextBox()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.KITterminalIP = New System.Windows.Forms.TextBox()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.KITterminalFANameText = New System.Windows.Forms.TextBox()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.RobokassaPanel = New System.Windows.Forms.Panel()
        Me.ROBOKASSA_Nomenclature = New System.Windows.Forms.TextBox()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.ROBOKASSA_Service = New System.Windows.Forms.TextBox()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.ROBOKASSA_SNO = New System.Windows.Forms.ComboBox()
        Me.ROBOKASSA_IsTest = New System.Windows.Forms.CheckBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.ROBOKASSA_Password2 = New System.Windows.Forms.TextBox()
        Me.ROBOKASSA_VAT = New System.Windows.Forms.ComboBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.ROBOKASSA_Login = New System.Windows.Forms.TextBox()
        Me.RobokassaNameText = New System.Windows.Forms.TextBox()
        Me.ROBOKASSA_Password = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.PayKeeperPanel = New System.Windows.Forms.Panel()
        Me.PayKeeper_VerificationCode = New System.Windows.Forms.TextBox()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.PayKeeper_Merchant_ID = New System.Windows.Forms.TextBox()
        Me.PayKeeperNameText = New System.Windows.Forms.TextBox()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.PayAnyWayPanel = New System.Windows.Forms.Panel()
        Me.PayAnyWay_VerificationCode = New System.Windows.Forms.TextBox()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.PayAnyWay_isTest = New System.Windows.Forms.CheckBox()
        Me.PayAnyWay_MNT_ID = New System.Windows.Forms.TextBox()
        Me.PayAnyWayNameText = New System.Windows.Forms.TextBox()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.PSBpanel = New System.Windows.Forms.Panel()
        Me.PSBMerchantName = New System.Windows.Forms.TextBox()
        Me.PSBMerchantNamelbl = New System.Windows.Forms.Label()
        Me.PSBKey2 = New System.Windows.Forms.TextBox()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.PSB_isTest = New System.Windows.Forms.CheckBox()
        Me.PSBKey1 = New System.Windows.Forms.TextBox()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.PSBMerchantID = New System.Windows.Forms.TextBox()
        Me.PSBNameText = New System.Windows.Forms.TextBox()
        Me.PSBTerminalID = New System.Windows.Forms.TextBox()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.RNKBPanel = New System.Windows.Forms.Panel()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.RNKB_INN = New System.Windows.Forms.TextBox()
        Me.RNKB_Name = New System.Windows.Forms.TextBox()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.KaspiPanel = New System.Windows.Forms.Panel()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.KaspiTariffsGroupsBTN = New System.Windows.Forms.Button()
        Me.KaspiBIN = New System.Windows.Forms.TextBox()
        Me.KaspiName = New System.Windows.Forms.TextBox()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.KITonlinePanel = New System.Windows.Forms.Panel()
        Me.KITonline_SNO = New System.Windows.Forms.ComboBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.KITonline_VAT = New System.Windows.Forms.ComboBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.KITonline_INN = New System.Windows.Forms.TextBox()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.KITonlinePassword = New System.Windows.Forms.TextBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.KITonlinepaymentSystemsBTN = New System.Windows.Forms.Button()
        Me.KITonlineUserLogin = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.KITonlineCompanyID = New System.Windows.Forms.TextBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.KITonlineNameText = New System.Windows.Forms.TextBox()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.ModulbankPanel = New System.Windows.Forms.Panel()
        Me.Modulbank_SecretKey = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.ModulbankNameText = New System.Windows.Forms.TextBox()
        Me.Modulbank_MerchantID = New System.Windows.Forms.TextBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.PayHUBPanel = New System.Windows.Forms.Panel()
        Me.PayHUB_IsTest = New System.Windows.Forms.CheckBox()
        Me.PayHUBmerchantConfigID = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.PayHUBconfigID = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.PayHUBShopID = New System.Windows.Forms.TextBox()
        Me.PayHUBNameText = New System.Windows.Forms.TextBox()
        Me.PayHUBShopKey = New System.Windows.Forms.TextBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.PayMePanel = New System.Windows.Forms.Panel()
        Me.PayMe_PrintReceipt = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PayMe_package_code = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.PayMe_ikpu = New System.Windows.Forms.TextBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.PayMe_vat_percent = New System.Windows.Forms.TextBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.PayMe_ReceiptTitle = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.PayMe_SecretKey = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.PayMeNameText = New System.Windows.Forms.TextBox()
        Me.PayMe_MerchantID = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.iPayPanel = New System.Windows.Forms.Panel()
        Me.iPayFirmName = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.iPayGatewayKey = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.iPayIsTest = New System.Windows.Forms.CheckBox()
        Me.iPayMerchantKey = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.iPayMerchantID = New System.Windows.Forms.TextBox()
        Me.iPayNameText = New System.Windows.Forms.TextBox()
        Me.iPayLegalID = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.ClickPanel = New System.Windows.Forms.Panel()
        Me.Click_SecretKey = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Click_ServiveID = New System.Windows.Forms.TextBox()
        Me.ClickNameText = New System.Windows.Forms.TextBox()
        Me.Click_MerchantID = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ProdamusPanel = New System.Windows.Forms.Panel()
        Me.ProdamusShopURL = New System.Windows.Forms.TextBox()
        Me.ProdamusNameText = New System.Windows.Forms.TextBox()
        Me.ProdamusShopKey = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.PayPlugPanel = New System.Windows.Forms.Panel()
        Me.PayPlug_Shop = New System.Windows.Forms.TextBox()
        Me.PayPlugNameText = New System.Windows.Forms.TextBox()
        Me.PayPlug_KEY = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.SberbankPanel = New System.Windows.Forms.Panel()
        Me.Sberbank3DS = New System.Windows.Forms.CheckBox()
        Me.Sberbank_IsTest = New System.Windows.Forms.CheckBox()
        Me.SberbankUsername = New System.Windows.Forms.TextBox()
        Me.SberbankNameText = New System.Windows.Forms.TextBox()
        Me.SberbankPassword = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.VivaWalletPanel = New System.Windows.Forms.Panel()
        Me.VivaWallet_IsTest = New System.Windows.Forms.CheckBox()
        Me.VivaWallet_SourceCode = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.VivaWallet_Merchant = New System.Windows.Forms.TextBox()
        Me.VivaWalletNameText = New System.Windows.Forms.TextBox()
        Me.VivaWallet_Key = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.OnpayPanel = New System.Windows.Forms.Panel()
        Me.Onpay_Login = New System.Windows.Forms.TextBox()
        Me.OnpayNameText = New System.Windows.Forms.TextBox()
        Me.Onpay_SecretCode = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PayeerPanel = New System.Windows.Forms.Panel()
        Me.CheckButton = New System.Windows.Forms.Button()
        Me.MainPanel.SuspendLayout()
        Me.InitPROPanel.SuspendLayout()
        Me.ModulKassaPanel.SuspendLayout()
        Me.AlphabankPanel.SuspendLayout()
        Me.OzonPanel.SuspendLayout()
        Me.YaKassaPanel.SuspendLayout()
        Me.Privat24Panel.SuspendLayout()
        Me.BusinessPanel.SuspendLayout()
        Me.CryptoCloudPanel.SuspendLayout()
        Me.SelfWorkPanel.SuspendLayout()
        Me.GreeceGovPanel.SuspendLayout()
        Me.TinkoffPanel.SuspendLayout()
        Me.KITterminalFApanel.SuspendLayout()
        Me.KITterminalFAportPanel.SuspendLayout()
        Me.RobokassaPanel.SuspendLayout()
        Me.PayKeeperPanel.SuspendLayout()
        Me.PayAnyWayPanel.SuspendLayout()
        Me.PSBpanel.SuspendLayout()
        Me.RNKBPanel.SuspendLayout()
        Me.KaspiPanel.SuspendLayout()
        Me.KITonlinePanel.SuspendLayout()
        Me.ModulbankPanel.SuspendLayout()
        Me.PayHUBPanel.SuspendLayout()
        Me.PayMePanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.iPayPanel.SuspendLayout()
        Me.ClickPanel.SuspendLayout()
        Me.ProdamusPanel.SuspendLayout()
        Me.PayPlugPanel.SuspendLayout()
        Me.SberbankPanel.SuspendLayout()
        Me.VivaWalletPanel.SuspendLayout()
        Me.OnpayPanel.SuspendLayout()
        Me.PayeerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = My.Resources.Resources.stock_calc_cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OkButtonMain
        '
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Image = My.Resources.Resources.stock_calc_accept
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.UseVisualStyleBackColor = True
        '
        'PayeerShopKey
        '
        Me.PayeerShopKey.AcceptsTab = True
        Me.PayeerShopKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayeerShopKey, "PayeerShopKey")
        Me.PayeerShopKey.Name = "PayeerShopKey"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'PayeerShopID
        '
        Me.PayeerShopID.AcceptsTab = True
        Me.PayeerShopID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayeerShopID, "PayeerShopID")
        Me.PayeerShopID.Name = "PayeerShopID"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'PayeerNameText
        '
        Me.PayeerNameText.AcceptsTab = True
        Me.PayeerNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayeerNameText, "PayeerNameText")
        Me.PayeerNameText.Name = "PayeerNameText"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.InitPROPanel)
        Me.MainPanel.Controls.Add(Me.ModulKassaPanel)
        Me.MainPanel.Controls.Add(Me.AlphabankPanel)
        Me.MainPanel.Controls.Add(Me.OzonPanel)
        Me.MainPanel.Controls.Add(Me.YaKassaPanel)
        Me.MainPanel.Controls.Add(Me.Privat24Panel)
        Me.MainPanel.Controls.Add(Me.BusinessPanel)
        Me.MainPanel.Controls.Add(Me.CryptoCloudPanel)
        Me.MainPanel.Controls.Add(Me.SelfWorkPanel)
        Me.MainPanel.Controls.Add(Me.GreeceGovPanel)
        Me.MainPanel.Controls.Add(Me.TinkoffPanel)
        Me.MainPanel.Controls.Add(Me.KITterminalFApanel)
        Me.MainPanel.Controls.Add(Me.RobokassaPanel)
        Me.MainPanel.Controls.Add(Me.PayKeeperPanel)
        Me.MainPanel.Controls.Add(Me.PayAnyWayPanel)
        Me.MainPanel.Controls.Add(Me.PSBpanel)
        Me.MainPanel.Controls.Add(Me.RNKBPanel)
        Me.MainPanel.Controls.Add(Me.KaspiPanel)
        Me.MainPanel.Controls.Add(Me.KITonlinePanel)
        Me.MainPanel.Controls.Add(Me.ModulbankPanel)
        Me.MainPanel.Controls.Add(Me.PayHUBPanel)
        Me.MainPanel.Controls.Add(Me.PayMePanel)
        Me.MainPanel.Controls.Add(Me.iPayPanel)
        Me.MainPanel.Controls.Add(Me.ClickPanel)
        Me.MainPanel.Controls.Add(Me.ProdamusPanel)
        Me.MainPanel.Controls.Add(Me.PayPlugPanel)
        Me.MainPanel.Controls.Add(Me.SberbankPanel)
        Me.MainPanel.Controls.Add(Me.VivaWalletPanel)
        Me.MainPanel.Controls.Add(Me.OnpayPanel)
        Me.MainPanel.Controls.Add(Me.PayeerPanel)
        Me.MainPanel.Name = "MainPanel"
        '
        'InitPROPanel
        '
        Me.InitPROPanel.Controls.Add(Me.InitPRO_SNO)
        Me.InitPROPanel.Controls.Add(Me.Label50)
        Me.InitPROPanel.Controls.Add(Me.InitPRO_VAT)
        Me.InitPROPanel.Controls.Add(Me.Label49)
        Me.InitPROPanel.Controls.Add(Me.InitPRO_INN)
        Me.InitPROPanel.Controls.Add(Me.Label48)
        Me.InitPROPanel.Controls.Add(Me.InitPRO_Email)
        Me.InitPROPanel.Controls.Add(Me.Label47)
        Me.InitPROPanel.Controls.Add(Me.InitPROGroupCode)
        Me.InitPROPanel.Controls.Add(Me.Label46)
        Me.InitPROPanel.Controls.Add(Me.InitPROpaymentSystemsBTN)
        Me.InitPROPanel.Controls.Add(Me.InitPROsecret)
        Me.InitPROPanel.Controls.Add(Me.Label43)
        Me.InitPROPanel.Controls.Add(Me.InitPROappID)
        Me.InitPROPanel.Controls.Add(Me.Label44)
        Me.InitPROPanel.Controls.Add(Me.InitPRONameText)
        Me.InitPROPanel.Controls.Add(Me.Label45)
        resources.ApplyResources(Me.InitPROPanel, "InitPROPanel")
        Me.InitPROPanel.Name = "InitPROPanel"
        '
        'InitPRO_SNO
        '
        Me.InitPRO_SNO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InitPRO_SNO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InitPRO_SNO.FormattingEnabled = True
        Me.InitPRO_SNO.Items.AddRange(New Object() {resources.GetString("InitPRO_SNO.Items"), resources.GetString("InitPRO_SNO.Items1"), resources.GetString("InitPRO_SNO.Items2"), resources.GetString("InitPRO_SNO.Items3"), resources.GetString("InitPRO_SNO.Items4"), resources.GetString("InitPRO_SNO.Items5")})
        resources.ApplyResources(Me.InitPRO_SNO, "InitPRO_SNO")
        Me.InitPRO_SNO.Name = "InitPRO_SNO"
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        '
        'InitPRO_VAT
        '
        Me.InitPRO_VAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InitPRO_VAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InitPRO_VAT.FormattingEnabled = True
        Me.InitPRO_VAT.Items.AddRange(New Object() {resources.GetString("InitPRO_VAT.Items"), resources.GetString("InitPRO_VAT.Items1"), resources.GetString("InitPRO_VAT.Items2"), resources.GetString("InitPRO_VAT.Items3"), resources.GetString("InitPRO_VAT.Items4"), resources.GetString("InitPRO_VAT.Items5"), resources.GetString("InitPRO_VAT.Items6"), resources.GetString("InitPRO_VAT.Items7")})
        resources.ApplyResources(Me.InitPRO_VAT, "InitPRO_VAT")
        Me.InitPRO_VAT.Name = "InitPRO_VAT"
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'InitPRO_INN
        '
        Me.InitPRO_INN.AcceptsTab = True
        Me.InitPRO_INN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.InitPRO_INN, "InitPRO_INN")
        Me.InitPRO_INN.Name = "InitPRO_INN"
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        '
        'InitPRO_Email
        '
        Me.InitPRO_Email.AcceptsTab = True
        Me.InitPRO_Email.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.InitPRO_Email, "InitPRO_Email")
        Me.InitPRO_Email.Name = "InitPRO_Email"
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        '
        'InitPROGroupCode
        '
        Me.InitPROGroupCode.AcceptsTab = True
        Me.InitPROGroupCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.InitPROGroupCode, "InitPROGroupCode")
        Me.InitPROGroupCode.Name = "InitPROGroupCode"
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'InitPROpaymentSystemsBTN
        '
        Me.InitPROpaymentSystemsBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InitPROpaymentSystemsBTN.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.InitPROpaymentSystemsBTN, "InitPROpaymentSystemsBTN")
        Me.InitPROpaymentSystemsBTN.Name = "InitPROpaymentSystemsBTN"
        Me.InitPROpaymentSystemsBTN.UseVisualStyleBackColor = True
        '
        'InitPROsecret
        '
        Me.InitPROsecret.AcceptsTab = True
        Me.InitPROsecret.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.InitPROsecret, "InitPROsecret")
        Me.InitPROsecret.Name = "InitPROsecret"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        '
        'InitPROappID
        '
        Me.InitPROappID.AcceptsTab = True
        Me.InitPROappID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.InitPROappID, "InitPROappID")
        Me.InitPROappID.Name = "InitPROappID"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        '
        'InitPRONameText
        '
        Me.InitPRONameText.AcceptsTab = True
        Me.InitPRONameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.InitPRONameText, "InitPRONameText")
        Me.InitPRONameText.Name = "InitPRONameText"
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        '
        'ModulKassaPanel
        '
        Me.ModulKassaPanel.Controls.Add(Me.ModulKassa_VAT)
        Me.ModulKassaPanel.Controls.Add(Me.Label140)
        Me.ModulKassaPanel.Controls.Add(Me.Button4)
        Me.ModulKassaPanel.Controls.Add(Me.ModulKassa_isTest)
        Me.ModulKassaPanel.Controls.Add(Me.ModulKassa_Login)
        Me.ModulKassaPanel.Controls.Add(Me.Label139)
        Me.ModulKassaPanel.Controls.Add(Me.ModulKassa_RetailPointUUID)
        Me.ModulKassaPanel.Controls.Add(Me.Label136)
        Me.ModulKassaPanel.Controls.Add(Me.ModulKassaNameText)
        Me.ModulKassaPanel.Controls.Add(Me.ModulKassa_Pass)
        Me.ModulKassaPanel.Controls.Add(Me.Label137)
        Me.ModulKassaPanel.Controls.Add(Me.Label138)
        resources.ApplyResources(Me.ModulKassaPanel, "ModulKassaPanel")
        Me.ModulKassaPanel.Name = "ModulKassaPanel"
        '
        'ModulKassa_VAT
        '
        Me.ModulKassa_VAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ModulKassa_VAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModulKassa_VAT.FormattingEnabled = True
        Me.ModulKassa_VAT.Items.AddRange(New Object() {resources.GetString("ModulKassa_VAT.Items"), resources.GetString("ModulKassa_VAT.Items1"), resources.GetString("ModulKassa_VAT.Items2"), resources.GetString("ModulKassa_VAT.Items3"), resources.GetString("ModulKassa_VAT.Items4"), resources.GetString("ModulKassa_VAT.Items5"), resources.GetString("ModulKassa_VAT.Items6"), resources.GetString("ModulKassa_VAT.Items7"), resources.GetString("ModulKassa_VAT.Items8"), resources.GetString("ModulKassa_VAT.Items9"), resources.GetString("ModulKassa_VAT.Items10"), resources.GetString("ModulKassa_VAT.Items11")})
        resources.ApplyResources(Me.ModulKassa_VAT, "ModulKassa_VAT")
        Me.ModulKassa_VAT.Name = "ModulKassa_VAT"
        '
        'Label140
        '
        resources.ApplyResources(Me.Label140, "Label140")
        Me.Label140.Name = "Label140"
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ModulKassa_isTest
        '
        resources.ApplyResources(Me.ModulKassa_isTest, "ModulKassa_isTest")
        Me.ModulKassa_isTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ModulKassa_isTest.Name = "ModulKassa_isTest"
        Me.ModulKassa_isTest.UseVisualStyleBackColor = True
        '
        'ModulKassa_Login
        '
        Me.ModulKassa_Login.AcceptsTab = True
        Me.ModulKassa_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ModulKassa_Login, "ModulKassa_Login")
        Me.ModulKassa_Login.Name = "ModulKassa_Login"
        '
        'Label139
        '
        resources.ApplyResources(Me.Label139, "Label139")
        Me.Label139.Name = "Label139"
        '
        'ModulKassa_RetailPointUUID
        '
        Me.ModulKassa_RetailPointUUID.AcceptsTab = True
        Me.ModulKassa_RetailPointUUID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ModulKassa_RetailPointUUID, "ModulKassa_RetailPointUUID")
        Me.ModulKassa_RetailPointUUID.Name = "ModulKassa_RetailPointUUID"
        '
        'Label136
        '
        resources.ApplyResources(Me.Label136, "Label136")
        Me.Label136.Name = "Label136"
        '
        'ModulKassaNameText
        '
        Me.ModulKassaNameText.AcceptsTab = True
        Me.ModulKassaNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ModulKassaNameText, "ModulKassaNameText")
        Me.ModulKassaNameText.Name = "ModulKassaNameText"
        '
        'ModulKassa_Pass
        '
        Me.ModulKassa_Pass.AcceptsTab = True
        Me.ModulKassa_Pass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ModulKassa_Pass, "ModulKassa_Pass")
        Me.ModulKassa_Pass.Name = "ModulKassa_Pass"
        '
        'Label137
        '
        resources.ApplyResources(Me.Label137, "Label137")
        Me.Label137.Name = "Label137"
        '
        'Label138
        '
        resources.ApplyResources(Me.Label138, "Label138")
        Me.Label138.Name = "Label138"
        '
        'AlphabankPanel
        '
        Me.AlphabankPanel.Controls.Add(Me.Alphabank_isTest)
        Me.AlphabankPanel.Controls.Add(Me.AlphabankMerchant)
        Me.AlphabankPanel.Controls.Add(Me.AlphabankNameText)
        Me.AlphabankPanel.Controls.Add(Me.AlphabankPassword)
        Me.AlphabankPanel.Controls.Add(Me.Label90)
        Me.AlphabankPanel.Controls.Add(Me.Label91)
        Me.AlphabankPanel.Controls.Add(Me.Label92)
        resources.ApplyResources(Me.AlphabankPanel, "AlphabankPanel")
        Me.AlphabankPanel.Name = "AlphabankPanel"
        '
        'Alphabank_isTest
        '
        resources.ApplyResources(Me.Alphabank_isTest, "Alphabank_isTest")
        Me.Alphabank_isTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Alphabank_isTest.Name = "Alphabank_isTest"
        Me.Alphabank_isTest.UseVisualStyleBackColor = True
        '
        'AlphabankMerchant
        '
        Me.AlphabankMerchant.AcceptsTab = True
        Me.AlphabankMerchant.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AlphabankMerchant, "AlphabankMerchant")
        Me.AlphabankMerchant.Name = "AlphabankMerchant"
        '
        'AlphabankNameText
        '
        Me.AlphabankNameText.AcceptsTab = True
        Me.AlphabankNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AlphabankNameText, "AlphabankNameText")
        Me.AlphabankNameText.Name = "AlphabankNameText"
        '
        'AlphabankPassword
        '
        Me.AlphabankPassword.AcceptsTab = True
        Me.AlphabankPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AlphabankPassword, "AlphabankPassword")
        Me.AlphabankPassword.Name = "AlphabankPassword"
        '
        'Label90
        '
        resources.ApplyResources(Me.Label90, "Label90")
        Me.Label90.Name = "Label90"
        '
        'Label91
        '
        resources.ApplyResources(Me.Label91, "Label91")
        Me.Label91.Name = "Label91"
        '
        'Label92
        '
        resources.ApplyResources(Me.Label92, "Label92")
        Me.Label92.Name = "Label92"
        '
        'OzonPanel
        '
        Me.OzonPanel.Controls.Add(Me.OzonNotificationSecretKey)
        Me.OzonPanel.Controls.Add(Me.Label134)
        Me.OzonPanel.Controls.Add(Me.OzonAccessKey)
        Me.OzonPanel.Controls.Add(Me.OzonNameText)
        Me.OzonPanel.Controls.Add(Me.OzonSecretKey)
        Me.OzonPanel.Controls.Add(Me.Label135)
        Me.OzonPanel.Controls.Add(Me.SecretKeyLBL)
        Me.OzonPanel.Controls.Add(Me.AccessKeyLBL)
        resources.ApplyResources(Me.OzonPanel, "OzonPanel")
        Me.OzonPanel.Name = "OzonPanel"
        '
        'OzonNotificationSecretKey
        '
        Me.OzonNotificationSecretKey.AcceptsTab = True
        Me.OzonNotificationSecretKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OzonNotificationSecretKey, "OzonNotificationSecretKey")
        Me.OzonNotificationSecretKey.Name = "OzonNotificationSecretKey"
        '
        'Label134
        '
        resources.ApplyResources(Me.Label134, "Label134")
        Me.Label134.Name = "Label134"
        '
        'OzonAccessKey
        '
        Me.OzonAccessKey.AcceptsTab = True
        Me.OzonAccessKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OzonAccessKey, "OzonAccessKey")
        Me.OzonAccessKey.Name = "OzonAccessKey"
        '
        'OzonNameText
        '
        Me.OzonNameText.AcceptsTab = True
        Me.OzonNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OzonNameText, "OzonNameText")
        Me.OzonNameText.Name = "OzonNameText"
        '
        'OzonSecretKey
        '
        Me.OzonSecretKey.AcceptsTab = True
        Me.OzonSecretKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OzonSecretKey, "OzonSecretKey")
        Me.OzonSecretKey.Name = "OzonSecretKey"
        '
        'Label135
        '
        resources.ApplyResources(Me.Label135, "Label135")
        Me.Label135.Name = "Label135"
        '
        'SecretKeyLBL
        '
        resources.ApplyResources(Me.SecretKeyLBL, "SecretKeyLBL")
        Me.SecretKeyLBL.Name = "SecretKeyLBL"
        '
        'AccessKeyLBL
        '
        resources.ApplyResources(Me.AccessKeyLBL, "AccessKeyLBL")
        Me.AccessKeyLBL.Name = "AccessKeyLBL"
        '
        'YaKassaPanel
        '
        Me.YaKassaPanel.Controls.Add(Me.YaKassaPayType)
        Me.YaKassaPanel.Controls.Add(Me.Label98)
        Me.YaKassaPanel.Controls.Add(Me.YaKassaVAT)
        Me.YaKassaPanel.Controls.Add(Me.Label100)
        Me.YaKassaPanel.Controls.Add(Me.YaKassaShopID)
        Me.YaKassaPanel.Controls.Add(Me.YaKassaNameText)
        Me.YaKassaPanel.Controls.Add(Me.YaKassaShopKey)
        Me.YaKassaPanel.Controls.Add(Me.Label10)
        Me.YaKassaPanel.Controls.Add(Me.Label11)
        Me.YaKassaPanel.Controls.Add(Me.Label12)
        resources.ApplyResources(Me.YaKassaPanel, "YaKassaPanel")
        Me.YaKassaPanel.Name = "YaKassaPanel"
        '
        'YaKassaPayType
        '
        Me.YaKassaPayType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.YaKassaPayType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.YaKassaPayType.FormattingEnabled = True
        Me.YaKassaPayType.Items.AddRange(New Object() {resources.GetString("YaKassaPayType.Items"), resources.GetString("YaKassaPayType.Items1")})
        resources.ApplyResources(Me.YaKassaPayType, "YaKassaPayType")
        Me.YaKassaPayType.Name = "YaKassaPayType"
        '
        'Label98
        '
        resources.ApplyResources(Me.Label98, "Label98")
        Me.Label98.Name = "Label98"
        '
        'YaKassaVAT
        '
        Me.YaKassaVAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.YaKassaVAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.YaKassaVAT.FormattingEnabled = True
        Me.YaKassaVAT.Items.AddRange(New Object() {resources.GetString("YaKassaVAT.Items"), resources.GetString("YaKassaVAT.Items1"), resources.GetString("YaKassaVAT.Items2"), resources.GetString("YaKassaVAT.Items3"), resources.GetString("YaKassaVAT.Items4"), resources.GetString("YaKassaVAT.Items5"), resources.GetString("YaKassaVAT.Items6"), resources.GetString("YaKassaVAT.Items7"), resources.GetString("YaKassaVAT.Items8"), resources.GetString("YaKassaVAT.Items9"), resources.GetString("YaKassaVAT.Items10"), resources.GetString("YaKassaVAT.Items11")})
        resources.ApplyResources(Me.YaKassaVAT, "YaKassaVAT")
        Me.YaKassaVAT.Name = "YaKassaVAT"
        '
        'Label100
        '
        resources.ApplyResources(Me.Label100, "Label100")
        Me.Label100.Name = "Label100"
        '
        'YaKassaShopID
        '
        Me.YaKassaShopID.AcceptsTab = True
        Me.YaKassaShopID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.YaKassaShopID, "YaKassaShopID")
        Me.YaKassaShopID.Name = "YaKassaShopID"
        '
        'YaKassaNameText
        '
        Me.YaKassaNameText.AcceptsTab = True
        Me.YaKassaNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.YaKassaNameText, "YaKassaNameText")
        Me.YaKassaNameText.Name = "YaKassaNameText"
        '
        'YaKassaShopKey
        '
        Me.YaKassaShopKey.AcceptsTab = True
        Me.YaKassaShopKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.YaKassaShopKey, "YaKassaShopKey")
        Me.YaKassaShopKey.Name = "YaKassaShopKey"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Privat24Panel
        '
        Me.Privat24Panel.Controls.Add(Me.Privat24_Token)
        Me.Privat24Panel.Controls.Add(Me.Label133)
        Me.Privat24Panel.Controls.Add(Me.Privat24_ServiceName)
        Me.Privat24Panel.Controls.Add(Me.Label130)
        Me.Privat24Panel.Controls.Add(Me.Privat24_ServiceID)
        Me.Privat24Panel.Controls.Add(Me.Label131)
        Me.Privat24Panel.Controls.Add(Me.Privat24_CompanyID)
        Me.Privat24Panel.Controls.Add(Me.Label132)
        Me.Privat24Panel.Controls.Add(Me.Privat24_NameText)
        Me.Privat24Panel.Controls.Add(Me.Label129)
        resources.ApplyResources(Me.Privat24Panel, "Privat24Panel")
        Me.Privat24Panel.Name = "Privat24Panel"
        '
        'Privat24_Token
        '
        Me.Privat24_Token.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Privat24_Token, "Privat24_Token")
        Me.Privat24_Token.Name = "Privat24_Token"
        '
        'Label133
        '
        resources.ApplyResources(Me.Label133, "Label133")
        Me.Label133.Name = "Label133"
        '
        'Privat24_ServiceName
        '
        Me.Privat24_ServiceName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Privat24_ServiceName, "Privat24_ServiceName")
        Me.Privat24_ServiceName.Name = "Privat24_ServiceName"
        '
        'Label130
        '
        resources.ApplyResources(Me.Label130, "Label130")
        Me.Label130.Name = "Label130"
        '
        'Privat24_ServiceID
        '
        Me.Privat24_ServiceID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Privat24_ServiceID, "Privat24_ServiceID")
        Me.Privat24_ServiceID.Name = "Privat24_ServiceID"
        '
        'Label131
        '
        resources.ApplyResources(Me.Label131, "Label131")
        Me.Label131.Name = "Label131"
        '
        'Privat24_CompanyID
        '
        Me.Privat24_CompanyID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Privat24_CompanyID, "Privat24_CompanyID")
        Me.Privat24_CompanyID.Name = "Privat24_CompanyID"
        '
        'Label132
        '
        resources.ApplyResources(Me.Label132, "Label132")
        Me.Label132.Name = "Label132"
        '
        'Privat24_NameText
        '
        Me.Privat24_NameText.AcceptsTab = True
        Me.Privat24_NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Privat24_NameText, "Privat24_NameText")
        Me.Privat24_NameText.Name = "Privat24_NameText"
        '
        'Label129
        '
        resources.ApplyResources(Me.Label129, "Label129")
        Me.Label129.Name = "Label129"
        '
        'BusinessPanel
        '
        Me.BusinessPanel.Controls.Add(Me.BusinessRU_NDS)
        Me.BusinessPanel.Controls.Add(Me.BusinessRUuseNDS)
        Me.BusinessPanel.Controls.Add(Me.BusinessRUpaymentSystemsBTN)
        Me.BusinessPanel.Controls.Add(Me.BusinessRUsecret)
        Me.BusinessPanel.Controls.Add(Me.Label30)
        Me.BusinessPanel.Controls.Add(Me.BusinessRUappID)
        Me.BusinessPanel.Controls.Add(Me.Label31)
        Me.BusinessPanel.Controls.Add(Me.BusinessNameText)
        Me.BusinessPanel.Controls.Add(Me.Label29)
        resources.ApplyResources(Me.BusinessPanel, "BusinessPanel")
        Me.BusinessPanel.Name = "BusinessPanel"
        '
        'BusinessRU_NDS
        '
        Me.BusinessRU_NDS.AcceptsTab = True
        Me.BusinessRU_NDS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BusinessRU_NDS, "BusinessRU_NDS")
        Me.BusinessRU_NDS.Name = "BusinessRU_NDS"
        '
        'BusinessRUuseNDS
        '
        resources.ApplyResources(Me.BusinessRUuseNDS, "BusinessRUuseNDS")
        Me.BusinessRUuseNDS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BusinessRUuseNDS.Name = "BusinessRUuseNDS"
        Me.BusinessRUuseNDS.UseVisualStyleBackColor = True
        '
        'BusinessRUpaymentSystemsBTN
        '
        Me.BusinessRUpaymentSystemsBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BusinessRUpaymentSystemsBTN.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.BusinessRUpaymentSystemsBTN, "BusinessRUpaymentSystemsBTN")
        Me.BusinessRUpaymentSystemsBTN.Name = "BusinessRUpaymentSystemsBTN"
        Me.BusinessRUpaymentSystemsBTN.UseVisualStyleBackColor = True
        '
        'BusinessRUsecret
        '
        Me.BusinessRUsecret.AcceptsTab = True
        Me.BusinessRUsecret.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BusinessRUsecret, "BusinessRUsecret")
        Me.BusinessRUsecret.Name = "BusinessRUsecret"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'BusinessRUappID
        '
        Me.BusinessRUappID.AcceptsTab = True
        Me.BusinessRUappID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BusinessRUappID, "BusinessRUappID")
        Me.BusinessRUappID.Name = "BusinessRUappID"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'BusinessNameText
        '
        Me.BusinessNameText.AcceptsTab = True
        Me.BusinessNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BusinessNameText, "BusinessNameText")
        Me.BusinessNameText.Name = "BusinessNameText"
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'CryptoCloudPanel
        '
        Me.CryptoCloudPanel.Controls.Add(Me.CryptoCloudSecretKey)
        Me.CryptoCloudPanel.Controls.Add(Me.Label127)
        Me.CryptoCloudPanel.Controls.Add(Me.CryptoCloudShopID)
        Me.CryptoCloudPanel.Controls.Add(Me.CryptoCloudNameText)
        Me.CryptoCloudPanel.Controls.Add(Me.CryptoCloudAPIkey)
        Me.CryptoCloudPanel.Controls.Add(Me.Label124)
        Me.CryptoCloudPanel.Controls.Add(Me.Label125)
        Me.CryptoCloudPanel.Controls.Add(Me.Label126)
        resources.ApplyResources(Me.CryptoCloudPanel, "CryptoCloudPanel")
        Me.CryptoCloudPanel.Name = "CryptoCloudPanel"
        '
        'CryptoCloudSecretKey
        '
        Me.CryptoCloudSecretKey.AcceptsTab = True
        Me.CryptoCloudSecretKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CryptoCloudSecretKey, "CryptoCloudSecretKey")
        Me.CryptoCloudSecretKey.Name = "CryptoCloudSecretKey"
        '
        'Label127
        '
        resources.ApplyResources(Me.Label127, "Label127")
        Me.Label127.Name = "Label127"
        '
        'CryptoCloudShopID
        '
        Me.CryptoCloudShopID.AcceptsTab = True
        Me.CryptoCloudShopID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CryptoCloudShopID, "CryptoCloudShopID")
        Me.CryptoCloudShopID.Name = "CryptoCloudShopID"
        '
        'CryptoCloudNameText
        '
        Me.CryptoCloudNameText.AcceptsTab = True
        Me.CryptoCloudNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CryptoCloudNameText, "CryptoCloudNameText")
        Me.CryptoCloudNameText.Name = "CryptoCloudNameText"
        '
        'CryptoCloudAPIkey
        '
        Me.CryptoCloudAPIkey.AcceptsTab = True
        Me.CryptoCloudAPIkey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CryptoCloudAPIkey, "CryptoCloudAPIkey")
        Me.CryptoCloudAPIkey.Name = "CryptoCloudAPIkey"
        '
        'Label124
        '
        resources.ApplyResources(Me.Label124, "Label124")
        Me.Label124.Name = "Label124"
        '
        'Label125
        '
        resources.ApplyResources(Me.Label125, "Label125")
        Me.Label125.Name = "Label125"
        '
        'Label126
        '
        resources.ApplyResources(Me.Label126, "Label126")
        Me.Label126.Name = "Label126"
        '
        'SelfWorkPanel
        '
        Me.SelfWorkPanel.Controls.Add(Me.SelfWorkServiceName)
        Me.SelfWorkPanel.Controls.Add(Me.Label121)
        Me.SelfWorkPanel.Controls.Add(Me.SelfWorkSecretCode)
        Me.SelfWorkPanel.Controls.Add(Me.SelfWorkNameText)
        Me.SelfWorkPanel.Controls.Add(Me.Label122)
        Me.SelfWorkPanel.Controls.Add(Me.Label123)
        resources.ApplyResources(Me.SelfWorkPanel, "SelfWorkPanel")
        Me.SelfWorkPanel.Name = "SelfWorkPanel"
        '
        'SelfWorkServiceName
        '
        Me.SelfWorkServiceName.AcceptsTab = True
        Me.SelfWorkServiceName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SelfWorkServiceName, "SelfWorkServiceName")
        Me.SelfWorkServiceName.Name = "SelfWorkServiceName"
        '
        'Label121
        '
        resources.ApplyResources(Me.Label121, "Label121")
        Me.Label121.Name = "Label121"
        '
        'SelfWorkSecretCode
        '
        Me.SelfWorkSecretCode.AcceptsTab = True
        Me.SelfWorkSecretCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SelfWorkSecretCode, "SelfWorkSecretCode")
        Me.SelfWorkSecretCode.Name = "SelfWorkSecretCode"
        '
        'SelfWorkNameText
        '
        Me.SelfWorkNameText.AcceptsTab = True
        Me.SelfWorkNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SelfWorkNameText, "SelfWorkNameText")
        Me.SelfWorkNameText.Name = "SelfWorkNameText"
        '
        'Label122
        '
        resources.ApplyResources(Me.Label122, "Label122")
        Me.Label122.Name = "Label122"
        '
        'Label123
        '
        resources.ApplyResources(Me.Label123, "Label123")
        Me.Label123.Name = "Label123"
        '
        'GreeceGovPanel
        '
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovRadioVatCategory)
        Me.GreeceGovPanel.Controls.Add(Me.Label120)
        Me.GreeceGovPanel.Controls.Add(Me.Button3)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovUserPass)
        Me.GreeceGovPanel.Controls.Add(Me.Label110)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovUserID)
        Me.GreeceGovPanel.Controls.Add(Me.Label109)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGov_IsTest)
        Me.GreeceGovPanel.Controls.Add(Me.Label118)
        Me.GreeceGovPanel.Controls.Add(Me.Label119)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovPymentComment)
        Me.GreeceGovPanel.Controls.Add(Me.Label117)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovSeria)
        Me.GreeceGovPanel.Controls.Add(Me.Label116)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovRadioVat)
        Me.GreeceGovPanel.Controls.Add(Me.Label113)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovVatValue)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovNameText)
        Me.GreeceGovPanel.Controls.Add(Me.GreeceGovVatNumber)
        Me.GreeceGovPanel.Controls.Add(Me.Label114)
        Me.GreeceGovPanel.Controls.Add(Me.Label111)
        Me.GreeceGovPanel.Controls.Add(Me.Label115)
        resources.ApplyResources(Me.GreeceGovPanel, "GreeceGovPanel")
        Me.GreeceGovPanel.Name = "GreeceGovPanel"
        '
        'GreeceGovRadioVatCategory
        '
        Me.GreeceGovRadioVatCategory.AcceptsTab = True
        Me.GreeceGovRadioVatCategory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovRadioVatCategory, "GreeceGovRadioVatCategory")
        Me.GreeceGovRadioVatCategory.Name = "GreeceGovRadioVatCategory"
        '
        'Label120
        '
        resources.ApplyResources(Me.Label120, "Label120")
        Me.Label120.Name = "Label120"
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'GreeceGovUserPass
        '
        Me.GreeceGovUserPass.AcceptsTab = True
        Me.GreeceGovUserPass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovUserPass, "GreeceGovUserPass")
        Me.GreeceGovUserPass.Name = "GreeceGovUserPass"
        '
        'Label110
        '
        resources.ApplyResources(Me.Label110, "Label110")
        Me.Label110.Name = "Label110"
        '
        'GreeceGovUserID
        '
        Me.GreeceGovUserID.AcceptsTab = True
        Me.GreeceGovUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovUserID, "GreeceGovUserID")
        Me.GreeceGovUserID.Name = "GreeceGovUserID"
        '
        'Label109
        '
        resources.ApplyResources(Me.Label109, "Label109")
        Me.Label109.Name = "Label109"
        '
        'GreeceGov_IsTest
        '
        resources.ApplyResources(Me.GreeceGov_IsTest, "GreeceGov_IsTest")
        Me.GreeceGov_IsTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GreeceGov_IsTest.Name = "GreeceGov_IsTest"
        Me.GreeceGov_IsTest.UseVisualStyleBackColor = True
        '
        'Label118
        '
        resources.ApplyResources(Me.Label118, "Label118")
        Me.Label118.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label118.ForeColor = System.Drawing.Color.Blue
        Me.Label118.Name = "Label118"
        '
        'Label119
        '
        resources.ApplyResources(Me.Label119, "Label119")
        Me.Label119.Name = "Label119"
        '
        'GreeceGovPymentComment
        '
        Me.GreeceGovPymentComment.AcceptsTab = True
        Me.GreeceGovPymentComment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovPymentComment, "GreeceGovPymentComment")
        Me.GreeceGovPymentComment.Name = "GreeceGovPymentComment"
        '
        'Label117
        '
        resources.ApplyResources(Me.Label117, "Label117")
        Me.Label117.Name = "Label117"
        '
        'GreeceGovSeria
        '
        Me.GreeceGovSeria.AcceptsTab = True
        Me.GreeceGovSeria.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovSeria, "GreeceGovSeria")
        Me.GreeceGovSeria.Name = "GreeceGovSeria"
        '
        'Label116
        '
        resources.ApplyResources(Me.Label116, "Label116")
        Me.Label116.Name = "Label116"
        '
        'GreeceGovRadioVat
        '
        Me.GreeceGovRadioVat.AcceptsTab = True
        Me.GreeceGovRadioVat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovRadioVat, "GreeceGovRadioVat")
        Me.GreeceGovRadioVat.Name = "GreeceGovRadioVat"
        '
        'Label113
        '
        resources.ApplyResources(Me.Label113, "Label113")
        Me.Label113.Name = "Label113"
        '
        'GreeceGovVatValue
        '
        Me.GreeceGovVatValue.AcceptsTab = True
        Me.GreeceGovVatValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovVatValue, "GreeceGovVatValue")
        Me.GreeceGovVatValue.Name = "GreeceGovVatValue"
        '
        'GreeceGovNameText
        '
        Me.GreeceGovNameText.AcceptsTab = True
        Me.GreeceGovNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovNameText, "GreeceGovNameText")
        Me.GreeceGovNameText.Name = "GreeceGovNameText"
        '
        'GreeceGovVatNumber
        '
        Me.GreeceGovVatNumber.AcceptsTab = True
        Me.GreeceGovVatNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.GreeceGovVatNumber, "GreeceGovVatNumber")
        Me.GreeceGovVatNumber.Name = "GreeceGovVatNumber"
        '
        'Label114
        '
        resources.ApplyResources(Me.Label114, "Label114")
        Me.Label114.Name = "Label114"
        '
        'Label111
        '
        resources.ApplyResources(Me.Label111, "Label111")
        Me.Label111.Name = "Label111"
        '
        'Label115
        '
        resources.ApplyResources(Me.Label115, "Label115")
        Me.Label115.Name = "Label115"
        '
        'TinkoffPanel
        '
        Me.TinkoffPanel.Controls.Add(Me.TinkoffService)
        Me.TinkoffPanel.Controls.Add(Me.Label96)
        Me.TinkoffPanel.Controls.Add(Me.Tinkoff_VAT)
        Me.TinkoffPanel.Controls.Add(Me.Label62)
        Me.TinkoffPanel.Controls.Add(Me.Tinkoff_SNO)
        Me.TinkoffPanel.Controls.Add(Me.Label61)
        Me.TinkoffPanel.Controls.Add(Me.TinkoffTerminalID)
        Me.TinkoffPanel.Controls.Add(Me.TinkoffNameText)
        Me.TinkoffPanel.Controls.Add(Me.TinkoffPassword)
        Me.TinkoffPanel.Controls.Add(Me.Label16)
        Me.TinkoffPanel.Controls.Add(Me.Label17)
        Me.TinkoffPanel.Controls.Add(Me.Label18)
        resources.ApplyResources(Me.TinkoffPanel, "TinkoffPanel")
        Me.TinkoffPanel.Name = "TinkoffPanel"
        '
        'TinkoffService
        '
        Me.TinkoffService.AcceptsTab = True
        Me.TinkoffService.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TinkoffService, "TinkoffService")
        Me.TinkoffService.Name = "TinkoffService"
        '
        'Label96
        '
        resources.ApplyResources(Me.Label96, "Label96")
        Me.Label96.Name = "Label96"
        '
        'Tinkoff_VAT
        '
        Me.Tinkoff_VAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Tinkoff_VAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Tinkoff_VAT.FormattingEnabled = True
        Me.Tinkoff_VAT.Items.AddRange(New Object() {resources.GetString("Tinkoff_VAT.Items"), resources.GetString("Tinkoff_VAT.Items1"), resources.GetString("Tinkoff_VAT.Items2"), resources.GetString("Tinkoff_VAT.Items3"), resources.GetString("Tinkoff_VAT.Items4"), resources.GetString("Tinkoff_VAT.Items5"), resources.GetString("Tinkoff_VAT.Items6")})
        resources.ApplyResources(Me.Tinkoff_VAT, "Tinkoff_VAT")
        Me.Tinkoff_VAT.Name = "Tinkoff_VAT"
        '
        'Label62
        '
        resources.ApplyResources(Me.Label62, "Label62")
        Me.Label62.Name = "Label62"
        '
        'Tinkoff_SNO
        '
        Me.Tinkoff_SNO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Tinkoff_SNO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Tinkoff_SNO.FormattingEnabled = True
        Me.Tinkoff_SNO.Items.AddRange(New Object() {resources.GetString("Tinkoff_SNO.Items"), resources.GetString("Tinkoff_SNO.Items1"), resources.GetString("Tinkoff_SNO.Items2"), resources.GetString("Tinkoff_SNO.Items3"), resources.GetString("Tinkoff_SNO.Items4"), resources.GetString("Tinkoff_SNO.Items5")})
        resources.ApplyResources(Me.Tinkoff_SNO, "Tinkoff_SNO")
        Me.Tinkoff_SNO.Name = "Tinkoff_SNO"
        '
        'Label61
        '
        resources.ApplyResources(Me.Label61, "Label61")
        Me.Label61.Name = "Label61"
        '
        'TinkoffTerminalID
        '
        Me.TinkoffTerminalID.AcceptsTab = True
        Me.TinkoffTerminalID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TinkoffTerminalID, "TinkoffTerminalID")
        Me.TinkoffTerminalID.Name = "TinkoffTerminalID"
        '
        'TinkoffNameText
        '
        Me.TinkoffNameText.AcceptsTab = True
        Me.TinkoffNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TinkoffNameText, "TinkoffNameText")
        Me.TinkoffNameText.Name = "TinkoffNameText"
        '
        'TinkoffPassword
        '
        Me.TinkoffPassword.AcceptsTab = True
        Me.TinkoffPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TinkoffPassword, "TinkoffPassword")
        Me.TinkoffPassword.Name = "TinkoffPassword"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'KITterminalFApanel
        '
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFAcashier)
        Me.KITterminalFApanel.Controls.Add(Me.Label128)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFApayType)
        Me.KITterminalFApanel.Controls.Add(Me.Label108)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFAvat)
        Me.KITterminalFApanel.Controls.Add(Me.Label106)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFAtovar)
        Me.KITterminalFApanel.Controls.Add(Me.Label107)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFAprovider)
        Me.KITterminalFApanel.Controls.Add(Me.Label105)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFAportPanel)
        Me.KITterminalFApanel.Controls.Add(Me.KITfaConnectionTCPIP)
        Me.KITterminalFApanel.Controls.Add(Me.KITfaConnectionCOM)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalPort)
        Me.KITterminalFApanel.Controls.Add(Me.Label101)
        Me.KITterminalFApanel.Controls.Add(Me.Button2)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalIP)
        Me.KITterminalFApanel.Controls.Add(Me.Label102)
        Me.KITterminalFApanel.Controls.Add(Me.Label103)
        Me.KITterminalFApanel.Controls.Add(Me.KITterminalFANameText)
        Me.KITterminalFApanel.Controls.Add(Me.Label104)
        resources.ApplyResources(Me.KITterminalFApanel, "KITterminalFApanel")
        Me.KITterminalFApanel.Name = "KITterminalFApanel"
        '
        'KITterminalFAcashier
        '
        Me.KITterminalFAcashier.AcceptsTab = True
        Me.KITterminalFAcashier.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITterminalFAcashier, "KITterminalFAcashier")
        Me.KITterminalFAcashier.Name = "KITterminalFAcashier"
        '
        'Label128
        '
        resources.ApplyResources(Me.Label128, "Label128")
        Me.Label128.Name = "Label128"
        '
        'KITterminalFApayType
        '
        Me.KITterminalFApayType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITterminalFApayType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KITterminalFApayType.FormattingEnabled = True
        Me.KITterminalFApayType.Items.AddRange(New Object() {resources.GetString("KITterminalFApayType.Items"), resources.GetString("KITterminalFApayType.Items1"), resources.GetString("KITterminalFApayType.Items2"), resources.GetString("KITterminalFApayType.Items3"), resources.GetString("KITterminalFApayType.Items4")})
        resources.ApplyResources(Me.KITterminalFApayType, "KITterminalFApayType")
        Me.KITterminalFApayType.Name = "KITterminalFApayType"
        '
        'Label108
        '
        resources.ApplyResources(Me.Label108, "Label108")
        Me.Label108.Name = "Label108"
        '
        'KITterminalFAvat
        '
        Me.KITterminalFAvat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITterminalFAvat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KITterminalFAvat.FormattingEnabled = True
        Me.KITterminalFAvat.Items.AddRange(New Object() {resources.GetString("KITterminalFAvat.Items"), resources.GetString("KITterminalFAvat.Items1"), resources.GetString("KITterminalFAvat.Items2"), resources.GetString("KITterminalFAvat.Items3"), resources.GetString("KITterminalFAvat.Items4"), resources.GetString("KITterminalFAvat.Items5"), resources.GetString("KITterminalFAvat.Items6"), resources.GetString("KITterminalFAvat.Items7"), resources.GetString("KITterminalFAvat.Items8"), resources.GetString("KITterminalFAvat.Items9"), resources.GetString("KITterminalFAvat.Items10"), resources.GetString("KITterminalFAvat.Items11")})
        resources.ApplyResources(Me.KITterminalFAvat, "KITterminalFAvat")
        Me.KITterminalFAvat.Name = "KITterminalFAvat"
        '
        'Label106
        '
        resources.ApplyResources(Me.Label106, "Label106")
        Me.Label106.Name = "Label106"
        '
        'KITterminalFAtovar
        '
        Me.KITterminalFAtovar.AcceptsTab = True
        Me.KITterminalFAtovar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITterminalFAtovar, "KITterminalFAtovar")
        Me.KITterminalFAtovar.Name = "KITterminalFAtovar"
        '
        'Label107
        '
        resources.ApplyResources(Me.Label107, "Label107")
        Me.Label107.Name = "Label107"
        '
        'KITterminalFAprovider
        '
        Me.KITterminalFAprovider.AcceptsTab = True
        Me.KITterminalFAprovider.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITterminalFAprovider, "KITterminalFAprovider")
        Me.KITterminalFAprovider.Name = "KITterminalFAprovider"
        '
        'Label105
        '
        resources.ApplyResources(Me.Label105, "Label105")
        Me.Label105.Name = "Label105"
        '
        'KITterminalFAportPanel
        '
        Me.KITterminalFAportPanel.Controls.Add(Me.Label99)
        Me.KITterminalFAportPanel.Controls.Add(Me.KITterminalFAcomPort)
        resources.ApplyResources(Me.KITterminalFAportPanel, "KITterminalFAportPanel")
        Me.KITterminalFAportPanel.Name = "KITterminalFAportPanel"
        '
        'Label99
        '
        resources.ApplyResources(Me.Label99, "Label99")
        Me.Label99.Name = "Label99"
        '
        'KITterminalFAcomPort
        '
        Me.KITterminalFAcomPort.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITterminalFAcomPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KITterminalFAcomPort.FormattingEnabled = True
        Me.KITterminalFAcomPort.Items.AddRange(New Object() {resources.GetString("KITterminalFAcomPort.Items"), resources.GetString("KITterminalFAcomPort.Items1"), resources.GetString("KITterminalFAcomPort.Items2"), resources.GetString("KITterminalFAcomPort.Items3"), resources.GetString("KITterminalFAcomPort.Items4"), resources.GetString("KITterminalFAcomPort.Items5"), resources.GetString("KITterminalFAcomPort.Items6"), resources.GetString("KITterminalFAcomPort.Items7"), resources.GetString("KITterminalFAcomPort.Items8"), resources.GetString("KITterminalFAcomPort.Items9"), resources.GetString("KITterminalFAcomPort.Items10"), resources.GetString("KITterminalFAcomPort.Items11"), resources.GetString("KITterminalFAcomPort.Items12"), resources.GetString("KITterminalFAcomPort.Items13"), resources.GetString("KITterminalFAcomPort.Items14"), resources.GetString("KITterminalFAcomPort.Items15"), resources.GetString("KITterminalFAcomPort.Items16"), resources.GetString("KITterminalFAcomPort.Items17"), resources.GetString("KITterminalFAcomPort.Items18"), resources.GetString("KITterminalFAcomPort.Items19")})
        resources.ApplyResources(Me.KITterminalFAcomPort, "KITterminalFAcomPort")
        Me.KITterminalFAcomPort.Name = "KITterminalFAcomPort"
        '
        'KITfaConnectionTCPIP
        '
        resources.ApplyResources(Me.KITfaConnectionTCPIP, "KITfaConnectionTCPIP")
        Me.KITfaConnectionTCPIP.Checked = True
        Me.KITfaConnectionTCPIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITfaConnectionTCPIP.Name = "KITfaConnectionTCPIP"
        Me.KITfaConnectionTCPIP.TabStop = True
        Me.KITfaConnectionTCPIP.UseVisualStyleBackColor = True
        '
        'KITfaConnectionCOM
        '
        resources.ApplyResources(Me.KITfaConnectionCOM, "KITfaConnectionCOM")
        Me.KITfaConnectionCOM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITfaConnectionCOM.Name = "KITfaConnectionCOM"
        Me.KITfaConnectionCOM.UseVisualStyleBackColor = True
        '
        'KITterminalPort
        '
        Me.KITterminalPort.AcceptsTab = True
        Me.KITterminalPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITterminalPort, "KITterminalPort")
        Me.KITterminalPort.Name = "KITterminalPort"
        '
        'Label101
        '
        resources.ApplyResources(Me.Label101, "Label101")
        Me.Label101.Name = "Label101"
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'KITterminalIP
        '
        Me.KITterminalIP.AcceptsTab = True
        Me.KITterminalIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITterminalIP, "KITterminalIP")
        Me.KITterminalIP.Name = "KITterminalIP"
        '
        'Label102
        '
        resources.ApplyResources(Me.Label102, "Label102")
        Me.Label102.Name = "Label102"
        '
        'Label103
        '
        resources.ApplyResources(Me.Label103, "Label103")
        Me.Label103.Name = "Label103"
        '
        'KITterminalFANameText
        '
        Me.KITterminalFANameText.AcceptsTab = True
        Me.KITterminalFANameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITterminalFANameText, "KITterminalFANameText")
        Me.KITterminalFANameText.Name = "KITterminalFANameText"
        '
        'Label104
        '
        resources.ApplyResources(Me.Label104, "Label104")
        Me.Label104.Name = "Label104"
        '
        'RobokassaPanel
        '
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_Nomenclature)
        Me.RobokassaPanel.Controls.Add(Me.Label112)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_Service)
        Me.RobokassaPanel.Controls.Add(Me.Label97)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_SNO)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_IsTest)
        Me.RobokassaPanel.Controls.Add(Me.Label60)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_Password2)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_VAT)
        Me.RobokassaPanel.Controls.Add(Me.Label59)
        Me.RobokassaPanel.Controls.Add(Me.Label25)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_Login)
        Me.RobokassaPanel.Controls.Add(Me.RobokassaNameText)
        Me.RobokassaPanel.Controls.Add(Me.ROBOKASSA_Password)
        Me.RobokassaPanel.Controls.Add(Me.Label22)
        Me.RobokassaPanel.Controls.Add(Me.Label23)
        Me.RobokassaPanel.Controls.Add(Me.Label24)
        resources.ApplyResources(Me.RobokassaPanel, "RobokassaPanel")
        Me.RobokassaPanel.Name = "RobokassaPanel"
        '
        'ROBOKASSA_Nomenclature
        '
        Me.ROBOKASSA_Nomenclature.AcceptsTab = True
        Me.ROBOKASSA_Nomenclature.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ROBOKASSA_Nomenclature, "ROBOKASSA_Nomenclature")
        Me.ROBOKASSA_Nomenclature.Name = "ROBOKASSA_Nomenclature"
        '
        'Label112
        '
        resources.ApplyResources(Me.Label112, "Label112")
        Me.Label112.Name = "Label112"
        '
        'ROBOKASSA_Service
        '
        Me.ROBOKASSA_Service.AcceptsTab = True
        Me.ROBOKASSA_Service.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ROBOKASSA_Service, "ROBOKASSA_Service")
        Me.ROBOKASSA_Service.Name = "ROBOKASSA_Service"
        '
        'Label97
        '
        resources.ApplyResources(Me.Label97, "Label97")
        Me.Label97.Name = "Label97"
        '
        'ROBOKASSA_SNO
        '
        Me.ROBOKASSA_SNO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ROBOKASSA_SNO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ROBOKASSA_SNO.FormattingEnabled = True
        Me.ROBOKASSA_SNO.Items.AddRange(New Object() {resources.GetString("ROBOKASSA_SNO.Items"), resources.GetString("ROBOKASSA_SNO.Items1"), resources.GetString("ROBOKASSA_SNO.Items2"), resources.GetString("ROBOKASSA_SNO.Items3"), resources.GetString("ROBOKASSA_SNO.Items4"), resources.GetString("ROBOKASSA_SNO.Items5")})
        resources.ApplyResources(Me.ROBOKASSA_SNO, "ROBOKASSA_SNO")
        Me.ROBOKASSA_SNO.Name = "ROBOKASSA_SNO"
        '
        'ROBOKASSA_IsTest
        '
        resources.ApplyResources(Me.ROBOKASSA_IsTest, "ROBOKASSA_IsTest")
        Me.ROBOKASSA_IsTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ROBOKASSA_IsTest.Name = "ROBOKASSA_IsTest"
        Me.ROBOKASSA_IsTest.UseVisualStyleBackColor = True
        '
        'Label60
        '
        resources.ApplyResources(Me.Label60, "Label60")
        Me.Label60.Name = "Label60"
        '
        'ROBOKASSA_Password2
        '
        Me.ROBOKASSA_Password2.AcceptsTab = True
        Me.ROBOKASSA_Password2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ROBOKASSA_Password2, "ROBOKASSA_Password2")
        Me.ROBOKASSA_Password2.Name = "ROBOKASSA_Password2"
        '
        'ROBOKASSA_VAT
        '
        Me.ROBOKASSA_VAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ROBOKASSA_VAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ROBOKASSA_VAT.FormattingEnabled = True
        Me.ROBOKASSA_VAT.Items.AddRange(New Object() {resources.GetString("ROBOKASSA_VAT.Items"), resources.GetString("ROBOKASSA_VAT.Items1"), resources.GetString("ROBOKASSA_VAT.Items2"), resources.GetString("ROBOKASSA_VAT.Items3"), resources.GetString("ROBOKASSA_VAT.Items4"), resources.GetString("ROBOKASSA_VAT.Items5"), resources.GetString("ROBOKASSA_VAT.Items6"), resources.GetString("ROBOKASSA_VAT.Items7"), resources.GetString("ROBOKASSA_VAT.Items8"), resources.GetString("ROBOKASSA_VAT.Items9")})
        resources.ApplyResources(Me.ROBOKASSA_VAT, "ROBOKASSA_VAT")
        Me.ROBOKASSA_VAT.Name = "ROBOKASSA_VAT"
        '
        'Label59
        '
        resources.ApplyResources(Me.Label59, "Label59")
        Me.Label59.Name = "Label59"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'ROBOKASSA_Login
        '
        Me.ROBOKASSA_Login.AcceptsTab = True
        Me.ROBOKASSA_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ROBOKASSA_Login, "ROBOKASSA_Login")
        Me.ROBOKASSA_Login.Name = "ROBOKASSA_Login"
        '
        'RobokassaNameText
        '
        Me.RobokassaNameText.AcceptsTab = True
        Me.RobokassaNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RobokassaNameText, "RobokassaNameText")
        Me.RobokassaNameText.Name = "RobokassaNameText"
        '
        'ROBOKASSA_Password
        '
        Me.ROBOKASSA_Password.AcceptsTab = True
        Me.ROBOKASSA_Password.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ROBOKASSA_Password, "ROBOKASSA_Password")
        Me.ROBOKASSA_Password.Name = "ROBOKASSA_Password"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'PayKeeperPanel
        '
        Me.PayKeeperPanel.Controls.Add(Me.PayKeeper_VerificationCode)
        Me.PayKeeperPanel.Controls.Add(Me.Label93)
        Me.PayKeeperPanel.Controls.Add(Me.PayKeeper_Merchant_ID)
        Me.PayKeeperPanel.Controls.Add(Me.PayKeeperNameText)
        Me.PayKeeperPanel.Controls.Add(Me.Label94)
        Me.PayKeeperPanel.Controls.Add(Me.Label95)
        resources.ApplyResources(Me.PayKeeperPanel, "PayKeeperPanel")
        Me.PayKeeperPanel.Name = "PayKeeperPanel"
        '
        'PayKeeper_VerificationCode
        '
        Me.PayKeeper_VerificationCode.AcceptsTab = True
        Me.PayKeeper_VerificationCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayKeeper_VerificationCode, "PayKeeper_VerificationCode")
        Me.PayKeeper_VerificationCode.Name = "PayKeeper_VerificationCode"
        '
        'Label93
        '
        resources.ApplyResources(Me.Label93, "Label93")
        Me.Label93.Name = "Label93"
        '
        'PayKeeper_Merchant_ID
        '
        Me.PayKeeper_Merchant_ID.AcceptsTab = True
        Me.PayKeeper_Merchant_ID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayKeeper_Merchant_ID, "PayKeeper_Merchant_ID")
        Me.PayKeeper_Merchant_ID.Name = "PayKeeper_Merchant_ID"
        '
        'PayKeeperNameText
        '
        Me.PayKeeperNameText.AcceptsTab = True
        Me.PayKeeperNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayKeeperNameText, "PayKeeperNameText")
        Me.PayKeeperNameText.Name = "PayKeeperNameText"
        '
        'Label94
        '
        resources.ApplyResources(Me.Label94, "Label94")
        Me.Label94.Name = "Label94"
        '
        'Label95
        '
        resources.ApplyResources(Me.Label95, "Label95")
        Me.Label95.Name = "Label95"
        '
        'PayAnyWayPanel
        '
        Me.PayAnyWayPanel.Controls.Add(Me.PayAnyWay_VerificationCode)
        Me.PayAnyWayPanel.Controls.Add(Me.Label88)
        Me.PayAnyWayPanel.Controls.Add(Me.PayAnyWay_isTest)
        Me.PayAnyWayPanel.Controls.Add(Me.PayAnyWay_MNT_ID)
        Me.PayAnyWayPanel.Controls.Add(Me.PayAnyWayNameText)
        Me.PayAnyWayPanel.Controls.Add(Me.Label82)
        Me.PayAnyWayPanel.Controls.Add(Me.Label89)
        resources.ApplyResources(Me.PayAnyWayPanel, "PayAnyWayPanel")
        Me.PayAnyWayPanel.Name = "PayAnyWayPanel"
        '
        'PayAnyWay_VerificationCode
        '
        Me.PayAnyWay_VerificationCode.AcceptsTab = True
        Me.PayAnyWay_VerificationCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayAnyWay_VerificationCode, "PayAnyWay_VerificationCode")
        Me.PayAnyWay_VerificationCode.Name = "PayAnyWay_VerificationCode"
        '
        'Label88
        '
        resources.ApplyResources(Me.Label88, "Label88")
        Me.Label88.Name = "Label88"
        '
        'PayAnyWay_isTest
        '
        resources.ApplyResources(Me.PayAnyWay_isTest, "PayAnyWay_isTest")
        Me.PayAnyWay_isTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayAnyWay_isTest.Name = "PayAnyWay_isTest"
        Me.PayAnyWay_isTest.UseVisualStyleBackColor = True
        '
        'PayAnyWay_MNT_ID
        '
        Me.PayAnyWay_MNT_ID.AcceptsTab = True
        Me.PayAnyWay_MNT_ID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayAnyWay_MNT_ID, "PayAnyWay_MNT_ID")
        Me.PayAnyWay_MNT_ID.Name = "PayAnyWay_MNT_ID"
        '
        'PayAnyWayNameText
        '
        Me.PayAnyWayNameText.AcceptsTab = True
        Me.PayAnyWayNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayAnyWayNameText, "PayAnyWayNameText")
        Me.PayAnyWayNameText.Name = "PayAnyWayNameText"
        '
        'Label82
        '
        resources.ApplyResources(Me.Label82, "Label82")
        Me.Label82.Name = "Label82"
        '
        'Label89
        '
        resources.ApplyResources(Me.Label89, "Label89")
        Me.Label89.Name = "Label89"
        '
        'PSBpanel
        '
        Me.PSBpanel.Controls.Add(Me.PSBMerchantName)
        Me.PSBpanel.Controls.Add(Me.PSBMerchantNamelbl)
        Me.PSBpanel.Controls.Add(Me.PSBKey2)
        Me.PSBpanel.Controls.Add(Me.Label83)
        Me.PSBpanel.Controls.Add(Me.PSB_isTest)
        Me.PSBpanel.Controls.Add(Me.PSBKey1)
        Me.PSBpanel.Controls.Add(Me.Label84)
        Me.PSBpanel.Controls.Add(Me.PSBMerchantID)
        Me.PSBpanel.Controls.Add(Me.PSBNameText)
        Me.PSBpanel.Controls.Add(Me.PSBTerminalID)
        Me.PSBpanel.Controls.Add(Me.Label85)
        Me.PSBpanel.Controls.Add(Me.Label86)
        Me.PSBpanel.Controls.Add(Me.Label87)
        resources.ApplyResources(Me.PSBpanel, "PSBpanel")
        Me.PSBpanel.Name = "PSBpanel"
        '
        'PSBMerchantName
        '
        Me.PSBMerchantName.AcceptsTab = True
        Me.PSBMerchantName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PSBMerchantName, "PSBMerchantName")
        Me.PSBMerchantName.Name = "PSBMerchantName"
        '
        'PSBMerchantNamelbl
        '
        resources.ApplyResources(Me.PSBMerchantNamelbl, "PSBMerchantNamelbl")
        Me.PSBMerchantNamelbl.Name = "PSBMerchantNamelbl"
        '
        'PSBKey2
        '
        Me.PSBKey2.AcceptsTab = True
        Me.PSBKey2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PSBKey2, "PSBKey2")
        Me.PSBKey2.Name = "PSBKey2"
        '
        'Label83
        '
        resources.ApplyResources(Me.Label83, "Label83")
        Me.Label83.Name = "Label83"
        '
        'PSB_isTest
        '
        resources.ApplyResources(Me.PSB_isTest, "PSB_isTest")
        Me.PSB_isTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PSB_isTest.Name = "PSB_isTest"
        Me.PSB_isTest.UseVisualStyleBackColor = True
        '
        'PSBKey1
        '
        Me.PSBKey1.AcceptsTab = True
        Me.PSBKey1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PSBKey1, "PSBKey1")
        Me.PSBKey1.Name = "PSBKey1"
        '
        'Label84
        '
        resources.ApplyResources(Me.Label84, "Label84")
        Me.Label84.Name = "Label84"
        '
        'PSBMerchantID
        '
        Me.PSBMerchantID.AcceptsTab = True
        Me.PSBMerchantID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PSBMerchantID, "PSBMerchantID")
        Me.PSBMerchantID.Name = "PSBMerchantID"
        '
        'PSBNameText
        '
        Me.PSBNameText.AcceptsTab = True
        Me.PSBNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PSBNameText, "PSBNameText")
        Me.PSBNameText.Name = "PSBNameText"
        '
        'PSBTerminalID
        '
        Me.PSBTerminalID.AcceptsTab = True
        Me.PSBTerminalID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PSBTerminalID, "PSBTerminalID")
        Me.PSBTerminalID.Name = "PSBTerminalID"
        '
        'Label85
        '
        resources.ApplyResources(Me.Label85, "Label85")
        Me.Label85.Name = "Label85"
        '
        'Label86
        '
        resources.ApplyResources(Me.Label86, "Label86")
        Me.Label86.Name = "Label86"
        '
        'Label87
        '
        resources.ApplyResources(Me.Label87, "Label87")
        Me.Label87.Name = "Label87"
        '
        'RNKBPanel
        '
        Me.RNKBPanel.Controls.Add(Me.Label78)
        Me.RNKBPanel.Controls.Add(Me.Button1)
        Me.RNKBPanel.Controls.Add(Me.RNKB_INN)
        Me.RNKBPanel.Controls.Add(Me.RNKB_Name)
        Me.RNKBPanel.Controls.Add(Me.Label80)
        Me.RNKBPanel.Controls.Add(Me.Label81)
        resources.ApplyResources(Me.RNKBPanel, "RNKBPanel")
        Me.RNKBPanel.Name = "RNKBPanel"
        '
        'Label78
        '
        Me.Label78.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        resources.ApplyResources(Me.Label78, "Label78")
        Me.Label78.Name = "Label78"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'RNKB_INN
        '
        Me.RNKB_INN.AcceptsTab = True
        Me.RNKB_INN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RNKB_INN, "RNKB_INN")
        Me.RNKB_INN.Name = "RNKB_INN"
        '
        'RNKB_Name
        '
        Me.RNKB_Name.AcceptsTab = True
        Me.RNKB_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RNKB_Name, "RNKB_Name")
        Me.RNKB_Name.Name = "RNKB_Name"
        '
        'Label80
        '
        resources.ApplyResources(Me.Label80, "Label80")
        Me.Label80.Name = "Label80"
        '
        'Label81
        '
        resources.ApplyResources(Me.Label81, "Label81")
        Me.Label81.Name = "Label81"
        '
        'KaspiPanel
        '
        Me.KaspiPanel.Controls.Add(Me.InfoLabel)
        Me.KaspiPanel.Controls.Add(Me.KaspiTariffsGroupsBTN)
        Me.KaspiPanel.Controls.Add(Me.KaspiBIN)
        Me.KaspiPanel.Controls.Add(Me.KaspiName)
        Me.KaspiPanel.Controls.Add(Me.Label73)
        Me.KaspiPanel.Controls.Add(Me.Label79)
        resources.ApplyResources(Me.KaspiPanel, "KaspiPanel")
        Me.KaspiPanel.Name = "KaspiPanel"
        '
        'InfoLabel
        '
        Me.InfoLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.Name = "InfoLabel"
        '
        'KaspiTariffsGroupsBTN
        '
        Me.KaspiTariffsGroupsBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KaspiTariffsGroupsBTN.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.KaspiTariffsGroupsBTN, "KaspiTariffsGroupsBTN")
        Me.KaspiTariffsGroupsBTN.Name = "KaspiTariffsGroupsBTN"
        Me.KaspiTariffsGroupsBTN.UseVisualStyleBackColor = True
        '
        'KaspiBIN
        '
        Me.KaspiBIN.AcceptsTab = True
        Me.KaspiBIN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KaspiBIN, "KaspiBIN")
        Me.KaspiBIN.Name = "KaspiBIN"
        '
        'KaspiName
        '
        Me.KaspiName.AcceptsTab = True
        Me.KaspiName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KaspiName, "KaspiName")
        Me.KaspiName.Name = "KaspiName"
        '
        'Label73
        '
        resources.ApplyResources(Me.Label73, "Label73")
        Me.Label73.Name = "Label73"
        '
        'Label79
        '
        resources.ApplyResources(Me.Label79, "Label79")
        Me.Label79.Name = "Label79"
        '
        'KITonlinePanel
        '
        Me.KITonlinePanel.Controls.Add(Me.KITonline_SNO)
        Me.KITonlinePanel.Controls.Add(Me.Label70)
        Me.KITonlinePanel.Controls.Add(Me.KITonline_VAT)
        Me.KITonlinePanel.Controls.Add(Me.Label71)
        Me.KITonlinePanel.Controls.Add(Me.KITonline_INN)
        Me.KITonlinePanel.Controls.Add(Me.Label72)
        Me.KITonlinePanel.Controls.Add(Me.KITonlinePassword)
        Me.KITonlinePanel.Controls.Add(Me.Label74)
        Me.KITonlinePanel.Controls.Add(Me.KITonlinepaymentSystemsBTN)
        Me.KITonlinePanel.Controls.Add(Me.KITonlineUserLogin)
        Me.KITonlinePanel.Controls.Add(Me.Label75)
        Me.KITonlinePanel.Controls.Add(Me.KITonlineCompanyID)
        Me.KITonlinePanel.Controls.Add(Me.Label76)
        Me.KITonlinePanel.Controls.Add(Me.KITonlineNameText)
        Me.KITonlinePanel.Controls.Add(Me.Label77)
        resources.ApplyResources(Me.KITonlinePanel, "KITonlinePanel")
        Me.KITonlinePanel.Name = "KITonlinePanel"
        '
        'KITonline_SNO
        '
        Me.KITonline_SNO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITonline_SNO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KITonline_SNO.FormattingEnabled = True
        Me.KITonline_SNO.Items.AddRange(New Object() {resources.GetString("KITonline_SNO.Items"), resources.GetString("KITonline_SNO.Items1"), resources.GetString("KITonline_SNO.Items2"), resources.GetString("KITonline_SNO.Items3"), resources.GetString("KITonline_SNO.Items4"), resources.GetString("KITonline_SNO.Items5")})
        resources.ApplyResources(Me.KITonline_SNO, "KITonline_SNO")
        Me.KITonline_SNO.Name = "KITonline_SNO"
        '
        'Label70
        '
        resources.ApplyResources(Me.Label70, "Label70")
        Me.Label70.Name = "Label70"
        '
        'KITonline_VAT
        '
        Me.KITonline_VAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITonline_VAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KITonline_VAT.FormattingEnabled = True
        Me.KITonline_VAT.Items.AddRange(New Object() {resources.GetString("KITonline_VAT.Items"), resources.GetString("KITonline_VAT.Items1"), resources.GetString("KITonline_VAT.Items2"), resources.GetString("KITonline_VAT.Items3"), resources.GetString("KITonline_VAT.Items4"), resources.GetString("KITonline_VAT.Items5"), resources.GetString("KITonline_VAT.Items6"), resources.GetString("KITonline_VAT.Items7"), resources.GetString("KITonline_VAT.Items8"), resources.GetString("KITonline_VAT.Items9"), resources.GetString("KITonline_VAT.Items10"), resources.GetString("KITonline_VAT.Items11")})
        resources.ApplyResources(Me.KITonline_VAT, "KITonline_VAT")
        Me.KITonline_VAT.Name = "KITonline_VAT"
        '
        'Label71
        '
        resources.ApplyResources(Me.Label71, "Label71")
        Me.Label71.Name = "Label71"
        '
        'KITonline_INN
        '
        Me.KITonline_INN.AcceptsTab = True
        Me.KITonline_INN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITonline_INN, "KITonline_INN")
        Me.KITonline_INN.Name = "KITonline_INN"
        '
        'Label72
        '
        resources.ApplyResources(Me.Label72, "Label72")
        Me.Label72.Name = "Label72"
        '
        'KITonlinePassword
        '
        Me.KITonlinePassword.AcceptsTab = True
        Me.KITonlinePassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITonlinePassword, "KITonlinePassword")
        Me.KITonlinePassword.Name = "KITonlinePassword"
        '
        'Label74
        '
        resources.ApplyResources(Me.Label74, "Label74")
        Me.Label74.Name = "Label74"
        '
        'KITonlinepaymentSystemsBTN
        '
        Me.KITonlinepaymentSystemsBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.KITonlinepaymentSystemsBTN.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.KITonlinepaymentSystemsBTN, "KITonlinepaymentSystemsBTN")
        Me.KITonlinepaymentSystemsBTN.Name = "KITonlinepaymentSystemsBTN"
        Me.KITonlinepaymentSystemsBTN.UseVisualStyleBackColor = True
        '
        'KITonlineUserLogin
        '
        Me.KITonlineUserLogin.AcceptsTab = True
        Me.KITonlineUserLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITonlineUserLogin, "KITonlineUserLogin")
        Me.KITonlineUserLogin.Name = "KITonlineUserLogin"
        '
        'Label75
        '
        resources.ApplyResources(Me.Label75, "Label75")
        Me.Label75.Name = "Label75"
        '
        'KITonlineCompanyID
        '
        Me.KITonlineCompanyID.AcceptsTab = True
        Me.KITonlineCompanyID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITonlineCompanyID, "KITonlineCompanyID")
        Me.KITonlineCompanyID.Name = "KITonlineCompanyID"
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        '
        'KITonlineNameText
        '
        Me.KITonlineNameText.AcceptsTab = True
        Me.KITonlineNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.KITonlineNameText, "KITonlineNameText")
        Me.KITonlineNameText.Name = "KITonlineNameText"
        '
        'Label77
        '
        resources.ApplyResources(Me.Label77, "Label77")
        Me.Label77.Name = "Label77"
        '
        'ModulbankPanel
        '
        Me.ModulbankPanel.Controls.Add(Me.Modulbank_SecretKey)
        Me.ModulbankPanel.Controls.Add(Me.Label63)
        Me.ModulbankPanel.Controls.Add(Me.ModulbankNameText)
        Me.ModulbankPanel.Controls.Add(Me.Modulbank_MerchantID)
        Me.ModulbankPanel.Controls.Add(Me.Label64)
        Me.ModulbankPanel.Controls.Add(Me.Label65)
        resources.ApplyResources(Me.ModulbankPanel, "ModulbankPanel")
        Me.ModulbankPanel.Name = "ModulbankPanel"
        '
        'Modulbank_SecretKey
        '
        Me.Modulbank_SecretKey.AcceptsTab = True
        Me.Modulbank_SecretKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Modulbank_SecretKey, "Modulbank_SecretKey")
        Me.Modulbank_SecretKey.Name = "Modulbank_SecretKey"
        '
        'Label63
        '
        resources.ApplyResources(Me.Label63, "Label63")
        Me.Label63.Name = "Label63"
        '
        'ModulbankNameText
        '
        Me.ModulbankNameText.AcceptsTab = True
        Me.ModulbankNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ModulbankNameText, "ModulbankNameText")
        Me.ModulbankNameText.Name = "ModulbankNameText"
        '
        'Modulbank_MerchantID
        '
        Me.Modulbank_MerchantID.AcceptsTab = True
        Me.Modulbank_MerchantID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Modulbank_MerchantID, "Modulbank_MerchantID")
        Me.Modulbank_MerchantID.Name = "Modulbank_MerchantID"
        '
        'Label64
        '
        resources.ApplyResources(Me.Label64, "Label64")
        Me.Label64.Name = "Label64"
        '
        'Label65
        '
        resources.ApplyResources(Me.Label65, "Label65")
        Me.Label65.Name = "Label65"
        '
        'PayHUBPanel
        '
        Me.PayHUBPanel.Controls.Add(Me.PayHUB_IsTest)
        Me.PayHUBPanel.Controls.Add(Me.PayHUBmerchantConfigID)
        Me.PayHUBPanel.Controls.Add(Me.Label58)
        Me.PayHUBPanel.Controls.Add(Me.PayHUBconfigID)
        Me.PayHUBPanel.Controls.Add(Me.Label57)
        Me.PayHUBPanel.Controls.Add(Me.PayHUBShopID)
        Me.PayHUBPanel.Controls.Add(Me.PayHUBNameText)
        Me.PayHUBPanel.Controls.Add(Me.PayHUBShopKey)
        Me.PayHUBPanel.Controls.Add(Me.Label54)
        Me.PayHUBPanel.Controls.Add(Me.Label55)
        Me.PayHUBPanel.Controls.Add(Me.Label56)
        resources.ApplyResources(Me.PayHUBPanel, "PayHUBPanel")
        Me.PayHUBPanel.Name = "PayHUBPanel"
        '
        'PayHUB_IsTest
        '
        resources.ApplyResources(Me.PayHUB_IsTest, "PayHUB_IsTest")
        Me.PayHUB_IsTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayHUB_IsTest.Name = "PayHUB_IsTest"
        Me.PayHUB_IsTest.UseVisualStyleBackColor = True
        '
        'PayHUBmerchantConfigID
        '
        Me.PayHUBmerchantConfigID.AcceptsTab = True
        Me.PayHUBmerchantConfigID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayHUBmerchantConfigID, "PayHUBmerchantConfigID")
        Me.PayHUBmerchantConfigID.Name = "PayHUBmerchantConfigID"
        '
        'Label58
        '
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        '
        'PayHUBconfigID
        '
        Me.PayHUBconfigID.AcceptsTab = True
        Me.PayHUBconfigID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayHUBconfigID, "PayHUBconfigID")
        Me.PayHUBconfigID.Name = "PayHUBconfigID"
        '
        'Label57
        '
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        '
        'PayHUBShopID
        '
        Me.PayHUBShopID.AcceptsTab = True
        Me.PayHUBShopID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayHUBShopID, "PayHUBShopID")
        Me.PayHUBShopID.Name = "PayHUBShopID"
        '
        'PayHUBNameText
        '
        Me.PayHUBNameText.AcceptsTab = True
        Me.PayHUBNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayHUBNameText, "PayHUBNameText")
        Me.PayHUBNameText.Name = "PayHUBNameText"
        '
        'PayHUBShopKey
        '
        Me.PayHUBShopKey.AcceptsTab = True
        Me.PayHUBShopKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayHUBShopKey, "PayHUBShopKey")
        Me.PayHUBShopKey.Name = "PayHUBShopKey"
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        '
        'PayMePanel
        '
        Me.PayMePanel.Controls.Add(Me.PayMe_PrintReceipt)
        Me.PayMePanel.Controls.Add(Me.GroupBox1)
        Me.PayMePanel.Controls.Add(Me.PayMe_SecretKey)
        Me.PayMePanel.Controls.Add(Me.Label51)
        Me.PayMePanel.Controls.Add(Me.PayMeNameText)
        Me.PayMePanel.Controls.Add(Me.PayMe_MerchantID)
        Me.PayMePanel.Controls.Add(Me.Label52)
        Me.PayMePanel.Controls.Add(Me.Label53)
        resources.ApplyResources(Me.PayMePanel, "PayMePanel")
        Me.PayMePanel.Name = "PayMePanel"
        '
        'PayMe_PrintReceipt
        '
        resources.ApplyResources(Me.PayMe_PrintReceipt, "PayMe_PrintReceipt")
        Me.PayMe_PrintReceipt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayMe_PrintReceipt.Name = "PayMe_PrintReceipt"
        Me.PayMe_PrintReceipt.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PayMe_package_code)
        Me.GroupBox1.Controls.Add(Me.Label69)
        Me.GroupBox1.Controls.Add(Me.PayMe_ikpu)
        Me.GroupBox1.Controls.Add(Me.Label68)
        Me.GroupBox1.Controls.Add(Me.PayMe_vat_percent)
        Me.GroupBox1.Controls.Add(Me.Label67)
        Me.GroupBox1.Controls.Add(Me.PayMe_ReceiptTitle)
        Me.GroupBox1.Controls.Add(Me.Label66)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'PayMe_package_code
        '
        Me.PayMe_package_code.AcceptsTab = True
        Me.PayMe_package_code.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMe_package_code, "PayMe_package_code")
        Me.PayMe_package_code.Name = "PayMe_package_code"
        '
        'Label69
        '
        resources.ApplyResources(Me.Label69, "Label69")
        Me.Label69.Name = "Label69"
        '
        'PayMe_ikpu
        '
        Me.PayMe_ikpu.AcceptsTab = True
        Me.PayMe_ikpu.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMe_ikpu, "PayMe_ikpu")
        Me.PayMe_ikpu.Name = "PayMe_ikpu"
        '
        'Label68
        '
        resources.ApplyResources(Me.Label68, "Label68")
        Me.Label68.Name = "Label68"
        '
        'PayMe_vat_percent
        '
        Me.PayMe_vat_percent.AcceptsTab = True
        Me.PayMe_vat_percent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMe_vat_percent, "PayMe_vat_percent")
        Me.PayMe_vat_percent.Name = "PayMe_vat_percent"
        '
        'Label67
        '
        resources.ApplyResources(Me.Label67, "Label67")
        Me.Label67.Name = "Label67"
        '
        'PayMe_ReceiptTitle
        '
        Me.PayMe_ReceiptTitle.AcceptsTab = True
        Me.PayMe_ReceiptTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMe_ReceiptTitle, "PayMe_ReceiptTitle")
        Me.PayMe_ReceiptTitle.Name = "PayMe_ReceiptTitle"
        '
        'Label66
        '
        resources.ApplyResources(Me.Label66, "Label66")
        Me.Label66.Name = "Label66"
        '
        'PayMe_SecretKey
        '
        Me.PayMe_SecretKey.AcceptsTab = True
        Me.PayMe_SecretKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMe_SecretKey, "PayMe_SecretKey")
        Me.PayMe_SecretKey.Name = "PayMe_SecretKey"
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        '
        'PayMeNameText
        '
        Me.PayMeNameText.AcceptsTab = True
        Me.PayMeNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMeNameText, "PayMeNameText")
        Me.PayMeNameText.Name = "PayMeNameText"
        '
        'PayMe_MerchantID
        '
        Me.PayMe_MerchantID.AcceptsTab = True
        Me.PayMe_MerchantID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayMe_MerchantID, "PayMe_MerchantID")
        Me.PayMe_MerchantID.Name = "PayMe_MerchantID"
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        '
        'iPayPanel
        '
        Me.iPayPanel.Controls.Add(Me.iPayFirmName)
        Me.iPayPanel.Controls.Add(Me.Label42)
        Me.iPayPanel.Controls.Add(Me.iPayGatewayKey)
        Me.iPayPanel.Controls.Add(Me.Label41)
        Me.iPayPanel.Controls.Add(Me.iPayIsTest)
        Me.iPayPanel.Controls.Add(Me.iPayMerchantKey)
        Me.iPayPanel.Controls.Add(Me.Label37)
        Me.iPayPanel.Controls.Add(Me.iPayMerchantID)
        Me.iPayPanel.Controls.Add(Me.iPayNameText)
        Me.iPayPanel.Controls.Add(Me.iPayLegalID)
        Me.iPayPanel.Controls.Add(Me.Label38)
        Me.iPayPanel.Controls.Add(Me.Label39)
        Me.iPayPanel.Controls.Add(Me.Label40)
        resources.ApplyResources(Me.iPayPanel, "iPayPanel")
        Me.iPayPanel.Name = "iPayPanel"
        '
        'iPayFirmName
        '
        Me.iPayFirmName.AcceptsTab = True
        Me.iPayFirmName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.iPayFirmName, "iPayFirmName")
        Me.iPayFirmName.Name = "iPayFirmName"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'iPayGatewayKey
        '
        Me.iPayGatewayKey.AcceptsTab = True
        Me.iPayGatewayKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.iPayGatewayKey, "iPayGatewayKey")
        Me.iPayGatewayKey.Name = "iPayGatewayKey"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'iPayIsTest
        '
        resources.ApplyResources(Me.iPayIsTest, "iPayIsTest")
        Me.iPayIsTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iPayIsTest.Name = "iPayIsTest"
        Me.iPayIsTest.UseVisualStyleBackColor = True
        '
        'iPayMerchantKey
        '
        Me.iPayMerchantKey.AcceptsTab = True
        Me.iPayMerchantKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.iPayMerchantKey, "iPayMerchantKey")
        Me.iPayMerchantKey.Name = "iPayMerchantKey"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        '
        'iPayMerchantID
        '
        Me.iPayMerchantID.AcceptsTab = True
        Me.iPayMerchantID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.iPayMerchantID, "iPayMerchantID")
        Me.iPayMerchantID.Name = "iPayMerchantID"
        '
        'iPayNameText
        '
        Me.iPayNameText.AcceptsTab = True
        Me.iPayNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.iPayNameText, "iPayNameText")
        Me.iPayNameText.Name = "iPayNameText"
        '
        'iPayLegalID
        '
        Me.iPayLegalID.AcceptsTab = True
        Me.iPayLegalID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.iPayLegalID, "iPayLegalID")
        Me.iPayLegalID.Name = "iPayLegalID"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'ClickPanel
        '
        Me.ClickPanel.Controls.Add(Me.Click_SecretKey)
        Me.ClickPanel.Controls.Add(Me.Label33)
        Me.ClickPanel.Controls.Add(Me.Click_ServiveID)
        Me.ClickPanel.Controls.Add(Me.ClickNameText)
        Me.ClickPanel.Controls.Add(Me.Click_MerchantID)
        Me.ClickPanel.Controls.Add(Me.Label34)
        Me.ClickPanel.Controls.Add(Me.Label35)
        Me.ClickPanel.Controls.Add(Me.Label36)
        resources.ApplyResources(Me.ClickPanel, "ClickPanel")
        Me.ClickPanel.Name = "ClickPanel"
        '
        'Click_SecretKey
        '
        Me.Click_SecretKey.AcceptsTab = True
        Me.Click_SecretKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Click_SecretKey, "Click_SecretKey")
        Me.Click_SecretKey.Name = "Click_SecretKey"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'Click_ServiveID
        '
        Me.Click_ServiveID.AcceptsTab = True
        Me.Click_ServiveID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Click_ServiveID, "Click_ServiveID")
        Me.Click_ServiveID.Name = "Click_ServiveID"
        '
        'ClickNameText
        '
        Me.ClickNameText.AcceptsTab = True
        Me.ClickNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ClickNameText, "ClickNameText")
        Me.ClickNameText.Name = "ClickNameText"
        '
        'Click_MerchantID
        '
        Me.Click_MerchantID.AcceptsTab = True
        Me.Click_MerchantID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Click_MerchantID, "Click_MerchantID")
        Me.Click_MerchantID.Name = "Click_MerchantID"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'ProdamusPanel
        '
        Me.ProdamusPanel.Controls.Add(Me.ProdamusShopURL)
        Me.ProdamusPanel.Controls.Add(Me.ProdamusNameText)
        Me.ProdamusPanel.Controls.Add(Me.ProdamusShopKey)
        Me.ProdamusPanel.Controls.Add(Me.Label26)
        Me.ProdamusPanel.Controls.Add(Me.Label27)
        Me.ProdamusPanel.Controls.Add(Me.Label28)
        resources.ApplyResources(Me.ProdamusPanel, "ProdamusPanel")
        Me.ProdamusPanel.Name = "ProdamusPanel"
        '
        'ProdamusShopURL
        '
        Me.ProdamusShopURL.AcceptsTab = True
        Me.ProdamusShopURL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ProdamusShopURL, "ProdamusShopURL")
        Me.ProdamusShopURL.Name = "ProdamusShopURL"
        '
        'ProdamusNameText
        '
        Me.ProdamusNameText.AcceptsTab = True
        Me.ProdamusNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ProdamusNameText, "ProdamusNameText")
        Me.ProdamusNameText.Name = "ProdamusNameText"
        '
        'ProdamusShopKey
        '
        Me.ProdamusShopKey.AcceptsTab = True
        Me.ProdamusShopKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ProdamusShopKey, "ProdamusShopKey")
        Me.ProdamusShopKey.Name = "ProdamusShopKey"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'PayPlugPanel
        '
        Me.PayPlugPanel.Controls.Add(Me.PayPlug_Shop)
        Me.PayPlugPanel.Controls.Add(Me.PayPlugNameText)
        Me.PayPlugPanel.Controls.Add(Me.PayPlug_KEY)
        Me.PayPlugPanel.Controls.Add(Me.Label19)
        Me.PayPlugPanel.Controls.Add(Me.Label20)
        Me.PayPlugPanel.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.PayPlugPanel, "PayPlugPanel")
        Me.PayPlugPanel.Name = "PayPlugPanel"
        '
        'PayPlug_Shop
        '
        Me.PayPlug_Shop.AcceptsTab = True
        Me.PayPlug_Shop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayPlug_Shop, "PayPlug_Shop")
        Me.PayPlug_Shop.Name = "PayPlug_Shop"
        '
        'PayPlugNameText
        '
        Me.PayPlugNameText.AcceptsTab = True
        Me.PayPlugNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayPlugNameText, "PayPlugNameText")
        Me.PayPlugNameText.Name = "PayPlugNameText"
        '
        'PayPlug_KEY
        '
        Me.PayPlug_KEY.AcceptsTab = True
        Me.PayPlug_KEY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PayPlug_KEY, "PayPlug_KEY")
        Me.PayPlug_KEY.Name = "PayPlug_KEY"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'SberbankPanel
        '
        Me.SberbankPanel.Controls.Add(Me.Sberbank3DS)
        Me.SberbankPanel.Controls.Add(Me.Sberbank_IsTest)
        Me.SberbankPanel.Controls.Add(Me.SberbankUsername)
        Me.SberbankPanel.Controls.Add(Me.SberbankNameText)
        Me.SberbankPanel.Controls.Add(Me.SberbankPassword)
        Me.SberbankPanel.Controls.Add(Me.Label13)
        Me.SberbankPanel.Controls.Add(Me.Label14)
        Me.SberbankPanel.Controls.Add(Me.Label15)
        resources.ApplyResources(Me.SberbankPanel, "SberbankPanel")
        Me.SberbankPanel.Name = "SberbankPanel"
        '
        'Sberbank3DS
        '
        resources.ApplyResources(Me.Sberbank3DS, "Sberbank3DS")
        Me.Sberbank3DS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Sberbank3DS.Name = "Sberbank3DS"
        Me.Sberbank3DS.UseVisualStyleBackColor = True
        '
        'Sberbank_IsTest
        '
        resources.ApplyResources(Me.Sberbank_IsTest, "Sberbank_IsTest")
        Me.Sberbank_IsTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Sberbank_IsTest.Name = "Sberbank_IsTest"
        Me.Sberbank_IsTest.UseVisualStyleBackColor = True
        '
        'SberbankUsername
        '
        Me.SberbankUsername.AcceptsTab = True
        Me.SberbankUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SberbankUsername, "SberbankUsername")
        Me.SberbankUsername.Name = "SberbankUsername"
        '
        'SberbankNameText
        '
        Me.SberbankNameText.AcceptsTab = True
        Me.SberbankNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SberbankNameText, "SberbankNameText")
        Me.SberbankNameText.Name = "SberbankNameText"
        '
        'SberbankPassword
        '
        Me.SberbankPassword.AcceptsTab = True
        Me.SberbankPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SberbankPassword, "SberbankPassword")
        Me.SberbankPassword.Name = "SberbankPassword"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'VivaWalletPanel
        '
        Me.VivaWalletPanel.Controls.Add(Me.VivaWallet_IsTest)
        Me.VivaWalletPanel.Controls.Add(Me.VivaWallet_SourceCode)
        Me.VivaWalletPanel.Controls.Add(Me.Label32)
        Me.VivaWalletPanel.Controls.Add(Me.VivaWallet_Merchant)
        Me.VivaWalletPanel.Controls.Add(Me.VivaWalletNameText)
        Me.VivaWalletPanel.Controls.Add(Me.VivaWallet_Key)
        Me.VivaWalletPanel.Controls.Add(Me.Label7)
        Me.VivaWalletPanel.Controls.Add(Me.Label8)
        Me.VivaWalletPanel.Controls.Add(Me.Label9)
        resources.ApplyResources(Me.VivaWalletPanel, "VivaWalletPanel")
        Me.VivaWalletPanel.Name = "VivaWalletPanel"
        '
        'VivaWallet_IsTest
        '
        resources.ApplyResources(Me.VivaWallet_IsTest, "VivaWallet_IsTest")
        Me.VivaWallet_IsTest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.VivaWallet_IsTest.Name = "VivaWallet_IsTest"
        Me.VivaWallet_IsTest.UseVisualStyleBackColor = True
        '
        'VivaWallet_SourceCode
        '
        Me.VivaWallet_SourceCode.AcceptsTab = True
        Me.VivaWallet_SourceCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.VivaWallet_SourceCode, "VivaWallet_SourceCode")
        Me.VivaWallet_SourceCode.Name = "VivaWallet_SourceCode"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'VivaWallet_Merchant
        '
        Me.VivaWallet_Merchant.AcceptsTab = True
        Me.VivaWallet_Merchant.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.VivaWallet_Merchant, "VivaWallet_Merchant")
        Me.VivaWallet_Merchant.Name = "VivaWallet_Merchant"
        '
        'VivaWalletNameText
        '
        Me.VivaWalletNameText.AcceptsTab = True
        Me.VivaWalletNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.VivaWalletNameText, "VivaWalletNameText")
        Me.VivaWalletNameText.Name = "VivaWalletNameText"
        '
        'VivaWallet_Key
        '
        Me.VivaWallet_Key.AcceptsTab = True
        Me.VivaWallet_Key.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.VivaWallet_Key, "VivaWallet_Key")
        Me.VivaWallet_Key.Name = "VivaWallet_Key"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'OnpayPanel
        '
        Me.OnpayPanel.Controls.Add(Me.Onpay_Login)
        Me.OnpayPanel.Controls.Add(Me.OnpayNameText)
        Me.OnpayPanel.Controls.Add(Me.Onpay_SecretCode)
        Me.OnpayPanel.Controls.Add(Me.Label1)
        Me.OnpayPanel.Controls.Add(Me.Label2)
        Me.OnpayPanel.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.OnpayPanel, "OnpayPanel")
        Me.OnpayPanel.Name = "OnpayPanel"
        '
        'Onpay_Login
        '
        Me.Onpay_Login.AcceptsTab = True
        Me.Onpay_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Onpay_Login, "Onpay_Login")
        Me.Onpay_Login.Name = "Onpay_Login"
        '
        'OnpayNameText
        '
        Me.OnpayNameText.AcceptsTab = True
        Me.OnpayNameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnpayNameText, "OnpayNameText")
        Me.OnpayNameText.Name = "OnpayNameText"
        '
        'Onpay_SecretCode
        '
        Me.Onpay_SecretCode.AcceptsTab = True
        Me.Onpay_SecretCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Onpay_SecretCode, "Onpay_SecretCode")
        Me.Onpay_SecretCode.Name = "Onpay_SecretCode"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'PayeerPanel
        '
        Me.PayeerPanel.Controls.Add(Me.PayeerShopID)
        Me.PayeerPanel.Controls.Add(Me.PayeerNameText)
        Me.PayeerPanel.Controls.Add(Me.PayeerShopKey)
        Me.PayeerPanel.Controls.Add(Me.Label6)
        Me.PayeerPanel.Controls.Add(Me.Label3)
        Me.PayeerPanel.Controls.Add(Me.Label5)
        resources.ApplyResources(Me.PayeerPanel, "PayeerPanel")
        Me.PayeerPanel.Name = "PayeerPanel"
        '
        'CheckButton
        '
        resources.ApplyResources(Me.CheckButton, "CheckButton")
        Me.CheckButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckButton.Image = My.Resources.Resources.checkedbox2
        Me.CheckButton.Name = "CheckButton"
        Me.CheckButton.UseVisualStyleBackColor = True
        '
        'AddPayment
        '
        Me.AcceptButton = Me.OkButtonMain
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.CheckButton)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddPayment"
        Me.MainPanel.ResumeLayout(False)
        Me.InitPROPanel.ResumeLayout(False)
        Me.InitPROPanel.PerformLayout()
        Me.ModulKassaPanel.ResumeLayout(False)
        Me.ModulKassaPanel.PerformLayout()
        Me.AlphabankPanel.ResumeLayout(False)
        Me.AlphabankPanel.PerformLayout()
        Me.OzonPanel.ResumeLayout(False)
        Me.OzonPanel.PerformLayout()
        Me.YaKassaPanel.ResumeLayout(False)
        Me.YaKassaPanel.PerformLayout()
        Me.Privat24Panel.ResumeLayout(False)
        Me.Privat24Panel.PerformLayout()
        Me.BusinessPanel.ResumeLayout(False)
        Me.BusinessPanel.PerformLayout()
        Me.CryptoCloudPanel.ResumeLayout(False)
        Me.CryptoCloudPanel.PerformLayout()
        Me.SelfWorkPanel.ResumeLayout(False)
        Me.SelfWorkPanel.PerformLayout()
        Me.GreeceGovPanel.ResumeLayout(False)
        Me.GreeceGovPanel.PerformLayout()
        Me.TinkoffPanel.ResumeLayout(False)
        Me.TinkoffPanel.PerformLayout()
        Me.KITterminalFApanel.ResumeLayout(False)
        Me.KITterminalFApanel.PerformLayout()
        Me.KITterminalFAportPanel.ResumeLayout(False)
        Me.KITterminalFAportPanel.PerformLayout()
        Me.RobokassaPanel.ResumeLayout(False)
        Me.RobokassaPanel.PerformLayout()
        Me.PayKeeperPanel.ResumeLayout(False)
        Me.PayKeeperPanel.PerformLayout()
        Me.PayAnyWayPanel.ResumeLayout(False)
        Me.PayAnyWayPanel.PerformLayout()
        Me.PSBpanel.ResumeLayout(False)
        Me.PSBpanel.PerformLayout()
        Me.RNKBPanel.ResumeLayout(False)
        Me.RNKBPanel.PerformLayout()
        Me.KaspiPanel.ResumeLayout(False)
        Me.KaspiPanel.PerformLayout()
        Me.KITonlinePanel.ResumeLayout(False)
        Me.KITonlinePanel.PerformLayout()
        Me.ModulbankPanel.ResumeLayout(False)
        Me.ModulbankPanel.PerformLayout()
        Me.PayHUBPanel.ResumeLayout(False)
        Me.PayHUBPanel.PerformLayout()
        Me.PayMePanel.ResumeLayout(False)
        Me.PayMePanel.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.iPayPanel.ResumeLayout(False)
        Me.iPayPanel.PerformLayout()
        Me.ClickPanel.ResumeLayout(False)
        Me.ClickPanel.PerformLayout()
        Me.ProdamusPanel.ResumeLayout(False)
        Me.ProdamusPanel.PerformLayout()
        Me.PayPlugPanel.ResumeLayout(False)
        Me.PayPlugPanel.PerformLayout()
        Me.SberbankPanel.ResumeLayout(False)
        Me.SberbankPanel.PerformLayout()
        Me.VivaWalletPanel.ResumeLayout(False)
        Me.VivaWalletPanel.PerformLayout()
        Me.OnpayPanel.ResumeLayout(False)
        Me.OnpayPanel.PerformLayout()
        Me.PayeerPanel.ResumeLayout(False)
        Me.PayeerPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
