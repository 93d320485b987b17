Option Explicit On
Imports System.Collections.Generic
Imports System.IO
Imports System.Net

Namespace ZentaLia.FTP
''' <summary>
''' FTP client over FtpWebRequest. Errors are not thrown from the transfer methods: their text is
''' kept in ErrText (appended, one per line) and the method returns False.
''' </summary>
Public Class FTPclient

    Const slash As Char = "/"c

    Public Property Hostname As String = ""
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property ErrText As String = ""

    ''' <summary>
    ''' Files uploaded by the current UploadDirectory call, for a progress bar.
    ''' </summary>
    Public Property FilesUploaded As Integer = 0

    ''' <summary>
    ''' Name of the file being uploaded, for a progress label.
    ''' </summary>
    Public Property CurFileUploading As String = ""

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Hostname may be "host", "host:port" or "ftp://host[:port]"; nothing is sent until a
    ''' transfer method is called.
    ''' </summary>
    Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String)
        Me.Hostname = Hostname
        Me.Username = Username
        Me.Password = Password
    End Sub

    ''' <summary>
    ''' Uploads one local file. Target is a path on the server ("/dir/file" or "dir/file").
    ''' </summary>
    Public Function Upload(ByVal LocalFilename As String, ByVal TargetFilename As String, Optional ByVal PassiveMode As Boolean = True) As Boolean
        Try
            Dim fi As New FileInfo(LocalFilename)
            CurFileUploading = fi.Name
            Dim ftp As FtpWebRequest = GetRequest(GetFullPath(TargetFilename), WebRequestMethods.Ftp.UploadFile, PassiveMode)
            ftp.ContentLength = fi.Length
            Using fs As FileStream = fi.OpenRead(), rs As Stream = ftp.GetRequestStream()
                fs.CopyTo(rs)
            End Using
            CloseResponse(ftp)
            Return True
        Catch ex As Exception
            AddError(TargetFilename, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uploads a local folder with all its subfolders into TargetDir, creating the folders on the
    ''' server. FilesUploaded counts the files sent. With StopOnError the first failed file ends
    ''' the upload; otherwise failures are only added to ErrText.
    ''' </summary>
    Public Function UploadDirectory(ByVal LocalDir As String, ByVal TargetDir As String, Optional ByVal StopOnError As Boolean = False, Optional ByVal PassiveMode As Boolean = True) As Boolean
        FilesUploaded = 0
        Return UploadDirectory2(New DirectoryInfo(LocalDir), TargetDir.Replace("\", "/").TrimEnd(slash), StopOnError, PassiveMode)
    End Function

    Private Function UploadDirectory2(ByVal Src As DirectoryInfo, ByVal TargetDir As String, ByVal StopOnError As Boolean, ByVal PassiveMode As Boolean) As Boolean
        Dim AllGood As Boolean = True
        Try
            If TargetDir.Length > 0 Then FtpCreateDirectory(TargetDir, PassiveMode)
            For Each f As FileInfo In Src.GetFiles()
                If Upload(f.FullName, TargetDir & slash & f.Name, PassiveMode) Then
                    FilesUploaded += 1
                Else
                    AllGood = False
                    If StopOnError Then Return False
                End If
            Next
            For Each d As DirectoryInfo In Src.GetDirectories()
                If Not UploadDirectory2(d, TargetDir & slash & d.Name, StopOnError, PassiveMode) Then
                    AllGood = False
                    If StopOnError Then Return False
                End If
            Next
        Catch ex As Exception
            AddError(TargetDir, ex)
            Return False
        End Try
        Return AllGood
    End Function

    ''' <summary>
    ''' Downloads one file. An existing local file is replaced only when PermitOverwrite is set.
    ''' </summary>
    Public Function Download(ByVal SourceFilename As String, ByVal LocalFilename As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean
        Try
            If File.Exists(LocalFilename) And Not PermitOverwrite Then
                Throw New ApplicationException("Target file already exists: " & LocalFilename)
            End If
            Dim ftp As FtpWebRequest = GetRequest(GetFullPath(SourceFilename), WebRequestMethods.Ftp.DownloadFile, True)
            Using response As FtpWebResponse = CType(ftp.GetResponse(), FtpWebResponse),
                  rs As Stream = response.GetResponseStream(),
                  fs As FileStream = File.Create(LocalFilename)
                rs.CopyTo(fs)
            End Using
            Return True
        Catch ex As Exception
            AddError(SourceFilename, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Names in a server folder (NLST); Nothing when the listing fails.
    ''' </summary>
    Public Function ListDirectory(Optional ByVal Directory As String = "") As List(Of String)
        Try
            Dim ftp As FtpWebRequest = GetRequest(GetFullPath(Directory), WebRequestMethods.Ftp.ListDirectory, True)
            Dim result As New List(Of String)
            Using response As FtpWebResponse = CType(ftp.GetResponse(), FtpWebResponse),
                  sr As New StreamReader(response.GetResponseStream())
                While Not sr.EndOfStream
                    Dim line As String = sr.ReadLine()
                    If line.Length > 0 Then result.Add(line)
                End While
            End Using
            Return result
        Catch ex As Exception
            AddError(Directory, ex)
        End Try
        Return Nothing
    End Function

    Public Function FtpDelete(ByVal Filename As String) As Boolean
        Return Execute(Filename, WebRequestMethods.Ftp.DeleteFile, True)
    End Function

    Public Function FtpDeleteDirectory(ByVal Dirpath As String) As Boolean
        Return Execute(Dirpath, WebRequestMethods.Ftp.RemoveDirectory, True)
    End Function

    ''' <summary>
    ''' Creates a folder; one that exists already counts as created.
    ''' </summary>
    Public Function FtpCreateDirectory(ByVal Dirpath As String, Optional ByVal PassiveMode As Boolean = True) As Boolean
        Try
            CloseResponse(GetRequest(GetFullPath(Dirpath), WebRequestMethods.Ftp.MakeDirectory, PassiveMode))
            Return True
        Catch ex As WebException
            ' 550 is also the answer for a folder that already exists.
            Dim r = TryCast(ex.Response, FtpWebResponse)
            If r IsNot Nothing AndAlso r.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then Return True
            AddError(Dirpath, ex)
        Catch ex As Exception
            AddError(Dirpath, ex)
        End Try
        Return False
    End Function

    Private Function Execute(ByVal Path As String, ByVal Method As String, ByVal PassiveMode As Boolean) As Boolean
        Try
            CloseResponse(GetRequest(GetFullPath(Path), Method, PassiveMode))
            Return True
        Catch ex As Exception
            AddError(Path, ex)
        End Try
        Return False
    End Function

    Private Sub CloseResponse(ByVal ftp As FtpWebRequest)
        Using response As FtpWebResponse = CType(ftp.GetResponse(), FtpWebResponse)
        End Using
    End Sub

    Private Function GetRequest(ByVal URI As String, ByVal Method As String, ByVal PassiveMode As Boolean) As FtpWebRequest
        Dim result As FtpWebRequest = CType(WebRequest.Create(URI), FtpWebRequest)
        result.Credentials = New NetworkCredential(Username, Password)
        result.Method = Method
        result.KeepAlive = False
        result.UsePassive = PassiveMode
        Return result
    End Function

    ''' <summary>
    ''' "ftp://" + host + "/" + path, with backslashes turned into slashes.
    ''' </summary>
    Private Function GetFullPath(ByVal Path As String) As String
        Dim host As String = Hostname.Trim().TrimEnd(slash)
        If Not host.ToLower.StartsWith("ftp://") Then host = "ftp://" & host
        Return host & slash & Path.Replace("\", "/").TrimStart(slash)
    End Function

    Private Sub AddError(ByVal Path As String, ByVal ex As Exception)
        If ErrText.Length > 0 Then ErrText &= vbCrLf
        ErrText &= Path & ": " & ex.Message
    End Sub

End Class
End Namespace
