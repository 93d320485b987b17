Module JsonConversionExtensions
    ''' <summary>
    ''' The current call stack without its top two frames (this function and the trace itself).
    ''' </summary>
    Friend Function GetStackTrace() As String
        Try
            Dim tmpLst As New List(Of String)
            tmpLst.AddRange(Split(Environment.StackTrace, Environment.NewLine))
            tmpLst.RemoveRange(0, 2)
            Return Join(tmpLst.ToArray, Environment.NewLine)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
End Module
