' Fills the tariff and group combo boxes from the loaded settings, and lets the user add or edit
' hour ranges in a ListView through the TimeAndSpeed dialog. Both editors use the dialog's
' TimeArray, which holds two rows of 24 hours: row 0 for the hours the user picks and row 1 for
' hours already taken by other list rows, which CheckUsedTime fills before the dialog opens. Each
' contiguous run of picked hours becomes one list row whose first column reads "HH:00  --  HH:00",
' and CheckUsedTime and EditTimeSpan read that text back by character position. The optional A
' flag turns the dialog into a price form and stores the price in column 3 instead of the
' priority.
Namespace ZentaLia
Module FillSaveCore

    ''' <summary>
    ''' Puts a blank entry first, so index 0 means no tariff, then adds every tariff with a
    ''' non-empty name; On Error Resume Next makes any failing step be skipped rather than stop the
    ''' fill.
    ''' </summary>
    Friend Sub FillTarifs(GroupsBOX As ComboBox)
        On Error Resume Next
        GroupsBOX.Items.Clear()
        GroupsBOX.Items.Add("")
        If Not IsNothing(MyParams.Tarifs) Then
            For Each Tarif As Settings.TarifInfo In MyParams.Tarifs
                If Tarif.Name.ToString.Length > 0 Then GroupsBOX.Items.Add(Tarif.Name)
            Next
        End If
        SetDropDownWidth(GroupsBOX)
    End Sub
    ''' <summary>
    ''' Same pattern as FillTarifs, applied to the configured groups.
    ''' </summary>
    Friend Sub FillGroups(GroupsBOX As ComboBox)
        On Error Resume Next
        GroupsBOX.Items.Clear()
        GroupsBOX.Items.Add("")
        If Not IsNothing(MyParams.Groups) Then
            For Each Group As Settings.GroupInfo In MyParams.Groups
                If Group.Name.ToString.Length > 0 Then GroupsBOX.Items.Add(Group.Name)
            Next
        End If
        SetDropDownWidth(GroupsBOX)
    End Sub

    ''' <summary>
    ''' Opens the dialog with no hours picked and adds one list row per picked run; with A set the
    ''' dialog shows price labels and the currency name, otherwise both currency labels show a
    ''' different string.
    ''' </summary>
    Friend Sub AddTimeSpan(TimeList As ListView, Optional ByVal A As Boolean = False)
        Dim TAS As New TimeAndSpeed With {.TimeArray = New Boolean(1, 23) {}}
        CheckUsedTime(TAS, TimeList)
        Try
            TAS.PriorityBOX.SelectedIndex = 0
            If A Then
                TAS.Label10.Text = Strings(221)  'Цена
                TAS.Label8.Text = Strings(1019) '"Стоимость минуты интернет соединения"
                TAS.Label7.Text = Strings(1020) '"Стоимость дополнительно начисляемого трафика"
                TAS.Kbox.Visible = True
                TAS.PrimText.TabStop = False
                TAS.Kbox.TabIndex = TAS.PrimText.TabIndex - 1
                TAS.CurrencuLBL1.Text = MyParams.CurrencyName
                TAS.CurrencuLBL2.Text = MyParams.CurrencyName
                TAS.CurrencuLBL1.Visible = True
                TAS.CurrencuLBL2.Visible = True
            Else
                TAS.CurrencuLBL1.Text = Strings(541)
                TAS.CurrencuLBL2.Text = Strings(541)
                TAS.CurrencuLBL1.Visible = True
                TAS.CurrencuLBL2.Visible = True
            End If

            ' After a warning the dialog is shown again, until at least one hour is picked or the
            ' user cancels; the picked hours stay in TimeArray between showings.
            Do While TAS.ShowDialog = DialogResult.OK
                TimeList.BeginUpdate()

                Dim Start As Integer = -1
                Dim st As String = ""
                Dim fn As String = ""
                Dim ch = False
                ' Start is -1 outside a run and 0 inside one: a run opens on the first picked hour
                ' and closes on the next unpicked hour, which becomes its end. For example, picked
                ' hours 2 to 4 give st "02" and fn "05", so the row reads "02:00  --  05:00".
                For i = 0 To 23
                    If Start = -1 And TAS.TimeArray(0, i) Then Start = 0 : st = i : If i < 10 Then st = "0" & st
                    If Start = 0 And Not TAS.TimeArray(0, i) Then
                        Start = -1 : fn = i : If i < 10 Then fn = "0" & fn
                    ElseIf i = 23 And Start = 0 And TAS.TimeArray(0, i) Then
                        fn = 24
                    Else
                        Continue For
                    End If

                    ' Subitems are added in the order Rx, Tx, priority or price, then PrimText,
                    ' which EditTimeSpan reads back as indices 1 to 4.
                    Dim PoolItem As New ListViewItem(st + ":00  --  " + fn + ":00")
                    Dim subItem As New ListViewItem.ListViewSubItem(PoolItem, TAS.RxText.Text)
                    PoolItem.SubItems.Add(subItem)
                    subItem = New ListViewItem.ListViewSubItem(PoolItem, TAS.TxText.Text)
                    PoolItem.SubItems.Add(subItem)
                    subItem = New ListViewItem.ListViewSubItem(PoolItem, If(A, TAS.Ktext.Text, TAS.PriorityBOX.Text))
                    PoolItem.SubItems.Add(subItem)
                    subItem = New ListViewItem.ListViewSubItem(PoolItem, TAS.PrimText.Text)
                    PoolItem.SubItems.Add(subItem)
                    TimeList.Items.Add(PoolItem)
                    ch = True
                Next

                TimeList.EndUpdate()
                If ch Then
                    Exit Do
                Else
                    MsgBox(Strings(1193), MsgBoxStyle.Exclamation)
                End If
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        Finally
            TAS.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the selected row into the dialog and writes the result back; if the picked hours form
    ''' several runs, the first run replaces the selected row and each further run is appended as a
    ''' new row.
    ''' </summary>
    Friend Sub EditTimeSpan(TimeList As ListView, Optional ByVal A As Boolean = False)
        If TimeList.SelectedItems.Count = 0 Then Return
        Dim TAS As New TimeAndSpeed
        Try
            TAS.PriorityBOX.Text = TimeList.SelectedItems(0).SubItems(3).Text
            TAS.RxText.Text = TimeList.SelectedItems(0).SubItems(1).Text
            TAS.TxText.Text = TimeList.SelectedItems(0).SubItems(2).Text
            TAS.PrimText.Text = TimeList.SelectedItems(0).SubItems(4).Text
            If A Then

                TAS.Label10.Text = Strings(221)  'Цена
                TAS.Label8.Text = Strings(1019) '"Стоимость минуты интернет соединения"
                TAS.Label7.Text = Strings(1020) '"Стоимость дополнительно начисляемого трафика"
                ' In price mode column 3 holds the price, so it also fills Ktext.
                TAS.Ktext.Text = TimeList.SelectedItems(0).SubItems(3).Text
                TAS.Kbox.Visible = True
                TAS.PrimText.TabStop = False
                TAS.Kbox.TabIndex = TAS.PrimText.TabIndex - 1
                TAS.CurrencuLBL1.Visible = True
                TAS.CurrencuLBL2.Visible = True
                TAS.CurrencuLBL1.Text = MyParams.CurrencyName
                TAS.CurrencuLBL2.Text = MyParams.CurrencyName
                TAS.Text = Strings(1021)
            End If
            TAS.TimeArray = New Boolean(1, 23) {}
            ' The selected row is excluded so that its own hours are not shown as taken.
            CheckUsedTime(TAS, TimeList, TimeList.SelectedIndices(0))
            For i = 0 To 23
                ' Characters 1-2 and 12-13 of "HH:00  --  HH:00" are the start and end hours,
                ' compared numerically with i; "02:00  --  05:00" marks hours 2, 3 and 4.
                If i >= Mid(TimeList.SelectedItems(0).Text, 1, 2) And i < Mid(TimeList.SelectedItems(0).Text, 12, 2) Then TAS.TimeArray(0, i) = True
            Next

            Do While TAS.ShowDialog = DialogResult.OK
                Dim Start = -1
                Dim st = ""
                Dim fn = ""
                Dim j = 0
                Dim Ch As Boolean = False
                For i = 0 To 23
                    If Start = -1 And TAS.TimeArray(0, i) Then Start = 0 : st = i : If i < 10 Then st = "0" & st
                    If Start = 0 And Not TAS.TimeArray(0, i) Then
                        Start = -1 : fn = i : If i < 10 Then fn = "0" & fn
                    ElseIf i = 23 And Start = 0 And TAS.TimeArray(0, i) Then
                        fn = 24
                    Else
                        Continue For
                    End If

                    ' j only separates the first run, which overwrites the selected row, from the
                    ' runs after it.
                    If j = 0 Then
                        j = j + 1
                        TimeList.SelectedItems(0).SubItems(0).Text = st + ":00  --  " + fn + ":00"
                        TimeList.SelectedItems(0).SubItems(1).Text = TAS.RxText.Text
                        TimeList.SelectedItems(0).SubItems(2).Text = TAS.TxText.Text
                        TimeList.SelectedItems(0).SubItems(3).Text = If(A, TAS.Ktext.Text, TAS.PriorityBOX.Text)
                        TimeList.SelectedItems(0).SubItems(4).Text = TAS.PrimText.Text
                        Ch = True
                    Else
                        Dim PoolItem As New ListViewItem(st + ":00  --  " + fn + ":00")
                        Dim subItem As New ListViewItem.ListViewSubItem(PoolItem, TAS.RxText.Text)
                        PoolItem.SubItems.Add(subItem)
                        subItem = New ListViewItem.ListViewSubItem(PoolItem, TAS.TxText.Text)
                        PoolItem.SubItems.Add(subItem)
                        subItem = New ListViewItem.ListViewSubItem(PoolItem, If(A, TAS.Ktext.Text, TAS.PriorityBOX.Text))
                        PoolItem.SubItems.Add(subItem)
                        subItem = New ListViewItem.ListViewSubItem(PoolItem, TAS.PrimText.Text)
                        PoolItem.SubItems.Add(subItem)
                        TimeList.Items.Add(PoolItem)
                        Ch = True
                    End If
                Next
                If Ch Then
                    Exit Do
                Else
                    MsgBox(Strings(1193), MsgBoxStyle.Exclamation)
                End If

            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        Finally
            TAS.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets row 1 of TimeArray for each hour inside the half-open range from start to end of any
    ''' list row other than ExcludeInd; a row whose text cannot be read as hours raises an error,
    ''' which is logged and ends the scan.
    ''' </summary>
    Private Sub CheckUsedTime(TAS As TimeAndSpeed, TimeList As ListView, Optional ByVal ExcludeInd As Integer = -1)
        Try
            For i = 0 To 23
                For j = 0 To TimeList.Items.Count - 1
                    If ExcludeInd <> j AndAlso (i >= Mid(TimeList.Items(j).Text, 1, 2) And i < Mid(TimeList.Items(j).Text, 12, 2)) Then TAS.TimeArray(1, i) = True
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

End Module
''' <summary>
''' Declares no members, and nothing in this module uses it.
''' </summary>
Class FlowThreadControllerObj
End Class
End Namespace
