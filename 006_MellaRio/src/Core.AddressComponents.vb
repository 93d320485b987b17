' Helpers for a cashier terminal. Two of them build web addresses and open them by starting a
' process: a signed receipt request and a purchase page. An update check queues a command on
' SVC_Connector.CMD_Stack and acts on the status code in the reply. The main part turns a
' delimited address string into a chain of toponym ids, one per level, each under the id found one
' level up. It looks up each name in the shared MyParams.Toponyms cache and inserts missing names
' into both the database and the cache, then renders full and short address text into
' Usr.PersonalInfo. Most methods log exceptions through ErrorToLog and return a fallback such as
' -1, 0 or "" instead of rethrowing.
Imports System.Data
Imports SQL = MellaRio.ZentaLia.SQL
Imports System.Data.SqlTypes
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Partial Module Core


    ''' <summary>
    ''' Builds the receipt query address from the pay site, the user, the cashier credentials and
    ''' the amount, then opens it. Any failure, including a missing Usr, is logged and nothing is
    ''' opened.
    ''' </summary>
    Friend Sub PrintReceipt(PaySize As Decimal, Comment As String, Caption As String, Usr As User, Optional DstDate As Date = Nothing, Optional PayID As Long = -1)
        Try
            ' A Date parameter defaults to Date.MinValue, so both an omitted date and an explicit
            ' MinValue become the current time. The value is converted to UTC before it is turned
            ' into UNIX time.
            If DstDate = Nothing Then DstDate = Now
            ' A pay site string shorter than nine characters after trimming counts as unset: the
            ' user sees a message and no address is built.
            If MyParams.PaySite.Trim.Length < 9 Then
                GetYesOrNo(Strings(1403), "", vbExclamation, 3, False, DialogResult.OK)
                Exit Sub
            End If
            Dim addr As String
            ' Trailing slashes are removed so that the appended "/kassa/..." path never produces a
            ' double slash.
            addr = MyParams.PaySite.TrimEnd("/")
            ' A negative PayID, which is the default -1, sends the user's VAT value; any other
            ' PayID is sent as payid instead. The rest of the query is the same in both branches.
            If PayID < 0 Then
                ' Decimal values are rendered with the current culture and commas are then swapped
                ' for dots, so 150.5 written as "150,5" is sent as "150.5". The secret is an MD5
                ' of login, SHA1 of password and the configured secret joined in that order.
                addr = addr & "/kassa/receipt.php?client=" & Usr.Autorize.ShortGUID & "&vat=" & Usr.PersonalInfo.MyVAT.ToString.Replace(",", ".") & "&date=" & DateToUNIXtime(DstDate.ToUniversalTime) & "&secret=" & Uri.EscapeUriString(GenerateMD5_UTF8(MyCashier.CashierLogin & SHA1(MyCashier.CashierPassword) & MyParams.EldaTor_Secret)) & "&cash=" & CStr(PaySize).Replace(",", ".") & "&comment=" & Uri.EscapeDataString(Comment) & "&secret_login=" & Uri.EscapeDataString(MyCashier.CashierLogin)
            Else
                addr = addr & "/kassa/receipt.php?client=" & Usr.Autorize.ShortGUID & "&payid=" & PayID & "&date=" & DateToUNIXtime(DstDate.ToUniversalTime) & "&secret=" & Uri.EscapeUriString(GenerateMD5_UTF8(MyCashier.CashierLogin & SHA1(MyCashier.CashierPassword) & MyParams.EldaTor_Secret)) & "&cash=" & CStr(PaySize).Replace(",", ".") & "&comment=" & Uri.EscapeDataString(Comment) & "&secret_login=" & Uri.EscapeDataString(MyCashier.CashierLogin)
            End If
            Dim P As Process
            P = New Process
            ' The address becomes the process file name, so starting the process hands the URL to
            ' whatever the shell opens it with.
            P.StartInfo.FileName = addr
            P.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the service for an update status and drives the dialogs for it. LastCheckUpdates is
    ''' stamped before the request, so a failed check still counts as a check.
    ''' </summary>
    Friend Sub CheckUpdatesNow(Quiet As Boolean)
        Try
            MyParams.LastCheckUpdates = Now
            SendTerminalParams()
            Dim LID As Long
            ' Draws fifteen random decimal digits as the request id. Fifteen digits always fit in
            ' a Long, and a leading zero is simply dropped by the conversion.
            LID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            ' Fields in the queued command are separated by Chr(1). The id lets GetWaiter pick out
            ' the reply to this request.
            SVC_Connector.CMD_Stack.Add("CHECK_UPDATES" & Chr(1) & LID.ToString)
            Dim wtr As ServiceConnector.WaiterInfo
            ' A Nothing waiter means no reply arrived, which the Else branch treats the same way
            ' as status 4.
            wtr = GetWaiter(LID, True, True, 40, False)
            If Not IsNothing(wtr) Then
                SendTerminalParams()
                ' Field 2 of the reply is the status code, so replies with fewer than three fields
                ' are ignored without any message.
                If wtr.Res.Length > 2 Then
                    Select Case wtr.Res(2)
                        Case 0
                            Dim UpdSNG As UpdInfo
                            UpdSNG = New UpdInfo
                            ' For status 0, field 3 carries RTF text for the dialog. A reply with
                            ' only three fields makes this index throw, and the outer Catch logs
                            ' it.
                            UpdSNG.UpdText.Rtf = wtr.Res(3)
                            UpdShown = True
                            If UpdSNG.ShowDialog = DialogResult.OK Then
                                ' The update is queued only while today is earlier than the day
                                ' decoded from GLOBAL_M. Otherwise the user is offered the
                                ' purchase page instead.
                                If Today < DaysFromUNIXtime(GLOBAL_M).Date Then
                                    SVC_Connector.CMD_Stack.Add("START_UPDATE" & Chr(1) & 0)
                                    GetYesOrNo(Strings(1256), "", vbInformation, 3, False, DialogResult.OK)
                                    MainFRM.Logout()
                                Else
                                    If GetYesOrNo(Strings(1397), "", vbOKCancel, -1, False, DialogResult.OK) Then
                                        BuyUpdates()
                                    End If
                                End If
                            End If
                        Case 1
                            If GetYesOrNo(Strings(906), "", vbOKCancel, -1, False, DialogResult.OK) Then
                                ' Statuses 1 and 2 need two confirmations, and the second one
                                ' defaults to Cancel. Only then is START_UPDATE queued with the
                                ' same code, and the user is logged out.
                                If GetYesOrNo(Strings(1790), "", vbOKCancel, 15, False, DialogResult.Cancel) Then
                                    SVC_Connector.CMD_Stack.Add("START_UPDATE" & Chr(1) & 1)
                                    GetYesOrNo(Strings(1256), "", vbInformation, 3, False, DialogResult.OK)
                                    MainFRM.Logout()
                                End If
                            End If
                        Case 2
                            If GetYesOrNo(Strings(1032), "", vbOKCancel, -1, False, DialogResult.OK) Then
                                If GetYesOrNo(Strings(1790), "", vbOKCancel, 15, False, DialogResult.Cancel) Then
                                    SVC_Connector.CMD_Stack.Add("START_UPDATE" & Chr(1) & 2)
                                    GetYesOrNo(Strings(1256), "", vbInformation, 3, False, DialogResult.OK)
                                    MainFRM.Logout()
                                End If
                            End If
                        Case 3
                            ' Quiet silences only statuses 3, 4 and 5 and the no-reply case.
                            ' Statuses 0 to 2 still prompt the user.
                            If Quiet Then Exit Sub
                            GetYesOrNo(Strings(907), "", vbInformation, 3, False, DialogResult.OK)
                        Case 4
                            If Quiet Then Exit Sub
                            GetYesOrNo(Strings(908), "", vbInformation, 3, False, DialogResult.OK)
                        Case 5
                            If Quiet Then Exit Sub
                            If GetYesOrNo(Strings(1397), "", vbOKCancel, -1, False, DialogResult.OK) Then
                                BuyUpdates()
                            End If
                    End Select
                End If
            Else
                If Quiet Then Exit Sub
                GetYesOrNo(Strings(908), "", vbInformation, 3, False, DialogResult.OK)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the purchase page. When AutorizedID is longer than ten characters, it is appended with
    ''' "+" replaced by "PLS" and upper-cased, so "ab+c..." becomes "ABPLSC...". Otherwise the
    ''' generic page opens.
    ''' </summary>
    Public Sub BuyUpdates()
        Try
            Dim P As Process
            P = New Process
            If AutorizedID.Length > 10 Then
                P.StartInfo.FileName = "https://shop.example/buy/77/" & AutorizedID.Replace("+", "PLS").ToUpper
            Else
                P.StartInfo.FileName = "https://shop.example/buy/"
            End If
            P.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Public Function FindParams(MTAnswer As String) As MTRI
        Dim RI As MTRI
        RI = New MTRI
        With RI
            Dim Params() As String
            Params = MTAnswer.Split("=")
            For P As Integer = 1 To Params.Length - 1
                Try
                    Select Case Params(P)
                        Case "src-address"
                            ' Changing the loop variable here makes the For loop skip the value
                            ' token, so a value spelled like a key is not read as one.
                            P += 1
                            .src_address = Params(P)
                        Case "dst-address"
                            P += 1
                            .dst_address = Params(P)
                        Case "protocol"
                            P += 1
                            .Protocol = Params(P)
                        Case "tcp-state"
                            P += 1
                            .TCP_State = Params(P)
                        Case "timeout"
                            P += 1
                            .Timeout = Params(P)
                    End Select
                Catch ex As Exception
                    ' A key in the last token makes Params(P) run past the end. The error is
                    ' logged with the whole input, and the loop then ends because P is already
                    ' past the bound.
                    ErrorToLog(Err.GetException, "Base string: " & MTAnswer, False, False)
                End Try
            Next
        End With

        Return RI
    End Function

    ''' <summary>
    ''' Returns one more than the highest FlowPort in ConnectParams, and never less than 1234. Ports
    ''' 1234 and 1300 give 1301, and an empty list gives 1234. An exception also leaves 1234,
    ''' because the result is only replaced after the loop.
    ''' </summary>
    Friend Function GetFirstFreeFlowPort() As Integer
        GetFirstFreeFlowPort = 1234
        Try
            Dim MaxFlowPort As Integer
            MaxFlowPort = 1233

            For C As Integer = 0 To MyParams.ConnectParams.Count - 1
                If MaxFlowPort < MyParams.ConnectParams(C).FlowPort Then MaxFlowPort = MyParams.ConnectParams(C).FlowPort
            Next
            GetFirstFreeFlowPort = MaxFlowPort + 1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text with the shared md5Hasher and keeps the first eight of
    ''' the sixteen bytes. On failure, for example Nothing text, it logs and returns 0.
    ''' </summary>
    Friend Function GetInt64HashCode(ByVal strText As String) As ULong
        Try
            Dim hashText As Byte() = md5Hasher.ComputeHash(Encoding.UTF8.GetBytes(strText))
            ' BitConverter reads the eight bytes in the machine's byte order, so the same text can
            ' map to another number on a big-endian host.
            Dim hashCodeStart As ULong = BitConverter.ToUInt64(hashText, 0)
            Return hashCodeStart
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Truncates toward zero to n decimals. For 3.14159 with n=2: 314.159 becomes 314, and 314/100
    ''' gives 3.14. For -2.789 with n=1 the result is -2.7, not -2.8. A negative n truncates to
    ''' tens: 123 with n=-1 gives 120.
    ''' </summary>
    Friend Function TrimDigit(ByVal a As Decimal, ByVal n As Integer) As Decimal
        Dim mult As Decimal
        mult = Math.Pow(10.0#, n)
        Dim t As Decimal
        t = Math.Truncate(a * mult)
        TrimDigit = t / mult
    End Function

    ''' <summary>
    ''' Inserts one toponym row and returns its new id. It returns -1 for an empty name, in which
    ''' case nothing is inserted, and also when the insert fails.
    ''' </summary>
    Friend Function CreateToponym(SQLobj As SQL, ToponymName As String, LVL As Integer, ParentID As Long) As Long
        Try
            If ToponymName.Length = 0 Then Return -1
            SQLobj.ExecuteSQL("INSERT INTO `toponyms` (`name`,`type`,`parent`) VALUES ('" & EscapeString(ToponymName) & "'," & LVL & "," & ParentID & ");", False)
            ' The new row is added to the in-memory cache straight away, so a later lookup in the
            ' same pass finds it without rereading the table.
            MyParams.Toponyms.Add(New Settings.ToponymsClass(SQLobj.LastInsertID, ToponymName, LVL, ParentID))
            Return SQLobj.LastInsertID

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Splits Address on SplitChar into up to seven levels, resolves or creates each one under its
    ''' parent, stores the ids in AddressComponents and rebuilds the address text. AddressComponents
    ''' needs at least seven slots for a full seven-part address.
    ''' </summary>
    Friend Sub SetAddressComponents(Usr As User, Address As String, ByRef RefreshedAddr As Boolean, SQLobj As SQL, SplitChar As String)
        Try
            ' The ByRef flag lets a caller processing many users reload toponyms only once: the
            ' first call reads them and sets the flag, and later calls skip the read.
            If Not RefreshedAddr Then
                RefreshedAddr = True
                ReadToponyms(Nothing, 99, SQLobj, True, False, False, Nothing, False)
            End If
            ' Every level starts at -1, so levels absent from the new address never keep ids from
            ' an earlier one.
            For n As Integer = Usr.PersonalInfo.AddressComponents.Length - 1 To 0 Step -1
                Usr.PersonalInfo.AddressComponents(n) = -1
            Next
            Dim ADatas() As String
            ADatas = Split(Address, SplitChar)
            ' With exactly six parts, a house such as "12-3" is split on "-". If the part after
            ' the dash is shorter than five characters, it becomes a seventh level:
            ' "A;B;C;D;E;12-3" gives [A,B,C,D,E,12,3].
            If ADatas.Length = 6 Then ' Пробуем обновить дом
                Dim HS() As String
                HS = ADatas(5).Split("-")
                If HS.Length = 2 Then ' Найден - корпус
                    If HS(1).Length < 5 Then ' Если это корпус?
                        ' ReDim to the old length grows the upper bound from 5 to 6, which adds
                        ' exactly one slot.
                        ReDim Preserve ADatas(ADatas.Length)
                        ADatas(5) = HS(0)
                        ADatas(6) = HS(1)
                    End If
                End If
            End If
            Dim ToponimID As Long
            ' Level 0 always uses parent 0. Each deeper level searches under the id stored for the
            ' level above it.
            ToponimID = FindAddressComponentID(ADatas(0).Trim, 0, 0)
            Dim ToponimNotFound As Boolean = False
            If ToponimID < 0 Then
                ToponimID = CreateToponym(SQLobj, ADatas(0).Trim, 0, 0)
                ToponimNotFound = True
            End If
            Usr.PersonalInfo.AddressComponents(0) = ToponimID
            If ToponimID > -1 And ADatas.Length > 1 Then
                ToponimID = FindAddressComponentID(ADatas(1).Trim, 1, ToponimID)
                If ToponimID < 0 Then
                    ToponimID = CreateToponym(SQLobj, ADatas(1).Trim, 1, Usr.PersonalInfo.AddressComponents(0))
                    ToponimNotFound = True
                End If
                Usr.PersonalInfo.AddressComponents(1) = ToponimID
            End If
            ' Each level runs only when the level above resolved. If an empty name makes
            ' CreateToponym return -1, the chain stops and all deeper levels stay -1; parts beyond
            ' the seventh are never read.
            If Usr.PersonalInfo.AddressComponents(1) > -1 And ADatas.Length > 2 Then
                ToponimID = FindAddressComponentID(ADatas(2).Trim, 2, Usr.PersonalInfo.AddressComponents(1))
                If ToponimID < 0 Then
                    ToponimID = CreateToponym(SQLobj, ADatas(2).Trim, 2, Usr.PersonalInfo.AddressComponents(1))
                    ToponimNotFound = True
                End If
                Usr.PersonalInfo.AddressComponents(2) = ToponimID
            End If
            If Usr.PersonalInfo.AddressComponents(2) > -1 And ADatas.Length > 3 Then
                ToponimID = FindAddressComponentID(ADatas(3).Trim, 3, Usr.PersonalInfo.AddressComponents(2))
                If ToponimID < 0 Then
                    ToponimID = CreateToponym(SQLobj, ADatas(3).Trim, 3, Usr.PersonalInfo.AddressComponents(2))
                    ToponimNotFound = True
                End If
                Usr.PersonalInfo.AddressComponents(3) = ToponimID
            End If
            If Usr.PersonalInfo.AddressComponents(3) > -1 And ADatas.Length > 4 Then
                ToponimID = FindAddressComponentID(ADatas(4).Trim, 4, Usr.PersonalInfo.AddressComponents(3))
                If ToponimID < 0 Then
                    ToponimID = CreateToponym(SQLobj, ADatas(4).Trim, 4, Usr.PersonalInfo.AddressComponents(3))
                    ToponimNotFound = True
                End If
                Usr.PersonalInfo.AddressComponents(4) = ToponimID
            End If
            If Usr.PersonalInfo.AddressComponents(4) > -1 And ADatas.Length > 5 Then
                ToponimID = FindAddressComponentID(ADatas(5).Trim, 5, Usr.PersonalInfo.AddressComponents(4))
                If ToponimID < 0 Then
                    ToponimID = CreateToponym(SQLobj, ADatas(5).Trim, 5, Usr.PersonalInfo.AddressComponents(4))
                    ToponimNotFound = True
                End If
                Usr.PersonalInfo.AddressComponents(5) = ToponimID
            End If
            If Usr.PersonalInfo.AddressComponents(5) > -1 And ADatas.Length > 6 Then
                ToponimID = FindAddressComponentID(ADatas(6).Trim, 6, Usr.PersonalInfo.AddressComponents(5))
                If ToponimID < 0 Then
                    ToponimID = CreateToponym(SQLobj, ADatas(6).Trim, 6, Usr.PersonalInfo.AddressComponents(5))
                    ToponimNotFound = True
                End If
                Usr.PersonalInfo.AddressComponents(6) = ToponimID
            End If
            ' Set whenever any level had to be created, or creation was tried. The service is then
            ' told to refresh toponyms, and the last insert id goes along with the command.
            If ToponimNotFound Then SVC_Connector.CMD_Stack.Add("REFRESH_TOPONYMS" & Chr(1) & SQLobj.LastInsertID & Chr(1) & "4")
            ' Rebuilding the text also sets ShortAddress and AddressComponentsStr as side effects
            ' of GetAddressFromComponents.
            Usr.PersonalInfo.Address = GetAddressFromComponents(Usr, False, False, MyParams.ShortAddressSize, False, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the id of the toponym with this exact name, level and parent in the cache. A negative
    ''' parent always gives -1, so children of an unresolved level are never matched.
    ''' </summary>
    Friend Function FindAddressComponentID(Name As String, Toponym As Long, Parent As Long) As Long
        Try
            If Parent < 0 Then Return -1

            ' The scan runs from the end, so when duplicates exist the most recently added entry
            ' wins.
            For i As Integer = MyParams.Toponyms.Count - 1 To 0 Step -1
                If MyParams.Toponyms(i).Level = Toponym And MyParams.Toponyms(i).Parent = Parent Then
                    If MyParams.Toponyms(i).Name = Name Then Return MyParams.Toponyms(i).id
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Joins the names of the first six levels with ", ". Unknown ids show as "???" unless WithoutQ
    ''' is set, because "???" is not bracketed and so is not filtered out. Names such as "[x]" and
    ''' empty names are skipped.
    ''' </summary>
    Friend Function GetAddressFromComponentsForURL(AdrData() As Long, WithoutQ As Boolean) As String
        Try
            Dim ToponymOne, ToponymTwo, ToponymThree, ToponymFour, ToponymFive, ToponymSix, ToponymSeven As String
            ToponymOne = FindAddressComponentFromID(AdrData(0), 0, 0, WithoutQ, True)
            ToponymTwo = FindAddressComponentFromID(AdrData(1), 1, AdrData(0), WithoutQ, True)
            ToponymThree = FindAddressComponentFromID(AdrData(2), 2, AdrData(1), WithoutQ, True)
            ToponymFour = FindAddressComponentFromID(AdrData(3), 3, AdrData(2), WithoutQ, True)
            ToponymFive = FindAddressComponentFromID(AdrData(4), 4, AdrData(3), WithoutQ, True)
            ToponymSix = FindAddressComponentFromID(AdrData(5), 5, AdrData(4), WithoutQ, True)
            ToponymSeven = FindAddressComponentFromID(AdrData(6), 6, AdrData(5), WithoutQ, True)
            Dim Adr As String
            Adr = ""
            ' A name is skipped only when it both starts with "[" and ends with "]"; a name with
            ' just one bracket is kept.
            If Not (ToponymOne.StartsWith("[") And ToponymOne.EndsWith("]")) And ToponymOne.Length > 0 Then Adr = Adr & ToponymOne & ", "
            If Not (ToponymTwo.StartsWith("[") And ToponymTwo.EndsWith("]")) And ToponymTwo.Length > 0 Then Adr = Adr & ToponymTwo & ", "
            If Not (ToponymThree.StartsWith("[") And ToponymThree.EndsWith("]")) And ToponymThree.Length > 0 Then Adr = Adr & ToponymThree & ", "
            If Not (ToponymFour.StartsWith("[") And ToponymFour.EndsWith("]")) And ToponymFour.Length > 0 Then Adr = Adr & ToponymFour & ", "
            If Not (ToponymFive.StartsWith("[") And ToponymFive.EndsWith("]")) And ToponymFive.Length > 0 Then Adr = Adr & ToponymFive & ", "
            If Not (ToponymSix.StartsWith("[") And ToponymSix.EndsWith("]")) And ToponymSix.Length > 0 Then Adr = Adr & ToponymSix & ", "
            ' Removes the trailing ", ": the first TrimEnd drops the space and the second drops
            ' the comma.
            Return Adr.TrimEnd.TrimEnd(",")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Writes the full address, the short address and the per-level name array into
    ''' Usr.PersonalInfo and returns either the full or the short text. AddressComponents must have
    ''' at least seven entries.
    ''' </summary>
    Friend Function GetAddressFromComponents(Usr As User, Optional WithoutQ As Boolean = False, Optional FullAdr As Boolean = False, Optional ShortAddressSize As Integer = 3, Optional RetShortAddress As Boolean = False, Optional OnlyReturn As Boolean = False) As String
        Try
            Dim ComponentFound As Boolean = False
            ' If every id is -1, both texts are cleared and "" is returned without reading
            ' toponyms.
            For a As Integer = Usr.PersonalInfo.AddressComponents.Length - 1 To 0 Step -1
                If Usr.PersonalInfo.AddressComponents(a) > -1 Then
                    ComponentFound = True
                    Exit For
                End If
            Next
            If Not ComponentFound Then
                ' Все адресные параметры сброшены
                Usr.PersonalInfo.Address = ""
                Usr.PersonalInfo.ShortAddress = ""
                Return ""
            End If
            ReadToponyms(Nothing, 0, Nothing, False, False, False, Nothing, False)
            Dim A0, A1, A2, A3, A4, A5, A6 As Integer
            ' Each id is looked up across the whole cache. A negative index is treated as not
            ' found, and that level stays an empty string.
            A0 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(0), 0, 0, MyParams.Toponyms.Count - 1)
            A1 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(1), 0, 0, MyParams.Toponyms.Count - 1)
            A2 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(2), 0, 0, MyParams.Toponyms.Count - 1)
            A3 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(3), 0, 0, MyParams.Toponyms.Count - 1)
            A4 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(4), 0, 0, MyParams.Toponyms.Count - 1)
            A5 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(5), 0, 0, MyParams.Toponyms.Count - 1)
            A6 = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(6), 0, 0, MyParams.Toponyms.Count - 1)
            Dim ToponymOne, ToponymTwo, ToponymThree, ToponymFour, ToponymFive, ToponymSix, ToponymSeven As String
            ToponymOne = "" : ToponymTwo = "" : ToponymThree = "" : ToponymFour = "" : ToponymFive = "" : ToponymSix = "" : ToponymSeven = ""
            If A0 > -1 Then ToponymOne = MyParams.Toponyms(A0).Name
            If A1 > -1 Then ToponymTwo = MyParams.Toponyms(A1).Name
            If A2 > -1 Then ToponymThree = MyParams.Toponyms(A2).Name
            If A3 > -1 Then ToponymFour = MyParams.Toponyms(A3).Name
            If A4 > -1 Then ToponymFive = MyParams.Toponyms(A4).Name
            If A5 > -1 Then ToponymSix = MyParams.Toponyms(A5).Name
            ' Only level 6 gets the configured prefix and its trailing space. Any levels beyond
            ' it, filled just below, get no prefix.
            If A6 > -1 Then ToponymSeven = If(MyParams.UseApartmentPrefix, MyParams.ApartmentPrefix & " ", "") & MyParams.Toponyms(A6).Name
            Dim Adr As String
            Dim SAdr As String
            Adr = "" : SAdr = ""
            Dim ToponymStr() As String
            ToponymStr = {ToponymOne, ToponymTwo, ToponymThree, ToponymFour, ToponymFive, ToponymSix, ToponymSeven}
            Dim i As Integer = 0
            ' Extends the name array when AddressComponents has more than seven slots, and
            ' resolves the extra ids the same way.
            If ToponymStr.Length < Usr.PersonalInfo.AddressComponents.Length Then
                ReDim Preserve ToponymStr(Usr.PersonalInfo.AddressComponents.Length - 1)
                For n As Integer = 7 To Usr.PersonalInfo.AddressComponents.Length - 1
                    Dim TI As Integer
                    TI = FindIndexCore.FindInToponymsByID(Usr.PersonalInfo.AddressComponents(n), 0, 0, MyParams.Toponyms.Count - 1)
                    If TI > -1 Then
                        ToponymStr(n) = MyParams.Toponyms(TI).Name
                    Else
                        ToponymStr(n) = ""
                    End If
                Next
            End If
            For n As Integer = ToponymStr.Length - 1 To 0 Step -1
                If Not (ToponymStr(n).StartsWith("[") And ToponymStr(n).EndsWith("]")) Then
                    If ToponymStr(n).Length > 0 Then
                        ' Builds the text by prepending, from the last level down. Each name gets
                        ' a leading ", " except level 0. For [City, "", Street, 12], the result
                        ' grows from ", 12" to ", Street, 12" and then to "City, Street, 12".
                        Adr = If(n = ToponymStr.Length - 1, ", ", If(n = 0, "", ", ")) & ToponymStr(n) & Adr
                        i += 1
                    Else
                        If Not MyParams.ShortAddressClearFree Then i += 1
                    End If
                End If
            Next
            ' Tail mode keeps the last ShortAddressSize usable names. With size 3 and [City,
            ' District, Street, 12, Apt 5], it gives "Street, 12, Apt 5". Empty names do not count
            ' toward the size.
            If Not MyParams.ShortAddressType Then
                Dim AddinString As String
                AddinString = ", "
                Dim ToponymCounter As Integer
                ToponymCounter = 0
                SAdr = ""
                For n As Integer = ToponymStr.Length - 1 To 0 Step -1
                    If Not (ToponymStr(n).StartsWith("[") And ToponymStr(n).EndsWith("]")) Then
                        If ToponymStr(n).Length > 0 Then
                            SAdr = ToponymStr(n) & AddinString & SAdr
                            ToponymCounter += 1
                        End If
                        If ToponymCounter >= ShortAddressSize Then Exit For
                    End If
                Next
            Else
                Dim AddinString As String
                AddinString = ", "
                ' Offset mode keeps every usable name from index ShortAddressSize-1 onward, so
                ' size 3 starts at Street. A size of 0 or less starts at index 0 and keeps all
                ' names.
                For n As Integer = ShortAddressSize - 1 To ToponymStr.Length - 1
                    If n < 0 Then Continue For
                    If Not (ToponymStr(n).StartsWith("[") And ToponymStr(n).EndsWith("]")) Then
                        If ToponymStr(n).Length > 0 Then SAdr = SAdr & AddinString & ToponymStr(n)
                    End If
                Next
            End If
            ' Trimming commas and spaces cleans up a leading ", " left when level 0 is empty or
            ' bracketed, and the trailing ", " left by tail mode.
            Usr.PersonalInfo.Address = Adr.Trim.Trim(CChar(",")).Trim
            Usr.PersonalInfo.ShortAddress = SAdr.Trim.Trim(CChar(",")).Trim

            ' The stored array still holds empty and bracketed entries and the apartment prefix,
            ' one element per level.
            Usr.PersonalInfo.AddressComponentsStr = ToponymStr
            Return If(RetShortAddress, Usr.PersonalInfo.ShortAddress, Usr.PersonalInfo.Address)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the cached name for an id by scanning from the end. A negative id returns "". An id
    ''' not found returns "???" for levels below 6, or "" when WithoutQ is set; levels 6 and up
    ''' always return "".
    ''' </summary>
    Friend Function FindAddressComponentFromID(ID As Long, Toponym As Integer, Parent As Integer, Optional WithoutQ As Boolean = False, Optional NoLevel As Boolean = False) As String
        Try
            If ID < 0 Then Return ""
            For i As Integer = MyParams.Toponyms.Count - 1 To 0 Step -1
                Dim i1 As Long
                i1 = MyParams.Toponyms(i).id
                If i1 = ID Then
                    Return MyParams.Toponyms(i).Name
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

        ' This fallback is also reached after a logged exception, so an error yields "???" or ""
        ' just like a missing id.
        If Toponym < 6 Then
            Return If(Not WithoutQ, "???", "")
        End If
        Return ""
    End Function

End Module
