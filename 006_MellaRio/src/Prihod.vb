''' <summary>
''' The stock item window of the stock list (edit or copy). The caller fills the type's fields
''' (FieldsMain), the item's values (FieldsAndValues), the count and the reserve; after OK it reads
''' Pcount, Reserved, ReservedSize, FieldsAndValues and the GUIDs of the fields changed here
''' (FieldsChanged).
''' </summary>
Partial Friend Class Prihod
    Inherits Form

    Friend CurStockItem As Settings.StockItemInfo
    Friend FieldsMain As New List(Of Settings.Fields)
    Friend FieldsAndValues As New List(Of User.PersonalInfo2.FieldsAndValues)
    Friend FieldsChanged As New List(Of Long)
    ''' <summary>
    ''' Set while ValueBox is filled from the list, so that filling it is not taken as an edit.
    ''' </summary>
    Private FillingValue As Boolean

    ''' <summary>
    ''' The name of the item's stock type, shown at the top.
    ''' </summary>
    Friend Property DstType As String
        Get
            Return DstLink.Text
        End Get
        Set(value As String)
            DstLink.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The reserved quantity (ReservedText); text that is not a number reads as 0.
    ''' </summary>
    Friend Property ReservedSize As Decimal
        Get
            Dim T As String = ReservedText.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            Return If(IsNumeric(T), CDec(T), 0)
        End Get
        Set(value As Decimal)
            ReservedText.Text = CStr(value)
        End Set
    End Property

    ''' <summary>
    ''' Shows the unit of the item in DstLink.Tag beside the count.
    ''' </summary>
    Friend Sub GetCap()
        Try
            Dim Item As Settings.StockItemInfo = DstLink.Tag
            If Not IsNothing(Item) AndAlso Not IsNothing(Item.StockType) Then MeasureLabel.Text = Item.StockType.MeasureName
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Private Sub Prihod_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            EnableDoubleBuffer(FieldsList)
            Me.Icon = My.Resources.NewICON
            ReservedText.Enabled = Reserved.Checked
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Private Function FieldValueText(GUID As Long) As String
        Dim FV As User.PersonalInfo2.FieldsAndValues = FieldsAndValues.FindFieldInList(GUID)
        If IsNothing(FV) Then Return ""
        Return If(IsArray(FV.FieldValue), CStr(FV.FieldValue(0)), CStr(FV.FieldValue))
    End Function

    Private Sub FieldsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles FieldsList.RetrieveVirtualItem
        Dim Fld As Settings.Fields = FieldsMain(e.ItemIndex)
        e.Item = New ListViewItem(New String() {Fld.FieldName, FieldValueText(Fld.GUID)})
    End Sub

    Private Sub FieldsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FieldsList.SelectedIndexChanged
        FillingValue = True
        ValueBox.Enabled = FieldsList.SelectedIndices.Count > 0
        ValueBox.Text = If(ValueBox.Enabled, FieldValueText(FieldsMain(FieldsList.SelectedIndices(0)).GUID), "")
        FillingValue = False
    End Sub

    ''' <summary>
    ''' Writes the edited value into the selected field (adding the field to the item when it has
    ''' none) and marks the field changed.
    ''' </summary>
    Private Sub ValueBox_TextChanged(sender As Object, e As EventArgs) Handles ValueBox.TextChanged
        If FillingValue Or FieldsList.SelectedIndices.Count = 0 Then Exit Sub
        Try
            Dim Fld As Settings.Fields = FieldsMain(FieldsList.SelectedIndices(0))
            Dim FV As User.PersonalInfo2.FieldsAndValues = FieldsAndValues.FindFieldInList(Fld.GUID)
            If IsNothing(FV) Then
                FieldsAndValues.Add(New User.PersonalInfo2.FieldsAndValues(Fld.GUID, ValueBox.Text, Fld.FieldType))
            Else
                FV.FieldValue = ValueBox.Text
            End If
            If FieldsChanged.IndexOf(Fld.GUID) < 0 Then FieldsChanged.Add(Fld.GUID)
            FieldsList.Invalidate()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Reserved_CheckedChanged(sender As Object, e As EventArgs) Handles Reserved.CheckedChanged
        ReservedText.Enabled = Reserved.Checked
    End Sub

    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        ' The caller converts the count with CDec, so only a number is let through.
        If Not IsNumeric(Pcount.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
            Pcount.ForeColor = Bad_Data_Color
            Pcount.Focus()
            Exit Sub
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
