Imports System.IO
Imports MikroBILL.DialerAttr
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ApiCore
    '----------------------------------------------------------------------------
    Friend Function API_AddBonusMonthTraffic(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                ' Both traffic amounts must be numeric. The decimal separator is normalised first,
                ' so either separator is accepted by IsNumeric and CSng.
                If (Not IsNothing(USR)) And IsNumeric(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And IsNumeric(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
                    ' The amounts are added to any bonus already granted, not substituted for it.
                    USR.MonthTrafLimits.BonusMonthTrafRx += CSng(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    USR.MonthTrafLimits.BonusMonthTrafTx += CSng(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    ' These flags make the new limits and speeds get recalculated.
                    USR.Billing.NeedToReSetLimits = True
                    USR.Billing.NeedToUpdateSpeedLimits = True
                    ' The log records the new totals, not the added amounts. An existing Rx bonus
                    ' of 100 plus 50 is logged as 150.
                    WriteActionLog(InitiatorAction.ClientSetBonusTraffic, InitiatorType.Script, SE.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client, USR.MonthTrafLimits.BonusMonthTrafRx & " / " & USR.MonthTrafLimits.BonusMonthTrafTx)
                    UpdateUserInREMOTE(USR)
                End If
            Else
                Return """False"""
            End If
        End If
        Return """False"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SendSMS(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim Text As String = Params(0).Trim(" "c).Trim(""""c)
                ' Index 0 is the message text. Every further parameter is a recipient login.
                For i As Integer = 1 To Params.Length - 1
                    ' A script started by the user-removal trigger looks the login up among
                    ' removed users, because the live user no longer exists.
                    If SE.FromRemoveUserTrigger = False Then
                        Dim USR As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If IsNothing(USR) = False Then
                            ' Numbers of three characters or fewer are skipped silently. Messages
                            ' are only queued here and are not sent by this call.
                            If USR.PersonalInfo.MobileTel.Length > 3 Then MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, Text, USR, SMS_SendType.ByScript, 0, True, Now, True, -1, MyParams.SMSOnlyToMessangers, False, False))
                        End If
                    Else
                        Dim USR As User = FindRemovedUSRindex2(Params(i).Trim(" "c).Trim(""""c), -1)
                        If IsNothing(USR) = False Then
                            If USR.PersonalInfo.MobileTel.Length > 3 Then MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, Text, USR, SMS_SendType.ByScript, 0, True, Now, True, -1, MyParams.SMSOnlyToMessangers, False, False))
                        End If
                    End If
                Next
                ' The result is True once the parameters are present, even if no recipient was
                ' found or queued.
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SendMail(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim Text As String = Params(0).Trim(" "c).Trim(""""c)
                For i As Integer = 1 To Params.Length - 1
                    Dim USR As User = Nothing
                    If SE.FromRemoveUserTrigger = False Then
                        Dim UsrT As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If IsNothing(UsrT) = False Then USR = UsrT
                    Else
                        Dim UsrT As User = FindRemovedUSRindex2(Params(i).Trim(" "c).Trim(""""c), -1)
                        If IsNothing(UsrT) = False Then USR = UsrT
                    End If
                    If IsNothing(USR) = False Then
                        ' Addresses of three characters or fewer are skipped silently. Each mail
                        ' is sent directly, not queued.
                        If USR.PersonalInfo.Mail.Length > 3 Then
                            Dim Mail2 As New Mail(USR.PersonalInfo.Mail, Text, USR)
                            Mail2.Subject = MyParams.PortalName
                            Mail2.SendMail()
                        End If
                    End If
                Next
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SendMail2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                ' The first parameter is a template name, not message text. Every further
                ' parameter is a recipient login.
                Dim templeateName As String = Params(0).Trim(" "c).Trim(""""c)
                For i As Integer = 1 To Params.Length - 1
                    Dim USR As User = Nothing
                    If SE.FromRemoveUserTrigger = False Then
                        Dim UsrT As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If IsNothing(UsrT) = False Then USR = UsrT
                    Else
                        Dim UsrT As User = FindRemovedUSRindex2(Params(i).Trim(" "c).Trim(""""c), -1)
                        If IsNothing(UsrT) = False Then USR = UsrT
                    End If
                    If IsNothing(USR) = False AndAlso USR.PersonalInfo.Mail.Length > 3 Then
                        Dim Mail2 As New Mail(USR.PersonalInfo.Mail, templeateName, USR)
                        Dim templatePath As String = ""
                        Dim templateinfo As Settings.WEB_Template_Info = FindWEBTemplateByName(templeateName)
                        If IsNothing(templateinfo) = False Then
                            ' The template folder depends on how the configuration path is set up.
                            If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then
                                templatePath = PreparePath(MyParams.WEBFolder + "files\templates\for_clients\" + templateinfo.FileName)
                            Else
                                templatePath = PreparePath(ConfPath + "\templates\for_clients\" + templateinfo.FileName)
                            End If
                        End If
                        ' An empty path means the template was not found. The mail then goes out
                        ' as plain text carrying a notice instead of the template.
                        If templatePath.Length = 0 Then
                            Mail2.Text = "Template file not found!"
                        Else
                            Mail2.IsHTML = True
                            Mail2.HTML_File = templatePath
                        End If
                        Mail2.Subject = MyParams.PortalName
                        Mail2.SendMail()
                    End If
                Next
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SendMoneyFromQiwi(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                ' The amount is converted implicitly. Text that is not a number raises a
                ' conversion error here, before the user is looked up.
                Dim SummToPay As Single = Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNothing(USR) = False Then
                    ' Only phone numbers of 11 or 12 characters and positive amounts are accepted.
                    If USR.PersonalInfo.MobileTel.Length >= 11 And USR.PersonalInfo.MobileTel.Length <= 12 And SummToPay > 0 Then
                        ' The check runs in Decimal so that Single rounding noise cannot tip the
                        ' result. It must stay strictly above zero: with Money 100, MyCredit 0 and
                        ' a sum of 100 the result is 0 and the transfer is refused.
                        If Math.Round(CDec(USR.Billing.Money) + CDec(USR.Billing.MyCredit) - CDec(SummToPay), 2, MidpointRounding.AwayFromZero) > 0 Then
                            Return SendMoneyFromQiwi(USR.PersonalInfo.MobileTel, SummToPay, USR)
                        Else
                            WriteToLog("It is impossible to make a transfer from the client's account '" + USR.Autorize.Client + "' to the phone - the client has insufficient funds.")
                        End If
                    End If
                End If
                ' Refused transfers, unknown users and bad phones all return False.
                Return False
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SendMoneyFromQiwi2(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Params(0) = Params(0).Trim(" "c).Trim(""""c)
                Dim SummToPay As Single = Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                ' The same phone-length and amount rules apply when the phone is given directly.
                ' No user balance is checked on this path.
                If Params(0).Length >= 11 And Params(0).Length <= 12 And SummToPay > 0 Then
                    Return SendMoneyFromQiwi(Params(0), SummToPay, Nothing)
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
    '----------------------------------------------------------------------------
    Friend Function API_GetFeeSize(ByVal Params() As String) As Single
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim returnVal As Single = 0
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(USR) = False Then
                    Dim negativeDays As New List(Of Date)
                    Dim positiveDays As New List(Of Date)
                    ' The fee check needs copies of the day lists as List(Of Date).
                    negativeDays.AddRange(USR.Billing.DaysInLastMonthWithNegativeBallance2)
                    positiveDays.AddRange(USR.Billing.DaysInLastMonthWithPositiveBallance2)
                    Dim Fees() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(USR, negativeDays, positiveDays, False, False)
                    ' Up to two fee entries are summed, and null entries are skipped.
                    If Fees.Length > 0 Then If IsNothing(Fees(0)) = False Then returnVal += Fees(0).PaySize
                    If Fees.Length > 1 Then If IsNothing(Fees(1)) = False Then returnVal += Fees(1).PaySize
                    If USR.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or USR.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                        ' Daily tariffs report a per-day fee, so it is scaled to the current
                        ' calendar month. A daily sum of 10 in a 31-day month gives 310.
                        returnVal = returnVal * Date.DaysInMonth(Today.Year, Today.Month)
                    End If
                End If
                ' The total is negated before rounding to two places, so a fee sum of 310 is
                ' returned as -310.
                Return Math.Round(-returnVal, 2, MidpointRounding.AwayFromZero)
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetBlockMoneySize(ByVal Params() As String) As Single
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim returnVal As Single = 0
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(USR) = False Then
                    ' Blocked money is reported as the user's credit with the sign reversed,
                    ' rounded to two places.
                    returnVal = -USR.Billing.MyCredit
                End If
                Return Math.Round(returnVal, 2, MidpointRounding.AwayFromZero)
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_IsAuthorized(ByVal Params() As String) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(USR) = False Then
                    ' Returns the user's connection state, and an unknown user gives False.
                    Return USR.Billing.Connected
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
    '----------------------------------------------------------------------------
    Friend Function GetVariable(ByVal Name As String, ByVal SE As ScriptEngine) As Core_Base.VariablesInfo
        Try
            If Name.Length = 0 Then Return Nothing
            ' A name that is only a pair of quotes is an empty string literal, not a variable
            ' name.
            If Name = """""" Then Return Nothing
            Dim VarIndexInLocal As Integer = -1
            ' The ByRef argument carries the global index. A local match wins, and the global list
            ' is used only when no local index was found.
            Dim VarLocalIndex As Integer = SE.FindVariableIndex(Name, VarIndexInLocal)
            Dim VAR As Core_Base.VariablesInfo = Nothing
            If VarLocalIndex > -1 Then
                VAR = SE.Variables(VarLocalIndex)
            ElseIf VarIndexInLocal > -1 Then
                VAR = MyParams.GlobalVariables(VarIndexInLocal)
            End If
            If IsNothing(VAR) = False Then
                If (TypeOf VAR.Value Is String) Or IsNothing(VAR.Value) Then
                    ' An empty or null string value is replaced by the #NUL# marker, so callers
                    ' always get a non-empty string value. This changes the stored variable
                    ' itself.
                    If String.IsNullOrEmpty(VAR.Value) Then VAR.Value = "#NUL#"
                End If
            End If
            Return VAR
        Catch

        End Try
        ' Any exception during lookup is swallowed, and the caller gets Nothing, the same as for
        ' an unknown name.
        Return Nothing
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_RunScript(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim index As Integer = FindScriptFromName(Params(0).Trim(" "c).Trim(""""c))
                Dim name As String = "[New script]"
                If index > -1 Then
                    name = MyParams.ScriptsList(index).Name
                    Dim SES As New ScriptEngine(MyParams.ScriptsList(index).Text, MyParams.ScriptsList(index).GUID)
                    If Params.Length > 1 Then
                        Dim Args As Core_Base.VariablesInfo = GetVariable(Params(1).Trim(" "c), SE)
                        If IsNothing(Args) = False Then
                            If IsNothing(Args.Value) = False Then
                                If TypeOf Args.Value Is Array Then
                                    ' Arguments are passed to the child script only when the named
                                    ' variable holds an array. They go in as EXTARGS at index 0 of
                                    ' the new engine's variables.
                                    SES.Variables.Add(New Core_Base.VariablesInfo("EXTARGS", ""))
                                    SES.Variables(0).Value = Args.Value
                                    ' Set only when EXTARGS is supplied.
                                    SES.NoScanVariables = True
                                End If
                            End If
                        End If
                    End If
                    ' Cleared before the run, so the result below reflects only this run.
                    SES.IsEror = False
                    SES.RunScript()
                    ' The caller's ParentScript may be Nothing, and then the log shows "?".
                    If MyParams.LogScriptsStartStack = True Then WriteToLog("[dbg] Script '" + name + "' activated from script '" + If(IsNothing(SE.ParentScript) = False, SE.ParentScript.Name, "?") + "'.")
                    If SES.IsEror = False Then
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
    '----------------------------------------------------------------------------
    Friend Function API_GetClientFromTarif(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                ' The index parameter is zero-based and has only its quotes removed before the
                ' numeric check.
                Params(1) = Params(1).Trim(""""c)
                If IsNumeric(Params(1)) = False Then Return """"""
                Dim index As Integer = CInt(Params(1))
                GetVal(Params(0))
                Dim TR As Settings.TarifInfo = FindTarifIndex(Params(0), False, Nothing)
                If IsNothing(TR) = False Then
                    ' An index past the end of the tariff's user list gives a pair of quotes.
                    If TR.UsersFromTarif.Count > index Then
                        ' Results are returned wrapped in double quotes as string literals for the
                        ' script.
                        Return """" + TR.UsersFromTarif(index).Autorize.Login + """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientsFromTarif(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            Dim TR As Settings.TarifInfo = FindTarifIndex(Params(0), False, Nothing)
            If IsNothing(TR) = False Then
                Dim VAR As Core_Base.VariablesInfo = GetVariable(Params(1).Trim(" "c), SE)
                If IsNothing(VAR) = False Then
                    If IsNothing(VAR.Value) = False Then
                        Dim VARB_L As New List(Of String)
                        For Each USR As User In TR.UsersFromTarif
                            VARB_L.Add(USR.Autorize.Login)
                        Next
                        ' The target variable's value is replaced by an array of logins, even when
                        ' the tariff has no users.
                        VAR.Value = VARB_L.ToArray
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientFromGroup(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                If IsNumeric(Params(1).Trim(""""c)) = False Then Return """"""
                Dim index As Integer = CInt(Params(1).Trim(""""c))
                Dim ci As Integer = 0
                Params(0) = Params(0).Trim(" "c).Trim(""""c).ToUpper
                Dim G As Settings.GroupInfo = FindGroupIndex(Params(0))
                If IsNothing(G) = False Then
                    ' An index past the end of the group's user list gives a pair of quotes.
                    If G.UsersFromGroup.Count > index Then
                        Return """" + G.UsersFromGroup(index).Autorize.Login + """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientsFromGroup(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))
            Dim G As Settings.GroupInfo = FindGroupIndex(Params(0))
            If IsNothing(G) = False Then
                Dim VAR As Core_Base.VariablesInfo = GetVariable(Params(1).Trim(" "c), SE)
                If IsNothing(VAR) = False Then
                    If IsNothing(VAR.Value) = False Then
                        ' Only a variable that already holds an array is filled with the logins.
                        If TypeOf VAR.Value Is Array Then
                            Dim VARB_L As New List(Of String)
                            For Each USR As User In G.UsersFromGroup
                                VARB_L.Add(USR.Autorize.Login)
                            Next
                            VAR.Value = VARB_L.ToArray
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClients(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 1 Then Return ""
            GetVal(Params(0))
            Dim VAR As Core_Base.VariablesInfo = GetVariable(Params(0).Trim(" "c), SE)
            If IsNothing(VAR) = False Then
                If IsNothing(VAR.Value) = False Then
                    ' Only a variable that already holds an array receives the list of all logins.
                    If TypeOf VAR.Value Is Array Then
                        Dim VARB_L As New List(Of String)
                        For Each USR As User In UsersArray
                            VARB_L.Add(USR.Autorize.Login)
                        Next
                        VAR.Value = VARB_L.ToArray
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientIndexFromTarif(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                If IsNumeric(Params(1)) = False Then Return """"""
                Dim TrIndex As Integer = CInt(Params(1).Trim(""""c))
                Dim ci As Integer = 0
                Params(0) = Params(0).Trim(" "c).Trim(""""c).ToUpper
                Dim UsersTmp As New List(Of User)
                ' The user list is copied under the lock so the scan below runs without holding
                ' it.
                SyncLock UsersArray
                    UsersTmp.AddRange(UsersArray)
                End SyncLock
                For i As Integer = 0 To UsersTmp.Count - 1
                    Dim U As User = UsersTmp.Item(i)
                    ' The tariff name was upper-cased above to match NameUP.
                    If U.Billing.Tarif.NameUP = Params(0) Then
                        If ci = TrIndex Then
                            ' Returns the position in the whole user list of the TrIndex-th user
                            ' on this tariff, counting from zero. If the tariff's users sit at
                            ' positions 2, 5 and 9, TrIndex 1 returns "5".
                            Return """" + i.ToString + """"
                        Else
                            ci += 1
                        End If
                    End If
                Next
                UsersTmp.Clear()
                UsersTmp = Nothing
            End If
        End If
        ' Not found or too few users on the tariff gives a pair of quotes.
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClient(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Return """" + UsersArray(CInt(Params(0).Trim(" "c).Trim(""""c))).Autorize.Login + """"
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientName(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(USR) = False Then
                        Return """" + USR.Autorize.Client + """"
                    End If
                Else
                    Dim USR As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(USR) = False Then
                        Return """" + USR.Autorize.Client + """"
                    End If
                End If
            End If
        End If
        ' A user who is not found, or missing parameters, give a pair of quotes.
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SetClientName(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(USR) = False Then
                    Dim LoginUSR As User = FindUSRindex(Params(0).Trim(" "c).Trim(""""c), False, -1, False)
                    ' The name is changed and logged only when this lookup finds nothing.
                    If IsNothing(LoginUSR) Then
                        USR.Autorize.Client = Params(1).Trim(" "c).Trim(""""c)
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client)
                        UpdateUserInREMOTE(USR)
                    End If
                    ' True is returned whenever the user exists, whether or not the name was
                    ' changed.
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_SetClientLogin(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(USR) = False Then
                    Dim LoginUSR As User = FindUSRindex2(Params(1).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    ' The new login must not already belong to any user, or nothing is changed.
                    If IsNothing(LoginUSR) Then
                        If Params(1).Length > 4 Then
                            USR.Autorize.Login = Params(1).Trim(" "c).Trim(""""c)
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client)
                            UpdateUserInREMOTE(USR)
                        End If
                    End If
                    ' True is returned whenever the source user exists, whether or not the login
                    ' was changed.
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientFromPhone(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim USR As User = FindUSRindexFromTel(Params(0).Trim(" "c).Trim(""""c))
                If IsNothing(USR) = False Then
                    Return """" + USR.Autorize.Login + """"
                Else
                    Return """"""
                End If
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientFromPhone2(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim USRIndex As Integer = FindUSRindexFromTel2(Params(0).Trim(" "c).Trim(""""c))
                ' -1 means no user has this phone. Any other value is a position in the user list.
                If USRIndex > -1 Then
                    Return """" + UsersArray(USRIndex).Autorize.Login + """"
                Else
                    Return """"""
                End If
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientFromMail(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim USR As User = FindUsrIndexFromTelOrEmail(Params(0).Trim(" "c).Trim(""""c))
                If IsNothing(USR) = False Then
                    Return """" + USR.Autorize.Login + """"
                Else
                    Return """"""
                End If
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_GetClientFromICQ(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim USRIndex As Integer = FindUSRindexFromICQ(Params(0).Trim(" "c).Trim(""""c))
                ' -1 means no user has this identifier.
                If USRIndex > -1 Then
                    Return """" + UsersArray(USRIndex).Autorize.Login + """"
                Else
                    Return """"""
                End If
            End If
        End If
        Return """"""
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_ResetCallerID(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim USR As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(USR) = False Then
                    Dim CID As String = Params(1).Trim(" "c).Trim(""""c)
                    ' Caller IDs shorter than six characters are ignored.
                    If CID.Length >= 6 Then
                        Dim UBound As Integer = USR.Autorize.IP_MAC.Count - 1
                        ' The scan runs from the last entry back, so the last matching entry is
                        ' the one that gets logged.
                        For i As Integer = UBound To 0 Step -1
                            Dim MAC As Settings.IP_MAC_Info = USR.Autorize.IP_MAC.Item(i)
                            If MAC.IP = CID Then
                                WriteActionLog(InitiatorAction.ClientResetCallerID, InitiatorType.Script, SE.GUID, USR.Autorize.ShortGUID, MAC.GUID, USR.Autorize.Client)
                                UpdateUserInREMOTE(USR)
                                Return True
                            End If
                        Next
                    End If
                End If
            End If
        End If
        Return False
    End Function
    '----------------------------------------------------------------------------
    Friend Function API_ResetTraffic(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                ' Every parameter is a login, and unknown logins are skipped.
                For i As Integer = 0 To Params.Length - 1
                    Dim USR As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(USR) = False Then
                        ResetUserTraffic(USR, ResetTrafficInfo.AllTraffic, InitiatorType.Script, SE.GUID)
                    End If
                Next
            End If
            ' True is returned even when the list is empty or no user was found.
            Return True
        Else
            Return False
        End If
    End Function
    '----------------------------------------------------------------------------
End Module
End Namespace
