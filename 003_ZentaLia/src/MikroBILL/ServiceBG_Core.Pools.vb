' Handles cashier commands that change RADIUS attributes on tariffs and groups, edit, add and
' remove DHCP pools, and remove telnet connections. Each handler takes the split command array and
' checks the cashier's permission. It then changes the shared collections in MyParams in place and
' sets NeedToSync on objects or the global NeedToResend_* flags. Where a reply is sent, it is
' WAITER or WAITER_BAD with MyCommand(1) as its first element, so the client can match it to its
' request. Exceptions are logged through ErrorToLog and, for API_Engine clients, returned with
' message and stack trace.
Imports System.Net.Sockets
Imports OpenPop.Mime
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Renci.SshNet
Imports System.Net.NetworkInformation
Imports Newtonsoft.Json
Imports MySqlConnector
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports System.Reflection

Namespace ZentaLia
Partial Module ServiceBG_Core
	''' <summary>
	''' Command layout: MyCommand(1) is the reply key, MyCommand(2) the tariff GUID, and
	''' MyCommand(3) to MyCommand(5) go straight to the RADIUS_Attribute_Info constructor. Terminals
	''' other than API_Engine, and a missing cashier, get no action and no reply.
	''' </summary>
	Friend Sub Service_ADD_RADIUS_ATTR_FOR_TARIFF(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try

			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				If Not IsNothing(CIND) Then
					' A denied cashier gets the format string Strings(1125) filled with the
					' cashier's login, the same denial text used by every handler here.
					If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
						If MyCommand.Length > 1 Then
							Dim Member As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
							If Not IsNothing(Member) Then
								Dim RAI As New Settings.RADIUS_Attribute_Info(MyCommand(3), MyCommand(4), MyCommand(5))
								If Not IsNothing(RAI) Then
									Member.RADIUS_Attributes.Add(RAI)
									' The attribute list was changed in place, so the tariff is
									' flagged for sync.
									Member.NeedToSync = True
									SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
								Else
									SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown error!"})
								End If
							Else
								SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Tariff not found!"})
							End If
						End If
					Else
						SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
					End If
				End If

			End If
		Catch ex As Exception
			ErrorToLog(ex, "", True, False, False)
			' Sends the exception text plus stack trace back under the same reply key, so the API
			' client sees the failure instead of waiting.
			SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
		End Try
	End Sub

	''' <summary>
	''' Looks up MyCommand(3) only inside the chosen group's own RADIUS_Attributes list. An
	''' attribute GUID that belongs to another group therefore answers "Attribute not found!". This
	''' path sets no NeedToSync on the group.
	''' </summary>
	Friend Sub Service_REMOVE_RADIUS_ATTR_FROM_GROUP(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try
			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				If Not IsNothing(CIND) Then
					If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
						If MyCommand.Length > 1 Then
							Dim Member As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyCommand(2))
							If Not IsNothing(Member) Then
								Dim RAIx As Settings.RADIUS_Attribute_Info
								RAIx = FindIndexCore.FindRadiusAttrFromGUID(MyCommand(3), Member.RADIUS_Attributes)
								If Not IsNothing(RAIx) Then
									Member.RADIUS_Attributes.Remove(RAIx)
									SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
								Else
									SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Attribute not found!"})
								End If
							Else
								SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Group not found!"})
							End If
						End If
					Else
						SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
					End If
				End If

			End If
		Catch ex As Exception
			ErrorToLog(ex, "", True, False, False)
			SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
		End Try
	End Sub

	''' <summary>
	''' Same flow as the group variant but for tariffs under ProcessTarifs permission. Here
	''' NeedToSync is set, after the success reply has been sent.
	''' </summary>
	Friend Sub Service_REMOVE_RADIUS_ATTR_FROM_TARIFF(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try
			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				If Not IsNothing(CIND) Then
					If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
						If MyCommand.Length > 1 Then
							Dim Member As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
							If Not IsNothing(Member) Then
								Dim RAIx As Settings.RADIUS_Attribute_Info
								RAIx = FindIndexCore.FindRadiusAttrFromGUID(MyCommand(3), Member.RADIUS_Attributes)
								If Not IsNothing(RAIx) Then
									Member.RADIUS_Attributes.Remove(RAIx)
									SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
									Member.NeedToSync = True
								Else
									SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Attribute not found!"})
								End If
							Else
								SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Tariff not found!"})
							End If
						End If
					Else
						SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
					End If
				End If

			End If
		Catch ex As Exception
			ErrorToLog(ex, "", True, False, False)
			SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
		End Try
	End Sub

	''' <summary>
	''' Edits pools by the sub-command in MyCommand(3): 0 renames, 1 sets IsWhitePool, 2 appends an
	''' IP range, 3 creates a new pool. MyCommand(2) is the pool GUID. The handler requires an
	''' API_Engine terminal and Administration permission.
	''' </summary>
	Friend Sub Service_SET_POOL_DATA(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try
			If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				If Not IsNothing(CIND) Then
					If CIND.CheckPermission(CashierPermission.Administration) Then
						Dim Member As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(MyCommand(2))
						' Sub-command 3 passes this check even when no pool matches MyCommand(2),
						' because it creates a pool instead of editing one. Int truncates the
						' numeric value, so "2" selects case 2.
						If Not IsNothing(Member) Or Int(MyCommand(3)) = 3 Then
							Select Case Int(MyCommand(3))
								Case 0	' Name
									Member.Name = MyCommand(4)
									SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
								Case 1	' IsWhitePool
									Member.IsWhitePool = MyCommand(4)
									SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
								Case 2	' Add IP Range
									Dim NS() As String = Split(MyCommand(4), "||")
									If NS.Length >= 2 Then
										' The third constructor argument is a random 16-character
										' string drawn only from the digits 0 to 9.
										Dim IPR As New IPRange(NS(0), NS(1), GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
										If Not IsNothing(IPR) Then
											Member.Ranges.Add(IPR)
											Member.NeedToSync = True
											SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
											' The action log records the cashier, the new range's
											' GUID and the text "IP1 - IP2".
											WriteActionLog(InitiatorAction.PoolEdit, InitiatorType.CashierAPI, CIND.GUID, IPR.GUID, 0, IPR.IP1 & " - " & IPR.IP2)
										Else
											SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad parameters!"})
										End If
									Else
										SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad params count!"})
									End If
								Case 3	' Add pool
									Dim ns1() As String = Split(MyCommand(4), "||")
									Dim ns2() As String = Split(ns1(2), "/\")
									' Names of two characters or fewer are rejected.
									' FindPoolIndexFromName returns a value above -1 when the name
									' is already used, and that also rejects the request.
									If ns1(0).Length > 2 Then
										Dim fnpool As Integer = FindIndexCore.FindPoolIndexFromName(ns1(0))
										If fnpool > -1 Then
											SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Pool with name '{0}' already exist!", ns1(0))})
										Else
											Dim ranges As New List(Of IPRange)
											For Each ItF As String In ns2
												Dim irs() As String = ItF.Split("~"c)
												If irs.Length > 1 Then
													If irs(0).Length > 6 And irs(1).Length > 6 Then
														ranges.Add(New IPRange(irs(0), irs(1), GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})))
													End If
												End If
											Next
											Dim poolx As New DHCPpool(ns1(0), ranges, GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), ns1(1))
											If Not IsNothing(poolx) Then
												poolx.NeedToSync = True

												MyParams.DHCPPools.Add(poolx)
											End If
											' Success is reported once the name checks pass,
											' whatever number of ranges survived parsing.
											SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
										End If

									Else
										SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Bad pool name!"})
									End If
								Case Else
									SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
							End Select
							' Reached after every Select branch, including the rejected ones, so
							' the pool list is flagged for resend even when nothing changed.
							NeedToResend_Pools = True
						Else
							SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Pool not found!"})
						End If
					Else
						SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
					End If
				End If

			End If
		Catch ex As Exception
			ErrorToLog(ex, "", True, False, False)
			' Only API_Engine clients get the error reply; other terminals see only the log entry.
			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
			End If
		End Try
	End Sub

	''' <summary>
	''' Treats every element from index 1 onward as a pool GUID, MyCommand(1) included. It runs for
	''' any terminal type and sends no success reply. Unknown GUIDs are skipped.
	''' </summary>
	Friend Sub Service_REMOVE_POOL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try
			If Not IsNothing(CIND) Then
				If CIND.CheckPermission(CashierPermission.Administration) Then
					If MyCommand.Length > 1 Then
						For p As Integer = 1 To MyCommand.Length - 1
							Dim Member As DHCPpool = FindIndexCore.FindDHCPPoolIndexFromGUID2(MyCommand(p))
							If Not IsNothing(Member) Then
								WriteActionLog(InitiatorAction.PoolRemove, InitiatorType.Cashier, CIND.GUID, Member.GUID, 0, Member.Name)
								Try
									Dim ItemGUID As Long = Member.GUID
									Dim DU As Boolean = False
									' Clears both pool links (LinkedPoolGUID and LinkedPoolGUID2)
									' on every tariff pointing at the removed pool, with 0 meaning
									' no link. Each cleanup has its own Try, so a failure here
									' still lets the group cleanup and the pool removal run.
									For t1 As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
										Dim tarif As Settings.TarifInfo = MyParams.Tarifs(t1)
										If tarif.LinkedPoolGUID = ItemGUID Then
											tarif.LinkedPoolGUID = 0
											DU = True
										End If
										If tarif.LinkedPoolGUID2 = ItemGUID Then
											tarif.LinkedPoolGUID2 = 0
											DU = True
										End If
									Next
									' The tariff list is flagged for resend only if at least one
									' link was actually cleared.
									If DU Then NeedToResend_Tarifs = True
								Catch ex As Exception
									ErrorToLog(ex, "", False, False, False)
								End Try
								Try
									Dim ItemGUID As Long = Member.GUID
									Dim DU As Boolean = False
									' Same link cleanup for groups, reusing the variable name
									' tarif for a GroupInfo.
									For t1 As Integer = MyParams.Groups.Count - 1 To 0 Step -1
										Dim tarif As Settings.GroupInfo = MyParams.Groups(t1)
										If tarif.LinkedPoolGUID = ItemGUID Then
											tarif.LinkedPoolGUID = 0
											DU = True
										End If
										If tarif.LinkedPoolGUID2 = ItemGUID Then
											tarif.LinkedPoolGUID2 = 0
											DU = True
										End If
									Next
									If DU Then NeedToResend_Groups = True
								Catch ex As Exception
									ErrorToLog(ex, "", False, False, False)
								End Try
								MyParams.DHCPPools.Remove(Member)
								' The delete is queued through AddToSQLStack, not run here, and is
								' restricted to rows with object_type 4 for this id.
								AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " & Member.GUID & " and `object_type` = 4;")
								' BG_FILL_DHCP.Go runs on its own thread so this handler does not
								' wait for it. One thread is started per removed pool.
								Dim xzz As New BG_FILL_DHCP
								Dim tt As New Thread(AddressOf xzz.Go)
								tt.Start()
								For t = MyParams.MTikObjects.Count - 1 To 0 Step -1
									Dim mto As MikroTikObjects = MyParams.MTikObjects(t)
									If Not IsNothing(mto.MT_Sync) Then
										' Only routers that already have MT_Sync get a pool-only
										' sync request. AddRange appends without a duplicate
										' check, so removing several pools can queue OnlyPools
										' more than once.
										mto.MT_Sync.OnlyActionList.AddRange(New SyncStates.SyncActions() {SyncStates.SyncActions.OnlyPools})
										mto.NeedToSync = True
									End If
								Next

							End If

						Next
						NeedToResend_Pools = True
					End If


				End If
			End If
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
			End If
		End Try
	End Sub

	''' <summary>
	''' MyCommand(1) holds XML, and SLC2.GetDHCPpoolFromXML parses the document's first child into a
	''' pool. If the pool's GUID is not found (index below 0) the pool is appended; otherwise it
	''' replaces the entry at that index. No success reply is sent.
	''' </summary>
	Friend Sub Service_ADD_POOL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try
			If Not IsNothing(CIND) Then
				If CIND.CheckPermission(CashierPermission.Administration) Then
					If MyCommand.Length > 1 Then
						Dim XmlDoc As New Xml.XmlDocument()
						XmlDoc.LoadXml(MyCommand(1))
						Dim Member As DHCPpool = SLC2.GetDHCPpoolFromXML(XmlDoc.FirstChild)
						If Not IsNothing(Member) Then
							Dim itemid As Integer = -1
							itemid = FindIndexCore.FindDHCPPoolIndexFromGUID(Member.GUID)
							If itemid < 0 Then
								WriteActionLog(InitiatorAction.PoolAdd, InitiatorType.Cashier, CIND.GUID, Member.GUID, 0, Member.Name)
								MyParams.DHCPPools.Add(Member)
							Else
								WriteActionLog(InitiatorAction.PoolEdit, InitiatorType.Cashier, CIND.GUID, Member.GUID, 0, Member.Name)
								MyParams.DHCPPools.Item(itemid) = Member
							End If
							Member.NeedToSync = True
							Dim xzz As New BG_FILL_DHCP
							Dim tt As New Thread(AddressOf xzz.Go)
							tt.Start()
							For t = MyParams.MTikObjects.Count - 1 To 0 Step -1
								Dim mto As MikroTikObjects = MyParams.MTikObjects(t)
								' Routers without sync state get a new SyncStates and
								' MT_Controller, so every router is queued. This differs from
								' Service_REMOVE_POOL, which skips such routers.
								If IsNothing(mto.MT_Sync) Then
									mto.MT_Sync = New SyncStates
									mto.MT_Sync.Back_MT_Controller = New MT_Controller(mto)
								End If
								If Not IsNothing(mto.MT_Sync) Then
									' OnlyPools is added only when it is not already in the list,
									' which keeps repeated edits from stacking the same action.
									If mto.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyPools) < 0 Then
										mto.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyPools)
									End If
									mto.NeedToSync = True
								End If
							Next
							NeedToResend_Pools = True
						End If

					End If


				End If
			End If
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
			End If
		End Try
	End Sub

	''' <summary>
	''' Non-API terminals may send several telnet GUIDs from index 1 onward. API_Engine terminals
	''' send one GUID in MyCommand(2), with MyCommand(1) as the reply key.
	''' </summary>
	Friend Sub Service_REMOVE_TELNET(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
		Try
			If Not IsNothing(CIND) Then
				If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
					If MyCommand.Length > 1 Then
						If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
							For n As Integer = 1 To MyCommand.Length - 1
								Dim Member As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(MyCommand(n))
								If Not IsNothing(Member) Then
									WriteActionLog(InitiatorAction.TelnetRemove, InitiatorType.Cashier, CIND.GUID, Member.GUID, 0, Member.Name, Member.IP & ":" & Member.Port)
									' Dispose runs before the connection leaves
									' MyTelnetConnections, so the object is still reachable
									' through the list while it is disposed.
									Member.Dispose()
									MyParams.MyTelnetConnections.Remove(Member)
								End If

							Next
						Else
							Dim Member As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(MyCommand(2))
							If Not IsNothing(Member) Then
								WriteActionLog(InitiatorAction.TelnetRemove, InitiatorType.CashierAPI, CIND.GUID, Member.GUID, 0, Member.Name, Member.IP & ":" & Member.Port)
								Member.Dispose()
								MyParams.MyTelnetConnections.Remove(Member)
							End If
							' Success is sent whether or not the GUID matched a connection.
							SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

						End If
						NeedToResend_Telnets = True
						' UpdTarifsInDB2 and UpdGroupsInDB2 run after every removal batch, even
						' when no GUID matched.
						UpdTarifsInDB2()
						UpdGroupsInDB2()
					End If
				Else
					' Unlike the other handlers, a permission denial is answered only for
					' API_Engine terminals.
					If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
						SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
					End If
				End If
			End If
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
			If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
				SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
			End If
		End Try


	End Sub
End Module

End Namespace
