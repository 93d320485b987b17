Namespace ZentaLia
''' <summary>
''' The SMS settings window opened from the groups window (ToolStripButton39) on its own thread.
''' Its caller only shows it and reads nothing back.
''' </summary>
Friend Class SMSConfig

    Sub New()
        Call SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

End Class
End Namespace
