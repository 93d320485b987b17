Namespace ZentaLia
Module Program
    <STAThread>
    Sub Main(args As String())
        Try
            ' Any exception from creating the splash form is only logged, and Main then returns.
            Dim FRM As New SplashForm
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
End Namespace
