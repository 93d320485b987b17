' Scans the rows of Cards from StartIndex to StopIndex inclusive and appends to CardsIndixes the
' index of each row where one of the searched columns matches Search_Str. Result counts the rows
' handled, and Finished is set once the scan ends, so a caller that splits the rows among several
' instances can poll both fields. CardsIndixes must already exist before GoSort runs.
Namespace ZentaLia
    Public Class CardsSorter

        Public SearchBOX, Search_Str As String
        Public SeriesFilter As List(Of Integer)
        Public AlternativeSearch As Boolean
        Public Cards As List(Of Object())
        Public CardsIndixes As List(Of Integer)
        Public StartIndex As Int64 = 0, StopIndex As Int64 = 0
        Public Result As Int64 = 0
        Public Finished As Boolean

        Sub New()

            SearchBOX = ""
            Search_Str = ""

        End Sub


        Friend Sub GoSort()
            On Error Resume Next

            ' The search is skipped when SearchBOX is empty or equals Core.Strings(127); Result
            ' then keeps its starting value, but Finished is still set.
            If SearchBOX <> Core.Strings(127) And SearchBOX <> "" Then

                ' Column positions searched in each row. The first matching column ends the inner
                ' loop, so a row index is added at most once.
                Dim TmpCards() As Integer = {0, 1, 2, 3, 4, 6, 8, 9, 12}

                For i As Integer = StartIndex To StopIndex

                    ' When SeriesFilter is non-empty, rows whose column 12 value is not in it are
                    ' counted in Result but never searched.
                    If SeriesFilter IsNot Nothing AndAlso SeriesFilter.Count > 0 AndAlso SeriesFilter.IndexOf(Cards(i)(12)) <= -1 Then
                        Result += 1
                        Continue For
                    End If

                    For Each j In TmpCards

                        If AlternativeSearch Then

                            ' Plain substring test, case-sensitive: Search_Str "ab" matches "cabd"
                            ' but not "AB".
                            If Cards(i)(j) IsNot Nothing AndAlso Not IsDBNull(Cards(i)(j)) AndAlso Cards(i)(j).ToString.Contains(Search_Str) Then

                                CardsIndixes.Add(i)
                                Exit For

                            End If

                        Else
                            ' VB Like pattern test: Search_Str "*ab?" matches "xxabc", because *
                            ' takes any run of characters and ? takes exactly one.
                            If Cards(i)(j) IsNot Nothing AndAlso Not IsDBNull(Cards(i)(j)) AndAlso Cards(i)(j) Like Search_Str Then

                                CardsIndixes.Add(i)
                                Exit For

                            End If
                        End If

                    Next

                    Result += 1

                Next

            End If

            Finished = True

        End Sub

    End Class
End Namespace
