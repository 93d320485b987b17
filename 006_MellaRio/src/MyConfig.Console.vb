Namespace ZentaLia
''' <summary>
''' The settings window under the name the linked 003 windows (Speed, BrowseTec) open it by: in
''' the console that window is MyConfig_new. Its settings pages are all in TabControl1, so the
''' server window's inner tab controls (TabControl3, TabControl4) name that same control.
''' </summary>
Friend Class MyConfig
    Inherits Global.MellaRio.MyConfig_new

    Friend ReadOnly Property TabControl3 As TabControl
        Get
            Return TabControl1
        End Get
    End Property

    Friend ReadOnly Property TabControl4 As TabControl
        Get
            Return TabControl1
        End Get
    End Property
End Class
End Namespace
