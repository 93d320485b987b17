Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' The manager of the program's own resources (Resources.resx).
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("MellaRio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AgentMail() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AgentMail", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Agent_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Agent_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AlifBank16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AlifBank16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Citypay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Citypay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Combine() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Combine", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CryptoCloud() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CryptoCloud", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DC", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EasyPay_am() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EasyPay_am", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Explode() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Explode", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Filter_disabled() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Filter_disabled", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FreeRADIUS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FreeRADIUS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GlobalMoney() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GlobalMoney", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Gorod74() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Gorod74", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GreecGov() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GreecGov", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GreecGov1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GreecGov1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HaznaBank28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HaznaBank28", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IPTVPORTAL3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("IPTVPORTAL3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ionic_Zip() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Ionic_Zip", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property LiqPay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LiqPay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LiqPay1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LiqPay1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LugaPay2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LugaPay2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ManyPeoples() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ManyPeoples", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Megafon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Megafon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MessagingToolkit_QRCode() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("MessagingToolkit_QRCode", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property Microimpuls() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Microimpuls", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Microsoft_Extensions_Logging_Abstractions() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Microsoft_Extensions_Logging_Abstractions", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property ModulBank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ModulBank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ModulKassa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ModulKassa", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MyIco_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MyIco_2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MySqlConnector() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("MySqlConnector", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property NOservices_1086() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NOservices_1086", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewICON() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("NewICON", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Newtonsoft_Json() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Newtonsoft_Json", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property NoWay16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NoWay16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ObjectListView() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ObjectListView", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property PayAnyway() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PayAnyway", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PayBerry() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PayBerry", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PayKeeper() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PayKeeper", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ROBO_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ROBO_32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RemovedClient2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RemovedClient2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sweet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sweet", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property System_Buffers() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Buffers", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_CodeDom() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_CodeDom", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Diagnostics_DiagnosticSource() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Diagnostics_DiagnosticSource", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Memory() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Memory", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Numerics_Vectors() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Numerics_Vectors", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Runtime_CompilerServices_Unsafe() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Runtime_CompilerServices_Unsafe", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Security_Permissions() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Security_Permissions", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Text_Encoding_CodePages() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Text_Encoding_CodePages", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property System_Threading_Tasks_Extensions() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_Threading_Tasks_Extensions", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property UzumBank32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UzumBank32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _24h() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_24h", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _2click() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_2click", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ai_small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ai_small", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property alphabank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("alphabank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property apache() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("apache", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property archiver_back() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("archiver_back", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property archiver_f() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("archiver_f", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_up", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property badmark() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("badmark", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bank_7280() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bank_7280", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property box_1659() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("box_1659", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property buisness_ru() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("buisness_ru", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calendar_8277() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_8277", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calendar_left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_left", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calendar_view_day_1447() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_view_day_1447", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancel_9763() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancel_9763", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancel_9763_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cancel_9763_blue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property card() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("card", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cash_register_4445() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cash_register_4445", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property chat() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("chat", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property chatra_io() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("chatra_io", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property checkedbox() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("checkedbox", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property checkedbox2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("checkedbox2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property circle_chqck() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("circle_chqck", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property circle_uncheck() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("circle_uncheck", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property city_pay_com_ua() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("city_pay_com_ua", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property citypaySU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("citypaySU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ckassa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ckassa", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clear_left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clear_left", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property click() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("click", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clipboard__pencil() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clipboard__pencil", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clock4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clock4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clock4_money2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clock4_money2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clock_play() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clock_play", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clock_stop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clock_stop", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property coins_7825() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("coins_7825", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property color_wheel_1494() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("color_wheel_1494", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property combination() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("combination", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property configure1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("configure1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property configure_5049() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("configure_5049", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property configure_toolbars_9722() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("configure_toolbars_9722", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property copy_3678() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy_3678", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property counter_count_7917() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("counter_count_7917", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property currency_dollarred() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("currency_dollarred", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property danger2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("danger2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property database_error_1798() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("database_error_1798", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property db() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("db", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property db_update_5058() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("db_update_5058", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property diagram_8395() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("diagram_8395", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property donate_stream() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("donate_stream", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property down2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("down2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property earth() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("earth", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property earth1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("earth1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property easypay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("easypay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_save_4730() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_save_4730", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit9", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_add", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_add_12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_add_12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_remove() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_remove", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property editpaste() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("editpaste", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property editpaste_fio() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("editpaste_fio", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property email_8859() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("email_8859", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property email_8859_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("email_8859_2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property email_error_9853() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("email_error_9853", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property emblem_link() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("emblem_link", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property emblem_money() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("emblem_money", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property emoticon_smile_9874() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("emoticon_smile_9874", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property emoticon_smile_9874_bad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("emoticon_smile_9874_bad", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eng_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eng_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eskhatabank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eskhatabank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property excel_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eye_6511_no() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eye_6511_no", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property family() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("family", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property faq_() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("faq_", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property favicon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("favicon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property favicon1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("favicon1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fc_sistema_com() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fc_sistema_com", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property file_temporary_8348() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("file_temporary_8348", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property flag_exclamation_2871() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("flag_exclamation_2871", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gnome_session_reboot_1372() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gnome_session_reboot_1372", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gnome_settings_default_applications_3019() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gnome_settings_default_applications_3019", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gnome_settings_default_applications_8035() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gnome_settings_default_applications_8035", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gnome_window_manager_8156() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gnome_window_manager_8156", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property good_mark_3198() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("good_mark_3198", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gosbank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gosbank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property greek_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("greek_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gtk_stop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gtk_stop", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property h24nonstop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("h24nonstop", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hardware_4252() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hardware_4252", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hay_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hay_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property haypost() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("haypost", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hourglass_3764() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hourglass_3764", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property house_9552() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("house_9552", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ico_comepay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ico_comepay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icon_ipinfo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icon_ipinfo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property id() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("id", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property idram() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("idram", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property in_out() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("in_out", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property information() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("information", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property initpro() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("initpro", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ipay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ipay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kalarm_8886() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kalarm_8886", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kalarm_disabled_7508() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kalarm_disabled_7508", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kaski() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kaski", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kass_code() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kass_code", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kassa24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kassa24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kaz_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kaz_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kaz_s2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kaz_s2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kbackgammon_engine() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kbackgammon_engine", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property keys() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("keys", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kit_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kit_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kpackage_2009() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("kpackage_2009", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property krasplat_new() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("krasplat_new", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property line_chart_4677() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("line_chart_4677", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lock_small_gold() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lock_small_gold", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property log_8363() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("log_8363", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property magnify_2891() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("magnify_2891", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mail_delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mail_delete", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mail_forward() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mail_forward", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property megaphone_9308() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("megaphone_9308", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property megogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("megogo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("message", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property message_edit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("message_edit", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mobidram_mts_am() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mobidram_mts_am", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mobile_1404() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mobile_1404", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property modem1_2801() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("modem1_2801", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property modem_6164_alert() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("modem_6164_alert", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property money_3466() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("money_3466", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property money_3641() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("money_3641", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property money__arrow_2928() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("money__arrow_2928", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property money_minus_5076() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("money_minus_5076", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property moovi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("moovi", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property navigatorBW() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("navigatorBW", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property network_local() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("network_local", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property network_wired_6046() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("network_wired_6046", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property network_workgroup_5391() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("network_workgroup_5391", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property no_chat() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("no_chat", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property no_telegram() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("no_telegram", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property no_tickets() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("no_tickets", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property notequal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("notequal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ofdata() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ofdata", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property omegatv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("omegatv", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property onpay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("onpay", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property osmp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("osmp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property osmp_qiwi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("osmp_qiwi", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ozon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ozon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property password_2986() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("password_2986", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property payeer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("payeer", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property payme() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("payme", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property payplug() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("payplug", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property payvand() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("payvand", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property people_6109_small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("people_6109_small", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property personal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("personal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property play_ltr() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("play_ltr", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property plugin_6249() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("plugin_6249", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property preferences_contact_list_7607() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("preferences_contact_list_7607", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property printer_4179() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("printer_4179", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property privat24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("privat24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property prodamus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("prodamus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property promisepaybut64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("promisepaybut64", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property prosto_tv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("prosto_tv", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property psb() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("psb", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property qiwi1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("qiwi1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property r083() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("r083", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property r1423319895_ticket() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("r1423319895_ticket", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property r1423752943_balance_unbalance() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("r1423752943_balance_unbalance", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property r_interface() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("r_interface", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("refresh_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property repair_3268() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("repair_3268", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property report_2155() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("report_2155", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property report_magnify_6302() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("report_magnify_6302", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property report_user_1167() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("report_user_1167", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property report_word_3049() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("report_word_3049", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property resend() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resend", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property resultset_next_5107_bw2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("resultset_next_5107_bw2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rnkb_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rnkb_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rom_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rom_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rus_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rus_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property save_labled_error() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_labled_error", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sberbank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sberbank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sberbank_osmp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sberbank_osmp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property script_code_red_4495() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("script_code_red_4495", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property selfwork() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selfwork", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property server_connect_5852() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("server_connect_5852", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property services_1086() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("services_1086", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property skat_dpi() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("skat_dpi", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property smiley_mad_3670() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("smiley_mad_3670", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property smiley_mad_3670_bad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("smiley_mad_3670_bad", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property smotreshka_tv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("smotreshka_tv", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sort_incr_7117() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sort_incr_7117", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property spd3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("spd3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property spdbut64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("spdbut64", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_calc_accept() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_calc_accept", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_calc_cancel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_calc_cancel", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_chart_toggle_legend_1943() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_chart_toggle_legend_1943", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_disconnect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_disconnect", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_format_percent_8594() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_format_percent_8594", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_group_cells_9150() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_group_cells_9150", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property stock_navigator_insert_as_link_3582() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_navigator_insert_as_link_3582", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property storage_bad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("storage_bad", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property system_help_2101() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("system_help_2101", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tag_red_2596() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tag_red_2596", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property te() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("te", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telcell() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("telcell", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property telnet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("telnet", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property templates_7276() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templates_7276", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property text_list_numbers() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("text_list_numbers", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumb_up_5921() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("thumb_up_5921", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ti() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ti", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tick_7632() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tick_7632", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property time_add_1607() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("time_add_1607", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tinkoff() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tinkoff", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tjk_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tjk_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property to_do_list_checked1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("to_do_list_checked1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property top_8130() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("top_8130", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trigger_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trigger_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property trinity() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("trinity", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tv_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tv_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tvime() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tvime", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property txt_9281() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("txt_9281", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property txt_ext2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("txt_ext2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ukr_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ukr_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property unknown_9561() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("unknown_9561", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property userside() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("userside", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property userside_ico() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("userside_ico", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property uz_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("uz_s", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property uz_s2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("uz_s2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property uzpaynet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("uzpaynet", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property vivawellet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("vivawellet", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property wallet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wallet", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warning_1725() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("warning_1725", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property wink() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wink", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property wizard1_5502() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wizard1_5502", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Series2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Series2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Series3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Series3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property shopping_basketyellow_4830() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("shopping_basketyellow_4830", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property shopping_basketyellow_4830_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("shopping_basketyellow_4830_2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_9", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property print_printer1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("print_printer1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property restore() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("restore", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calendar_month_left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_month_left", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property top() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("top", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property top2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("top2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property top3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("top3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property top4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("top4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property remove_cur2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("remove_cur2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property info_64_7906() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("info_64_7906", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Font16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Font16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Color16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Color16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property text_editor_3991() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("text_editor_3991", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property coins_back1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("coins_back1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property r16_circle_red_1329() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("r16_circle_red_1329", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property r16_circle_green_1329() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("r16_circle_green_1329", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property comment_4875() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("comment_4875", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property com_microsoft_office_outlook() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("com_microsoft_office_outlook", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property comment_rect_9217() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("comment_rect_9217", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property date_small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("date_small", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dot_net_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dot_net_32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property error_5680() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("error_5680", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_page_white_2775() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_page_white_2775", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property page_copy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("page_copy", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property undock_64_9367() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("undock_64_9367", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property move_task_down_8021() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("move_task_down_8021", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tick_circle_frame_9744() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tick_circle_frame_9744", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tick_circle_frame_9744_4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tick_circle_frame_9744_4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
