' Gathers shared helpers (a windows-1251 form POST, argument packing, resource placeholder
' expansion, billing flag checks, Base64 conversion, an init log, tariff reordering, a DB state
' check and flat JSON parsing) together with ReadStock, which rebuilds the in-memory stock from
' three tables. ReadStock runs all three queries first, then clears MyParams.StockItems and
' MyParams.StockTypes and refills them in a fixed order: field definitions first, then types that
' pick up those fields, then items that resolve to those types. While reading items it parses each
' item's JSON data through ParseJSON, writes linked entries into user fields, and recomputes
' balances, queuing SQL updates through AddToSQLStack where stored values differ.
' MyParams.StockInitialized makes later non-forced calls return at once.
Imports System.Net
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq
Partial Module Core
    ''' <summary>
    ''' Sends Args as a windows-1251 form body and reads the whole reply in the same code page. Any
    ''' failure, whether connecting, writing or reading, is passed to ErrorToLog, and an empty
    ''' string is returned.
    ''' </summary>
    Friend Function CreateWebRequest(ByVal RequestURL As String, ByVal Args As String) As String
        Try
            ' Создание объекта webrequest
            Dim request As HttpWebRequest = WebRequest.Create(RequestURL)

            ' Конвертация строки в массив байтов
            Dim postBytes As Byte() = Encoding.GetEncoding(1251).GetBytes(Args)

            ' Определяем тип запроса POST
            With request
                .Method = "POST"
                ' These headers make the request look like a browser's XMLHttpRequest that accepts
                ' JSON.
                .UserAgent = "Opera/9.80 (Windows NT 6.1; U; ru) Presto/2.2.15 Version/10.10"
                .Accept = "application/json, text/javascript, */*; q=0.01"
                .Headers.Add("Accept-Language", "ru-ru,ru;q=0.8,en-us;q=0.5,en;q=0.3")
                .Headers.Add("Accept-Charset", "windows-1251,utf-8;q=0.7,*;q=0.3")
                .ContentType = "application/x-www-form-urlencoded; charset=windows-1251"
                .Headers.Add("X-Requested-With", "XMLHttpRequest")
                ' The content length has to be set before the request stream is opened, and it
                ' must match the encoded byte count, not the string length.
                .ContentLength = postBytes.Length
                Using reqStream As Stream = .GetRequestStream()
                    reqStream.Write(postBytes, 0, postBytes.Length)
                End Using
            End With
            ' Временное хранение HTTP-ответа
            Using objhttpwebresponse As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                ' Временное хранилище потока
                Using objstreamreader As IO.StreamReader = New StreamReader(objhttpwebresponse.GetResponseStream(), Encoding.GetEncoding(1251))
                    ' Временное хранение полученных символов
                    Dim mess As String = ""
                    mess = objstreamreader.ReadToEnd()
                    If IsNothing(mess) Then mess = ""
                    Return mess
                End Using
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ' This line is reached only when an exception was caught above.
        Return ""
    End Function
    ''' <summary>
    ''' Appends every argument followed by ChrW(1), including after the last one. For example
    ''' {"a","b"} adds "a", ChrW(1), "b", ChrW(1). An empty array adds nothing.
    ''' </summary>
    Friend Sub AddArgsToString(ByRef ArgsString As StringBuilder, ByVal Args() As String)
        For i As Integer = 0 To Args.Length - 1
            ArgsString.Append(Args(i) & ChrW(1))
        Next
    End Sub
    ''' <summary>
    ''' The same for arguments given one by one.
    ''' </summary>
    Friend Sub AddArgsToString(ByRef ArgsString As StringBuilder, FirstArg As String, ByVal ParamArray OtherArgs() As String)
        ' FirstArg is put in front of OtherArgs, so this overload always writes at least one
        ' argument.
        AddArgsToString(ArgsString, {FirstArg}.Concat(OtherArgs).ToArray)
    End Sub
    ''' <summary>
    ''' Expands "#13##10#" into a line break and each "#STRINGS_n#" into Strings(n). If an error
    ''' occurs, such as a non-numeric index or a missing closing '#', it is logged and S is returned
    ''' with the replacements made so far.
    ''' </summary>
    Friend Function ReplaceResourceStrings(S As String)
        Try
            ' Line breaks are replaced before placeholders are searched for.
            S = S.Replace("#13##10#", vbNewLine) ' Перевод строки
            Dim openpos As Integer = InStr(S, "#STRINGS_") ' Позиция открывающей скобки
            While openpos > 0
                ' The value 9 is the length of "#STRINGS_". For "A#STRINGS_5#B", openpos is 2, the
                ' index text starts at 11, and closepos is 12, so Mid reads "5" and the result is
                ' "A" followed by Strings(5) and "B".
                Dim closepos As Integer = InStr(openpos + 9, S, "#") ' Позиция закрывающей скобки
                Dim index As Integer = Mid(S, openpos + 9, closepos - openpos - 9) ' Указатель на строку ресурсов
                S = Mid(S, 1, openpos - 1) & Strings(index) & Mid(S, closepos + 1) ' Подставляем строку ресурсов
                ' The search restarts just after the old opening position, so a placeholder inside
                ' an inserted resource string is expanded as well.
                openpos = InStr(openpos + 1, S, "#STRINGS_")
            End While
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return S
    End Function
    Friend Function IsTurbo(Usr As User, Optional TurboGUID As Long = 0&) As Boolean
        Return Usr.Billing.IsTurbo
    End Function
    Friend Function IsReserving(Usr As User, Optional ReservingGUID As Long = 0&) As Boolean
        Return Usr.Billing.IsReserving
    End Function
    Friend Function IsPromisedPay(Usr As User, Optional DelayedFeeGUID As Long = 0&) As Boolean
        ' A promised payment counts only when the account does not also have friendly access.
        Return (Usr.Billing.IsPromisedPay And Not Usr.Billing.IsFriendlyAccess)
    End Function
    ''' <summary>
    ''' Encodes the text's windows-1252 bytes as Base64.
    ''' </summary>
    Friend Function GenerateBASE64(SourceText As String) As String
        Dim Win1252 = Encoding.GetEncoding("windows-1252")
        Dim ByteStr = Win1252.GetBytes(SourceText)
        Return System.Convert.ToBase64String(ByteStr)
    End Function
    ''' <summary>
    ''' Appends one line to initlog.txt in the application folder. The line is the current date and
    ''' time, " || ", then Msg. FileMode.Append creates the file if it is missing, and write errors
    ''' are logged rather than thrown.
    ''' </summary>
    Friend Sub WriteToInitLog(Msg As String)
        Try
            Using readStream As New FileStream(My.Application.Info.DirectoryPath & "\initlog.txt", FileMode.Append)
                Using readerfile As New StreamWriter(readStream)
                    readerfile.WriteLine("" & Date.Now & " || " & Msg)
                End Using
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Friend Function BASE64ToString(SourceText As String) As String
        ' There is no Try here, so malformed Base64 makes Convert.FromBase64String throw to the
        ' caller.
        Dim b As Byte() = Convert.FromBase64String(SourceText)
        Return GetStringFromByteArray(b, True)
    End Function
    Friend Function BASE64ToByteArray(SourceText As String) As Byte()
        Dim b As Byte() = Convert.FromBase64String(SourceText)
        Return b
    End Function
    Public Sub CheckArchivePos()
        Try
            Dim a = MyParams.Tarifs.IndexOf(FindIndexCore.FindArchiveIndex())
            ' An index of -1 means no archive tariff was found. Otherwise that tariff is moved to
            ' the end of the list.
            If (a > -1) Then
                ' A copy is taken before the entry is removed and appended. The archive tariff
                ' ends up last, and the other tariffs keep their relative order.
                Dim tmp As Settings.TarifInfo = MyParams.Tarifs(a).Clone
                MyParams.Tarifs.RemoveAt(a)
                MyParams.Tarifs.Add(tmp)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the last recorded connection result. On failure, a last-attempt time lying ahead of
    ''' the current clock is reset to Date.MinValue, so the stored time cannot stay in the future.
    ''' </summary>
    Friend Function CheckReasonDB() As Boolean
        Try
            If Not LastSuccessDBConnect Then
                If (LastTryDBConnetc > Now) Then LastTryDBConnetc = Date.MinValue
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return False
    End Function
    <STAThread>
    Friend Function ParseJSON(ByVal JSON_String As String) As Dictionary(Of String, String)
        ' Keeps only the top-level keys of a JSON object, each value turned into a string. For a
        ' repeated key the first value wins. Null or unparsable input gives an empty dictionary,
        ' and an error partway through returns the keys read so far.
        Dim res As New Dictionary(Of String, String)
        Try

            Dim strJsonObject As JObject = Newtonsoft.Json.JsonConvert.DeserializeObject(JSON_String)
            If Not IsNothing(strJsonObject) Then
                For Each keyval As KeyValuePair(Of String, JToken) In strJsonObject
                    If Not res.ContainsKey(keyval.Key) Then
                        res.Add(keyval.Key, CStr(keyval.Value))
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return res
    End Function
    ''' <summary>
    ''' The stock window's refresh: the stock types, their fields and the items read again.
    ''' </summary>
    Friend Function ReadStockAgain(SQLobj As SQL) As Boolean
        ' Forced is True, so the reload runs even when the stock is already initialized.
        Return ReadStock(SQLobj, True)
    End Function

    ''' <summary>
    ''' Returns False only when CheckDB fails. Returns True when the stock was already loaded, after
    ''' a successful load, and also after an exception has been logged. If the caller passes no
    ''' connection, any connection present afterwards is closed here. If Opt is given, its first two
    ''' elements are passed to the background query waiters.
    ''' </summary>
    Public Function ReadStock(SQLobj As SQL, Optional Forced As Boolean = False, Optional ByVal Opt As Object = Nothing, Optional ByRef NowClosing As Boolean = False) As Boolean
        Dim StartT = [DateTime].Now
        Dim func_time As Single
        Dim func_state As String
        Dim SQLwasNothing As Boolean = False
        Try
            If Not MyParams.StockInitialized Or Forced Then
                SQLwasNothing = IsNothing(SQLobj)
                If CheckDB(SQLobj, NowClosing) Then
                    Dim StockTypesRes As Object = Nothing
                    Dim StockFieldsRes As Object = Nothing
                    Dim StockItemsRes As List(Of Settings.Stock_DB)

                    Dim StockItemsSQLf As String = "SELECT * FROM `stock`;"
                    Dim StockTypesSQLf As String = "SELECT * FROM `stock_types` ORDER BY `pos` ASC;"
                    Dim StockFieldsSQLf As String = "SELECT * FROM `fields` ORDER BY `pos` ASC;"

                    ' Item rows come back as typed Stock_DB records, while type and field rows
                    ' come back as indexed row arrays. Opt decides whether each query runs through
                    ' a background waiter or directly on SQLobj.
                    If Not IsNothing(Opt) Then StockItemsRes = WaitBGsql_Stock(New SQL_BG(SQLobj, StockItemsSQLf, Nothing), False, Opt(0), Opt(1)) Else StockItemsRes = SQLobj.ReadStockQuery(StockItemsSQLf, False)
                    If Not IsNothing(Opt) Then StockTypesRes = WaitBGsql(New SQL_BG(SQLobj, StockTypesSQLf, Nothing), False, Opt(0), Opt(1)) Else StockTypesRes = SQLobj.ReadSQLQuery(StockTypesSQLf, False)
                    If Not IsNothing(Opt) Then StockFieldsRes = WaitBGsql(New SQL_BG(SQLobj, StockFieldsSQLf, Nothing), False, Opt(0), Opt(1)) Else StockFieldsRes = SQLobj.ReadSQLQuery(StockFieldsSQLf, False)

                    ' Both lists are cleared only after all three queries have returned, so a
                    ' failing query leaves the previous stock in place.
                    MyParams.StockItems.Clear()
                    MyParams.StockTypes.Clear()
                    func_time = ([DateTime].Now - StartT).TotalSeconds

                    Dim FieldsInfo As New List(Of Settings.Fields)
                    If Not IsNothing(StockFieldsRes) Then
                        For i As Integer = 0 To StockFieldsRes.Count - 1
                            ' Columns 0 and 1 are passed as they stand, column 2 is cast to
                            ' FieldTypeInfo, and column 3 is split on "||".
                            FieldsInfo.Add(New Settings.Fields(StockFieldsRes(i)(0), StockFieldsRes(i)(1), CType(CInt(StockFieldsRes(i)(2)), FieldTypeInfo), Split(StockFieldsRes(i)(3), "||")))
                        Next
                    End If
                    If Not IsNothing(StockTypesRes) Then
                    For i2 As Integer = 0 To StockTypesRes.Count - 1

                        Dim fields As New List(Of Settings.Fields)
                        ' Column 3 of a type row lists field GUIDs separated by commas, and the
                        ' type's fields follow that order. Non-numeric entries and GUIDs with no
                        ' matching field are skipped, so "3,x,7" yields fields 3 and 7 if both
                        ' exist.
                        Dim fif = StockTypesRes(i2)(3).ToString.Split(","c)
                        For i3 = 0 To fif.Length - 1
                            Dim fieldstr = fif(i3)
                            Dim fld As Long
                            If IsNumeric(fieldstr) Then
                                fld = CLng(fieldstr)
                                For i4 = 0 To FieldsInfo.Count - 1
                                    If fld = FieldsInfo(i4).GUID Then
                                        fields.Add(FieldsInfo(i4))
                                        Exit For
                                    End If
                                Next
                            End If
                        Next

                        ' Column 7 replaces the default icon only when its length exceeds
                        ' User_BandwidthDef. Bytes that fail to decode as an image keep the
                        ' default icon.
                        Dim TypeIcon As Image = My.Resources.tag_red_2596
                        If StockTypesRes(i2)(7).length > 0 Then
                            Try
                                If StockTypesRes(i2)(7).length > User_BandwidthDef Then TypeIcon = Image.FromStream(New IO.MemoryStream(CType(StockTypesRes(i2)(7), Byte())))
                            Catch ex As Exception
                            End Try
                        End If

                        Dim TypeRec = New Settings.StockTypeInfo(StockTypesRes(i2)(0), StockTypesRes(i2)(1), StockTypesRes(i2)(2), StockTypesRes(i2)(5), StockTypesRes(i2)(6), TypeIcon, fields)
                        MyParams.StockTypes.Add(TypeRec)
                    Next
                    End If
                    func_time = ([DateTime].Now - StartT).TotalSeconds

                    If Not IsNothing(StockItemsRes) Then
                        For i As Integer = 0 To StockItemsRes.Count - 1
                            ' Items whose parent does not resolve to a stock type are left out of
                            ' MyParams.StockItems entirely.
                            Dim ItmParent As Long = StockItemsRes(i).Parent
                            Dim ItmParentIndex As Integer = -1
                            Dim ItmTypeInfo = FindIndexCore.FindStockType(ItmParent, ItmParentIndex)
                            If Not IsNothing(ItmTypeInfo) Then

                                Dim Lnk As New List(Of Settings.StockItemInfo.LinkedInfo)
                                Dim bb As Decimal = StockItemsRes(i).BaseBalance
                                Dim bal As Decimal = StockItemsRes(i).BaseBalance
                                ' Linked_To holds entries separated by "/", each written as
                                ' "type|id|field" with an optional "|count" that defaults to 1.
                                ' Entries with fewer than three parts, or with a non-numeric part
                                ' among the first three, are skipped. With base 10 and
                                ' "0|15|4|2.5/0|16|4", bb becomes 10 - 2.5 - 1 = 6.5, while bal
                                ' stays 10.
                                Dim ll = StockItemsRes(i).Linked_To.Split("/"c)
                                For i2 = 0 To ll.Length - 1
                                    Dim li As String = ll(i2)
                                    Dim lit() = li.Split("|"c)
                                    Dim linked As Long = 0&
                                    Dim linkedtype As Integer = -1
                                    Dim linkedfield As Long = 0&
                                    Dim ct As Decimal = 0
                                    If lit.Length > 2 Then
                                        If IsNumeric(lit(0)) And IsNumeric(lit(1)) And IsNumeric(lit(2)) Then
                                            linkedtype = lit(0)
                                            linked = lit(1)
                                            linkedfield = lit(2)
                                            ' The decimal separator is normalized before CDec so
                                            ' the count parses under the current culture.
                                            If lit.Length > 3 Then ct = CDec(lit(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Else ct = 1D
                                            Lnk.Add(New Settings.StockItemInfo.LinkedInfo(linkedtype, linked, linkedfield, ct))
                                            bb -= ct
                                        End If
                                    End If
                                Next
                                ' When the links add up to more than the base balance, the result
                                ' is clamped at zero.
                                If bb < 0 Then bb = 0

                                Dim StockRec = New Settings.StockItemInfo(StockItemsRes(i).ID, ItmTypeInfo,
                                                                          DateFromUNIXtime(StockItemsRes(i).CreateDate),
                                                                          StockItemsRes(i).Creator,
                                                                          bb, bal, New List(Of User.PersonalInfo2.FieldsAndValues), Lnk, StockItemsRes(i).Reserved)
                                Try
                                    ' Only numeric JSON keys are treated as field GUIDs. A null
                                    ' value is stored as an empty string, and a field that fails
                                    ' to be added is skipped without stopping the item.
                                    Dim Fields As Dictionary(Of String, String) = ParseJSON(StockItemsRes(i).Data)
                                    For Each kvp As KeyValuePair(Of String, String) In Fields
                                        Try
                                            If IsNumeric(kvp.Key) Then
                                                AddFieldValue(StockRec, CLng(kvp.Key), If(IsNothing(kvp.Value), "", kvp.Value))
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Next
                                    ' For a countable type the starting balance is capped at 1, so
                                    ' with a base of 3 and one linked user the balance becomes 0.
                                    Dim allbal As Decimal = If(StockRec.StockType.Countable AndAlso StockRec.BaseBalance > 1, 1D, StockRec.BaseBalance)
                                    For Each l In StockRec.LinkedTo
                                        Dim ltype = l.LinkedToType

                                        Select Case ltype
                                            ' Only links to users are handled, and links of other
                                            ' types leave allbal unchanged.
                                            Case Settings.StockItemInfo.LinketToTypeInfo.User
                                                Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(l.LinkedTo, -1, False, False)
                                                If Not IsNothing(usr) Then
                                                    Dim UsrField = ""

                                                    ' The label shown to the user is the item's value
                                                    ' for the type's first field. If that is empty, the
                                                    ' label is the first non-array field value.
                                                    If StockRec.Fields.Count > 0 Then
                                                        If StockRec.StockType.Fields.Count > 0 Then
                                                            Dim FieldFirstName = FindIndexCore.FindFieldsInStockItem(StockRec.StockType.Fields(0).GUID, StockRec)
                                                            If Not IsNothing(FieldFirstName) Then UsrField = If(IsArray(FieldFirstName.FieldValue), FieldFirstName.FieldValue(0), FieldFirstName.FieldValue.ToString)
                                                        End If
                                                    End If
                                                    Dim FieldNum = 0
                                                    While UsrField.Length = 0 And FieldNum < StockRec.Fields.Count
                                                        If Not IsArray(StockRec.Fields(FieldNum).FieldValue) Then UsrField = StockRec.Fields(FieldNum).FieldValue
                                                        FieldNum += 1
                                                    End While
                                                    If StockRec.StockType.Countable Then
                                                        If UsrField.Length = 0 Then UsrField = "1 " & Strings(1016)
                                                        ' A countable item is written to the user's linked
                                                        ' field as "label||guid||1", with a default label if
                                                        ' none was found.
                                                        AddFieldValue(usr, l.LinkedField, UsrField & "||" & StockRec.GUID & "||" & 1, True)
                                                    Else
                                                        ' A non-countable item is written as "label - count
                                                        ' measure||guid||count", and the label part is left
                                                        ' out when it is blank.
                                                        AddFieldValue(usr, l.LinkedField, (If(UsrField.Trim.Length > 0, UsrField & " - ", "") & l.Count & " " & StockRec.StockType.MeasureName & "||" & StockRec.GUID & "||" & l.Count), True)
                                                    End If
                                                End If
                                                ' This subtraction happens even when the user was
                                                ' not found. It takes away 1 per link for a
                                                ' countable type, or the link's count otherwise.
                                                allbal -= If(ItmTypeInfo.Countable, 1, l.Count)
                                        End Select
                                    Next
                                    ' A reservation counts only when it is at least 0.00001 after
                                    ' rounding to five places. With 6.5 left and 2 reserved,
                                    ' allbal becomes 4.5, and a negative result is clamped to
                                    ' zero.
                                    If Math.Round(StockRec.Reserved, 5) >= 0.00001 Then allbal = allbal - StockRec.Reserved
                                    If allbal < 0 Then allbal = 0

                                    ' A countable item may hold at most one unit, so a larger base
                                    ' balance is corrected both in memory and through a queued
                                    ' UPDATE.
                                    If StockRec.StockType.Countable Then
                                        If StockRec.BaseBalance > 1 Then
                                            StockRec.BaseBalance = 1
                                            AddToSQLStack("UPDATE `stock` SET `base_balance` = 1 WHERE `id` = " & StockRec.GUID & ";", True)
                                        End If
                                    End If
                                    ' A stored balance that differs from the recomputed one is
                                    ' overwritten. The decimal comma is swapped for a point so the
                                    ' SQL literal parses.
                                    If StockItemsRes(i).Balance <> allbal Then
                                        StockRec.Balance = allbal
                                        AddToSQLStack("UPDATE `stock` SET `balance` = " & allbal.ToString.Replace(",", ".") & " WHERE `id` = " & StockRec.GUID & ";", True)
                                    End If
                                    ' Count is the amount available. A countable item adds its
                                    ' balance only when unreserved, while a non-countable one adds
                                    ' its balance minus any reservation. CountAll adds the base
                                    ' balance regardless.
                                    If StockRec.StockType.Countable Then
                                        ItmTypeInfo.Count += If(Math.Round(StockRec.Reserved, 5) < 0.00001, StockRec.Balance, 0)
                                    Else
                                        If Math.Round(StockRec.Reserved, 5) < 0.00001 Then
                                            ItmTypeInfo.Count += StockRec.Balance
                                        Else
                                            ItmTypeInfo.Count += StockRec.Balance - StockRec.Reserved
                                        End If
                                    End If
                                    ItmTypeInfo.CountAll += StockRec.BaseBalance
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try

                                MyParams.StockItems.Add(StockRec)
                            End If
                            ' Every hundredth item (i = 0, 100, 200 and so on) lets pending UI
                            ' messages run during long loads.
                            If i Mod (100) = 0 Then Application.DoEvents()
                        Next
                    End If

                    ' SQLobj is set to Nothing after closing, so the check in Finally does not
                    ' close it a second time.
                    If SQLwasNothing Then
                        Try
                            If Not IsNothing(SQLobj) Then
                                SQLobj.ConnectionClose()
                                SQLobj = Nothing
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    ' This flag is set only after a full load, so a failed CheckDB leaves it
                    ' unchanged.
                    MyParams.StockInitialized = True
                Else
                    Return False
                End If
            End If
            func_time = ([DateTime].Now - StartT).TotalSeconds
            func_state = ""
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        Finally
            ' This covers the exception path, where the close above may have been skipped.
            If SQLwasNothing AndAlso Not IsNothing(SQLobj) Then
                Try
                    SQLobj.ConnectionClose()
                Catch ex As Exception
                End Try
            End If
        End Try

        Return True
    End Function


End Module
