Imports System.Net

' Input checks and helpers of the windows and lists that the remote console (006_MellaRio)
' shares with the server's console: 006 links this file into its Core module.
Partial Module Core

    ''' <summary>
    ''' KeyPress check of a field for a whole number: digits and control keys only.
    ''' </summary>
    Friend Sub CheckMyInt(sender As Object, e As KeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' KeyPress check of a field for a number with decimals and sign: the typed separator
    ''' becomes this culture's one.
    ''' </summary>
    Friend Sub CheckMyInt2(sender As Object, e As KeyPressEventArgs)
        If e.KeyChar = "." Or e.KeyChar = "," Then
            e.KeyChar = GoodDecimalSeparator
            Exit Sub
        End If
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And e.KeyChar <> "-" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Colours an address-list name field: bad when shorter than 2 characters or one of the
    ''' lists the billing keeps on the routers itself.
    ''' </summary>
    Friend Sub CheckLanName(sender As Object)
        Try
            Dim T As String = CStr(sender.Text).Trim
            Dim Reserved As Boolean = T = "MikroBill_All_Drop" Or T = "MikroBill_OFF_Users" Or T = "MikroBill_Users"
            sender.ForeColor = If(T.Length < 2 Or Reserved, Bad_Data_Color, Good_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A side button of a window with pages: checked, it opens the page its Tag names and is drawn
    ''' bold, set in to 18 px; the others go back to regular at 12 px.
    ''' </summary>
    Friend Sub MarkSideTab(sender As Object, Pages As TabControl)
        Try
            If sender.checked = True Then
                Dim pg As Integer = sender.tag
                Pages.SelectTab(pg)
                sender.backcolor = Color.FromKnownColor(KnownColor.LightGray)
                sender.font = New Font(CType(sender.font, Font).FontFamily, CType(sender.font, Font).Size, FontStyle.Bold)
                sender.usevisualstylebackcolor = True
                sender.left = 18
            Else
                sender.backcolor = Color.FromKnownColor(KnownColor.Control)
                sender.font = New Font(CType(sender.font, Font).FontFamily, CType(sender.font, Font).Size, FontStyle.Regular)
                sender.usevisualstylebackcolor = True
                sender.left = 12
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' KeyPress check of a name field: the quote characters, which the stored records and SQL
    ''' texts cannot hold, are dropped.
    ''' </summary>
    Friend Sub CheckName(sender As Object, e As KeyPressEventArgs)
        If e.KeyChar = "'"c Or e.KeyChar = """"c Then e.Handled = True
    End Sub

    ''' <summary>
    ''' KeyPress check of a field against a set of allowed characters: others are dropped, control
    ''' keys pass.
    ''' </summary>
    Friend Sub CheckMyEtalon(sender As Object, Etalon() As String, e As KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) AndAlso Array.IndexOf(Etalon, e.KeyChar.ToString) < 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Colours a client name field: bad when shorter than 3 characters or when another client
    ''' (not the one at USRind) has that name; the name the card's own client has (the box's Tag)
    ''' is good.
    ''' </summary>
    Friend Sub CheckClient(sender As Object, USRind As Integer)
        Try
            Dim T As String = CStr(sender.Text).Trim
            Dim Other As User = If(T.Length > 0, FindUSRindex(T), Nothing)
            If T = CStr(sender.Tag) Then USRind = UsersArray.IndexOf(Other)
            Dim Taken As Boolean = Not IsNothing(Other) AndAlso UsersArray.IndexOf(Other) <> USRind
            sender.ForeColor = If(T.Length < 3 Or Taken, Bad_Data_Color, Good_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Colours a login field: bad when empty or when another client (not the one at USRind) has
    ''' that login; the login the card's own client has (the box's Tag) is good.
    ''' </summary>
    Friend Sub CheckLogin(sender As Object, USRind As Integer)
        Try
            Dim T As String = CStr(sender.Text).Trim
            Dim Taken As Boolean = False
            If T = CStr(sender.Tag) Then USRind = UsersArray.FindIndex(Function(U) U.Autorize.Login = T)
            For i As Integer = 0 To UsersArray.Count - 1
                If i <> USRind AndAlso String.Equals(UsersArray(i).Autorize.Login, T, StringComparison.OrdinalIgnoreCase) Then Taken = True : Exit For
            Next
            sender.ForeColor = If(T.Length = 0 Or Taken, Bad_Data_Color, Good_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Colours a contract field: bad when another client has that contract; empty is good, and
    ''' so is the contract the card's own client has (the box's Tag).
    ''' </summary>
    Friend Sub CheckContract(sender As Object)
        Try
            Dim T As String = CStr(sender.Text).Trim
            Dim Taken As Boolean = T.Length > 0 AndAlso T <> CStr(sender.Tag) AndAlso UsersArray.Exists(Function(U) U.PersonalInfo.Contract = T)
            sender.ForeColor = If(Taken, Bad_Data_Color, Good_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Colours a free-text field of the client card: bad when it holds a quote character, which the
    ''' stored records and SQL texts cannot hold, or is shorter than MinLength; an empty field is good
    ''' when AllowEmpty.
    ''' </summary>
    Friend Sub CheckEtalon(sender As Object, AllowEmpty As Boolean, MinLength As Integer)
        Try
            Dim T As String = CStr(sender.Text)
            Dim Good As Boolean
            If T.Trim.Length = 0 Then
                Good = AllowEmpty
            Else
                Good = Not (T.Contains("'") Or T.Contains("""")) AndAlso T.Trim.Length >= MinLength
            End If
            sender.ForeColor = If(Good, Good_Data_Color, Bad_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The client card's calendar buttons: a date not later than today for the box, from the
    ''' calendar (it opens on the box's date, or today).
    ''' </summary>
    Friend Sub PickPastDate(Box As TextBox)
        Dim FRM As New CelendarFRM
        FRM.ShowTime = False
        FRM.MonthCalendar1.SetDate(If(IsDate(Box.Text), CDate(Box.Text), Today))
        FRM.MonthCalendar1.MaxDate = Today
        If FRM.ShowDialog() = DialogResult.OK Then Box.Text = FRM.MonthCalendar1.SelectionRange.Start
        FRM.Dispose()
    End Sub

    ''' <summary>
    ''' The client card's SMS button: an SMS to the number Tel at the first hour SMS may be sent
    ''' (rounded down to the hour when none may be sent now; a new client's five minutes later).
    ''' </summary>
    Friend Sub ShowSMSWindow(Tel As String, NewClient As Boolean)
        Try
            Dim FMSG As New AddSMS
            FMSG.IWillSend = True
            FMSG.Text = Strings(979)
            Dim NewSMStime As Date = Now
            For I As Integer = 0 To 23
                If IsSMStime(NewSMStime) Then Exit For
                NewSMStime = NewSMStime.AddHours(1)
            Next
            If Not IsSMStime(Now) Then NewSMStime = NewSMStime.AddMinutes(0 - NewSMStime.Minute)
            If NewClient Then NewSMStime = NewSMStime.AddMinutes(5)
            FMSG.SetTime(NewSMStime)
            FMSG.UserName = Tel
            FMSG.Show()
            FMSG.MessageTextBox.Focus()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The client card's scan buttons: the scan window keeps the picture in the database under the
    ''' object number in the button's Tag and gives back the number it has then. The window's title
    ''' takes the client's part of the card's title (CardText, after its first "-").
    ''' </summary>
    Friend Sub EditScan(Button As Control, CardText As String)
        Try
            Dim FRM As New AddScan
            FRM.ObjectID = Button.Tag
            Dim sp() As String = Split(CardText, "-")
            If sp.Length > 1 Then FRM.Text &= " -" & sp(1)
            FRM.ShowDialog()
            Button.Tag = FRM.ObjectID
            FRM.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The date buttons of the client card: a click moves the date in the box (sender) on by a
    ''' month (left button), an hour (right) or a day (middle). LastManipulate is the card's time of
    ''' the last accepted click.
    ''' </summary>
    Friend Sub ManipulateWithDate(sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef LastManipulate As DateTime)
        ' The sender is late-bound and CDate can fail, so any error here ends the step silently
        ' instead of raising.
        On Error Resume Next
        ' Clicks within 0.27 s of the last accepted one are ignored. LastManipulate only moves on
        ' accepted clicks, so with clicks at 0.00, 0.20 and 0.30 s the second is dropped and the
        ' third is applied.
        Dim diff As System.TimeSpan = Now - LastManipulate
        If diff.TotalSeconds < 0.27 Then Exit Sub
        LastManipulate = Now
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' The date only shifts when the text is marked valid by Good_Data_Color. Left adds a
            ' month, right an hour, middle a day. Empty text starts from Today, so a right click
            ' gives 01:00 of the current day.
            If sender.ForeColor.ToArgb = Good_Data_Color.ToArgb Then
                sender.Text = CStr(CDate(sender.Text).AddMonths(1))
            Else
                If sender.Text.Length = 0 Then
                    sender.Text = Today.AddMonths(1)
                Else
                    MsgBox(Strings(315), MsgBoxStyle.Exclamation)
                End If
                sender.SelectAll()
                sender.Focus()
            End If
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If sender.ForeColor.ToArgb = Good_Data_Color.ToArgb Then
                sender.Text = CStr(CDate(sender.Text).AddHours(1))
            Else
                If sender.Text.Length = 0 Then
                    sender.Text = Today.AddHours(1)
                Else
                    MsgBox(Strings(315), MsgBoxStyle.Exclamation)
                End If
                sender.SelectAll()
                sender.Focus()
            End If
        End If
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            If sender.ForeColor.ToArgb = Good_Data_Color.ToArgb Then
                sender.Text = CStr(CDate(sender.Text).AddDays(1))
            Else
                If sender.Text.Length = 0 Then
                    sender.Text = Today.AddDays(1)
                Else
                    MsgBox(Strings(315), MsgBoxStyle.Exclamation)
                End If
                sender.SelectAll()
                sender.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' KeyPress check of an address field: digits, dots and the "/" of a prefix length.
    ''' </summary>
    Friend Sub CheckMyIP(sender As Object, e As KeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And e.KeyChar <> "." And e.KeyChar <> "/" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' KeyPress check of a MAC address field: hex digits and the separators ":" and "-".
    ''' </summary>
    Friend Sub CheckMyMAC(sender As Object, e As KeyPressEventArgs)
        If Not Uri.IsHexDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And e.KeyChar <> ":" And e.KeyChar <> "-" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Colours a group name field: bad when empty or when a group has that name already, unless it
    ''' is the name of the group the window edits (the box's Tag).
    ''' </summary>
    Friend Sub CheckGroup(Box As TextBox)
        Dim T As String = Box.Text.Trim
        Box.ForeColor = If(T.Length = 0 OrElse (T <> CStr(Box.Tag) AndAlso Not IsNothing(FindGroupIndex(T))), Bad_Data_Color, Good_Data_Color)
    End Sub

    ''' <summary>
    ''' Colours a telephone field: good for an optional "+" followed by 5 to 15 digits.
    ''' </summary>
    Friend Sub CheckTel(Box As TextBox, Optional Colorize As Boolean = True)
        Dim T As String = Box.Text.Trim
        If T.StartsWith("+") Then T = T.Substring(1)
        Dim Good As Boolean = T.Length >= 5 AndAlso T.Length <= 15 AndAlso T.All(Function(C) Char.IsDigit(C))
        If Colorize Then Box.ForeColor = If(Good, Good_Data_Color, Bad_Data_Color)
    End Sub

    ''' <summary>
    ''' Widens a combo box's drop-down list to its widest item.
    ''' </summary>
    Friend Sub SetDropDownWidth(Box As Object)
        Try
            Dim CB As ComboBox = CType(Box, ComboBox)
            Dim W As Integer = CB.Width
            Using G As Graphics = CB.CreateGraphics
                For Each Item As Object In CB.Items
                    W = Math.Max(W, CInt(G.MeasureString(CB.GetItemText(Item), CB.Font).Width) + SystemInformation.VerticalScrollBarWidth)
                Next
            End Using
            CB.DropDownWidth = W
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The limit of a time card, a number of days, as text: the whole days, and the hours and
    ''' minutes of a part day ("30", "0 12:00").
    ''' </summary>
    Friend Function SpanDate(Days As Single) As String
        Dim S As TimeSpan = TimeSpan.FromDays(Days)
        Return CStr(S.Days) & If(S.Hours <> 0 Or S.Minutes <> 0, " " & S.ToString("hh\:mm"), "")
    End Function

    ''' <summary>
    ''' Rebuilds each tariff's and each group's list of its clients from UsersArray.
    ''' </summary>
    Friend Sub CalcUsersInGroupsAndTarifs()
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For Each T As Settings.TarifInfo In MyParams.Tarifs
                If IsNothing(T.UsersFromTarif) Then T.UsersFromTarif = New List(Of User) Else T.UsersFromTarif.Clear()
                For Each U As User In UsersCopy
                    If Not IsNothing(U) AndAlso U.Billing.Tarif.GUID = T.GUID Then T.UsersFromTarif.Add(U)
                Next
            Next
            For Each G As Settings.GroupInfo In MyParams.Groups
                If IsNothing(G.UsersFromGroup) Then G.UsersFromGroup = New List(Of User) Else G.UsersFromGroup.Clear()
                For Each U As User In UsersCopy
                    If Not IsNothing(U) AndAlso U.Billing.Group.GUID = G.GUID Then G.UsersFromGroup.Add(U)
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The kind of SMS card whose name this is ("smspilot.ru" is SMScard.smspilot_ru), or its number
    ''' as text; an unknown name throws.
    ''' </summary>
    Friend Function GetSMSCardEnumFromName(Name As String) As SMScard
        If IsNumeric(Name) Then Return CType(CInt(Name), SMScard)
        Return CType([Enum].Parse(GetType(SMScard), Name.Trim.Replace(".", "_").Replace("-", "_"), True), SMScard)
    End Function

    ''' <summary>
    ''' Positions of Chr in Text from StartIndex on.
    ''' </summary>
    Friend Function GetCharPoss(Text As String, Chr As Char, StartIndex As Integer, Positions As List(Of Integer)) As List(Of Integer)
        If IsNothing(Positions) Then Positions = New List(Of Integer)
        Dim P As Integer = Text.IndexOf(Chr, StartIndex)
        While P > -1
            Positions.Add(P)
            P = Text.IndexOf(Chr, P + 1)
        End While
        Return Positions
    End Function

    ''' <summary>
    ''' The culture name of a language as the settings name it ("Русский", "Українська",
    ''' "English", …); with "" the current setting MyParams.Language. Russian is the default.
    ''' </summary>
    Friend Function GetCurrLanguage(Optional Language As String = "") As String
        If Language.Length = 0 AndAlso Not IsNothing(MyParams) Then Language = MyParams.Language
        If String.IsNullOrEmpty(Language) Then Return "ru-RU"
        Language = Language.Split({" ("}, StringSplitOptions.None)(0).Trim
        Select Case Language
            Case "Русский", "RUS" : Return "ru-RU"
            Case "Українська" : Return "uk-UA"
            Case "English" : Return "en-US"
        End Select
        For Each C As Globalization.CultureInfo In Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.SpecificCultures)
            If String.Equals(C.NativeName.Split(" "c)(0), Language, StringComparison.OrdinalIgnoreCase) Or String.Equals(C.EnglishName.Split(" "c)(0), Language, StringComparison.OrdinalIgnoreCase) Then Return C.Name
        Next
        Return "ru-RU"
    End Function

    ''' <summary>
    ''' The addresses an entry names: "a.b.c.d", a subnet "a.b.c.d/nn" (its prefix length goes to
    ''' Cidr) or a range "a.b.c.d-e.f.g.h". A subnet or range gives every address in it, unless
    ''' NoExpand asks for the written address alone.
    ''' </summary>
    Friend Function GetIpList(IP As String, Optional ByRef Cidr As String = "", Optional NoExpand As Boolean = False) As List(Of String)
        Dim Result As New List(Of String)
        Try
            If String.IsNullOrEmpty(IP) Then Return Result
            IP = IP.Trim
            Dim First As UInteger, Last As UInteger
            If IP.Contains("/") Then
                Dim P = IP.Split("/"c)
                Cidr = P(1).Trim
                If NoExpand Then
                    Result.Add(P(0).Trim)
                    Return Result
                End If
                Dim Bits As Integer = CInt(Cidr)
                Dim Mask As UInteger = If(Bits <= 0, 0UI, UInteger.MaxValue << (32 - Math.Min(Bits, 32)))
                First = IPToUInt(P(0).Trim) And Mask
                Last = First Or Not Mask
            ElseIf IP.Contains("-") Then
                Dim P = IP.Split("-"c)
                If NoExpand Then
                    Result.Add(P(0).Trim)
                    Return Result
                End If
                First = IPToUInt(P(0).Trim)
                Last = IPToUInt(P(1).Trim)
            Else
                Result.Add(IP)
                Return Result
            End If
            For A As ULong = First To Last
                Dim B = BitConverter.GetBytes(CUInt(A))
                Result.Add(B(3) & "." & B(2) & "." & B(1) & "." & B(0))
            Next
        Catch ex As Exception
            ErrorToLog(ex, IP, True, False, False)
        End Try
        Return Result
    End Function

    Private Function IPToUInt(IP As String) As UInteger
        Dim B = IPAddress.Parse(IP).GetAddressBytes
        Return (CUInt(B(0)) << 24) Or (CUInt(B(1)) << 16) Or (CUInt(B(2)) << 8) Or B(3)
    End Function

    ''' <summary>
    ''' True when SMS may be sent at that time: from SendStartHour up to SendStopHour of the SMS
    ''' settings (a range past midnight is allowed).
    ''' </summary>
    Friend Function IsSMStime(T As Date) As Boolean
        Dim StartH As Integer = MyParams.SMSInformer.SendStartHour
        Dim StopH As Integer = MyParams.SMSInformer.SendStopHour
        If StartH = StopH Then Return True
        If StartH < StopH Then Return T.Hour >= StartH And T.Hour < StopH
        Return T.Hour >= StartH Or T.Hour < StopH
    End Function

    ''' <summary>
    ''' Now when SMS may be sent now, else the next SendStartHour of the SMS settings.
    ''' </summary>
    Friend Function GetNextSMStime() As Date
        If IsSMStime(Now) Then Return Now
        Dim StartToday As Date = Today.AddHours(MyParams.SMSInformer.SendStartHour)
        Return If(StartToday > Now, StartToday, StartToday.AddDays(1))
    End Function

    ''' <summary>
    ''' KeyPress check of a date field: digits, the date and time separators and control keys.
    ''' </summary>
    Friend Sub CheckMyDate(sender As Object, e As KeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And ".:/- ".IndexOf(e.KeyChar) < 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Colours a date-and-time box by whether its text is a date.
    ''' </summary>
    Friend Sub CheckDateTime(sender As Object)
        sender.ForeColor = If(IsDate(sender.Text), Good_Data_Color, Bad_Data_Color)
    End Sub

    ''' <summary>
    ''' Shows the card picture of this file as the form's background; Stretch fits it to the form.
    ''' </summary>
    Friend Sub CheckImage(FileName As String, FRM As Form, Stretch As Boolean)
        Try
            FRM.BackgroundImage = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(PreparePath(FileName))))
            FRM.BackgroundImageLayout = If(Stretch, ImageLayout.Stretch, ImageLayout.None)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The quoted strings of one line, as zones relative to the line's start.
    ''' </summary>
    Friend Function FillBlindZones(ByVal Line As String) As List(Of BlindZone)
        Dim Result As New List(Of BlindZone)
        Dim Qou As Integer = InStr(1, Line, Chr(34))
        Do While Qou > 0
            Dim Pos2 As Integer = InStr(Qou + 1, Line, Chr(34))
            If Pos2 = 0 Then Exit Do
            Result.Add(New BlindZone(CStr(Qou - 1), CStr(Pos2)))
            Qou = InStr(Pos2 + 1, Line, Chr(34))
        Loop
        Return Result
    End Function

    ''' <summary>
    ''' True when Pos lies inside one of the zones; with IncludeEnd the position just past a zone
    ''' counts as inside too.
    ''' </summary>
    Friend Function IsBlindZone(ByVal Zones As List(Of BlindZone), ByVal Pos As Integer, ByVal IncludeEnd As Boolean) As Boolean
        For Each Z In Zones
            If Pos >= Z.StartPos AndAlso (Pos < Z.StopPos OrElse (IncludeEnd AndAlso Pos = Z.StopPos)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Drops from a page of money records every row equal, field by field, to an earlier row (a
    ''' record read twice); with KeepLast the later copy stays instead.
    ''' </summary>
    Friend Sub RemoveDoubleMoneyRecords(Rows As List(Of Object()), Optional KeepLast As Boolean = False)
        Try
            Dim Seen As New HashSet(Of String)
            Dim Order As IEnumerable(Of Integer) = If(KeepLast, Enumerable.Range(0, Rows.Count).Reverse, Enumerable.Range(0, Rows.Count))
            Dim Doubles As New List(Of Integer)
            For Each i As Integer In Order
                Dim Key As String = String.Join(ChrW(1), Rows(i).Select(Function(V) If(IsNothing(V) OrElse IsDBNull(V), "", V.ToString)))
                If Not Seen.Add(Key) Then Doubles.Add(i)
            Next
            Doubles.Sort()
            For j As Integer = Doubles.Count - 1 To 0 Step -1
                Rows.RemoveAt(Doubles(j))
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' What the client pays for one day: the tariff's day share (fee and port) and, unless
    ''' WithoutServices, the day share of the client's periodic services. With OnlyTariff the
    ''' tariff's own cost is used, without the client's personal fee.
    ''' </summary>
    Friend Function GetDayCost(Usr As User, Optional WithoutServices As Boolean = False, Optional OnlyTariff As Boolean = False, Optional NextTariff As Boolean = False) As Single
        Dim Cost As Decimal = 0
        Try
            Dim Trf As Settings.TarifInfo = Usr.Billing.Tarif
            If NextTariff Then
                Dim NT = FindIndexCore.FindTarifIndexFromGUID(Usr.Billing.NextTarif)
                If Not IsNothing(NT) Then Trf = NT
            End If
            Dim Days As Integer = Date.DaysInMonth(Today.Year, Today.Month)
            If OnlyTariff Then
                If Trf.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Then
                    Cost = CDec(Trf.DayCost) + CDec(Trf.PortPay)
                Else
                    Cost = (CDec(Trf.DayCost) + CDec(Trf.PortPay)) / Days
                End If
            Else
                Dim Fee = GetPersonalFeeSize(Usr, Trf, Today, True)
                Cost = Fee(0) + Fee(1)
            End If
            If Not WithoutServices Then
                For Each CS As CurServiceInfo In Usr.Billing.CurServices
                    Dim Srv = CS.DstService
                    If IsNothing(Srv) OrElse Srv.IsOnetimeService Then Continue For
                    Dim Size As Decimal = GetPersonalServiceFeeSize(Usr, Srv, CS)
                    If Srv.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everyday Then
                        Cost += Size
                    Else
                        Cost += Size / Days
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return CSng(Math.Round(Cost, 4, MidpointRounding.AwayFromZero))
    End Function

    ''' <summary>
    ''' The fee of one service for a client: the service's PaySize times the client's pay
    ''' multiplier, or the client's personal fee for it (a percent of it, or a fixed sum).
    ''' </summary>
    Friend Function GetPersonalServiceFeeSize(Usr As User, Srv As Settings.CustomServiceInfo, Handler As CurServiceInfo, Optional FeeDate As Date = Nothing) As Decimal
        Try
            If IsNothing(Srv) Then Return 0
            Dim Size As Decimal = CDec(Srv.PaySize)
            If Not IsNothing(Handler) Then
                Select Case Handler.PersonalFeeAlgoritm
                    Case CurServiceInfo.PersonalFeeAlgoritmType.PercentOf
                        Size = Size * Handler.PersonalFee / 100
                    Case CurServiceInfo.PersonalFeeAlgoritmType.Absolute
                        Size = Handler.PersonalFee
                    Case Else
                        If Usr.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf Then
                            Size = Size * CDec(Usr.Billing.PersonalFee) / 100
                        End If
                End Select
                If Handler.PayMultiplier > 0 Then Size *= CDec(Handler.PayMultiplier)
            End If
            Return Math.Round(Size, 2, MidpointRounding.AwayFromZero)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Works out when the client's money runs out at its day cost, from FromDate: sets
    ''' ActiveState.DaysToStop3 (days) and DaysToStop2 (the date) and returns the days as text.
    ''' A client with no day cost gets 9999 days.
    ''' The turbo and promised-payment flags of the client's state record stay due for their
    ''' rebuild (NeedToUpdateRecomendations): the state pass rebuilds them and clears the flag.
    ''' </summary>
    Friend Function ProcessStopDate(Usr As User, Optional FromDate As Date = Nothing) As String
        Dim Days As Integer = 9999
        Try
            If FromDate = Nothing Then FromDate = Now
            Dim Cost As Single = GetDayCost(Usr)
            Dim Money As Decimal = CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit)
            If Cost > 0 Then
                Days = If(Money <= 0, 0, CInt(Math.Min(9999, Math.Floor(Money / CDec(Cost)))))
            End If
            Usr.ActiveState.DaysToStop3 = Days
            Usr.ActiveState.DaysToStop2 = If(Days >= 9999, Date.MaxValue, FromDate.Date.AddDays(Days))
            Usr.ActiveState.CurPaySize = Cost
            Usr.Billing.LastUpdateRecomendation = Now
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return CStr(Days)
    End Function

    ''' <summary>
    ''' KeyPress check of a telephone field: digits, "+" and control keys.
    ''' </summary>
    Friend Sub CheckMyTel(sender As Object, e As KeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And e.KeyChar <> "+"c Then e.Handled = True
    End Sub

    ''' <summary>
    ''' A sum for display: thousands grouped, two decimals; with TrimZeros a whole number loses its
    ''' decimals.
    ''' </summary>
    Friend Function ProcessMoneyString(Value As Decimal, Optional TrimZeros As Boolean = False) As String
        If TrimZeros AndAlso Value = Decimal.Truncate(Value) Then Return Value.ToString("#,0")
        Return Value.ToString("#,0.00")
    End Function

    ''' <summary>
    ''' A sum for export: no grouping, so a spreadsheet reads it as a number.
    ''' </summary>
    Friend Function ProcessMoneyString2(Value As Decimal) As String
        Return Value.ToString("0.00")
    End Function

    ''' <summary>
    ''' Shows Msg with the buttons of Style and returns True for OK or Yes. With Counter above 0
    ''' the box closes by itself after Counter seconds with DefAction; -1 waits for the user.
    ''' </summary>
    Friend Function GetYesOrNo(Optional Msg As String = "", Optional Caption As String = "", Optional Style As MsgBoxStyle = MsgBoxStyle.YesNo, Optional Counter As Integer = -1, Optional ShowInTaskbar As Boolean = False, Optional DefAction As DialogResult = DialogResult.OK) As Boolean
        Using F As New Form With {.Text = If(Caption.Length > 0, Caption, Application.ProductName), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                  .StartPosition = FormStartPosition.CenterScreen, .MinimizeBox = False, .MaximizeBox = False,
                                  .ShowInTaskbar = ShowInTaskbar}
            Dim L As New Label With {.Text = Msg, .Dock = DockStyle.Fill, .Padding = New Padding(12)}
            Dim P As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Height = 40, .Dock = DockStyle.Bottom, .Padding = New Padding(6)}
            Dim Results As DialogResult()
            Select Case Style And 7
                Case MsgBoxStyle.OkCancel : Results = {DialogResult.Cancel, DialogResult.OK}
                Case MsgBoxStyle.YesNo : Results = {DialogResult.No, DialogResult.Yes}
                Case MsgBoxStyle.YesNoCancel : Results = {DialogResult.Cancel, DialogResult.No, DialogResult.Yes}
                Case MsgBoxStyle.RetryCancel : Results = {DialogResult.Cancel, DialogResult.Retry}
                Case MsgBoxStyle.AbortRetryIgnore : Results = {DialogResult.Ignore, DialogResult.Retry, DialogResult.Abort}
                Case Else : Results = {DialogResult.OK}
            End Select
            For Each R In Results
                Dim B As New Button With {.Text = R.ToString, .DialogResult = R}
                P.Controls.Add(B)
                If R = DialogResult.Cancel Or R = DialogResult.No Then F.CancelButton = B
                If R = DialogResult.OK Or R = DialogResult.Yes Then F.AcceptButton = B
            Next
            F.Controls.Add(L)
            F.Controls.Add(P)
            ' Sized from the text wrapped at 480 points, the buttons' row below (a form sized by
            ' AutoSize shrinks to nothing under Mono).
            Dim TextSize As Size = L.GetPreferredSize(New Size(480, 0))
            F.ClientSize = New Size(Math.Max(Math.Min(TextSize.Width, 504), 90 * Results.Length + 24), TextSize.Height + P.Height)
            Dim T As New Timer
            If Counter > 0 Then
                T.Interval = Counter * 1000
                AddHandler T.Tick, Sub()
                                       T.Stop()
                                       F.DialogResult = DefAction
                                   End Sub
                T.Start()
            End If
            Dim Res = F.ShowDialog()
            T.Dispose()
            Return Res = DialogResult.OK Or Res = DialogResult.Yes
        End Using
    End Function

    ''' <summary>
    ''' The filter-order window (FilterConf): which filters the client list's filter panel offers
    ''' (MyParams.FilterConfigArr), and in what order.
    ''' </summary>
    Friend Sub ConfigureFilters()
        Try
            Dim cfg As New FilterConf
            ' Each row's original position serves as its filter ID.
            For i = 0 To cfg.ColumnsList.Items.Count - 1
                cfg.ColumnsList.Items(i).Tag = i
            Next
            For i = 0 To cfg.ColumnsList.Items.Count - 1
                For m = 0 To MyParams.FilterConfigArr.Count - 1
                    If MyParams.FilterConfigArr(m).FilterID = cfg.ColumnsList.Items(i).Tag Then
                        With cfg.ColumnsList
                            .Items(i).Checked = MyParams.FilterConfigArr(m).FilterEnabled
                            ' Move the row to its saved position by inserting a copy at that index
                            ' and removing the original.
                            If .Items(i).Index <> m Then
                                Dim LVV As ListViewItem = .Items(i)
                                .Items.Insert(m, .Items(i).Clone)
                                LVV.Remove()
                            End If
                        End With
                    End If
                Next
            Next
            If cfg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Try
                    ' On OK, the saved settings are rebuilt in the order shown, keeping each row's
                    ' ID and checked state.
                    MyParams.FilterConfigArr.Clear()
                    For i = 0 To cfg.ColumnsList.Items.Count - 1
                        MyParams.FilterConfigArr.Add(New Settings.FilterConfInfo(CByte(cfg.ColumnsList.Items(i).Tag), cfg.ColumnsList.Items(i).Checked))
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try
            End If
            cfg.Dispose()
            cfg = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The standard arrow of SetSystemCursor.
    ''' </summary>
    Friend Const OCR_NORMAL As Integer = 32512

    ''' <summary>
    ''' The clipboard needs an STA thread, so the copy runs on its own STA thread whatever the
    ''' caller's apartment. It is a foreground thread, so the process does not exit before the copy
    ''' finishes. The method returns before the copy is done.
    ''' </summary>
    Friend Sub CopyToClipboard(ByVal Text As String)
        Try
            Dim clipt As ClipboardClass = New ClipboardClass(Text)
            Dim clipThread As Threading.Thread = New Threading.Thread(New Threading.ThreadStart(AddressOf clipt.Go))
            clipThread.SetApartmentState(Threading.ApartmentState.STA)
            clipThread.IsBackground = False
            clipThread.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Puts a text on the clipboard from its own STA thread (CopyToClipboard).
    ''' </summary>
    Friend Class ClipboardClass
        Private ReadOnly Text As String

        Friend Sub New(Text_ As String)
            Text = Text_
        End Sub

        Friend Sub Go()
            Try
                Clipboard.SetText(Text)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' A menu window made ahead, taken by the next menu that opens.
    ''' </summary>
    Friend SlowForms_MenuForm As MenuForm

    ''' <summary>
    ''' The client-list filter: GUIDs of the ticked tariffs, groups, money accounts and services,
    ''' indices of the ticked connections (routers) and the ticked conditions.
    ''' </summary>
    Friend Class FilterInfo
        Friend Tarifs As New List(Of Long)
        Friend Groups As New List(Of Long)
        Friend GroupsAcc As New List(Of Long)
        Friend Services As New List(Of Long)
        Friend Connections As New List(Of Integer)
        Friend Archive As Boolean
        Friend Reserved As Boolean
        Friend Stopped As Boolean
        Friend Masters As Boolean
        Friend LastUsers As Boolean
        Friend WithPersonalFee As Boolean
        Friend WithPersonalCredit As Boolean
        Friend WithTurbo As Boolean
        Friend WithDelauedFee As Boolean
        Friend WithDelauedFeeAuto As Boolean
        Friend WithPersSpeedLimit As Boolean
    End Class
    ''' <summary>
    ''' Stops a list box from changing its choice when the mouse wheel turns over it. VisibleHeight
    ''' is the height of the part of the window the list lies in, as the callers pass it; the
    ''' wheel event is marked handled whatever it is.
    ''' </summary>
    Friend Sub StopComboScroll(VisibleHeight As Integer, e As MouseEventArgs)
        Dim HE As HandledMouseEventArgs = TryCast(e, HandledMouseEventArgs)
        If Not IsNothing(HE) Then HE.Handled = True
    End Sub

    ''' <summary>
    ''' Joins with "/|\" and no trailing separator: {"a","b"} gives "a/|\b", and an empty array
    ''' gives "". A Nothing item throws, so the whole result becomes "".
    ''' </summary>
    Friend Function ArrToStr(Arr As String()) As String
        Try
            Dim RetValue As String = ""
            For i As Integer = 0 To Arr.Length - 1
                RetValue = RetValue & Arr(i).ToString & If(i < Arr.Length - 1, "/|\", "")
            Next
            Return RetValue
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    Friend Function ArrToStr(Arr As Integer()) As String
        Try
            Dim RetValue As String = ""
            For i As Integer = 0 To Arr.Length - 1

                If IsNothing(Arr(i)) Then Arr(i) = ""
                RetValue = RetValue & Arr(i).ToString & If(i < Arr.Length - 1, "/|\", "")
            Next
            Return RetValue
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The SMS and messenger settings as the fields of SET_SMS_PARAMS (without the verb), joined by
    ''' Chr(1): what the server sends (GET_SMS_PARAMS) and the SMS settings window sends back.
    ''' Booleans go out through Int, so True is sent as "-1" and False as "0"; CBool on the
    ''' receiving side turns "-1" back into True. Position 5 carries SMSSenderName, which the
    ''' setter does not read. Positions 20 and 24 are always empty, so the positions after them
    ''' stay aligned with the setter's indexes.
    ''' </summary>
    Friend Function SMSParamsText() As String
        Return Int(MyParams.SMSInformer.UseSMSInformer) & Chr(1) & Int(MyParams.SMSInformer.UseDateAlarmCheck) & Chr(1) & Int(MyParams.SMSInformer.UseMoneyAlarmCheck) & Chr(1) & Int(MyParams.SMSInformer.UseSMSInformerWithAddCash) & Chr(1) & MyParams.SMSInformer.SMSSenderName & Chr(1) & MyParams.SMSInformer.SMSSendPeriod & Chr(1) & MyParams.SMSInformer.SMSSendPeriod2 & Chr(1) & ArrToStr(MyParams.SMSInformer.SMSInformerTextCash) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMSInformerAddCashText) & Chr(1) & Int(MyParams.SMSInformer.UseDelayedFeeSMS) & Chr(1) & Int(MyParams.SMSInformer.UseDelayedFeeEndSMS) & Chr(1) & ArrToStr(MyParams.SMSInformer.DelayedFeeSMSText) & Chr(1) & ArrToStr(MyParams.SMSInformer.DelayedFeeEndSMSText) & Chr(1) & MyParams.SMSInformer.SendStartHour & Chr(1) & MyParams.SMSInformer.SendStopHour & Chr(1) & MyParams.SMSInformer.MinBal & Chr(1) & MyParams.SMSInformer.MinBal2 & Chr(1) & MyParams.SMSInformer.SendInSleepTime & Chr(1) & MyParams.SMSInformer.NoSMSifAgent & Chr(1) & Chr(1) & Int(MyParams.SMS_ToArchive) & Chr(1) & Int(MyParams.AutoSMSservice) & Chr(1) & Int(MyParams.AllSMSTranslit) & Chr(1) & "" & Chr(1) & Int(MyParams.SMSInformer.DelayedFeeEndSMSifNoMoney) & Chr(1) & ArrToStr(MyParams.SMSInformer.ChangeTelText) & Chr(1) & Int(MyParams.AutoEmailService) & Chr(1) & ArrToStr(MyParams.SMSInformer.Signature) & Chr(1) & MyParams.SMS_Tel_RemovePrefix & Chr(1) & MyParams.SMS_Tel_AddPrefix & Chr(1) & MyParams.SMS_Send_Interval & Chr(1) & MyParams.SMSInformer.MinSMSsumm & Chr(1) & Int(MyParams.AutoRecheckUsersMobTel) & Chr(1) & MyParams.AutoRecheckUsersMobTelInterval & Chr(1) & Int(MyParams.UseTelegramMessages) & Chr(1) & MyParams.TelegramHelloMessage & Chr(1) & Int(MyParams.UseMaskedTel) & Chr(1) & MyParams.TelPattern & Chr(1) & MyParams.TelPlaceholder & Chr(1) & MyParams.TelInputSlot & Chr(1) & Int(MyParams.SMSOnlyToMessangers) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMSInformerTextCash2) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMSInformerAddCashText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.DelayedFeeSMSText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.DelayedFeeEndSMSText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.Signature2) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMS_ToArchiveText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMS_FromArchiveText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.RestorePassSMSText) & Chr(1) & ArrToStr(MyParams.SMSInformer.RestorePassSMSText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMSInformerTextCash3) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMSInformerAddCashText3) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMS_ToArchiveText3) & Chr(1) & ArrToStr(MyParams.SMSInformer.SMS_FromArchiveText3) & Chr(1) & ArrToStr(MyParams.SMSInformer.DelayedFeeSMSText3) & Chr(1) & ArrToStr(MyParams.SMSInformer.DelayedFeeEndSMSText3) & Chr(1) & ArrToStr(MyParams.SMSInformer.RestorePassEmailText3) & Chr(1) & ArrToStr(MyParams.SMSInformer.CreateClientEmailText3) & Chr(1) & MyParams.SmsErrorThreshold & Chr(1) & Int(MyParams.SMSInformer.UseStartClientSMS) & Chr(1) & ArrToStr(MyParams.SMSInformer.StartClientSMSText) & Chr(1) & ArrToStr(MyParams.SMSInformer.StartClientSMSText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.StartClientSMSText3) & Chr(1) & Int(MyParams.SMSInformer.UseStopClientSMS) & Chr(1) & ArrToStr(MyParams.SMSInformer.StopClientSMSText) & Chr(1) & ArrToStr(MyParams.SMSInformer.StopClientSMSText2) & Chr(1) & ArrToStr(MyParams.SMSInformer.StopClientSMSText3) & Chr(1) & Int(MyParams.SMSInformer.AllLanguagesOneText) & Chr(1) & Int(MyParams.AlwaysSMS)
    End Function

#Region "Host names of the flows"
    ''' <summary>
    ''' The host name of a dotted IPv4 address from ResolveCache; an address not resolved yet is
    ''' looked up now and kept in the cache, unless OnlyCached, which gives "" then. "" also for
    ''' a text that is no IPv4 address or an address without a name.
    ''' </summary>
    Friend Function GetCachedHost(IPText As String, OnlyCached As Boolean) As String
        Try
            Dim Addr As Net.IPAddress = Nothing
            If Not Net.IPAddress.TryParse(IPText, Addr) OrElse Addr.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then Return ""
            Dim Bytes As Byte() = Addr.GetAddressBytes
            Array.Reverse(Bytes)
            Dim IP As Integer = BitConverter.ToInt32(Bytes, 0)
            Dim Item As HostItem
            SyncLock ResolveCache
                Item = FindInResolveCache(ResolveCache, IP, ResolveCache.Count / 2, ResolveCache.Count / 2, ResolveCache.Count - 1, 0, 0)
                If IsNothing(Item) Then
                    If OnlyCached Then Return ""
                    Item = New HostItem(IP, Bytes, Nothing)
                    Item.InsertInCache(True)
                End If
            End SyncLock
            If Not Item.Finished Then
                If OnlyCached Then Return ""
                Item.Host = ReverseIPLookup2(Addr.ToString, Nothing)
                Item.ResolveTime = Now
                Item.Finished = True
            End If
            Return If(Item.Host, "")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Finds the host of an address in the cache, or Nothing. The search halves the range
    ''' MinIndex..MaxIndex around Center; the caller holds the cache's lock.
    ''' </summary>
    Friend Function FindInResolveCache(Cache As List(Of HostItem), IP As Integer, Center As Integer, HalfStep As Integer, MaxIndex As Integer, MinIndex As Integer, Depth As Integer) As HostItem
        Try
            Dim Lo As Integer = Math.Max(MinIndex, 0), Hi As Integer = Math.Min(MaxIndex, Cache.Count - 1)
            While Lo <= Hi
                Dim Mid As Integer = (Lo + Hi) \ 2
                Dim Item As HostItem = Cache(Mid)
                If Item.IP = IP Then Return Item
                If Item.IP < IP Then Lo = Mid + 1 Else Hi = Mid - 1
            End While
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Colours an SMS card name field: bad when empty or when a card has that name already.
    ''' </summary>
    Friend Sub CheckCardName(sender As Object)
        Try
            Dim T As String = CStr(sender.Text).Trim
            sender.ForeColor = If(T.Length = 0 OrElse MyParams.SMSCards.Exists(Function(C) C.CardName = T), Bad_Data_Color, Good_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Colours an SMS card's login field: bad when empty.
    ''' </summary>
    Friend Sub CheckSMSCard(Box As TextBox)
        Box.ForeColor = If(Box.Text.Trim.Length = 0, Bad_Data_Color, Good_Data_Color)
    End Sub

    ''' <summary>
    ''' Base64 of the bytes.
    ''' </summary>
    Friend Function GenerateBASE64_2byte(SourceBytes As Byte()) As String
        Return Convert.ToBase64String(SourceBytes)
    End Function

    ''' <summary>
    ''' A tool strip's text box keeps the width its form's resources give it: Mono's tool strip lays
    ''' a text box out at its text's width (nothing while it is empty).
    ''' </summary>
    Friend Sub KeepResourceWidth(Box As ToolStripTextBox, FormType As Type)
        Box.TextBox.MinimumSize = CType(New ComponentModel.ComponentResourceManager(FormType).GetObject(Box.Name & ".Size"), Size)
    End Sub

    ''' <summary>
    ''' The foreground window (user32); outside Windows the program's active form (Core_Unix).
    ''' </summary>
    Friend Function GetForegroundWindow() As IntPtr
        Return If(IsWin(), GetForegroundWindowWin(), Core_Unix.ActiveFormHandle())
    End Function

    ''' <summary>
    ''' The window's screen rectangle (user32); outside Windows the control's own (Core_Unix).
    ''' </summary>
    Friend Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As Rectangle) As Integer
        Return If(IsWin(), GetWindowRectWin(hWnd, lpRect), Core_Unix.WindowRect(hWnd, lpRect))
    End Function

    ''' <summary>
    ''' Indexes for GetSystemMetrics (Win32): heights of the caption and of the window frame.
    ''' </summary>
    Friend Enum SystemMetric
        SM_CYCAPTION = 4
        SM_CYFRAME = 33
        SM_CYSIZEFRAME = 33
    End Enum

    ''' <summary>
    ''' LogPixels 96 is 100 %; 144 gives DPI_Scale 1.5 and DPI_Scale_R 0.667. Above 288 DPI (scale
    ''' over 3) both reset to 1.
    ''' </summary>
    Friend Sub GetDPIscale()
        Try
            Dim DPI As Integer = CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop", "LogPixels", 96))
            DPI_Scale = CSng((DPI / 96))
            DPI_Scale_R = CSng(96 / DPI)
            If DPI_Scale > 3 Then
                DPI_Scale = 1
                DPI_Scale_R = 1
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
