' Presents an address hierarchy as four virtual ListViews (cities, streets, homes and kvartira)
' built from the addresses of the users in UsersArray. Selecting an item stores it in CurCity,
' CurStreet or CurHome, sets MyStage to the depth reached and reruns HouseReport_Shown. That
' method calls GetAddressComponents to refill AddressComponents, then copies sorted slices into
' the item lists that the RetrieveVirtualItem handlers read. Arrow keys move focus between
' neighbouring lists, and HierarchyState records which upper list has focus. Kvartira rows carry a
' tag that the edit, balance and map actions resolve to users, while the find-all menu hands the
' chosen address to MainFRM as a filter.
Namespace ZentaLia
Friend Class HouseReport
    ''' <summary>
    ''' Seven slots. HouseReport_Shown reads slots 0 to 3, which feed the city, street, home and
    ''' kvartira lists in that order. GetAddressComponents creates or clears every slot before
    ''' refilling.
    ''' </summary>
    Private AddressComponents(6) As List(Of String)
    ''' <summary>
    ''' Starts at -1, and with that value HouseReport_Shown fills only the city list because none of
    ''' the stage 0, 1 or 2 branches runs. The selection handlers set it to 0, 1 or 2 according to
    ''' how deep the chosen address goes.
    ''' </summary>
    Friend MyStage As Integer = -1

    ''' <summary>
    ''' Sorted backing stores for the four virtual lists. Each RetrieveVirtualItem handler reads its
    ''' row by index from one of them.
    ''' </summary>
    Private CitysItems As New List(Of String)
    Private StreetsItems As New List(Of String)
    Private HomesItems As New List(Of String)
    Private KvartiraItems As New List(Of String)

    ''' <summary>
    ''' The chosen address parts. Choosing a city clears street and home, and choosing a street
    ''' clears home, so a stale lower part is not carried into the next GetAddressComponents call.
    ''' </summary>
    Private CurCity As String = ""
    Private CurStreet As String = ""
    Private CurHome As String = ""

    ''' <summary>
    ''' Records which upper list last got focus: 0 city, 1 street, 2 home, and -1 until one does.
    ''' Focus on KvartiraList leaves it unchanged. The find-all menu reads it to pick the filter
    ''' depth.
    ''' </summary>
    Friend HierarchyState As Integer = -1


    Private Sub CitysList_GotFocus(sender As Object, e As System.EventArgs) Handles CitysList.GotFocus
        HierarchyState = 0
    End Sub

    Private Sub CitysList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles CitysList.KeyDown
        On Error Resume Next
        ' Right arrow moves to the street list and selects its first row when nothing is selected,
        ' so keyboard navigation always lands on an item.
        If e.KeyCode = Keys.Right Then
            StreetsList.Focus()
            If StreetsList.SelectedIndices.Count = 0 Then StreetsList.SelectedIndices.Add(0)
        End If
    End Sub

    Private Sub UsersList_Resize(sender As Object, e As System.EventArgs) Handles CitysList.Resize
        On Error Resume Next
        ' Shared by all four lists. It stretches the single column to the control width less 25
        ' pixels. If a list has no column, On Error Resume Next skips the failure.
        DirectCast(sender, ListView).Columns(0).Width = DirectCast(sender, ListView).Width - 25
    End Sub

    Private Sub CitysList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles CitysList.RetrieveVirtualItem
        Try
            ' An index beyond CitysItems throws. The catch still supplies a row, because a virtual
            ' ListView requires e.Item to be set for every requested index.
            e.Item = New ListViewItem(CitysItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    Private Sub UsersList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CitysList.SelectedIndexChanged
        On Error Resume Next
        If CitysList.SelectedIndices.Count > 0 Then
            ' A new city invalidates street and home. MyStage 0 makes HouseReport_Shown rebuild
            ' the street list for this city.
            CurCity = CitysList.Items(CitysList.SelectedIndices(0)).Text
            CurStreet = ""
            CurHome = ""
            MyStage = 0
            HouseReport_Shown(Me, Nothing)
        End If
    End Sub

    Private Sub StreetsList_GotFocus(sender As Object, e As System.EventArgs) Handles StreetsList.GotFocus
        HierarchyState = 1
    End Sub

    Private Sub StreetsList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles StreetsList.KeyDown
        On Error Resume Next
        ' Right goes to homes and Left back to cities, each selecting row 0 when the target list
        ' has no selection.
        If e.KeyCode = Keys.Right Then
            HomesList.Focus()
            If HomesList.SelectedIndices.Count = 0 Then HomesList.SelectedIndices.Add(0)
        ElseIf e.KeyCode = Keys.Left Then
            CitysList.Focus()
            If CitysList.SelectedIndices.Count = 0 Then CitysList.SelectedIndices.Add(0)
        End If
    End Sub

    Private Sub StreetsList_Resize(sender As Object, e As System.EventArgs) Handles StreetsList.Resize
        UsersList_Resize(sender, e)
    End Sub

    Private Sub HomesList_GotFocus(sender As Object, e As System.EventArgs) Handles HomesList.GotFocus
        HierarchyState = 2
    End Sub

    Private Sub HomesList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles HomesList.KeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Right Then
            KvartiraList.Focus()
            If KvartiraList.SelectedIndices.Count = 0 Then KvartiraList.SelectedIndices.Add(0)
        ElseIf e.KeyCode = Keys.Left Then
            StreetsList.Focus()
            If StreetsList.SelectedIndices.Count = 0 Then StreetsList.SelectedIndices.Add(0)
        End If
    End Sub

    Private Sub HomesList_Resize1(sender As Object, e As System.EventArgs) Handles HomesList.Resize
        UsersList_Resize(sender, e)
    End Sub

    Private Sub HouseReport_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' The form's usability follows Locked again on every activation.
        Enabled = Not Locked
    End Sub

    Private Sub HouseReport_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Right Then
            StreetsList.Focus()
            If StreetsList.SelectedIndices.Count = 0 Then StreetsList.SelectedIndices.Add(0)
        End If

    End Sub

    Private Sub HouseReport_Layout(sender As System.Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        On Error Resume Next
        ' Keeps focus on the city list during layout unless another list already holds it, then
        ' refits every column.
        If Not (StreetsList.Focused Or HomesList.Focused Or KvartiraList.Focused) Then CitysList.Focus()
        UsersList_Resize(CitysList, Nothing)
        UsersList_Resize(StreetsList, Nothing)
        UsersList_Resize(HomesList, Nothing)
        UsersList_Resize(KvartiraList, Nothing)

    End Sub

    ''' <summary>
    ''' Rebuilds the lists from MyStage and the Cur fields, and every selection handler reuses it.
    ''' Each pass reloads AddressComponents and descends automatically while a level has a single
    ''' entry. For example, a city with one street sets CurStreet and MyStage 1 and repeats the
    ''' pass. A street with one home then sets CurHome and MyStage 2, and the next pass exits so the
    ''' kvartira list can be filled.
    ''' </summary>
    Private Sub HouseReport_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(CitysList)
        EnableDoubleBuffer(HomesList)
        EnableDoubleBuffer(StreetsList)
        EnableDoubleBuffer(KvartiraList)
        Dim SSTMPar() As String
        ' Every pass opens BeginUpdate on all four lists, so each path that loops again calls
        ' EndUpdate first to keep the pairs balanced.
        Do
            CitysList.BeginUpdate()
            HomesList.BeginUpdate()
            StreetsList.BeginUpdate()
            KvartiraList.BeginUpdate()
            ' The lookup is redone on each pass because auto-descent may have changed CurStreet or
            ' CurHome.
            GetAddressComponents(CurStreet, CurCity)

            Dim TMPar() As String = AddressComponents(0).ToArray
            Array.Sort(TMPar)
            CitysItems.Clear()
            CitysItems.AddRange(TMPar)
            CitysList.VirtualListSize = AddressComponents(0).Count

            ' Ensures a city row is selected once the list is filled.
            If CitysList.SelectedIndices.Count = 0 Then CitysList.SelectedIndices.Add(0)
            If MyStage = 0 Then
                TMPar = AddressComponents(1).ToArray
                Array.Sort(TMPar)
                StreetsItems.Clear()
                StreetsItems.AddRange(TMPar)
                StreetsList.VirtualListSize = AddressComponents(1).Count
                HomesList.VirtualListSize = 0
                KvartiraList.VirtualListSize = 0
                ' Exactly one street: it is chosen and the pass restarts with MyStage 1, so the
                ' homes load without a click.
                If StreetsList.VirtualListSize = 1 Then
                    CurStreet = TMPar(0)
                    MyStage = 1
                    CitysList.EndUpdate()
                    HomesList.EndUpdate()
                    StreetsList.EndUpdate()
                    KvartiraList.EndUpdate()
                    Continue Do
                End If
            End If

            If MyStage = 1 Then
                HomesItems.Clear()
                SSTMPar = AddressComponents(2).ToArray
                ' A parallel integer array gives numeric order: homes 10, 2, 9 sort as 2, 9, 10
                ' instead of the string order 10, 2, 9.
                Dim SSTPARINT(SSTMPar.Length - 1) As Integer
                For i = 0 To SSTMPar.Length - 1
                    If IsNumeric(SSTMPar(i)) Then
                        SSTPARINT(i) = CInt(SSTMPar(i))
                    Else
                        ' A single non-numeric entry, such as one with a letter suffix, sends the
                        ' whole list to string sorting and jumps past the numeric path. The partly
                        ' filled integer array is then discarded.
                        Array.Sort(SSTMPar)
                        HomesItems.AddRange(SSTMPar)
                        GoTo nxti
                    End If
                Next i
                Array.Sort(SSTPARINT)
                For Each CCC As Integer In SSTPARINT
                    ' Each integer goes back in as its string form, so an entry written 07 appears
                    ' as 7.
                    HomesItems.Add(CCC)
                Next
            Else
                ' Stage 0 with several streets, stage -1 and stage 2 all leave the loop here.
                ' Stage 2 is handled after the loop.
                Exit Do

            End If
nxti:
            HomesList.VirtualListSize = AddressComponents(2).Count
            KvartiraList.VirtualListSize = 0
            ' One home becomes CurHome with MyStage 2. The next pass reloads with it and exits at
            ' the stage check.
            If HomesList.VirtualListSize = 1 Then
                CurHome = SSTMPar(0)
                MyStage = 2
                CitysList.EndUpdate()
                HomesList.EndUpdate()
                StreetsList.EndUpdate()
                KvartiraList.EndUpdate()
            Else
                Exit Do
            End If
        Loop
        If MyStage = 2 Then
            KvartiraItems.Clear()
            Dim KVTMPar() As String = AddressComponents(3).ToArray
            Dim KVTPARINT(KVTMPar.Length - 1) As Integer
            For i = 0 To KVTMPar.Length - 1
                ' Kvartira entries have the form number||tag, and only the part before the
                ' separator decides whether numeric sorting is used.
                If IsNumeric(Split(KVTMPar(i), "||")(0)) Then
                    KVTPARINT(i) = CInt(Split(KVTMPar(i), "||")(0))
                Else
                    Array.Sort(KVTMPar)
                    KvartiraItems.AddRange(KVTMPar)
                    GoTo nxtk
                End If
            Next i
            ' Sorts the keys and reorders the full strings with them, so 12||a and 3||b end up as
            ' 3||b, 12||a.
            Array.Sort(KVTPARINT, KVTMPar)
            For Each CCC As String In KVTMPar
                KvartiraItems.Add(CCC)
            Next
nxtk:
            KvartiraList.VirtualListSize = AddressComponents(3).Count
        End If
        CitysList.EndUpdate()
        HomesList.EndUpdate()
        StreetsList.EndUpdate()
        KvartiraList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Refills AddressComponents from every entry of UsersArray, walked from last to first. The
    ''' parameters hide the fields of the same names, while CurHome comes from the field. Any
    ''' exception is logged, and the lists keep whatever had been gathered so far.
    ''' </summary>
    Sub GetAddressComponents(CurStreet As String, CurCity As String)
        Try
            ' Lists are created on the first call and cleared afterwards, so the same instances
            ' are reused.
            For I = 0 To AddressComponents.Length - 1
                If IsNothing(AddressComponents(I)) Then
                    AddressComponents(I) = New List(Of String)
                Else
                    AddressComponents(I).Clear()
                End If
            Next
            For i = UsersArray.Count - 1 To 0 Step -1
                GetAddressComponentsFromString(UsersArray(i).PersonalInfo.Address,
                                               CurStreet, CurCity, AddressComponents,
                                               CurHome, UsersArray(i))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StreetsList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles StreetsList.RetrieveVirtualItem
        Try
            e.Item = New ListViewItem(StreetsItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    Private Sub StreetsList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles StreetsList.SelectedIndexChanged
        On Error Resume Next
        If StreetsList.SelectedIndices.Count > 0 Then
            CurStreet = StreetsList.Items(StreetsList.SelectedIndices(0)).Text
            CurHome = ""
            MyStage = 1
            HouseReport_Shown(Me, Nothing)
        End If
    End Sub

    Private Sub HomesList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles HomesList.RetrieveVirtualItem
        Try
            e.Item = New ListViewItem(HomesItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try

    End Sub

    Private Sub HomesList_SelectedIndexChanged_1(sender As Object, e As System.EventArgs) Handles HomesList.SelectedIndexChanged
        On Error Resume Next
        If HomesList.SelectedIndices.Count > 0 Then
            ' Choosing a home sets MyStage 2 so that HouseReport_Shown loads the kvartira list for
            ' it.
            CurHome = HomesList.Items(HomesList.SelectedIndices(0)).Text
            MyStage = 2
            HouseReport_Shown(Me, Nothing)
        End If
    End Sub

    Private Sub KvartiraList_DoubleClick(sender As Object, e As System.EventArgs) Handles KvartiraList.DoubleClick
        БалансToolStripMenuItem1_Click(Me, Nothing)
    End Sub

    Private Sub KvartiraList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles KvartiraList.KeyDown
        On Error Resume Next
        ' Return runs the balance action, Space runs the edit action, and Left goes back to the
        ' home list.
        If e.KeyCode = Keys.Return Then
            БалансToolStripMenuItem1_Click(Me, Nothing)
        ElseIf e.KeyCode = Keys.Space Then
            РедактироватьToolStripMenuItem_Click(Me, Nothing)
        ElseIf e.KeyCode = Keys.Left Then
            HomesList.Focus()
            If HomesList.SelectedIndices.Count = 0 Then HomesList.SelectedIndices.Add(0)
        End If
    End Sub

    Private Sub KvartiraList_Resize(sender As Object, e As System.EventArgs) Handles KvartiraList.Resize
        UsersList_Resize(sender, Nothing)
    End Sub

    Private Sub KvartiraList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles KvartiraList.RetrieveVirtualItem
        Try
            ' The part before || becomes the row text, and the part after goes to Tag for the user
            ' lookups in the menu actions. An entry without the separator throws on TMPAR(1) and
            ' yields an empty row.
            Dim TMPAR() As String = Split(KvartiraItems(e.ItemIndex), "||")
            e.Item = New ListViewItem(TMPAR(0))
            e.Item.Tag = TMPAR(1)

        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    Private Sub KvartiraList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles KvartiraList.SelectedIndexChanged
        ' The context menu is usable only while a kvartira row is selected.
        ContextMenuStrip1.Enabled = KvartiraList.SelectedIndices.Count > 0
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Close()
        Dispose()
    End Sub

    Private Sub РедактироватьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles РедактироватьToolStripMenuItem.Click
        On Error Resume Next
        ' Resolves each selected row's Tag to a user index, skips results of -1 and repeats, then
        ' hands the distinct indices to MainFRM.EditUSR.
        If KvartiraList.SelectedIndices.Count = 0 Then Return
        Dim usr As New List(Of Integer)
        Dim SELIND(KvartiraList.SelectedIndices.Count - 1) As Integer
        ' The selected indices are copied into a fixed array before the loop reads the rows.
        KvartiraList.SelectedIndices.CopyTo(SELIND, 0)
        For Each i As Integer In SELIND
            Dim SLVI = KvartiraList.Items(i)
            Dim nind = -1
            nind = FindIndexCore.FindUSRindexFromShortGUID3I(SLVI.Tag, 0)
            If nind > -1 Then If usr.IndexOf(nind) < 0 Then usr.Add(nind)
        Next i
        MainFRM.EditUSR(usr.ToArray, True, False)
    End Sub

    Private Sub БалансToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles БалансToolStripMenuItem1.Click
        On Error Resume Next
        ' Collects distinct user indices the same way as the edit action and passes them to
        ' MainFRM.AddCashLocal.
        If KvartiraList.SelectedIndices.Count = 0 Then Return
        Dim usr As New List(Of Integer)
        Dim SELIND(KvartiraList.SelectedIndices.Count - 1) As Integer
        KvartiraList.SelectedIndices.CopyTo(SELIND, 0)
        For Each i As Integer In SELIND
            Dim SLVI = KvartiraList.Items(i)
            Dim nind = -1
            nind = FindIndexCore.FindUSRindexFromShortGUID3I(SLVI.Tag, 0)
            If nind > -1 Then If usr.IndexOf(nind) < 0 Then usr.Add(nind)
        Next i
        MainFRM.AddCashLocal(usr.ToArray)
    End Sub

    Private Sub ПоказатьНаКартеToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ПоказатьНаКартеToolStripMenuItem.Click
        On Error Resume Next
        ' Opens a BrowseTec window on the pay site's map page for the user of the first selected
        ' row only.
        If KvartiraList.SelectedIndices.Count = 0 Then Return
        Dim SLVI = KvartiraList.Items(KvartiraList.SelectedIndices(0))
        Dim User = FindIndexCore.FindUSRindexFromShortGUID(SLVI.Tag, 0, Nothing)
        If IsNothing(User) Then Return
        Dim adr As String
        With New BrowseTec
            .Text &= User.Autorize.Client
            Dim Utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim win1251Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("windows-1251")
            ' Uses whichever of Address and Address2 is longer.
            Dim s As String = If(User.PersonalInfo.Address.Length > User.PersonalInfo.Address2.Length, User.PersonalInfo.Address, User.PersonalInfo.Address2)
            Dim win1251Bytes As Byte() = win1251Enc.GetBytes(s)
            Dim utf8Bytes As Byte() = System.Text.Encoding.Convert(win1251Enc, Utf8Enc, win1251Bytes)
            ' The & and # characters are escaped to %26 and %23 so they stay inside the addr value
            ' instead of starting a new query parameter or a fragment.
            adr = win1251Enc.GetString(utf8Bytes).Replace("&", "%26").Replace("#", "%23")

            ' TrimEnd prevents a double slash when PaySite already ends with a slash.
            .AdrNavigate = MyParams.PaySite.TrimEnd("/"c)
            .Usr = "/map/index.php?addr=" & adr
            .WebBrowser1.Navigate(MyParams.PaySite.TrimEnd("/"c) & "/map/index.php?addr=" & adr)
            .Show()
        End With
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem3.Click
        On Error Resume Next
        ' Maps the chosen house as city, street and home joined by commas. It needs a selection in
        ' the home list.
        If HomesList.SelectedIndices.Count = 0 Then Return
        Dim adr As String
        With New BrowseTec
            .Text = .Text & CurCity & ", " & CurStreet & ", " & CurHome
            Dim Utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim win1251Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("windows-1251")
            Dim win1251Bytes As Byte() = win1251Enc.GetBytes(CurCity & ", " & CurStreet & ", " & CurHome)
            Dim utf8Bytes As Byte() = System.Text.Encoding.Convert(win1251Enc, Utf8Enc, win1251Bytes)
            adr = win1251Enc.GetString(utf8Bytes).Replace("&", "%26").Replace("#", "%23")

            .AdrNavigate = MyParams.PaySite.TrimEnd("/"c)
            .Usr = "/map/index.php?addr=" & adr
            .WebBrowser1.Navigate(MyParams.PaySite.TrimEnd("/"c) & "/map/index.php?addr=" & adr)
            .Show()
        End With
    End Sub

    Private Sub HouseReport_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    End Sub


    Private Sub НайтиВсехАбонентовToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles НайтиВсехАбонентовToolStripMenuItem.Click
        Try
            Dim tmp As String = ""
            ' HierarchyState sets the filter depth: 0 gives the city, 1 the city and street, and 2
            ' the full house address. A value of -1 leaves tmp empty, so no filter is set.
            Select Case HierarchyState
                Case 0
                    tmp = CurCity
                Case 1
                    tmp = CurCity & ", " & CurStreet
                Case 2
                    tmp = CurCity & ", " & CurStreet & ", " & CurHome
            End Select
            If tmp.Length > 0 Then
                MainFRM.SetFilter = tmp
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
