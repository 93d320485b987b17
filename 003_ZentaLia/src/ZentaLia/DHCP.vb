' Holds one address entry: its text and integer forms, a status flag, a pool identifier and its
' octet bytes.
Namespace ZentaLia

Class DHCP
    Public IP As String = ""
    Public IP_INT As Integer = 0
    Public Status As Boolean
    Public PoolGUID As Long = 0
    Public Octets(3) As Byte

    Public Sub New(IP_ As String, Status_ As Boolean, PoolGUID_ As Long, Octets_() As Byte)
        IP = IP_
        ' The integer form is derived once here, so later changes to IP leave IP_INT stale.
        IP_INT = ConvertIPtoINT(IP_)
        Status = Status_
        PoolGUID = PoolGUID_
        ' Replaces the preallocated four-byte array with the caller's array, which is shared
        ' rather than copied.
        Octets = Octets_
    End Sub

End Class

End Namespace
