Namespace ZentaLia
Partial Friend Class CardsFRM

    ''' <summary>
    ''' Reads one element of the card layout string (X||Y||Visible||font name||font size||style
    ''' flags||ARGB colour[||text]) into the given fields; the style flags are those of FontStyle.
    ''' Nothing changes when the part is missing or does not parse.
    ''' </summary>
    Private Sub ReadPrintItem(Parts() As String, Index As Integer, ByRef Point As Point, ByRef Visible As Boolean, ByRef ItemFont As Font, ByRef ItemColor As Color, ByRef Text As String)
        Try
            If Index >= Parts.Length Then Exit Sub
            Dim F() As String = Split(Parts(Index), "||")
            If F.Length < 7 Then Exit Sub
            Point = New Point(CInt(F(0)), CInt(F(1)))
            Visible = CBool(F(2))
            ItemFont = New Font(F(3), CSng(F(4)), CType(CInt(F(5)), FontStyle))
            ItemColor = Color.FromArgb(CInt(F(6)))
            If F.Length > 7 Then Text = F(7)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
End Namespace
