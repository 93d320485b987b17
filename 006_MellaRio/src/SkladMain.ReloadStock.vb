Partial Friend Class SkladMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reloads the stock from the database and shows it again through the current filter.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        ReloadStock()
    End Sub

    ''' <summary>
    ''' The stock read again from the database and shown through the current filter (the reload
    ''' button, and the server's REFRESH_STOCK for an open window).
    ''' </summary>
    Friend Sub ReloadStock()
        Try
            If CheckDB(SQLobj, NowClosing) Then
                ReadStockAgain(SQLobj)
                StockList2.Objects = MyParams.StockItems
                FillList()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

End Class
