' Describes a stored script with its text, last run time, run counter, error-ignore flag and a
' day-and-hour schedule held in the nested SheduleParams. Whenever RunsCount is assigned, if
' MyParams is initialized and SVCc exists, a RUNS_COUNT message with the GUID and the new count is
' sent to each connected terminal before the value is stored.
Namespace ZentaLia
Class ScriptInfo
    Public Name As String = ""
    Friend Text As String = ""
    Friend LastRun As DateTime = DateTime.MinValue
    Friend Property RunsCount As Long
        Get
            Return _RunsCount
        End Get
        Set(value As Long)
            Try
                If MyParams.Initialized Then
                    If Not IsNothing(SVCc) Then
                        For i = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                            Dim Terminal As Settings.ConnectedTerminalInfo = SVCc.ConnectedTerminals(i)
                            ' The message frame is RUNS_COUNT, ChrW(1), then GUID|count, then
                            ' ChrW(1). For example, GUID 12345678901234 with count 7 gives the
                            ' middle part "12345678901234|7".
                            SVCc.Send(Terminal, "RUNS_COUNT" & ChrW(1) & GUID & "|" & value & ChrW(1))
                        Next
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' The value is stored even if sending fails, because the catch only logs the error.
            _RunsCount = value
        End Set
    End Property
    Friend _RunsCount As Long = 0
    Friend IgnoreErrors As Boolean = False
  
  Class SheduleParams
    Friend Days As Boolean()
    Friend Hours As Boolean()
    Friend Property Period As Integer
      Get
        Return _Period
      End Get
      Set(value As Integer)
        _Period = value
      End Set
    End Property
    ''' <summary>
    ''' Period defaults to 60, but both constructors overwrite it.
    ''' </summary>
    Private _Period As Integer = 60
    Friend Enabled As Boolean

    Public Sub New(Days_ As Boolean(), Hours_ As Boolean(), Period_ As Integer)
      MyBase.New()
      Period = Period_
      Days = Days_
      Hours = Hours_

    End Sub
  End Class
  Friend Sheduler As SheduleParams
  Private _GUID As Long
  Public Property GUID As Long
    Get
      Return _GUID
    End Get
    Set(value As Long)
      ' Values below 10000, including 0 and negative values, are replaced by a 14-digit random
      ' number.
      If value < 10000 Then
        _GUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
      Else
        _GUID = value
      End If

    End Set
  End Property
  Public Sub New(Name_ As String, Text_ As String, Period_ As Integer, LastRun_ As DateTime, RunsCount_ As Long, Enabled_ As Boolean, GUID_ As Long, Days_ As Boolean(), Hours_ As Boolean())
    MyBase.New()
    Dim DDD(30) As Boolean
    Dim HHH(23) As Boolean
    ' This default schedule has 31 day flags and 24 hour flags with period 1; the next line
    ' immediately replaces it with one built from the arguments.
    Sheduler = New SheduleParams(DDD, HHH, 1)
    Sheduler = New SheduleParams(Days_, Hours_, Period_)
    Name = Name_
    Text = Text_
    LastRun = LastRun_
    GUID = GUID_
    ' RunsCount is assigned after GUID so the RUNS_COUNT message carries the final GUID. Because
    ' it goes through the setter, it can already send that message during construction.
    RunsCount = RunsCount_
    Sheduler.Enabled = Enabled_

    End Sub

    ''' <summary>
    ''' This is the minimal constructor: all 31 day flags and 24 hour flags are False, the period is
    ''' 1, Name and Text stay empty, and Enabled stays False.
    ''' </summary>
    Public Sub New(GUID_ As Long)
    Dim DDD(30) As Boolean
    Dim HHH(23) As Boolean
    Sheduler = New SheduleParams(DDD, HHH, 1)
    GUID = GUID_

    End Sub
End Class
End Namespace
