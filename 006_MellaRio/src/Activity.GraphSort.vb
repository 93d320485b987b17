' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity

    ''' <summary>
    ''' Orders the graph's sort keys by amount, smallest first.
    ''' </summary>
    Private Function mx(a As SortArr, b As SortArr) As Integer
        Return Decimal.Compare(a.val_int, b.val_int)
    End Function

End Class
#If Mikrotik Then
End Namespace
#End If
