' Declares the controls and shared state of a Windows Forms payment-settings form, as one part of
' a partial class. The controls are grouped by payment or fiscal provider, mostly as a Panel of
' text boxes, combo boxes, check boxes and caption labels. Every control field is Friend
' WithEvents, so handler methods marked with Handles clauses can bind to their events, and any
' code in the same assembly can read or set the entered values. After the controls come the
' currently selected payment type, the lists of payment types and tariff or group ids for each
' integration, and a flag for when the form is closing.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddPayment
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Typed as IContainer, which the Windows Forms designer uses to hold non-control components;
    ''' it is Nothing until something assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' The Modulbank inputs are a display name and a merchant ID, each with its own caption label.
    ''' </summary>
    Friend WithEvents ModulbankNameText As TextBox
    Friend WithEvents Modulbank_MerchantID As TextBox
    Friend WithEvents Label64 As Label
    Friend WithEvents Label65 As Label
    ''' <summary>
    ''' The PayMe inputs are a print-receipt check box and text boxes for receipt title, VAT
    ''' percent, package code and ikpu, all declared next to GroupBox1.
    ''' </summary>
    Friend WithEvents PayMe_PrintReceipt As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents PayMe_ReceiptTitle As TextBox
    Friend WithEvents Label66 As Label
    Friend WithEvents PayMe_vat_percent As TextBox
    Friend WithEvents Label67 As Label
    Friend WithEvents PayMe_package_code As TextBox
    Friend WithEvents Label69 As Label
    Friend WithEvents PayMe_ikpu As TextBox
    Friend WithEvents Label68 As Label
    ''' <summary>
    ''' The KITonline inputs sit on one panel: SNO and VAT combo boxes, INN, login, password,
    ''' company ID and a display name, plus a button for choosing payment systems.
    ''' </summary>
    Friend WithEvents KITonlinePanel As Panel
    Friend WithEvents KITonline_SNO As ComboBox
    Friend WithEvents Label70 As Label
    Friend WithEvents KITonline_VAT As ComboBox
    Friend WithEvents Label71 As Label
    Friend WithEvents KITonline_INN As TextBox
    Friend WithEvents Label72 As Label
    Friend WithEvents KITonlinePassword As TextBox
    Friend WithEvents Label74 As Label
    Friend WithEvents KITonlinepaymentSystemsBTN As Button
    Friend WithEvents KITonlineUserLogin As TextBox
    Friend WithEvents Label75 As Label
    Friend WithEvents KITonlineCompanyID As TextBox
    Friend WithEvents Label76 As Label
    Friend WithEvents KITonlineNameText As TextBox
    Friend WithEvents Label77 As Label
    ''' <summary>
    ''' The Kaspi panel holds a BIN and a name, plus a button whose name ties it to tariffs and
    ''' groups; compare KaspiTariffsAndGroups below.
    ''' </summary>
    Friend WithEvents KaspiPanel As Panel
    Friend WithEvents KaspiTariffsGroupsBTN As Button
    Friend WithEvents KaspiBIN As TextBox
    Friend WithEvents KaspiName As TextBox
    Friend WithEvents Label73 As Label
    Friend WithEvents Label79 As Label
    ''' <summary>
    ''' This one label is not tied to any single provider by name, unlike the numbered caption
    ''' labels around it.
    ''' </summary>
    Friend WithEvents InfoLabel As Label
    ''' <summary>
    ''' The RNKB panel mirrors the Kaspi panel: an INN, a name and a generic Button1; compare
    ''' RNKBTariffsAndGroups below.
    ''' </summary>
    Friend WithEvents RNKBPanel As Panel
    Friend WithEvents Label78 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents RNKB_INN As TextBox
    Friend WithEvents RNKB_Name As TextBox
    Friend WithEvents Label80 As Label
    Friend WithEvents Label81 As Label
    ''' <summary>
    ''' The PSB panel holds merchant name and ID, terminal ID, two key fields, a display name and a
    ''' test-mode check box.
    ''' </summary>
    Friend WithEvents PSBpanel As Panel
    Friend WithEvents PSBMerchantName As TextBox
    Friend WithEvents PSBMerchantNamelbl As Label
    Friend WithEvents PSBKey2 As TextBox
    Friend WithEvents Label83 As Label
    ''' <summary>
    ''' Several groups (PSB, Alphabank, PayAnyWay, GreeceGov, ModulKassa) each have their own isTest
    ''' check box, so test mode is set per provider.
    ''' </summary>
    Friend WithEvents PSB_isTest As CheckBox
    Friend WithEvents PSBKey1 As TextBox
    Friend WithEvents Label84 As Label
    Friend WithEvents PSBMerchantID As TextBox
    Friend WithEvents PSBNameText As TextBox
    Friend WithEvents PSBTerminalID As TextBox
    Friend WithEvents Label85 As Label
    Friend WithEvents Label86 As Label
    Friend WithEvents Label87 As Label
    Friend WithEvents AlphabankPanel As Panel
    Friend WithEvents Alphabank_isTest As CheckBox
    Friend WithEvents AlphabankMerchant As TextBox
    Friend WithEvents AlphabankNameText As TextBox
    Friend WithEvents AlphabankPassword As TextBox
    Friend WithEvents Label90 As Label
    Friend WithEvents Label91 As Label
    Friend WithEvents Label92 As Label
    Friend WithEvents PayAnyWayPanel As Panel
    Friend WithEvents PayAnyWay_isTest As CheckBox
    Friend WithEvents PayAnyWay_MNT_ID As TextBox
    Friend WithEvents PayAnyWayNameText As TextBox
    Friend WithEvents Label82 As Label
    Friend WithEvents Label89 As Label
    Friend WithEvents PayAnyWay_VerificationCode As TextBox
    Friend WithEvents Label88 As Label
    Friend WithEvents PayKeeperPanel As Panel
    Friend WithEvents PayKeeper_VerificationCode As TextBox
    Friend WithEvents Label93 As Label
    Friend WithEvents PayKeeper_Merchant_ID As TextBox
    Friend WithEvents PayKeeperNameText As TextBox
    Friend WithEvents Label94 As Label
    Friend WithEvents Label95 As Label
    Friend WithEvents TinkoffService As TextBox
    Friend WithEvents Label96 As Label
    Friend WithEvents ROBOKASSA_Service As TextBox
    Friend WithEvents Label97 As Label
    ''' <summary>
    ''' KITterminalFA offers two connection modes. KITfaConnectionCOM pairs with the COM-port combo
    ''' box, and KITfaConnectionTCPIP pairs with the IP and port text boxes. Radio buttons in the
    ''' same container clear each other when checked.
    ''' </summary>
    Friend WithEvents KITterminalFApanel As Panel
    Friend WithEvents KITfaConnectionCOM As RadioButton
    Friend WithEvents KITterminalFAcomPort As ComboBox
    Friend WithEvents Label99 As Label
    Friend WithEvents KITterminalPort As TextBox
    Friend WithEvents Label101 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents KITterminalIP As TextBox
    Friend WithEvents Label102 As Label
    Friend WithEvents Label103 As Label
    Friend WithEvents KITterminalFANameText As TextBox
    Friend WithEvents Label104 As Label
    Friend WithEvents KITfaConnectionTCPIP As RadioButton
    ''' <summary>
    ''' The second panel for the KITterminalFA group; its name ties it to the port inputs.
    ''' </summary>
    Friend WithEvents KITterminalFAportPanel As Panel
    ''' <summary>
    ''' The YaKassa inputs are a pay type and a VAT combo box. Unlike most groups, they have no
    ''' panel of their own.
    ''' </summary>
    Friend WithEvents YaKassaPayType As ComboBox
    Friend WithEvents Label98 As Label
    Friend WithEvents YaKassaVAT As ComboBox
    Friend WithEvents Label100 As Label
    Friend WithEvents KITterminalFAprovider As TextBox
    Friend WithEvents Label105 As Label
    Friend WithEvents KITterminalFAtovar As TextBox
    Friend WithEvents Label107 As Label
    Friend WithEvents KITterminalFAvat As ComboBox
    Friend WithEvents Label106 As Label
    Friend WithEvents KITterminalFApayType As ComboBox
    Friend WithEvents Label108 As Label
    ''' <summary>
    ''' The GreeceGov panel holds user ID and password, VAT number and value, radio VAT and radio
    ''' VAT category, series, payment comment and test mode.
    ''' </summary>
    Friend WithEvents GreeceGovPanel As Panel
    Friend WithEvents Label111 As Label
    Friend WithEvents GreeceGovVatValue As TextBox
    Friend WithEvents GreeceGovNameText As TextBox
    Friend WithEvents GreeceGovVatNumber As TextBox
    Friend WithEvents Label114 As Label
    Friend WithEvents Label115 As Label
    Friend WithEvents GreeceGovRadioVat As TextBox
    Friend WithEvents Label113 As Label
    Friend WithEvents GreeceGovSeria As TextBox
    Friend WithEvents Label116 As Label
    Friend WithEvents GreeceGovPymentComment As TextBox
    Friend WithEvents Label117 As Label
    Friend WithEvents Label118 As Label
    Friend WithEvents Label119 As Label
    Friend WithEvents GreeceGov_IsTest As CheckBox
    Friend WithEvents GreeceGovUserPass As TextBox
    Friend WithEvents Label110 As Label
    Friend WithEvents GreeceGovUserID As TextBox
    Friend WithEvents Label109 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents ROBOKASSA_Nomenclature As TextBox
    Friend WithEvents Label112 As Label
    Friend WithEvents GreeceGovRadioVatCategory As TextBox
    Friend WithEvents Label120 As Label
    Friend WithEvents SelfWorkPanel As Panel
    Friend WithEvents SelfWorkServiceName As TextBox
    Friend WithEvents Label121 As Label
    Friend WithEvents SelfWorkSecretCode As TextBox
    Friend WithEvents SelfWorkNameText As TextBox
    Friend WithEvents Label122 As Label
    Friend WithEvents Label123 As Label
    Friend WithEvents CryptoCloudPanel As Panel
    Friend WithEvents CryptoCloudShopID As TextBox
    Friend WithEvents CryptoCloudNameText As TextBox
    Friend WithEvents CryptoCloudAPIkey As TextBox
    Friend WithEvents Label124 As Label
    Friend WithEvents Label125 As Label
    Friend WithEvents Label126 As Label
    Friend WithEvents CryptoCloudSecretKey As TextBox
    Friend WithEvents Label127 As Label
    Friend WithEvents KITterminalFAcashier As TextBox
    Friend WithEvents Label128 As Label
    ''' <summary>
    ''' The BusinessRU inputs are a use-NDS check box and an NDS text box.
    ''' </summary>
    Friend WithEvents BusinessRUuseNDS As CheckBox
    Friend WithEvents BusinessRU_NDS As TextBox
    Friend WithEvents Privat24Panel As Panel
    Friend WithEvents Privat24_NameText As TextBox
    Friend WithEvents Label129 As Label
    Friend WithEvents Privat24_ServiceName As TextBox
    Friend WithEvents Label130 As Label
    Friend WithEvents Privat24_ServiceID As TextBox
    Friend WithEvents Label131 As Label
    Friend WithEvents Privat24_CompanyID As TextBox
    Friend WithEvents Label132 As Label
    Friend WithEvents Privat24_Token As TextBox
    Friend WithEvents Label133 As Label
    ''' <summary>
    ''' The Ozon panel holds access, secret and notification-secret keys plus a display name. Its
    ''' key captions are named labels (SecretKeyLBL, AccessKeyLBL) instead of numbered ones.
    ''' </summary>
    Friend WithEvents OzonPanel As Panel
    Friend WithEvents OzonNotificationSecretKey As TextBox
    Friend WithEvents Label134 As Label
    Friend WithEvents OzonAccessKey As TextBox
    Friend WithEvents OzonNameText As TextBox
    Friend WithEvents OzonSecretKey As TextBox
    Friend WithEvents Label135 As Label
    Friend WithEvents SecretKeyLBL As Label
    Friend WithEvents AccessKeyLBL As Label
    ''' <summary>
    ''' The ModulKassa panel holds login, password, retail-point UUID, a VAT combo box, test mode
    ''' and a button.
    ''' </summary>
    Friend WithEvents ModulKassaPanel As Panel
    Friend WithEvents ModulKassa_Login As TextBox
    Friend WithEvents Label139 As Label
    Friend WithEvents ModulKassa_RetailPointUUID As TextBox
    Friend WithEvents Label136 As Label
    Friend WithEvents ModulKassaNameText As TextBox
    Friend WithEvents ModulKassa_Pass As TextBox
    Friend WithEvents Label137 As Label
    Friend WithEvents Label138 As Label
    Friend WithEvents ModulKassa_isTest As CheckBox
    Friend WithEvents Button4 As Button
    Friend WithEvents ModulKassa_VAT As ComboBox
    Friend WithEvents Label140 As Label
    ''' <summary>
    ''' Declared with Dim at class level, this field is Private. It starts at the enum's zero value
    ''' until assigned.
    ''' </summary>
    Dim CurPaymentType As Settings.PaymentTypeID
    ''' <summary>
    ''' There is one list per integration: BusinessRU, InitPRO, KITonline, KITterminalFA, GreeceGov
    ''' fiscalize and ModulKassa. Each list holds PaymentTypeID values. None is created here, so
    ''' each stays Nothing until assigned, and reading it before then fails.
    ''' </summary>
    Friend BusinessRUpaymentSystems As List(Of Settings.PaymentTypeID)
    Friend InitPROpaymentSystems As List(Of Settings.PaymentTypeID)
    Friend KITonlinePaymentSystems As List(Of Settings.PaymentTypeID)
    Friend KITterminalFAPaymentSystems As List(Of Settings.PaymentTypeID)
    Friend GreeceGovFiscalizePaymentSystems As List(Of Settings.PaymentTypeID)
    Friend ModulKassaPaymentSystems As List(Of Settings.PaymentTypeID)
    ''' <summary>
    ''' These lists hold Long ids for Kaspi and RNKB tariffs and groups. Like the lists above, they
    ''' stay Nothing until assigned.
    ''' </summary>
    Friend KaspiTariffsAndGroups As List(Of Long)
    Friend RNKBTariffsAndGroups As List(Of Long)
    ''' <summary>
    ''' This field is Public, so code outside the assembly can also set it. It starts as False.
    ''' </summary>
    Public NowClosing As Boolean

End Class
