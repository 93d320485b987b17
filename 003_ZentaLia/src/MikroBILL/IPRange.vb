' Describes one address range or host entry. The start and stop strings are kept as given, while
' IP1 and IP2 hold their converted numbers and are recomputed by the property setters on every
' assignment. For non-host entries, the full constructor also orders the pair so IP1 is not above
' IP2. Both constructors replace a GUID below 9999 with a generated one.
Namespace ZentaLia
Class IPRange
    ''' <summary>
    ''' Используется для алгоритмов
    ''' </summary>
    Friend Overloads Property StartIP() As String 'GET text from GUI
        Set(ByVal Value As String) 'PUT

            _StartIP = Value
            ' Every assignment reconverts the value, so a later set of StartIP can undo the
            ' ordering swap the constructor made.
            IP1 = ConvertIPtoINT2(_StartIP)
        End Set
        Get
            Return _StartIP
        End Get
    End Property
    Private _StartIP As String = ""

    Friend Overloads Property StopIP() As String 'GET text from GUI
        Set(ByVal Value As String) 'PUT
            _StopIP = Value
            IP2 = ConvertIPtoINT2(_StopIP)
        End Set
        Get
            Return _StopIP
        End Get
    End Property
    Private _StopIP As String = ""

    Friend IP1 As Long 'используется для сортировки по возрастанию
    Friend IP2 As Long 'используется для сортировки по возрастанию

    Friend IsHost As Boolean 'показывает, это хост нейм или IP

    Friend GUID As Long = 0 'Идентификатор

    ''' <summary>
    ''' для компенсации
    ''' </summary>
    Friend StartPos As Integer = 0

    Friend EndPos As Integer = 0 'для $Data проверяется $DataEnd. $DataEnd может переводить нам строку

    Friend Property OrigString As String 'GET text from GUI
        Set(ByVal Value As String) 'PUT
            _OrigString = Value
            ' The upper-case copy is refreshed on every set. Assigning Nothing throws here,
            ' because ToUpper is called on it.
            OrigStringUP = Value.ToUpper
        End Set
        Get
            Return _OrigString
        End Get
    End Property
    Friend OrigStringUP As String = ""
    Private _OrigString As String = ""

    Friend HostAddresses As New List(Of String)
    Friend HostAddresses2 As New List(Of Integer)
    Friend HostAddresses3 As New List(Of Integer)

    Public Sub New(ByVal StartIP_ As String, ByVal StopIP_ As String, ByVal OrigString_ As String, ByVal IsHost_ As Boolean, ByVal GUID_ As Long)

        StartIP = StartIP_
        StopIP = StopIP_
        OrigString = OrigString_
        IsHost = IsHost_
        Me.GUID = GUID_
        ' Zero, negative and small ids all fall below 9999 and are replaced, so passing 0 asks for
        ' a generated id.
        If Me.GUID < 9999 Then Me.GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
        If Not IsHost Then
            Try
                IP1 = ConvertIPtoINT2(StartIP)
                IP2 = ConvertIPtoINT2(StopIP)
                ' Only the numbers are swapped. If StopIP converts lower than StartIP, IP1 takes
                ' the stop value and IP2 the start value, while the two strings keep their given
                ' order.
                If IP2 < IP1 Then
                    Dim tmp As Long = IP1
                    IP1 = IP2
                    IP2 = tmp
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        End If
    End Sub
    Public Sub New(ByVal StartIP_ As String, ByVal StopIP_ As String, ByVal GUID_ As Long)

        StartIP = StartIP_
        StopIP = StopIP_
        ' Unlike the other constructor, there is no host check and no ordering swap here, so IP1
        ' can end up above IP2.
        IP1 = ConvertIPtoINT2(StartIP_)
        IP2 = ConvertIPtoINT2(StopIP_)
        Me.GUID = GUID_
        If Me.GUID < 9999 Then Me.GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
    End Sub

End Class
End Namespace
