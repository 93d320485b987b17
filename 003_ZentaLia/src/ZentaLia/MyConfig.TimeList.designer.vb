Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

    Public WithEvents TimeList As System.Windows.Forms.ListView
End Class
End Namespace
