Namespace ZentaLia
''' <summary>
''' The money settings window of the configuration (MyConfig's Button25). Its caller only shows it
''' and reads nothing back.
''' </summary>
Friend Class MoneyConfig

    Sub New()
        Call SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

End Class
End Namespace
