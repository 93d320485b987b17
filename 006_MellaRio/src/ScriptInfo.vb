''' <summary>
''' Holds a stored script with its text and run history, plus a nested SheduleParams that records
''' the days, hours and period it runs on and whether it is enabled. The GUID setter replaces small
''' values, so both constructors end up with a usable identifier.
''' </summary>
Class ScriptInfo
    Friend Name As String = ""
    Friend Text As String = ""
    Friend LastRun As Date = Nothing
    Friend RunsCount As Long = 0
    Friend IgnoreErrors As Boolean = False
    Private _GUID As Long = 0
    ''' <summary>
    ''' The default schedule has 31 day flags, 24 hour flags and a period of 1. The full constructor
    ''' replaces it, while the GUID-only constructor keeps it.
    ''' </summary>
    Friend Sheduler As New SheduleParams(New Boolean(30) {}, New Boolean(23) {}, 1)
    Friend Property GUID() As Long
        Get
            Return _GUID
        End Get
        Set(ByVal value As Long)
            ' Values below 10000 are replaced by a value from Core.GetRandomString asked for 14
            ' digits.
            If value < 10000 Then
                _GUID = Core.GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Else
                _GUID = value
            End If
        End Set
    End Property
    Public Sub New(ByVal Name_ As String, ByVal Text_ As String, ByVal Period_ As Integer, ByVal LastRun_ As Date, ByVal RunsCount_ As Long, ByVal Enabled_ As Boolean, ByVal GUID_ As Long, ByVal Days_() As Boolean, ByVal Hours_() As Boolean)
        Sheduler = New SheduleParams(Days_, Hours_, Period_)
        Name = Name_
        Text = Text_
        LastRun = LastRun_
        RunsCount = RunsCount_
        ' Enabled is set only after Sheduler has been rebuilt above, because rebuilding it would
        ' discard an earlier setting.
        Sheduler.Enabled = Enabled_
        GUID = GUID_
    End Sub
    Public Sub New(ByVal GUID_ As Long)
        GUID = GUID_
    End Sub
    Public Class SheduleParams
        Friend Days() As Boolean
        Friend Hours() As Boolean
        Private _Period As Integer = 60
        Friend Enabled As Boolean
        Friend Property Period() As Integer
            Get
                Return _Period
            End Get
            Set(ByVal value As Integer)
                _Period = value
            End Set
        End Property
        Public Sub New(ByVal Days_() As Boolean, ByVal Hours_() As Boolean, ByVal Period_ As Integer)
            ' The arrays are kept by reference, so the caller's later changes to them show up in
            ' this schedule.
            Period = Period_
            Days = Days_
            Hours = Hours_
        End Sub
    End Class
End Class
