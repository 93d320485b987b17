' The client list's search: the variants of the filter box's text and the match of a client
' (AcceptFilter, Core.AcceptFilter.vb). Both consoles build this file and Core.AcceptFilter.vb.
Partial Module Core
    Friend LastUsers As List(Of Long) 'Последние операторы

    ''' <summary>
    ''' True if any variant occurs inside SearchText. Upper-casing writes back into the caller's
    ''' list.
    ''' </summary>
    Friend Function CheckFilter(ByVal Variants As List(Of String), ByVal SearchText As String, Optional ByVal UpperCase As Boolean = False) As Boolean
        Try
            If UpperCase Then
                For i As Integer = 0 To Variants.Count - 1
                    Variants(i) = Variants(i).ToUpper
                Next
                SearchText = SearchText.ToUpper
            End If
            For Each var As String In Variants
                If SearchText.Contains(var) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
            ' An error counts as a match.
            Return True
        End Try
    End Function
    ''' <summary>
    ''' With MultiSearchFilter, splits on ';' except where IsBlindZone reports one, drops quotes and
    ''' empty pieces. For example, "a; b;;c" gives a, b and c and sets MultiSearchFinded. Otherwise
    ''' MultiSearchFinded keeps the caller's value.
    ''' </summary>
    Friend Function GetFilterVarianArray(ByVal FilterUsers As String, ByRef MultiSearchFinded As Boolean) As String()
        Try
            Dim tRet As New List(Of String)
            If Not MyParams.MultiSearchFilter Then
                AddQueryTofilter(tRet, FilterUsers.Trim)
            Else
                Dim BZs As List(Of BlindZone) = FillBlindZones(FilterUsers)
                Dim _Filters As New List(Of String)
                Dim StartI As Integer = 0
                For ir As Integer = 0 To FilterUsers.Length - 1
                    If FilterUsers(ir) = ";"c Then
                        If Not IsBlindZone(BZs, ir, True) Then
                            Dim tSpl = Mid(FilterUsers, StartI + 1, ir - StartI).Trim.Replace("""", "")
                            If tSpl.Length > 0 Or FilterUsers.Length = 0 Then
                                _Filters.Add(tSpl)
                            End If
                            StartI = ir + 1
                        End If
                    End If
                Next
                Dim FncS = Mid(FilterUsers, StartI + 1).Trim.Replace("""", "")
                If FncS.Length > 0 Or FilterUsers.Length = 0 Then
                    _Filters.Add(FncS)
                End If
                For Each res As String In _Filters
                    AddQueryTofilter(tRet, res)
                Next
                MultiSearchFinded = _Filters.Count > 1
            End If
            ' The raw input is always among the results.
            If tRet.IndexOf(FilterUsers) < 0 Then
                tRet.Add(FilterUsers)
            End If
            Return tRet.ToArray
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
            Return {}
        End Try
    End Function
    ''' <summary>
    ''' Adds the trimmed text, its forward and reverse ReplacerArray forms, and both with Ё folded
    ''' to Е, skipping duplicates.
    ''' </summary>
    Friend Sub AddQueryTofilter(ByVal Ret As List(Of String), ByVal FilterRes As String)
        Try
            FilterRes = FilterRes.Trim
            If Ret.IndexOf(FilterRes) < 0 Then
                Ret.Add(FilterRes)
            End If
            Dim ETemp As String = FilterRes
            Dim ETemp2 As String = FilterRes
            ' Pairs are applied one after another, so each replacement sees the output of the
            ' earlier ones.
            For i As Integer = 0 To ReplacerArray.Length - 1
                ETemp = ETemp.Replace(ReplacerArray(i)(0), ReplacerArray(i)(1))
            Next
            ETemp = ETemp.Replace("Ё", "Е")
            ' Back from Cyrillic the full stop goes first and the last pair ("/.") is left out, so
            ' the "." made from "Ю" stays a full stop.
            ETemp2 = ETemp2.Replace(".", "/")
            For i As Integer = 0 To ReplacerArray.Length - 2
                ETemp2 = ETemp2.Replace(ReplacerArray(i)(1), ReplacerArray(i)(0))
            Next
            ETemp2 = ETemp2.Replace("Ё", "Е")
            If Ret.IndexOf(ETemp) < 0 Then
                Ret.Add(ETemp)
            End If
            If ETemp2 <> ETemp Then
                If Ret.IndexOf(ETemp2) < 0 Then
                    Ret.Add(ETemp2)
                End If
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Module
