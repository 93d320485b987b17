' Adds to the SQL_BG2 partial class a Boolean flag and two private integer settings, starting at
' False, 7 and 100.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System
Imports System.Text
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net.WebRequestMethods
Imports MikroBILL.Settings
Imports MikroBILL.Form1

Namespace ZentaLia
Partial Class SQL_BG2
    ''' <summary>
    ''' Friend scope lets any code in this assembly read or set it.
    ''' </summary>
    Friend FirstCreateDB As Boolean = False
    Private SQLactionInterval As Integer = 7
    Private SQLactionThreshold As Integer = 100

#Region "ProcessMysql"
#End Region
End Class
End Namespace
