''' <summary>
''' Holds one named DHCP address pool: its list of IPRange entries, a numeric GUID, a white-pool
''' flag and a comment. Setting PoolName also stores an upper-cased copy in PoolNameUP, which can be
''' used for case-insensitive comparison.
''' </summary>
Class DHCPpool
    Private _PoolName As String = ""
    Public GUID As Long = 0
    Public Ranges As New List(Of IPRange)
    Friend PoolNameUP As String = ""
    Friend IsWhitePool As Boolean = False
    Friend StartPos As Integer = 0
    Friend EndPos As Integer = 0
    Friend Comment As String = ""
    Public Property PoolName As String
        Get
            Return _PoolName
        End Get
        Set(value As String)
            _PoolName = value
            PoolNameUP = value.ToUpper
        End Set
    End Property
    ''' <summary>
    ''' The pool's name (PoolName) under the name the configuration code shared with the server
    ''' (SaveLoadCore2, SaveLoadCore3) uses.
    ''' </summary>
    Public Property Name As String
        Get
            Return PoolName
        End Get
        Set(value As String)
            PoolName = value
        End Set
    End Property
    Public Sub New(ByVal PoolName_ As String, ByVal Ranges_ As List(Of IPRange), ByVal GUID_ As Long, ByVal IsWhitePool_ As Boolean, Optional ByVal Comment_ As String = "")
        PoolName = PoolName_
        Ranges = Ranges_
        IsWhitePool = IsWhitePool_
        Comment = Comment_
        ' A GUID whose printed form is shorter than six characters, such as 99999, is replaced by
        ' a value from Core.GetRandomString asked for 11 digits. A GUID of 100000 is kept.
        If GUID_.ToString.Length < 6 Then GUID = Core.GetRandomString(11, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}) Else GUID = GUID_
    End Sub
End Class
