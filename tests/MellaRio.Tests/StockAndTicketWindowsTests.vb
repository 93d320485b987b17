Imports System.Windows.Forms
Imports Xunit
Imports MellaRio.ZentaLia

''' <summary>
''' The console's stock windows (the stock picker of a client's stock field, the stock item window
''' of the stock list) and its ticket window, driven as their callers (Core.AddUsr_SetFieldDate_Click, SkladMain.EditItem,
''' Core.Addusr_ToolStripButton36_Click) drive them.
''' </summary>
Public Class StockAndTicketWindowsTests

    Private Shared Function NewCableType() As Settings.StockTypeInfo
        Dim NameField As New Settings.Fields(0, "Name", MellaRio.Core.FieldTypeInfo.TextValue, {})
        Return New Settings.StockTypeInfo(-5, "Cable", "", False, "m", New List(Of Settings.Fields) From {NameField})
    End Function

    ''' <summary>
    ''' A client holding 2 m of a cable with 10 m left may take up to 12 m of it: 13 is refused,
    ''' 12 is taken, and the window hides with OK for the caller's wait loop.
    ''' </summary>
    <Fact>
    Public Sub StockPickerTakesNoMoreThanIsLeft()
        MellaRio.Core.CreateParams()
        MellaRio.Core.InitStrings()
        If IsNothing(MellaRio.Core.MyParams.StockItems) Then MellaRio.Core.MyParams.StockItems = New List(Of Settings.StockItemInfo)
        Dim T As Settings.StockTypeInfo = NewCableType()
        Dim Values As New List(Of MellaRio.User.PersonalInfo2.FieldsAndValues) From {New MellaRio.User.PersonalInfo2.FieldsAndValues(T.Fields(0).GUID, "UTP-5", MellaRio.Core.FieldTypeInfo.TextValue)}
        Dim Item As New Settings.StockItemInfo(7, T, Now, 0, 10, 10, Values, New List(Of Settings.StockItemInfo.LinkedInfo), 0)
        MellaRio.Core.MyParams.StockItems.Add(Item)

        Dim W As New MellaRio.SkladMenu With {.StockType = T, .ItemID = 7, .PrevCount = 2}
        W.StockList.Columns.Add("", 100)
        W.StockList.Columns.Add("", 100)
        W.StockList.Columns.Add("", 100)
        W.Show()
        Application.DoEvents()
        Assert.Equal(1, W.StockList.Items.Count)
        Assert.Equal("UTP-5", W.StockList.Items(0).SubItems(2).Text)
        Assert.Equal(0, W.StockList.SelectedIndices(0))

        W.QuantityText.Text = "13"
        W.OKButton.PerformClick()
        Assert.True(W.Visible)
        Assert.Null(W.SelArr)

        W.QuantityText.Text = "12"
        W.OKButton.PerformClick()
        Assert.False(W.Visible)
        Assert.Equal(DialogResult.OK, W.DialogResult)
        Assert.Equal(0, W.SelArr(0))
        Assert.Equal(12D, W.SavedCount)
        W.Dispose()
    End Sub

    ''' <summary>
    ''' Typing a value for a field the item lacks adds it and marks the field changed; OK needs a
    ''' number in the count.
    ''' </summary>
    <Fact>
    Public Sub StockItemWindowRecordsEditedFields()
        MellaRio.Core.CreateParams()
        MellaRio.Core.InitStrings()
        Dim F As New MellaRio.Prihod
        F.FieldsMain.AddRange(NewCableType().Fields)
        Dim FieldGUID As Long = F.FieldsMain(0).GUID
        F.FieldsList.VirtualListSize = F.FieldsMain.Count
        F.Pcount.Text = "ten"
        F.Show()
        Application.DoEvents()
        F.FieldsList.SelectedIndices.Add(0)
        F.ValueBox.Text = "UTP-6"
        Assert.Equal(New List(Of Long) From {FieldGUID}, F.FieldsChanged)
        Assert.Equal("UTP-6", CStr(MellaRio.FindIndexCore.FindFieldInList(F.FieldsAndValues, FieldGUID).FieldValue))

        F.OkButtonMain.PerformClick()
        Assert.True(F.Visible)
        F.Pcount.Text = "10"
        F.OkButtonMain.PerformClick()
        Assert.Equal(DialogResult.OK, F.DialogResult)
        F.Dispose()
    End Sub

    ''' <summary>
    ''' The alert time the window is given is the one the caller reads back from the calendar and
    ''' the hour and minute boxes.
    ''' </summary>
    <Fact>
    Public Sub TicketAlertTimeRoundTrips()
        MellaRio.Core.CreateParams()
        MellaRio.Core.InitStrings()
        Dim E As New MellaRio.TicketEdit
        Dim Alert As New Date(2024, 3, 5, 9, 30, 0)
        E.SetTime(Alert)
        Dim Back As Date = E.MonthCalendar1.SelectionRange.Start.AddHours(CDbl(E.HH.Text)).AddMinutes(CDbl(E.MM.Text))
        Assert.Equal(Alert, Back)
        Assert.Equal(3, E.Theme.Items.Count)
        E.Dispose()
    End Sub

    ''' <summary>
    ''' The cashier window lists the client list's columns; a column the cashier hides starts
    ''' unchecked, so saving the cashier keeps it hidden.
    ''' </summary>
    <Fact>
    Public Sub CashierWindowKeepsHiddenColumns()
        MellaRio.Core.CreateParams()
        MellaRio.Core.InitStrings()
        Dim Col1 As New ColumnInfo("Client", 0, 100, "Client", True, 1)
        Dim Col2 As New ColumnInfo("Address", 1, 100, "Address", True, 2)
        MellaRio.Core.MyParams.Columns.Clear()
        MellaRio.Core.MyParams.Columns.AddRange({Col1, Col2})
        Dim Cashier As New Settings.CashierInfo("kassa", "", "", New List(Of String), "", 5, "", "", New List(Of ULong) From {MellaRio.Core.GetInt64HashCode("Address_ColumnMain")}, New List(Of ULong), 0, 0, Nothing)
        Dim K As New AddKassir With {.CurCashier = Cashier}
        K.Show()
        Application.DoEvents()
        Dim Address As ListViewItem = K.ElementsList.Items.Cast(Of ListViewItem).First(Function(I) CStr(I.Tag) = "Address_ColumnMain")
        Dim Client As ListViewItem = K.ElementsList.Items.Cast(Of ListViewItem).First(Function(I) CStr(I.Tag) = "Client_ColumnMain")
        Assert.False(Address.Checked)
        Assert.True(Client.Checked)
        K.Dispose()
    End Sub

    ''' <summary>
    ''' A cashier group's row edited in the cashier window (group mode) and OK'd takes the group's
    ''' new name, comment and addresses, which the next edit shows.
    ''' </summary>
    <Fact>
    Public Sub CashierGroupRowKeepsWhatTheGroupPanelGave()
        MellaRio.Core.CreateParams()
        MellaRio.Core.InitStrings()
        MellaRio.Core.SVC_Connector = New MellaRio.ServiceConnector("127.0.0.1", 1, "kassa", "pass1", GetType(MellaRio.ServiceConnector_Core))
        Dim Cashier As New Settings.CashierInfo("Night", "", String.Join("||", Enumerable.Repeat("False", 44)), New List(Of String), "", 5, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing) With {.Comment = "old", .AvailableFrom = "old"}
        Dim Row As ListViewItem = MellaRio.Core.GetCashierLVI(Cashier)
        Dim Group As New Settings.CashierGroupInfo With {.Name = "Night"}
        WindowAnswers.Answer(Of AddKassir)(Sub(K)
                                               K.Name2.Text = "Night 2"
                                               K.Comment2.Text = "night shift"
                                               K.AvailableFrom2.Text = "10.0.0.0/24"
                                               K.Button1.PerformClick()
                                           End Sub)
        MellaRio.Core.EditCashierFromLVI(Row, Cashier, Nothing, Nothing, True, Group)
        Assert.Equal("Night 2", Row.Text)
        Assert.Equal("night shift", Row.SubItems(5).Text)
        Assert.Equal("10.0.0.0/24", CStr(Row.SubItems(0).Tag(4)))
        Assert.Equal("night shift", Group.Comment)
    End Sub

End Class
