Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

End Class
End Namespace
