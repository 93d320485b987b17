Partial Class MyConfig_new
    Inherits System.Windows.Forms.Form

End Class
