' Represents a named DHCP address pool with its IP ranges, a white-pool flag and a numeric GUID;
' setting Name also stores an upper-cased copy in NameUP.
Namespace ZentaLia
Partial Friend Class DHCPpool
    Public Property Name As String
    Get
        Return _Name
    End Get
        Set(value As String)
            _Name = value
            NameUP = value.ToUpper
        End Set
    End Property
    Private _Name As String = ""
    Public GUID As Long = 0
    Public Ranges As New List(Of IPRange)
    Friend NameUP As String = ""
    Friend IsWhitePool As Boolean = False
    Friend StartPos As Integer = 0
    Friend EndPos As Integer = 0
    Public Sub New(PoolName_ As String, Ranges_ As List(Of IPRange), GUID_ As Long, IsWhitePool_ As Boolean)
        MyBase.New()
        Name = PoolName_
        Ranges = Ranges_
        IsWhitePool = IsWhitePool_
        ' A GUID_ whose text is shorter than six characters, for example 0 or 12345, is replaced
        ' by an 11-digit random number.
        If GUID_.ToString.Length < 6 Then
            GUID = GetRandomString(11, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        Else
            GUID = GUID_
        End If
    End Sub

End Class
End Namespace
