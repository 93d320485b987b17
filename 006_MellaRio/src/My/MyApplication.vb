' Supplies dependency assemblies from byte images stored in the project resources whenever the
' runtime cannot find them on disk, and runs start-up setup before the first window. The
' WithEvents field ties DomainCheck to the current domain's AssemblyResolve event, so every failed
' load in the domain passes through it.
Imports System.Reflection


Namespace My
    Partial Friend Class MyApplication

        ''' <summary>
        ''' The field is set when the application object is built, so the resolve handler is
        ''' attached before Startup runs and before any form loads these assemblies.
        ''' </summary>
        Private WithEvents Domain As AppDomain = AppDomain.CurrentDomain

        ''' <summary>
        ''' Fills the message table, creates the settings and takes the screen's scale (DPI_Scale, by
        ''' which the payments window sizes its filter buttons) before the first window is created.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            InitStrings()
            CreateParams()
            GetDPIscale()
        End Sub
        ''' <summary>
        ''' Each test is a substring match on the full requested name, and the first match wins. For
        ''' example, "Newtonsoft.Json, Version=…, Culture=neutral" fails every earlier test and gets
        ''' the Newtonsoft_Json image, loaded straight from its raw bytes.
        ''' </summary>
        Private Function DomainCheck(sender As Object, e As ResolveEventArgs) As [Assembly] Handles Domain.AssemblyResolve
            Try
                If e.Name.Contains("MySqlConnector") Then Return [Assembly].Load(My.Resources.MySqlConnector)
                If e.Name.Contains("System.Diagnostics.DiagnosticSource") Then Return [Assembly].Load(My.Resources.System_Diagnostics_DiagnosticSource)
                If e.Name.Contains("System.Buffers") Then Return [Assembly].Load(My.Resources.System_Buffers)
                If e.Name.Contains("System.Memory") Then Return [Assembly].Load(My.Resources.System_Memory)
                If e.Name.Contains("System.Numerics.Vectors") Then Return [Assembly].Load(My.Resources.System_Numerics_Vectors)
                If e.Name.Contains("System.Threading.Tasks.Extensions") Then Return [Assembly].Load(My.Resources.System_Threading_Tasks_Extensions)
                If e.Name.Contains("System.Runtime.CompilerServices.Unsafe") Then Return [Assembly].Load(My.Resources.System_Runtime_CompilerServices_Unsafe)
                If e.Name.Contains("Microsoft.Extensions.Logging.Abstractions") Then Return [Assembly].Load(My.Resources.Microsoft_Extensions_Logging_Abstractions)

                ' These shorter patterns match anywhere in the name, so any name containing
                ' "Ionic." is served the single Ionic_Zip image.
                If e.Name.Contains("Ionic.") Then Return [Assembly].Load(My.Resources.Ionic_Zip)
                If e.Name.Contains("CodeDom.") Then Return [Assembly].Load(My.Resources.System_CodeDom)
                If e.Name.Contains("Security.Permissions") Then Return [Assembly].Load(My.Resources.System_Security_Permissions)
                If e.Name.Contains("Text.Encoding.CodePages") Then Return [Assembly].Load(My.Resources.System_Text_Encoding_CodePages)
                If e.Name.Contains("ZedGraph") Then Return [Assembly].Load(My.Resources.ZedGraph)
                If e.Name.Contains("ObjectListView") Then Return [Assembly].Load(My.Resources.ObjectListView)
                If e.Name.Contains("Newtonsoft.Json") Then Return [Assembly].Load(My.Resources.Newtonsoft_Json)
                If e.Name.Contains("QRCode") Then Return [Assembly].Load(My.Resources.MessagingToolkit_QRCode)

                ' Returning Nothing tells the runtime that this handler has no copy, so the load
                ' fails as it normally would.
                Return Nothing
            Catch ex As Exception
                ' A failure while loading an image is logged rather than raised inside the event,
                ' and the resolve then fails with Nothing.
                Core.ErrorToLog(ex, "", False, False)
                Return Nothing
            End Try
        End Function

    End Class
End Namespace
