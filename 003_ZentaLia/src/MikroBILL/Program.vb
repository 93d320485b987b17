Namespace ZentaLia
Module Program
    <STAThread>
    Sub Main(args As String())
        ' Without /svc the console starts: the application framework opens the start form Init.
        If Not Array.Exists(args, Function(a) a.ToLower = "/svc") Then
            My.Application.Run(args)
            Exit Sub
        End If
        Try
            ' Any exception from creating the splash form is only logged, and Main then returns.
            Dim FRM As New SplashForm
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
End Namespace
