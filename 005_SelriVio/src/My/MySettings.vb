Option Strict On
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Base address of the licence server; check_lic.php and buy/ are asked under it.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://validate.vendor.example/")>
        Public ReadOnly Property LicenseServer() As String
            Get
                Return CType(Me("LicenseServer"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.SelriVio.My.MySettings
            Get
                Return Global.SelriVio.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
