' Shared helpers for the billing core, working on global state such as MyParams, UsersArray,
' PluginsList and the module's ShutingDown flag. Users are kept in MyParams.UsersGUIDs sorted by
' Autorize.ShortGUID: InitUsersForSearch builds that order, and the add and remove helpers keep
' it, but only once MyParams.Initialized is set. Database writes are plain SQL text, either handed
' to AddToSQLStack or run on a fresh SQL connection. Other helpers read or write '||'-separated
' time-span records, fill and resize arrays, edit a hotspot login file over the MyTik API, pick a
' WAN interface per connection for a user, and stop the process.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module JsonConversionExtensions
    ''' <summary>
    ''' Set to True by the first StopMikroBILL call, so the shutdown log line is written only once;
    ''' later calls still run the cleanup and exit.
    ''' </summary>
    Friend ShutingDown As Boolean = False

    ''' <summary>
    ''' Runs REG QUERY through the shell and returns the value's data, or "" when the value is not
    ''' found or anything fails. Double quotes are stripped from both arguments so each stays inside
    ''' its quoted argument. Output parsing: from the first place the value name appears, take the
    ''' rest of that line and split it on four spaces. The third field is the data, e.g. "Path
    ''' REG_SZ    C:\x" gives "C:\x". Data that itself holds four spaces comes back cut at that
    ''' point.
    ''' </summary>
    Friend Function ReadWinRegistry(RegPath As String, RegValue As String)
        Try
            Dim PostDnsCmdResult As String = Core_Unix.WinShell("REG QUERY """ & If(RegPath, "").Replace("""", "") & """ /v """ & If(RegValue, "").Replace("""", "") & """")
            ' InStr is 1-based and returns 0 when the name is absent, which skips straight to the
            ' "" result.
            Dim QPos As Integer = InStr(PostDnsCmdResult, RegValue)

            If QPos > 0 Then
                PostDnsCmdResult = Split(Mid(PostDnsCmdResult, QPos), vbNewLine)(0)
                Dim RetVal = Split(PostDnsCmdResult, "    ")
                If RetVal.Length > 2 Then
                    Return RetVal(2)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Rebuilds MyParams.UsersGUIDs as every user in UsersArray, sorted ascending by
    ''' Autorize.ShortGUID. The sort runs over small SortArr records (original index in id, key in
    ''' val_int3), which are then mapped back to the users. An empty UsersArray produces a
    ''' zero-length SortListArr and an empty list.
    ''' </summary>
    Friend Sub InitUsersForSearch()
        Try
            MyParams.UsersGUIDs.Clear()
            Dim xArr As New List(Of User)
            xArr.AddRange(UsersArray)
            Dim SortListArr(xArr.Count - 1) As SortArr

            For i = 0 To xArr.Count - 1
                SortListArr(i) = New SortArr
                SortListArr(i).id = i
                SortListArr(i).val_int3 = xArr(i).Autorize.ShortGUID
            Next
            ' Array.Sort is not stable, so users with equal ShortGUIDs may come out in any order.
            Array.Sort(SortListArr, Function(a, b) a.val_int3.CompareTo(b.val_int3))

            For i = 0 To SortListArr.Length - 1
                MyParams.UsersGUIDs.Add(xArr(SortListArr(i).id))
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a user to the sorted search list after initialisation. The insert happens only when the
    ''' lookup finds no user with that ShortGUID, so a duplicate key is never added. The user goes
    ''' in at the position the lookup leaves in CurInd, which keeps the list in order.
    ''' </summary>
    Friend Sub InitNewSearchUser(DstUsr As User)
        Try
            If MyParams.Initialized Then
                Dim CurInd As Integer = -1
                If IsNothing(FastFindUSRindexFromShortGUID(DstUsr.Autorize.ShortGUID, CurInd)) Then
                    MyParams.UsersGUIDs.Insert(CurInd, DstUsr)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a user from the search list when the lookup finds its ShortGUID. The element removed
    ''' is the one just before the index the lookup reports in CurInd.
    ''' </summary>
    Friend Sub DeInitDeletedSearchUser(DstUsr As User)
        Try
            If MyParams.Initialized Then
                Dim CurInd As Integer = -1
                If Not IsNothing(FastFindUSRindexFromShortGUID(DstUsr.Autorize.ShortGUID, CurInd)) Then
                    MyParams.UsersGUIDs.RemoveAt(CurInd - 1)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the configured web templates into system_objects as JSON: an array "WEB_Templates" of
    ''' {name, value} pairs, one per entry whose DB_ID still resolves to a template. The loop runs
    ''' from the last entry to the first, so the JSON lists them in reverse order.
    ''' </summary>
    Friend Sub UpdateWEBtemplatesInDB()
        Try
            Dim AMW As New MyJSONwriter
            AMW.StartArray("WEB_Templates")

            For i = MyParams.WEB_Templates.Count - 1 To 0 Step -1
                Dim CurItem = MyParams.WEB_Templates(i)
                Dim TheFileInfo = FindIndexCore.FindTemplateByID(CurItem.DB_ID)

                If Not IsNothing(TheFileInfo) Then
                    AMW.WriteShortObject({"name", TheFileInfo.FileName, "value", TheFileInfo.ID})
                End If
            Next

            AMW.EndObject(1)
            Dim value As String = AMW.RedadToEnd
            ' Backslashes are doubled before quotes are escaped. In the other order, the backslash
            ' added before each quote would be doubled as well. ON DUPLICATE KEY makes repeated
            ' calls overwrite the same fixed-id row instead of adding rows.
            AddToSQLStack("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710100, 'WEB_Templates',101,'" & value.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Equal when both arrays are Nothing, or when they have the same length and each pair of
    ''' elements matches by Equals. There is no handler here, so a Nothing element in a throws
    ''' NullReferenceException to the caller.
    ''' </summary>
    Friend Function AreArraysEqual(Of T)(ByVal a() As T, ByVal b() As T) As Boolean
        ' Check for nothing.
        If (a Is Nothing) AndAlso (b Is Nothing) Then
            Return True
        ElseIf (a Is Nothing) Or (b Is Nothing) Then
            Return False
        End If

        ' Check array lengths.
        If a.Length <> b.Length Then Return False

        For i As Integer = 0 To a.GetUpperBound(0)
            If Not a(i).Equals(b(i)) Then Return False
        Next i  ' If we made it this far, the arrays must match.
        Return True
    End Function

    ''' <summary>
    ''' Shuts the process down. It logs once, waits about 880 ms (16 × 55 ms) unless Fast is set,
    ''' deletes save.mb under ConfPath, waits about another 110 ms unless Fast is set, then ends the
    ''' process. The exit sits in its own Try, so a failure in the cleanup is logged and the process
    ''' still ends.
    ''' </summary>
    Friend Sub StopMikroBILL(Optional Fast As Boolean = False)
        Try
            If Not ShutingDown Then
                ShutingDown = True
                ' The log line is written only when the command line is longer than two characters
                ' and GLOBAL_NO_SAVE is False; And evaluates both sides.
                If Environment.CommandLine.Length > 2 And GLOBAL_NO_SAVE = False Then
                    WriteToLog("Shuting down MikroBILL...", False)
                End If
            End If

            If Not Fast Then
                For i = 0 To 15
                    Threading.Thread.Sleep(55)
                Next
            End If

            If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                IO.File.Delete(PreparePath(ConfPath & "\save.mb"))
            End If

            If Not Fast Then
                For i = 0 To 9
                    Threading.Thread.Sleep(11)
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Try
            ' On non-Windows hosts the current process is killed. On Windows, Environment.Exit
            ' ends it with exit code 9.
            If Not IsWin Then
                Process.GetCurrentProcess().Kill()
            Else
                Environment.Exit(9)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Scans MyParams.Payments from the last to the first, looking for a payment of one of three
    ''' receipt-capable types whose MyParams switch is on. The first one whose Params pass
    ''' CheckCashierCan ends the scan with True. When CreateFiscalize is set, a receipt is created
    ''' first, using the payment linked on the user's billing group if that GUID resolves, otherwise
    ''' the scanned payment. When CreateFiscalize is set, Usr must not be Nothing: otherwise the
    ''' exception is caught and logged and the result is False.
    ''' </summary>
    Public Function IFcanFiscalze(Optional CreateFiscalize As Boolean = False, Optional PaySize As Single = 0, Optional Usr As User = Nothing) As Boolean
        Try
            With MyParams
                For i = .Payments.Count - 1 To 0 Step -1
                    Dim CurPaymentType = .Payments(i)

                    ' A matching type whose check fails does not end the scan; earlier payments
                    ' are still tried.
                    If CurPaymentType.PaymentType = Settings.PaymentTypeID.KITonline And .UseKITonline Then
                        Dim RetVal As Boolean = CheckCashierCan(CurPaymentType.Params, "KITonlinePaymentSystems")
                        If RetVal Then
                            If CreateFiscalize Then
                                Dim DstPayment = FindIndexCore.FindPaymentByGUID(Usr.Billing.Group.LinkedKITonline)
                                If Not IsNothing(DstPayment) Then
                                    CurPaymentType = DstPayment
                                End If
                                CreateKITonlineReceipt(Usr, CurPaymentType, PaySize)
                            End If
                            Return RetVal
                        End If
                    ElseIf CurPaymentType.PaymentType = Settings.PaymentTypeID.BusinessRU And .UseBusinessRU Then
                        Dim RetVal As Boolean = CheckCashierCan(CurPaymentType.Params, "BusinessRUpaymentSystems")
                        If RetVal Then
                            If CreateFiscalize Then
                                Dim DstPayment = FindIndexCore.FindPaymentByGUID(Usr.Billing.Group.LinkedBusinessRU)
                                If Not IsNothing(DstPayment) Then
                                    CurPaymentType = DstPayment
                                End If
                                CreateBusinessRUreceipt(Usr, CurPaymentType, PaySize)
                            End If
                            Return RetVal
                        End If
                    ElseIf CurPaymentType.PaymentType = Settings.PaymentTypeID.InitPRO And .UseInitPRO Then
                        Dim RetVal As Boolean = CheckCashierCan(CurPaymentType.Params, "InitPROpaymentSystems")
                        If RetVal Then
                            If CreateFiscalize Then
                                Dim DstPayment = FindIndexCore.FindPaymentByGUID(Usr.Billing.Group.LinkedInitPRO)
                                If Not IsNothing(DstPayment) Then
                                    CurPaymentType = DstPayment
                                End If
                                CreateInitPROreceipt(Usr, CurPaymentType, PaySize)
                            End If
                            Return RetVal
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads ParamName from Obj as text, splits it on '*' and looks for the exact token "41".
    ''' "12*41*7" gives True; "141" or "4*1" give False. A missing key gives False. A Nothing
    ''' dictionary also gives False, after the exception is caught and logged.
    ''' </summary>
    Public Function CheckCashierCan(Obj As Dictionary(Of String, Object), ParamName As String) As Boolean
        Try
            If Obj.ContainsKey(ParamName) Then
                Dim DstList As New List(Of String)(Obj(ParamName).ToString.Split("*"c))
                Return DstList.IndexOf("41") > -1
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds the payment method list shown to users, in a fixed order, with the cashier entry
    ''' always first. Each built-in provider is added when its MyParams switch is on, or always when
    ''' OnlyEnabled is False. TV services follow only when ShowTV is set. Loaded pay-type plugins
    ''' come last under the same Enabled/OnlyEnabled rule. retVal is declared outside the Try, so an
    ''' error returns whatever was collected before it.
    ''' </summary>
    Friend Function GetPayPlugins(OnlyEnabled As Boolean, ShowTV As Boolean) As List(Of PluginWEBinfo)
        Dim retVal As New List(Of PluginWEBinfo)
        Try
            With MyParams
                retVal.Add(New PluginWEBinfo(Strings(825), Settings.PaymentTypeID.Cashier))
                If .EnablePayCards Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo(Strings(498), Settings.PaymentTypeID.PaymentCard))
                If .EnablePayCreditCards Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("LiqPay", Settings.PaymentTypeID.LiqPay))
                If .EnablePayWithPayeer Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Payeer", Settings.PaymentTypeID.Payeer))
                If .UseComepay Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Comepay", Settings.PaymentTypeID.Compay))
                If .UseOnpay Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Onpay", Settings.PaymentTypeID.Onpay))
                If .UseRNKB Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("РНКБ", Settings.PaymentTypeID.RNKB))
                If .UsePSB Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Промсвязьбанк", Settings.PaymentTypeID.PSB))
                If .UseAlphabank Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Альфабанк", Settings.PaymentTypeID.Alphabank))
                If .UsePayplug Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Payplug", Settings.PaymentTypeID.PayPlug))
                If .UseQiwiBox Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("QiwiBOX", Settings.PaymentTypeID.QiwiBOX))
                If .UseQiwi Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("QIWI", Settings.PaymentTypeID.OSMP_QIWI))
                If .UseOSMP Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("QIWI OSMP", Settings.PaymentTypeID.OSMP))
                If .UseYa Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Ю.Money", Settings.PaymentTypeID.YandexMoney))
                If .UseYaKassa Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Ю.Касса", Settings.PaymentTypeID.Yandex_Kassa))
                If .UseSberbank Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Сбербанк", Settings.PaymentTypeID.Sberbank))
                If .UseOSMP_SBRF Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Сбербанк OSMP", Settings.PaymentTypeID.OSMP_Sberbank))
                If .UseTinkoff Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Тинькофф", Settings.PaymentTypeID.Tinkoff))
                If .Use_ROBOKASSA Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("ROBOKASSA", Settings.PaymentTypeID.ROBOKASSA))
                If .UseProdamus Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Prodamus.ru", Settings.PaymentTypeID.Prodamus))
                If .UseKrasplat Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Oplata 24 (Krasplat)", Settings.PaymentTypeID.Krasplat))
                If .UseNonStop Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("NonStop", Settings.PaymentTypeID.NonStop))
                If .UseCitypay Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("pbkiosk.ru", Settings.PaymentTypeID.Citypay))
                If .UseCitypaySU Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("citypay.su", Settings.PaymentTypeID.CitypaySU))
                If .UseEasypaySU Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("easypay.ua", Settings.PaymentTypeID.EasypayUA))
                If .UseEasypayAM Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("easypay.am", Settings.PaymentTypeID.EasypayAM))
                If .UseMobiDRAM Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("MobiDram", Settings.PaymentTypeID.MobiDRAM))
                If .UseClick Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Click.uz", Settings.PaymentTypeID.Click))
                If .UsePayMe Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Paycom.uz", Settings.PaymentTypeID.PayMe))
                If .UseiPay Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("iPay.ua", Settings.PaymentTypeID.iPay))
                If .UseSistema Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Sistema", Settings.PaymentTypeID.Sistema))
                If .UseModulbank Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Модульбанк", Settings.PaymentTypeID.Modulbank))
                If .UseCity24 Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("city-pay.com.ua", Settings.PaymentTypeID.Easypay))
                If .UseLugaPay Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("LugaPay", Settings.PaymentTypeID.LugaPay))
                If .UsePayHUB Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Payhub.com.ua", Settings.PaymentTypeID.PayHUB))
                If .UsePrivat24 Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Privat24", Settings.PaymentTypeID.Privat24))
                If .UseClick2 Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("2click.money", Settings.PaymentTypeID.Click2))
                If .UseGlobalMoney Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("GlobalMoney", Settings.PaymentTypeID.GlobalMoney))
                If .UseTelCell Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("TelCell", Settings.PaymentTypeID.TelCell))
                If .UseKASPI Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("kaspi.kz", Settings.PaymentTypeID.Kaspi))
                If .UseGorod74 Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Gorod 74", Settings.PaymentTypeID.Gorod74))
                If .UseKassa24 Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("kassa24.kz", Settings.PaymentTypeID.Kassa24))
                If .UseVivaWallet Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("VivaWallet", Settings.PaymentTypeID.VivaWallet))
                If .UseCkassa Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("ckassa.ru", Settings.PaymentTypeID.Ckassa))
                If .UseHayPost Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("HayPost", Settings.PaymentTypeID.HayPost))
                If .UseKASService Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("КАССервис", Settings.PaymentTypeID.KASSservice))
                If .UseGosBankSU Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("gosbank.su", Settings.PaymentTypeID.GosbankSU))
                If .UsePayBerry Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("payberry.ru", Settings.PaymentTypeID.PayBerry))
                If .UseBusinessRU Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("business.su", Settings.PaymentTypeID.BusinessRU))
                If .UseInitPRO Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("initpro.ru", Settings.PaymentTypeID.InitPRO))
                If .UseEmailPayment Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Email", Settings.PaymentTypeID.Mail))
                If .UseSMSPayment Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("SMS", Settings.PaymentTypeID.SMS))


                ' Even with OnlyEnabled False, the TV entries appear only when ShowTV is set.
                If ShowTV Then
                    If .UseSmotreshka Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Смотрёшка.TV", Settings.PaymentTypeID.Smotreshka))
                    If .UseOmegaTV Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Omega.TV", Settings.PaymentTypeID.OmegaTV))
                    If .Use24hTV Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("24h.TV", Settings.PaymentTypeID.TV24h))
                    If .UseTrinityTV Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("TrinitY.TV", Settings.PaymentTypeID.TrinitY))
                    If .UseSweetTV Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Sweet.TV", Settings.PaymentTypeID.SweetTV))
                    If .UseProstoTV Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Prosto.TV", Settings.PaymentTypeID.ProstoTV))
                    If .UseMegogoTV Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Megogo", Settings.PaymentTypeID.Megogo))
                    If .UseIPTVPORTAL Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("IPTVPORTAL", Settings.PaymentTypeID.IPTVPORTAL))
                    If .UseZajzev Or OnlyEnabled = False Then retVal.Add(New PluginWEBinfo("Zajzev", Settings.PaymentTypeID.Zajzev))
                End If

            End With

            With PluginsList
                For Each CurPlugin In PluginsList
                    ' Only plugins whose PluginType is PayPlugin qualify; their own ID is used as
                    ' the payment type value.
                    If CurPlugin.PluginType = Plugin.PluginTypes.PayPlugin And (CurPlugin.Enabled Or OnlyEnabled = False) Then
                        retVal.Add(New PluginWEBinfo(CurPlugin.Name, CurPlugin.ID))
                    End If
                Next
            End With

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Opens a new SQL connection and inserts the message into workparams under the key "WAITER_"
    ''' plus WaiterID, with both parts escaped. If the connection is not established, nothing is
    ''' written and no error is logged.
    ''' </summary>
    Friend Sub SendOutCommand(WaiterID As String, MSG As String)
        Try
            Dim ActiveSQL As New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If ActiveSQL.isConnected Then
                ActiveSQL.ExecuteSQL("INSERT INTO `workparams` VALUES ('WAITER_" & EscapeString(WaiterID) & "','" & EscapeString(MSG) & "')")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' RetVal is indexed as [cashier string, command, extra args joined by "||", cashier GUID]. The
    ''' command runs only for a known cashier that holds DstPriv and when the command is not empty.
    ''' It is built as a web-admin terminal call and run by Waiter_BG.Go on its own thread, so this
    ''' method returns without waiting.
    ''' </summary>
    Friend Sub ProcessOutCommand(RetVal As Object, DstPriv As CashierPermission)
        Try
            Dim CashierString As String = RetVal(0)
            Dim CMD As String = RetVal(1)
            Dim CMDEx As String = RetVal(2)
            Dim CashierGUID As Long = RetVal(3)
            Dim CIND = FindCashierIndexFromGUID(CashierGUID)

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(DstPriv) Then
                    If CMD.Length > 0 Then
                        Dim MyCashier As New Settings.ConnectedTerminalInfo(Nothing, 0)
                        MyCashier.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.WEB_Admin
                        Dim CmdList As New List(Of String)({CashierString, CMD})
                        ' VB Split of an empty CMDEx returns one empty string, so the list then
                        ' holds three items: cashier string, command and "".
                        CmdList.AddRange(Split(CMDEx, "||"))
                        Dim Waiter As New Waiter_BG(MyCashier, CmdList.ToArray)
                        Dim T As New Threading.Thread(AddressOf Waiter.Go)
                        T.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' True for "true" or "false" in any case and with surrounding spaces, and also for any numeric
    ''' text, e.g. " 1 " or "2.5". Nothing input throws inside the Try and gives False.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Function IsBoolean(Value As String) As Boolean
        Try
            Value = Value.Trim.ToLower
            If Value = "true" Or Value = "false" Or IsNumeric(Value) Then
                Return True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Parses a '||'-separated time-span record: field 0 is an hour range "HH:mm  --  HH:mm", then
    ''' TopRx, TopTx, Correction, comment, access, a GUID flag and a day. Missing fields or a
    ''' non-numeric access field throw, which is logged, and the result is Nothing.
    ''' </summary>
    Friend Function ParseTimeSpan(Str As String) As TimeSpanInfo
        Try
            Dim TimeSpanStr() = Split(Str, "||")
            Dim StartTime As Integer = 0
            Dim EndTime As Integer = 23
            ' Access is converted without a numeric check, so bad text here makes the whole record
            ' fail.
            Dim TimeSpanAccess As Long = CLng(TimeSpanStr(5))
            ' Only the hour before ':' is kept on each side. "08:30  --  20:00" gives StartTime 8
            ' and EndTime 20. A side that is not numeric keeps its default, 0 or 23. A range with
            ' no "  --  " separator throws.
            Dim TimeSpanDays() = Split(TimeSpanStr(0), "  --  ")
            If TimeSpanStr.Length > 1 Then
                Dim TempData = Split(TimeSpanDays(0), ":")(0)
                If IsNumeric(TempData) Then StartTime = CInt(TempData)

                TempData = Split(TimeSpanDays(1), ":")(0)
                If IsNumeric(TempData) Then EndTime = CInt(Split(TimeSpanDays(1), ":")(0))
            End If

            Dim TopRx As Long = 0
            Dim TopTx As Long = 0
            Dim Correction As Single = 0
            ' Each numeric field has BadDecimalSeparator replaced by GoodDecimalSeparator before
            ' IsNumeric. Text that still fails stays 0. CLng rounds fractional rates to whole
            ' numbers.
            TimeSpanStr(1) = TimeSpanStr(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If IsNumeric(TimeSpanStr(1)) Then TopRx = CLng(TimeSpanStr(1))

            TimeSpanStr(2) = TimeSpanStr(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If IsNumeric(TimeSpanStr(2)) Then TopTx = CLng(TimeSpanStr(2))

            TimeSpanStr(3) = TimeSpanStr(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If IsNumeric(TimeSpanStr(3)) Then Correction = CSng(TimeSpanStr(3))

            Dim TimeSpanComment As String = TimeSpanStr(4)

            Dim TimeSpanGUID As Boolean = True
            ' Only numeric text is converted here: 0 gives False and any other number gives True.
            ' Any other text leaves the default True.
            If IsNumeric(TimeSpanStr(6)) Then TimeSpanGUID = CBool(TimeSpanStr(6))

            Dim TimeSpanDay As Integer = 0
            If IsNumeric(TimeSpanStr(7)) Then TimeSpanDay = CInt(TimeSpanStr(7))

            Return New TimeSpanInfo(TimeSpanAccess, StartTime, EndTime, TopRx, TopTx, Correction, TimeSpanComment, TimeSpanGUID, TimeSpanDay)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes a time span as '||'-separated text with a trailing "||". Hours are padded to two
    ''' digits with ":00" added, e.g. StartTime 8 and EndTime 14 give "08:00  --  14:00". Fields 1
    ''' to 7 are TopRx, TopTx, Correction, Comment, GUID, Access and Day, with Int dropping any
    ''' fraction of Access. Returns "" on error.
    ''' </summary>
    Friend Function CompactTimeSpan(ByVal CurTimeSpan As TimeSpanInfo) As String
        Try
            Dim StartTimeStr As String = CurTimeSpan.StartTime
            Dim EndTimeStr As String = CurTimeSpan.EndTime
            If StartTimeStr.Length = 1 Then
                StartTimeStr = "0" & StartTimeStr & ":00"
            Else
                StartTimeStr &= ":00"
            End If

            If EndTimeStr.Length = 1 Then
                EndTimeStr = "0" & EndTimeStr & ":00"
            Else
                EndTimeStr &= ":00"
            End If

            Return StartTimeStr & "  --  " & EndTimeStr & "||" & CurTimeSpan.TopRx & "||" & CurTimeSpan.TopTx & "||" & CurTimeSpan.Correction & "||" & CurTimeSpan.Comment & "||" & CurTimeSpan.GUID & "||" & Int(CurTimeSpan.Access) & "||" & CurTimeSpan.Day & "||"
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Splits a string into one-character strings, e.g. "ab" gives {"a","b"}. Nothing input is
    ''' caught and gives an empty array.
    ''' </summary>
    Public Function StringToArray(Str As String) As String()
        Try
            Dim RetVals As New List(Of String)
            For i As Integer = 0 To Str.Length - 1
                RetVals.Add(Str(i))
            Next

            Return RetVals.ToArray
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return {}
    End Function

    ''' <summary>
    ''' Joins the array with Join; a Nothing result or an exception becomes "".
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Function MyJoin(DstArrat As String(), Optional Delemiter As String = "") As String
        Try
            Dim retsTR As String = Join(DstArrat, Delemiter)
            If Not IsNothing(retsTR) Then
                Return retsTR
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the element at Ind, or "" when Ind is out of range. A Nothing array is caught and
    ''' logged and also gives "". An element that is itself Nothing is returned as is.
    ''' </summary>
    Friend Function SafeGetStringFromArray(Arr As String(), Ind As Integer)
        Try
            If Ind > -1 And Ind < Arr.Length Then
                Return Arr(Ind)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Splits Str on the three-character separator "/|\" and writes each numeric part into the same
    ''' position of Arr. Parts beyond Arr's length are ignored, and non-numeric parts leave the
    ''' existing value. With Arr {5,5,5} and "1/|\x/|\3/|\9", Arr becomes {1,5,3}.
    ''' </summary>
    Friend Sub FillIntegerArr(ByRef Arr() As Integer, Str As String)
        Try
            Dim strArr() As String = Split(Str, "/|\")
            For i As Integer = 0 To strArr.Length - 1
                If i < Arr.Length Then
                    If IsNumeric(strArr(i)) Then Arr(i) = CInt(strArr(i))
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resizes Arr to exactly len elements, which also shrinks it when len is smaller. Fill value:
    ''' new slots get the first element, or -1 when Arr was empty. Forced refills every slot from
    ''' index 1 with that first element. {4,7} with len 4 gives {4,7,4,4}; with Forced it gives
    ''' {4,4,4,4}.
    ''' </summary>
    Friend Sub ProlonqArr(ByRef Arr() As Integer, len As Integer, Optional Forced As Boolean = False)
        Try
            Dim LastItem As Integer = -1
            If Arr.Length > 0 Then LastItem = Arr(0)
            If IsNothing(LastItem) Then LastItem = ""
            Dim LastLen As Integer = Arr.Length
            ReDim Preserve Arr(len - 1)
            If Forced Then LastLen = 1
            If LastLen < len Then
                For i As Integer = LastLen To len - 1
                    Arr(i) = LastItem
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only ever grows Arr. New slots get the first element, or "" when Arr is empty or its first
    ''' element is Nothing. {"a","b"} with len 3 gives {"a","b","a"}; a smaller len leaves Arr
    ''' unchanged.
    ''' </summary>
    Friend Sub ProlonqArr(ByRef Arr() As String, len As Integer)
        Try
            Dim LastItem As String = ""
            If Arr.Length > 0 Then LastItem = Arr(0)
            If IsNothing(LastItem) Then LastItem = ""
            Dim LastLen As Integer = Arr.Length
            If LastLen < len Then
                ReDim Preserve Arr(len - 1)
                For i As Integer = LastLen To len - 1
                    Arr(i) = LastItem
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Queues a moneys row recording a fee reset. Amount: cash is 0. Description: Strings(1798)
    ''' followed by the date part of DstDate (its ToString text before the first space). Balance:
    ''' the user's balance, rounded to two places away from zero, with ',' turned into '.', so
    ''' 12.345 becomes "12.35". Other columns: action id 10, CashierGUID as the sub id, and both the
    ''' current time and DstDate as UNIX times.
    ''' </summary>
    Friend Sub WriteToDBresetFeeAction(Usr As User, DstDate As Date, CashierGUID As Long)
        Try
            Dim Q_WriteToDB As String
            Q_WriteToDB = "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES " &
            "('" & EscapeString(Usr.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & "0" & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Strings(1798)) & DstDate.ToString.Split(" "c)(0) & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',10,'" & CashierGUID & "', " & "0" & ", '" & "0" & "', '" & DateToUNIXtime(DstDate) & "', " & "0" & ");"
            AddToSQLStack(Q_WriteToDB, True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the hotspot login file FileID on the device point to MyParams.HTTP_Back. Each request
    ''' is sent under NetworkLock so its lines are not interleaved with other senders. Each reply is
    ''' read with ReadToEnd, and the method stops with a debug log if the connection dropped. Only
    ''' the first reply line is used, minus its first 13 characters.
    ''' </summary>
    Friend Sub ModifyHotSpotRediretc(MyTik As MikroTik, FileID As String, UseHotSpotRedirect As Boolean)
        Try
            MyTik.TemporaryNoWriteAPIlogs = False
            SyncLock MyTik.NetworkLock
                MyTik.Send("/file/print")
                MyTik.Send("=.proplist=contents")
                MyTik.Send("?.id=" & FileID)
                MyTik.Send("?#&", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim Res As List(Of String) = MyTik.ReadToEnd

            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            If Res.Count > 0 Then
                Dim SoucreFileNoHeader As String = Mid(Res(0), 14)
                ' A body under 50 characters is treated as empty. It is replaced by the bundled
                ' login resource plus a script with the redirect line uncommented, whatever
                ' UseHotSpotRedirect is.
                If SoucreFileNoHeader.Length < 50 Then
                    SoucreFileNoHeader = My.Resources.login
                    SoucreFileNoHeader &= NewLineConst & ("<script type=""text/javascript"">""" & vbLf & "  window.location.href=""#URL#""; // MikroBILL REDIRECT" & vbLf & "</script>").Replace("#URL#", EscapeString(MyParams.HTTP_Back))

                    SyncLock MyTik.NetworkLock
                        MyTik.Send("/file/set")
                        MyTik.Send("=numbers=" & FileID)
                        MyTik.Send("=contents=" & SoucreFileNoHeader, True)
                    End SyncLock
                    Res = MyTik.ReadToEnd
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Else
                    ' Otherwise the file is edited line by line. The last line ending with the
                    ' redirect marker (matched case-insensitively after trimming) is rewritten. If
                    ' no such line exists, one is inserted before the last "//-->" line, or
                    ' appended at the end. A "//" prefix disables the line when UseHotSpotRedirect
                    ' is False.
                    Dim TmpFileString() = SoucreFileNoHeader.Split(vbLf)
                    Dim TmpString As New List(Of String)
                    TmpString.AddRange(TmpFileString)

                    Dim EndOfListInd As Integer = -1
                    Dim CommentInd As Integer = -1
                    Dim RedirectCommand As String = If(UseHotSpotRedirect, "", "//")
                    For i = TmpString.Count - 1 To 0 Step -1
                        If TmpString(i).Trim.ToUpper.EndsWith("// MIKROBILL REDIRECT") Then
                            CommentInd = i
                            Exit For
                        End If
                    Next
                    Dim UpdFile As Boolean = False
                    If CommentInd > -1 Then
                        Dim RedirectString As String = RedirectCommand & "  window.location.href=""" & EscapeString(MyParams.HTTP_Back) & """; // MikroBILL REDIRECT"
                        If Not TmpString(CommentInd) = RedirectString Then
                            TmpString(CommentInd) = RedirectString
                            UpdFile = True
                        End If
                    Else
                        For i = TmpString.Count - 1 To 0 Step -1
                            If TmpString(i).Trim = "//-->" Then
                                EndOfListInd = i
                                Exit For
                            End If
                        Next
                        If EndOfListInd > -1 Then
                            TmpString.Insert(EndOfListInd, RedirectCommand & "  window.location.href=""" & EscapeString(MyParams.HTTP_Back) & """; // MikroBILL REDIRECT")
                            UpdFile = True
                        Else
                            TmpString.Insert(TmpString.Count, RedirectCommand & "  window.location.href=""" & EscapeString(MyParams.HTTP_Back) & """; // MikroBILL REDIRECT")
                            UpdFile = True
                        End If
                    End If
                    ' The file is written back only when a line was added or its text changed,
                    ' which avoids a needless device write.
                    If UpdFile Then
                        SyncLock MyTik.NetworkLock
                            MyTik.Send("/file/set")
                            MyTik.Send("=numbers=" & FileID)
                            MyTik.Send("=contents=" & MyJoin(TmpString.ToArray, vbLf), True)
                        End SyncLock
                        Res = MyTik.ReadToEnd
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' True from 04:00 on 31 December until 03:59 on 1 January, since the clock is shifted back
    ''' four hours for that test. Also True for all of 1 January, and 2 January too unless ShortMode
    ''' is set. And binds tighter than Or here. Example: 02:00 on 1 January shifts to 22:00 on 31
    ''' December and gives True. Today is not shifted.
    ''' </summary>
    Friend Function IsNewYearTime(Optional ShortMode As Boolean = False) As Boolean
        Try
            Dim CurTime As Date = Now.AddHours(-4)
            Return CurTime.Day = 31 And CurTime.Month = 12 Or Today.Day < If(ShortMode, 2, 3) And Today.Month = 1
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' For each connection the user is linked to and was last active on, chooses the WAN interface
    ''' the user's traffic is balanced to. Candidates are WAN, visible interfaces that are alive, or
    ''' all such interfaces when CheckAliveOnBallance is off. When a new non-empty choice is made,
    ''' address-list change actions are queued.
    ''' </summary>
    Public Sub UpdateBalanceInterface(Usr As User)
        Try
            For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                Dim CurTik As Settings.Connection = MyParams.ConnectParams(i)

                If Usr.Billing.LinkedToTik3(CurTik) Then
                    Dim LastTikActiveState As New List(Of Long)
                    LastTikActiveState.AddRange(Usr.ActiveState.LastActivityTiksGUID)

                    If LastTikActiveState.IndexOf(CurTik.GUID) > -1 Then
                        Dim AliveInterfaces As New List(Of String)
                        Dim AliveInterfacesFull As New List(Of InterfaceBallanceInfo)

                        For i2 As Integer = CurTik.InterfaceBallance.Count - 1 To 0 Step -1
                            Dim CI = CurTik.InterfaceBallance(i2)

                            If (CI.Alive Or Not CurTik.CheckAliveOnBallance) And CI.IsWAN And CI.IsVisible Then
                                AliveInterfaces.Add(CI.InterfaceName)
                                AliveInterfacesFull.Add(CI)
                            End If
                        Next
                        Dim CurrentLan As String = Usr.Billing.GetLanFromBallance(CurTik.GUID)

                        ' A stored choice that is no longer a candidate is cleared before the
                        ' steps below pick again.
                        If CurrentLan.Length > 0 Then
                            If AliveInterfaces.IndexOf(CurrentLan) < 0 Then
                                Usr.Billing.AddLanFromBallance(CurTik.GUID, "")
                            End If
                        End If

                        ' Steps run in order: user's Recomended_WAN, group OutInterface2, tariff
                        ' OutInterface2, then lowest LastBalancePriority. A step runs only while
                        ' ValueChanged is still False. A step whose interface is already current
                        ' leaves it False, so later steps still run and can replace the choice.
                        ' The last step sets ValueChanged whenever any candidate exists.
                        Dim RecomandedLan As String = Usr.Billing.Recomended_WAN

                        ' Проверяем по порядку все возможные варианты выходных интерфейсов
                        Dim ValueChanged As Boolean = False
                        If RecomandedLan.Length > 0 Then
                            If AliveInterfaces.IndexOf(RecomandedLan) > -1 Then
                                ValueChanged = CurrentLan <> RecomandedLan
                                Usr.Billing.AddLanFromBallance(CurTik.GUID, RecomandedLan)
                                CurrentLan = RecomandedLan
                            End If
                        End If
                        If Not ValueChanged Then
                            If Usr.Billing.Group.OutInterface2.Length > 0 Then
                                If AliveInterfaces.IndexOf(Usr.Billing.Group.OutInterface2) > -1 Then
                                    ValueChanged = CurrentLan <> Usr.Billing.Group.OutInterface2
                                    Usr.Billing.AddLanFromBallance(CurTik.GUID, Usr.Billing.Group.OutInterface2)
                                    CurrentLan = Usr.Billing.Group.OutInterface2
                                End If
                            End If
                        End If
                        If Not ValueChanged Then
                            If Usr.Billing.Tarif.OutInterface2.Length > 0 Then
                                If AliveInterfaces.IndexOf(Usr.Billing.Tarif.OutInterface2) > -1 Then
                                    ValueChanged = CurrentLan <> Usr.Billing.Tarif.OutInterface2
                                    Usr.Billing.AddLanFromBallance(CurTik.GUID, Usr.Billing.Tarif.OutInterface2)
                                    CurrentLan = Usr.Billing.Tarif.OutInterface2
                                End If
                            End If
                        End If
                        If Not ValueChanged Then
                            Dim MinLastBalancePriority As Single = 9999999
                            Dim MinLastBalancePriorityInd As Integer = -1
                            ' Scanning from the end with a strict '>' means ties keep the higher
                            ' list index, which is the earlier interface in
                            ' CurTik.InterfaceBallance. Priorities at or above 9999999 are never
                            ' chosen.
                            For i2 As Integer = AliveInterfaces.Count - 1 To 0 Step -1
                                If MinLastBalancePriority > AliveInterfacesFull(i2).LastBalancePriority Then
                                    MinLastBalancePriority = AliveInterfacesFull(i2).LastBalancePriority
                                    MinLastBalancePriorityInd = i2
                                End If
                            Next
                            If MinLastBalancePriorityInd > -1 Then
                                Usr.Billing.AddLanFromBallance(CurTik.GUID, AliveInterfacesFull(MinLastBalancePriorityInd).InterfaceName)
                                CurrentLan = AliveInterfacesFull(MinLastBalancePriorityInd).InterfaceName
                                ValueChanged = True
                            End If
                        End If
                        If ValueChanged And CurrentLan.Length > 0 Then
                            ' Only IP/MAC entries that have no balance id for this connection get
                            ' a delayed change. It is queued only if the connection object is
                            ' found by GUID.
                            For ii = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim ARentry = Usr.Autorize.IP_MAC(ii)
                                Dim NetInt As String = ARentry.GetLanBallanceID(CurTik.GUID)

                                If NetInt.Length = 0 Then
                                    Dim DelayAction As New DelayedAction2(Nothing, ARentry, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Change)
                                    Dim CurTikObj = FindTikIndexFromGUID3(CurTik.GUID)

                                    If Not IsNothing(CurTikObj) Then
                                        AddToActionStack(DelayAction, CurTikObj)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts a waiter GUID only if this cashier has not used it before, and records accepted
    ''' GUIDs. When the history exceeds 10000 entries, the oldest 1000 are dropped first. For
    ''' example, 10001 entries shrink to 9001, then a new GUID makes 9002. A Nothing cashier always
    ''' gives True, and an exception gives False.
    ''' </summary>
    Friend Function CheckWaiter(GUID As Long, CIND As Settings.CashierInfo) As Boolean
        Try
            If Not IsNothing(CIND) Then
                Dim CorrectGUID As Boolean = CIND.LastGuids.IndexOf(GUID) < 0
                If CIND.LastGuids.Count > 10000 Then
                    CIND.LastGuids.RemoveRange(0, 1000)
                End If
                If CorrectGUID Then
                    CIND.LastGuids.Add(GUID)
                End If
                Return CorrectGUID
            End If
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

End Module
End Namespace
