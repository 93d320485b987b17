Option Explicit On
Imports System.Collections.Generic

Namespace ZentaLia.FTP
''' <summary>
''' Represents a directory listing returned by an FTP server
''' </summary>
Public Class FTPdirectory
    Inherits List(Of FTPfileInfo)

    Const slash As Char = "/"c


    ''' <summary>
    ''' Lists a directory
    ''' </summary>
    ''' <param name="dir">A string containing the result of a detailed directory listing</param>
    Public Sub New(ByVal dir As String, ByVal path As String)
        ' Line breaks are expected as CR or CRLF; blank entries, including the one after a
        ' trailing break, are skipped.
        Dim files As String() = dir.Replace(vbLf, "").Split(ControlChars.Cr)
        For Each file As String In files
            If file <> "" Then
                Me.Add(New FTPfileInfo(file, path))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Initializes and empty directory listing
    ''' </summary>
    Public Sub New()
    End Sub

    Public Function GetFiles(Optional ByVal ext As String = "") As FTPdirectory
        Return GetFileOrDir(FTPfileInfo.DirectoryEntryTypes.File, ext)
    End Function

    Public Function GetDirectories() As FTPdirectory
        Return GetFileOrDir(FTPfileInfo.DirectoryEntryTypes.Directory)
    End Function

    Private Function GetFileOrDir(ByVal type As FTPfileInfo.DirectoryEntryTypes, Optional ByVal ext As String = "") As FTPdirectory
        Dim result As New FTPdirectory
        For Each FileOrDir As FTPfileInfo In Me
            If FileOrDir.FileType = type Then
                ' If no extension is applied, return all files

                If ext = "" Then
                    result.Add(FileOrDir)
                    Continue For
                End If

                ' test for extension
                If ext = FileOrDir.Extension Then
                    result.Add(FileOrDir)
                    Continue For
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Compares only the name, case-sensitively, not the path.
    ''' </summary>
    Public Function FileExists(ByVal filename As String) As Boolean
        For Each file As FTPfileInfo In Me
            If file.Filename = filename Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function GetParentDirectory(ByVal dir As String) As String
        ' Trailing slashes are dropped first, so "/pub/files/" gives "/pub". A path whose only
        ' slash is at the start, such as "/pub", or that has no slash, throws.
        Dim tmp As String = dir.TrimEnd(slash)
        Dim i As Integer = tmp.LastIndexOf(slash)
        If i > 0 Then
            Return tmp.Substring(0, i)
        Else
            Throw New ApplicationException(Core.Strings(230))
        End If
    End Function
End Class
End Namespace
