Imports Microsoft.VisualBasic.FileIO
Imports Renci.SshNet.Sftp
Imports ZentaLia.MikroTik
Imports Newtonsoft.Json
Imports ZentaLia.Core_Base
Imports ZentaLia.Links
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms
Namespace ZentaLia
Partial Class DBExport
    Private Sub RefDBoj()
        Try
            NullTarif.NeedToSync = True
            ' If setting the tariff flag throws, this line is skipped and the group stays
            ' unflagged.
            NullGroup.NeedToSync = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Проверяет, является ли переданная переменная числом.
    ''' </summary>
    ''' <param name="V">Переменная для проверки.</param>
    ''' <returns>Возвращает значение переменной, если оно является числом, иначе возвращает 0.</returns>
    Public Function CheckNumber(V As String) As Object
        Try
            If IsNumeric(V) Then
                ' The original string is returned unconverted, so callers get a String here but an
                ' Integer 0 otherwise.
                Return V
            Else
                Return 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
End Class
End Namespace
