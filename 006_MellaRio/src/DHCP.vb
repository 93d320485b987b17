''' <summary>
''' Holds one address entry (text and integer forms, status, pool identifier, octets), which the
''' constructor sets and Clone copies.
''' </summary>
Friend Class DHCP
    Implements System.ICloneable
    Public IP As String = ""
    Public IP_INT As Integer = 0
    Public Status As Boolean
    Public PoolGUID As Long = 0
    Public Octets(3) As Byte
    Public Sub New(ByVal IP_ As String, ByVal Status_ As Boolean, ByVal PoolGUID_ As Long, Octets_() As Byte)
        IP = IP_
        IP_INT = Core.ConvertIPtoINT(IP_)
        Status = Status_
        ' Any identifier below 10000 is replaced by CLng of a Core.GetRandomString result built
        ' from the digit characters.
        If PoolGUID_ < 10000 Then
            PoolGUID = CLng(Core.GetRandomString(14, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9)))
        Else
            PoolGUID = PoolGUID_
        End If
        Octets = Octets_
    End Sub

    Friend Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone makes a shallow copy, so the copy and the original share the same Octets
        ' array.
        Return Me.MemberwiseClone
    End Function

End Class
