Namespace ZentaLia
''' <summary>
''' A stretch of a script line that the syntax colouring leaves alone: a quoted string, from its
''' opening quote (0-based StartPos) to just past its closing quote (StopPos).
''' </summary>
Friend Class BlindZone
    Friend StartPos As Integer
    Friend StopPos As Integer

    Friend Sub New(ByVal StartPos_ As String, ByVal StopPos_ As String)
        StartPos = CInt(StartPos_)
        StopPos = CInt(StopPos_)
    End Sub
End Class

End Namespace
