Imports System.Text
Imports System.IO
Imports ZedGraph

' The console's Core functions that the server program (003_ZentaLia) links too.
Partial Module Core
    ''' <summary>
    ''' The unidentified payments, newest first, in the columns ReadUnknownMoneyQuery reads.
    ''' </summary>
    Friend Const UnknownPaymentsSQL As String = "SELECT `id`, `moneytime`, `cash`, `pay_type`, `comment` FROM `unknown_payments` ORDER BY `id` DESC;"

    ''' <summary>
    ''' Gives a file dialog's form to the message-table entries the programs give a dialog as
    ''' its Filter: the table's texts are placeholders, and a dialog takes a filter only as
    ''' "description|pattern", so each of these entries gets "|" and its dialog's file pattern.
    ''' </summary>
    Friend Sub AddDialogFilters(Table As List(Of String))
        Dim Patterns As New Dictionary(Of Integer, String) From {
            {185, "*.txt"}, {190, "*.bmp;*.png;*.jpg;*.jpeg;*.gif"}, {573, "*.*"}, {653, "*.xml"},
            {698, "*.xls;*.xlsx"}, {957, "*.pem"}, {1061, "*.*"}}
        For Each F In Patterns
            If F.Key < Table.Count Then Table(F.Key) &= "|" & F.Value
        Next
    End Sub

#Region "Size of a client's personal fee and of a service's charge when it is switched on"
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
#End Region

#Region "Lists of telnet connections, scripts, UserManager owners and card series"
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
#End Region

#Region "Marking an address of a DHCP pool, and the name of a protocol number"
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
#End Region

#Region "Resetting a client's static or dynamic MAC, and telling a host name from an address"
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

    Friend Sub ResetDynamicMAC(Usr As User)
        Try
            Usr.Billing.FixedMAC = True
            Usr.Billing.DropDynamicMAC = True
            Usr.Billing.DropDynamicARP = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Function IsHost(ByVal HostName As String) As Boolean
        Return Not InputCore.CheckEtalon2(HostName, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, ".", " ", "/", "-"})
    End Function
#End Region

#Region "Waiting for a background SQL read and taking its first result set"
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
#End Region

#Region "Widening a list's last column, and pasting a picture into a rich text box"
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
#End Region

#Region "The installed .NET Framework check, and decoding base64 into UTF-8 text"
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

    Friend Function BASE64ToUTF8String(SourceText As String) As String
        Dim encodeBytes() As Byte = Convert.FromBase64String(SourceText)
        Return Encoding.UTF8.GetString(encodeBytes)
    End Function
#End Region

#Region "Texts and bytes: one byte per character and back, and the hex text of a hash"
    Friend Function GetStringFromByteArray(ByVal buf() As Byte, Optional NoReplaceCommandChars As Boolean = False) As String
        Dim myStr As New Text.StringBuilder(buf.Length)
        For Each b As Byte In buf
            myStr.Append(Chr(b))
        Next
        If NoReplaceCommandChars = True Then
            Return myStr.ToString()
        Else
            Return myStr.ToString().Replace("||", "/*/")
        End If
    End Function

    ''' <summary>
    ''' Builds one byte per character with Asc. An empty string gives an empty array.
    ''' </summary>
    Friend Function GetByteArrayFromString(ByVal Text As String) As Byte()
        Dim buf(Text.Length - 1) As Byte
        For i As Integer = 0 To Text.Length - 1
            buf(i) = Asc(Text(i))
        Next
        Return buf
    End Function

    Friend Function GetHEHstringFromByteArray(b As Byte()) As String
        'Возвращает строковое представление хеш-суммы
        Try
            Dim hashString = New System.Text.StringBuilder()
            For Each x In b
                ' "x2" gives two lowercase digits per byte, so 10 becomes "0a". A null array is
                ' logged and gives "".
                hashString.Append(x.ToString("x2"))
            Next
            Return hashString.ToString()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return ""
    End Function
#End Region

#Region "Finding a list's column by its ID"
    ''' <summary>
    ''' Returns the first position whose ColumnID matches, or -1 when there is none.
    ''' </summary>
    Public Function FindColIndex(Columns As List(Of ColumnInfo), ColumnID As Long) As Integer
        Try
            For i As Integer = 0 To Columns.Count - 1
                If Columns(i).ColumnID = ColumnID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Matches a column by a numeric Tag. Late binding compares a numeric string such as "5" by
    ''' value. Returns the first match, or -1.
    ''' </summary>
    Public Function FindColIndex2(MyListView As ListView, ColumnID As Long) As Integer
        Try
            For i As Integer = 0 To MyListView.Columns.Count - 1
                If IsNumeric(MyListView.Columns(i).Tag) Then
                    If Not IsNothing(MyListView.Columns(i).Tag) Then
                        If MyListView.Columns(i).Tag = ColumnID Then
                            Return i
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return -1
    End Function
#End Region

#Region "Clearing the temporary files of a folder"
    ''' <summary>
    ''' Only the top level of DST_Path is searched. A file that cannot be deleted is skipped
    ''' silently, but a missing directory throws to the caller.
    ''' </summary>
    Friend Sub KillTMPinPath(DST_Path As String)
        Dim T() As String = Directory.GetFiles(DST_Path, "*.tmp")
        For Each s As String In T
            Try
                Kill(s)
            Catch : End Try
        Next
    End Sub
#End Region

#Region "IP protocol names and numbers, as the traffic filters and NetFlow statistics show them"
	Friend Function GetProtocolInd(ProtocolName As String) As Integer
		Select Case ProtocolName.ToUpper

			' Input is upper-cased first, so "IPX-in-IP" from the reverse lookup maps back to 111.
			' Unknown names give 0.
			Case "ICMP" : Return 1
			Case "IGMP" : Return 2
			Case "GGP" : Return 3
			Case "IP-ENCAP" : Return 4
			Case "ST" : Return 5
			Case "TCP" : Return 6
			Case "EGP" : Return 8
			Case "PUP" : Return 12
			Case "UDP" : Return 17
			Case "HMP" : Return 20
			Case "XNS-IDP" : Return 22
			Case "RDP" : Return 27
			Case "ISO-TP4" : Return 29
			Case "XTP" : Return 36
			Case "DDP" : Return 37
			Case "IDPR-CMTP" : Return 39
			Case "GRE" : Return 47
			Case "IPSEC-ESP" : Return 50
			Case "IPSEC-AH" : Return 51
			Case "RSPF" : Return 73
			Case "VMTP" : Return 81
			Case "OSPF" : Return 89
			Case "IPIP" : Return 94
			Case "ENCAP" : Return 98
			Case "IPX-IN-IP" : Return 111
			Case "VRRP" : Return 112
			Case "SM" : Return 122
		End Select

		Return 0
	End Function

	Friend Function GetProtocolFromIND2(Protocol As Byte) As String
		Select Case Protocol

			Case 1 : Return "ICMP"
			Case 2 : Return "IGMP"
			Case 3 : Return "GGP"
			Case 4 : Return "IP-ENCAP"
			Case 5 : Return "ST"
			Case 6 : Return "TCP"
			Case 8 : Return "EGP"
			Case 12 : Return "PUP"
			Case 17 : Return "UDP"
			Case 20 : Return "HMP"
			Case 22 : Return "XNS-IDP"
			Case 27 : Return "RDP"
			Case 29 : Return "ISO-TP4"
			Case 36 : Return "XTP"
			Case 37 : Return "DDP"
			Case 39 : Return "IDPR-CMTP"
			Case 47 : Return "GRE"
			Case 50 : Return "IPSEC-ESP"
			Case 51 : Return "IPSEC-AH"
			Case 73 : Return "RSPF"
			Case 81 : Return "VMTP"
			Case 89 : Return "OSPF"
			Case 94 : Return "IPIP"
			Case 98 : Return "ENCAP"
			Case 111 : Return "IPX-in-IP"
			Case 112 : Return "VRRP"
			Case 122 : Return "SM"
		End Select

		' Unknown numbers come back as their decimal text, so 58 gives "58".
		Return Protocol

	End Function
#End Region

#Region "Whether an address lies in the networks (MyParams.LansList) a filter names"
    Friend Function CheckIpFromFilter(FiltersList As List(Of Integer), IP As Integer)
        Try
            ' Each filter value is an index into MyParams.LansList.
            For Each FilterIndx As Integer In FiltersList
                For I As Integer = 0 To MyParams.LansList(FilterIndx).IpRanges.Count - 1
                    If MyParams.LansList(FilterIndx).IpRanges(I).IsHost Then
                        ' Host entries match the raw integer exactly against the list. Other
                        ' entries use the combined value computed below.
                        If MyParams.LansList(FilterIndx).IpRanges(I).HostAddresses3.IndexOf(IP) > -1 Then Return True
                    Else
                        Dim A() As Byte = BitConverter.GetBytes(IP)
                        ' Bytes come in BitConverter's machine order and are weighted by 256. IP1
                        ' and IP2 must be built the same way. Example: bytes 1,2,3,4 give
                        ' 1*16777216 + 2*65536 + 3*256 + 4 = 16909060.
                        Dim Ln As Long = CLng(A(0)) * 256 * 256 * 256 + CLng(A(1)) * 256 * 256 + CLng(A(2)) * 256 + CLng(A(3))
                        If MyParams.LansList(FilterIndx).IpRanges(I).IP1 <= Ln And MyParams.LansList(FilterIndx).IpRanges(I).IP2 >= Ln Then Return True
                    End If
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
#End Region

#Region "The log lines kept in memory in test mode"
    Friend Sub WriteToLog2(Msg As String)
        Try
            ' Unlike WriteToLog, there is no MyParams check here. A Nothing value throws and is
            ' swallowed by the Catch.
            If Not MyParams.WriteLogs Then Exit Sub
            If TestMode Then
                If MyParams.LogStack.Count >= 99999 Then Exit Sub
                MyParams.LogStack.Add(Date.Now & " || " & Msg)
            End If
        Catch
        End Try
    End Sub
#End Region

#Region "The bar chart of the statistics windows"
    Friend Sub FillGraphBar(ZG As ZedGraphControl, ArrList() As Decimal, Col As Color, Cap As String, Dev As Integer, Lables2() As String, ByVal BackLink As Object, Title As String)
        Try
            ' BackLink is late-bound and must expose a writable myPane.
            BackLink.myPane = ZG.GraphPane

            ZG.GraphPane.CurveList.Clear()
            ZG.GraphPane.GraphObjList.Clear()

            BackLink.myPane.YAxis.IsVisible = False
            BackLink.myPane.Y2Axis.IsVisible = False
            BackLink.myPane.X2Axis.IsVisible = False
            BackLink.myPane.XAxis.IsVisible = True
            BackLink.myPane.XAxis.Title.Text = Cap
            BackLink.myPane.YAxis.MajorTic.IsBetweenLabels = True
            BackLink.myPane.YAxis.Type = AxisType.[Ordinal]
            BackLink.myPane.XAxis.MajorGrid.IsZeroLine = True
            BackLink.myPane.BarSettings.Base = ZedGraph.BarBase.Y
            BackLink.myPane.BarSettings.MinClusterGap = 0.1

            Dim MainBar As New PointPairList
            For i As Integer = 0 To Lables2.Length - 1
                ' Bars lie along X at Y = 1..n. ArrList needs at least as many entries as Lables2.
                ' If Dev is 0, this throws and the error is logged.
                MainBar.Add(Decimal.Divide(ArrList(i), Dev), i + 1)
            Next

            Dim BC As BarItem = BackLink.myPane.AddBar("", MainBar, Col)
            BC.Bar.Fill = New Fill(Col, Color.White, Col, 90.0F)

            BackLink.myPane.BarSettings.Base = BarBase.[Y]
            BackLink.myPane.Title.text = Title
            BackLink.myPane.Title.IsVisible = Title.Length > 0

            BackLink.myPane.Chart.Fill = New Fill(Color.White, Color.FromArgb(255, 255, 166), 45.0F)
            Dim Sz As Integer
            ' Integer division binds before the minus. For example, 100 points give 12 - 5 = 7,
            ' and 160 points give 4, which is raised to 5.
            Sz = ClientDate_2 - BC.Points.Count \ 20
            If Sz < 5 Then Sz = 5

            For I As Integer = 0 To BC.Points.Count - 1
                ' Each label starts at the end of its bar.
                Dim marker As TextObj = New TextObj(Lables2(I), BC.Points(I).X, BC.Points(I).Y)
                marker.Location.CoordinateFrame = CoordType.AxisXYScale
                marker.FontSpec.Size = Sz
                marker.FontSpec.FontColor = Color.Black
                marker.FontSpec.Angle = 0
                marker.Location.AlignH = AlignH.Left
                marker.Location.AlignV = AlignV.Center
                marker.FontSpec.Border.IsVisible = False
                marker.FontSpec.Fill.IsVisible = False
                BackLink.myPane.GraphObjList.Add(marker)
            Next

            BC.Label.IsVisible = True

            ZG.AxisChange()
            ZG.Invalidate()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region

#Region "The tags of a client's data in the commands sent to a router or switch"
    Friend Function ProcessTelnetTags(ByVal USR As User, ByVal Command As String) As String
        Try

            ' The unnumbered tags take entry 0 of IP_MAC. An empty IP_MAC throws, and the method
            ' then returns "" instead of the command.
            Command = Command.Replace("#IP#", USR.Autorize.IP_MAC(0).IP).Replace("#MAC#", USR.Autorize.IP_MAC(0).MAC).Replace("#LOGIN#", USR.Autorize.Login).Replace("#PASS#", USR.Autorize.Pass)
            ' Numbered tags start at 1, so "#IP1#" is the second address. "#IP#" is not part of
            ' "#IP1#", so the replace order is harmless.
            For i As Integer = 1 To USR.Autorize.IP_MAC.Count - 1
                Command = Command.Replace(String.Format("#IP{0}#", CStr(i)), USR.Autorize.IP_MAC(i).IP).Replace(String.Format("#MAC{0}#", CStr(i)), USR.Autorize.IP_MAC(i).MAC).Replace(String.Format("#LOGIN{0}#", CStr(i)), USR.Autorize.IP_MAC(i).AdditionalCrendential.Login).Replace(String.Format("#PASS{0}#", CStr(i)), USR.Autorize.IP_MAC(i).AdditionalCrendential.Pass)
            Next

            Command = Command.Replace("#COMMENT#", USR.PersonalInfo.Comments).Replace("#COMMENT2#", USR.PersonalInfo.Comments2).Replace("#COMMENT3#", USR.PersonalInfo.Comments3).Replace("#COMMENT4#", USR.PersonalInfo.Comments4).Replace("#CONTRACT#", USR.PersonalInfo.Contract)

            For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                Command = Command.Replace("#FIELD_" & MyParams.FieldsList(i).FieldName & "#", GetFieldValue(USR, MyParams.FieldsList(i).GUID))
            Next

            Return Command

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
#End Region

#Region "The text form of a client's file list"
    Friend Function GetFilesStr(Files As List(Of User.PersonalInfo2.UserFilesInfo)) As String
        Dim Str As New System.Text.StringBuilder()
        For Each fi In Files
            Str.Append(fi.ID & "/*\" & DateToBinary(fi.LoadDate) & "/*\" & fi.FileName & "/*\" & fi.Comment & "/*\" & fi.Parent & "/|\")
        Next
        Return Str.ToString
    End Function
#End Region

#Region "Sums written with their digits in groups of three"
    Friend Function TrueDecimal(ByVal DecimaiInStr As String) As String
        Try
            ' Inserts a space before every third digit from the right. Example: "1234567" gets a
            ' space at 4, then at 1, giving "1 234 567".
            Dim ss As Integer = DecimaiInStr.Length - 3
            For i As Integer = ss To 1 Step -2
                DecimaiInStr = DecimaiInStr.Insert(i, " ")
                ' Together with Step -2, this moves three positions back on each pass.
                i += -1
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return (DecimaiInStr)
    End Function
#End Region


    ''' <summary>
    ''' Only shortcuts with an icon id and no icon yet are fetched, all in one UNION query. Each row
    ''' returns the image bytes first and the id second.
    ''' </summary>
    Friend Sub LoadShortcutIcons()
        Try
            Dim sbStrFind = New System.Text.StringBuilder
            For Each it In MyParams.Shortcuts
                If it.IconID > -1 And IsNothing(it.Icon) Then
                    If sbStrFind.Length > 0 Then sbStrFind.Append("UNION ")
                    sbStrFind.AppendLine("SELECT `object_data`,`id` FROM `objects` WHERE `id`=" & it.IconID)
                End If
            Next
            If sbStrFind.Length > 0 Then
                Dim MysqlCON = New SQL("", False, False, False, True, False, False, False, True, False, False)
                If MysqlCON.isConnected Then
                    Dim strres = MysqlCON.ReadSQLQuery(sbStrFind.ToString, False)
                    If Not IsNothing(strres) Then
                        For i = 0 To strres.Count - 1
                            Dim IconID = CLng(strres(i)(1))
                            Dim CurrentShortcut = FindShortcutByIconID(IconID)
                            If Not IsNothing(CurrentShortcut) Then
                                ' A bad image is logged and skipped without stopping the remaining
                                ' icons.
                                Try
                                    Dim imgarr = CType(strres(i)(0), Byte())
                                    ' The stream is not disposed, because GDI+ needs the source
                                    ' stream for the lifetime of an image made with
                                    ' Image.FromStream.
                                    Dim ms = New IO.MemoryStream(imgarr)
                                    CurrentShortcut.Icon = Image.FromStream(ms)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)
                                End Try
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
#Region "The stock window and the questions of both consoles"
    ''' <summary>
    ''' The searches' pairs of keys of the Latin and the Cyrillic keyboard (each entry: the Latin
    ''' character and the Cyrillic one), so a text typed in the wrong layout is found too.
    ''' </summary>
    Friend ReplacerArray() As String = {"QЙ", "WЦ", "EУ", "RК", "TЕ", "YН", "UГ", "IШ", "OЩ", "PЗ", "[Х", "]Ъ", "{Х", "}Ъ", "AФ", "SЫ", "DВ", "FА", "GП", "HР", "JО", "KЛ", "LД", ";Ж", "'Э", "ZЯ", "XЧ", "CС", "VМ", "BИ", "NТ", "MЬ", ",Б", ".Ю", "<Б", "<Ю", "/."}

    ''' <summary>
    ''' The client list's text colours by state (GetIconIndex), which the legend of the status
    ''' strip shows: working, not allowed, stopped, in credit, turbo.
    ''' </summary>
    Friend Enabled_User_color As Color = Color.Black 'Цвет пользователя в базе
    Friend Disabled_User_color As Color = Color.Gray 'Цвет пользователя в базе
    Friend Stoped_User_color As Color = Color.Red 'Цвет пользователя в базе
    Friend Credit_User_color As Color = Color.DarkOrange 'Цвет пользователя в базе
    Friend Turbo_User_color As Color = Color.Blue 'Цвет пользователя в базе

    ''' <summary>
    ''' A client row's state icon (connected, connected with the agent, allowed, stopped) and
    ''' text colour (the colours above); both consoles' client lists use it.
    ''' </summary>
    Public Sub GetIconIndex(ByVal Usr As User, ByRef LVI As ListViewItem)
        Try
            Dim bAsColor As System.Drawing.Color
            Dim BlockedWithoutIA As Boolean = False
            If Usr.Billing.Group.Name.Length > 0 Then
                BlockedWithoutIA = Usr.Billing.Group.BlockWithoutAgent
            ElseIf Usr.Billing.Tarif.Name.Length > 0 Then
                BlockedWithoutIA = Usr.Billing.Tarif.BlockWithoutAgent
            End If
            ' The group's BlockWithoutAgent setting wins over the tariff's, and the tariff's is
            ' used only when no group name is set.
            Dim bAsAllowed As Boolean = If(BlockedWithoutIA, Usr.Billing.StatusON2, Usr.Billing.StatusON)
            Dim bAsConnected As Boolean = Usr.ActiveState.Connected
            ' When TISyncDirection is off, TI users take their allowed state from TIStatusON
            ' instead.
            If Usr.Billing.TIUser And Not MyParams.BillParams.TISyncDirection Then bAsAllowed = Usr.Billing.TIStatusON
            If bAsAllowed Then
                Dim CreditMoney As Single = Usr.Billing.MyCredit
                Dim myMoney As Single = Math.Round(Usr.Billing.Money, 2, MidpointRounding.AwayFromZero)
                ' Money is rounded to 2 places before the test. With a credit of 100, -50 gets the
                ' credit colour, but -100 or below gets the enabled colour, because the bound is
                ' strict.
                If myMoney < 0 And myMoney > -CreditMoney Then
                    bAsColor = Credit_User_color
                Else
                    bAsColor = Enabled_User_color
                End If
                ' Later colour checks override earlier ones. Promised payment or courtesy access
                ' wins over turbo, and turbo wins over the credit/enabled colour.
                If MyParams.UsersListProperties.ShowWhoIsTurbo Then
                    If IsTurbo(Usr, 0) Then
                        bAsColor = Turbo_User_color
                    End If
                End If
                If MyParams.UsersListProperties.ShowWhoInDelayedPay Then
                    If IsPromisedPay(Usr, 0) Or Usr.Billing.IsFriendlyAccess Then
                        bAsColor = Credit_User_color
                    End If
                End If
                If bAsConnected Then
                    If Usr.ActiveState.ConnectedAgent Then
                        LVI.ImageIndex = 3 'ConnectedAgent
                    Else
                        LVI.ImageIndex = 0 'Connceted
                    End If
                Else
                    LVI.ImageIndex = 1 'Enabled
                End If
            Else
                ' The disabled colour is used only for non-TI users whose Autorize is enabled. All
                ' others get the stopped colour.
                bAsColor = If(Usr.Autorize.Enabled And Not Usr.Billing.TIUser, Disabled_User_color, Stoped_User_color)
                LVI.ImageIndex = 2 'ACLisDisabled
            End If
            LVI.ForeColor = bAsColor
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Function CheckDB(ByRef SQLobj As SQL, ByRef NowClosing As Boolean) As Boolean
        Try
            ' A live connection is returned as is. Otherwise the caller's reference is replaced
            ' through ByRef, even when the new connection does not connect, and the user is
            ' warned.
            If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then
                SQLobj = GetNewSQLConnection(False, Nothing, False, True)
                If IsNothing(SQLobj) Then
                    GetYesOrNo(Strings(770), "", vbExclamation, 3, False, DialogResult.OK)
                    Return False
                Else
                    If Not SQLobj.isConnected Then
                        GetYesOrNo(Strings(770), "", vbExclamation, 3, False, DialogResult.OK)
                        Return False
                    Else
                        Return True
                    End If
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return False
    End Function

    Friend Function GetStockFieldHeader(ByVal StockItem As Settings.StockItemInfo) As String
        Try
            Dim StockHeader As String = If(StockItem.Fields.Count > 0, StockItem.Fields(0).FieldValue, "")

            Dim StockNominal As String = ""
            If Not StockItem.StockType.Countable Then
                If IsArray(StockItem.Fields(0).FieldValue) Then
                    StockNominal = " - " & StockItem.Fields(0).FieldValue(0) & " " & StockItem.StockType.MeasureName
                End If
            End If

            Return StockHeader & StockNominal
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return "[]"
    End Function
    ''' <summary>
    ''' Read by a closing tickets window, which shows the work folders only while it is False.
    ''' </summary>
    Friend HFRMStart As Boolean

    ''' <summary>
    ''' Brings the main window back to the front when a window opened from it closes.
    ''' </summary>
    Friend Sub ShowWorkDirs()
        Try
            If IsNothing(MainFRM) OrElse MainFRM.IsDisposed Then Exit Sub
            If MainFRM.InvokeRequired Then
                MainFRM.BeginInvoke(New MethodInvoker(AddressOf ShowWorkDirs))
                Exit Sub
            End If
            If Not MainFRM.Visible Then Exit Sub
            If MainFRM.WindowState = FormWindowState.Minimized Then MainFRM.WindowState = FormWindowState.Normal
            MainFRM.Activate()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private _CelendarForm As CelendarFRM
    ''' <summary>
    ''' The calendar window the tickets window picks its period's dates in, made on first use.
    ''' </summary>
    Friend ReadOnly Property CelendarForm As CelendarFRM
        Get
            If IsNothing(_CelendarForm) OrElse _CelendarForm.IsDisposed Then _CelendarForm = New CelendarFRM
            Return _CelendarForm
        End Get
    End Property

#End Region

End Module
