''' <summary>
''' What the tariff, group, extra-service and payment windows of the console share: the checked-list
''' picker and the RADIUS attribute lists (RADIUS_Attributes_List beside its RADIUS_Attributes).
''' </summary>
Partial Module Core

    ''' <summary>
    ''' Shows Items as a checked list (MenuForm) under Anchor and waits until the list hides itself;
    ''' the rows' Checked then holds the choice.
    ''' </summary>
    Friend Sub PickChecked(Items As List(Of ListViewItem), Anchor As Control)
        Dim Menu As New MenuForm With {.CustomPos = True, .BackLink = Anchor.FindForm}
        Menu.Items.AddRange(Items)
        Menu.MenuList.VirtualListSize = Items.Count
        Menu.Location = Anchor.PointToScreen(New Point(0, Anchor.Height))
        Menu.Size = New Size(Math.Max(Anchor.Width, 200), Math.Min(600, 18 * Items.Count + 28))
        Menu.Show()
        Do While Menu.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        Menu.Dispose()
    End Sub

    ''' <summary>
    ''' The row of a RADIUS attribute list: the attribute's name, then its value.
    ''' </summary>
    Friend Function RadiusAttrItem(Attrs As List(Of Settings.RADIUS_Attribute_Info), Index As Integer) As ListViewItem
        Dim A = Attrs(Index)
        Dim Item As New ListViewItem(A.Name) With {.Tag = A.GUID}
        Item.SubItems.Add(A.Value)
        Return Item
    End Function

    ''' <summary>
    ''' Asks for the name and the value of the attribute at Index (a new one for -1), under the
    ''' list's column titles; an empty name leaves the list as it was.
    ''' </summary>
    Friend Sub EditRadiusAttr(Attrs As List(Of Settings.RADIUS_Attribute_Info), List As ListView, Index As Integer)
        Dim Old As Settings.RADIUS_Attribute_Info = If(Index >= 0 And Index < Attrs.Count, Attrs(Index), Nothing)
        If Index >= 0 And IsNothing(Old) Then Exit Sub
        Dim Name As String = InputBox(List.Columns(0).Text, , If(IsNothing(Old), "", Old.Name)).Trim
        If Name.Length = 0 Then Exit Sub
        Dim Value As String = InputBox(List.Columns(1).Text, , If(IsNothing(Old), "", Old.Value))
        If IsNothing(Old) Then
            Attrs.Add(New Settings.RADIUS_Attribute_Info(-1, Name, Value))
        Else
            Old.Name = Name
            Old.Value = Value
        End If
        List.VirtualListSize = Attrs.Count
        List.Refresh()
    End Sub

    ''' <summary>
    ''' Removes the selected attributes, after the usual question.
    ''' </summary>
    Friend Sub RemoveRadiusAttrs(Attrs As List(Of Settings.RADIUS_Attribute_Info), List As ListView)
        If List.SelectedIndices.Count = 0 OrElse Not GetYesOrNo() Then Exit Sub
        Dim Sel(List.SelectedIndices.Count - 1) As Integer
        List.SelectedIndices.CopyTo(Sel, 0)
        For i = Sel.Length - 1 To 0 Step -1
            If Sel(i) < Attrs.Count Then Attrs.RemoveAt(Sel(i))
        Next
        List.SelectedIndices.Clear()
        List.VirtualListSize = Attrs.Count
        List.Refresh()
    End Sub

    ''' <summary>
    ''' A command of a RADIUS attribute list: 0 adds, 1 edits the selected attribute, 2 removes the
    ''' selected ones.
    ''' </summary>
    Friend Sub RadiusAttrCommand(Attrs As List(Of Settings.RADIUS_Attribute_Info), List As ListView, Command As Integer)
        Select Case Command
            Case 0 : EditRadiusAttr(Attrs, List, -1)
            Case 1 : If List.SelectedIndices.Count > 0 Then EditRadiusAttr(Attrs, List, List.SelectedIndices(0))
            Case 2 : RemoveRadiusAttrs(Attrs, List)
        End Select
    End Sub

    ''' <summary>
    ''' Keys of a RADIUS attribute list: Insert adds, Enter edits the selected attribute, Delete
    ''' removes the selected ones.
    ''' </summary>
    Friend Sub RadiusAttrKeys(Attrs As List(Of Settings.RADIUS_Attribute_Info), List As ListView, e As KeyEventArgs)
        RadiusAttrCommand(Attrs, List, Array.IndexOf({Keys.Insert, Keys.Enter, Keys.Delete}, e.KeyCode))
    End Sub

    ''' <summary>
    ''' Edit and remove (buttons and menu items) are on while an attribute is selected.
    ''' </summary>
    Friend Sub RadiusAttrButtons(List As ListView, ParamArray Items() As ToolStripItem)
        For Each I In Items
            I.Enabled = List.SelectedIndices.Count > 0
        Next
    End Sub


    ''' <summary>
    ''' Picks tariffs, groups and the "all other" entry (12211221122112) that a service or payment
    ''' system goes with; Linked holds their GUIDs before and after.
    ''' </summary>
    Friend Sub PickTarifsAndGroups(Linked As List(Of Long), Anchor As Control)
        Dim Items As New List(Of ListViewItem)
        For Each T In MyParams.Tarifs.Where(Function(X) Not X.Archive)
            Items.Add(New ListViewItem(T.Name, 8) With {.Tag = T.GUID, .Checked = Linked.Contains(T.GUID)})
        Next
        For Each G In MyParams.Groups
            Items.Add(New ListViewItem(G.Name, 9) With {.Tag = G.GUID, .Checked = Linked.Contains(G.GUID)})
        Next
        Items.Add(New ListViewItem(Strings(1188), 41) With {.Tag = 12211221122112L, .Checked = Linked.Contains(12211221122112L)})
        PickChecked(Items, Anchor)
        Linked.Clear()
        Linked.AddRange(Items.Where(Function(X) X.Checked).Select(Function(X) CLng(X.Tag)))
    End Sub

    ''' <summary>
    ''' Opens the scripts page of the lists window on the script of the first list, then fills the
    ''' script lists again, each keeping its choice.
    ''' </summary>
    Friend Sub EditScripts(ParamArray Lists() As ComboBox)
        Dim Chosen = Lists.Select(Function(L) L.Text).ToArray
        Using Frm As New GRPForm
            Frm.TabControl1.SelectTab(5)
            Frm.SelectAfeterShow = Chosen(0)
            Frm.ShowDialog()
        End Using
        For i = 0 To Lists.Length - 1
            FillScriptsLists(Lists(i), Chosen(i), True)
        Next
    End Sub

End Module
