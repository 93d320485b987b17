Namespace ZentaLia
Partial Class Activity

    ''' <summary>
    ''' Orders the graph's sort keys by amount, smallest first.
    ''' </summary>
    Private Function mx(a As SortArr, b As SortArr) As Integer
        Return Decimal.Compare(a.val_int, b.val_int)
    End Function

End Class
End Namespace
