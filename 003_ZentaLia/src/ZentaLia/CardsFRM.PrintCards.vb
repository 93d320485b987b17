Imports System.Drawing.Printing

Namespace ZentaLia
Partial Friend Class CardsFRM

    ''' <summary>
    ''' Prints the selected cards: each row becomes a card of NewCards (login, password, amount,
    ''' tariff, number, group) and the print dialog starts the print.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs)
        Try
            If CardsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim A(CardsList.SelectedIndices.Count - 1) As Integer
            CardsList.SelectedIndices.CopyTo(A, 0)
            NewCards.Clear()
            For Each I In A
                Dim Item As ListViewItem = CardsList.Items(I)
                Dim IsDays As Boolean = CStr(Item.SubItems(3).Tag) = "1"
                NewCards.Add(New NewCrendentials(Item.SubItems(1).Text, Item.SubItems(2).Text, Item.SubItems(3).Text, CStr(Item.SubItems(3).Tag),
                                                 Item.SubItems(9).Text, Item.SubItems(0).Text, IsDays, Item.SubItems(10).Text))
            Next
            NowPrintingP = 0
            If PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                PrintDocument1.DocumentName = My.Application.Info.AssemblyName
                PrintDocument1.PrinterSettings = PrintDialog1.PrinterSettings
                PrintDocument1.Print()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the cards of NewCards from NowPrintingP on, as many as fit the page in rows of
    ''' CardWidth by CardHeight: the card image (CardImg.dat) or a frame, and each element of
    ''' MyPrintInfo that is to be printed (the captions with their texts, the values with the
    ''' card's data: number, amount, login, password, tariff). More pages follow while cards are
    ''' left; after the last page NowPrintingP is back at 0.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Try
            Dim W As Integer = Math.Max(MyParams.CardsConfig.CardWidth, 1)
            Dim H As Integer = Math.Max(MyParams.CardsConfig.CardHeight, 1)
            Dim Area As Rectangle = e.MarginBounds
            Dim Cols As Integer = Math.Max(Area.Width \ W, 1)
            Dim Rows As Integer = Math.Max(Area.Height \ H, 1)
            Dim CardImage As Image = Nothing
            If IO.File.Exists(PreparePath(ConfPath & "\CardImg.dat")) Then
                CardImage = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(PreparePath(ConfPath & "\CardImg.dat"))))
            End If
            For R As Integer = 0 To Rows - 1
                For C As Integer = 0 To Cols - 1
                    If NowPrintingP >= NewCards.Count Then Exit For
                    Dim Card As NewCrendentials = NewCards(NowPrintingP)
                    Dim X As Integer = Area.Left + C * W, Y As Integer = Area.Top + R * H
                    If Not IsNothing(CardImage) Then
                        e.Graphics.DrawImage(CardImage, New Rectangle(X, Y, W, H))
                    Else
                        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(X, Y, W - 1, H - 1))
                    End If
                    With MyPrintInfo
                        PrintItem(e.Graphics, X, Y, .CardNVisible, .CardNText, .CardNFont, .CardNColor, .CardNPoint)
                        PrintItem(e.Graphics, X, Y, .NominalVisible, .NominalText, .NominalFont, .NominalColor, .NominalPoint)
                        PrintItem(e.Graphics, X, Y, .LoginVisible, .LoginText, .LoginFont, .LoginColor, .LoginPoint)
                        PrintItem(e.Graphics, X, Y, .PasswordVisible, .PasswordText, .PasswordFont, .PasswordColor, .PasswordPoint)
                        PrintItem(e.Graphics, X, Y, .TarifVisible, .TarifText, .TarifFont, .TarifColor, .TarifPoint)
                        PrintItem(e.Graphics, X, Y, .CardNValueVisible, Card.Num, .CardNValueFont, .CardNValueColor, .CardNValuePoint)
                        PrintItem(e.Graphics, X, Y, .NominalValueVisible, Card.Ballance & If(Card.IsDays, "", " " & MyParams.CurrencyName), .NominalValueFont, .NominalValueColor, .NominalValuePoint)
                        PrintItem(e.Graphics, X, Y, .LoginValueVisible, Card.Login, .LoginValueFont, .LoginValueColor, .LoginValuePoint)
                        PrintItem(e.Graphics, X, Y, .PasswordValueVisible, Card.Pass, .PasswordValueFont, .PasswordValueColor, .PasswordValuePoint)
                        PrintItem(e.Graphics, X, Y, .TarifValueVisible, Card.ToG, .TarifValueFont, .TarifValueColor, .TarifValuePoint)
                    End With
                    NowPrintingP += 1
                Next
                If NowPrintingP >= NewCards.Count Then Exit For
            Next
            e.HasMorePages = NowPrintingP < NewCards.Count
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            e.HasMorePages = False
        End Try
        If Not e.HasMorePages Then NowPrintingP = 0
    End Sub

    ''' <summary>
    ''' One element of the card at the card's corner (X, Y): its text at its point, in its font
    ''' and colour, when it is to be printed.
    ''' </summary>
    Private Sub PrintItem(G As Graphics, X As Integer, Y As Integer, Visible As Boolean, Text As String, ItemFont As Font, ItemColor As Color, P As Point)
        If Not Visible OrElse String.IsNullOrEmpty(Text) OrElse IsNothing(ItemFont) Then Exit Sub
        Using B As New SolidBrush(ItemColor)
            G.DrawString(Text, ItemFont, B, X + P.X, Y + P.Y)
        End Using
    End Sub

End Class
End Namespace
