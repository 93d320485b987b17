Imports System.IO
Imports System.Text
Imports System.Threading

' Functions of the windows and of the billing: personal fees, pools, telnet and card lists,
' waiting for background reads and small conversions.
Partial Module Core
    ''' <summary>
    ''' Returns {day cost, port charge}, each passed through TrimDigit(…, 2). After a caught error
    ''' it returns whatever was computed so far.
    ''' </summary>
    Function GetPersonalFeeSize(ByVal USR As User, _
                                Optional ByVal OtherTarif As Settings.TarifInfo = Nothing, _
                                Optional ByVal PaymentDate As Date = #12:00:00 AM#, _
                                Optional ByVal GetCostForOneDay As Boolean = False) As Decimal()
        Dim DayCost As Decimal = 0
        Dim Port As Decimal = 0
        If IsNothing(PaymentDate) Then
            PaymentDate = Date.Today
        ElseIf PaymentDate = Nothing Then
            PaymentDate = Date.Today
        End If
        Try
            ' A negative algorithm means no personal fee. It returns zeros without logging.
            If USR.Billing.PersonalFeeAlgoritm < 0 Then Return {0, 0}

            Dim MyTarif As Settings.TarifInfo = If(IsNothing(OtherTarif), USR.Billing.Tarif, OtherTarif)
            Select Case USR.Billing.PersonalFeeAlgoritm
                Case 0
                    ' Scheme 0 alone takes the month length from PaymentDate rather than from
                    ' today.
                    Dim DaysInCurrentMonth As Integer = DateTime.DaysInMonth(PaymentDate.Year, PaymentDate.Month)
                    Select Case MyTarif.DayOrMonthCost
                        Case TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                            DayCost = Decimal.Divide(MyTarif.DayCost, DaysInCurrentMonth)
                            Port = Decimal.Divide(MyTarif.PortPay, DaysInCurrentMonth)
                        Case TarifInfo.TariffPaymentType.Everyday
                            DayCost = MyTarif.DayCost
                            Port = MyTarif.PortPay
                        Case Else
                            ' For other payment types the full amount is used unless a single
                            ' day's cost is requested.
                            Dim DevideByDaysAtMonth As Integer = If(GetCostForOneDay, DaysInCurrentMonth, 1)
                            DayCost = Decimal.Divide(MyTarif.DayCost, DevideByDaysAtMonth)
                            Port = Decimal.Divide(MyTarif.PortPay, DevideByDaysAtMonth)
                    End Select
                Case 1 'Персональный: Тариф = [Тариф], Себестоимость = [Тариф], Стоимость = [Тариф] Х БФ /100
                    ' Today is midnight, so a non-PreFee tariff steps back one minute into
                    ' yesterday and takes the month length from there. On 1 March that month is
                    ' February, so a 3000 monthly cost becomes 3000 / 28 ≈ 107.14 a day in 2023.
                    ' Schemes 1 to 3 ignore PaymentDate.
                    Dim DayDate As Date = If(MyTarif.PayTime = Settings.PayTimeInfo.PreFee, Date.Today.AddMinutes(1), Date.Today.AddMinutes(-1))
                    Dim DaysInCurrentMonth As Integer = DateTime.DaysInMonth(DayDate.Year, DayDate.Month)
                    Select Case MyTarif.DayOrMonthCost
                        Case TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                            ' Scheme 1 scales by PersonalFee percent: 3000 over 30 days at 80
                            ' gives 80 a day. The port charge is scaled only in this branch.
                            DayCost = Decimal.Multiply(Decimal.Divide(MyTarif.DayCost, DaysInCurrentMonth), Decimal.Divide(USR.Billing.PersonalFee, 100))
                            Port = Decimal.Multiply(Decimal.Divide(MyTarif.PortPay, DaysInCurrentMonth), Decimal.Divide(USR.Billing.PersonalFee, 100))
                        Case TarifInfo.TariffPaymentType.Everyday
                            DayCost = Decimal.Multiply(MyTarif.DayCost, Decimal.Divide(USR.Billing.PersonalFee, 100))
                            Port = MyTarif.PortPay
                        Case Else
                            Dim DevideByDaysAtMonth As Integer = If(GetCostForOneDay, DaysInCurrentMonth, 1)
                            DayCost = Decimal.Divide(Decimal.Multiply(MyTarif.DayCost, Decimal.Divide(USR.Billing.PersonalFee, 100)), DevideByDaysAtMonth)
                            Port = Decimal.Divide(MyTarif.PortPay, DevideByDaysAtMonth)
                    End Select
                Case 2
                    Dim DayDate As Date = If(MyTarif.PayTime = Settings.PayTimeInfo.PreFee, Date.Today.AddMinutes(1), Date.Today.AddMinutes(-1))
                    Dim DaysInCurrentMonth As Integer = DateTime.DaysInMonth(DayDate.Year, DayDate.Month)
                    Select Case MyTarif.DayOrMonthCost
                        Case TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                            ' Scheme 2 replaces the tariff cost with PersonalFee. The port charge
                            ' still comes from the tariff.
                            DayCost = Decimal.Divide(USR.Billing.PersonalFee, DaysInCurrentMonth)
                            Port = Decimal.Divide(MyTarif.PortPay, DaysInCurrentMonth)
                        Case TarifInfo.TariffPaymentType.Everyday
                            DayCost = USR.Billing.PersonalFee
                            Port = MyTarif.PortPay
                        Case Else
                            Dim DevideByDaysAtMonth As Integer = If(GetCostForOneDay, DaysInCurrentMonth, 1)
                            DayCost = Decimal.Divide(USR.Billing.PersonalFee, DevideByDaysAtMonth)
                            Port = Decimal.Divide(MyTarif.PortPay, DevideByDaysAtMonth)
                    End Select
                ' Scheme 3 treats PersonalFee as a discount. A discount larger than the cost is
                ' taken from the port charge. Example: cost 100, fee 150, port 30 gives -50, then
                ' port -20, clamped to 0.
                Case 3 'Персональный: Тариф = [Тариф], Себестоимость = [Тариф], Стоимость = [Тариф] - БФ
                    Dim DayDate As Date = If(MyTarif.PayTime = Settings.PayTimeInfo.PreFee, Date.Today.AddMinutes(1), Date.Today.AddMinutes(-1))
                    Dim DaysInCurrentMonth As Integer = DateTime.DaysInMonth(DayDate.Year, DayDate.Month)
                    Select Case MyTarif.DayOrMonthCost
                        Case TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                            DayCost = Decimal.Subtract(Decimal.Divide(MyTarif.DayCost, DaysInCurrentMonth), Decimal.Divide(USR.Billing.PersonalFee, DaysInCurrentMonth))
                            If DayCost < 0 Then
                                Port = Decimal.Add(Decimal.Divide(MyTarif.PortPay, DaysInCurrentMonth), DayCost) 'За месяц берем больше за порт
                                DayCost = 0
                                If Port < 0 Then Port = 0
                            End If
                        Case TarifInfo.TariffPaymentType.Everyday
                            DayCost = Decimal.Subtract(MyTarif.DayCost, USR.Billing.PersonalFee)
                            If DayCost < 0 Then
                                Port = Decimal.Add(MyTarif.PortPay, DayCost) 'За месяц берем больше за порт
                                DayCost = 0
                                If Port < 0 Then Port = 0
                            End If
                        Case Else
                            Dim DevideByDaysAtMonth As Integer = If(GetCostForOneDay, DaysInCurrentMonth, 1)
                            DayCost = Decimal.Subtract(Decimal.Divide(MyTarif.DayCost, DevideByDaysAtMonth), Decimal.Divide(USR.Billing.PersonalFee, DevideByDaysAtMonth))
                            If DayCost < 0 Then
                                Port = Decimal.Add(Decimal.Divide(MyTarif.PortPay, DevideByDaysAtMonth), DayCost) 'За месяц берем больше за порт
                                DayCost = 0
                                If Port < 0 Then Port = 0
                            End If
                    End Select
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return {TrimDigit(DayCost, 2), TrimDigit(Port, 2)}
    End Function



    Friend Sub FillTelnetConnections(TelnetConnectionsList As ComboBox, ConnectionName As String)
        Try
            TelnetConnectionsList.Items.Clear()
            TelnetConnectionsList.Items.Add("")
            ' There are two fixed entries, so connection n is item n+2.
            TelnetConnectionsList.Items.Add(Strings(1128))
            For i = 0 To MyParams.MyTelnetConnections.Count - 1
                Dim CurLanIP = MyParams.MyTelnetConnections(i)
                TelnetConnectionsList.Items.Add(CurLanIP.IP & ":" & CurLanIP.Port)
            Next
            TelnetConnectionsList.Text = ConnectionName
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Friend Sub SetPool(IP As String, Status As Boolean, PoolGUID As Long)
        Try
            If IP.Length < 7 Then Exit Sub

            Dim ThisINT As Integer = ConvertIPtoINT(IP)
            Dim Indx As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(PoolGUID)
            If IsNothing(Indx) = False Then
                For a As Integer = Indx.EndPos - 1 To Indx.StartPos Step -1
                    If DHCP_POOL(a).IP_INT = ThisINT Then
                        DHCP_POOL(a).Status = Status

                        Exit Sub
                    End If
                Next
            End If


        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
    End Sub





    ''' <summary>
    ''' Fills Series with the distinct values of column ColID, largest first, and selects the first.
    ''' For example, 3, 1, 3 gives 3, 1 with 3 selected.
    ''' </summary>
    Friend Sub FillCardSeries(ByVal Series As ComboBox, ByVal Ret As List(Of Object()), Optional ByVal ColID As Byte = 2)
        Try
            Dim CardS As New List(Of Integer)
            If Not IsNothing(Ret) Then
                For i As Integer = 0 To Ret.Count - 1
                    If CardS.IndexOf(Ret(i)(ColID)) < 0 Then
                        CardS.Add(Ret(i)(ColID))
                    End If
                Next
            End If
            CardS.Sort()
            Series.Items.Clear()
            For i As Integer = CardS.Count - 1 To 0 Step -1
                Series.Items.Add(CardS(i))
            Next
            ' A lone 0 on empty input keeps SelectedIndex = 0 valid.
            If Series.Items.Count = 0 Then
                Series.Items.Add(0)
            End If
            Series.SelectedIndex = 0
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False)
        End Try
    End Sub










    Friend Sub ResetDynamicMAC(Usr As User)
        Try
            Usr.Billing.FixedMAC = True
            Usr.Billing.DropDynamicMAC = True
            Usr.Billing.DropDynamicARP = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub ResetStaticMAC(Usr As User)
        Try
            ' Only flags are set here. This reset clears FixedMAC, while ResetDynamicMAC sets it.
            Usr.Billing.DropStaticMAC = True
            Usr.Billing.DropStaticARP = True
            Usr.Billing.FixedMAC = False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub







    Friend Sub FillUserManagerOwners(ByVal Owners As ComboBox)
        Try
            Owners.Items.Clear()
            SyncLock MyParams.UserManagerCustomers
                For Each s As String In MyParams.UserManagerCustomers
                    Owners.Items.Add(s)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    Friend Function GetProtocolFromIND(Protocol As Integer) As String
        Select Case Protocol
            Case 1 : Return "ICMP"
            Case 2 : Return "IGMP"
            Case 6 : Return "TCP"
            Case 17 : Return "UDP"
        End Select

        ' Only these four are known. Anything else returns the text "0".
        Return 0

    End Function






    ''' <summary>
    ''' Returns only the first result set. It returns Nothing when that set is empty, when the form
    ''' is closing, or on an exception. StatOut is late-bound, needs a Text property, and gets one
    ''' dot per second of waiting.
    ''' </summary>
    Friend Function WaitBGsql(SQL_BGwrk As SQL_BG, Yell As Boolean, BackLink As Object, StatOut As Object) As List(Of Object())
        Dim BackVar As List(Of Object()) = Nothing
        Try
            SQL_BGwrk.Yell = Yell
            Dim SQLbgthrd As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL)
            SQLbgthrd.Start()

            Dim StatLastTime As DateTime = Now

            If Not IsNothing(StatOut) Then StatOut.Text = Strings(206) & " "

            Do
                Threading.Thread.Sleep(3)

                If Not IsNothing(StatOut) Then
                    If (Now - StatLastTime).TotalSeconds > 1 Then
                        StatOut.Text &= "."
                        StatLastTime = Now
                    End If
                End If
                If BackLink.NowClosing Then Return Nothing
                Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone

            If Not IsNothing(SQL_BGwrk.ReadedData) Then
                If SQL_BGwrk.ReadedData.Count > 0 Then
                    BackVar = SQL_BGwrk.ReadedData(0)
                End If
            End If

            If SQL_BGwrk.SQLobj.SQL_Status.Length > 5 Then
                If Not IsNothing(StatOut) Then If Not IsNothing(StatOut) Then StatOut = SQL_BGwrk.SQLobj.SQL_Status
            End If
            SQL_BGwrk = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return BackVar
    End Function



    ''' <summary>
    ''' Widens the column BackDiv places from the end so all columns fill the list width, keeping 24
    ''' pixels spare. Example: width 600 with the other columns totalling 400 gives 176 minus
    ''' MinusSize.
    ''' </summary>
    Friend Sub LastRowFullSize(ByVal MyListView As ListView, Optional BackDiv As Integer = 0, Optional ByVal MinusSize As Integer = 0)
        Try
            Dim AllColumnsWidth As Integer = 0
            Dim MyIndex As Integer = MyListView.Columns.Count - BackDiv - 1
            Dim width As Integer
            Dim LastIndex As Integer
            For c As Integer = 0 To MyListView.Columns.Count - 1
                Dim MyStr As String = MyListView.Columns(c).Text
                If c <> MyIndex Then
                    AllColumnsWidth += MyListView.Columns(c).Width
                End If
            Next
            width = MyListView.Width - AllColumnsWidth - 24
            LastIndex = MyListView.Columns.Count - 1 - BackDiv
            ' A BackDiv outside the column range leaves every width unchanged.
            If LastIndex > -1 And LastIndex < MyListView.Columns.Count Then
                ' The 70-pixel floor is checked before MinusSize is subtracted, so the final width
                ' can fall below 70.
                If width >= 70 Then
                    MyListView.Columns(LastIndex).Width = width - MinusSize
                Else
                    MyListView.Columns(LastIndex).Width = 70
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub



    ''' <summary>
    ''' Reads HKLM NDP keys and returns True if any v4 "Full" subkey has a Version whose digits,
    ''' with dots removed, start at 470 or higher. For example, "4.7.03190" gives 470 and
    ''' "4.6.01590" gives 460. Key names are matched case-insensitively.
    ''' </summary>
    Friend Function DetectNetFramework()
        Try
            Dim NDP47find = False
            Using ndpKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")
                For Each versionKeyName In ndpKey.GetSubKeyNames()
                    If versionKeyName.StartsWith("v") Then
                        If versionKeyName.ToUpper.Contains("V4") Then
                            For Each subdir As String In My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & versionKeyName & "\").GetSubKeyNames()
                                If subdir.ToUpper = "FULL" Then
                                    For Each subdir2 As String In My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & versionKeyName & "\" & subdir & "\").GetSubKeyNames()
                                        For Each curval As String In My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & versionKeyName & "\" & subdir & "\" & subdir2 & "\").GetValueNames
                                            If curval.ToUpper = "VERSION" Then
                                                Dim registryKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & versionKeyName & "\" & subdir & "\" & subdir2)
                                                Dim curvalverl = CStr(registryKey.GetValue(curval))
                                                Dim RER = Mid(curvalverl.Replace(".", ""), 1, 3)
                                                If IsNumeric(RER) Then
                                                    If CInt(RER) >= 470 Then NDP47find = True
                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                        End If
                    End If
                Next
            End Using
            Return NDP47find
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return True
    End Function

    Friend Function GenerateBASE64(SourceText As String) As String
        ' Characters outside windows-1252 cannot be encoded and become '?' before the Base64 step.
        Dim Win1252 = Encoding.GetEncoding("windows-1252")
        Dim ByteStr = Win1252.GetBytes(SourceText)
        Return System.Convert.ToBase64String(ByteStr)
    End Function

    Friend Function BASE64ToUTF8String(SourceText As String) As String
        Dim encodeBytes() As Byte = Convert.FromBase64String(SourceText)
        Return Encoding.UTF8.GetString(encodeBytes)
    End Function


    Public Sub InsertPictureToRich(MsgRich As RichTextBox)
        Try
            Dim FileD As New OpenFileDialog
            FileD.Multiselect = False
            FileD.FileName = ""
            FileD.Title = Strings(189)
            FileD.Filter = Strings(190)

            If FileD.ShowDialog = DialogResult.OK Then
                Dim FileP As String = FileD.FileName

                Dim bmp As New Bitmap(FileP)
                ' The image is pasted through the clipboard, so the previous clipboard content is
                ' saved here and put back after the paste.
                Dim old As Object = Clipboard.GetDataObject
                Clipboard.SetDataObject(bmp)
                Dim fmt As DataFormats.Format = DataFormats.GetFormat(DataFormats.Bitmap)
                MsgRich.Paste(fmt)
                Clipboard.SetDataObject(old)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' PaySize is always reset to 0 first, so post-fee and one-time services return 0. PartFee is
    ''' only ever set to True, so the caller must start it at False.
    ''' </summary>
    Public Sub GetServicePayOnEnableSumm(SVC As Settings.CustomServiceInfo, Usr As User, ByRef PaySize As Decimal, ByRef PartFee As Boolean)
        Try
            PaySize = 0
            If SVC.PayTime = Settings.PayTimeInfo.PreFee And Not SVC.IsOnetimeService Then
                PaySize = SVC.PaySize
                If SVC.PartFee Then
                    If SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime And SVC.OnetimePaymentType = Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays And Not SVC.IsOnetimeService Then
                        ' The share is taken against the length of the current month. If
                        ' ServiceFeeDate equals today, the full PaySize is kept.
                        Dim DaysInMoth = Date.DaysInMonth(Today.Year, Today.Month)
                        If SVC.ServiceFeeDate > Today.Day Then
                            ' For example, with fee day 20, today the 5th, a 30-day month and
                            ' PaySize 300: d = 15, m = 0.5, and the charge is 150.00.
                            Dim d = SVC.ServiceFeeDate - Today.Day
                            Dim m = New Decimal(d / DaysInMoth)
                            PaySize = Math.Round(PaySize * m, 2, MidpointRounding.AwayFromZero)
                            PartFee = True
                        ElseIf SVC.ServiceFeeDate < Today.Day Then
                            ' Going forward one month and back to the fee day gives the next fee
                            ' date. For example, with today June 25 and fee day 10, that is July
                            ' 10: 15 days, 15/30 = 0.5. AddMonths clamps to the last day of a
                            ' shorter month.
                            Dim NextFeeDate = Today.AddMonths(1)
                            Dim d = NextFeeDate.Day - SVC.ServiceFeeDate
                            d = (NextFeeDate.AddDays(-d) - Today).TotalDays
                            Dim m = New Decimal(d / DaysInMoth)
                            PaySize = Math.Round(PaySize * m, 2, MidpointRounding.AwayFromZero)
                            PartFee = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Friend Function IsHost(ByVal HostName As String) As Boolean
        Return Not InputCore.CheckEtalon2(HostName, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, ".", " ", "/", "-"})
    End Function



    Friend Sub FillScriptsLists(ScriptsLists As ComboBox, ScriptName As String, Optional FirstNullTarif As Boolean = False)
        Try
            ScriptsLists.Items.Clear()
            If FirstNullTarif Then ScriptsLists.Items.Add("")
            For i = 0 To MyParams.ScriptsList.Count - 1
                ScriptsLists.Items.Add(MyParams.ScriptsList(i).Name)
            Next
            ScriptsLists.Text = ScriptName
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Friend Function WaitBGsqlFlow2(ByVal SQL_BGwrk As SQL_BG_FLOW, ByVal Yell As Boolean, ByVal BackLink As Object, ByVal StatOut As Object) As List(Of FlowStruct2)
        Try
            Dim ReadSQLthr As New Threading.Thread(AddressOf SQL_BGwrk.ReadSQL2)
            ReadSQLthr.Start()
            Dim lstLapsTime As DateTime = Now
            ' Unlike WaitBGsql_UnknownMoney, StatOut is used here without a Nothing check, so it
            ' must be supplied.
            StatOut.Text = Strings(206) 'дожидаемся фоновой загрузки)
            Do
                Call Threading.Thread.Sleep(3)
                Dim l As Integer = 0
                If (Now - lstLapsTime).TotalSeconds > 1 Then
                    StatOut.Text &= "."
                    If l > 100 Then
                        StatOut.Text = Strings(206) 'т.к. финальная инфа обновляется при сохранении изменеий в фоне, после целого прохода чтения строк SQL
                        l = 0
                    End If
                    lstLapsTime = Now
                    l += 1
                End If
                If BackLink.NowClosing Then Return Nothing
                System.Windows.Forms.Application.DoEvents()
            Loop Until SQL_BGwrk.ReadDone
            Return SQL_BGwrk.ReadedData2
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the user to confirm; True for Yes.
    ''' </summary>
    Friend Function GetYesOrNo(Optional Msg As String = "", Optional Caption As String = "") As Boolean
        Return MsgBox(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Caption) = MsgBoxResult.Yes
    End Function

End Module
