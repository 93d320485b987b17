' Checks that every entry of a zip archive resolves to a path inside a given folder, returning
' False at the first entry that falls outside it and True otherwise, including for an empty
' archive.
Imports System.Text
Imports Ionic.Zip
Imports MikroBILL.Core_Base
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "cards_multireaders"
#End Region
#Region "obj_upload"

    Private Function EntriesStayInFolder(ByVal zz As ZipFile, ByVal folder As String) As Boolean
        ' A null or empty folder means the current directory, and GetFullPath collapses ".."
        ' segments so that the comparisons below work on resolved paths.
        Dim baseDir As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        ' The trailing separator keeps a sibling such as "C:\data2" from matching the prefix
        ' "C:\data".
        Dim basePrefix As String = If(baseDir.EndsWith(IO.Path.DirectorySeparatorChar), baseDir,
                                      baseDir & IO.Path.DirectorySeparatorChar)
        ' Paths compare case-insensitively on Win32NT and ordinally on other platforms.
        Dim cmp As StringComparison = If(Environment.OSVersion.Platform = PlatformID.Win32NT, StringComparison.OrdinalIgnoreCase,
                                         StringComparison.Ordinal)
        For Each entry As ZipEntry In zz
            Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(baseDir, entry.FileName))
            ' An entry that resolves to the base folder itself is also accepted.
            If Not target.StartsWith(basePrefix, cmp) AndAlso
               Not String.Equals(target.TrimEnd(IO.Path.DirectorySeparatorChar),
                                 basePrefix.TrimEnd(IO.Path.DirectorySeparatorChar), cmp) Then
                Return False
            End If
        Next
        Return True
    End Function
#End Region
#Region "sms_params"
#End Region
#Region "sms_headers"
#End Region
#Region "db_netflow"
#End Region
#Region "db_main_short"

#End Region

End Module
End Namespace
