' Two administrator-side command handlers, both driven by a string array whose fixed positions
' carry the request fields. The first replaces the web portal's look and settings. It wipes the
' personalization folder, extracts recognised files from a Base64 ZIP, and stores the scalar
' settings and the normalized back-link URL. It then queues SQL that rewrites the contacts and
' custom menu tables, rewrites the web config, and may restart HTTPS. The second changes one field
' of a subscriber's personal data, chosen by a numeric code, and replies to the terminal with
' success or a WAITER_BAD message.
Imports Ionic.Zip

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Applies a full web personalization package. Without a cashier or without Administration
    ''' permission nothing is changed and no reply is sent. Text positions used: 1 portal name, 2
    ''' enable flag, 3 basement, 4 language, 5 language switch, 6 back URL, 7 contacts, 9 other
    ''' path, 10 custom menu, 11 ZIP, 12 to 22 certificate and HTTP options, 23 address whitelist.
    ''' </summary>
    Friend Sub Service_SET_WEB_PERSONALIZE_FILES(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    ' Everything from an earlier package is removed before extraction. The folder
                    ' is created if missing, then deleted recursively, ignoring any error, then
                    ' created again together with its OtherPath subfolder.
                    Dim path As String = PreparePath(ConfPath & "\WEB_Personalize\")
                    ' Set further down from old-versus-new comparisons. It decides whether HTTPS
                    ' is initialised again at the end.
                    Dim needreinit As Boolean
                    Try
                        If IO.Directory.Exists(path) = False Then MkDir(path)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Try
                        IO.Directory.Delete(path, True)
                    Catch ex As Exception
                    End Try
                    If IO.Directory.Exists(path) = False Then MkDir(path)
                    If IO.Directory.Exists(PreparePath(path & "OtherPath\")) = False Then MkDir(PreparePath(path & "OtherPath\"))
                    ' Temporary files are cleared in both folders after they are recreated, in
                    ' case the recursive delete above failed and left old content.
                    KillTMPinPath(path)
                    KillTMPinPath(PreparePath(path & "OtherPath\"))

                    ' All file references are reset first. Any file the new ZIP lacks therefore
                    ' ends up as an empty string rather than pointing at a deleted file.
                    MyParams.WebPersonalize.Favicon = ""
                    MyParams.WebPersonalize.LogonImg = ""
                    MyParams.WebPersonalize.MainImg = ""
                    MyParams.WebPersonalize.OtherPath = ""
                    MyParams.WebPersonalize.StaticPages = ""
                    MyParams.WebPersonalize.StyleFile = ""
                    MyParams.WebPersonalize.TemplateClear = ""
                    MyParams.WebPersonalize.TemplateDef = ""
                    MyParams.WEB_Custom_Crt_File = ""
                    MyParams.WEB_Custom_Key_File = ""
                    MyParams.WEB_Custom_Chain_File = ""

                    Try
                        ' Position 11 holds the ZIP archive in Base64. A bad encoding or a corrupt
                        ' archive is logged by the outer Catch, and the scalar settings below are
                        ' still applied.
                        Dim FileData As New IO.MemoryStream(BASE64ToByteArray((MyCommand(11))))
                        FileData.Flush()
                        FileData.Position = 0
                        Dim FileData2 As New IO.MemoryStream
                        FileData.Flush()
                        FileData.Position = 0
                        Dim ZIP = ZipFile.Read(FileData)
                        For Each f In ZIP
                            Try
                                ' Entries whose resolved target would fall outside the
                                ' personalization folder are skipped without extraction.
                                If IsPathInsideFolder(path, f.FileName) = False Then Continue For
                                ' Matching uses only the last path component without its
                                ' extension, so "Favicon.ico" and "img/Favicon.png" both count as
                                ' the favicon. Entries with any other name are ignored. The stored
                                ' path is the folder plus the lowercased entry name, for example
                                ' path & "favicon.ico".
                                Select Case IO.Path.GetFileNameWithoutExtension(f.FileName)
                                    Case "Favicon"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.Favicon = path & f.FileName.ToLower
                                    Case "LogonImg"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.LogonImg = path & f.FileName.ToLower
                                    Case "MainImg"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.MainImg = path & f.FileName.ToLower
                                    Case "StaticPages"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.StaticPages = path & f.FileName.ToLower
                                    Case "StyleFile"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.StyleFile = path & f.FileName.ToLower
                                    Case "TemplateClear"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.TemplateClear = path & f.FileName.ToLower
                                    Case "TemplateDef"
                                        f.Extract(path, ExtractExistingFileAction.OverwriteSilently)
                                        MyParams.WebPersonalize.TemplateDef = path & f.FileName.ToLower

                                End Select
                            Catch ex As Exception
                                ' A failing entry is logged on its own, and the remaining entries
                                ' are still processed.
                                ErrorToLog(ex)
                            End Try
                        Next
                        ZIP.Dispose()
                        ZIP = Nothing
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    MyParams.PortalName = MyCommand(1)
                    MyParams.WebPersonalize.UseWebPersonalize = CBool(MyCommand(2))
                    MyParams.WEB_Basement = MyCommand(3)
                    ' Slashes and backslashes are stripped from the language code before it is
                    ' compared below.
                    MyParams.WEB_Language = MyCommand(4).Replace("\", "").Replace("/", "")

                    Try
                        Dim lng As String = ""
                        ' Only "eng" and "ukr" are mapped to a language folder code. Each line of
                        ' that folder's Strings.txt fills Strings_WEB in order, with the markers
                        ' #13# and #10# turned back into CR and LF. Any error during loading is
                        ' silently ignored.
                        If MyParams.WEB_Language = "eng" Then
                            lng = "en"
                        ElseIf MyParams.WEB_Language = "ukr" Then
                            lng = "ua"
                        End If
                        Dim StringsPath As String = PreparePath(ConfPath & "\Language\" & lng & "\Strings.txt")
                        If IO.File.Exists(StringsPath) Then
                            Dim all() As String = IO.File.ReadAllLines(StringsPath)
                            Dim cnt As Integer = 0
                            For Each s In all
                                Strings_WEB(cnt) = s.Replace("#13#", vbCr).Replace("#10#", vbLf)
                                cnt += 1
                            Next
                        End If
                    Catch ex As Exception
                    End Try

                    MyParams.UserCanChangeWEBlanguage = CBool(MyCommand(5))
                    ' Evaluated before the new values are assigned, so it compares the stored
                    ' settings with the incoming ones. A change of back URL, certificate or key
                    ' file, certificate type or httpd config marks HTTPS for re-initialisation.
                    needreinit = MyParams.HTTP_Back <> MyCommand(6) Or
                        MyParams.WEB_Custom_Crt_File <> MyCommand(12) Or
                        MyParams.WEB_Custom_Key_File <> MyCommand(13) Or
                        MyParams.HTTPS_CertType <> CDbl(MyCommand(17)) Or
                        MyParams.HTTPd_Conf <> MyCommand(19)
                    MyParams.HTTP_Back = MyCommand(6)
                    MyParams.WEB_Custom_Crt_File = MyCommand(12)
                    MyParams.WEB_Custom_Key_File = MyCommand(13)
                    MyParams.WEB_Custom_Chain_File = MyCommand(14)
                    MyParams.DefWEBPageID = CInt(MyCommand(15))
                    MyParams.CustomDefWEBpage = MyCommand(16)
                    MyParams.HTTPS_CertType = CInt(MyCommand(17))
                    MyParams.UsePHPeval = CBool(MyCommand(18))
                    MyParams.HTTPd_Conf = MyCommand(19)
                    MyParams.ShowTrafChart = CBool(MyCommand(20))
                    MyParams.Use_WEB_IP_Filter = CBool(MyCommand(21))
                    MyParams.NoWEBindex = CBool(MyCommand(22))
                    MyParams.WEB_White_Addresses.Clear()
                    For Each whaddr In MyCommand(23).Split("*"c)
                        If whaddr.Length > 6 Then
                            If MyParams.WEB_White_Addresses.IndexOf(whaddr) < 0 Then MyParams.WEB_White_Addresses.Add(whaddr)
                        End If
                    Next

                    ' A value that is only a bare scheme is left as is. Any other value gets
                    ' exactly one trailing slash, so "portal.local//" becomes "portal.local/".
                    If MyParams.HTTP_Back.ToUpper <> "HTTP://" And MyParams.HTTP_Back.ToUpper <> "HTTPS://" Then
                        MyParams.HTTP_Back = MyParams.HTTP_Back.TrimEnd("/") & "/"
                    End If
                    If MyParams.HTTP_Back.ToLower.TrimStart.StartsWith("http://") = False And MyParams.HTTP_Back.ToLower.TrimStart.StartsWith("https://") = False Then
                        MyParams.HTTP_Back = "http://" & MyParams.HTTP_Back
                        MyParams.HTTP_Back = MyParams.HTTP_Back.Replace("///", "//")
                    End If

                    If MyParams.HTTPS_CertType > -1 Then
                        MyParams.HTTP_Back = MyParams.HTTP_Back.Replace("https://", "").Replace("http://", "")
                        MyParams.HTTP_Back = "https://" & MyParams.HTTP_Back
                    End If

                    MyParams.Contacts.Clear()
                    ' The contacts list is emptied first. The SQL loop below writes whatever
                    ' MyParams.Contacts holds after this call.
                    SLC2.GetContactsFromString(MyCommand(7))
                    MyParams.WebPersonalize.OtherPath = MyCommand(9)
                    ' Lowercasing happens last, after all scheme and slash handling.
                    MyParams.HTTP_Back = MyParams.HTTP_Back.ToLower

                    Try
                        MyParams.CustomMenu.Clear()
                        ' Menu items are separated by "||" and their fields by "~". The fields are
                        ' numeric ID, flag, flag, two texts and flag. An item whose first field is
                        ' not numeric is skipped. An item with fewer fields or a bad flag throws,
                        ' which ends the loop, although items already added are kept.
                        Dim cmnudata As String() = Split(MyCommand(10), "||")
                        For Each cm In cmnudata
                            Dim data() As String = cm.Split("~"c)
                            If IsNumeric(data(0)) Then
                                MyParams.CustomMenu.Add(New CustomMenuInfo(CInt(data(0)), CBool(data(1)), CBool(data(2)), data(3), data(4), CBool(data(5))))
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ' Each table's DELETE is queued before its INSERTs, so the stack replaces the
                    ' table contents with the in-memory lists rather than appending to them. Text
                    ' values pass through EscapeString before being placed in the quoted literals.
                    AddToSQLStack("DELETE FROM `contacts`;")
                    For n = 0 To MyParams.Contacts.Count - 1
                        Dim cnt As ContactsInfo = MyParams.Contacts(n)
                        AddToSQLStack("INSERT INTO `contacts` VALUES ('" & EscapeString(cnt.ContactName) & "', '" & EscapeString(cnt.ContactValue) & "')")
                    Next

                    AddToSQLStack("DELETE FROM `custom_menu`;")
                    For n = 0 To MyParams.CustomMenu.Count - 1
                        Dim cm As CustomMenuInfo = MyParams.CustomMenu(n)
                        AddToSQLStack("INSERT INTO `custom_menu` VALUES (" & cm.MenuID & ", '" & EscapeString(cm.Name) & "', '" & EscapeString(cm.URL) & "', " & Int(cm.InNewWindow) & ", " & Int(cm.InInterface) & ")")
                    Next
                    ' The config is written and personalization restarted only after every setting
                    ' above has been updated.
                    WriteWEBConfig()
                    StartPersonalization(False)
                    If needreinit = True Then
                        ' Only the HTTP and OpenSSL certificate types re-run HTTPS setup here. For
                        ' any other type, LastWinACMErefresh is cleared instead.
                        If MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.HTTP Or MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.OpenSSL Then
                            InitHTTPS(needreinit)
                        Else
                            MyParams.LastWinACMErefresh = Nothing
                        End If
                    End If
                    ' Telegram hooks are updated on a separate thread, so the handler returns
                    ' without waiting for that work.
                    Dim Starter As New Threading.Thread(AddressOf UpdateTelegramHooks)
                    Starter.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves both paths to absolute form and checks that the entry's target lies under the base
    ''' folder. A separator is appended to the base first, so a sibling folder whose name only
    ''' shares a prefix, such as "WEB_Personalize2", does not match. For example, base
    ''' "C:\conf\WEB_Personalize" with entry "..\x.png" resolves to "C:\conf\x.png", which fails the
    ''' prefix test. The comparison ignores case.
    ''' </summary>
    Private Function IsPathInsideFolder(baseFolder As String, entryName As String) As Boolean
        Dim fullBase As String = IO.Path.GetFullPath(baseFolder)
        If fullBase.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) = False Then fullBase &= IO.Path.DirectorySeparatorChar
        Dim fullTarget As String = IO.Path.GetFullPath(IO.Path.Combine(fullBase, entryName))
        Return fullTarget.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Positions used: 1 is the request ID echoed in every reply, 2 the subscriber's short GUID, 3
    ''' the field code, 4 the new value, and 5 an extra value for code 34. Requires EditClient
    ''' permission. An exception is logged, and for API_Engine connections it is also returned with
    ''' its stack trace.
    ''' </summary>
    Friend Sub Service_SET_PERSONAL_INFO(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                        Dim USR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                        If IsNothing(USR) = False Then
                            ' The edit is logged before the field is changed. A log entry is
                            ' therefore written even when the change is later rejected, for a
                            ' duplicate contract or an unknown code.
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client)
                            With USR.PersonalInfo
                                Select Case CInt(MyCommand(3))
                                    Case 0
                                        .FIO2 = MyCommand(4)
                                    Case 1
                                        ' Stored coordinates are cleared only when the address
                                        ' actually changes. Toponyms are reloaded before the new
                                        ' address is split into its components.
                                        If USR.PersonalInfo.Address <> MyCommand(4) Then USR.Billing.AdrCoords = ""
                                        ReadToponyms(Nothing, False)
                                        SetAddressComponents(USR, MyCommand(4))
                                    Case 2
                                        .Address2 = MyCommand(4)
                                    Case 3
                                        .Inform = MyCommand(4)
                                    Case 4
                                        .Inform2 = MyCommand(4)
                                    Case 5
                                        .Company = MyCommand(4)
                                    Case 6
                                        .ICQ = MyCommand(4)
                                    Case 7
                                        .Mail = MyCommand(4)
                                    Case 8
                                        .Skype = MyCommand(4)
                                    Case 9
                                        ' The contract must not match any other subscriber's
                                        ' contract without prefix. The subscriber's own record is
                                        ' excluded. On a match the contract is left unchanged
                                        ' and the success reply is skipped.
                                        For n = UsersArray.Count - 1 To 0 Step -1
                                            Dim CheckUSR As User = UsersArray(n)
                                            If CheckUSR.Autorize.ShortGUID <> USR.Autorize.ShortGUID Then
                                                If CheckUSR.PersonalInfo.ContractWithoutPreffix = MyCommand(4) Then
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Client with contract '{0}' already exist!", MyCommand(4))})
                                                    GoTo SkipSaving
                                                End If
                                            End If
                                        Next
                                        .Contract = MyCommand(4)
                                    Case 10
                                        .Passport = MyCommand(4)
                                    Case 11
                                        .HomeTel = MyCommand(4)
                                    Case 12
                                        .MobileTel = MyCommand(4)
                                    Case 13
                                        .BornIn = MyCommand(4)
                                    Case 14
                                        ' Dates arrive in binary form and are converted with
                                        ' DateFromBinary; code 23 works the same way.
                                        .BornDate = DateFromBinary(MyCommand(4))
                                    Case 15
                                        .Principal = MyCommand(4)
                                    Case 16
                                        .Bank = MyCommand(4)
                                    Case 17
                                        .RS = MyCommand(4)
                                    Case 18
                                        .KS = MyCommand(4)
                                    Case 19
                                        .INN = MyCommand(4)
                                    Case 20
                                        .KPP = MyCommand(4)
                                    Case 21
                                        .BIK = MyCommand(4)
                                    Case 22
                                        .OGRN = MyCommand(4)
                                    Case 23
                                        .PassportDate = DateFromBinary(MyCommand(4))
                                    Case 24
                                        .PassportCode = MyCommand(4)
                                    Case 25
                                        .PassportSeria = MyCommand(4)
                                    Case 26
                                        .PassportNumber = MyCommand(4)
                                    Case 27
                                        .LS = MyCommand(4)
                                    Case 28
                                        .LegalAddress = MyCommand(4)
                                    Case 29
                                        .MailingAddress = MyCommand(4)
                                    Case 30
                                        .BillingAddress = MyCommand(4)
                                    Case 31
                                        .Name = MyCommand(4)
                                    Case 32
                                        .SecondName = MyCommand(4)
                                    Case 33
                                        .ThirdName = MyCommand(4)
                                    Case 34
                                        AddFieldValue(USR, CLng(MyCommand(4)), MyCommand(5))
                                    Case 35
                                        .ContactPerson = MyCommand(4)
                                    Case 36
                                        ' BadDecimalSeparator is replaced with
                                        ' GoodDecimalSeparator before CSng. This lets the number
                                        ' parse under the current culture whichever separator the
                                        ' client sent.
                                        .VAT = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    Case 37
                                        .UseBaseVAT = CBool(MyCommand(4))
                                    Case 38
                                        .ZIP_CODE = CLng(MyCommand(4))
                                    Case Else
                                        ' Unknown field codes change nothing and skip the success
                                        ' reply.
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
                                        GoTo SkipSaving
                                End Select
                            End With
                            ' The success reply is sent only when the switch completed without
                            ' jumping to SkipSaving.
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
SkipSaving:
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                        End If
                    Else
                        ' A cashier without EditClient permission gets a refusal only on
                        ' API_Engine connections, using the formatted Strings(1125) message with
                        ' the cashier's login. Other connection types receive no reply.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
