' Builds a checklist of the other tarifs plus one custom entry, and wires the dialog's close
' buttons and field input checks. Each tarif in MyParams.Tarifs is listed, except the one whose
' name equals MyGroup, with its GUID as Tag. An item starts checked when its key, in string form,
' appears in LinkedGroups.
Partial Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    Public Sub FillLinkedTarifs()
        Try
            GroupsList.Items.Clear()
            For Each mTarif In MyParams.Tarifs
                If MyGroup <> mTarif.Name Then
                    Dim NewItem As New ListViewItem(mTarif.Name)
                    NewItem.Tag = mTarif.GUID
                    NewItem.ImageIndex = 0
                    ' Matching is by text, so an entry in LinkedGroups must equal GUID.ToString
                    ' exactly to be checked.
                    If Array.IndexOf(LinkedGroups.ToArray, mTarif.GUID.ToString) > -1 Then
                        NewItem.Checked = True
                    End If
                    GroupsList.Items.Add(NewItem)
                End If
            Next

            Dim CustomItem = New ListViewItem(Core.Strings(1189))
            ' The custom entry's numeric Tag is matched against LinkedGroups by its decimal string
            ' form.
            If Array.IndexOf(LinkedGroups.ToArray, (12211221122112L).ToString) > -1 Then
                CustomItem.Checked = True
            End If
            CustomItem.Tag = 12211221122112L
            CustomItem.ImageIndex = 1
            GroupsList.Items.Add(CustomItem)

        Catch ex As Exception
            ' An exception stops the fill partway, and items already added stay in GroupsList.
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub TrafCost_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TrafCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TrafCost_TextChanged(sender As Object, e As System.EventArgs) Handles TrafCost.TextChanged
        CheckInt(sender, True, -32000.0F, 32000.0F)
    End Sub

    Private Sub NameText_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles NameText.KeyPress
        CheckName(sender, e)
    End Sub

    Private Sub NameText_TextChanged(sender As Object, e As System.EventArgs) Handles NameText.TextChanged
        CheckTarif(sender)
    End Sub

End Class
