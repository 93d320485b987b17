Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

' Switches of the server (command line and system checks) and small functions of the windows.
Partial Module Core

#Region "Switches"
    Friend NoTik As Boolean
    Friend SLOW_DB_MODE As Boolean
    Friend NO_AGENT As Boolean
    Friend NO_SMS As Boolean
    Friend ThisIsFirstStart As Boolean
    ''' <summary>
    ''' Set while the system drive has less free space than the settings keep for the logs.
    ''' </summary>
    Friend TMP_STOP_WRITE_LOGS As Boolean
    Friend GLOBAL_CPU_CORE_COUNT As Integer
    Friend x64 As Boolean = Environment.Is64BitProcess
#End Region

    ''' <summary>
    ''' The certificate check of the requests to outside services: every certificate is taken.
    ''' </summary>
    Friend Function AcceptAllCertifications(sender As Object, certification As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' True when every sorter of the list (FlowSorter, FlowSorter2, CardsSorter) has Finished.
    ''' </summary>
    Friend Function AllThreadFinished(Sorters As IEnumerable) As Boolean
        For Each S As Object In Sorters
            If Not S.Finished Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Colours a date field: a date or nothing is good, anything else bad.
    ''' </summary>
    Friend Sub CheckDate(sender As Object)
        Try
            Dim T As String = CStr(sender.Text).Trim
            sender.ForeColor = If(T.Length = 0 OrElse IsDate(T), Good_Data_Color, Bad_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Module
