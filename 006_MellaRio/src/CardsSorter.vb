''' <summary>
''' Scans cards StartIndex to StopIndex inclusive and adds each index whose listed columns match
''' Search_Str, by substring or Like pattern, to CardsIndixes. A non-empty SeriesFilter skips cards
''' whose column 12 is not in it. Result counts every card scanned, including skipped ones. Finished
''' is set even after an error.
''' </summary>
Public Class CardsSorter
    Public SearchBOX As String = ""
    Public Search_Str As String = ""
    Public SeriesFilter As List(Of Integer)
    Public AlternativeSearch As Boolean
    Public Cards As List(Of Object())
    Public CardsIndixes As List(Of Integer)
    Public StartIndex As Long = 0
    Public StopIndex As Long = 0
    Public Result As Long = 0
    Public Finished As Boolean
    Friend Sub GoSort()
        Try
            ' When the box is empty or equals Strings(127), nothing is scanned and Result stays
            ' zero.
            If SearchBOX <> Strings(127) And SearchBOX <> "" Then
                For i1 As Integer = StartIndex To StopIndex
                    If SeriesFilter.Count > 0 Then
                        If SeriesFilter.IndexOf(CInt(Cards(i1)(12))) > -1 Then
                        Else
                            GoTo CardNxt1
                        End If
                    End If
                    ' Exit For stops at the first matching column, so each card is added once.
                    For Each i As Integer In {0, 1, 2, 3, 4, 6, 8, 9, 12}
                        If AlternativeSearch Then
                            If Cards(i1)(i).ToString.Contains(Search_Str) Then
                                CardsIndixes.Add(i1)
                                Exit For
                            End If
                        Else
                            If Cards(i1)(i) Like Search_Str Then
                                CardsIndixes.Add(i1)
                                Exit For
                            End If
                        End If
                    Next
CardNxt1:
                    Result += 1
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Finished = True
    End Sub
End Class
