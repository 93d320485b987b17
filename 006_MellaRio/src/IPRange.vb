''' <summary>
''' Describes one address range or host entry, keeping the text bounds, their numeric forms and an
''' ID. The first constructor converts the bounds only for non-host entries and swaps them so IP1
''' never exceeds IP2. If conversion throws, the error is logged and any bound not yet converted
''' stays zero. The second constructor converts without ordering or error handling. Both
''' constructors replace a GUID below 9999 with a number parsed from GetRandomString(15, ...) over
''' the digits 0 to 9.
''' </summary>
Class IPRange
    Friend StartIP As String = ""
    Friend StopIP As String = ""
    Friend IP1 As Long
    Friend IP2 As Long
    Friend IsHost As Boolean    'хранит не IP а имя хоста
    Friend GUID As Long = 0
    Friend StartPos As Integer = 0
    Friend EndPos As Integer = 0
    Friend OrigStringUP As String = ""
    Private _OrigString As String = ""

    Friend HostAddresses As List(Of String) = New List(Of String) ' имя проверямого на совпадение хоста
    Friend HostAddresses2 As List(Of Integer) = New List(Of Integer)
    Friend HostAddresses3 As List(Of Integer) = New List(Of Integer)

    Friend Property OrigString As String
        Get
            Return _OrigString
        End Get
        Set(value As String)
            _OrigString = value
            ' Each assignment refreshes the upper-case copy in OrigStringUP, and assigning Nothing
            ' makes ToUpper throw.
            OrigStringUP = value.ToUpper
        End Set
    End Property

    Sub New(StartIP_ As String, StopIP_ As String, OrigString_ As String, IsHost_ As Boolean, GUID_ As Long)
        StartIP = StartIP_
        StopIP = StopIP_
        OrigString = OrigString_
        IsHost = IsHost_
        GUID = GUID_
        If GUID < 9999 Then GUID = CLng(GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))

        If Not IsHost Then
            Try
                IP1 = ConvertIPtoINT2(StartIP)
                IP2 = ConvertIPtoINT2(StopIP)
                If IP2 < IP1 Then
                    Dim tmp As Long = IP1
                    IP1 = IP2
                    IP2 = tmp
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
        End If
    End Sub

    Sub New(StartIP_ As String, StopIP_ As String, GUID_ As Long)
        StartIP = StartIP_
        StopIP = StopIP_
        IP1 = ConvertIPtoINT2(StartIP_)
        IP2 = ConvertIPtoINT2(StopIP_)
        GUID = GUID_
        If GUID < 9999 Then GUID = CLng(GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
    End Sub
End Class
