' Handles terminal commands that read and write administrator settings kept in MyParams (RADIUS,
' Zajzev, UserSide and the card designer), plus commands that only write news and card
' selling-point entries to the action log. Each handler gets the connected terminal, the ServiceBG
' used to reply, the split command and the cashier, and does nothing when the cashier is Nothing;
' the settings handlers also require the Administration permission. GET handlers pack MyParams
' fields into one reply, and the Zajzev and UserSide SET handlers read the same fields back from
' MyCommand(1) onward in the same order. Failures are logged and, in most handlers, answered with
' WAITER_BAD echoing MyCommand(1).
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Replies with a SET_RADIUS_PARAMS message holding the RADIUS database settings and
    ''' attributes, then a WAITER acknowledgement echoing MyCommand(1).
    ''' </summary>
    Friend Sub Service_GET_RADIUS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sndArgs As New System.Text.StringBuilder
                    With MyParams
                        Dim sbrad As New System.Text.StringBuilder
                        For Each rad In MyParams.RADIUS_Attributes
                            ' Each attribute becomes "GUID||Name||Value" followed by "**", so two
                            ' attributes give "g1||n1||v1**g2||n2||v2**" with a trailing
                            ' separator, all packed into the last argument.
                            sbrad.Append(rad.GUID & "||" & rad.Name & "||" & rad.Value & "**")
                        Next
                        AddArgsToString(sndArgs, Int(.UseFreeRADIUS), .MySQLSrv_RADIUS, .MySQL_Port_RADIUS, .MySQL_DB_Name_RADIUS,
                                        .MySQL_Login_RADIUS, .MySQL_Pass_RADIUS, Int(.freeRADIUS_AlwaysPPP), sbrad.ToString)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_RADIUS_PARAMS", sndArgs.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            ' An exception while reading the settings or sending is logged and answered with
            ' WAITER_BAD carrying MyCommand(1).
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), True)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the Zajzev settings in the field order Service_SET_ZAJZEV_PARAMS reads them: use flag,
    ''' key, object IDs, log flag, bases.
    ''' </summary>
    Friend Sub Service_GET_ZAJZEV_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sndArgs As New System.Text.StringBuilder
                    With MyParams
                        Dim IDs As New System.Text.StringBuilder
                        For Each id As Int64 In .ZajzevObjects
                            ' IDs end with a trailing separator, so 101 and 202 give "101;202;".
                            ' On the way back the split yields an empty last piece, which the
                            ' length check there drops.
                            IDs.Append(id & ";")
                        Next
                        Dim strBB As New System.Text.StringBuilder
                        For i As Integer = 0 To .ZajzevBase.Count - 1
                            Dim bb = .ZajzevBase.Item(i)
                            ' Each base becomes "Name~ID^", for example "North~7^South~9^". The
                            ' trailing "^" leaves an empty piece after the split on "^", and it
                            ' splits into a single element that is skipped.
                            strBB.Append(bb.Name & "~" & bb.ID & "^")
                        Next
                        AddArgsToString(sndArgs, Int(.UseZajzev), .ZajzevKEY, IDs.ToString, Int(.ZajzevLogs), strBB.ToString)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_ZAJZEV_PARAMS", sndArgs.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the Zajzev settings from MyCommand(1) to MyCommand(5), then adds a client service
    ''' for every base that has none. Only the failure path replies to the terminal here.
    ''' </summary>
    Friend Sub Service_SET_ZAJZEV_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sndArgs As New System.Text.StringBuilder
                    With MyParams
                        ' Cleared first so the call replaces the ID list rather than merging into
                        ' it.
                        .ZajzevObjects.Clear()
                        ' Flags are assigned from strings by implicit conversion. Text that does
                        ' not convert throws into the outer Catch, which answers WAITER_BAD.
                        .UseZajzev = MyCommand(1)
                        .ZajzevKEY = MyCommand(2)
                        Dim ids = MyCommand(3).Split(";"c, StringSplitOptions.None)
                        For Each id In ids
                            ' Only numeric pieces longer than two characters are kept. "12" is
                            ' dropped although numeric, while "12345" becomes 12345. A CLng
                            ' overflow is swallowed by the inner Try, so one bad ID does not stop
                            ' the others.
                            If id.Length > 2 Then
                                Try
                                    If IsNumeric(id) Then
                                        .ZajzevObjects.Add(CLng(id))
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        Next
                        .ZajzevLogs = MyCommand(4)

                        ' Rebuilt from scratch like the ID list, so bases missing from the command
                        ' disappear.
                        .ZajzevBase.Clear()
                        Dim strBB = MyCommand(5).Split("^"c, StringSplitOptions.None)
                        For Each bb In strBB
                            'bb.       SS~SS^SS~SS^SS~SS
                            Dim sbb = bb.Split("~"c, StringSplitOptions.None)
                            'sbb  ...  SS  SS
                            If sbb.Length > 1 Then
                                ' Only the first two parts are used, so "A~1~x" gives name A and
                                ' ID 1.
                                Dim bbb = New Settings.TrinitYBaseInfo(sbb(0), sbb(1))
                                If Not IsNothing(bbb) Then
                                    .ZajzevBase.Add(bbb)
                                End If
                            End If
                        Next

                        'Create services for zajzev bases
                        Dim SRV_CREATED As Boolean = False
                        For i As Integer = 0 To MyParams.ZajzevBase.Count - 1
                            Dim bb = MyParams.ZajzevBase(i)
                            ' The key is "128508" followed by the first ten characters of the hash
                            ' text of the base ID. A hash text shorter than ten characters makes
                            ' Substring throw, ending in WAITER_BAD. A later call with the same
                            ' base builds the same key, so when the lookup finds the earlier
                            ' service nothing new is added.
                            Dim NS_GUID = GetInt64HashCode(bb.ID).ToString.Substring(0, 10)
                            Dim SRVc = FindServiceIndexFromGUID("128508" & NS_GUID)
                            If IsNothing(SRVc) Then
                                SRVc = New Settings.CustomServiceInfo("Zajzev - " & bb.Name, 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays,
                              "128508" & NS_GUID, 0, False, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.Zajzev, False, 0, 0, New List(Of Long))
                                ' Creation is logged as an automatic ServiceAdd with the new
                                ' service's GUID and name. The Tag set below keeps the base ID on
                                ' the service.
                                WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, SRVc.GUID, 0, SRVc.Name)
                                SRVc.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth 'Раз в месяц
                                SRVc.GetoutAfterPeriod = 0  'Не списывать при снятии с обслуживания
                                SRVc.Tag = bb.ID
                                MyParams.ClientServices.Add(SRVc)
                                SRV_CREATED = True
                            End If
                        Next
                        ' NeedToResend_Services is raised only when at least one service was
                        ' created in this call and SVCc is not Nothing.
                        If SRV_CREATED Then
                            If Not IsNothing(SVCc) Then
                                NeedToResend_Services = True
                            End If
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the UserSide settings from MyCommand(1) to MyCommand(12) and starts the background
    ''' UserSide thread when needed. When UserSide is enabled it pushes every user and tariff.
    ''' Errors are only logged, and no WAITER or WAITER_BAD reply is sent.
    ''' </summary>
    Friend Sub Service_SET_USERSIDE_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim sndArgs As New System.Text.StringBuilder
                        With MyParams
                            .UserSideAddress = MyCommand(2).ToLower.Replace("api.php", "").TrimEnd("/"c)
                            .UserSideKey = MyCommand(3)
                            .UserSideBillingID = MyCommand(4)
                            .UseUserSideLogs = MyCommand(5)
                            .UseUserSideTariffs = MyCommand(6)
                            .NewUserSide = MyCommand(7)
                            .UseUserSideIPFilter = MyCommand(8)

                            .UserSide_AllowedIP.Clear()
                            ' Outer semicolons are trimmed before splitting, so ";a;b;" gives a
                            ' and b.
                            .UserSide_AllowedIP.AddRange(Split(MyCommand(9).Trim(";"c), ";"))
                            ' Every empty entry is dropped, so "a;;;b" leaves only "a" and "b"
                            ' in the list.
                            .UserSide_AllowedIP.RemoveAll(Function(ip) ip = "")
                            .UserSideCashier = MyCommand(10)
                            .TalraRen_IP = MyCommand(11)
                            ' This compares the still-old UseUserSide with the new value, so it is
                            ' true only when switching from off to on, and then the balance-check
                            ' time resets to now. It has to run before UseUserSide is overwritten
                            ' further down.
                            If Not .UseUserSide = MyCommand(1) And MyCommand(1) = True Then
                                MyParams.LastCheckBalanceInUserSide = Now
                            End If
                            .UsersideAddresses.Clear()
                            Dim addr = MyCommand(12).Split(";"c, StringSplitOptions.None)
                            For Each a In addr
                                ' Non-numeric pieces are skipped, including the empty one after a
                                ' trailing ";". A numeric piece outside the Short range makes
                                ' CShort throw.
                                If IsNumeric(a) Then
                                    .UsersideAddresses.Add(CShort(a))
                                End If
                            Next
                            ' Exactly eight numbers are required. "1;2;3" yields three, so the
                            ' whole list is replaced by the built-in eight.
                            If Not .UsersideAddresses.Count = 8 Then
                                .UsersideAddresses = New List(Of Short) From {2, 0, 3, 1, 4, 2, 5, 3}
                            End If

                            ' A new thread starts in two cases: when the existing one is neither
                            ' Running nor WaitSleepJoin (for example, it has finished), or when
                            ' none exists and NewUserSide is off. With a running thread, or with
                            ' no thread and NewUserSide on, the start is skipped.
                            If Not IsNothing(UserSide_Thread) Then
                                If Not UserSide_Thread.ThreadState = Threading.ThreadState.Running And
                       Not UserSide_Thread.ThreadState = Threading.ThreadState.WaitSleepJoin Then
                                    GoTo startThread
                                End If
                            End If
                            If Not .UseUserSide = MyCommand(1) And MyCommand(1) = True And IsNothing(UserSide_Thread) And Not .NewUserSide Then
                                GoTo startThread
                            End If
                            If IsNothing(UserSide_Thread) And Not .NewUserSide Then
                                GoTo startThread
                            End If
                            GoTo skipStart
startThread:
                            Dim SBGClient As New UserSide_BG
                            ' UserSide_Thread keeps the reference so that later calls can check
                            ' its state. The web config is written right after starting.
                            UserSide_Thread = New Threading.Thread(AddressOf SBGClient.Go)
                            UserSide_Thread.Start()
                            WriteWEBConfig(True)
skipStart:

                            ' Stored only after the balance-time check and the thread decision,
                            ' because both compare against the old value.
                            .UseUserSide = MyCommand(1)
                            If .UseUserSide = True Then
                                ' While enabled, every user and then every tariff is pushed to
                                ' UserSide, from last to first.
                                For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                    UpdateUserInUserSide(UsersArray(i), False)
                                Next
                                For i As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                                    UpdateUserSideTariff(MyParams.Tarifs(i))
                                Next
                            End If
                            ' The web config is written again after all changes, even when the
                            ' start path has already written it.
                            WriteWEBConfig(True)
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, , False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with SET_USERSIDE_PARAMS in the same order Service_SET_USERSIDE_PARAMS reads
    ''' MyCommand(1) to MyCommand(12), then sends the WAITER acknowledgement.
    ''' </summary>
    Friend Sub Service_GET_USERSIDE_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sndArgs As New System.Text.StringBuilder
                    With MyParams
                        Dim IPsAllowed = JsonConversionExtensions.MyJoin(.UserSide_AllowedIP.ToArray, ";")
                        ' A Nothing result from MyJoin is sent as an empty field.
                        If IsNothing(IPsAllowed) Then IPsAllowed = ""
                        Dim Addresses As String = ""
                        For Each a In .UsersideAddresses
                            ' Each entry is followed by ";", so entries 2 and 0 give "2;0;". The
                            ' SET side skips the trailing empty piece because it is not numeric.
                            Addresses &= a & ";"
                        Next
                        AddArgsToString(sndArgs, Int(.UseUserSide), .UserSideAddress, .UserSideKey, .UserSideBillingID,
                                       Int(.UseUserSideLogs), Int(.UseUserSideTariffs), Int(.NewUserSide), Int(.UseUserSideIPFilter), IPsAllowed,
                                       .UserSideCashier, .TalraRen_IP, Addresses)
                    End With
                    SBG.Send(ConnectedTerminal, "SET_USERSIDE_PARAMS", sndArgs.ToString)
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the designer text, the login characters and the card size, then unpacks a base64 zip
    ''' into the ConfPath folder. Nothing is sent on success. Failures in the image part are
    ''' swallowed, and the fields assigned before it stay changed.
    ''' </summary>
    Friend Sub Service_SET_CARDS_DESIGNER_INFO(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            .CardsDesignerInfo = MyCommand(1)
                            ' Each character of MyCommand(2) becomes one element, so "abc" gives
                            ' three. An empty string gives an upper bound of -1, which is an empty
                            ' array.
                            ReDim .CharsToLogin2(MyCommand(2).Length - 1)
                            For n As Integer = 0 To MyParams.CharsToLogin2.Length - 1
                                .CharsToLogin2(n) = MyCommand(2)(n)
                            Next

                            .CardsConfig.CardWidth = MyCommand(3)
                            .CardsConfig.CardHeight = MyCommand(4)

                            Try
                                ' MyCommand(5) is decoded from base64 and read as a zip. Bad input
                                ' falls into the silent Catch after the other settings are already
                                ' stored.
                                Dim NsSource As New IO.MemoryStream(BASE64ToByteArray(MyCommand(5)))
                                NsSource.Flush()
                                NsSource.Position = 0

                                Dim nMemStrem As New IO.MemoryStream
                                NsSource.Flush()
                                NsSource.Position = 0

                                Dim tmpFolder As String = PreparePath(ConfPath & "\")
                                KillTMPinPath(tmpFolder)
                                Try
                                    'deleting old file and preparing recieving folder
                                    If IO.File.Exists(PreparePath(tmpFolder & "\CardImg.dat")) Then
                                        IO.File.Delete(PreparePath(tmpFolder & "\CardImg.dat"))
                                    End If
                                Catch ex As Exception

                                End Try
                                ' The full folder path gets a trailing separator so the prefix
                                ' test matches whole folder names. For "C:\conf\", an entry
                                ' resolving to "C:\conf2\x" or through "..\" fails StartsWith and
                                ' is skipped.
                                Dim tmpFolderFull As String = IO.Path.GetFullPath(tmpFolder)
                                If Not tmpFolderFull.EndsWith(IO.Path.DirectorySeparatorChar) AndAlso Not tmpFolderFull.EndsWith(IO.Path.AltDirectorySeparatorChar) Then
                                    tmpFolderFull &= IO.Path.DirectorySeparatorChar
                                End If
                                Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(NsSource)
                                    For Each ex As Ionic.Zip.ZipEntry In zip
                                        Try
                                            Dim entryTarget As String = IO.Path.GetFullPath(IO.Path.Combine(tmpFolderFull, ex.FileName))
                                            If Not entryTarget.StartsWith(tmpFolderFull, StringComparison.OrdinalIgnoreCase) Then
                                                Continue For
                                            End If
                                            ' Extraction overwrites existing files in the folder.
                                            ' An entry named CardImg.dat lands where
                                            ' Service_GET_CARDS_DESIGNER_INFO reads it. A failing
                                            ' entry is logged and the loop goes on.
                                            ex.Extract(tmpFolder, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                        Catch exx As Exception
                                            ErrorToLog(exx, , False)
                                        End Try

                                    Next
                                End Using
                            Catch ex As Exception

                            End Try
                        End With

                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
                        ErrorToLog(ex, , False)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns everything in one WAITER message: MyCommand(1), the designer text, the login
    ''' characters, the width, the height and the image zip as base64, which is the form
    ''' Service_SET_CARDS_DESIGNER_INFO unpacks.
    ''' </summary>
    Friend Sub Service_GET_CARDS_DESIGNER_INFO(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            Dim NsSource As New IO.MemoryStream
                            Dim ZipFile As New Ionic.Zip.ZipFile()
                            ZipFile.UseUnicodeAsNecessary = True
                            ' Entries are stored uncompressed. When CardImg.dat is absent the
                            ' archive is still saved with no entries, so the reply always carries
                            ' a zip.
                            ZipFile.CompressionLevel = Ionic.Zlib.CompressionLevel.None
                            If IO.File.Exists(PreparePath(ConfPath & "\CardImg.dat")) Then
                                Dim NsPhoto As New IO.MemoryStream(IO.File.ReadAllBytes(PreparePath(ConfPath & "\CardImg.dat")))
                                ZipFile.AddEntry("CardImg.dat", NsPhoto)
                            End If
                            ZipFile.Save(NsSource)
                            NsSource.Flush()
                            ZipFile = Nothing
                            ' Joining with "" turns the character array back into the single
                            ' string that the SET handler splits per character.
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), .CardsDesignerInfo, MyJoin(.CharsToLogin2, ""), .CardsConfig.CardWidth, .CardsConfig.CardHeight, GenerateBASE64_2byte(NsSource.ToArray))
                            NsSource.Close()
                            NsSource = Nothing
                        End With

                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
                        ErrorToLog(ex, , False)
                    End Try
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads MyCommand from index 1 as (id, text) pairs and logs a NewsRemove by this cashier for
    ''' each numeric id. {cmd,"5","A","x","B"} logs 5 with A and skips x. A numeric id in the last
    ''' slot with no text after it makes MyCommand(i + 1) throw, ending in WAITER_BAD.
    ''' </summary>
    Friend Sub Service_REMOVE_NEWS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = 1 To MyCommand.Length - 1 Step 2
                    If IsNumeric(MyCommand(i)) Then
                        WriteActionLog(InitiatorAction.NewsRemove, InitiatorType.Cashier, CIND.GUID, MyCommand(i), 0, MyCommand(i + 1))
                    End If
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same (id, text) pairing and numeric-id filter as the removal handler, but logs
    ''' NewsEdit.
    ''' </summary>
    Friend Sub Service_EDIT_NEWS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = 1 To MyCommand.Length - 1 Step 2
                    If IsNumeric(MyCommand(i)) Then
                        WriteActionLog(InitiatorAction.NewsEdit, InitiatorType.Cashier, CIND.GUID, MyCommand(i), 0, MyCommand(i + 1))
                    End If
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same (id, text) pairing and numeric-id filter, but logs NewsCreate.
    ''' </summary>
    Friend Sub Service_ADD_NEWS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = 1 To MyCommand.Length - 1 Step 2
                    If IsNumeric(MyCommand(i)) Then
                        WriteActionLog(InitiatorAction.NewsCreate, InitiatorType.Cashier, CIND.GUID, MyCommand(i), 0, MyCommand(i + 1))
                    End If
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads MyCommand from index 1 in triples. The middle value is logged as the id, and the first
    ''' and third as extra fields; a triple with an empty first field is skipped. {cmd,"P","12","x"}
    ''' logs 12 with P and x. An incomplete final triple makes the index go out of range, ending in
    ''' WAITER_BAD.
    ''' </summary>
    Friend Sub Service_UPDATED_CARDS_SELLING_POINT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = 1 To MyCommand.Length - 1 Step 3
                    If MyCommand(i).Length > 0 Then
                        WriteActionLog(InitiatorAction.CardSetSelingpoint, InitiatorType.Cashier, CIND.GUID, MyCommand(i + 1), 0, MyCommand(i), MyCommand(i + 2))
                    End If
                Next
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)
            ErrorToLog(ex, , False)
        End Try
    End Sub

End Module
End Namespace
