' Builds the check-box items for the client filter panel, one block per filter category: tariffs,
' groups, money accounts, services, connections and single on/off flags. The method first
' normalises MyParams.FilterConfigArr by seeding defaults and dropping duplicate IDs. It then
' removes categories the current cashier hides, and walks the configuration in its stored order,
' emitting items whose checked state mirrors the current FilterData. Connection items can request
' extra device icons, which are appended to AddIcons while ImagesCount advances, so the caller can
' place them at matching image-list indexes. If the enabled-only pass yields nothing, a second
' pass ignores each category's enabled flag.
Imports MellaRio.Core
Imports System.ServiceProcess
Imports Ionic.Zip
Imports MellaRio.Logs.SQL

Partial Friend Class MainForm
	Inherits Form
#Region "Фильтрация клиентов"
	''' <summary>
	''' NoFileter shows categories whatever their FilterEnabled flag. ImagesCount is the first free
	''' image index for device icons, and AddIcons collects those icons. On an exception the error
	''' is logged and the items built so far are returned.
	''' </summary>
	Friend Function GetFilterElements(Optional NoFileter As Boolean = False, Optional ParentMenuForm As MenuForm = Nothing,
																		Optional ImagesCount As Integer = 130, Optional ByRef AddIcons As List(Of Image) = Nothing) As List(Of ListViewItem)

		GetFilterElements = New List(Of ListViewItem)
		Try
			Dim tn As DateTime = Now
			' Only IDs 0 to 13 are seeded, so the archive entry (14) and the last-users entry (15)
			' appear only once they exist in the stored configuration.
			If MyParams.FilterConfigArr.Count = 0 Then
				For i = 0 To 13
					MyParams.FilterConfigArr.Add(New FilterConfInfo(i, True))
				Next
			End If
			Dim showalways = NoFileter
			Dim ListOrder As New List(Of Integer)
			' Walking backwards keeps the last entry for each FilterID and removes earlier
			' duplicates, and RemoveAt does not shift indexes not yet visited. Example: IDs
			' [0,3,0] leave [3,0] with ListOrder [0,3]. After this, ListOrder serves only as a set
			' of allowed IDs.
			For iii = MyParams.FilterConfigArr.Count - 1 To 0 Step -1
				If ListOrder.IndexOf(MyParams.FilterConfigArr(iii).FilterID) < 0 Then
					ListOrder.Add(MyParams.FilterConfigArr(iii).FilterID)
				Else
					MyParams.FilterConfigArr.RemoveAt(iii)
				End If
			Next

			' Runs at most twice, as decided by the check at the end of the loop.
			Do
			Dim FilterConf As FilterConf
			' A temporary FilterConf form is loaded only to read its column list. The position of
			' each column is treated as a filter ID: when the hash of its name plus "_FilterMain"
			' is in HideObjects, the ID equal to that position is removed from ListOrder.
			If MyCashier.HideObjects.Count > 0 Then
				tn = Now

				FilterConf = New FilterConf
				FilterConf.INIT()
				FilterConf.ParentMenuForm = ParentMenuForm
				FilterConf.FilterConf_Load(Me, Nothing)
				Dim ts As Single = (Now - tn).TotalMilliseconds
				Dim ccount = 0
				For Each c In FilterConf.ColumnsList.Items
					Try
						If MyCashier.HideObjects.IndexOf(GetInt64HashCode(c.Name & "_FilterMain")) >= 0 Then
							ListOrder.Remove(ccount)
						End If
					Catch ex As Exception
						Core.ErrorToLog(ex, "", True, False)
					End Try
					ccount += 1
				Next
				' The temporary form is disposed at once, since only its column names were needed.
				FilterConf.Dispose()
				FilterConf = Nothing
			End If


			' Output order follows the order of FilterConfigArr, not the FilterID values.
			For Each fi As FilterConfInfo In MyParams.FilterConfigArr
				If fi.FilterEnabled Or showalways Then
					' Categories removed for the cashier stay hidden even on the show-all pass.
					If ListOrder.IndexOf(fi.FilterID) < 0 Then Continue For
					Select Case fi.FilterID
						Case 0
							Dim tmpTarifs As New List(Of TarifInfo)
							' Upper bound Count-2 gives Count-1 slots, so the last tariff is left
							' out here; that last entry supplies the label of the archive item
							' further down.
							Dim SortArrTarifs(MyParams.Tarifs.Count - 2) As SortArr
							Dim SortedTarifs(MyParams.Tarifs.Count - 2) As Integer
							' tmpTarifs is a reversed copy of the tariffs, and SortArr ids are
							' positions within that copy.
							For iterTarif = SortedTarifs.Length - 1 To 0 Step -1
								Dim tmpTarif = MyParams.Tarifs.Item(iterTarif)
								tmpTarifs.Add(tmpTarif)
							Next
							For iterTarif = 0 To tmpTarifs.Count - 1
								SortArrTarifs(iterTarif) = New SortArr
								SortArrTarifs(iterTarif).id = iterTarif
								SortArrTarifs(iterTarif).val_str = tmpTarifs.Item(iterTarif).Name
							Next
							' Without name sorting, the reverse restores the original order.
							' Example: tariffs A,B,C (+last) give tmpTarifs C,B,A with ids 0,1,2;
							' reversing yields ids 2,1,0, which read back as A,B,C.
							If MyParams.SortAtMenuForm Then Array.Sort(SortArrTarifs, Function(ByVal a, ByVal b) String.Compare(a.val_str, b.val_str)) Else Array.Reverse(SortArrTarifs)
							For iterTarif = 0 To SortedTarifs.Length - 1
								SortedTarifs(iterTarif) = SortArrTarifs(iterTarif).id
							Next
							For iterTarif = 0 To SortedTarifs.Length - 1
								Dim Tarif As TarifInfo = tmpTarifs(SortedTarifs(iterTarif))
								If Tarif.Name.Length > 0 And Not Tarif.Archive Then
									' A tariff is listed when the cashier is linked to its GUID,
									' when LinkedObjects holds the constant 12211221122112, or
									' when the tariff comes in through the cashier's linked
									' groups.
									If MyCashier.LinkedObjects.IndexOf(Tarif.GUID) > -1 Or MyCashier.LinkedObjects.IndexOf(12211221122112) > -1 Or MyCashier.LinkedTarifsFromGroups.IndexOf(Tarif.GUID) > -1 Then
										Dim lvi = New ListViewItem(Tarif.Name)
										lvi.Checked = FilterData.Tarifs.IndexOf(Tarif.GUID) > -1
										lvi.ImageIndex = 8
										lvi.Tag = "tarif"
										GetFilterElements.Add(lvi)
									End If
								End If
							Next
							Try
								' The bracketed entry for NullTarif is always appended after the
								' named tariffs.
								Dim lvi = New ListViewItem("[" + Strings(1099) + "]")
								lvi.Checked = FilterData.Tarifs.IndexOf(NullTarif.GUID) > -1
								lvi.ImageIndex = 8
								lvi.Tag = "tarif"
								GetFilterElements.Add(lvi)
							Catch exc As Exception
								Core.ErrorToLog(exc, "", False, False)
							End Try
							Try

								' The archive item (ID 14) is emitted inside the tariff block, so
								' it appears only when category 0 is shown, right after the
								' tariffs. Its label is the last tariff's name and its check comes
								' from FilterData.Archive. After deduplication, at most one ID 14
								' entry remains.
								For iterFilterConf = 0 To MyParams.FilterConfigArr.Count - 1
									If MyParams.FilterConfigArr(iterFilterConf).FilterID = 14 And MyParams.FilterConfigArr(iterFilterConf).FilterEnabled Then
										Dim Tarif = MyParams.Tarifs(MyParams.Tarifs.Count - 1)
										Dim lvi = New ListViewItem(Tarif.Name)
										lvi.Checked = FilterData.Archive
										lvi.ImageIndex = 11
										lvi.Tag = "archive"
										GetFilterElements.Add(lvi)
									End If
								Next
							Catch exc As Exception
								Core.ErrorToLog(exc, "", False, False)
							End Try
						Case 1
							Dim tmpGroups As New List(Of GroupInfo)
							' Unlike tariffs, every group gets a slot here; the last one is not
							' reserved.
							Dim SortArrGroups(MyParams.Groups.Count - 1) As SortArr
							Dim SortedGroups(MyParams.Groups.Count - 1) As Integer
							For iterGroup = SortedGroups.Length - 1 To 0 Step -1
								Dim tmpGroup = MyParams.Groups.Item(iterGroup)
								tmpGroups.Add(tmpGroup)
							Next
							For iterGroup = 0 To tmpGroups.Count - 1
								SortArrGroups(iterGroup) = New SortArr
								SortArrGroups(iterGroup).id = iterGroup
								SortArrGroups(iterGroup).val_str = tmpGroups.Item(iterGroup).Name
							Next
							If MyParams.SortAtMenuForm Then Array.Sort(SortArrGroups, Function(ByVal a, ByVal b) String.Compare(a.val_str, b.val_str)) Else Array.Reverse(SortArrGroups)
							For iterGroup = 0 To SortedGroups.Length - 1
								SortedGroups(iterGroup) = SortArrGroups(iterGroup).id
							Next
							For iterGroup = 0 To MyParams.Groups.Count - 1
								Dim Group As GroupInfo = tmpGroups(SortedGroups(iterGroup))
								If Group.Name.Length > 0 Then
									If MyCashier.LinkedObjects.IndexOf(Group.GUID) > -1 Or MyCashier.LinkedObjects.IndexOf(12211221122112) > -1 Or MyCashier.LinkedTarifsFromGroups.IndexOf(Group.GUID) > -1 Then
										Dim lvi = New ListViewItem(Group.Name)
										lvi.Checked = FilterData.Groups.IndexOf(Group.GUID) > -1
										lvi.ImageIndex = 9
										lvi.Tag = "group"
										GetFilterElements.Add(lvi)
									End If
								End If
							Next
							' The bracketed entry for NullGroup follows the named groups, as with
							' tariffs.
							Try
								Dim lvi = New ListViewItem("[" + Strings(1100) + "]")
								lvi.Checked = FilterData.Groups.IndexOf(NullGroup.GUID) > -1
								lvi.ImageIndex = 9
								lvi.Tag = "group"
								GetFilterElements.Add(lvi)
							Catch exc As Exception
								Core.ErrorToLog(exc, "", False, False)
							End Try
						Case 2
							Dim tmpGroupsAcc As New List(Of MoneyAccountInfo)
							' Money accounts are sorted the same way but are not filtered by the
							' cashier's linked objects.
							Dim SortArrGroupsAcc(MyParams.MoneyAccounts.Count - 1) As SortArr
							Dim SortedGroupsAcc(MyParams.MoneyAccounts.Count - 1) As Integer
							For iterGroupAcc = SortedGroupsAcc.Length - 1 To 0 Step -1
								Dim tmpGroupAcc = MyParams.MoneyAccounts.Item(iterGroupAcc)
								tmpGroupsAcc.Add(tmpGroupAcc)
							Next
							For iterGroupAcc = 0 To tmpGroupsAcc.Count - 1
								SortArrGroupsAcc(iterGroupAcc) = New SortArr
								SortArrGroupsAcc(iterGroupAcc).id = iterGroupAcc
								SortArrGroupsAcc(iterGroupAcc).val_str = tmpGroupsAcc.Item(iterGroupAcc).Name
							Next
							If MyParams.SortAtMenuForm Then Array.Sort(SortArrGroupsAcc, Function(ByVal a, ByVal b) String.Compare(a.val_str, b.val_str)) Else Array.Reverse(SortArrGroupsAcc)
							For iterGroupAcc = 0 To SortedGroupsAcc.Length - 1
								SortedGroupsAcc(iterGroupAcc) = SortArrGroupsAcc(iterGroupAcc).id
							Next
							For iterGroupAcc = 0 To MyParams.MoneyAccounts.Count - 1
								Dim GroupAcc As MoneyAccountInfo = tmpGroupsAcc(SortedGroupsAcc(iterGroupAcc))
								If GroupAcc.Name.Length > 0 Then
									Dim lvi = New ListViewItem(GroupAcc.Name)
									lvi.Checked = FilterData.GroupsAcc.IndexOf(GroupAcc.GUID) > -1
									lvi.ImageIndex = 93
									lvi.Tag = "groupacc"
									GetFilterElements.Add(lvi)
								End If
							Next
						Case 3
							Dim tmpServices As New List(Of CustomServiceInfo)
							Dim SortArrServices(MyParams.ClientServices.Count - 1) As SortArr
							Dim SortedServices(MyParams.ClientServices.Count - 1) As Integer
							For iterService = SortedServices.Length - 1 To 0 Step -1
								Dim tmpService = MyParams.ClientServices.Item(iterService)
								tmpServices.Add(tmpService)
							Next
							For iterService = 0 To tmpServices.Count - 1
								SortArrServices(iterService) = New SortArr
								SortArrServices(iterService).id = iterService
								SortArrServices(iterService).val_str = tmpServices.Item(iterService).Name
							Next
							If MyParams.SortAtMenuForm Then Array.Sort(SortArrServices, Function(ByVal a, ByVal b) String.Compare(a.val_str, b.val_str)) Else Array.Reverse(SortArrServices)
							For iterService = 0 To SortedServices.Length - 1
								SortedServices(iterService) = SortArrServices(iterService).id
							Next
							' Services with an empty name are skipped; the icon depends on the
							' service type.
							For iterService = 0 To SortedServices.Length - 1
								Dim Service As CustomServiceInfo = tmpServices(SortedServices(iterService))
								If Service.Name.Length > 0 Then
									Dim lvi = New ListViewItem(Service.Name)
									lvi.Checked = FilterData.Services.IndexOf(Service.GUID) > -1
									If Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then
										lvi.ImageIndex = 42
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.EmailService Then
										lvi.ImageIndex = 43
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka Then
										lvi.ImageIndex = 44
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.OmegaTV Then
										lvi.ImageIndex = 58
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.TV24h Then
										lvi.ImageIndex = 59
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.TrinitY Then
										lvi.ImageIndex = 60
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.ProstoTV Then
										lvi.ImageIndex = 69
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL Then
										lvi.ImageIndex = 110
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.TVIPmedia Then
										lvi.ImageIndex = 111
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.Megogo Then
										lvi.ImageIndex = 70
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.SweetTV Then
										lvi.ImageIndex = 112
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.Wink Then
										lvi.ImageIndex = 91
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.StopAds Then
										lvi.ImageIndex = 78
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.Tvime Then
										lvi.ImageIndex = 113
									ElseIf Service.ServiceType = CustomServiceInfo.ServiceTypeInfo.Moovi Then
										lvi.ImageIndex = 119
									Else
										lvi.ImageIndex = 10
									End If
									lvi.Tag = "service"
									GetFilterElements.Add(lvi)
								End If
							Next
						Case 4
							' With at most one connection, the whole category is omitted.
							If MyParams.ConnectParams.Count <= 1 Then Exit Select

							Dim tmpConnections As New List(Of Connection)
							Dim SortArrConnections(MyParams.ConnectParams.Count - 1) As SortArr
							Dim SortedConnections(MyParams.ConnectParams.Count - 1) As Integer
							For iterConnection = SortedConnections.Length - 1 To 0 Step -1
								Dim tmpConnection = MyParams.ConnectParams.Item(iterConnection)
								tmpConnections.Add(tmpConnection)
							Next
							For iterConnection = 0 To tmpConnections.Count - 1
								SortArrConnections(iterConnection) = New SortArr
								SortArrConnections(iterConnection).id = iterConnection
								SortArrConnections(iterConnection).val_str = tmpConnections.Item(iterConnection).ConnectionName
							Next
							If MyParams.SortAtMenuForm Then Array.Sort(SortArrConnections, Function(ByVal a, ByVal b) String.Compare(a.val_str, b.val_str)) Else Array.Reverse(SortArrConnections)
							For iterConnection = 0 To SortedConnections.Length - 1
								SortedConnections(iterConnection) = SortArrConnections(iterConnection).id
							Next
							For iterConnection = 0 To MyParams.ConnectParams.Count - 1
								Dim Connection = tmpConnections(SortedConnections(iterConnection))
								Dim FormatedName = Connection.ConnectionName
								' The comment, when present, is shown in brackets after the
								' connection name.
								If Connection.Comment.Length > 0 Then FormatedName += "  [" + Connection.Comment + "]"
								Dim lvi = New ListViewItem(FormatedName)
								' FilterData.Connections holds positions in ConnectParams rather
								' than GUIDs, so the check compares Connection's index in that
								' list.
								lvi.Checked = FilterData.Connections.IndexOf(MyParams.ConnectParams.IndexOf(Connection)) > -1
								lvi.ImageIndex = 13
								' Each connection with a device type takes the next image index
								' and appends its icon at the matching position. Example:
								' ImagesCount 130 and two such connections give indexes 130 and
								' 131 and two icons in AddIcons. Without AddIcons, such
								' connections keep icon 13.
								If Connection.ConnectionType > 0 Then
									Dim Dev As RouterTypeInfo = Connection.ConnectionTypeObj
									If Not IsNothing(Dev) AndAlso Not IsNothing(AddIcons) Then
										lvi.ImageIndex = ImagesCount
										ImagesCount += 1
										AddIcons.Add(Dev.Icon)
									End If
								End If
								lvi.Tag = "tik"
								GetFilterElements.Add(lvi)
							Next
						Case 5
							' Flag categories 5 to 9, 12, 13 and 15 always emit exactly one item
							' whenever the category is shown.
							Dim lvi = New ListViewItem(Strings(986))
							lvi.Checked = FilterData.WithTurbo
							lvi.ImageIndex = 19
							lvi.Tag = "WithTurbo"
							GetFilterElements.Add(lvi)
						Case 6
							Dim lvi = New ListViewItem(Strings(987))
							lvi.Checked = FilterData.WithDelauedFee
							lvi.ImageIndex = 20
							lvi.Tag = "WithDelauedFee"
							GetFilterElements.Add(lvi)
						Case 7
							Dim lvi = New ListViewItem(Strings(1033))
							lvi.Checked = FilterData.WithDelauedFeeAuto
							lvi.ImageIndex = 20
							lvi.Tag = "WithDelauedFeeAuto"
							GetFilterElements.Add(lvi)
						Case 8
							Dim lvi = New ListViewItem(Strings(984))
							lvi.Checked = FilterData.WithPersonalFee
							lvi.ImageIndex = 17
							lvi.Tag = "WithPersFee"
							GetFilterElements.Add(lvi)
						Case 9
							Dim lvi = New ListViewItem(Strings(985))
							lvi.Checked = FilterData.WithPersonalCredit
							lvi.ImageIndex = 18
							lvi.Tag = "WithPersCredit"
							GetFilterElements.Add(lvi)
						Case 10
							Dim checkGuarantieedSpeed As Boolean = False
							' The speed-limit flag is offered only if at least one user uses a
							' personal guaranteed speed; the scan stops at the first match.
							For i = UsersArray.Count - 1 To 0 Step -1
								If UsersArray(i).Billing.UsePersonalGuarantieedSpeed Then
									checkGuarantieedSpeed = True
									Exit For
								End If
							Next
							If checkGuarantieedSpeed Then
								Dim lvi = New ListViewItem(Strings(989))
								lvi.Checked = FilterData.WithPersSpeedLimit
								lvi.ImageIndex = 21
								lvi.Tag = "WithPersSpeedLimit"
								GetFilterElements.Add(lvi)
							End If
						Case 11
							Dim checkMaster As Boolean = False
							' Likewise, the master flag appears only when some user is a master.
							For i = UsersArray.Count - 1 To 0 Step -1
								If UsersArray(i).Billing.IsMaster Then
									checkMaster = True
									Exit For
								End If
							Next
							If checkMaster Then
								Dim lvi = New ListViewItem(Strings(754))
								lvi.Checked = FilterData.Masters
								lvi.ImageIndex = 12
								lvi.Tag = "master"
								GetFilterElements.Add(lvi)
							End If
						Case 12
							Dim lvi = New ListViewItem(Strings(755))
							lvi.Checked = FilterData.Reserved
							lvi.ImageIndex = 14
							lvi.Tag = "reserved"
							GetFilterElements.Add(lvi)
						Case 13
							Dim lvi = New ListViewItem(Strings(1044))
							lvi.Checked = FilterData.Stopped
							lvi.ImageIndex = 24
							lvi.Tag = "stopped"
							GetFilterElements.Add(lvi)
						Case 15
							Dim lvi = New ListViewItem(Strings(1793))
							lvi.Checked = FilterData.LastUsers
							lvi.ImageIndex = 105
							lvi.Tag = "lastusers"
							GetFilterElements.Add(lvi)
					End Select
				End If
			Next
			' The loop ends unless the enabled-only pass produced nothing. Setting showalways
			' makes the second pass show every category not hidden for the cashier, and the
			' HideObjects check runs again on that pass.
			If Not (GetFilterElements.Count = 0 And Not showalways) Then Exit Do
			showalways = True
			Loop
			Dim tt As Single = (Now - tn).TotalMilliseconds
			Dim ts2 = ""
		Catch ex As Exception
			' The exception is logged and the function returns whatever items were added before
			' the failure.
			ErrorToLog(ex, "", True, False)
		End Try
	End Function
#End Region
End Class
