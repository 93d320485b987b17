' Supplies rows on demand to the virtual services ListView and keeps its toolbar buttons in step
' with the selection. For each requested row, the retrieve handler maps the row index through
' ServicesLayoutList to an entry of MyServices. It then builds a ListViewItem whose columns, icon
' and check state depend on the entry's runtime type and on how many users are in UsrsList: none,
' one or several. The same mapped index is shared with several parallel per-service arrays, which
' act as caches and state flags for the rows. The selection handler enables or disables the
' related toolbar and menu commands.
Imports MellaRio.Settings
Imports MellaRio.Languages.Translation
Partial Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Вертуальный список услуг
    ''' </summary>
    Private Sub ServicesList_RetrieveVirtualItem(sender As Object, e As Windows.Forms.RetrieveVirtualItemEventArgs) Handles ServicesList.RetrieveVirtualItem
        Try

            ' Five subitems are added up front so each branch below can write columns 1 to 4 by
            ' index without a range error. Columns a branch does not fill stay blank, and the last
            ' one stays "-".
            Dim n As New ListViewItem, i2 As New ListViewItem.ListViewSubItem(n, "")
            n.SubItems.Add(i2)
            n.SubItems.Add(New ListViewItem.ListViewSubItem(n, ""))
            n.SubItems.Add(New ListViewItem.ListViewSubItem(n, ""))
            n.SubItems.Add(New ListViewItem.ListViewSubItem(n, ""))
            n.SubItems.Add(New ListViewItem.ListViewSubItem(n, "-"))

            ' ServicesLayoutList translates the displayed row into an index in MyServices. That
            ' same translated index addresses UsersOnServices, UsersOnServices2, SVC_TMP,
            ' GlobalDrawedCheckBoxes, GlobalServicesState and GlobalServicesColor. SvcN is held as
            ' Object, so members such as UsersCount are resolved late-bound.
            Dim SvcN As Object = MyServices(ServicesLayoutList(e.ItemIndex)), c As Type = SvcN.GetType(), tmpstr As String

            ' Dispatches on the exact runtime type of the entry. An object of any other type
            ' matches no case and keeps blank columns, so only the common steps after End Select
            ' apply to it.
            Select Case c
                Case GetType(Settings.CustomServiceInfo)
                    tmpstr = ""
                    ' Indents the name by four spaces per RootLevel, which shows the hierarchy in
                    ' the first column. For example, RootLevel 2 gives eight leading spaces, and
                    ' RootLevel 0 or less gives none.
                    For ci = 1 To DirectCast(SvcN, Settings.CustomServiceInfo).RootLevel
                        tmpstr &= "    "
                    Next
                    n.Text = tmpstr & DirectCast(SvcN, Settings.CustomServiceInfo).Name
                    ' A value of -1 marks a count not yet fetched. The first request copies
                    ' UsersCount into the cache, and later redraws of the row reuse the cached
                    ' number.
                    If UsersOnServices(ServicesLayoutList(e.ItemIndex)) = -1 Then UsersOnServices(ServicesLayoutList(e.ItemIndex)) = SvcN.UsersCount
                    If UsersOnServices2(ServicesLayoutList(e.ItemIndex)) = -1 Then UsersOnServices2(ServicesLayoutList(e.ItemIndex)) = SvcN.UsersCount2
                    n.SubItems(1).Text = UsersOnServices(ServicesLayoutList(e.ItemIndex))
                    n.SubItems(3).Text = UsersOnServices2(ServicesLayoutList(e.ItemIndex))
                    ' The branch order decides the icon. SMS, email, StopAds and FriendlyAccess
                    ' are tested before the one-time-payment test, so a one-time SMS service still
                    ' gets the SMS image.
                    If DirectCast(SvcN, Settings.CustomServiceInfo).ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
                        n.ImageIndex = 5
                    ElseIf DirectCast(SvcN, Settings.CustomServiceInfo).ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Then
                        n.ImageIndex = 6
                    ElseIf DirectCast(SvcN, Settings.CustomServiceInfo).ServiceType = CustomServiceInfo.ServiceTypeInfo.StopAds Then
                        n.ImageIndex = 13
                    ElseIf DirectCast(SvcN, Settings.CustomServiceInfo).ServiceType = CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                        n.ImageIndex = 18
                    ElseIf DirectCast(SvcN, Settings.CustomServiceInfo).PaysLimit = 1 Or DirectCast(SvcN, Settings.CustomServiceInfo).PayAfterDay2 = CustomServiceInfo.ServicePaymentType.OneTime Then
                        n.ImageIndex = 1
                    ElseIf DirectCast(SvcN, Settings.CustomServiceInfo).ServiceType >= 10 Then
                        Select Case DirectCast(SvcN, Settings.CustomServiceInfo).ServiceType
                            Case CustomServiceInfo.ServiceTypeInfo.Smotreshka
                                n.ImageIndex = 7
                            Case CustomServiceInfo.ServiceTypeInfo.OmegaTV
                                n.ImageIndex = 8
                            Case CustomServiceInfo.ServiceTypeInfo.TV24h
                                n.ImageIndex = 9
                            Case CustomServiceInfo.ServiceTypeInfo.TrinitY
                                n.ImageIndex = 10
                            Case CustomServiceInfo.ServiceTypeInfo.ProstoTV
                                n.ImageIndex = 11
                            Case CustomServiceInfo.ServiceTypeInfo.Megogo
                                n.ImageIndex = 12
                            Case CustomServiceInfo.ServiceTypeInfo.StopAds
                                n.ImageIndex = 13
                            Case CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL
                                n.ImageIndex = 14
                            Case CustomServiceInfo.ServiceTypeInfo.SweetTV
                                n.ImageIndex = 15
                            Case CustomServiceInfo.ServiceTypeInfo.Zajzev
                                n.ImageIndex = 16
                            Case CustomServiceInfo.ServiceTypeInfo.Wink
                                n.ImageIndex = 17
                            Case CustomServiceInfo.ServiceTypeInfo.TVIPmedia
                                n.ImageIndex = 19
                            Case CustomServiceInfo.ServiceTypeInfo.Tvime
                                n.ImageIndex = 20
                            Case CustomServiceInfo.ServiceTypeInfo.Moovi
                                n.ImageIndex = 21
                            Case CustomServiceInfo.ServiceTypeInfo.Microimpuls
                                n.ImageIndex = 22
                        End Select
                    Else
                        n.ImageIndex = 0
                    End If


                    Dim tmpCST As String = "-", tmpMltpl As Decimal = 0
                    ' The per-user lookup runs only when exactly one user is selected. It searches
                    ' that user's current services for a DstGUID equal to this service's GUID and
                    ' stops at the first match.
                    If UsrsList.Count = 1 Then
                        For Each CS In UsrsList(0).Billing.CurServices
                            If CS.DstGUID = DirectCast(SvcN, Settings.CustomServiceInfo).GUID Then
                                tmpCST = CS.StartDate
                                ' The multiplier is the sum of the stock and pay multipliers after
                                ' TrimDigit to five places, or 1 when both are below 0.00001. For
                                ' example, stock 0 and pay 0.5 give 0.5, and both 0 give 1. If no
                                ' current service matches, the multiplier stays 0 and the start
                                ' date stays "-".
                                If TrimDigit(CS.StockMultiplier, 5) >= 0.00001 Or TrimDigit(CS.PayMultiplier, 5) >= 0.00001 Then
                                    tmpMltpl = TrimDigit(CS.StockMultiplier, 5) + TrimDigit(CS.PayMultiplier, 5)
                                Else
                                    tmpMltpl = 1
                                End If
                                Exit For
                            End If
                        Next
                        ' In the single-user case, column 3 shows the multiplier to two places,
                        ' which replaces the second user count written earlier.
                        n.SubItems(3).Text = TrimDigit(tmpMltpl, 2)
                        n.SubItems(4).Text = tmpCST
                    Else
                        ' With zero or several users no per-user lookup is done, so column 4 shows
                        ' the default start date "-".
                        n.SubItems(4).Text = tmpCST
                    End If
                    n.SubItems(2).Text = ProcessMoneyString(DirectCast(SvcN, Settings.CustomServiceInfo).PaySize, False)
                    n.Tag = DirectCast(SvcN, Settings.CustomServiceInfo).GUID
                    n.Checked = True
                    ' With no users selected, the check reflects the service's own IsVisible flag.
                    ' Otherwise it comes from the SVC_TMP entry for this service.
                    If UsrsList.Count = 0 Then
                        n.Checked = DirectCast(SvcN, Settings.CustomServiceInfo).IsVisible
                    Else
                        n.Checked = SVC_TMP(ServicesLayoutList(e.ItemIndex))
                    End If
                Case GetType(Settings.DelayedFeeInfo)
                    n.ImageIndex = 3
                    If UsersOnServices(ServicesLayoutList(e.ItemIndex)) = -1 Then UsersOnServices(ServicesLayoutList(e.ItemIndex)) = SvcN.UsersCount
                    n.SubItems(1).Text = UsersOnServices(ServicesLayoutList(e.ItemIndex))
                    n.SubItems(2).Text = ProcessMoneyString(DirectCast(SvcN, Settings.DelayedFeeInfo).DelayedFeeCost, False)
                    n.Text = DirectCast(SvcN, Settings.DelayedFeeInfo).Name
                    n.Tag = DirectCast(SvcN, Settings.DelayedFeeInfo).GUID
                    ' The flag is cleared before the check state is decided. It is set back to
                    ' True on both the no-user and with-user paths once that state has been
                    ' assigned.
                    GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = False
                    If UsrsList.Count = 0 Then
                        n.Checked = True
                        n.Checked = DirectCast(SvcN, Settings.DelayedFeeInfo).Enabled
                        GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = True
                        n.SubItems(3).Text = UsersOnServices(ServicesLayoutList(e.ItemIndex))
                    Else
                        If UsrsList.Count = 1 Then
                            ' Element 2 of _TurboAndPromisePay is used directly as a Boolean.
                            ' Black text marks the delayed fee as available for the single
                            ' selected user, and dark gray marks it as not available.
                            If _TurboAndPromisePay(2) Then
                                n.ForeColor = Color.Black
                            Else
                                n.ForeColor = Color.DarkGray
                            End If
                            Dim tmpDP As String = "-"
                            ' Column 4 shows the delayed-pay start only when IsPromisedPay is true
                            ' for that user, and "-" otherwise.
                            If IsPromisedPay(UsrsList(0), 0) Then tmpDP = UsrsList(0).Billing.DelayedPayStartIn
                            n.SubItems(4).Text = tmpDP
                        End If
                        ' GlobalServicesState is applied only when it is True or the row is not
                        ' grayed. With several users, ForeColor is never set, so it does not equal
                        ' DarkGray and the state is always applied.
                        If GlobalServicesState(ServicesLayoutList(e.ItemIndex)) Or n.ForeColor <> Color.DarkGray Then
                            n.Checked = True
                            n.Checked = GlobalServicesState(ServicesLayoutList(e.ItemIndex))
                        End If
                        GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = True
                    End If
                Case GetType(Settings.TurboInfo)
                    n.ImageIndex = 2
                    n.Text = DirectCast(SvcN, Settings.TurboInfo).Name
                    If UsersOnServices(ServicesLayoutList(e.ItemIndex)) = -1 Then UsersOnServices(ServicesLayoutList(e.ItemIndex)) = SvcN.UsersCount
                    n.SubItems(1).Text = UsersOnServices(ServicesLayoutList(e.ItemIndex))
                    n.SubItems(2).Text = ProcessMoneyString(DirectCast(SvcN, Settings.TurboInfo).TurboCost, False)
                    n.Tag = DirectCast(SvcN, Settings.TurboInfo).GUID
                    GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = False
                    If UsrsList.Count = 0 Then
                        n.Checked = True
                        n.Checked = DirectCast(SvcN, Settings.TurboInfo).Enabled
                        GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = True
                    Else
                        If UsrsList.Count = 1 Then
                            Dim tmpbool As Boolean
                            ' Element 0 is parsed with Boolean.TryParse. If the text cannot be
                            ' parsed, tmpbool stays False and the row is drawn dark gray.
                            Boolean.TryParse(_TurboAndPromisePay(0), tmpbool)
                            If tmpbool Then
                                n.ForeColor = Color.Black
                            Else
                                n.ForeColor = Color.DarkGray
                            End If
                            Dim tmpTurbo As String = "-"
                            If IsTurbo(UsrsList(0), 0) Then tmpTurbo = UsrsList(0).Billing.TurboStartIn
                            n.SubItems(4).Text = tmpTurbo
                        End If
                        If GlobalServicesState(ServicesLayoutList(e.ItemIndex)) Or n.ForeColor <> Color.DarkGray Then
                            n.Checked = True
                            n.Checked = GlobalServicesState(ServicesLayoutList(e.ItemIndex))
                        End If
                        GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = True
                    End If
                Case GetType(Settings.ReservingInfo)
                    n.ImageIndex = 4
                    If UsersOnServices(ServicesLayoutList(e.ItemIndex)) = -1 Then UsersOnServices(ServicesLayoutList(e.ItemIndex)) = SvcN.UsersCount
                    n.SubItems(1).Text = UsersOnServices(ServicesLayoutList(e.ItemIndex))
                    n.SubItems(2).Text = ProcessMoneyString(DirectCast(SvcN, Settings.ReservingInfo).ReservingCost, False)
                    n.Text = DirectCast(SvcN, Settings.ReservingInfo).Name
                    n.Tag = DirectCast(SvcN, Settings.ReservingInfo).GUID
                    GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = False
                    If UsrsList.Count = 0 Then
                        n.Checked = True
                        n.Checked = DirectCast(SvcN, Settings.ReservingInfo).Enabled
                        GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = True
                    Else
                        If UsrsList.Count = 1 Then
                            ' The reservation branch follows the same pattern as the delayed fee
                            ' branch, but it reads element 12 of _TurboAndPromisePay and uses
                            ' IsReserving with ReservationStart.
                            If _TurboAndPromisePay(12) Then
                                n.ForeColor = Color.Black
                            Else
                                n.ForeColor = Color.DarkGray
                            End If
                            Dim tmpDP As String = "-"
                            If IsReserving(UsrsList(0), 0) Then tmpDP = UsrsList(0).Billing.ReservationStart
                            n.SubItems(4).Text = tmpDP
                        End If
                        If GlobalServicesState(ServicesLayoutList(e.ItemIndex)) Or n.ForeColor <> Color.DarkGray Then
                            n.Checked = True
                            n.Checked = GlobalServicesState(ServicesLayoutList(e.ItemIndex))
                        End If
                        GlobalDrawedCheckBoxes(ServicesLayoutList(e.ItemIndex)) = True
                    End If
            End Select
            ' Whatever the branches assigned, the check box finally shown is decided here. It is
            ' checked when the row's Tag (the service GUID) appears in NowCheckedServices, and
            ' with no Tag it compares Nothing.
            n.Checked = NowCheckedServices.IndexOf(n.Tag) > -1
            ' With several users selected, rows whose GlobalServicesColor entry is True get a pale
            ' yellow background, and all other rows are transparent.
            If UsrsList.Count > 1 Then n.BackColor = If(GlobalServicesColor(ServicesLayoutList(e.ItemIndex)), Color.FromArgb(255, 255, 128), Color.Transparent)
            ' The service object itself is kept on subitem 1, next to the GUID stored on the item.
            n.SubItems(1).Tag = SvcN
            e.Item = n

        Catch ex As Exception
            ' On any failure the ListView still receives an item from RetGoodItem, because a
            ' virtual list needs e.Item to be set. The form's Load and Activated handlers are then
            ' called again to rebuild its data.
            e.Item = RetGoodItem(ServicesList)
            GRPForm_Load(Me, Nothing)
            GRPForm_Activated(Me, Nothing)
        End Try
    End Sub

    Private Sub ServicesList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ServicesList.SelectedIndexChanged
        Try
            ' Every command that acts on a selected service follows whether at least one row is
            ' selected.
            ToolStripButton21.Enabled = ServicesList.SelectedIndices.Count > 0
            ToolStripButton23.Enabled = ServicesList.SelectedIndices.Count > 0
            ToolStripMenuItem21.Enabled = ServicesList.SelectedIndices.Count > 0
            ToolStripMenuItem22.Enabled = ServicesList.SelectedIndices.Count > 0
            ToolStripButton41.Enabled = ServicesList.SelectedIndices.Count > 0
            ToolStripButton42.Enabled = ServicesList.SelectedIndices.Count > 0
            ' This command also needs the EditServices permission. Because And does not
            ' short-circuit, CheckPermission is called on every selection change.
            ToolStripButton43.Enabled = CheckPermission(CashierPermission.EditServices) And ServicesList.SelectedIndices.Count > 0
        Catch ex As Exception
            ' Errors from toggling the controls are only passed to ErrorToLog, so the selection
            ' change itself is not interrupted.
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

End Class
