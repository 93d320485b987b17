Namespace ZentaLia
Partial Class ADD_Tarif

    ''' <summary>
    ''' The tariff list of the groups editor, refreshed after a tariff is saved.
    ''' </summary>
    Friend BackLink As ListView

    ''' <summary>
    ''' Fills GroupsList with every tariff but the one being edited (MyGroup), ticking those in
    ''' LinkedGroups, and last the custom item (GUID 12211221122112).
    ''' </summary>
    Public Sub FillLinkedTarifs()
        Try
            GroupsList.Items.Clear()
            For Each mTarif As Settings.TarifInfo In MyParams.Tarifs
                If MyGroup <> mTarif.Name Then
                    Dim NewItem As New ListViewItem(mTarif.Name)
                    NewItem.Tag = mTarif.GUID
                    NewItem.ImageIndex = 0
                    If LinkedGroups.IndexOf(mTarif.GUID.ToString) > -1 Then NewItem.Checked = True
                    GroupsList.Items.Add(NewItem)
                End If
            Next
            Dim CustomItem As New ListViewItem(Strings(1189))
            If LinkedGroups.IndexOf((12211221122112L).ToString) > -1 Then CustomItem.Checked = True
            CustomItem.Tag = 12211221122112L
            CustomItem.ImageIndex = 1
            GroupsList.Items.Add(CustomItem)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
End Namespace
