' Builds the card list's filter drop-downs, draws rows of the virtual card list and totals the
' selected rows. Each time the split button opens, the selling-point submenu (item 5) and the
' series submenu (item 6) are emptied and rebuilt. Each entry is checked when its value is already
' in SellPointsFilter or SeriesFilter. Clicking an entry toggles that value in the shared list and
' calls MakeFilter to reapply the filter. Rows and selection totals both read Cards through
' CardsIndixes, so a list index maps to a card row.
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Namespace ZentaLia
Partial Friend Class CardsFRM
    Inherits System.Windows.Forms.Form


    Private Sub ToolStripSplitButton1_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripSplitButton1.DropDownOpening
        On Error Resume Next
        Dim t As Date = Now
        Dim SeriesMenuItems() As ToolStripMenuItem
        Dim CardSeriesCB As New ComboBox

        Dim PointsMenuItems() As ToolStripMenuItem

        Dim PointsMenuItemsList As New List(Of ToolStripItem)
        Dim i As Integer
        ' The combo box is never shown. It only receives the series list from FillCardSeries and
        ' is disposed once the menu items are built.
        FillCardSeries(CardSeriesCB, Ret, 2)
        ' Both submenus are cleared before they are refilled, so opening the menu again does not
        ' duplicate entries.
        CType(ToolStripSplitButton1.DropDownItems(5), ToolStripMenuItem).DropDownItems.Clear()
        CType(ToolStripSplitButton1.DropDownItems(6), ToolStripMenuItem).DropDownItems.Clear()

        i = (Now - t).TotalMilliseconds
        ' With no series, the upper bound is -1 and the array is empty. The loop then does
        ' nothing, and the length check below skips AddRange.
        ReDim SeriesMenuItems(CardSeriesCB.Items.Count - 1)
        For j = 0 To CardSeriesCB.Items.Count - 1
            SeriesMenuItems(j) = New ToolStripMenuItem
            SeriesMenuItems(j).Text = CardSeriesCB.Items(j)
            SeriesMenuItems(j).Checked = (SeriesFilter.IndexOf(CardSeriesCB.Items(j)) > -1)
            ' Tag holds the series as an Integer, and menuItem3_Click adds or removes exactly this
            ' value in SeriesFilter.
            SeriesMenuItems(j).Tag = CInt(CardSeriesCB.Items(j))
            SeriesMenuItems(j).Image = If((SeriesFilter.IndexOf(SeriesMenuItems(j).Tag) > -1), My.Resources.Series2, My.Resources.Series3)
            AddHandler SeriesMenuItems(j).Click, AddressOf menuItem3_Click
        Next
        ReDim PointsMenuItems(MyParams.SellingPoints.Count - 1)
        For j = 0 To MyParams.SellingPoints.Count - 1
            PointsMenuItems(j) = New ToolStripMenuItem
            PointsMenuItems(j).Text = MyParams.SellingPoints(j).Name
            PointsMenuItems(j).Checked = (SellPointsFilter.IndexOf(MyParams.SellingPoints(j).GUID) > -1)
            ' Tag holds the selling point GUID, the value that menuItem2_Click stores in
            ' SellPointsFilter.
            PointsMenuItems(j).Tag = MyParams.SellingPoints(j).GUID
            PointsMenuItems(j).Image = If((SellPointsFilter.IndexOf(PointsMenuItems(j).Tag) > -1), My.Resources.shopping_basketyellow_4830_2, My.Resources.shopping_basketyellow_4830)
            AddHandler PointsMenuItems(j).Click, AddressOf menuItem2_Click
        Next
        ' The parent items show the "active" image when at least one filter of their kind is set,
        ' even while their submenus are closed.
        ToolStripSplitButton1.DropDownItems(5).Image = If((SellPointsFilter.Count > 0), My.Resources.shopping_basketyellow_4830_2, My.Resources.shopping_basketyellow_4830)
        ToolStripSplitButton1.DropDownItems(6).Image = If((SeriesFilter.Count > 0), My.Resources.Series2, My.Resources.Series3)
        If Not IsNothing(SeriesMenuItems) Then
            If SeriesMenuItems.Length > 0 Then
                CType(ToolStripSplitButton1.DropDownItems(6), ToolStripMenuItem).DropDownItems.AddRange(SeriesMenuItems)
            End If
        End If
        If Not IsNothing(PointsMenuItems) Then
            If PointsMenuItems.Length > 0 Then
                CType(ToolStripSplitButton1.DropDownItems(5), ToolStripMenuItem).DropDownItems.AddRange(PointsMenuItems)
            End If
        End If

        CardSeriesCB.Dispose()
        CardSeriesCB = Nothing
        i = (Now - t).TotalMilliseconds
    End Sub

    ''' <summary>
    ''' Toggles one series in SeriesFilter. Checked and list membership flip together, so the two
    ''' stay in step. Sender is accessed late-bound. Under On Error Resume Next, a failing step is
    ''' skipped and MakeFilter still runs.
    ''' </summary>
    Private Sub menuItem3_Click(sender As Object, e As EventArgs)
        On Error Resume Next
        sender.checked = Not sender.checked
        If sender.checked Then
            SeriesFilter.Add(sender.tag)
        Else
            SeriesFilter.Remove(sender.tag)
        End If
        MakeFilter()
    End Sub

    ''' <summary>
    ''' Does the same for selling points: the GUID in Tag is added to or removed from
    ''' SellPointsFilter, and then the filter is rebuilt.
    ''' </summary>
    Private Sub menuItem2_Click(sender As Object, e As EventArgs)
        On Error Resume Next
        sender.checked = Not sender.checked
        If sender.checked Then
            SellPointsFilter.Add(sender.tag)
        Else
            SellPointsFilter.Remove(sender.tag)
        End If
        MakeFilter()
    End Sub


    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click
        ' The sales window gets this form through BackLink before it is shown.
        Dim c As New SellCards
        c.BackLink = Me
        c.Show()

    End Sub

    Private Sub CardsList_MouseDown(sender As Object, e As MouseEventArgs) Handles CardsList.MouseDown

    End Sub

    ''' <summary>
    ''' Builds a row of the virtual list from Cards (in the order of the SELECT in CardsFRM_Shown)
    ''' through CardsIndixes. The parameter column keeps the card type in its Tag and the next
    ''' column the stored parameter, as ИзменитьToolStripMenuItem_Click reads them back; a disabled
    ''' card is shown grey. A closing window (Cards dropped) still asks its focused row as the
    ''' list loses the focus: it gets an empty one.
    ''' </summary>
    Private Sub CardsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles CardsList.RetrieveVirtualItem
        If IsNothing(Cards) Then e.Item = New ListViewItem("") : Exit Sub
        Dim Card As Object() = Cards(CardsIndixes(e.ItemIndex))
        Dim CardType As Integer = CInt(Card(5))
        ' Val turns a non-numeric field into 0. A lookup that finds nothing leaves that column
        ' blank instead of failing.
        Dim TarifObj As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(Val(Card(9))))
        Dim GroupObj As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(Val(Card(13))))
        Dim PointObj As Settings.SellingPointInfo = FindSellingPointIndexFromGUID2(CLng(Val(Card(11))))
        ' For card type 1, column 3 shows Card(3) formatted by SpanDate; other types show the raw
        ' value. The type name is taken by index from NewCardFRM.CashNameCombo and is blank when
        ' the index is out of range.
        Dim LI As New ListViewItem(New String() {CStr(Card(0)), CStr(Card(1)), CStr(Card(2)),
                                                 If(CardType = 1, SpanDate(CSng(Val(Card(3)))), CStr(Card(3))), CStr(Card(4)),
                                                 If(CardType > -1 And CardType < NewCardFRM.CashNameCombo.Items.Count, CStr(NewCardFRM.CashNameCombo.Items(CardType)), ""),
                                                 CStr(Card(6)), CStr(Card(7)), CStr(Card(8)),
                                                 If(IsNothing(TarifObj), "", TarifObj.Name), If(IsNothing(GroupObj), "", GroupObj.Name),
                                                 If(IsNothing(PointObj), "", PointObj.Name), CStr(Card(12))}, 0)
        LI.SubItems(3).Tag = CardType
        LI.SubItems(4).Tag = CStr(Card(3))
        LI.ForeColor = If(CInt(Card(10)) = 0, Color.Gray, Color.Black)
        e.Item = LI
    End Sub
    ''' <summary>
    ''' Shows the count of selected cards, how many have a date in Card(7) and the sum of Card(3).
    ''' Date fields left at the default year 1 count as unused. For example, three selected rows
    ''' with values 10, 20 and 5, two of them dated, format Strings(128) with 3, 2 and 35, followed
    ''' by the currency name.
    ''' </summary>
    Private Sub CardsList_MouseClick(sender As Object, e As MouseEventArgs) Handles CardsList.MouseClick
        On Error Resume Next
        ' With nothing selected, the bound is -1, so the array is empty and the label is cleared.
        Dim TmpArr(CardsList.SelectedIndices.Count - 1) As Integer
        CardsList.SelectedIndices.CopyTo(TmpArr, 0)
        Dim Used As Long = 0
        Dim Total As Double = 0
        For Each ti As Integer In TmpArr
            If CType(Cards(CardsIndixes(ti))(7), Date).Year > 1 Then Used = Used + 1

            Total += Cards(CardsIndixes(ti))(3)
        Next
        If TmpArr.Length > 0 Then
            ToolStripStatusLabel3.Text = String.Format(Strings(128), TmpArr.Length, Used, Total) & " " & MyParams.CurrencyName
        Else
            ToolStripStatusLabel3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Holds one card's text fields. The constructor takes _IsDays before _Tog_, so callers must
    ''' pass the two ToG values in that order: Tog_ fills ToG and _Tog_ fills _ToG.
    ''' </summary>
    Private Class NewCrendentials
        Friend Login As String = ""
        Friend Pass As String = ""
        Friend Ballance As String = ""
        Friend CashName As String = ""
        Friend ToG As String = ""
        Friend _ToG As String = ""
        Friend Num As String = ""
        Friend IsDays As Boolean = False
        Public Sub New(Login_ As String, Pass_ As String, Ballance_ As String, CashName_ As String, Tog_ As String, Num_ As String, _IsDays As Boolean, _Tog_ As String)
            Login = Login_
            Pass = Pass_
            Ballance = Ballance_
            CashName = CashName_
            ToG = Tog_
            _ToG = _Tog_
            Num = Num_
            IsDays = _IsDays
        End Sub
    End Class


    ''' <summary>
    ''' Holds print layout for five card elements: number, nominal, login, password and tarif. Each
    ''' has a caption with text, plus a value, and each of these has its own position, font,
    ''' visibility and colour.
    ''' </summary>
    Friend Class CardPrintInfo
        Friend CardNPoint As System.Drawing.Point
        Friend CardNFont As System.Drawing.Font
        Friend CardNVisible As Boolean
        Friend CardNColor As System.Drawing.Color
        Friend CardNText As String
        Friend CardNValuePoint As System.Drawing.Point
        Friend CardNValueFont As System.Drawing.Font
        Friend CardNValueVisible As Boolean
        Friend CardNValueColor As System.Drawing.Color


        Friend NominalPoint As System.Drawing.Point
        Friend NominalFont As System.Drawing.Font
        Friend NominalVisible As Boolean
        Friend NominalColor As System.Drawing.Color
        Friend NominalText As String
        Friend NominalValuePoint As System.Drawing.Point
        Friend NominalValueFont As System.Drawing.Font
        Friend NominalValueVisible As Boolean
        Friend NominalValueColor As System.Drawing.Color


        Friend LoginPoint As System.Drawing.Point
        Friend LoginFont As System.Drawing.Font
        Friend LoginVisible As Boolean
        Friend LoginColor As System.Drawing.Color
        Friend LoginText As String
        Friend LoginValuePoint As System.Drawing.Point
        Friend LoginValueFont As System.Drawing.Font
        Friend LoginValueVisible As Boolean
        Friend LoginValueColor As System.Drawing.Color


        Friend PasswordPoint As System.Drawing.Point
        Friend PasswordFont As System.Drawing.Font
        Friend PasswordVisible As Boolean
        Friend PasswordColor As System.Drawing.Color
        Friend PasswordText As String
        Friend PasswordValuePoint As System.Drawing.Point
        Friend PasswordValueFont As System.Drawing.Font
        Friend PasswordValueVisible As Boolean
        Friend PasswordValueColor As System.Drawing.Color

        Friend TarifPoint As System.Drawing.Point
        Friend TarifFont As System.Drawing.Font
        Friend TarifVisible As Boolean
        Friend TarifColor As System.Drawing.Color
        Friend TarifText As String
        Friend TarifValuePoint As System.Drawing.Point
        Friend TarifValueFont As System.Drawing.Font
        Friend TarifValueVisible As Boolean
        Friend TarifValueColor As System.Drawing.Color
    End Class
End Class
End Namespace
