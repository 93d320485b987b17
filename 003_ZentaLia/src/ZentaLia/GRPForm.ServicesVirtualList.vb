' Supplies rows on demand for the virtual ServicesList, mapping one flat item index onto four
' consecutive ranges: client services, then turbos, then delayed pays, then reservings. Each row
' shows a name, a count from the matching FindUSRsIndex helper, a cost and, when exactly one user
' is in UsrsList, a start date. The check state comes from the settings when UsrsList is empty,
' and from SVC_TMP or GlobalServicesState otherwise. GlobalDrawedCheckBoxes, GlobalServicesState
' and GlobalServicesColor are read by the same flat index, so they must cover every index of the
' ranges that use them. A second handler enables toolbar and menu commands by selection.
Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the range that holds the requested index and subtracts the sizes of the earlier
    ''' ranges. For example, with 5 client services, 2 turbos and 3 delayed pays, index 6 is turbo 1
    ''' (6-5), and index 8 is delayed pay 1 (8-5-2).
    ''' </summary>
    Private Sub ServicesList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ServicesList.RetrieveVirtualItem
        Try
            Dim lvi As New ListViewItem
            ' The item's own text is SubItems(0), so adding three subitems makes indices 1 to 3
            ' exist for the columns filled below.
            Dim lvs As New ListViewItem.ListViewSubItem(lvi, "")
            lvi.SubItems.Add(lvs)
            lvi.SubItems.Add(New ListViewItem.ListViewSubItem(lvi, ""))
            lvi.SubItems.Add(New ListViewItem.ListViewSubItem(lvi, ""))

            If e.ItemIndex < MyParams.ClientServices.Count Then
                Dim strspace As String = ""
                ' Indents by hierarchy level, four spaces per level, so a RootLevel of 2 prefixes
                ' eight spaces; a level of 0 or less adds none.
                For i As Integer = 1 To MyParams.ClientServices(e.ItemIndex).RootLevel
                    strspace &= "    "
                Next
                lvi.Text = strspace & MyParams.ClientServices(e.ItemIndex).Name
                ' The Integer count is converted implicitly to the column text.
                lvi.SubItems(1).Text = FindUSRsIndexFromService(MyParams.ClientServices(e.ItemIndex).GUID, -1).Count
                ' Icon priority is SMS, then email, then one-time, then TV type. A TV service
                ' whose type is not Smotreshka gets no ImageIndex here.
                If MyParams.ClientServices(e.ItemIndex).IsSMSService = True Then
                    lvi.ImageIndex = 5
                ElseIf MyParams.ClientServices(e.ItemIndex).IsEmailService = True Then
                    lvi.ImageIndex = 6
                ElseIf MyParams.ClientServices(e.ItemIndex).OneTimeService = True Then
                    lvi.ImageIndex = 1
                ElseIf MyParams.ClientServices(e.ItemIndex).IsTVService > 0 Then
                    Select Case MyParams.ClientServices(e.ItemIndex).IsTVService
                        Case Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                            lvi.ImageIndex = 7
                    End Select
                Else
                    lvi.ImageIndex = 0
                End If
                lvi.SubItems(2).Text = MyParams.ClientServices(e.ItemIndex).PaySize
                ' Stays "-" unless exactly one user is listed and one of that user's current
                ' services points at this service; the first match wins.
                Dim tmp As String = "-"
                If UsrsList.Count = 1 Then
                    For Each item As CurServiceInfo In UsrsList(0).Billing.CurServices
                        If item.DstGUID = MyParams.ClientServices(e.ItemIndex).GUID Then
                            tmp = item.StartDate
                            Exit For
                        End If
                    Next
                End If
                lvi.SubItems(3).Text = tmp
                lvi.Tag = MyParams.ClientServices(e.ItemIndex).GUID
                lvi.Checked = True
                ' With no users listed, the box mirrors the service's visibility flag. Otherwise
                ' it reads SVC_TMP at the same index, so SVC_TMP must be sized to the client
                ' services.
                If UsrsList.Count = 0 Then
                    lvi.Checked = MyParams.ClientServices(e.ItemIndex).IsVisible
                Else
                    lvi.Checked = SVC_TMP(e.ItemIndex)
                End If
            ElseIf e.ItemIndex < MyParams.ClientServices.Count + MyParams.Turbos.Count Then
                lvi.ImageIndex = 2
                ' Converts the flat index into a position in Turbos.
                Dim i As Integer = e.ItemIndex - MyParams.ClientServices.Count
                lvi.Text = MyParams.Turbos(i).Name
                lvi.SubItems(1).Text = FindUSRsIndexInTurbo(MyParams.Turbos(i).GUID, -1).Count
                lvi.SubItems(2).Text = MyParams.Turbos(i).TurboCost
                lvi.Tag = MyParams.Turbos(i).GUID
                ' The flag is False while the check state is being assigned and is set to True
                ' once it is settled, in every branch below.
                GlobalDrawedCheckBoxes(e.ItemIndex) = False
                If UsrsList.Count = 0 Then
                    lvi.Checked = True
                    lvi.Checked = MyParams.Turbos(i).Enabled
                    GlobalDrawedCheckBoxes(e.ItemIndex) = True
                Else
                    If UsrsList.Count = 1 Then
                        ' Element 0 of the GetTurboAndPromisePay result decides whether the row is
                        ' black or dark gray; delayed pays use element 2 and reservings element
                        ' 12.
                        lvi.ForeColor = If(CBool(GetTurboAndPromisePay(UsrsList(0), True, False)(0)), Color.Black, Color.DarkGray)
                        Dim tmp As String = "-"
                        ' A start date is shown only when IsTurbo holds for the user and the
                        ' user's TurboGUID matches a configured turbo.
                        If IsTurbo(UsrsList(0), 0L) Then
                            For Each item As Settings.TurboInfo In MyParams.Turbos
                                If item.GUID = UsrsList(0).Billing.TurboGUID Then
                                    tmp = UsrsList(0).Billing.TurboStartIn
                                    Exit For
                                End If
                            Next
                        End If
                        lvi.SubItems(3).Text = tmp
                    End If
                    ' The stored state is applied unless the row is dark gray and its state is
                    ' False, in which case the item keeps its default unchecked box. With several
                    ' users the ForeColor is still the default at this point, so the state is
                    ' always applied.
                    If GlobalServicesState(e.ItemIndex) Or lvi.ForeColor <> Color.DarkGray Then
                        lvi.Checked = True
                        lvi.Checked = GlobalServicesState(e.ItemIndex)
                    End If
                    GlobalDrawedCheckBoxes(e.ItemIndex) = True
                End If
            ElseIf e.ItemIndex < MyParams.ClientServices.Count + MyParams.Turbos.Count + MyParams.DelayedPays.Count Then
                lvi.ImageIndex = 3
                ' Subtracts both earlier range sizes to get the position in DelayedPays.
                Dim i As Integer = e.ItemIndex - MyParams.ClientServices.Count - MyParams.Turbos.Count
                lvi.SubItems(1).Text = FindUSRsIndexInDelayedFee(MyParams.DelayedPays(i).GUID, -1).Count
                lvi.SubItems(2).Text = MyParams.DelayedPays(i).DelayedFeeCost
                lvi.Text = MyParams.DelayedPays(i).Name
                lvi.Tag = MyParams.DelayedPays(i).GUID
                GlobalDrawedCheckBoxes(e.ItemIndex) = False
                If UsrsList.Count = 0 Then
                    lvi.Checked = True
                    lvi.Checked = MyParams.DelayedPays(i).Enabled
                    GlobalDrawedCheckBoxes(e.ItemIndex) = True
                Else
                    If UsrsList.Count = 1 Then
                        lvi.ForeColor = If(CBool(GetTurboAndPromisePay(UsrsList(0), True, False)(2)), Color.Black, Color.DarkGray)
                        Dim tmp As String = "-"
                        ' Start date comes from the user's billing only when IsPromisedPay holds
                        ' and DelayedFeeGUID matches a configured delayed pay.
                        If IsPromisedPay(UsrsList(0), 0L) Then
                            For Each item As Settings.DelayedFeeInfo In MyParams.DelayedPays
                                If item.GUID = UsrsList(0).Billing.DelayedFeeGUID Then
                                    tmp = UsrsList(0).Billing.DelayedPayStartIn
                                    Exit For
                                End If
                            Next
                        End If
                        lvi.SubItems(3).Text = tmp
                    End If
                    If GlobalServicesState(e.ItemIndex) Or lvi.ForeColor <> Color.DarkGray Then
                        lvi.Checked = True
                        lvi.Checked = GlobalServicesState(e.ItemIndex)
                    End If
                    GlobalDrawedCheckBoxes(e.ItemIndex) = True
                End If
            ElseIf e.ItemIndex < MyParams.ClientServices.Count + MyParams.Turbos.Count + MyParams.DelayedPays.Count + MyParams.Reservings.Count Then
                lvi.ImageIndex = 4
                Dim i As Integer = e.ItemIndex - MyParams.ClientServices.Count - MyParams.Turbos.Count - MyParams.DelayedPays.Count
                lvi.SubItems(1).Text = FindUSRsIndexInReserving(MyParams.Reservings(i).GUID, -1).Count
                lvi.SubItems(2).Text = MyParams.Reservings(i).ReservingCost
                lvi.Text = MyParams.Reservings(i).Name
                lvi.Tag = MyParams.Reservings(i).GUID
                GlobalDrawedCheckBoxes(e.ItemIndex) = False
                If UsrsList.Count = 0 Then
                    lvi.Checked = True
                    lvi.Checked = MyParams.Reservings(i).Enabled
                    GlobalDrawedCheckBoxes(e.ItemIndex) = True
                Else
                    If UsrsList.Count = 1 Then
                        lvi.ForeColor = If(CBool(GetTurboAndPromisePay(UsrsList(0), True, False)(12)), Color.Black, Color.DarkGray)
                        Dim tmp As String = "-"
                        If IsReserving(UsrsList(0), 0L) Then
                            For Each item As Settings.ReservingInfo In MyParams.Reservings
                                ' Reservings are matched by the user's ReservingParentGUID, not by
                                ' a direct reserving GUID.
                                If item.GUID = UsrsList(0).Billing.ReservingParentGUID Then
                                    tmp = UsrsList(0).Billing.ReservationStart
                                    Exit For
                                End If
                            Next
                        End If
                        lvi.SubItems(3).Text = tmp
                    End If
                    If GlobalServicesState(e.ItemIndex) Or lvi.ForeColor <> Color.DarkGray Then
                        lvi.Checked = True
                        lvi.Checked = GlobalServicesState(e.ItemIndex)
                    End If
                    GlobalDrawedCheckBoxes(e.ItemIndex) = True
                End If
            End If
            ' With several users the color set above is overridden: MediumBlue where
            ' GlobalServicesColor is True, Gray otherwise.
            If UsrsList.Count > 1 Then
                lvi.ForeColor = If(GlobalServicesColor(e.ItemIndex) = True, Color.MediumBlue, Color.Gray)
            End If
            e.Item = lvi
        Catch ex As Exception
            ' Any exception, such as an index past the end of SVC_TMP or one of the Global arrays,
            ' is swallowed, and RetGoodItem supplies the row so the virtual list still receives an
            ' item.
            e.Item = RetGoodItem(ServicesList)
        End Try
    End Sub

    ''' <summary>
    ''' The two toolbar buttons and two menu items are enabled only while at least one row is
    ''' selected.
    ''' </summary>
    Private Sub ServicesList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServicesList.SelectedIndexChanged
        ToolStripButton21.Enabled = ServicesList.SelectedIndices.Count > 0
        ToolStripButton23.Enabled = ServicesList.SelectedIndices.Count > 0
        ToolStripMenuItem21.Enabled = ServicesList.SelectedIndices.Count > 0
        ToolStripMenuItem22.Enabled = ServicesList.SelectedIndices.Count > 0
    End Sub

End Class
End Namespace
