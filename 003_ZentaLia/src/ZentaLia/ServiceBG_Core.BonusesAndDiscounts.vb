' Handlers for administrative commands from connected terminals that change shared configuration
' lists: custom fields, per-user field values, speed tests, pay bonuses, money accounts,
' timely-payment discounts and selling points. Every handler takes the same four arguments: the
' terminal, the ServiceBG used for replies, the command split into string parts with the payload
' from index 1 on, and the cashier. A handler acts only when the cashier is present and holds the
' permission it checks. Add handlers parse an XML payload through an SLC2 helper, look the item up
' by GUID and then append it or update the stored entry, while remove handlers look the item up by
' GUID and delete it. Most handlers write an action-log entry with the cashier GUID, then raise a
' NeedToResend or NeedToUpdate flag and call WriteWEBConfig. Every handler catches its own
' exceptions and logs them, and most also send WAITER_BAD back to API_Engine terminals.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Adds a custom field or renames an existing one, and requires Administration permission.
    ''' MyCommand(1) must be an XML document, and its first node is turned into a field by
    ''' SLC2.GetFieldsFromXML.
    ''' </summary>
    Friend Sub Service_ADD_FIELD(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim xmlSourceDocument As New System.Xml.XmlDocument
                        ' LoadXml throws on malformed text, and the Catch block below then logs
                        ' the error and, for API_Engine terminals, sends WAITER_BAD.
                        xmlSourceDocument.LoadXml(MyCommand(1))
                        Dim TMP_FLD As Settings.Fields = SLC2.GetFieldsFromXML(xmlSourceDocument.FirstChild)
                        If Not IsNothing(TMP_FLD) Then
                            ' The GUID lookup and the Add run inside one lock on FieldsList, so
                            ' they form a single step with respect to other code that locks the
                            ' same list.
                            SyncLock MyParams.FieldsList
                                Dim ExistingField As Settings.Fields = FindFields(TMP_FLD.GUID)

                                ' For a known GUID only FieldName is copied onto the stored
                                ' object. The stored instance stays in the list, and the other
                                ' properties of the incoming field are not applied to it.
                                If Not IsNothing(ExistingField) Then
                                    ExistingField.FieldName = TMP_FLD.FieldName
                                    Core_Base.WriteActionLog(Core_Base.InitiatorAction.FieldEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, TMP_FLD.GUID, 0, TMP_FLD.FieldName)
                                Else
                                    Core_Base.WriteActionLog(Core_Base.InitiatorAction.FieldAdd, Core_Base.InitiatorType.Cashier, CIND.GUID, TMP_FLD.GUID, 0, TMP_FLD.FieldName)
                                    MyParams.FieldsList.Add(TMP_FLD)
                                End If
                                ' UpdateFields gets the incoming TMP_FLD in both branches, not the
                                ' instance that stays in FieldsList.
                                Core_Base.UpdateFields(Nothing, TMP_FLD, 1, False)
                            End SyncLock
                            ' The resend flag is raised after the lock is released and only when
                            ' the XML yielded a field.
                            Core_Base.NeedToResend_Fields = True
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Only API_Engine connections get an error reply, which carries the first payload part
            ' and the exception message with its stack trace.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets a field value on one user and requires ProcessStock permission and at least five
    ''' command parts. Part 1 is the user's short GUID, part 2 names the field, part 3 holds the
    ''' value, and part 4 is used only when a new field entry has to be created.
    ''' </summary>
    Friend Sub Service_SET_FIELD_VALUE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.ProcessStock) = True Then
                    If MyCommand.Length > 4 Then
                        ' The string is converted implicitly to Long, so non-numeric text throws
                        ' and ends in the Catch block.
                        Dim UsrGUID As Long = MyCommand(1)
                        Dim tmp As User = FindUSRindexFromShortGUID(UsrGUID)
                        If Not IsNothing(tmp) Then
                            Dim FILD As User.PersonalInfo2.FieldsAndValues = FindFieldInUser(tmp, MyCommand(2))
                            ' Part 3 splits on "||". "Red||3||1.5" gives FC = {"Red", 3, 1.5}, and
                            ' "Red||3" gives {"Red", 3, 1}. A single piece, more than three
                            ' pieces, or non-numeric second or third pieces leave FC as {""}.
                            Dim FldConf = Split(MyCommand(3), "||")
                            Dim FC = {""}
                            If FldConf.Length = 3 Then
                                ' Only the third piece has its decimal separator normalised, and
                                ' this happens before IsNumeric and CDec read it.
                                FldConf(2) = FldConf(2).ToString.Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)
                                ' The non-short-circuit And evaluates both tests, and both pieces
                                ' must be numeric for FC to change.
                                If (IsNumeric(FldConf(1)) And IsNumeric(FldConf(2))) = True Then
                                    FC = {FldConf(0), CLng(FldConf(1)), CDec(FldConf(2))}
                                End If
                            ElseIf FldConf.Length = 2 Then
                                If (IsNumeric(FldConf(1))) = True Then
                                    ' The two-piece form defaults the third element to 1.
                                    FC = {FldConf(0), CLng(FldConf(1)), 1}
                                End If
                            End If
                            ' An existing entry keeps its identity and only has FieldValue
                            ' replaced. Part 4 matters only on the creation path below.
                            If Not IsNothing(FILD) Then
                                FILD.FieldValue = FC
                            Else
                                Dim FNV As New User.PersonalInfo2.FieldsAndValues(MyCommand(2), FC, MyCommand(4))
                                If Not IsNothing(FNV) Then tmp.PersonalInfo.Fields.Add(FNV)
                            End If
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Swaps the positions of two speed tests whose GUIDs are in parts 1 and 2, and requires
    ''' Administration permission. For example, found indexes 0 and 3 exchange their entries while
    ''' all other entries stay in place.
    ''' </summary>
    Friend Sub Service_MOVE_SPEEDTEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    ' FindSpeedTestFromGUID2 returns an index, and the check below treats -1 as
                    ' not found.
                    Dim SP_ind1 As Integer = FindSpeedTestFromGUID2(MyCommand(1))
                    Dim SP_ind2 As Integer = FindSpeedTestFromGUID2(MyCommand(2))
                    If SP_ind1 > -1 And SP_ind2 > -1 Then
                        ' The first entry is held in TMP so that both slots are read before either
                        ' one is overwritten.
                        Dim TMP As Settings.SpeedTestInfo = MyParams.SpeedTest(SP_ind1)
                        MyParams.SpeedTest(SP_ind1) = MyParams.SpeedTest(SP_ind2)
                        MyParams.SpeedTest(SP_ind2) = TMP
                    End If
                    ' The update flag and the config write run even when one GUID was not found
                    ' and nothing moved.
                    Core_Base.NeedToUpdate_SpeedTests = True
                    Core_Base.WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the speed test whose GUID is in part 1 and requires Administration permission. The
    ''' log entry records the removed test's GUID, URL and Name.
    ''' </summary>
    Friend Sub Service_REMOVE_SPEEDTEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim SP As Settings.SpeedTestInfo = FindSpeedTestFromGUID(MyCommand(1))
                        If Not IsNothing(SP) Then
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.SpeedTestRemove, Core_Base.InitiatorType.Cashier, CIND.GUID, SP.GUID, 0, SP.URL, SP.Name)
                            MyParams.SpeedTest.Remove(SP)
                        End If
                        ' The flag and the config write run even when the GUID matched nothing.
                        Core_Base.NeedToUpdate_SpeedTests = True
                        Core_Base.WriteWEBConfig()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Adds a speed test parsed from the XML in part 1. When its GUID is already present, only an
    ''' edit entry is logged, using the stored item's URL and Name, and the list keeps the stored
    ''' object.
    ''' </summary>
    Friend Sub Service_ADD_SPEEDTEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim xmlSourceDocument As New System.Xml.XmlDocument
                        xmlSourceDocument.LoadXml(MyCommand(1))
                        Dim SpeedTestNow As Settings.SpeedTestInfo = SLC2.GetSpeedTestFromXML(xmlSourceDocument.FirstChild)
                        If Not IsNothing(SpeedTestNow) Then
                            Dim TMP As Settings.SpeedTestInfo = FindSpeedTestFromGUID(SpeedTestNow.GUID)
                            If IsNothing(TMP) = True Then
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.SpeedTestAdd, Core_Base.InitiatorType.Cashier, CIND.GUID, SpeedTestNow.GUID, 0, SpeedTestNow.URL, SpeedTestNow.Name)
                                MyParams.SpeedTest.Add(SpeedTestNow)
                            Else
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.SpeedTestEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, TMP.GUID, 0, TMP.URL, TMP.Name)
                            End If
                            ' This runs for both the add and edit paths, but only when the XML
                            ' yielded a speed test.
                            Core_Base.NeedToUpdate_SpeedTests = True
                            Core_Base.WriteWEBConfig()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Passes the whole command to SBG.GetSpeedTest, which builds the reply. It requires
    ''' Administration permission and at least two parts.
    ''' </summary>
    Friend Sub Service_GET_SPEEDTESTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        SBG.GetSpeedTest(ConnectedTerminal, MyCommand)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the pay bonus whose GUID is in part 1 and requires Administration permission. The
    ''' log records PaySize as a Double rounded to two decimals with midpoints away from zero, so
    ''' 7.125 is logged as 7.13.
    ''' </summary>
    Friend Sub Service_REMOVE_BONUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim tmp_payb As Integer = -1
                        tmp_payb = FindPayBonusFromGUID(MyCommand(1))
                        ' FindPayBonusFromGUID returns a list index, and any negative value means
                        ' the bonus was not found.
                        If tmp_payb > -1 Then
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.BonusRemove, Core_Base.InitiatorType.Cashier, CIND.GUID, MyParams.PayBonuses(tmp_payb).GUID, 0, Math.Round(CDbl(MyParams.PayBonuses(tmp_payb).PaySize), 2, MidpointRounding.AwayFromZero))
                            MyParams.PayBonuses.RemoveAt(tmp_payb)
                        End If
                        ' The resend flag and the config write happen even when no bonus matched.
                        Core_Base.NeedToResend_Bonuses = True
                        WriteWEBConfig()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inserts or replaces a pay bonus parsed from the XML in part 1. A known GUID has its whole
    ''' stored object replaced at the same index, so list order is kept.
    ''' </summary>
    Friend Sub Service_ADD_BONUS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim xmlSourceDocument As New System.Xml.XmlDocument
                        xmlSourceDocument.LoadXml(MyCommand(1))
                        Dim PayBonusNow As Settings.BonusInfo = SLC2.GetPayBonusFromXML(xmlSourceDocument.FirstChild)
                        If Not IsNothing(PayBonusNow) Then
                            Dim tmp_payb As Integer = -1
                            tmp_payb = FindPayBonusFromGUID(PayBonusNow.GUID)
                            If tmp_payb < 0 Then
                                ' Both the add and edit log entries record PaySize rounded to two
                                ' decimals, midpoint away from zero.
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.BonusAdd, Core_Base.InitiatorType.Cashier, CIND.GUID, PayBonusNow.GUID, 0, Math.Round(CDbl(PayBonusNow.PaySize), 2, MidpointRounding.AwayFromZero))
                                MyParams.PayBonuses.Add(PayBonusNow)
                            Else
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.BonusEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, PayBonusNow.GUID, 0, Math.Round(CDbl(PayBonusNow.PaySize), 2, MidpointRounding.AwayFromZero))
                                MyParams.PayBonuses(tmp_payb) = PayBonusNow
                            End If
                            Core_Base.NeedToResend_Bonuses = True
                            WriteWEBConfig()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a money account and requires MoneyAccounts permission. It queues a SQL delete,
    ''' detaches every user bound to the account, logs the removal, and then drops the account from
    ''' MyParams.MoneyAccounts.
    ''' </summary>
    Friend Sub Service_REMOVE_MONEY_ACCOUNT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.MoneyAccounts) = True Then
                    If MyCommand.Length > 1 Then
                        Dim M_ACC As Settings.MoneyAccountInfo = FindMoneyAccountFromGUID(MyCommand(1))
                        If Not IsNothing(M_ACC) Then
                            ' The GUID is copied once and used for the user scan and the log
                            ' entry.
                            Dim MAGUID As Long = M_ACC.GUID
                            ' The delete statement is queued through AddToSQLStack and not run
                            ' here, and the row id is the account GUID.
                            Core_Base.AddToSQLStack("DELETE FROM `money_accounts` WHERE `id` = " & M_ACC.GUID & ";")
                            ' Each user whose MoneyAccount equals the removed GUID gets 0 and has
                            ' the cashier recorded as LastMoneyAccountChanger. Users are not
                            ' removed from UsersArray.
                            For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                Dim USr As User = UsersArray(i)
                                If USr.Billing.MoneyAccount = MAGUID Then
                                    USr.Billing.LastMoneyAccountChanger = CIND.GUID
                                    USr.Billing.MoneyAccount = 0
                                End If
                            Next
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.MoneyAccountRemove, Core_Base.InitiatorType.Cashier, CIND.GUID, MAGUID, 0, M_ACC.Name)
                            MyParams.MoneyAccounts.Remove(M_ACC)
                        End If
                        ' The resend flag and the config write run even when the GUID matched
                        ' nothing.
                        Core_Base.NeedToResend_MoneyAccounts = True
                        WriteWEBConfig()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inserts or replaces a money account parsed from the XML in part 1, and requires
    ''' MoneyAccounts permission. The database update runs first, for both new and known GUIDs,
    ''' before the in-memory list is touched.
    ''' </summary>
    Friend Sub Service_ADD_MONEY_ACCOUNT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.MoneyAccounts) = True Then
                    If MyCommand.Length > 1 Then
                        Dim xmlSourceDocument As New System.Xml.XmlDocument
                        xmlSourceDocument.LoadXml(MyCommand(1))
                        Dim MoneyAccountNow As Settings.MoneyAccountInfo = SLC2.GetMoneyAccountFromXML(xmlSourceDocument.FirstChild)
                        If Not IsNothing(MoneyAccountNow) Then
                            Core_Base.UpdateMoneyAccountInDB(MoneyAccountNow)
                            Dim tmp_payb As Integer = -1
                            ' FindMoneyAccountFromGUID2 returns an index, and negative means
                            ' absent. The remove handler's FindMoneyAccountFromGUID returns the
                            ' object instead.
                            tmp_payb = FindMoneyAccountFromGUID2(MoneyAccountNow.GUID)
                            If tmp_payb < 0 Then
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.MoneyAccountAdd, Core_Base.InitiatorType.Cashier, CIND.GUID, MoneyAccountNow.GUID, 0, MoneyAccountNow.Name)
                                MyParams.MoneyAccounts.Add(MoneyAccountNow)
                            Else
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.MoneyAccountEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, MoneyAccountNow.GUID, 0, MoneyAccountNow.Name)
                                ' A known account is replaced by the new object at the same index,
                                ' and only the resend flag is raised afterwards.
                                MyParams.MoneyAccounts(tmp_payb) = MoneyAccountNow
                            End If
                            Core_Base.NeedToResend_MoneyAccounts = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Stores part 1 directly in MyParams.ManyBonuses and requires Administration permission. No
    ''' log entry, flag or config write follows.
    ''' </summary>
    Friend Sub Service_BONUSES_CONFIG(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        MyParams.ManyBonuses = MyCommand(1)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the timely-payment discount whose GUID is in part 1 and requires Administration
    ''' permission. The log records DiscountMaxSize rounded to two decimals with midpoints away from
    ''' zero.
    ''' </summary>
    Friend Sub Service_REMOVE_DISCOUNT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim TMP_DISC As Settings.TimelyPaymentDiscountInfo = FindDiscountFromGUID(MyCommand(1))
                        If Not IsNothing(TMP_DISC) Then
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.DiscountRemove, Core_Base.InitiatorType.Cashier, CIND.GUID, TMP_DISC.GUID, 0, Math.Round(CDbl(TMP_DISC.DiscountMaxSize), 2, MidpointRounding.AwayFromZero))
                            MyParams.TimelyPaymentDiscounts.Remove(TMP_DISC)
                        End If
                        ' The resend flag and the config write run even when no discount matched.
                        Core_Base.NeedToResend_Discounts = True
                        WriteWEBConfig()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A new GUID is appended. For a known GUID an edit entry is logged and the stored discount
    ''' is replaced.
    ''' </summary>
    Friend Sub Service_ADD_DISCOUNT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        ' The log entry records DiscountStepSize rounded to two decimals, while the remove handler
        ' logs DiscountMaxSize. Administration permission is required.
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim xmlSourceDocument As New System.Xml.XmlDocument
                        xmlSourceDocument.LoadXml(MyCommand(1))
                        Dim DiscountInfoNow As Settings.TimelyPaymentDiscountInfo = SLC2.GetDiscountFromXML(xmlSourceDocument.FirstChild)
                        If Not IsNothing(DiscountInfoNow) Then
                            Dim DiscLd As Settings.TimelyPaymentDiscountInfo = FindDiscountFromGUID(DiscountInfoNow.GUID)
                            If IsNothing(DiscLd) = True Then
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.DiscountAdd, Core_Base.InitiatorType.Cashier, CIND.GUID, DiscountInfoNow.GUID, 0, Math.Round(CDbl(DiscountInfoNow.DiscountStepSize), 2, MidpointRounding.AwayFromZero))
                                MyParams.TimelyPaymentDiscounts.Add(DiscountInfoNow)
                            Else
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.DiscountEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, DiscountInfoNow.GUID, 0, Math.Round(CDbl(DiscountInfoNow.DiscountStepSize), 2, MidpointRounding.AwayFromZero))
                                ' IndexOf finds the stored object's position, so the replacement
                                ' keeps the discount's place in the list.
                                MyParams.TimelyPaymentDiscounts(MyParams.TimelyPaymentDiscounts.IndexOf(DiscLd)) = DiscountInfoNow
                            End If
                            Core_Base.NeedToResend_Discounts = True

                            WriteWEBConfig()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes selling points and requires ProcessCards permission. Every part from index 1 on is
    ''' treated as a GUID, so one command can remove several points. Unknown GUIDs are skipped, and
    ''' no log entry, flag or config write follows.
    ''' </summary>
    Friend Sub Service_REMOVE_SELL_POINT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessCards) = True Then
                        For n_M_CMD As Integer = 1 To MyCommand.Length - 1
                            Dim SATH_idx As Integer = -1
                            ' The index is looked up again on each pass because RemoveAt shifts
                            ' later entries down. For example, removing index 2 moves the entry at
                            ' 3 to 2.
                            SATH_idx = FindSellingPointIndexFromGUID(MyCommand(n_M_CMD))
                            If SATH_idx > -1 Then MyParams.SellingPoints.RemoveAt(SATH_idx)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inserts or replaces a selling point parsed from the XML in part 1, and requires ProcessCards
    ''' permission. A known GUID has its stored object replaced at the same index. The command
    ''' length is checked before the cashier.
    ''' </summary>
    Friend Sub Service_ADD_SELL_POINT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessCards) = True Then
                        Dim xmlSourceDocument As New System.Xml.XmlDocument
                        xmlSourceDocument.LoadXml(MyCommand(1))
                        Dim TMP_SellPoint As Settings.SellingPointInfo = SLC2.GetSellingPointFromXML(xmlSourceDocument.FirstChild)
                        If Not IsNothing(TMP_SellPoint) Then
                            Dim SATH_idx As Integer = -1
                            SATH_idx = FindSellingPointIndexFromGUID(TMP_SellPoint.GUID)
                            If SATH_idx < 0 Then
                                MyParams.SellingPoints.Add(TMP_SellPoint)
                            Else
                                MyParams.SellingPoints(SATH_idx) = TMP_SellPoint
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
End Module
End Namespace
