Namespace ZentaLia
''' <summary>
''' The headless core (App.exe /svc): creating it starts the server in service mode. It shows no
''' window, so it runs where there is no display; the background threads it starts keep the
''' process running after Program.Main returns.
''' </summary>
Friend Class SplashForm
    Friend Sub New()
        StartCore(True)
    End Sub
End Class
End Namespace
