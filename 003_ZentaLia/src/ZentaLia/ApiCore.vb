' Script-callable API functions that take the raw argument strings of a ScriptEngine call and act
' on users, tariffs, groups, scripts and messaging. Each argument is trimmed of spaces and then
' surrounding double quotes before use, and numeric text has BadDecimalSeparator swapped for
' GoodDecimalSeparator before IsNumeric or CSng. Users are resolved through FindIndexCore. When
' the calling engine has FromRemoveUserTrigger set, some functions search removed users instead.
' Text results come back wrapped in double quotes, so an empty quoted pair means "not found",
' while changes to a user are written to the action log and pushed out with UpdateUserInREMOTE.
Namespace ZentaLia

	Partial Module ApiCore

		''' <summary>
		''' Params(0) identifies the user, Params(1) the receive size and Params(2) the transmit
		''' size. Both sizes must pass IsNumeric after the separator swap. An unknown user or
		''' non-numeric size falls through to the final quoted False. The four -1 arguments and the
		''' initiator data are handed to SetUserTraffic unchanged.
		''' </summary>
		Friend Function API_SetMonthTraffic(Params() As String,
											   SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 2 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) And IsNumeric(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And
					   IsNumeric(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
						Dim RXsize = CSng(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
						Dim TXsize = CSng(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))

						SetUserTraffic(usr, -1, -1, RXsize, TXsize, -1, -1, InitiatorType.Script, SE.GUID)
						Return """True"""
					End If
				Else
					Return """False"""
				End If
			End If
			Return """False"""
		End Function

		''' <summary>
		''' Adds to the user's bonus limits rather than replacing them. For example, a current
		''' BonusMonthTrafRx of 10 and an argument "2,5" (with a comma as the bad separator) become
		''' 2.5 and leave 12.5.
		''' </summary>
		Friend Function API_AddBonusMonthTraffic(Params() As String,
												 SE As ScriptEngine) As String

			If Not IsNothing(Params) Then
				If Params.Length > 2 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) And IsNumeric(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And IsNumeric(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then

						usr.MonthTrafLimits.BonusMonthTrafRx += CSng(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
						usr.MonthTrafLimits.BonusMonthTrafTx += CSng(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))

						' Both flags are raised so that later billing passes recompute the limits
						' and the speed caps from the new bonus totals.
						usr.Billing.NeedToReSetLimits = True
						usr.Billing.NeedToUpdateSpeedLimits = True

						' The log records the resulting totals, not the amounts just added.
						WriteActionLog(InitiatorAction.ClientSetBonusTraffic, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, usr.MonthTrafLimits.BonusMonthTrafRx & " / " & usr.MonthTrafLimits.BonusMonthTrafTx)
						Call UpdateUserInREMOTE(usr)
						Return """True"""
					End If
				Else
					Return """False"""
				End If
			End If
			Return """False"""
		End Function

		''' <summary>
		''' Params(0) is the message text and every later argument is one user identifier. At least
		''' one recipient argument is required. The function returns the Boolean True converted to
		''' text once the loop ends, whether or not anything was queued.
		''' </summary>
		Friend Function API_SendSMS(Params() As String,
										 SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Dim Message = Params(0).Trim(" "c).Trim(""""c)

					For t = 1 To Params.Length - 1
						' Inside a remove-user trigger the user is no longer among the active
						' users, so the lookup switches to the removed-user index.
						If Not SE.FromRemoveUserTrigger Then
							Dim usr = FindIndexCore.FindUSRindex2(Params(t).Trim(" "c).Trim(""""c))
							If Not IsNothing(usr) Then
								' A phone shorter than four characters counts as absent. The
								' message is only added to MyParams.SMS_Stack here, and it is not
								' sent from this function.
								If usr.PersonalInfo.MobileTel.Length > 3 Then
									MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, Message, usr, 0, 0, True, Now, True, -1, MyParams.SMSOnlyToMessangers))
								End If
							End If
						Else
							Dim usr = FindIndexCore.FindRemovedUSRindex2(Params(t).Trim(" "c).Trim(""""c))
							If Not IsNothing(usr) Then
								If usr.PersonalInfo.MobileTel.Length > 3 Then
									MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, Message, usr, 0, 0, True, Now, True, -1, MyParams.SMSOnlyToMessangers))
								End If
							End If
						End If
					Next

					Return True
				End If
			End If

			Return False
		End Function

		''' <summary>
		''' Works like API_SendSMS but for e-mail: Params(0) is the body and the rest are user
		''' identifiers. The mail is sent at once for each user with a usable address, with the
		''' portal name as the subject.
		''' </summary>
		Friend Function API_SendMail(Params() As String,
										 SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Dim Message = Params(0).Trim(" "c).Trim(""""c)

					For t = 1 To Params.Length - 1
						Dim usr As User = Nothing
						If Not SE.FromRemoveUserTrigger Then
							Dim User2 = FindIndexCore.FindUSRindex2(Params(t).Trim(" "c).Trim(""""c))
							If Not IsNothing(User2) Then usr = User2
						Else
							Dim User2 = FindIndexCore.FindRemovedUSRindex2(Params(t).Trim(" "c).Trim(""""c))
							If Not IsNothing(User2) Then usr = User2
						End If

						If Not IsNothing(usr) Then
							If usr.PersonalInfo.Mail.Length > 3 Then
								Dim NewMail As New Mail(usr.PersonalInfo.Mail, Message, usr)
								NewMail.Subject = MyParams.PortalName
								Call NewMail.SendMail()
							End If
						End If

					Next

					Return True
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Params(0) is the user and Params(1) the amount. Params(1) must be numeric, because CSng
		''' runs before any check and nothing here catches its exception. A refused transfer returns
		''' False converted to text.
		''' </summary>
		Friend Function API_SendMoneyFromQiwi(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))

					Dim BallanceSize = CSng(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
					If Not IsNothing(usr) Then
						' The phone must be 11 or 12 characters long and the amount strictly
						' positive, or nothing is sent and nothing is logged.
						If usr.PersonalInfo.MobileTel.Length >= 11 And usr.PersonalInfo.MobileTel.Length <= 12 And BallanceSize > 0 Then
							' Money plus credit minus the amount is computed in Decimal and
							' rounded to cents, and it must stay strictly above zero. For example,
							' Money 100, MyCredit 0 and an amount of 100 give 0, so the transfer
							' is refused and logged.
							If Math.Round(CDec(usr.Billing.Money) + CDec(usr.Billing.MyCredit) - CDec(BallanceSize), 2, MidpointRounding.AwayFromZero) > 0 Then
								Return CStr(SendMoneyFromQiwi(usr.PersonalInfo.MobileTel, BallanceSize, usr))
							Else
								WriteToLog("It is impossible to make a transfer from the client's account '" & usr.Autorize.Client & "' to the phone - the client has insufficient funds.")
							End If
						End If
					End If

					Return False
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Sends to a phone number given directly in Params(0). No user is involved, so there is no
		''' balance check, and Nothing is passed as the user.
		''' </summary>
		Friend Function API_SendMoneyFromQiwi2(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Params(0) = Params(0).Trim(" "c).Trim(""""c)

					Dim BallanceSize = CSng(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
					If Params(0).Length >= 11 And Params(0).Length <= 12 And BallanceSize > 0 Then
						Return CStr(SendMoneyFromQiwi(Params(0), BallanceSize, Nothing))
					End If

					Return False
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Returns the user's fee as a negative amount rounded to cents. Unknown users yield 0.
		''' Only the first two entries returned by CheckTariffFeeExist are summed.
		''' </summary>
		Friend Function API_GetFeeSize(Params() As String) As Single
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim FeeSize As Single = 0

					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then
						' The day lists are copied into new lists before being handed to
						' CheckTariffFeeExist.
						Dim NegativeBallansDayList As New List(Of Date)
						Dim PositivBallansDayList As New List(Of Date)
						NegativeBallansDayList.AddRange(usr.Billing.DaysInLastMonthWithNegativeBallance2)
						PositivBallansDayList.AddRange(usr.Billing.DaysInLastMonthWithPositiveBallance2)
						Dim Fee_ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(usr, NegativeBallansDayList, PositivBallansDayList, False, False)

						If Fee_ScheduledPayingInfo.Length > 0 Then
							If Not IsNothing(Fee_ScheduledPayingInfo(0)) Then FeeSize += Fee_ScheduledPayingInfo(0).PaySize
						End If

						If Fee_ScheduledPayingInfo.Length > 1 Then
							If Not IsNothing(Fee_ScheduledPayingInfo(1)) Then FeeSize += Fee_ScheduledPayingInfo(1).PaySize
						End If

						' Daily tariffs produce a per-day fee, so it is scaled to the whole
						' current month. For example, per-day entries of 10 and 0 in a 30-day
						' month give 300, returned as -300.
						If usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
							FeeSize = FeeSize * Date.DaysInMonth(Today.Year, Today.Month)
						End If

					End If

					Return Math.Round(-FeeSize, 2, MidpointRounding.AwayFromZero)
				Else
					Return 0
				End If
			End If
			Return 0
		End Function

		''' <summary>
		''' Reports the user's credit with its sign flipped and rounded to cents. An unknown user
		''' gives 0.
		''' </summary>
		Friend Function API_GetBlockMoneySize(Params() As String) As Single
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim BlockSize As Single = 0

					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then BlockSize = -usr.Billing.MyCredit

					Return Math.Round(BlockSize, 2, MidpointRounding.AwayFromZero)
				Else
					Return 0
				End If
			End If
			Return 0
		End Function

		''' <summary>
		''' Returns the user's Billing.Connected flag. A missing or unknown user gives False.
		''' </summary>
		Friend Function API_IsAuthorized(Params() As String) As Boolean
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then Return usr.Billing.Connected
					Return False
				Else
					Return False
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Resolves a script variable name, with its quotes removed, to its VariablesInfo. A
		''' variable local to the engine wins over a global one with the same name. An empty name, a
		''' bare pair of quotes, no match, or any exception all give Nothing.
		''' </summary>
		Friend Function GetVariable(Name As String,
										SE As ScriptEngine) As VariablesInfo
			Try
				If Name.Length = 0 Then Return Nothing
				If Name = """""" Then Return Nothing
				Name = Name.Trim(""""c)

				Dim GVI = -1
				Dim vi As Integer = SE.FindVariableIndex(Name, GVI)

				Dim vo As VariablesInfo = Nothing
				If vi > -1 Then
					vo = SE.Variables(vi)
				ElseIf GVI > -1 Then
					vo = MyParams.GlobalVariables(GVI)
				End If

				Return vo
			Catch ex As Exception

			End Try
			Return Nothing
		End Function

		''' <summary>
		''' Params(0) names a script from MyParams.ScriptsList, which is run in a fresh
		''' ScriptEngine. The result is the Boolean outcome converted to text: True when the
		''' engine's IsEror flag is still False after RunScript, False in every other case.
		''' </summary>
		Friend Function API_RunScript(Params() As String,
										  SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim ScrIndex = FindIndexCore.FindScriptFromName(Params(0).Trim(" "c).Trim(""""c))
					If ScrIndex > -1 Then
						' Line feeds in the stored script text are turned into semicolons before
						' the text is handed to the new engine.
						Dim NewSE As New ScriptEngine(MyParams.ScriptsList(ScrIndex).Text.Replace(vbLf, ";"), CStr(MyParams.ScriptsList(ScrIndex).GUID))
						' An optional Params(1) names a variable in the calling engine. Only an
						' Array value is passed on, exposed to the new script as EXTARGS, and
						' NoScanVariables is set on the new engine. Variables(0) is the entry just
						' added only when the new engine's list is empty after construction.
						If Params.Length > 1 Then
							Dim vo = ApiCore.GetVariable(Params(1).Trim(" "c), SE)
							If Not IsNothing(vo) Then
								If Not IsNothing(vo.Value) Then
									If TypeOf vo.Value Is Array Then
										NewSE.Variables.Add(New VariablesInfo("EXTARGS".ToString, "".ToString))
										NewSE.Variables(0).Value = vo.Value
										NewSE.NoScanVariables = True
									End If
								End If
							End If
						End If
						NewSE.IsEror = False
						NewSE.RunScript()
						If Not NewSE.IsEror Then
							Return True
						Else
							Return False
						End If
					Else
						Return False
					End If
				Else
					Return False
				End If
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Params(0) is a tariff name and Params(1) a zero-based position among that tariff's
		''' users. The result is that user's quoted login, or an empty quoted pair. For example,
		''' with three users, position 2 returns the third login and position 3 returns the empty
		''' pair.
		''' </summary>
		Friend Function API_GetClientFromTarif(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Params(1) = Params(1).Trim(""""c)
					If Not IsNumeric(Params(1)) Then Return """"""
					Dim UserIndex = CInt(Params(1))

					Params(0) = Params(0).Trim(""""c)
					Dim tInfo = FindIndexCore.FindTarifIndex(Params(0))
					If Not IsNothing(tInfo) Then
						If tInfo.UsersFromTarif.Count > UserIndex Then
							Return """" & tInfo.UsersFromTarif(UserIndex).Autorize.Login & """"
						End If
					End If
				End If
			End If

			Return """"""
		End Function

		''' <summary>
		''' Overwrites the named script variable with an array of every login on the tariff. The
		''' variable must already exist and hold a non-null value, but its type is not checked. A
		''' missing Params array raises an exception, which is logged, and the function returns
		''' False.
		''' </summary>
		Friend Function API_GetClientsFromTarif(Params() As String,
												SE As ScriptEngine) As Boolean
			Try
				If Params.Length < 2 Then Return False
				Params(0) = Params(0).Trim(""""c)
				Dim tInfo = FindIndexCore.FindTarifIndex(Params(0))
				If Not IsNothing(tInfo) Then
					Dim vi = GetVariable(Params(1).Trim(" "c), SE)
					If Not IsNothing(vi) Then
						If Not IsNothing(vi.Value) Then
							Dim _Users As New List(Of String)
							For Each usr In tInfo.UsersFromTarif
								_Users.Add(usr.Autorize.Login)
							Next
							vi.Value = _Users.ToArray
							Return True
						End If
					End If
				End If
			Catch ex As Exception
				Call ErrorToLog(ex)
			End Try
			Return False
		End Function

		''' <summary>
		''' Same as API_GetClientFromTarif but for groups. Here the group name is upper-cased before
		''' the lookup.
		''' </summary>
		Friend Function API_GetClientFromGroup(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					If Not IsNumeric(Params(1).Trim(""""c)) Then Return """"""
					Dim UserIndex = CInt(Params(1).Trim(""""c))
					Dim i As Integer = 0

					Params(0) = Params(0).Trim(" "c).Trim(""""c).ToUpper

					Dim _g = FindIndexCore.FindGroupIndex(Params(0))
					If Not IsNothing(_g) Then
						If _g.UsersFromGroup.Count > UserIndex Then
							Return """" & _g.UsersFromGroup(UserIndex).Autorize.Login & """"
						End If
					End If
				End If
			End If

			Return """"""
		End Function

		''' <summary>
		''' Fills the named variable with the logins of the group's users. Unlike the tariff
		''' version, the variable must already hold an Array.
		''' </summary>
		Friend Function API_GetClientsFromGroup(Params() As String,
												SE As ScriptEngine) As Boolean
			Try
				If Params.Length < 2 Then Return False
				Params(0) = Params(0).Trim(""""c)
				Params(1) = Params(1).Trim(""""c)
				Dim groupInfo = FindIndexCore.FindGroupIndex(Params(0))
				If Not IsNothing(groupInfo) Then
					Dim vi = GetVariable(Params(1).Trim(" "c), SE)
					If Not IsNothing(vi) Then
						If Not IsNothing(vi.Value) Then
							If TypeOf vi.Value Is Array Then
								Dim _Users As New List(Of String)
								For Each usr In groupInfo.UsersFromGroup
									_Users.Add(usr.Autorize.Login)
								Next
								vi.Value = _Users.ToArray
								Return True
							End If
						End If
					End If
				End If
			Catch ex As Exception
				Call ErrorToLog(ex)
			End Try
			Return False
		End Function

		''' <summary>
		''' Params(0) names an Array variable that receives the login of every active user. The
		''' enumeration runs under the UsersArray lock.
		''' </summary>
		Friend Function API_GetClients(Params() As String,
									   SE As ScriptEngine) As Boolean
			Try
				If Params.Length < 1 Then Return False
				Params(0) = Params(0).Trim(""""c)

				Dim vi = GetVariable(Params(0).Trim(" "c), SE)
				If Not IsNothing(vi) Then
					If Not IsNothing(vi.Value) Then
						If TypeOf vi.Value Is Array Then
							Dim _Users As New List(Of String)
							SyncLock UsersArray
								For Each usr In UsersArray
									_Users.Add(usr.Autorize.Login)
								Next
							End SyncLock
							vi.Value = _Users.ToArray
							Return True
						End If
					End If
				End If
			Catch ex As Exception
				Call ErrorToLog(ex)
			End Try
			Return False
		End Function

		''' <summary>
		''' Returns, as quoted text, the position in UsersArray of the UserIndex-th user
		''' (zero-based) whose tariff NameUP equals the upper-cased name. For example, if matching
		''' users sit at positions 1, 4 and 7, index 1 returns "4".
		''' </summary>
		Friend Function API_GetClientIndexFromTarif(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					If Not IsNumeric(Params(1).Trim(""""c)) Then Return """"""
					Dim UserIndex = CInt(Params(1).Trim(""""c))
					Dim i As Integer = 0

					Params(0) = Params(0).Trim(" "c).Trim(""""c).ToUpper

					Dim logins As New List(Of User)

					' The array is copied under the lock and scanned afterwards, so the returned
					' position refers to the order at the moment of the copy.
					SyncLock UsersArray
						logins.AddRange(UsersArray)
					End SyncLock

					For j = 0 To logins.Count - 1
						Dim usr As User = logins(j)
						If usr.Billing.Tarif.NameUP = Params(0) Then
							If i = UserIndex Then Return """" & j & """"
							i += 1
						End If
					Next
					logins.Clear()
					logins = Nothing
				End If
			End If

			Return """"""
		End Function
		''' <summary>
		''' Params(0) must be a valid position in UsersArray, such as one returned by
		''' API_GetClientIndexFromTarif. It is converted with CInt and read without the lock or a
		''' range check.
		''' </summary>
		Friend Function API_GetClient(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Return """" & UsersArray(CInt(Params(0).Trim(" "c).Trim(""""c))).Autorize.Login & """"
				End If
			End If

			Return """"""
		End Function

		''' <summary>
		''' Returns the user's client name in quotes. The removed-user index is searched when
		''' running from a remove-user trigger.
		''' </summary>
		Friend Function API_GetClientName(Params() As String,
										  SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					If Not SE.FromRemoveUserTrigger Then
						Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
						If Not IsNothing(usr) Then Return """" & usr.Autorize.Client & """"
					Else
						Dim usr = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c))
						If Not IsNothing(usr) Then Return """" & usr.Autorize.Client & """"
					End If
				End If
			End If

			Return """"""
		End Function

		''' <summary>
		''' The rename happens only if no user is already found by the new name. True is returned
		''' whenever the target user exists, even when the name was taken and nothing changed.
		''' </summary>
		Friend Function API_SetClientName(Params() As String,
										  SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then
						Dim usr2 = FindIndexCore.FindUSRindex(Params(1).Trim(" "c).Trim(""""c), False)
						If IsNothing(usr2) Then
							usr.Autorize.Client = Params(1).Trim(" "c).Trim(""""c)

							WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client)
							Call UpdateUserInREMOTE(usr)
						End If

						Return True
					End If
				End If
			End If

			Return False
		End Function

		''' <summary>
		''' The new login must not already resolve to a user and must be longer than four
		''' characters. As with the rename, True only means the target user was found.
		''' </summary>
		Friend Function API_SetClientLogin(Params() As String,
										   SE As ScriptEngine) As String
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then
						Dim usr2 = FindIndexCore.FindUSRindex2(Params(1).Trim(" "c).Trim(""""c))
						If IsNothing(usr2) Then
							If Params(1).Trim(" "c).Trim(""""c).Length > 4 Then
								usr.Autorize.Login = Params(1).Trim(" "c).Trim(""""c)

								WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client)
								Call UpdateUserInREMOTE(usr)
							End If
						End If
						Return True
					End If
				End If
			End If

			Return False
		End Function

		''' <summary>
		''' Looks the user up by phone and returns the login in quotes, or an empty quoted pair.
		''' </summary>
		Friend Function API_GetClientFromPhone(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim usr = FindIndexCore.FindUSRindexFromTel(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then
						Return """" & usr.Autorize.Login & """"
					Else : Return """"""

					End If
				Else : Return """"""

				End If
			Else : Return """"""

			End If
		End Function

		''' <summary>
		''' This variant gets a position in UsersArray instead of a user, with -1 meaning no match.
		''' </summary>
		Friend Function API_GetClientFromPhone2(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim index = FindIndexCore.FindUSRindexFromTel2(Params(0).Trim(" "c).Trim(""""c))
					If index > -1 Then
						Return """" & UsersArray(index).Autorize.Login & """"
					Else : Return """"""

					End If
				Else : Return """"""

				End If
			Else : Return """"""

			End If
		End Function
		''' <summary>
		''' The single argument is passed to the phone-or-e-mail lookup, so a phone number can match
		''' here too.
		''' </summary>
		Friend Function API_GetClientFromMail(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim usr = FindIndexCore.FindUsrIndexFromTelOrEmail(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then
						Return """" & usr.Autorize.Login & """"
					Else : Return """"""

					End If
				Else : Return """"""
				End If
			Else : Return """"""

			End If
		End Function
		''' <summary>
		''' Looks the user up by ICQ number, which is returned as a position in UsersArray with -1
		''' meaning no match.
		''' </summary>
		Friend Function API_GetClientFromICQ(Params() As String) As String
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					Dim index = FindIndexCore.FindUSRindexFromICQ(Params(0).Trim(" "c).Trim(""""c))
					If index > -1 Then
						Return """" & UsersArray(index).Autorize.Login & """"
					Else : Return """"""

					End If
				Else : Return """"""

				End If
			Else : Return """"""

			End If
		End Function
		''' <summary>
		''' Params(0) is the user and Params(1) an IP of at least six characters. The IP_MAC list is
		''' scanned from its end, and only the first matching entry has its CallerID cleared, logged
		''' and synced.
		''' </summary>
		Friend Function API_ResetCallerID(Params() As String,
										  SE As ScriptEngine) As Boolean
			If Not IsNothing(Params) Then
				If Params.Length > 1 Then
					Dim usr = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c))
					If Not IsNothing(usr) Then
						Dim IP = Params(1).Trim(" "c).Trim(""""c)
						If IP.Length < 6 Then Return False
						For i As Integer = usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
							Dim IP_MAC = usr.Autorize.IP_MAC(i)
							If IP_MAC.IP = IP Then
								IP_MAC.CallerID = ""
								WriteActionLog(InitiatorAction.ClientResetCallerID, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, IP_MAC.GUID, usr.Autorize.Client)
								Call UpdateUserInREMOTE(usr)
								Return True
							End If
						Next
					End If
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Every argument is a user identifier, and unknown ones are skipped silently. True is
		''' returned whenever Params is not Nothing, even if no user matched.
		''' </summary>
		Friend Function API_ResetTraffic(Params() As String,
										 SE As ScriptEngine) As Boolean
			If Not IsNothing(Params) Then
				If Params.Length > 0 Then
					For i As Integer = 0 To Params.Length - 1
						Dim usr = FindIndexCore.FindUSRindex2(Params(i).Trim(" "c).Trim(""""c))
						If Not IsNothing(usr) Then ResetUserTraffic(usr, ResetTrafficInfo.AllTraffic, InitiatorType.Script, SE.GUID)
					Next
				End If
				Return True
			End If

			Return False
		End Function

	End Module
End Namespace
