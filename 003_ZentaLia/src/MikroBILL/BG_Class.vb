' Scans users whose billing status is off and passes to AddCheckUnblock those whose last cash
' addition was 1 to 2.5 minutes ago, at most once per minute.
Option Strict Off
Option Explicit On

Imports MySqlConnector
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.Net.Mail
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports System.Management
Imports Newtonsoft.Json
Imports System.Linq
Imports System.Runtime.InteropServices

Namespace ZentaLia
Partial Class BG_Class
    Friend WaitRefreshToponyms As Date = Date.MinValue
    Dim PrevNewYearTime As Integer = -1
    Friend LastCheckUnblock As Date = Now
    Dim LastCheckApacheVer As Date = Date.MinValue

    Public Sub ProcessUnblcok()
        Try
            If (Now - LastCheckUnblock).TotalMinutes > 1 Then
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim user = UsersArray(i)
                    If Not user.Billing.StatusON Then
                        Dim MinutesSUB = CSng((Now - user.Billing.LastCashAdd).TotalMinutes)
                        ' The window is wider than the one-minute gate, so cash added at 10:00:00
                        ' is caught by any pass between 10:01:00 and 10:02:30.
                        If MinutesSUB > 1 And MinutesSUB < 2.5 Then
                            AddCheckUnblock(user)
                        End If
                    End If
                Next
                ' An exception skips this update, so the next call retries the scan.
                LastCheckUnblock = Now
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
