' Returns the tail of a text log file, about the last LogSize bytes, cut to begin at a whole log
' entry and widened when too little text comes back; a missing file or any exception gives an
' empty string.
Imports System.Data.Common
Imports Ionic.Zip
Imports Ionic.Zlib
Imports MikroBILL.Settings
Imports MikroBILL.Core_Base
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Text
Imports System.Diagnostics
Imports System.Xml
Imports System.Net
Imports System.Net.Security
Imports System.Runtime.InteropServices.RuntimeInformation
Imports System.Runtime.InteropServices.OSPlatform
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core

    Function GetLogFromFile(FileName As String, LogSize As Long) As String
        Try
            FileName = PreparePath(FileName)
            If System.IO.File.Exists(FileName) Then
                Dim Fin As New FileInfo(FileName)
                Dim FileSize As Long = Fin.Length
                Dim LogFileSize As Long = LogSize
                Dim FilePosition As Long = 0
                Fin = Nothing
                Dim RetryCount As Integer = 0
                Dim LogStr As String
                Do
                    ' The start offset is counted back from the end of the file; for example, a
                    ' 50000-byte file with LogSize 10000 is read from byte 40001 onward.
                    If FileSize > LogFileSize Then
                        FilePosition = FileSize - LogFileSize
                    Else
                        FilePosition = 1
                    End If
                    LogStr = ""
                    ' FileShare.ReadWrite lets the file be read while another writer still holds
                    ' it open.
                    Using DataFs As IO.FileStream = IO.File.Open(FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                        Using DataStreamReader As New IO.StreamReader(DataFs, New System.Text.UTF8Encoding())
                            DataFs.Position = FilePosition + 1
                            LogStr = DataStreamReader.ReadToEnd()
                        End Using
                    End Using
                    ' Reading can start mid-line, so the text up to the newline before the first "
                    ' || " marker is dropped. InStr and InStrRev are 1-based, which is why the
                    ' Remove count subtracts one.
                    If FilePosition > 0 Then
                        Dim FirstLineStartPosition As Long = InStr(LogStr, " || ")
                        If FirstLineStartPosition > 0 Then
                            FirstLineStartPosition = InStrRev(LogStr, NewLineConst, CInt(FirstLineStartPosition))
                            If FirstLineStartPosition > 0 Then
                                LogStr = LogStr.Remove(0, CInt(FirstLineStartPosition + NewLineConst.Length - 1))
                            End If
                        End If
                    End If
                    ' If the result is under 30% of the window (for example, below 3000 characters
                    ' for 10000), the file is read again with a window 1.5 times larger, at most
                    ' five more times.
                    If LogStr.Length < LogFileSize * 0.3 And RetryCount < 5 Then

                    Else
                        Exit Do
                    End If
                    LogFileSize = CLng(LogFileSize * 1.5)
                    RetryCount += 1
                Loop
                Return LogStr
            End If
        Catch ex As Exception
            ' Errors are logged, and the function then returns the empty string.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


End Module
End Namespace
