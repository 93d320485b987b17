' Supplies embedded library assemblies when the runtime cannot find them on disk, by handling the
' current AppDomain's AssemblyResolve event and loading the matching byte array from the project
' resources.
Imports ZentaLia

Namespace My
Partial Friend Class MyApplication
    '****************************************************************************
    '* In dieser Deklaration wird die globale Object-Variable für die gesamte   *
    '* Applikation definiert                                                    *
    '****************************************************************************

    Private WithEvents Domain As AppDomain = AppDomain.CurrentDomain

    ''' <summary>
    ''' Runs only after normal probing fails; returning Nothing lets that load fail as usual.
    ''' </summary>
    Private Function DomainCheck(sender As Object, e As ResolveEventArgs) As Reflection.Assembly Handles Domain.AssemblyResolve
        Try
            ' Matches by substring of the full display name, so any version of a library gets the
            ' same resource.
            If e.Name.Contains("MySql.Data") Then
                Return Reflection.Assembly.Load(My.Resources.MySql_Data)
            ElseIf e.Name.Contains("OpenPop") Then
                Return Reflection.Assembly.Load(My.Resources.OpenPop)
            ElseIf e.Name.Contains("Ionic.Zip.Reduced") Or e.Name.Contains("DotNetZip") Then
                Return Reflection.Assembly.Load(My.Resources.DotNetZip)
            ElseIf e.Name.Contains("Renci.SshNet") Then
                Return Reflection.Assembly.Load(My.Resources.Renci_SshNet)
            ElseIf e.Name.Contains("Newtonsoft.Json") Then
                Return Reflection.Assembly.Load(My.Resources.Newtonsoft_Json)
            End If
        Catch ex As Exception
            ' A load error is logged, then Nothing is returned.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function
End Class
End Namespace
