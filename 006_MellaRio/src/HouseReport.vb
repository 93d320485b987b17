' Drives a four-column address browser over cities, streets, houses and apartments, each a virtual
' ListView backed by a sorted string list. Each selection change stores the chosen city, street or
' house, sets MyStage and reruns HouseReport_Shown. That method rebuilds AddressComponents from
' every user's address and refills the columns up to the current stage, stepping down a level by
' itself when a level has exactly one entry. Apartment entries are "label||tag" strings, and the
' tag finds the user for the balance, edit and map actions, which the context menus enable by
' permission. Option Compare Text makes the string comparison operators in this file
' case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports System.Text

Class HouseReport
    ''' <summary>
    ''' Seven slots (0 to 6), refilled by GetAddressComponents. This code reads 0 for cities, 1 for
    ''' streets, 2 for houses and 3 for apartment "label||tag" entries.
    ''' </summary>
    Dim AddressComponents(6) As List(Of String)
    ''' <summary>
    ''' Depth of the current selection: -1 before any choice (only cities are filled), 0 city
    ''' chosen, 1 street chosen, 2 house chosen. HouseReport_Shown fills the columns up to this
    ''' stage.
    ''' </summary>
    Friend MyStage As Integer = -1
    ''' <summary>
    ''' Sorted copies that the RetrieveVirtualItem handlers index into, one per ListView. Each
    ''' virtual list's size is set from the matching AddressComponents count after the copy is
    ''' refilled.
    ''' </summary>
    Dim CitysItems As New List(Of String)
    Dim StreetsItems As New List(Of String)
    Dim HomesItems As New List(Of String)
    Dim KvartiraItems As New List(Of String)
    ''' <summary>
    ''' The current selection path. Choosing a higher level clears the lower ones so a stale street
    ''' or house is not used to filter the new city.
    ''' </summary>
    Dim CurCity As String = ""
    Dim CurStreet As String = ""
    Dim CurHome As String = ""
    ''' <summary>
    ''' Right arrow moves to the street column and selects its first row if nothing is selected, so
    ''' that column's SelectedIndexChanged handler can run.
    ''' </summary>
    Private Sub CitysList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles CitysList.KeyDown
        Try
            If e.KeyCode = Keys.Right Then
                StreetsList.Focus()
                If StreetsList.SelectedIndices.Count = 0 Then
                    StreetsList.SelectedIndices.Add(0)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Shared column-width handler for all four lists, called with the list as sender. It stretches
    ''' the single column to the list width minus 25 pixels and does nothing before the column
    ''' exists.
    ''' </summary>
    Private Sub UsersList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles CitysList.Resize
        Try

            If CType(sender, ListView).Columns.Count > 0 Then
                CType(sender, ListView).Columns(0).Width = CType(sender, ListView).Width - 25
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Virtual mode: the ListView asks for rows by index. An index past CitysItems throws, and the
    ''' handler then returns a blank row instead of failing the paint.
    ''' </summary>
    Private Sub CitysList_RetrieveVirtualItem(ByVal sender As Object,
                                              ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) _
        Handles CitysList.RetrieveVirtualItem
        Try
            e.Item = New ListViewItem(CitysItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub
    ''' <summary>
    ''' Handles the city column. It takes the selected city, drops the street and house, returns to
    ''' stage 0 and rebuilds the columns.
    ''' </summary>
    Private Sub UsersList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CitysList.SelectedIndexChanged
        Try
            If CitysList.SelectedIndices.Count > 0 Then
                CurCity = CitysList.Items(CitysList.SelectedIndices(0)).Text
                CurStreet = ""
                CurHome = ""
                MyStage = 0
                HouseReport_Shown(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Right and Left move focus to the neighbouring column and select its first row if none is
    ''' selected, the same pattern used in the other KeyDown handlers.
    ''' </summary>
    Private Sub StreetsList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles StreetsList.KeyDown
        Try
            If e.KeyCode = Keys.Right Then
                HomesList.Focus()
                If HomesList.SelectedIndices.Count = 0 Then
                    HomesList.SelectedIndices.Add(0)
                End If
            ElseIf e.KeyCode = Keys.Left Then
                CitysList.Focus()
                If CitysList.SelectedIndices.Count = 0 Then
                    CitysList.SelectedIndices.Add(0)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StreetsList_Resize(sender As Object, e As System.EventArgs) Handles StreetsList.Resize
        UsersList_Resize(sender, e)
    End Sub

    Private Sub HomesList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles HomesList.KeyDown
        Try
            If e.KeyCode = Keys.Right Then
                KvartiraList.Focus()
                If KvartiraList.SelectedIndices.Count = 0 Then
                    KvartiraList.SelectedIndices.Add(0)
                End If
            ElseIf e.KeyCode = Keys.Left Then
                StreetsList.Focus()
                If StreetsList.SelectedIndices.Count = 0 Then
                    StreetsList.SelectedIndices.Add(0)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub HomesList_Resize1(sender As Object, e As System.EventArgs) Handles HomesList.Resize
        UsersList_Resize(sender, e)
    End Sub

    ''' <summary>
    ''' Re-evaluated on every activation: the form stays disabled while Locked is set or the service
    ''' client is not connected.
    ''' </summary>
    Private Sub HouseReport_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Me.Enabled = (Locked = False) And (SVC_Connector.Tclient.Connected = True)
    End Sub

    Private Sub HouseReport_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Right Then
            StreetsList.Focus()
            If StreetsList.SelectedIndices.Count = 0 Then
                StreetsList.SelectedIndices.Add(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the city column focus unless one of the other three already has it, then refits every
    ''' column width to its list.
    ''' </summary>
    Private Sub HouseReport_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try
            If Not (StreetsList.Focused Or HomesList.Focused Or KvartiraList.Focused) Then CitysList.Focus()
            UsersList_Resize(CitysList, Nothing)
            UsersList_Resize(StreetsList, Nothing)
            UsersList_Resize(HomesList, Nothing)
            UsersList_Resize(KvartiraList, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the lists for the current stage. Each pass of the loop reads the address components
    ''' for CurCity and CurStreet, then refills the lists from the top level down to MyStage.
    ''' </summary>
    Private Sub HouseReport_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Try
            EnableDoubleBuffer(CitysList)
            EnableDoubleBuffer(HomesList)
            EnableDoubleBuffer(StreetsList)
            EnableDoubleBuffer(KvartiraList)
            ' BeginUpdate runs at the top of each pass, so every Continue Do must first call
            ' EndUpdate on all four lists to keep the calls paired.
            Do
                CitysList.BeginUpdate()
                HomesList.BeginUpdate()
                StreetsList.BeginUpdate()
                KvartiraList.BeginUpdate()
                GetAddressComponents(CurStreet, CurCity)
                Dim Tarray() As String = AddressComponents(0).ToArray
                System.Array.Sort(Of String)(Tarray)
                CitysItems.Clear()
                CitysItems.AddRange(Tarray)
                ' The city list is rebuilt on every call. When nothing is selected yet, the first
                ' city is picked.
                CitysList.VirtualListSize = AddressComponents(0).Count
                If (CitysList.SelectedIndices.Count = 0) And (CitysList.Items.Count > 0) Then
                    CitysList.SelectedIndices.Add(0)
                End If
                ' Stage 0 fills the streets and empties the house and apartment columns. With
                ' exactly one street, that street becomes CurStreet, the stage moves to 1, and the
                ' loop repeats so the houses are read for that street.
                If (MyStage = 0) Then
                    Tarray = AddressComponents(1).ToArray
                    System.Array.Sort(Of String)(Tarray)
                    StreetsItems.Clear()
                    StreetsItems.AddRange(Tarray)
                    StreetsList.VirtualListSize = AddressComponents(1).Count
                    HomesList.VirtualListSize = 0
                    KvartiraList.VirtualListSize = 0
                    If StreetsList.VirtualListSize = 1 Then
                        CurStreet = Tarray(0)
                        MyStage = 1
                        CitysList.EndUpdate()
                        HomesList.EndUpdate()
                        StreetsList.EndUpdate()
                        KvartiraList.EndUpdate()
                        Continue Do
                    End If
                End If
                ' Stage 1 fills the houses. If every entry is numeric they are sorted as integers,
                ' so {"10","2","7"} gives 2, 7, 10 rather than the string order 10, 2, 7. At the
                ' first non-numeric entry the whole array is sorted as strings instead, and the
                ' partly filled integer array is discarded.
                If (MyStage = 1) Then
                    HomesItems.Clear()
                    Tarray = AddressComponents(2).ToArray
                    ' For an empty array this declares a zero-length array (0 To -1), so an empty
                    ' street gives an empty house list without an error.
                    Dim INTarray(0 To Tarray.Length - 1) As Integer
                    Dim Ffound As Boolean = False
                    For i = 0 To Tarray.Length - 1
                        If IsNumeric(Tarray(i)) Then
                            INTarray(i) = CInt(Tarray(i))
                        Else
                            System.Array.Sort(Of String)(Tarray)
                            HomesItems.AddRange(Tarray)
                            Ffound = True
                            Exit For
                        End If
                    Next
                    If Ffound = False Then
                        Array.Sort(INTarray)
                        For Each IntHome In INTarray
                            ' The integer is turned back into its string form when it is added to
                            ' the string list.
                            HomesItems.Add(IntHome)
                        Next
                    End If
                    HomesList.VirtualListSize = AddressComponents(2).Count
                    KvartiraList.VirtualListSize = 0
                    ' With exactly one house, that house becomes CurHome and the stage moves to 2.
                    ' The loop repeats so GetAddressComponents, which reads the CurHome field,
                    ' returns that house's apartments.
                    If HomesList.VirtualListSize = 1 Then
                        CurHome = Tarray(0)
                        MyStage = 2
                        CitysList.EndUpdate()
                        HomesList.EndUpdate()
                        StreetsList.EndUpdate()
                        KvartiraList.EndUpdate()
                        Continue Do
                    End If
                End If
                ' Only the automatic steps down a level repeat the loop. Every other path leaves
                ' after one pass.
                Exit Do
            Loop
            ' Stage 2 fills the apartments. When stage 2 is reached, the street and house lists
            ' are not rebuilt and keep their earlier contents.
            If (MyStage = 2) Then
                KvartiraItems.Clear()
                Dim Tarray() As String = AddressComponents(3).ToArray

                Dim INTarray(0 To Tarray.Length - 1) As Integer
                Dim Ffound As Boolean = False
                For j = 0 To Tarray.Length - 1
                    ' Only the label before "||" is tested and converted. For example, "12||a" and
                    ' "3||b" give the keys 12 and 3.
                    If IsNumeric(Split(Tarray(j), "||")(0)) Then
                        INTarray(j) = CInt(Split(Tarray(j), "||")(0))
                    Else
                        Array.Sort(Tarray)
                        KvartiraItems.AddRange(Tarray)
                        Ffound = True
                        Exit For
                    End If
                Next
                If Ffound = False Then
                    ' Sorts the keys and moves the full strings with them, so the example becomes
                    ' "3||b","12||a" with the tags kept. If any label is non-numeric, the whole
                    ' strings are sorted instead.
                    Array.Sort(INTarray, Tarray)
                    For Each IntapartMent In Tarray
                        KvartiraItems.Add(IntapartMent)
                    Next
                End If
                KvartiraList.VirtualListSize = AddressComponents(3).Count
            End If
            CitysList.EndUpdate()
            HomesList.EndUpdate()
            StreetsList.EndUpdate()
            KvartiraList.EndUpdate()

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' The parameters shadow the CurStreet and CurCity fields, while CurHome is read from the
    ''' field. All seven lists are created or emptied first so results do not pile up between calls,
    ''' then each user's primary address is passed in to be sorted into the slots.
    ''' </summary>
    Sub GetAddressComponents(ByVal CurStreet As String, ByVal CurCity As String)
        Try
            For i = 0 To AddressComponents.Length - 1
                If IsNothing(AddressComponents(i)) Then
                    AddressComponents(i) = New List(Of String)
                Else
                    AddressComponents(i).Clear()
                End If
            Next
            For i = 0 To UsersArray.Count - 1
                GetAddressComponentsFromString(UsersArray(i).PersonalInfo.Address, CurStreet, CurCity, AddressComponents, CurHome, UsersArray(i))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same virtual-row pattern as the city column. An out-of-range index gives a blank row.
    ''' </summary>
    Private Sub StreetsList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles StreetsList.RetrieveVirtualItem
        Try
            e.Item = New ListViewItem(StreetsItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the selected street, drops the house, moves to stage 1 and rebuilds, so the house and
    ''' apartment columns follow the new street.
    ''' </summary>
    Private Sub StreetsList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles StreetsList.SelectedIndexChanged
        Try
            If StreetsList.SelectedIndices.Count > 0 Then
                CurStreet = StreetsList.Items(StreetsList.SelectedIndices(0)).Text
                CurHome = ""
                MyStage = 1
                HouseReport_Shown(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub HomesList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles HomesList.RetrieveVirtualItem
        Try
            e.Item = New ListViewItem(HomesItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the selected house, moves to stage 2 and rebuilds, which fills the apartment column
    ''' for that house.
    ''' </summary>
    Private Sub HomesList_SelectedIndexChanged_1(sender As Object, e As System.EventArgs) Handles HomesList.SelectedIndexChanged
        Try
            If HomesList.SelectedIndices.Count > 0 Then
                CurHome = HomesList.Items(HomesList.SelectedIndices(0)).Text
                MyStage = 2
                HouseReport_Shown(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A double-click runs the balance action on the selected apartments.
    ''' </summary>
    Private Sub KvartiraList_DoubleClick(sender As Object, e As System.EventArgs) Handles KvartiraList.DoubleClick
        БалансToolStripMenuItem1_Click(Me, Nothing)
    End Sub

    Private Sub KvartiraList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles KvartiraList.KeyDown
        Try
            ' Enter opens the balance action, Space opens the edit action, and Left returns to the
            ' house column.
            If e.KeyCode = Keys.Enter Then
                БалансToolStripMenuItem1_Click(Me, Nothing)
            ElseIf e.KeyCode = Keys.Space Then
                РедактироватьToolStripMenuItem_Click(Me, Nothing)
            ElseIf e.KeyCode = Keys.Left Then
                HomesList.Focus()
                If HomesList.SelectedIndices.Count = 0 Then
                    HomesList.SelectedIndices.Add(0)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub KvartiraList_Resize(sender As Object, e As System.EventArgs) Handles KvartiraList.Resize
        UsersList_Resize(sender, Nothing)
    End Sub

    Private Sub KvartiraList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles KvartiraList.RetrieveVirtualItem
        Try
            ' Shows the part before "||" as the row text and stores the part after it in Tag for
            ' the menu actions. An entry without the separator fails on TStrings(1) and appears as
            ' a blank row.
            Dim TStrings() As String = Split(KvartiraItems(e.ItemIndex), "||", , CompareMethod.Text)
            e.Item = New ListViewItem(TStrings(0))
            e.Item.Tag = TStrings(1)
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    ''' <summary>
    ''' The apartment context menu is usable only while at least one row is selected.
    ''' </summary>
    Private Sub KvartiraList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles KvartiraList.SelectedIndexChanged
        ContextMenuStrip1.Enabled = KvartiraList.SelectedIndices.Count > 0
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        Try
            Me.Close()
            Me.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the selected apartment rows, turns each Tag into a user index, and skips misses
    ''' (-1) and repeats so each user is passed once. The indices are then opened for editing in the
    ''' main form. If no tag matches, an empty array is still passed.
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            If KvartiraList.SelectedIndices.Count = 0 Then Exit Sub
            Dim TempList As New List(Of Integer)
            Dim TS(0 To KvartiraList.SelectedIndices.Count - 1) As Integer
            KvartiraList.SelectedIndices.CopyTo(TS, 0)
            For Each TItem In TS
                Dim TempItem As ListViewItem = KvartiraList.Items(TItem)
                Dim TIndex As Integer = -1
                TIndex = FindUSRindexFromShortGUID3I(TempItem.Tag, 0)
                If (TIndex > -1) AndAlso (TempList.IndexOf(TIndex) < 0) Then
                    TempList.Add(TIndex)
                End If
            Next
            MainFRM.EditUSR(TempList.ToArray, True, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same collection of user indices as the edit action, passed to the main form's cash entry
    ''' instead.
    ''' </summary>
    Private Sub БалансToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles БалансToolStripMenuItem1.Click
        Try
            If KvartiraList.SelectedIndices.Count = 0 Then Exit Sub
            Dim TempList As New List(Of Integer)
            Dim TS(0 To KvartiraList.SelectedIndices.Count - 1) As Integer
            KvartiraList.SelectedIndices.CopyTo(TS, 0)
            For Each TItem In TS
                Dim TempItem As ListViewItem = KvartiraList.Items(TItem)
                Dim TIndex As Integer = -1
                TIndex = FindUSRindexFromShortGUID3I(TempItem.Tag, 0)
                If (TIndex > -1) AndAlso (TempList.IndexOf(TIndex) < 0) Then
                    TempList.Add(TIndex)
                End If
            Next
            MainFRM.AddCashLocal(TempList.ToArray)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses only the first selected row. FindUSRindexFromShortGUID returns a User here, and the
    ''' handler does nothing when it is Nothing.
    ''' </summary>
    Private Sub ПоказатьНаКартеToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ПоказатьНаКартеToolStripMenuItem.Click
        Try
            If KvartiraList.SelectedIndices.Count = 0 Then Exit Sub
            Dim TempItem As ListViewItem = KvartiraList.Items(KvartiraList.SelectedIndices(0))
            Dim i As User = FindUSRindexFromShortGUID(TempItem.Tag, 0)
            If Not IsNothing(i) Then
                Dim Adrform As New BrowseTec

                ' Appends the client name from the user's record to the browser window title.
                Adrform.Text &= i.Autorize.Client
                Const u8 As String = "utf-8"
                Const win1251 As String = "windows-1251"
                ' Uses the longer of the two address fields, and Address2 when they are the same
                ' length. The text is encoded as windows-1251, converted to UTF-8 bytes, and those
                ' bytes are read back as windows-1251 characters.
                Dim win1251Bytes As [Byte]() = Encoding.GetEncoding(win1251).GetBytes(If(i.PersonalInfo.Address.Length > i.PersonalInfo.Address2.Length, i.PersonalInfo.Address, i.PersonalInfo.Address2))
                Dim utf8Bytes As [Byte]() = System.Text.Encoding.Convert(Encoding.GetEncoding(win1251), Encoding.GetEncoding(u8), win1251Bytes)
                ' "&" and "#" are escaped so the address is not cut into a second query parameter
                ' or a fragment.
                Dim WIN1251String As String = Encoding.GetEncoding(win1251).GetString(utf8Bytes).Replace("&", "%26").Replace("#", "%23")
                Adrform.AdrNavigate = MyParams.PaySite.TrimEnd("/"c)
                Adrform.Usr = "/map/index.php?addr=" & WIN1251String
                ' The trailing slash is trimmed from PaySite so the joined URL has a single slash
                ' before "map".
                Adrform.WebBrowser1.Navigate(MyParams.PaySite.TrimEnd("/"c) & "/map/index.php?addr=" & WIN1251String)
                Adrform.Show()
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the selected house on the map, building the address as "city, street, house" from the
    ''' current selection and encoding it the same way as the apartment map action.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(sender As Object, e As System.EventArgs) Handles ToolStripMenuItem3.Click
        Try
            If HomesList.SelectedIndices.Count = 0 Then Exit Sub
            Dim Adrform As New BrowseTec
            Adrform.Text &= CurCity & ", " & CurStreet & ", " & CurHome
            Const u8 As String = "utf-8"
            Const win1251 As String = "windows-1251"

            Dim win1251Bytes As [Byte]() = Encoding.GetEncoding(win1251).GetBytes(CurCity & ", " & CurStreet & ", " & CurHome)
            Dim utf8Bytes As [Byte]() = System.Text.Encoding.Convert(Encoding.GetEncoding(win1251), Encoding.GetEncoding(u8), win1251Bytes)
            Dim WIN1251String As String = Encoding.GetEncoding(win1251).GetString(utf8Bytes).Replace("&", "%26").Replace("#", "%23")
            Adrform.AdrNavigate = MyParams.PaySite.TrimEnd("/"c)
            Adrform.Usr = "/map/index.php?addr=" & WIN1251String
            Adrform.WebBrowser1.Navigate(MyParams.PaySite.TrimEnd("/"c) & "/map/index.php?addr=" & WIN1251String)
            Adrform.Show()

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A missing or failing icon resource is ignored, so the form still loads.
    ''' </summary>
    Private Sub HouseReport_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enables each apartment action by the cashier's permissions. Edit needs either EditClient or
    ''' ShowPersonalInfo, while balance and map each need one permission.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        БалансToolStripMenuItem1.Enabled = CheckPermission(CashierPermission.ChangeBallance)
        РедактироватьToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditClient) Or
                                                 CheckPermission(CashierPermission.ShowPersonalInfo)
        ПоказатьНаКартеToolStripMenuItem.Enabled = CheckPermission(CashierPermission.ShowPersonalInfo)
    End Sub

    ''' <summary>
    ''' The house-level map item needs ShowPersonalInfo.
    ''' </summary>
    Private Sub ContextMenuStrip2_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening
        ToolStripMenuItem3.Enabled = CheckPermission(CashierPermission.ShowPersonalInfo)
    End Sub

    ''' <summary>
    ''' Opens the site's map page by starting a process with the URL as its file name. A site
    ''' address shorter than eight characters after trimming stops here: a message is shown and the
    ''' main form's ToolStripButton1 handler runs instead.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            Using RBOX As New Process
            If MyParams.PaySite.Trim.Length < 8 Then
                MsgBox(Strings(1403), MsgBoxStyle.Exclamation)
                MainFRM.ToolStripButton1_Click(Me, Nothing)
                Exit Sub
            End If
            RBOX.StartInfo.FileName = MyParams.PaySite.TrimEnd("/"c) & "/map/index2.php"
            RBOX.Start()
            End Using
        Catch ex As Exception
            ' A failed start is logged and a message is shown to the user.
            ErrorToLog(ex, "", False, False)
            MsgBox(Strings(1408), MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
