' Backs the SMS cards, LANs, tariffs and deny list views of this form. Those views are virtual
' lists over collections in Core.MyParams, so every handler that adds or removes entries resets
' the matching VirtualListSize afterwards. LAN and tariff rows are reordered by drag and drop.
' ItemDrag packs the selected rows' Tag strings, DragEnter accepts only that string format, and
' DragDrop turns the drop point into a row offset for the move routines. SMS card tests and status
' queries run on separate STA threads, so the UI is not blocked.
Imports Ionic.Zip
Imports System.Threading

Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms

    Friend FirstCardsShown As Boolean = False
    Friend CtrlDown As Boolean = False
    Friend NowBlockedWindow As Boolean = False

    Friend SelectAfeterShow As String = ""
    Friend SelectAfeterShow2 As String = ""

    Friend UsrsList As New List(Of User)

    ''' <summary>
    ''' Upper bound 9999 gives each of these flag arrays 10000 entries, indices 0 to 9999.
    ''' </summary>
    Friend GlobalServicesState(9999) As Boolean
    Friend GlobalServicesColor(9999) As Boolean
    Friend GlobalDrawedCheckBoxes(9999) As Boolean

    ''' <summary>
    ''' Declared WithEvents so handlers elsewhere in the partial class can bind with Handles
    ''' Timer1.Tick.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Starts at Date.MinValue, which is earlier than any real time.
    ''' </summary>
    Dim LastRefCards As Date = Date.MinValue
    Private LansListA As New List(Of ListViewItem)

    Friend Sub New()
        ' Any error from ReadTranslation or InitializeComponent is skipped, and construction goes
        ' on with whatever was built.
        On Error Resume Next
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
        components_ = components
    End Sub

#Region "Context"

    ''' <summary>
    ''' Deletes the selected SMS cards after the user confirms; declining leaves everything
    ''' untouched.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        On Error Resume Next
        If Core.GetYesOrNo = False Then
            Exit Sub
        End If
        With CardsList
            .BeginUpdate()
            ' Walks the selection from last to first and locates each card by its row text, not by
            ' its position.
            For i As Int32 = .SelectedIndices.Count - 1 To 0 Step -1

                ' A negative result means no card matched that text, so the row is skipped.
                Dim Raz As Int32 = FindIndexCore.FindSMSCardIndex(.Items(.SelectedIndices(i)).Text, "")
                If Raz >= 0 Then
                    If Core.MyParams.SMSCards(Raz).Active = True Then
                        ' The active flag is handed to the card that will be at index 0 once the
                        ' active card is removed.
                        Core.MyParams.SMSCards(If(Raz = 0, 1, 0)).Active = True
                    End If
                    Core.MyParams.SMSCards.RemoveAt(Raz)
                End If

            Next
            ' The virtual list must be shrunk to the new card count, or it would ask for rows past
            ' the end of SMSCards.
            .VirtualListSize = Core.MyParams.SMSCards.Count
            .EndUpdate()
        End With
    End Sub

    Private Sub ПротестироватьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПротестироватьКарточкуToolStripMenuItem.Click
        Dim WorkThread As Thread
        ' With nothing selected there is no card to test, so no thread is started.
        If CardsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim SMS As New SMS
        ' APIKey receives the card of the selected row.
        SMS.APIKey = MyParams.SMSCards(CardsList.Items(CardsList.SelectedIndices(0)).Index)
        ' TestSMS runs on its own thread, so the click returns immediately while the test
        ' proceeds.
        WorkThread = New Thread(AddressOf SMS.TestSMS)
        WorkThread.SetApartmentState(ApartmentState.STA)
        WorkThread.Start()

    End Sub

    Private Sub СтатусОтправленыхSMSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СтатусОтправленыхSMSToolStripMenuItem.Click
        Dim WorkThread As Thread
        Dim SMS As New SMS
        ' Same hand-off as the test handler: the worker gets the selected card in APIKey.
        SMS.APIKey = MyParams.SMSCards(CardsList.Items(CardsList.SelectedIndices(0)).Index)
        ' GetSMSInfo runs on its own STA thread, like the test handler.
        WorkThread = New Thread(AddressOf SMS.GetSMSInfo)
        WorkThread.SetApartmentState(ApartmentState.STA)
        WorkThread.Start()

    End Sub

#End Region
#Region "Lans"

    Private Sub LansList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LansList.ColumnClick
        NeedDoubleBuffer = True
    End Sub

    Private Sub LansList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LansList.DoubleClick
        ' Double-clicking a LAN row reuses the ToolStripMenuItem8 handler, with that menu item as
        ' sender.
        ToolStripMenuItem8_Click(ToolStripMenuItem8, Nothing)
    End Sub

    Private Sub LansList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LansList.DragDrop
        On Error Resume Next
        Dim Items() As String = e.Data.GetData("System.String")
        Dim R As New Rectangle
        ' GetWindowRect yields the list's screen origin. Subtracting it maps the cursor into list
        ' coordinates; for example, a cursor at (500, 300) over a list at (420, 250) gives (80,
        ' 50).
        GetWindowRect(Me.LansList.Handle, R)
        Dim pos_x As Single = Cursor.Position.X - R.X
        Dim pos_y As Single = Cursor.Position.Y - R.Y
        Dim SelectedItem As ListViewItem = Me.LansList.GetItemAt(pos_x, pos_y)

        ' A drop on empty space finds no item, so nothing moves.
        If Not IsNothing(SelectedItem) Then
            Dim Current As Int32 = Me.LansList.SelectedIndices(0)
            Dim Distance As Int32 = 0

            ' The signed row offset from the first selected row to the drop target. Dragging row 2
            ' onto row 5 gives 3, and onto row 0 gives -2.
            Distance = SelectedItem.Index - Current

            MoveLanList(Distance)
        End If

    End Sub

    Private Sub LansList_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LansList.DragEnter
        ' Only the "System.String" format that ItemDrag produces is accepted; anything else shows
        ' no drop effect.
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub LansList_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles LansList.ItemDrag
        On Error Resume Next
        Dim indx As Int32
        Dim I As String = ""
        ' Sized to the selection count; each selected row contributes its Tag string in
        ' SelectedIndices order.
        Dim Items(LansList.SelectedIndices.Count - 1) As String
        Dim i1 As Int32 = 0

        Dim A() As Int32 = New Int32(LansList.SelectedIndices.Count - 1) {}
        LansList.SelectedIndices.CopyTo(A, 0)
        For Each indx In A
            Items(i1) = LansList.Items(indx).Tag
            i1 += 1
        Next
        ' The drag uses the same "System.String" format that DragEnter checks for.
        sender.DoDragDrop(New DataObject("System.String", Items), DragDropEffects.Copy)
    End Sub

#End Region
#Region "Tarifs"

    Private Sub TarifsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles TarifsList.ColumnClick
        NeedDoubleBuffer = True
    End Sub

    Private Sub GroupsList_DoubleClick1(ByVal sender As Object, ByVal e As System.EventArgs) Handles TarifsList.DoubleClick
        ИзменитьToolStripMenuItem_Click(ИзменитьToolStripMenuItem, Nothing)
    End Sub

    ''' <summary>
    ''' Same position-to-offset logic as the LAN drop, but the offset goes to MoveTarif.
    ''' </summary>
    Private Sub TarifsList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TarifsList.DragDrop
        On Error Resume Next
        Dim Items() As String = e.Data.GetData("System.String")
        Dim R As New Rectangle
        GetWindowRect(Me.TarifsList.Handle, R)
        Dim pos_x As Single = Cursor.Position.X - R.X
        Dim pos_y As Single = Cursor.Position.Y - R.Y
        Dim SelectedItem As ListViewItem = Me.TarifsList.GetItemAt(pos_x, pos_y)

        If Not IsNothing(SelectedItem) Then
            Dim Current As Int32 = Me.TarifsList.SelectedIndices(0)
            Dim Distance As Int32 = 0

            Distance = SelectedItem.Index - Current

            MoveTarif(Distance)
        End If

    End Sub

    Private Sub TarifsList_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TarifsList.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Same packing as the LAN drag: the Tag strings of the selected tariff rows.
    ''' </summary>
    Private Sub TarifsList_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TarifsList.ItemDrag
        On Error Resume Next
        Dim indx As Int32
        Dim I As String = ""
        Dim Items(TarifsList.SelectedIndices.Count - 1) As String
        Dim i1 As Int32 = 0

        Dim A() As Int32 = New Int32(TarifsList.SelectedIndices.Count - 1) {}
        TarifsList.SelectedIndices.CopyTo(A, 0)
        For Each indx In A
            Items(i1) = TarifsList.Items(indx).Tag
            i1 += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", Items), DragDropEffects.Copy)
    End Sub

#End Region
#Region "Cards"

    Private Sub CardsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles CardsList.ColumnClick
        NeedDoubleBuffer = True
    End Sub

    Private Sub CardsList_DoubleClick1(ByVal sender As Object, ByVal e As System.EventArgs) Handles CardsList.DoubleClick
        ' Forwards the double-click to ToolStripMenuItem1_Click, with the list as sender.
        ToolStripMenuItem1_Click(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Despite its name, this handles TarifsList. It builds each requested row from
    ''' Core.MyParams.Tarifs at e.ItemIndex; if that fails, e.Item stays unset.
    ''' </summary>
    Private Sub GroupsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles TarifsList.RetrieveVirtualItem
        On Error Resume Next
        e.Item = GetTarifLVI(Core.MyParams.Tarifs(e.ItemIndex))
    End Sub

#End Region

#Region "Deny List"

    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        On Error Resume Next
        Dim NDENY As Settings.DenyListInfo = AskDeny(Nothing)
        ' AskDeny returning Nothing ends the handler with no change to DenyList.
        If IsNothing(NDENY) Then Exit Sub
        Core.MyParams.DenyList.Add(NDENY)
        ' The virtual list grows by one so the new entry becomes visible.
        DenyList.VirtualListSize = Core.MyParams.DenyList.Count
        ' NeedToResend_Denys is set only when SVCc exists.
        If IsNothing(ServiceBG_Core.SVCc) = False Then
            NeedToResend_Denys = True
        End If
    End Sub

    Private Sub ToolStripMenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem10.Click
        ' Removal is delegated entirely to RemoveDenyList.
        RemoveDenyList()
    End Sub

#End Region

    ''' <summary>
    ''' Upper bound 999 gives 1000 flags, indices 0 to 999.
    ''' </summary>
    Friend SVC_TMP(999) As Boolean

End Class
End Namespace
