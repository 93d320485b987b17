#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class UsrMessages

    ''' <summary>
    ''' Orders the tickets' sort keys by text (case ignored), by number and by date.
    ''' </summary>
    Private Function pj(a As SortArr, b As SortArr) As Integer
        Return CompareString(a.val_str, b.val_str)
    End Function

    Private Function pk(a As SortArr, b As SortArr) As Integer
        Return Decimal.Compare(a.val_int, b.val_int)
    End Function

    Private Function pl(a As SortArr, b As SortArr) As Integer
        Return CompareDate(a.val_date, b.val_date)
    End Function

    ''' <summary>
    ''' Runs this tickets window on the calling thread (a thread of its own, started for it), which
    ''' returns when the window is closed.
    ''' </summary>
    Friend Sub Loader()
        Try
            Application.Run(Me)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
