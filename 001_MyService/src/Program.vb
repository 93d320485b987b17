Module Program

    ''' <summary>
    ''' Runs the watchdog as a service (mono-service, or the service manager), or with /console in the foreground.
    ''' </summary>
    Sub Main(ByVal args As String())
        If Array.IndexOf(args, "/console") >= 0 Then
            Dim Service As New Timer2
            Service.Main()
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Else
            System.ServiceProcess.ServiceBase.Run(New Timer2)
        End If
    End Sub

End Module
