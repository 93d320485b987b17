Namespace ZentaLia
Partial Class AddScript
    ''' <summary>
    ''' The quoted strings of one line, as zones relative to the line's start.
    ''' </summary>
    Friend Function FillBlindZones(ByVal Line As String) As List(Of BlindZone)
        Dim Result As New List(Of BlindZone)
        Dim Qou As Integer = InStr(1, Line, Chr(34))
        Do While Qou > 0
            Dim Pos2 As Integer = InStr(Qou + 1, Line, Chr(34))
            If Pos2 = 0 Then Exit Do
            Result.Add(New BlindZone(CStr(Qou - 1), CStr(Pos2)))
            Qou = InStr(Pos2 + 1, Line, Chr(34))
        Loop
        Return Result
    End Function

    ''' <summary>
    ''' True when Pos lies inside one of the zones; with IncludeEnd the position just past a zone
    ''' counts as inside too.
    ''' </summary>
    Friend Function IsBlindZone(ByVal Zones As List(Of BlindZone), ByVal Pos As Integer, ByVal IncludeEnd As Boolean) As Boolean
        For Each Z In Zones
            If Pos >= Z.StartPos AndAlso (Pos < Z.StopPos OrElse (IncludeEnd AndAlso Pos = Z.StopPos)) Then Return True
        Next
        Return False
    End Function
End Class
End Namespace
