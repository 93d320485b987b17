Option Explicit On
Imports System.Text.RegularExpressions

Namespace ZentaLia.FTP
''' <summary>
''' One entry of a detailed FTP directory listing (a Unix "ls -l" line or an MS-DOS style line)
''' </summary>
Public Class FTPfileInfo

    Public Enum DirectoryEntryTypes
        File
        Directory
    End Enum

    Private Shared ReadOnly UnixLine As New Regex("^(?<dir>[\-dl])[\-rwxsStT]{9}\S*\s+\d+\s+\S+\s+\S+\s+\d+\s+\w+\s+\d+\s+[\d:]+\s+(?<name>.+)$")
    Private Shared ReadOnly DosLine As New Regex("^\d{2}-\d{2}-\d{2,4}\s+\d{2}:\d{2}(AM|PM)?\s+(?<dir><DIR>|\d+)\s+(?<name>.+)$", RegexOptions.IgnoreCase)

    Public ReadOnly Filename As String = ""
    Public ReadOnly Path As String
    Public ReadOnly FileType As DirectoryEntryTypes = DirectoryEntryTypes.File

    ''' <param name="line">A line of the detailed listing</param>
    ''' <param name="path">The directory it was listed from</param>
    Public Sub New(ByVal line As String, ByVal path As String)
        Me.Path = path
        Dim m As Match = UnixLine.Match(line)
        If m.Success Then
            If m.Groups("dir").Value = "d" Then FileType = DirectoryEntryTypes.Directory
        Else
            m = DosLine.Match(line)
            If Not m.Success Then Throw New ApplicationException(line)
            If m.Groups("dir").Value.ToUpper = "<DIR>" Then FileType = DirectoryEntryTypes.Directory
        End If
        Filename = m.Groups("name").Value
        ' A symbolic link is listed as "name -> target".
        If Filename.Contains(" -> ") Then Filename = Filename.Substring(0, Filename.IndexOf(" -> "))
    End Sub

    ''' <summary>The extension without its dot, or "" when the name has none.</summary>
    Public ReadOnly Property Extension() As String
        Get
            Dim i As Integer = Filename.LastIndexOf(".")
            If i >= 0 AndAlso i < Filename.Length - 1 Then Return Filename.Substring(i + 1)
            Return ""
        End Get
    End Property
End Class
End Namespace
