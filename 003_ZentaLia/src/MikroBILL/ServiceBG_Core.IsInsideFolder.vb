' Resolves a relative name against a base folder and reports whether the resolved path still lies
' inside that folder.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MySqlConnector
Imports Newtonsoft

Namespace ZentaLia
Partial Module ServiceBG_Core

    Private Function IsInsideFolder(baseFolder As String, relativeName As String) As Boolean
        Dim basePath As String = Path.GetFullPath(baseFolder)
        ' The trailing separator stops a base like C:\data from prefix-matching a sibling such as
        ' C:\database\x.
        If Not basePath.EndsWith(Path.DirectorySeparatorChar) Then basePath &= Path.DirectorySeparatorChar
        ' GetFullPath collapses .. segments, so a\..\..\x resolves above the base and fails the
        ' check below.
        Dim targetPath As String = Path.GetFullPath(Path.Combine(basePath, relativeName))
        ' Letter case is ignored in the prefix comparison.
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

End Module
End Namespace
