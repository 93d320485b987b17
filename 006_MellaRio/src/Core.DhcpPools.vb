' Builds an in-memory table of every address in the configured DHCP pools, marks which addresses
' are unavailable, and asks the service connector for free IPs and logins. FillDHCPPool clears the
' tables, expands each range through AddToPool into DHCP_POOL, and records each pool's and range's
' index span; CheckPoolFree then marks entries and builds DHCP_POOL2, an IP-ordered copy used for
' fast lookup. GetFirstFreeIP and GetFirstLogin queue text commands on SVC_Connector.CMD_Stack and
' read the reply from a waiter keyed by a numeric id.
Imports System.Net.Mail
Imports System.Text.Encoding
Imports Ionic.Zip
Imports MySqlConnector
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Permissions
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports MellaRio.ServiceConnector
Imports System.Drawing
Imports MessagingToolkit.QRCode.Codec
Imports System.Reflection

Partial Module Core
#Region "Strings"
#End Region

#Region "Constants"


#End Region

#Region "DHCP_POOL"

#End Region


#Region "UserArray"
#End Region
#Region "SettingsVar"
#End Region

#Region "Collections"

#End Region


	''' <summary>
	''' Rebuilds DHCP_POOL from scratch under the DHCPPools lock, so positions recorded here match
	''' the entry order that CheckPoolFree later scans by index.
	''' </summary>
	Friend Sub FillDHCPPool()
		Try
			DHCP_POOL.Clear()
			MyParams.VeryLongPools.Clear()

			SyncLock MyParams.DHCPPools

				For a As Integer = 0 To MyParams.DHCPPools.Count - 1
					Dim Pool2 As DHCPpool = MyParams.DHCPPools(a)
					' StartPos and EndPos form a half-open span [StartPos, EndPos) of DHCP_POOL
					' indices, and CheckPoolFree walks range spans by these positions. A range
					' that AddToPool rejects gets StartPos equal to EndPos.
					Pool2.StartPos = DHCP_POOL.Count

					For y As Integer = 0 To Pool2.Ranges.Count - 1
						Pool2.Ranges(y).StartPos = DHCP_POOL.Count
						AddToPool(Pool2.Ranges(y).StartIP, Pool2.Ranges(y).StopIP, Pool2)
						Pool2.Ranges(y).EndPos = DHCP_POOL.Count
					Next

					Pool2.EndPos = DHCP_POOL.Count

				Next

			End SyncLock

			' Runs only after every range is added, because it sorts the complete table into
			' DHCP_POOL2 and marks entries.
			CheckPoolFree()
		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, False)
		End Try
	End Sub

	Friend Sub AddToPool(StartIP As String, EndIP As String, Pool As DHCPpool)
		Try
			Dim StartIPSpl() As String = StartIP.Split(".")
			Dim EndIPSpl() As String = EndIP.Split(".")

			Dim lvl As Integer = 0

			' Input with fewer than four dot-separated parts, or with any octet outside 0 to 255,
			' returns without adding anything.
			If StartIPSpl.Length < 4 Or EndIPSpl.Length < 4 Then Exit Sub

			For lvl = 0 To 3
				If StartIPSpl(lvl) < 0 Or StartIPSpl(lvl) > 255 Or EndIPSpl(lvl) < 0 Or EndIPSpl(lvl) > 255 Then Exit Sub
			Next

			Dim EndIP_Byte() As Byte = {EndIPSpl(0), EndIPSpl(1), EndIPSpl(2), EndIPSpl(3)}

			' Short counters are needed because a Byte counter would overflow on the increment
			' after 255 when a loop ends at 255.
			For a As Short = StartIPSpl(0) To EndIPSpl(0)
				Dim ThByte As Byte = EndIPSpl(1)
				' An inner octet stops at the end address's octet only while all higher octets
				' equal the end's. Otherwise it runs to 255.
				If a <> EndIP_Byte(0) Then ThByte = 255

				For b As Short = StartIPSpl(1) To ThByte
					Dim ThByte2 As Byte = EndIPSpl(2)
					If b <> EndIP_Byte(1) Or a <> EndIP_Byte(0) Then ThByte2 = 255

					For C As Short = StartIPSpl(2) To ThByte2
						Dim ThByte3 As Byte = EndIPSpl(3)
						If C <> EndIP_Byte(2) Or b <> EndIP_Byte(1) Or a <> EndIP_Byte(0) Then ThByte3 = 255

						For d As Short = StartIPSpl(3) To ThByte3
							' Entries whose last octet is 0, 1 or 255 get True in the second
							' argument.
							DHCP_POOL.Add(New DHCP(a & "." & b & "." & C & "." & d, d = 0 Or d = 1 Or d = 255, Pool.GUID, {a, b, C, d}))
							' lvl is left at 4 by the check loop and then counts added addresses,
							' so lvl - 3 is the number added. Past the limit, the pool GUID goes
							' into VeryLongPools and the range stops, keeping the entries already
							' added.
							If lvl - 3 > 65536 Then
								MyParams.VeryLongPools.Add(Pool.GUID)
								Core.WriteToLog("Пул адресов не может быть более 65536 IP длинной!")
								Exit Sub
							End If
							lvl += 1 'Защита от дурака :)
						Next

						' Only the first pass of each inner loop starts at the start address's
						' octet. Resetting it to 0 makes later passes cover the full octet.
						StartIPSpl(3) = 0
					Next

					StartIPSpl(2) = 0

				Next

				StartIPSpl(1) = 0
			Next

		Catch ex As Exception
			Core.ErrorToLog(ex, "", True, False)
		End Try
	End Sub

	Friend Sub CheckPoolFree()
		Try
			' Status True marks an entry as not available. In this first pass, only last octets 0,
			' 1 and 255 are set True, and the user loop below sets the rest.
			For i As Integer = DHCP_POOL.Count - 1 To 0 Step -1
				If DHCP_POOL(i).Octets(3) > 1 And DHCP_POOL(i).Octets(3) < 255 Then
					DHCP_POOL(i).Status = False
					Continue For
				End If
				DHCP_POOL(i).Status = True
			Next

			' The sort keeps each entry's original index in id, so DHCP_POOL2 lists DHCP_POOL's
			' entries ordered by IP_INT. An address present in several pools then sits in one
			' contiguous run.
			Dim ArrSort(DHCP_POOL.Count - 1) As SortArr
			For G As Integer = 0 To DHCP_POOL.Count - 1
				ArrSort(G) = New SortArr
				ArrSort(G).id = G
				ArrSort(G).val_int3 = DHCP_POOL(G).IP_INT
			Next
			' Array.Sort with a comparison is not stable, so entries with equal IP_INT from
			' different pools end up in no fixed order.
			Array.Sort(ArrSort, Function(a, b) a.val_int3.CompareTo(b.val_int3))

			DHCP_POOL2.Clear()
			For G As Integer = 0 To ArrSort.Length - 1
				DHCP_POOL2.Add(DHCP_POOL(ArrSort(G).id))
			Next

			' Collects the GUIDs of custom fields of type IP_Address. Their values are treated as
			' addresses held by the user.
			Dim Fields As New List(Of Long)
			For a As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
				Dim Fld As Settings.Fields = MyParams.FieldsList(a)
				If Fld.FieldType = FieldTypeInfo.IP_Address Then Fields.Add(Fld.GUID)
			Next

			Dim Arr As New List(Of User)
			' Copies the users under the lock, so the long marking loop below runs without holding
			' UsersArray.
			SyncLock UsersArray
				Arr.AddRange(UsersArray)
			End SyncLock


			Dim timeS As Date = Now


			For u As Integer = Arr.Count - 1 To 0 Step -1
				Dim User As User = Arr(u)
				Dim PoolGUID As Long = -1

				' The group's linked pool takes priority, using LinkedPoolGUID2 for dial-in and
				' LinkedPoolGUID otherwise. The tariff's pool is used only when the group gives
				' none, and PoolGUID stays -1 if neither applies.
				If User.Billing.Group.GUID <> NullGroup.GUID AndAlso User.Autorize.DialIn = True AndAlso User.Billing.Group.LinkedPoolGUID2 > 0 Then
					PoolGUID = User.Billing.Group.LinkedPoolGUID2
				ElseIf User.Billing.Group.GUID <> NullGroup.GUID AndAlso User.Autorize.DialIn = False AndAlso User.Billing.Group.LinkedPoolGUID > 0 Then
					PoolGUID = User.Billing.Group.LinkedPoolGUID
				End If

				If PoolGUID < 0 Then
					If User.Billing.Tarif.GUID <> NullTarif.GUID AndAlso User.Autorize.DialIn = True AndAlso User.Billing.Tarif.LinkedPoolGUID2 > 0 Then
						PoolGUID = User.Billing.Tarif.LinkedPoolGUID2
					ElseIf User.Billing.Tarif.GUID <> NullTarif.GUID AndAlso User.Autorize.DialIn = False AndAlso User.Billing.Tarif.LinkedPoolGUID > 0 Then
						PoolGUID = User.Billing.Tarif.LinkedPoolGUID
					End If
				End If

				Dim Pool As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(PoolGUID)

				If IsNothing(Pool) = False Then
					For x As Integer = User.Autorize.IP_MAC.Count - 1 To 0 Step -1
						Dim IP_MAC As Settings.IP_MAC_Info = User.Autorize.IP_MAC(x)

						Dim IPINT As Integer = IP_MAC.IP_INT
						Dim IPS As New List(Of Integer)
						' A nonzero IP_INT is used alone; when it is zero, AdditionalIPs2 supplies
						' the addresses instead.
						If IPINT Then
							IPS.Add(IPINT)
						Else
							IPS.AddRange(IP_MAC.AdditionalIPs2)
						End If

						For y As Integer = 0 To IPS.Count - 1
							Dim thisIP As Integer = IPS(y)
							Dim C As Integer = 0

							' From the returned index, the loop walks forward through consecutive
							' DHCP_POOL2 entries with the same IP_INT and stops at the list's end.
							Dim FastFindStartIndex = FindIndexCore.FastFindIPindexInPool(thisIP, -1)

							Dim f2 As Integer = FastFindStartIndex

							If FastFindStartIndex > -1 Then
								While DHCP_POOL2(FastFindStartIndex).IP_INT = thisIP
									If DHCP_POOL2(FastFindStartIndex).PoolGUID = PoolGUID Then
										DHCP_POOL2(FastFindStartIndex).Status = True
										C += 1
										Exit While
									End If

									If FastFindStartIndex < DHCP_POOL2.Count - 1 Then FastFindStartIndex += 1 Else Exit While
								End While

								' If no entry of this IP belongs to the user's pool, every entry
								' with that IP in any pool is marked instead.
								If C <> 1 Then
									FastFindStartIndex = f2

									While DHCP_POOL2(FastFindStartIndex).IP_INT = thisIP
										DHCP_POOL2(FastFindStartIndex).Status = True
										C += 1

										If FastFindStartIndex < DHCP_POOL2.Count - 1 Then FastFindStartIndex += 1 Else Exit While
									End While

								End If


							End If

						Next


					Next

					For z As Integer = User.PersonalInfo.Fields.Count - 1 To 0 Step -1
						Dim Pers As User.PersonalInfo2.FieldsAndValues = User.PersonalInfo.Fields(z)

						If Fields.IndexOf(Pers.FieldGUID) > -1 Then
							' The Integer form is compared with entries' IP_INT. The Long form is
							' compared with range bounds IP1 and IP2, and a zero Integer result
							' skips the field.
							Dim INT_IP As Integer = ConvertIPtoINT(Pers.FieldValue)
							Dim INT_IP2 As Long = ConvertIPtoINT2(Pers.FieldValue)

							If INT_IP Then
								For i2 As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
									Dim Pool2 As DHCPpool = MyParams.DHCPPools(i2)

									For d As Integer = Pool2.Ranges.Count - 1 To 0 Step -1
										Dim thisRange = Pool2.Ranges(d)
										' Only ranges whose bounds contain the address are
										' scanned, instead of the whole table.
										If INT_IP2 >= thisRange.IP1 And INT_IP2 <= thisRange.IP2 Then 'оптимизация
											' Indexes DHCP_POOL, not DHCP_POOL2, because the
											' StartPos and EndPos from FillDHCPPool refer to
											' DHCP_POOL's order.
											For Y As Integer = thisRange.EndPos - 1 To thisRange.StartPos Step -1
												Dim item As DHCP = DHCP_POOL(Y)
												If item.IP_INT = INT_IP Then
													item.Status = True
													Exit For
												End If
											Next
										End If
									Next
								Next
							End If
						End If

					Next

				Else

					' With no resolvable pool, each of the user's addresses is marked in every
					' pool that contains it.
					For y As Integer = User.Autorize.IP_MAC.Count - 1 To 0 Step -1
						Dim IP_MAC As Settings.IP_MAC_Info = User.Autorize.IP_MAC(y)
						Dim IPINT As Integer = IP_MAC.IP_INT

						Dim IPS As New List(Of Integer)
						If IPINT Then
							IPS.Add(IPINT)
						Else
							IPS.AddRange(IP_MAC.AdditionalIPs2)
						End If

						For z As Integer = 0 To IPS.Count - 1
							Dim thisIP As Integer = IPS(z)

							Dim FastFindStartIndex As Integer = FindIndexCore.FastFindIPindexInPool(thisIP, -1)
							If FastFindStartIndex > -1 Then
								While DHCP_POOL2(FastFindStartIndex).IP_INT = thisIP
									DHCP_POOL2(FastFindStartIndex).Status = True

									If FastFindStartIndex < DHCP_POOL2.Count - 1 Then FastFindStartIndex += 1 Else Exit While
								End While
							End If
						Next
					Next
				End If

			Next

			Dim ttt As Single = (Now - timeS).TotalMilliseconds


			Arr.Clear()
			Arr = Nothing

		Catch ex As Exception
			Core.ErrorToLog(ex, "", True, False)
		End Try
	End Sub

	''' <summary>
	''' The pool comes from the user's group when USR is given and the group name is non-empty, else
	''' from Group when that is given, else the PoolGUID argument. It returns an empty string on no
	''' reply or on error.
	''' </summary>
	Friend Function GetFirstFreeIP(Optional Quiet As Boolean = True, Optional PoolGUID As Long = 0, Optional NumberOfFreeIP As Integer = 0, Optional TikGUIDs As List(Of String) = Nothing, Optional USR As User = Nothing, Optional Group As Settings.GroupInfo = Nothing, Optional PrevIP As String = "", Optional WaiterGUID As Long = -1, Optional DialIN As Boolean = False) As String
		Dim OutString As String = ""
		Try

			If IsNothing(USR) = False Then
				If USR.Billing.Group.Name.Length > 0 AndAlso USR.Autorize.DialIn = True AndAlso USR.Billing.Group.LinkedPoolGUID2 > 0 Then
					PoolGUID = USR.Billing.Group.LinkedPoolGUID2
				ElseIf USR.Billing.Group.Name.Length > 0 AndAlso USR.Autorize.DialIn = False AndAlso USR.Billing.Group.LinkedPoolGUID > 0 Then
					PoolGUID = USR.Billing.Group.LinkedPoolGUID
				End If
			Else

				If IsNothing(Group) = False Then
					If DialIN = True AndAlso Group.LinkedPoolGUID2 > 0 Then
						PoolGUID = Group.LinkedPoolGUID2
					ElseIf DialIN = False AndAlso Group.LinkedPoolGUID > 0 Then
						PoolGUID = Group.LinkedPoolGUID
					End If
				End If

			End If


			If IsNothing(TikGUIDs) Then TikGUIDs = New List(Of String)

			Dim WaiterGUID_2 As Long = WaiterGUID
			' A 16-digit numeric string always fits in a Long, which is what makes this conversion
			' hold.
			If WaiterGUID <= 0 Then WaiterGUID_2 = Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			' Fields are separated by ChrW(1) in a fixed order that the service parses by
			' position. Tik GUIDs are joined with "||", and "-1" fills a fixed slot.
			SVC_Connector.CMD_Stack.Add("GET_FIRST_FREE_IP" & ChrW(1) &
																					WaiterGUID_2 & ChrW(1) &
																					PoolGUID & ChrW(1) &
																					NumberOfFreeIP & ChrW(1) &
																					If(IsNothing(USR) = False, USR.Autorize.ShortGUID, 0) & ChrW(1) &
																					If(IsNothing(Group) = False, Group.GUID, 0) & ChrW(1) &
																					"-1" & ChrW(1) &
																					PrevIP & ChrW(1) &
																					String.Join("||", TikGUIDs.ToArray))

			' A caller-supplied WaiterGUID above zero skips waiting, so the function returns an
			' empty string and the caller reads the reply under that id.
			If WaiterGUID <= 0 Then
				Dim Waiter As ServiceConnector.WaiterInfo = Core.GetWaiter(WaiterGUID_2, True, True, 40, False)
				If IsNothing(Waiter) = False Then
					If Waiter.Res.Length > 2 Then OutString = Waiter.Res(2)
				End If
				If IsNothing(OutString) Then OutString = ""
			End If

			If OutString.Length = 0 And Quiet = False Then
				Core.GetYesOrNo(Strings(220), "", vbExclamation, 3, False, DialogResult.OK)
			End If

		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, False)
		End Try

		Return OutString

	End Function


	''' <summary>
	''' Asks the service for the next free login and returns the reply's "||"-separated parts.
	''' </summary>
	Friend Function GetFirstLogin(NumOfLogin As Integer, Optional ContractPrefix As String = "") As String()
		Dim OutString() As String = {"", ""}
		Try
			If Not IsNothing(SVC_Connector) Then

				Dim WaiterGUID_2 As Long = Core.GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
				SVC_Connector.CMD_Stack.Add("GET_FIRST_FREE_LOGIN" & ChrW(1) & WaiterGUID_2 & ChrW(1) & NumOfLogin)

				Dim Waiter As ServiceConnector.WaiterInfo = Core.GetWaiter(WaiterGUID_2, True, True, 40, False)


				If IsNothing(Waiter) = False Then
					If Waiter.Res.Length > 2 Then


						Dim Result() As String = Split(Waiter.Res(2), "||")

						' When generated credentials use the contract-plus-prefix type,
						' ContractPrefix is prepended to the second part unless it is already
						' there. A reply with fewer than two parts then throws, which is logged,
						' and the default is returned.
						If MyParams.BillParams.GenCrendals = True And MyParams.GenLoginType = Settings.LoginTypeInfo.LoginEqContractAndPrefix Then
							If Result(1).StartsWith(ContractPrefix) = False Then
								Result(1) = ContractPrefix & Result(1)
							End If
						End If

						Return Result
					End If
				End If
			End If
		Catch ex As Exception
			Core.ErrorToLog(ex, "", False, False)
		End Try

		' {"", ""} is returned when there is no connector, no reply, a reply shorter than three
		' items, or an error.
		Return OutString
	End Function

End Module
