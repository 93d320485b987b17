' Handles a click on the AddUsr form's value-helper button and picks a branch from the field type
' stored in the button's Tag. Each branch fills FieldValueBox by its own route: a calendar dialog,
' an external map page whose answer is polled from a workparams row, a free-IP lookup, a MAC
' lookup through a neighbouring IP field, a stock picker window, or a file upload into the objects
' table. Most branches finish by calling sender.SaveFieldValue. The GPS and stock branches wait in
' DoEvents loops so the UI keeps running while they wait. A final block resets the cursor and
' re-enables the form.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Ionic.Zip
Imports MessagingToolkit.QRCode.Codec
Imports MySqlConnector
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZedGraph
Imports System.Security.Cryptography


Partial Module Core


    ''' <summary>
    ''' sender is the AddUsr form itself, not the button. The outer Try only logs exceptions and
    ''' shows no message; the File branch catches its own errors and also shows them to the user.
    ''' </summary>
    Friend Sub AddUsr_SetFieldDate_Click(sender As AddUsr, e As EventArgs)

        Try
            ' The Tag is converted with CInt, so it must hold a number matching a FieldTypeInfo
            ' value. Any other number matches no branch and goes straight to the cleanup block.
            Select Case CInt(sender.SetFieldDate.Tag)
                Case FieldTypeInfo.DateValue
                    Dim setdate As New CelendarFRM
                    ' The dialog opens on the date already in the box if that text parses as a
                    ' date. Otherwise it opens on today.
                    If IsDate(sender.FieldValueBox.Text) Then setdate.SetTime(CDate(sender.FieldValueBox.Text), False) Else setdate.MonthCalendar1.SetDate(Today)
                    ' The result is the selection's start date plus " HH:MM". The Replace removes
                    ' a midnight suffix, so a time of 00:00 stores only the date, while 14:30
                    ' stores the date followed by " 14:30". A cancelled dialog leaves the text
                    ' unchanged.
                    If setdate.ShowDialog() = DialogResult.OK Then sender.FieldValueBox.Text = CStr(setdate.MonthCalendar1.SelectionRange.Start) & (" " & setdate.HH.Text & ":" & setdate.MM.Text).Replace(" " & "00:00", "")
                    setdate.Dispose()
                    setdate = Nothing

                    ' This save runs whether the dialog returned OK or not.
                    sender.SaveFieldValue(False, True, False, False)

                Case FieldTypeInfo.GPS_Coords
                    ' A pay-site address shorter than 9 characters after trimming counts as unset.
                    ' The user is warned and the main form's first info tab opens instead of the
                    ' map.
                    If MyParams.PaySite.Trim.Length < 9 Then
                        GetYesOrNo(Strings(1403), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                        MainFRM.Show_ToolStripButton1_Click(MyConfig_new.WhatAutoOpenInfo.FirstTab)
                        Exit Sub
                    End If
                    Dim GPSmap As New Process
                    Dim UniqRnd As Int32 = -1
                    ' GetRandomString with ten digit characters yields five digits, 00000 to
                    ' 99999, and the loop rerolls until the value lies in 1025..65025. For
                    ' example, "00731" becomes 731 and is rejected, while "40213" is kept. The
                    ' number is sent as p and names the workparams row WAITER_MAP_<n> that is
                    ' polled below.
                    Do
                        UniqRnd = CInt(GetRandomString(5, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                    Loop Until UniqRnd >= 1025 And UniqRnd <= 65025
                    ' GetingData serves as the wait window, and its Cancel flag ends the polling
                    ' loop. The form is disabled until the re-enable after polling.
                    sender.GD = New GetingData
                    sender.GD.TopMost = False
                    sender.GD.Show()
                    sender.Enabled = False
                    Dim incity As String = "Москва"
                    ' With a selected user, the city comes from the first four address components
                    ' in ADR_LBL.Tag, but only when the first one is not -1. Otherwise all users
                    ' are scanned from last to first with no early exit. Each full match
                    ' overwrites incity, so the lowest-index user whose four components are all
                    ' set decides the result.
                    If sender.SelectedUsers.Count > 0 Then 'Найдем пользователя с адресом
                        If sender.ADR_LBL.Tag(0) > -1 Then incity = GetAddressFromComponentsForURL(New Long() {sender.ADR_LBL.Tag(0), sender.ADR_LBL.Tag(1), sender.ADR_LBL.Tag(2), sender.ADR_LBL.Tag(3), -1, -1, -1, -1}, True)
                    Else
                        For i As Int32 = UsersArray.Count - 1 To 0 Step -1
                            Dim usr As User = UsersArray(i)
                            With usr.PersonalInfo
                                Dim adrcom() As Long = .AddressComponents
                                If adrcom(0) > -1 And adrcom(1) > -1 And adrcom(2) > -1 And adrcom(3) > -1 Then
                                    incity = GetAddressFromComponentsForURL(New Long() {adrcom(0), adrcom(1), adrcom(2), adrcom(3), -1, -1, -1, -1}, True)
                                End If
                            End With
                        Next
                    End If

                    ' An empty address string falls back to the hard-coded default city.
                    If incity.Length = 0 Then incity = "Москва"

                    ' GetCoordsFromField returns the coordinates in element 0 and a colour list in
                    ' element 1. The colour list is added to the URL only when it is non-empty
                    ' after trimming.
                    Dim tmpstr() As String = GetCoordsFromField(sender.FieldValueBox.Text)
                    Dim coords As String = tmpstr(0)
                    Dim dstcolors As String = tmpstr(1).Trim
                    Dim usrpar As String = ""
                    If sender.SelectedUsers.Count > 0 Then usrpar = "&parent2=" & sender.SelectedUsers(0).Autorize.ShortGUID
                    ' ss is the lowercase MD5 of the cashier login, the SHA1 of the cashier
                    ' password and the secret parameter, joined in that order. It travels in the
                    ' URL with secret_login.
                    Dim ss As String = GenerateMD5_UTF8(MyCashier.CashierLogin & SHA1(MyCashier.CashierPassword) & MyParams.MikroBILL_Secret).ToLower
                    ' This makes sure ParentArray has at least one element, defaulting to {"0"}.
                    ' ParentArray(0) is read just below and placed in the URL as fieldtype.
                    If Not IsArray(sender.LastField.ParentArray) Then
                        sender.LastField.ParentArray = New String() {0}
                    ElseIf sender.LastField.ParentArray.Length = 0 Then
                        sender.LastField.ParentArray = New String() {0}
                    End If
                    ' The warning appears when ParentArray(0) is above 1 and the activation flags
                    ' match. The map launch continues afterwards.
                    If Not MyParams.Activation.NoProblemStock And MyParams.Activation.NoProblem And CInt(sender.LastField.ParentArray(0)) > 1 Then GetYesOrNo(Strings(1661), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                    Dim CurFieldTrimmed As String = If(sender.CurField.Trim.Length > 0, sender.CurField, "Unnamed field")
                    ' A Process whose FileName is a URL is handed to the shell, so the page opens
                    ' in the default browser.
                    GPSmap.StartInfo.FileName = MyParams.PaySite.TrimEnd(CChar("/")) & "/map/objects.php?secret2=" & MyParams.MikroBILL_Secret & "&addr=" & Uri.EscapeDataString(incity) & "&p=" & UniqRnd & "&fieldname=" & Uri.EscapeDataString(sender.CurField) & "&fieldguid=" & Uri.EscapeDataString(sender.LastField.GUID) & "&coords=" & coords & "&secret_login=" & MyCashier.CashierLogin & "&secret=" & ss & "&fieldtype=" & sender.LastField.ParentArray(0) & usrpar & If(dstcolors.Length > 0, "&dstcolors=" & Uri.EscapeDataString(dstcolors), "")
                    GPSmap.Start()
                    ' The loop ends on any of three events: Wait is set to False elsewhere,
                    ' GD.Cancel becomes True, or the WAITER_MAP row appears.
                    sender.Wait = True
                    Dim TickToRefresh As Int32 = 0
                    ' If the database check fails, there is no polling and no row cleanup, and the
                    ' branch goes directly to applying WaitValue.
                    If CheckDB(sender.SQLobj, sender.NowClosing) Then
                        While sender.Wait = True And sender.GD.Cancel = False
                            Thread.Sleep(10)
                            Application.DoEvents()
                            ' TickToRefresh cycles 0..5 and the query runs only at 5. The database
                            ' is therefore hit on one pass in six, about every 60 ms plus DoEvents
                            ' time.
                            If TickToRefresh = 5 Then
                                Dim FieldExists As List(Of Object()) = sender.SQLobj.ReadSQLQuery("SELECT `param_value` FROM `workparams` WHERE `param_name` = 'WAITER_MAP_" & UniqRnd & "';", False)
                                If FieldExists.Count > 0 Then
                                    Try
                                        ' Ctrl+W goes to whichever window has focus, which in
                                        ' common browsers closes the current tab. A failure here
                                        ' is only logged.
                                        SendKeys.SendWait("^w")
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False)
                                    End Try
                                    Try
                                        ' A value containing "close/" leaves WaitValue untouched.
                                        ' Otherwise the text between "go/" and "/end" is split on
                                        ' ';' and rearranged as "third (first;second)". For
                                        ' example, "go/55.7;37.6;Point/end" gives "Point
                                        ' (55.7;37.6)". Fewer than three parts throws, and the
                                        ' error is logged.
                                        If Not FieldExists(0)(0).Contains(("close/")) Then
                                            ' InStr is 1-based, so in Mid the +3 skips the "go/"
                                            ' marker. The length DightEnd - DightStart - 3 stops
                                            ' just before "/end".
                                            Dim DightStart As Int32 = InStr(FieldExists(0)(0), "go/", 0)
                                            If DightStart > 1 Then
                                                Dim DightEnd As Int32 = InStr(DightStart, FieldExists(0)(0), "/end", 0)
                                                If DightEnd > 1 Then
                                                    Dim WaitVal As String = Mid(FieldExists(0)(0), DightStart + 3, DightEnd - DightStart - 3).Trim
                                                    Dim WaitArr() As String = WaitVal.Split(";")
                                                    sender.WaitValue = WaitArr(2) & " (" & WaitArr(0) & ";" & WaitArr(1) & ")"
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False)
                                    End Try
                                    Exit While
                                End If
                            End If
                            TickToRefresh += 1
                            If TickToRefresh > 5 Then TickToRefresh = 0
                        End While
                        Application.DoEvents()
                        ' The handshake row is deleted once the loop ends, whether it was found or
                        ' the wait was cancelled.
                        sender.SQLobj.ReadSQLQuery("DELETE FROM `workparams` WHERE `param_name` = 'WAITER_MAP_" & UniqRnd & "';", False)
                    End If
                    ' The polled value is written to the box only when the wait window was not
                    ' cancelled and WaitValue is set.
                    If sender.GD.Cancel = False Then
                        If Not IsNothing(sender.WaitValue) Then
                            sender.FieldValueBox.Text = sender.WaitValue
                        End If
                    End If
                    sender.GD.Dispose()
                    sender.GD = Nothing
                    sender.Enabled = True
                    ' The brief DoEvents/Sleep loop of about 55 ms runs before AppActivate
                    ' activates the form by its window title, taking focus back from the browser.
                    ' Errors here are ignored.
                    Try
                        For i1 As Int32 = 0 To 4
                            Application.DoEvents()
                            Thread.Sleep(11)
                        Next
                        AppActivate(sender.Text)
                        sender.BringToFront()
                    Catch ex As Exception
                    End Try
                    sender.SaveFieldValue(False, True, False, False)

                Case FieldTypeInfo.IP_Address
                    ' The button stays disabled during the lookup so repeated clicks cannot start
                    ' overlapping lookups.
                    sender.SetFieldDate.Enabled = False
                    Dim SelectedPoolGUID As Long = 0
                    If Not IsNothing(sender.LastField) Then
                        ' ParentArray(0) is read as a pool GUID. When no matching pool is found,
                        ' SelectedPoolGUID stays 0 for the lookup.
                        Dim LastPool As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(CLng(sender.LastField.ParentArray(0)))
                        If Not IsNothing(LastPool) Then SelectedPoolGUID = LastPool.GUID
                    End If
                    ' FieldIPind is passed into the lookup and incremented after each usable
                    ' result, so the next click starts from an advanced index.
                    Dim IPaddr As String = GetFirstFreeIP(True, SelectedPoolGUID, sender.FieldIPind, Nothing, Nothing, Nothing, "", -1, False)
                    If IsNothing(IPaddr) Then IPaddr = ""
                    sender.SetFieldDate.Enabled = True
                    If IPaddr.Length > 6 Then
                        sender.FieldIPind += 1
                        If IPaddr <> sender.FieldValueBox.Text Then

                            ' When the box already holds more than 6 characters that are not
                            ' coloured Bad_Data_Color, the user must confirm before it is
                            ' overwritten. Shorter or bad-coloured text is replaced silently.
                            If (sender.FieldValueBox.Text.Length > 6 And sender.FieldValueBox.ForeColor <> Bad_Data_Color) Then
                                If GetYesOrNo(Strings(305), "", MsgBoxStyle.OkCancel, -1, False, DialogResult.OK) Then
                                    sender.FieldValueBox.Text = IPaddr
                                End If
                            Else
                                sender.FieldValueBox.Text = IPaddr
                            End If

                        End If
                    End If

                    sender.SaveFieldValue(False, True, True, False)

                Case FieldTypeInfo.MAC_Address
                    sender.SetFieldDate.Enabled = False
                    ' FieldValueBox.Tag holds the definition of the field being edited.
                    Dim ThisField As Settings.Fields = CType(sender.FieldValueBox.Tag, Settings.Fields)
                    Dim IPfield As Settings.Fields = Nothing

                    'Let's find nearest before field with type IP
                    Dim InField As Int32 = sender.MyFieldsList.IndexOf(ThisField) - 1
                    ' Positions are mapped through FieldsLayoutList to find the nearest IP field
                    ' before this one, then after it. If ThisField is not in the list, IndexOf
                    ' gives -1: the backward loop does not run and the forward search starts at 0.
                    For i As Int32 = InField To 0 Step -1
                        If sender.MyFieldsList(sender.FieldsLayoutList(i)).FieldType = FieldTypeInfo.IP_Address Then 'IP-address
                            IPfield = sender.MyFieldsList(sender.FieldsLayoutList(i))
                            Exit For
                        End If
                    Next

                    'If no IP in before then try to find nearest after
                    If IsNothing(IPfield) Then
                        For i As Int32 = sender.MyFieldsList.IndexOf(ThisField) + 1 To sender.MyFieldsList.Count - 1
                            If sender.MyFieldsList(sender.FieldsLayoutList(i)).FieldType = FieldTypeInfo.IP_Address Then 'IP-address
                                IPfield = sender.MyFieldsList(sender.FieldsLayoutList(i))
                                Exit For
                            End If
                        Next
                    End If

                    If Not IsNothing(IPfield) Then
                        Dim IPfieldValue As String = ""
                        ' The IP value comes from the stored values in sender.Fields, matched by
                        ' the IP field's GUID. An empty value means no lookup and no save.
                        Dim IPfieldValue2 As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInList(sender.Fields, IPfield.GUID)
                        If Not IsNothing(IPfieldValue2) Then IPfieldValue = IPfieldValue2.FieldValue.ToString

                        If IPfieldValue.Length > 0 Then

                            Dim MAC As String = GetMac(IPfieldValue, New User, True)
                            If IsNothing(MAC) Then MAC = ""
                            sender.SetFieldDate.Enabled = True
                            ' The MAC is written only when the lookup returned more than 6
                            ' characters that differ from the current text.
                            If MAC.Length > 6 Then
                                If MAC <> sender.FieldValueBox.Text Then
                                    sender.FieldValueBox.Text = MAC
                                End If
                            End If

                            sender.SaveFieldValue(False, True, True, False)

                        End If

                    End If
                    ' This re-enables the button on every MAC path, including when no IP field or
                    ' IP value was found.
                    sender.SetFieldDate.Enabled = True

                Case FieldTypeInfo.Stock
                    sender.SetFieldDate.Enabled = False
                    ' Stock data is re-read before the picker is built so balances are current.
                    ReadStock(sender.SQLobj, False, Nothing, sender.NowClosing)
                    Dim StockWin As New SkladMenu
                    StockWin.StockList.Columns.Clear()

                    ' The stock type comes from ParentArray(0). If it is not found, Exit Sub
                    ' leaves the method before the final cleanup; this path re-enables the button
                    ' itself.
                    If IsArray(sender.LastField.ParentArray) Then sender.LastType = FindIndexCore.FindStockType(CLng(sender.LastField.ParentArray(0)), -1)
                    If IsNothing(sender.LastType) Then
                        GetYesOrNo("Object not found!", "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                        StockWin.Dispose()
                        sender.SetFieldDate.Enabled = True
                        Exit Sub
                    End If
                    StockWin.StockType = sender.LastType
                    'Найдем значение
                    Dim HasItem As Boolean = False
                    ' The stored value is expected as an array where element 1 is the item ID and
                    ' element 2 is the previous count. The count and the item's balance are
                    ' preloaded only for non-countable types.
                    Dim FieldVal2 As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInList(sender.Fields, sender.LastField.GUID)

                    StockWin.ChangedFields = sender.ChangedFields2
                    If Not IsNothing(FieldVal2) Then
                        If sender.SelectedUsers.Count > 0 Then
                            If Not IsNothing(FieldVal2) Then StockWin.ParentObj = sender.SelectedUsers(0).Autorize.ShortGUID
                        End If
                        If IsArray(FieldVal2.FieldValue) Then
                            If FieldVal2.FieldValue.length > 1 Then
                                StockWin.ItemID = FieldVal2.FieldValue(1)
                                If Not sender.LastType.Countable Then
                                    If FieldVal2.FieldValue.length > 2 Then StockWin.PrevCount = FieldVal2.FieldValue(2)
                                    HasItem = True
                                    StockWin.SelectedItem = FindIndexCore.FindStockItems(FieldVal2.FieldValue(1))
                                    If Not IsNothing(StockWin.SelectedItem) Then
                                        StockWin.QLabel2.Text = StockWin.SelectedItem.Balance
                                        StockWin.QuantityText_TextChanged(StockWin.QuantityText, Nothing)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'Настроим столбцы
                    Dim EndWidth As Int32 = 0 'Ширина окна (по ширине первого столбца)
                    ' HalfWidth starts from User_BillState and then collects every column width,
                    ' so it ends up as the total window width.
                    Dim HalfWidth As Int32 = User_BillState
                    EndWidth += TextRenderer.MeasureText(Strings(1551), StockWin.StockList.Font).Width + 7 'Название
                    ' The name column gets the measured text width plus 7, and values below 135
                    ' become 135 while values above 155 become 150. For example, a measured width
                    ' of 160 gives 167, which becomes 150; a measured width of 140 gives 147,
                    ' which is kept.
                    If EndWidth < 135 Then EndWidth = 135 Else If EndWidth > 155 Then EndWidth = 150
                    StockWin.StockList.Columns.Add(Strings(1551), EndWidth)
                    HalfWidth += EndWidth
                    ' Only non-countable types get a balance column, with a minimum width of 95.
                    If Not sender.LastType.Countable Then
                        Dim EndWidth2 As Int32 = TextRenderer.MeasureText(Strings(1574), StockWin.StockList.Font).Width + 7 'Остаток
                        If EndWidth2 < 95 Then EndWidth2 = 95 Else If EndWidth2 > 155 Then EndWidth2 = 150
                        StockWin.StockList.Columns.Add(Strings(1574), EndWidth2) 'Остаток
                        HalfWidth += EndWidth2
                    End If

                    For Each fld As Settings.Fields In sender.LastType.Fields
                        Dim EndWidth2 As Int32 = TextRenderer.MeasureText(fld.FieldName, StockWin.StockList.Font).Width + 4
                        ' Each column for a stock-type field gets its caption width plus 4,
                        ' clamped to 105..150.
                        If EndWidth2 < 105 Then EndWidth2 = 105 Else If EndWidth2 > 150 Then EndWidth2 = 150
                        StockWin.StockList.Columns.Add(fld.FieldName, EndWidth2)
                        HalfWidth += EndWidth2
                    Next
                    ' The total window width is capped at 640 pixels.
                    If HalfWidth > 640 Then HalfWidth = 640
                    Dim mousePosition_X As Point = Cursor.Position
                    mousePosition_X.X = CInt(mousePosition_X.X - (HalfWidth / 2))

                    ' Multiplying the height by width/height makes the height roughly equal to the
                    ' width. For example, a width of 400 with a height of 300 gives a factor of
                    ' about 1.33, and the height becomes 400.
                    Dim growfactor As Single = HalfWidth / StockWin.Height

                    StockWin.Height *= growfactor

                    ' The window is centred on the cursor: X moves left by half the width and Y
                    ' moves up by half the new height.
                    mousePosition_X.Y = CInt(mousePosition_X.Y - (StockWin.Height / 2))
                    StockWin.Width = HalfWidth
                    StockWin.ParentFiledGUID = sender.LastField.GUID
                    StockWin.Location = mousePosition_X
                    ' The Prev* values capture the window's initial geometry after it has been
                    ' positioned.
                    StockWin.PrevWidth = StockWin.Width
                    StockWin.PrevHeight = StockWin.Height
                    StockWin.PrevLeft = StockWin.Left
                    StockWin.PrevTop = StockWin.Top
                    sender.SetFieldDate.Enabled = True
                    ' For a non-countable type that already has an item, the quantity controls are
                    ' shown before the window opens.
                    If Not sender.LastType.Countable And HasItem Then StockWin.ShowQuantity()
                    StockWin.Show()
                    ' A random 10-digit title is set after Show so AppActivate can find this
                    ' window by a unique title.
                    StockWin.Text = GetRandomString(10, {"0", "1", "2", "3", "4", "5", "6", "7",
                                                  "8", "9"})
                    AppActivate(StockWin.Text)
                    ' The picker is modeless, so this loop pumps messages until it hides.
                    While StockWin.Visible = True
                        Thread.Sleep(1)
                        Application.DoEvents()
                    End While
                    If StockWin.DialogResult = DialogResult.OK Then
                        Dim ItemSelect As ListViewItem = StockWin.StockList.Items(StockWin.SelArr(0))
                        Dim StockInfoPar As Settings.StockItemInfo = CType(ItemSelect.Tag, Settings.StockItemInfo)

                        If Not sender.LastType.Countable Then sender.WaitValue3 = StockWin.SavedCount
                        If Not IsNothing(StockWin.SelArr) Then
                            If StockWin.SelArr.Length > 0 Then
                                Dim wait2 As String = ""
                                ' The item name is in subitem 1 for countable types and in subitem
                                ' 2 for others, skipping the balance column. It is read only when
                                ' the row has more than 2 subitems.
                                If ItemSelect.SubItems.Count > 2 Then wait2 = ItemSelect.SubItems(1 + If(sender.LastType.Countable, 0, 1)).Text '[Доступное рабочее поле] 27/09/2019
                                Dim Lineyu As String = " - " '[Доступное рабочее поле] 12/07/2021
                                If wait2.Trim.Length = 0 Then Lineyu = ""
                                ' A countable type displays "[name]". Other types display "[name -
                                ' count unit]", and the " - " is dropped when the name is blank.
                                sender.FieldValueBox.Text = "[" & If(sender.LastType.Countable, wait2, wait2 & Lineyu & sender.WaitValue3 & " " & sender.LastType.MeasureName) & "]" 'Бывает исключение по пустому значению

                                sender.WaitValue = If(sender.LastType.Countable, wait2, wait2 & Lineyu & sender.WaitValue3 & " " & sender.LastType.MeasureName) '[Доступное рабочее поле] 26/08/2020
                                sender.WaitValue2 = StockInfoPar.GUID
                            Else
                                sender.WaitValue = ""
                                sender.WaitValue2 = Nothing
                            End If
                        Else
                            sender.WaitValue = ""
                            sender.WaitValue2 = Nothing
                        End If

                        ' A result shorter than 3 characters after trimming is replaced. Countable
                        ' types get "1 <unit>"; others get the saved count, two spaces and the
                        ' unit.
                        If sender.WaitValue.Trim.Length < 3 Then
                            If sender.LastType.Countable Then
                                sender.WaitValue = "1 " & sender.LastType.MeasureName
                            Else
                                sender.WaitValue = sender.WaitValue3.ToString & "  " & sender.LastType.MeasureName
                            End If
                            sender.FieldValueBox.Text = "[" & sender.WaitValue & "]"
                        End If

                        sender.NowSetFile = True 'Demo-2022
                        sender.SaveFieldValue(False, True, True, False)
                    End If

                Case FieldTypeInfo.File
                    Try

                        Dim Send As New AddFile
                        Send.Multiselect = False
                        ' The branch continues only on OK with a selected-file text longer than 3
                        ' characters and at least one queued file.
                        If Send.ShowDialog = DialogResult.OK And Send.SelectedFile.Text.Length > 3 Then
                            If Send.FilesToAdd.Count > 0 Then
                                sender.Cursor = Cursors.WaitCursor

                                If CheckDB(sender.SQLobj, sender.NowClosing) Then
                                    Dim filename As String = Send.FilesToAdd(0)
                                    If File.Exists(filename) Then
                                        Dim q As Long
                                        Dim imagedata() As Byte
                                        ' FileShare.ReadWrite lets the file be read even while
                                        ' another process has it open for writing. The whole file
                                        ' is loaded into memory.
                                        Using imagefile As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                            q = imagefile.Length
                                            ' An empty file gives ReDim imagedata(-1), a zero-length
                                            ' array. Files of 2 GB or more overflow CInt.
                                            ReDim imagedata(CInt(imagefile.Length - 1))
                                            imagefile.Read(imagedata, 0, CInt(q))
                                            imagefile.Close()
                                        End Using

                                        Dim Confirmed As Boolean = True
                                        ' When the field already has a value, GetOkOrCancel asks
                                        ' the user first. On OK, the old objects row is queued for
                                        ' deletion, taking its id from element 1 of the selected
                                        ' row's subitem tag when that tag is a two-element array.
                                        ' On Cancel, nothing is uploaded.
                                        If sender.FieldValueBox.Text.Length > 0 Then
                                            If GetOkOrCancel(1) Then
                                                If sender.FieldsList.SelectedIndices.Count > 0 Then
                                                    Dim sel As ListViewItem = sender.FieldsList.Items(sender.FieldsList.SelectedIndices(0))
                                                    If IsArray(sel.SubItems(1).Tag) Then
                                                        If sel.SubItems(1).Tag.Length = 2 Then AddToSQLStack("DELETE FROM `objects` WHERE `id`=" & CLng(sel.SubItems(1).Tag(1)), False)
                                                    End If
                                                End If

                                            Else
                                                Confirmed = False
                                            End If
                                        End If

                                        If Confirmed Then
                                            ' The insert uses parameters. The file bytes are
                                            ' encrypted with Crp.EncryptBinary2 before storage,
                                            ' file_size records the unencrypted length q, and
                                            ' for_client is set to 0.
                                            Dim sqlcom As New MySqlCommand
                                            sqlcom.Connection = sender.SQLobj.con
                                            sqlcom.CommandText = "INSERT INTO `objects` (`object_name`, `object_data`, `file_size`, `for_client`) VALUES(@FileName, @File, @File_size, @For_client)"

                                            sqlcom.Parameters.AddWithValue("@FileName", Path.GetFileName(Send.SelectedFile.Text))
                                            sqlcom.Parameters.AddWithValue("@File", sender.Crp.EncryptBinary2(imagedata))
                                            sqlcom.Parameters.AddWithValue("@File_size", q)
                                            sqlcom.Parameters.AddWithValue("@For_client", 0)
                                            sqlcom.ExecuteNonQuery()
                                            sender.WaitValue = Path.GetFileName(Send.SelectedFile.Text)
                                            ' The new row's auto-increment id becomes WaitValue2,
                                            ' while the file name goes to WaitValue and the box.
                                            sender.WaitValue2 = sqlcom.LastInsertedId
                                            sender.FieldValueBox.Text = sender.WaitValue
                                            sender.NowSetFile = True 'Demo-2022
                                            sender.SaveFieldValue(False, True, True, False)
                                        End If
                                    End If
                                End If

                            End If
                        End If
                        Send.Dispose()
                        Send = Nothing
                    Catch ex As Exception
                        ' Errors in the file branch are logged and also shown to the user as a
                        ' message.
                        ErrorToLog(ex, "", True, False)
                        GetYesOrNo(ex.Message, "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                    End Try

            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ' The cleanup runs after every branch except the two Exit Sub paths. It resets the wait
        ' cursor set by the file branch and re-enables the form disabled by the GPS branch.
        Try
            sender.Cursor = Cursors.Default
            sender.Enabled = True
        Catch ex As Exception
        End Try


    End Sub

End Module
