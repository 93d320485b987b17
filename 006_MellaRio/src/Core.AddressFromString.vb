' Formats and decides billing states, runs the activation dialogs and service request, computes
' next fee dates, splits free-text addresses into pick lists, exports user rows and fetches shell
' icons. Activation passes control from an option form to a disk-choice form and then to a final
' form, building one request text along the way. ActivateMe places a command on the service
' connector's stack and then blocks on the waiter with the same ID until the reply arrives. The
' address parser fills lists that the caller owns and reuses across many addresses, with the Cur*
' filters narrowing what gets added.
Imports System.Threading
Imports System.Text

Partial Module Core
    ''' <summary>
    ''' Maps each reason to a fixed entry of the Strings table. Only NowInFriendlyAccess reads Usr,
    ''' so Usr must be set for that case alone. A value with no Case, or any exception, returns an
    ''' empty string.
    ''' </summary>
    Friend Function GetDelayedFeeBlockReason(ByVal BlockReason As BillingCore.DelayedFeeBlockReasonInfo, ByVal Usr As User) As String
        Try
            Select Case BlockReason
                Case BillingCore.DelayedFeeBlockReasonInfo.Allowed
                    Return Strings(1625)
                Case BillingCore.DelayedFeeBlockReasonInfo.NotSetInTariff
                    Return Strings(1626)
                Case BillingCore.DelayedFeeBlockReasonInfo.LowSumm
                    Return Strings(1627)
                Case BillingCore.DelayedFeeBlockReasonInfo.LimitedByMonthCost
                    Return Strings(1628)
                Case BillingCore.DelayedFeeBlockReasonInfo.MinBalance
                    Return Strings(1629)
                Case BillingCore.DelayedFeeBlockReasonInfo.NoPayAftetrDelayedPay
                    Return Strings(1630)
                Case BillingCore.DelayedFeeBlockReasonInfo.OneStartPerMonth
                    Return Strings(1631)
                Case BillingCore.DelayedFeeBlockReasonInfo.ForbiddenToUser
                    Return Strings(1632)
                Case BillingCore.DelayedFeeBlockReasonInfo.UserInReserv
                    Return Strings(1633)
                Case BillingCore.DelayedFeeBlockReasonInfo.UserStopped
                    Return Strings(1634)
                Case BillingCore.DelayedFeeBlockReasonInfo.NowInDelayedFee
                    Return Strings(1641)
                Case BillingCore.DelayedFeeBlockReasonInfo.NowInFriendlyAccess
                    ' Whole days left, rounded down. An end time 2 days 3 hours ahead gives 2.
                    ' Once the end time has passed D is negative, so the day part is left out.
                    Dim D As Integer = Math.Floor((Usr.Billing.FriendlyAccessEndTime - Now).TotalDays)
                    ' Total seconds left. It is kept apart from D so the clock part below can be
                    ' shown within a single day.
                    Dim S As Long = (Usr.Billing.FriendlyAccessEndTime - Now).TotalSeconds
                    Dim H As Date = Date.MinValue
                    ' Adding the seconds to Date.MinValue turns them into a clock time, and
                    ' TimeOfDay drops the whole days: 2 days 3 h 5 min shows as 03:05:00. Zero or
                    ' negative time left stays at 00:00:00.
                    If S > 0 Then H = H.AddSeconds(S)
                    ' Keeps only the text before any '.' of the TimeSpan text. The result for the
                    ' example above is entry 1644 followed by " (2d 03:05:00)".
                    Return Strings(1644) & " (" + If(D > 0, D & "d ", "") & H.TimeOfDay.ToString.Split("."c)(0) & ")"
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' True only when all of these hold: the tariff enables block delay, the user is stopped, the
    ''' balance is at or below minus the credit (or the user was blocked for lack of money), and
    ''' fewer than BlockDelaySize days have passed since StopedDate. Example: credit 100, money
    ''' -120, stopped 2.5 days ago, delay 3 gives True; at 3.0 days it gives False. Exceptions are
    ''' logged and return False.
    ''' </summary>
    Friend Function IsDelayedBlock(ByVal Usr As User) As Boolean
        Try
            If (Usr.Billing.Tarif.UseBlockDelay) Then
                If Not Usr.Billing.StatusON Then
                    If Usr.Billing.Money <= -Usr.Billing.MyCredit Or Usr.Billing.BlockedWithNoMoney Then
                        If (Now - Usr.Billing.StopedDate).TotalDays < Usr.Billing.Tarif.BlockDelaySize Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' ActivationNumber 0 is the base activation, whose device ID comes from the chosen disk. Other
    ''' numbers are add-on activations tied to AutorizedID, and positive ones skip the first page of
    ''' the option form. IgnoreSecondStep skips both dialogs; IgnoreFirstStep skips only the option
    ''' form. Cancelling either dialog, or confirming with no disk selected, leaves without showing
    ''' the final form.
    ''' </summary>
    Friend Sub StartActivation(ByVal ActivationNumber As Integer, Optional IgnoreFirstStep As Boolean = False, Optional IgnoreSecondStep As Boolean = False)
        Try
            Dim Frm0 As New ActFRM0
            Dim Frm As New HDDChois
            Frm0.Tag = ActivationNumber
            Dim HDD As String = ""
            Dim DevID As String = AutorizedID
            ' For any number other than 0, the first radio button keeps only the first word of its
            ' text.
            If ActivationNumber <> 0 Then Frm0.RadioButton1.Text = Frm0.RadioButton1.Text.Split(" "c)(0)
            If ActivationNumber > 0 Then Frm0.SkipFirst = True
            ' The demo option stays visible only when demo is allowed, the number is 0 or below,
            ' the activation test is off and NoProblem is false. Otherwise it is hidden, and the
            ' panel moves up 17 pixels to close the gap.
            If Not MyParams.CAN_DEMO OrElse (ActivationNumber > 0 Or IsActTest Or (MyParams.Activation.NoProblem And Not IsActTest)) Then
                Frm0.RadioButton3.Visible = False
                Frm0.Panel1.Top -= 17
            End If
            If Not IgnoreSecondStep Then
                If Not IgnoreFirstStep Then
                    If Not (Frm0.ShowDialog() = Windows.Forms.DialogResult.OK) Then Exit Sub
                End If
                If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    If Frm.HDDList.SelectedItems.Count = 0 Then Exit Sub
                    ' The Tag of the selected item is indexed: element 1 is the disk text placed
                    ' in the message, and element 0 becomes the device ID below.
                    HDD = Frm.HDDList.SelectedItems(0).Tag(1)
                Else
                    Exit Sub
                End If
            End If
            ' For the base activation the device ID comes from element 0 of the selected disk's
            ' Tag. Every other number uses AutorizedID.
            DevID = If(ActivationNumber = 0, Frm.HDDList.SelectedItems(0).Tag(0), AutorizedID)
            Dim Message As String = "Тут должен быть запрос на активацию. Если вы видите это сообщение, значит что-то пошло не так..."
            ' Builds the request body. The prefix and the disk line depend on NoProblem, and the
            ' upper-cased device ID follows. When NoProblem is true and the chosen ID differs from
            ' AutorizedID, a suffix naming the old ID is added.
            Message = If(Not MyParams.Activation.NoProblem, Strings(29), Strings(148)) & "MikroBILL" & If(Not MyParams.Activation.NoProblem, Strings(User_BandwidthDef), String.Format(Strings(149), HDD)) & DevID.ToUpper & If(Not MyParams.Activation.NoProblem Or AutorizedID = DevID, "", Strings(215) & " " & AutorizedID.ToUpper & ")")
            ' Numbers 1, 2, 4, 5, 7, 8 and 9 follow one pattern. With NoProblem the message is
            ' replaced by a number-specific prefix plus AutorizedID. Without it the user only sees
            ' a notice, and the message built above is kept.
            If ActivationNumber = 1 Then
                If MyParams.Activation.NoProblem Then
                    Message = String.Format(Strings(217), AutorizedID) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(218), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If
            If ActivationNumber = 2 Then
                If MyParams.Activation.NoProblem Then
                    Message = Strings(1239) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(1240), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If
            If ActivationNumber = 4 Then
                If MyParams.Activation.NoProblem Then
                    Message = Strings(1532) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(1531), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If
            If ActivationNumber = 5 Then
                If MyParams.Activation.NoProblem Then
                    Message = Strings(1546) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(1547), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If
            If ActivationNumber = 7 Then
                If MyParams.Activation.NoProblem Then
                    Message = Strings(1827) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(1828), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If
            If ActivationNumber = 8 Then
                If MyParams.Activation.NoProblem Then
                    Message = Strings(1856) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(1857), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If
            If ActivationNumber = 9 Then
                If MyParams.Activation.NoProblem Then
                    Message = Strings(1862) & AutorizedID.ToUpper
                Else
                    GetYesOrNo(Strings(1863), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                End If
            End If

            ' Only '+' and '?' are percent-escaped in the body, so other reserved characters pass
            ' through unchanged. The subject gets " Upgrade" or " ReUpgrade" depending on
            ' NoProblem.
            Dim strCmd As String = "mailto:activation@vendor.example?subject=MikroBILL" & If(Not MyParams.Activation.NoProblem, " Upgrade", " ReUpgrade") & "&body=" & Message.Replace("+", "%2B").Replace("?", "%3F")
            ' The final form receives both the ready mail command and the raw message, plus the
            ' device ID. It is shown modally and disposed as soon as it closes.
            With New ActivationFinal
                .ActivationNumber = ActivationNumber
                .CMD = strCmd
                .BaseCMD = Message
                .DevID = DevID
                .ShowDialog()
                .Dispose()
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' The command fields are joined with Chr(1): the command name, a random ID, ActType, Login and
    ''' Pass. Reply element 2 chooses the outcome, and only code 0 returns True. Codes 1 to 3 show a
    ''' message, while a short reply, an unknown code or an exception returns False.
    ''' </summary>
    Function ActivateMe(ByVal ActType As Integer, ByVal Login As String, ByVal Pass As String) As Boolean
        Try
            ' Fifteen random digits converted to Long, which fits well below Long.MaxValue. The
            ' same ID is used to match the reply in GetWaiter.
            Dim CMDID As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            SVC_Connector.CMD_Stack.Add("ACTIVATE_ME" & Chr(1) & CMDID.ToString & Chr(1) & ActType & Chr(1) & Login & Chr(1) & Pass)
            Dim Res As ServiceConnector.WaiterInfo = GetWaiter(CMDID, True, True, 40, False)
            ' Fewer than three reply fields means there is no outcome code, so the call falls
            ' through to False.
            If Res.Res.Length > 2 Then
                Select Case Res.Res(2)
                    Case 0
                        GetYesOrNo(Strings(3) & vbCrLf & Strings(4) & "MikroBILL", "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                        Return True
                    Case 1
                        GetYesOrNo(Strings(2), "", vbExclamation, 3, False, Windows.Forms.DialogResult.OK)
                    Case 2
                        GetYesOrNo(Strings(527), "", vbInformation, 3, False, Windows.Forms.DialogResult.OK)
                    Case 3
                        ' Code 3 carries a binary-encoded date in element 3, shown after the
                        ' message.
                        GetYesOrNo(Strings(1617) & " " & DateFromBinary(Res.Res(3)), "", vbExclamation, 3, False, Windows.Forms.DialogResult.OK)
                End Select
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' AtSelectedDay charges on the tariff's day of the month. FromCreationDate adds a month-long
    ''' step to FeeDate. Any other payment type falls back to tomorrow, shifted by FeeDivSecs.
    ''' </summary>
    Friend Function GetNextFeeDate(ByVal Usr As User) As Date

        ' Fallback base: today at midnight plus FeeDivSecs, or minus FeeDivSecs2 when PayTime is
        ' 0. The final return adds one day to it.
        Dim NextFeeDateLast As Date = If(Usr.Billing.Tarif.PayTime = 0, Today.AddSeconds(-Usr.Billing.FeeDivSecs2), Today.AddSeconds(Usr.Billing.FeeDivSecs))

        Select Case Usr.Billing.Tarif.DayOrMonthCost
            Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay
                Dim NextFeeDate As Date = Usr.Billing.FeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                Dim LastMonth As Date = Today.AddMonths(-1)
                Dim DaysinPrevMonth As Integer = Date.DaysInMonth(LastMonth.Year, LastMonth.Month)
                Dim CurTariffDate As Integer = Usr.Billing.Tarif.TarifFeeDate
                ' Clamps the fee day to the length of the current month, so fee day 31 becomes 30
                ' in April.
                If CurTariffDate > Date.DaysInMonth(Today.Year, Today.Month) Then
                    CurTariffDate = Date.DaysInMonth(Today.Year, Today.Month)
                End If
                ' If the last fee, with its time offset, is not in the current month, this month's
                ' fee day is returned.
                If Today.Month <> NextFeeDate.Month Or Today.Year <> NextFeeDate.Year Then
                    ' Today minus its own day number plus the fee day: 20 March with fee day 5
                    ' gives 5 March, before the time offset is added.
                    NextFeeDate = Today.AddDays(-Today.Day + CurTariffDate)
                    NextFeeDate = NextFeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                    Return NextFeeDate
                Else
                    ' The next fee falls in the following month. For 10 April with fee day 5 this
                    ' is -10 + 30 + 5 = 25 days ahead, giving 5 May. The day was clamped against
                    ' the current month, so with fee day 31 in April the result is 30 May. It is
                    ' also kept within the following month, so fee day 31 in January gives the
                    ' last day of February.
                    Dim NextMonth As Date = Today.AddMonths(1)
                    NextFeeDate = Today.AddDays(-Today.Day + Date.DaysInMonth(Today.Year, Today.Month) + Math.Min(CurTariffDate, Date.DaysInMonth(NextMonth.Year, NextMonth.Month)))
                    NextFeeDate = NextFeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                    Return NextFeeDate
                End If

            Case Settings.TarifInfo.TariffPaymentType.FromCreationDate
                Dim DM As Integer
                If Usr.Billing.Tarif.DayOrMonth2 <> 0 Then DM = Date.DaysInMonth(Usr.Billing.FeeDate.Year, Usr.Billing.FeeDate.Month) Else DM = 30
                Dim NextFeeDate As Date = Usr.Billing.FeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                ' A positive DayOrMonth2 steps by the length of a calendar month. Otherwise the
                ' step is a flat 30 days.
                If Usr.Billing.Tarif.DayOrMonth2 > 0 Then
                    If Today.Month <> NextFeeDate.Month Or Today.Year <> NextFeeDate.Year Then
                        Dim LastMN As Date = Today.AddMonths(-1)
                        Dim DMS As Integer = Date.DaysInMonth(LastMN.Year, LastMN.Month)
                        ' The last fee was in another month, so the step is the previous month's
                        ' length plus one day. FeeDate 31 January, checked on 15 March of a
                        ' non-leap year, adds 28 + 1 and gives 1 March.
                        Return NextFeeDate.AddDays(DMS + 1)
                    Else
                        Dim DMS As Integer = Date.DaysInMonth(Today.Year, Today.Month)
                        ' The last fee was in this month, so the step is this month's length: 10
                        ' April plus 30 days gives 10 May.
                        Return NextFeeDate.AddDays(DMS)
                    End If
                Else
                    Return NextFeeDate.AddDays(30)
                End If
        End Select

        Return NextFeeDateLast.AddDays(1)
    End Function
    ''' <summary>
    ''' Parses one address of the form "city, street house-flat". Lists 0 to 3 receive city, street,
    ''' house and "flat||user ShortGUID" entries, and lists 4 to 6 hold the lower-case, space-free
    ''' keys that block duplicate city, street and house entries. An empty CurCity, CurStreet or
    ''' CurHome accepts any value. MyAddressComponents needs at least seven lists, and an address
    ''' with no comma adds nothing.
    ''' </summary>
    Friend Sub GetAddressComponentsFromString(ByVal MyAdr As String, ByVal CurStreet As String, ByVal CurCity As String, ByRef MyAddressComponents() As List(Of String), ByVal CurHome As String, ByVal USR As User)
        Try
            If IsNothing(CurStreet) Then
                CurStreet = ""
            End If
            If IsNothing(CurCity) Then
                CurCity = ""
            End If
            Dim R As List(Of Integer) = GetCharPoss(MyAdr, ","c, 0, Nothing)
            If R.Count = 0 Then Exit Sub
            Dim ValidChars As New List(Of Char)
            ValidChars.AddRange({"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, ","c})
            Dim City As String = ""

            ' The city is the text up to the first comma position that GetCharPoss reports, with
            ' commas and spaces trimmed from both ends.
            City = Mid(MyAdr, 1, R(0)).Trim(",").Trim.Trim(",")

            ' Duplicates are found by this key, so "New Town" and "newtown" count once, and the
            ' first spelling seen stays in list 0.
            Dim City1 As String = City.Replace(" ", "").ToLower
            If MyAddressComponents(4).IndexOf(City1) < 0 Then
                MyAddressComponents(0).Add(City)
                MyAddressComponents(4).Add(City1)
            End If
            ' Streets and houses are collected only for the selected city, or for any city when
            ' none is selected.
            If City = CurCity Or CurCity.Length = 0 Then
                Dim ReadNumberSection As Boolean = False
                MyAdr &= " "
                For I As Integer = R(0) + 1 To MyAdr.Length - 1
                    Dim CharPos As Integer = ValidChars.IndexOf(MyAdr(I))
                    If CharPos > -1 And I > 2 Then
                        ' Mid is 1-based while MyAdr(I) is 0-based. So CharOn is the character
                        ' before MyAdr(I), and CharBefore is the one before that.
                        Dim CharOn As String = Mid(MyAdr, I, 1)
                        Dim CharBefore As String = Mid(MyAdr, I - 1, 1)
                        If CharBefore <> " " And (CharOn = "/" Or CharOn = "\") Then
                            CharPos = -1
                        End If
                    End If
                    ' A digit or comma counts only after some street text has started. A digit
                    ' right after '.' clears that state and is skipped, so the house number is
                    ' taken from a later digit.
                    If CharPos > -1 And ReadNumberSection Then
                        If MyAdr(I - 1) = "."c Then
                            ReadNumberSection = False
                            Continue For
                        End If
                        Dim Str As String = ""
                        ' Because Mid is 1-based, this runs from the city's comma to just before
                        ' the current digit, with spaces and dashes trimmed. For "Town, Main St
                        ' 12-5", at the '1' this gives "Main St".
                        Str = Mid(MyAdr, R(0) + 1, I - R(0)).Trim.Trim("-")

                        If Str.Length > 2 Then
                            ' When the street text itself ends in a digit, the loop walks back
                            ' over up to three space or comma breaks, looking for a prefix equal
                            ' to CurStreet. A fourth break that does not match abandons the whole
                            ' address.
                            If IsNumeric(Str(Str.Length - 1)) Then
                                Dim BreakedNameCount As Integer = 0
                                For J As Integer = Str.Length - 2 To 2 Step -1
                                    If Str(J) = " "c Or CStr(Str(J)) = "," Then
                                        Dim Str1 As String = ""
                                        Str1 = Mid(Str, 1, J).Trim
                                        If Str1 = CurStreet Or Str1.Length = 0 Then
                                            I -= Str.Length - J
                                            Str = Str1
                                            Exit For
                                        Else
                                            If BreakedNameCount < 3 Then
                                                BreakedNameCount += 1
                                                Continue For
                                            Else
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            If Str = CurStreet Or CurStreet.Length = 0 Then
                                Dim Str1 As String = Str.Replace(" ", "").ToLower
                                If MyAddressComponents(5).IndexOf(Str1) < 0 Then
                                    MyAddressComponents(1).Add(Str)
                                    MyAddressComponents(5).Add(Str1)
                                End If
                                Dim RMR As Integer = 0
                                ' Finds the 1-based positions of the next space, comma and dash. A
                                ' missing one is set to 9999, so it never wins the
                                ' nearest-separator comparison.
                                Dim A1 As Integer = InStr(I + 2, MyAdr, " ")
                                Dim A2 As Integer = InStr(I + 2, MyAdr, ",")
                                Dim A3 As Integer = InStr(I + 2, MyAdr, "-")
                                If A1 = 0 Then A1 = 9999
                                If A2 = 0 Then A2 = 9999
                                If A3 = 0 Then A3 = 9999

                                Do
                                    If A3 > 0 Then
                                        ' The rest of the text from the current digit; Mid stops
                                        ' at the end of the string. In the example this is "12-5",
                                        ' which splits into house "12" and flat "5".
                                        Dim AddStr As String = Mid(MyAdr, I + 1, MyAdr.Length - 1).Trim(" ").Trim(",").Trim(" "c)
                                        Dim AddStrings() As String = AddStr.Split("-"c)
                                        If AddStrings.Length < 2 Then
                                            AddStrings = AddStr.Split(" "c)
                                            If AddStrings.Length < 2 Then
                                                ' A single token with no dash or space is stored
                                                ' only as a house, with no flat.
                                                Dim NameC As String = AddStrings(0).Trim(",").Trim(".")
                                                Dim NameC1 As String = NameC.Replace(" ", "").ToLower
                                                If MyAddressComponents(6).IndexOf(NameC1) < 0 Then
                                                    MyAddressComponents(2).Add(NameC)
                                                    MyAddressComponents(6).Add(NameC1)
                                                End If
                                                GoTo Continue_1
                                            End If
                                        End If
                                        Dim NN As String = AddStrings(0).Trim(",").Trim(".")
                                        Dim NN1 As String = NN.Replace(" ", "").ToLower
                                        If MyAddressComponents(6).IndexOf(NN1) < 0 Then
                                            MyAddressComponents(2).Add(NN)
                                            MyAddressComponents(6).Add(NN1)
                                        End If
                                        ' The text after the first dash, e.g. "5", is stored with
                                        ' the user's ShortGUID, so the same flat number stays
                                        ' separate for each user. Anything after a second dash is
                                        ' ignored.
                                        Dim HK1 As String = AddStrings(1)
                                        If HK1.Length > 0 Then
                                            ' Flats are recorded only for the selected house, or
                                            ' for any house when none is selected.
                                            If NN = CurHome Or CurHome.Length = 0 Then
                                                If MyAddressComponents(3).IndexOf(HK1 & "||" & USR.Autorize.ShortGUID) < 0 Then
                                                    MyAddressComponents(3).Add(HK1 & "||" & USR.Autorize.ShortGUID)
                                                End If
                                            End If
                                        End If
                                        GoTo Continue_1
                                    End If

                                    ' Takes the nearest separator. If the text before it is not
                                    ' numeric, that separator is dropped and the next nearest is
                                    ' tried.
                                    If A1 < A2 And A1 < A3 Then
                                        Dim TstInt As String = Mid(MyAdr, I + 1, A1 - I - 1)
                                        If IsNumeric(TstInt) = False Then
                                            A1 = 9999
                                            Continue Do
                                        Else
                                            RMR = A1
                                        End If
                                    ElseIf A2 < A1 And A2 < A3 Then
                                        Dim TstInt As String = Mid(MyAdr, I + 1, A2 - I - 1)
                                        If IsNumeric(TstInt) = False Then
                                            A2 = 9999
                                            Continue Do
                                        Else
                                            RMR = A2
                                        End If
                                    ElseIf A3 < A1 And A3 < A2 Then
                                        Dim TstInt As String = Mid(MyAdr, I + 1, A3 - I - 1)
                                        If IsNumeric(TstInt) = False Then
                                            A3 = 9999
                                            Continue Do
                                        Else
                                            RMR = A3
                                        End If
                                    End If
                                    Exit Do
                                Loop

                                ' With no usable separator, a remainder that is all numeric counts
                                ' as a house number running to the end of the text.
                                If RMR = 0 Then
                                    Dim StrOut As String = Mid(MyAdr, I + 1, MyAdr.Length - 1).Trim(" ").Trim(",").Trim(" "c)
                                    If IsNumeric(StrOut) Then
                                        RMR = MyAdr.Length
                                    End If
                                End If
Continue_1:
                                ' Splits at RMR into house (before) and flat (after). If the house
                                ' part has no digit, separators up to RMR are dropped and the next
                                ' nearest is tried. When none is left, RMR becomes 0 and the loop
                                ' ends.
                                Do While RMR <> 0
                                    Dim NameC As String = ""
                                    Dim NameH As String = ""
                                    NameC = Mid(MyAdr, I + 1, RMR - I - 1).Trim(",").Trim.Trim(",").Trim("-")
                                    Dim C As Integer = NameC.Length - 1
                                    Dim B As Boolean = False
                                    For J As Integer = C To 0 Step -1
                                        If IsNumeric(NameC(J)) Then
                                            B = True
                                            Exit For
                                        End If
                                    Next
                                    If B = False Then
                                        If A1 <= RMR Then A1 = 9999
                                        If A2 <= RMR Then A2 = 9999
                                        If A3 <= RMR Then A3 = 9999
                                        RMR = 0
                                        If A1 < A2 And A1 < A3 Then
                                            RMR = A1
                                        ElseIf A2 < A1 And A2 < A3 Then
                                            RMR = A2
                                        ElseIf A3 < A1 And A3 < A2 Then
                                            RMR = A3
                                        End If
                                        Continue Do
                                    End If
                                    NameH = Mid(MyAdr, RMR + 1).Trim(",").Trim.Trim(",").Trim("-")
                                    If NameC.Length > 0 Then
                                        If Str = Str Then
                                            Dim NameC1 As String = NameC.Replace(" ", "").ToLower
                                            If MyAddressComponents(6).IndexOf(NameC1) < 0 Then
                                                MyAddressComponents(2).Add(NameC)
                                                MyAddressComponents(6).Add(NameC1)
                                            End If
                                        End If
                                    End If
                                    If NameH.Length > 0 Then
                                        If NameC = CurHome Or CurHome.Length = 0 Then
                                            If MyAddressComponents(3).IndexOf(NameH & "||" & USR.Autorize.ShortGUID) < 0 Then
                                                MyAddressComponents(3).Add(NameH & "||" & USR.Autorize.ShortGUID)
                                            End If
                                        End If

                                    End If
                                    Exit Do
                                Loop
                                ' Only the first street match in each address is used.
                                Exit For
                            End If

                        End If
                    Else
                        ' Any character that is not a space, digit or comma starts the street-name
                        ' state.
                        If ReadNumberSection = False And CharPos = -1 And CStr(MyAdr(I)) <> " " Then
                            ReadNumberSection = True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one text line per user from the column numbers in ColumnsToExport, which are
    ''' separated by '*'. Values are joined by ExportDataSerarationChar, and any separator inside a
    ''' value becomes "#SEP#", so each line splits back into the same number of fields. DoEvents
    ''' runs once per user, so the UI keeps handling messages during the export.
    ''' </summary>
    Friend Function ExportUsrData(IndArr() As User) As String
        ' Reserves about 500 characters per user up front.
        Dim SB As New StringBuilder(IndArr.Length * 500)
        Dim Selecteditems As List(Of Long) = New List(Of Long)

        For Each S As String In Split(MyParams.ColumnsToExport, "*")
            If IsNumeric(S) Then Selecteditems.Add(CLng(S))
        Next
        For u As Long = 0 To IndArr.Length - 1
            ' The item starts with an empty first subitem, so the exported columns begin at index
            ' 1.
            Dim Item As New ListViewItem("")
            Item.SubItems.AddRange(GetSubitemText(Selecteditems.ToArray, IndArr(u), IndArr(u).Billing.Tarif, True, True))
            ' Every column but the last gets a trailing separator, and the last is appended
            ' without one. With separator ';' a row reads "a;b;c".
            For u1 As Integer = 1 To Item.SubItems.Count - 2
                SB.Append(Item.SubItems(u1).Text.Replace(MyParams.ExportDataSerarationChar, "#SEP#") & MyParams.ExportDataSerarationChar)
            Next
            If Item.SubItems.Count > 0 Then SB.Append(Item.SubItems(Item.SubItems.Count - 1).Text.Replace(MyParams.ExportDataSerarationChar, "#SEP#"))
            SB.AppendLine("")
            Application.DoEvents()
        Next
        Return SB.ToString
    End Function
    ''' <summary>
    ''' Asks FindIndexCore.FindShellIcon first and otherwise queries SHGetFileInfo.
    ''' USEFILEATTRIBUTES lets the query work from the extension alone. Each new icon is added to
    ''' IconsAndExtensions. A zero handle or an exception returns the built-in unknown icon.
    ''' </summary>
    <STAThread>
    Friend Function GetIconFromShell(ByVal ext As String, ByVal isLargeIcon As Boolean) As Icon
        Try

            Dim IC As Icon
            IC = FindIndexCore.FindShellIcon(ext)
            If IsNothing(IC) Then
                Dim IconInfo As New SHFILEINFO()
                ' isLargeIcon chooses between the small-icon and large-icon flags. The rest of the
                ' call is the same for both.
                If Not isLargeIcon Then SHGetFileInfo(ext, FileAttributes.FILE_ATTRIBUTE_NORMAL, IconInfo, 20, ShellFileInfoFlags.SHGFI_ICON Or ShellFileInfoFlags.SHGFI_USEFILEATTRIBUTES Or ShellFileInfoFlags.SHGFI_SMALLICON) Else SHGetFileInfo(ext, FileAttributes.FILE_ATTRIBUTE_NORMAL, IconInfo, 20, ShellFileInfoFlags.SHGFI_ICON Or ShellFileInfoFlags.SHGFI_USEFILEATTRIBUTES Or ShellFileInfoFlags.SHGFI_LARGEICON)
                If IconInfo.hIcon = 0 Then Return My.Resources.unknown_9561
                IC = System.Drawing.Icon.FromHandle(IconInfo.hIcon)
                If IsNothing(IC) Then
                    IC = My.Resources.unknown_9561
                Else
                    IconsAndExtensions.Add(New IconsAndExtensionsInfo(ext, IC))
                End If
                Return IC
            Else
                Return IC
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return My.Resources.unknown_9561
    End Function
#Region "ServiceCommunication"

#End Region
End Module
