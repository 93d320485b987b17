Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MySqlConnector
Imports Newtonsoft

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' True when relativeName resolves inside baseFolder. GetFullPath collapses any ".." segments
    ''' first. The separator is appended so that a sibling such as "WEB_Personalize2" cannot pass
    ''' the prefix test for "WEB_Personalize". The comparison ignores case.
    ''' </summary>
    Private Function IsInsideFolder(baseFolder As String, relativeName As String) As Boolean
        Dim basePath As String = Path.GetFullPath(baseFolder)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar) Then basePath &= Path.DirectorySeparatorChar
        Dim targetPath As String = Path.GetFullPath(Path.Combine(basePath, relativeName))
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Applies web portal settings for operators with Administration permission. MyCommand fields 1
    ''' to 25 are read by position; field 11 is a Base64 zip of branding files and field 8 is not
    ''' read. Files not in the new archive but set before are restored from WEB_Orig.
    ''' </summary>
    Friend Sub Service_SET_WEB_PERSONALIZE_FILES(ConnectedTerminal As Settings.ConnectedTerminalInfo,
                                      SBG As ServiceBG,
                                      MyCommand() As String,
                                      CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Return
            If Not CIND.CheckPermission(CashierPermission.Administration) Then Return
            ' The folder is emptied and recreated on every call, so only files from this archive
            ' survive. A failed delete is ignored and the recreate steps still run.
            Dim MyPath As String = PreparePath(ConfPath & "\WEB_Personalize\")
            Try
                If Not Directory.Exists(MyPath) Then MkDir(MyPath)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                Directory.Delete(MyPath, True)
            Catch ex As Exception
            End Try
            If Not Directory.Exists(MyPath) Then MkDir(MyPath)
            If Not Directory.Exists(PreparePath(MyPath & "OtherPath\")) Then MkDir(PreparePath(MyPath & "OtherPath\"))
            KillTMPinPath(MyPath)
            KillTMPinPath(PreparePath(MyPath & "OtherPath\"))
            ' Records which items were personalized before the settings are cleared below. Each
            ' flag is needed later to decide whether the stock file must be put back.
            Dim save_Favicon As Boolean = MyParams.WebPersonalize.Favicon.Length > 0
            Dim save_LogonImg As Boolean = MyParams.WebPersonalize.LogonImg.Length > 0
            Dim save_StaticPages As Boolean = MyParams.WebPersonalize.StaticPages.Length > 0
            Dim save_StyleFile As Boolean = MyParams.WebPersonalize.StyleFile.Length > 0
            Dim save_TemplateClear As Boolean = MyParams.WebPersonalize.TemplateClear.Length > 0
            Dim save_TemplateDef As Boolean = MyParams.WebPersonalize.TemplateDef.Length > 0
            Dim Favicon_Saved As Boolean = False
            Dim LogonImg_Saved As Boolean = False
            Dim StaticPages_Saved As Boolean = False
            Dim StyleFile_Saved As Boolean = False
            Dim TemplateClear_Saved As Boolean = False
            Dim TemplateDef_Saved As Boolean = False
            ' Cleared so that an item missing from the new archive ends up empty.
            MyParams.WebPersonalize.Favicon = ""
            MyParams.WebPersonalize.LogonImg = ""
            MyParams.WebPersonalize.MainImg = ""
            MyParams.WebPersonalize.OtherPath = ""
            MyParams.WebPersonalize.StaticPages = ""
            MyParams.WebPersonalize.StyleFile = ""
            MyParams.WebPersonalize.TemplateClear = ""
            MyParams.WebPersonalize.TemplateDef = ""
            ' Because these are cleared here, a non-empty field 12 or 13 always differs in the
            ' restart check below.
            MyParams.WEB_Custom_Crt_File = ""
            MyParams.WEB_Custom_Key_File = ""
            MyParams.WEB_Custom_Chain_File = ""
            Try
                Dim ms As New MemoryStream(BASE64ToByteArray(MyCommand(11)))
                ms.Flush()
                ms.Position = 0
                Dim trg As New MemoryStream
                ms.Flush()
                ms.Position = 0
                Dim Zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(ms)
                For Each e As Ionic.Zip.ZipEntry In Zip
                    ' A failing entry is logged and skipped, so the rest of the archive is still
                    ' extracted.
                    Try
                        ' Entries whose path resolves outside MyPath, such as "..\x", are skipped.
                        If Not IsInsideFolder(MyPath, e.FileName) Then Continue For
                        ' Matched by base name only, so "Favicon.ico" and "Favicon.png" both
                        ' count, and an entry in a subfolder keeps that subfolder. If two entries
                        ' share a name, the last one sets the path.
                        Select Case Path.GetFileNameWithoutExtension(e.FileName)
                            Case "Favicon"
                                e.Extract(MyPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                MyParams.WebPersonalize.Favicon = MyPath & e.FileName
                                Favicon_Saved = True
                            Case "LogonImg"
                                e.Extract(MyPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                MyParams.WebPersonalize.LogonImg = MyPath & e.FileName
                                LogonImg_Saved = True

                            Case "StaticPages"
                                e.Extract(MyPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                MyParams.WebPersonalize.StaticPages = MyPath & e.FileName
                                StaticPages_Saved = True

                            Case "StyleFile"
                                e.Extract(MyPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                MyParams.WebPersonalize.StyleFile = MyPath & e.FileName
                                StyleFile_Saved = True

                            Case "TemplateClear"
                                e.Extract(MyPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                MyParams.WebPersonalize.TemplateClear = MyPath & e.FileName
                                TemplateClear_Saved = True

                            Case "TemplateDef"
                                e.Extract(MyPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                MyParams.WebPersonalize.TemplateDef = MyPath & e.FileName
                                TemplateDef_Saved = True

                        End Select
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
                Zip.Dispose()
                Zip = Nothing
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Built from the language before field 4 replaces it, so the restored page matches the
            ' old language. For example, "eng" gives "staticpages_eng" and "rus" gives
            ' "staticpages".
            Dim page_name As String = "staticpages"
            If MyParams.WEB_Language <> "rus" Then page_name &= "_" & MyParams.WEB_Language
            ' After this, a flag is true only when the item was set before and the new archive
            ' lacks it.
            save_Favicon = save_Favicon And Not Favicon_Saved
            save_LogonImg = save_LogonImg And Not LogonImg_Saved
            save_StaticPages = save_StaticPages And Not StaticPages_Saved
            save_StyleFile = save_StyleFile And Not StyleFile_Saved
            save_TemplateClear = save_TemplateClear And Not TemplateClear_Saved
            save_TemplateDef = save_TemplateDef And Not TemplateDef_Saved
            ' Each pair holds a source file in WEB_Orig and its target path relative to the web
            ' root.
            Dim orig_files As New List(Of String())
            If save_Favicon Then
                orig_files.Add({ConfPath & "\WEB_Orig\favicon.ico", "\favicon.ico"})
            End If
            If save_LogonImg Then
                orig_files.Add({ConfPath & "\WEB_Orig\img\logo.png", "\img\logo.png"})
                orig_files.Add({ConfPath & "\WEB_Orig\web-cap\logo.png", "\web-cap\logo.png"})
                orig_files.Add({ConfPath & "\WEB_Orig\web-cap2\logo.png", "\web-cap2\logo.png"})
                orig_files.Add({ConfPath & "\WEB_Orig\kassa\img\logo.png", "\kassa\img\logo.png"})
            End If
            If save_StaticPages Then orig_files.Add({ConfPath & "\WEB_Orig\template\" & page_name & ".php", "\template\" & page_name & ".php"})
            If save_StyleFile Then orig_files.Add({ConfPath & "\WEB_Orig\style.php", "\style.php"})
            If save_TemplateClear Then orig_files.Add({ConfPath & "\WEB_Orig\template\clear.php", "\template\clear.php"})
            If save_TemplateDef Then orig_files.Add({ConfPath & "\WEB_Orig\template\default.php", "\template\default.php"})
            'Запись новых конфигурационных файлов
            MyParams.PortalName = MyCommand(1)
            MyParams.WebPersonalize.UseWebPersonalize = MyCommand(2)
            MyParams.WEB_Basement = MyCommand(3)
            ' Slashes are removed before the language code is used to build file paths.
            MyParams.WEB_Language = MyCommand(4).Replace("\", "").Replace("/", "")
            Try
                Dim strLNG As String = ""
                ' Any language other than eng or ukr leaves strLNG empty, so Strings.txt is read
                ' with no language subfolder.
                If MyParams.WEB_Language = "eng" Then
                    strLNG = "en"
                ElseIf MyParams.WEB_Language = "ukr" Then
                    strLNG = "ua"
                End If
                Dim StrFilePath As String = PreparePath(ConfPath & "\Language\" & strLNG & "\Strings.txt")
                If File.Exists(StrFilePath) Then
                    ' Line N of the file becomes Strings_WEB(N). The markers #13# and #10# turn
                    ' into CR and LF. Any error silently stops loading, and lines already copied
                    ' are kept.
                    Dim StringsArray() As String = File.ReadAllLines(StrFilePath)
                    Dim N As Integer = 0
                    For Each s As String In StringsArray
                        Strings_WEB(N) = s.Replace("#13#", vbCr).Replace("#10#", vbLf)
                        N += 1
                    Next

                End If
            Catch
            End Try

            MyParams.UserCanChangeWEBlanguage = MyCommand(5)
            ' Must be evaluated before the assignments below overwrite the stored values.
            Dim NeedToRebootApache As Boolean = MyParams.HTTP_Back <> MyCommand(6) Or
                    MyParams.WEB_Custom_Crt_File <> MyCommand(12) Or
                    MyParams.WEB_Custom_Key_File <> MyCommand(13) Or
                    MyParams.HTTPS_CertType <> MyCommand(17) Or
                    MyParams.HTTPd_Conf <> MyCommand(19) Or
                    MyParams.HTTPS_CertType <> MyCommand(17)
            ' Must come before HTTP_Back is overwritten on the next line.
            If MyParams.HTTP_Back <> MyCommand(6) Then MyParams.NeedToCheckApacheVersion = True
            MyParams.HTTP_Back = MyCommand(6)
            MyParams.WEB_Custom_Crt_File = MyCommand(12)
            MyParams.WEB_Custom_Key_File = MyCommand(13)
            MyParams.WEB_Custom_Chain_File = MyCommand(14)
            MyParams.DefWEBPageID = MyCommand(15)
            MyParams.CustomDefWEBpage = MyCommand(16)
            MyParams.HTTPS_CertType = MyCommand(17)
            MyParams.UsePHPeval = MyCommand(18)
            MyParams.HTTPd_Conf = MyCommand(19)
            MyParams.ShowTrafChart = MyCommand(20)
            MyParams.Use_WEB_IP_Filter = MyCommand(21)
            MyParams.NoWEBindex = MyCommand(22)
            MyParams.WEB_White_Addresses.Clear()
            Dim sar() As String = MyCommand(23).Split("*")
            For Each a As String In sar
                If a.Length > 6 AndAlso MyParams.WEB_White_Addresses.IndexOf(a) < 0 Then MyParams.WEB_White_Addresses.Add(a)
            Next
            MyParams.MoveToHTTPS = MyCommand(24)
            MyParams.FullOnlineInWEBkassa = MyCommand(25)

            ' Adds exactly one trailing slash, for example "host//" becomes "host/". A bare scheme
            ' is left alone.
            If MyParams.HTTP_Back.ToUpper <> "HTTP://" And MyParams.HTTP_Back.ToUpper <> "HTTPS://" Then MyParams.HTTP_Back = MyParams.HTTP_Back.TrimEnd("/") & "/"
            If Not MyParams.HTTP_Back.ToLower.TrimStart.StartsWith("http://") And Not MyParams.HTTP_Back.ToLower.TrimStart.StartsWith("https://") Then
                MyParams.HTTP_Back = ("http://" & MyParams.HTTP_Back).Replace("///", "//")
            End If
            ' Any certificate type above -1 forces the https scheme, whatever scheme was entered.
            If MyParams.HTTPS_CertType > -1 Then
                'Принудительно форсируем https
                MyParams.HTTP_Back = MyParams.HTTP_Back.Replace("https://", "").Replace("http://", "")
                MyParams.HTTP_Back = "https://" & MyParams.HTTP_Back
            End If

            MyParams.Contacts.Clear()
            SLC2.GetContactsFromString(MyCommand(7))
            MyParams.WebPersonalize.OtherPath = MyCommand(9)
            ' Lowercased last, after every prefix check above.
            MyParams.HTTP_Back = MyParams.HTTP_Back.ToLower

            Try
                MyParams.CustomMenu.Clear()
                ' Entries are split on "||" and fields on "~". An entry whose first field is not
                ' numeric, such as an empty one, is skipped. An entry with fewer than 6 fields
                ' throws, which keeps the entries added so far.
                Dim custom_menu_commands() As String = Split(MyCommand(10), "||")
                For Each current_custom_menu As String In custom_menu_commands
                    Dim CMD As String() = current_custom_menu.Split("~")
                    If IsNumeric(CMD(0)) Then
                        MyParams.CustomMenu.Add(New Settings.CustomMenuInfo(CMD(0), CMD(1), CMD(2), CMD(3), CMD(4), CMD(5)))
                    End If
                Next

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' Each table is wiped and then refilled from the in-memory lists. The DELETE must be
            ' queued before the INSERTs.
            AddToSQLStack("DELETE FROM `contacts`;")

            For i As Integer = 0 To MyParams.Contacts.Count - 1
                Dim m As Settings.ContactsInfo = MyParams.Contacts(i)
                AddToSQLStack("INSERT INTO `contacts` VALUES ('" & EscapeString(m.ContactName) & "', '" & EscapeString(m.ContactValue) & "')")
            Next

            AddToSQLStack("DELETE FROM `custom_menu`;")

            For i As Integer = 0 To MyParams.CustomMenu.Count - 1
                Dim m As Settings.CustomMenuInfo = MyParams.CustomMenu(i)
                AddToSQLStack("INSERT INTO `custom_menu` VALUES (" & m.MenuID & ", '" & EscapeString(m.Name) & "', '" & EscapeString(m.URL) & "', " & Int(m.InNewWindow) & ", " & Int(m.InInterface) & ")")
            Next
            If NeedToRebootApache Then
                For i As Integer = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim SMSC As SMSCardsInfo = MyParams.SMSCards(i)
                    If SMSC.CardType = SMScard.TelegramBot Then
                        UpdateTelegramHook(SMSC)
                    End If
                Next
            End If
            ' The web configuration is written before personalization runs with the restore list.
            WriteWEBConfig(True)
            StartPersonalization(False, NeedToRebootApache, orig_files)

            Try 'Записываем инфу о включении/выключении HTTPS
                ' The marker is written only when the docker nginx task folder exists. It records
                ' whether the certificate type is anything other than HTTP.
                If Directory.Exists(PreparePath(ConfPath & "\docker-task\nginx\")) Then
                    File.WriteAllText(PreparePath(ConfPath & "\docker-task\nginx\USE_HTTPS"), Int(MyParams.HTTPS_CertType <> Settings.HTTPS_CertTypeInfo.HTTP), New UTF8Encoding())
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            If ACME_INSTALLED Then
                MyParams.LastWinACMErefresh = Nothing
                ACME_INSTALLED = False
            End If

            If NeedToRebootApache Then
                'Вообще это можно и убрать, т.к. nginx теперь перечитывает конфиги сам
                Try 'Записываем инфу о перезапуске web-сервера
                    If Directory.Exists(PreparePath(ConfPath & "\docker-task\nginx\")) Then
                        File.WriteAllText(PreparePath(ConfPath & "\docker-task\nginx\RESTART"), "1", New UTF8Encoding())
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' InitHTTPS runs only for the HTTP and OpenSSL types. Any other type just resets
                ' LastWinACMErefresh.
                If MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.HTTP Or MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.OpenSSL Then
                    InitHTTPS(NeedToRebootApache)
                Else
                    MyParams.LastWinACMErefresh = Nothing
                End If
            End If

            Dim tr As New Thread(AddressOf UpdateTelegramHooks)
            tr.Start()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Changes one personal-data field of a client. Field 1 is the request id echoed in every
    ''' reply, 2 is the client short GUID, 3 selects the field (0 to 38), 4 is the value, and 5 is
    ''' used only by selector 34.
    ''' </summary>
    Friend Sub Service_SET_PERSONAL_INFO(ConnectedTerminal As Settings.ConnectedTerminalInfo,
                              SBG As ServiceBG,
                              MyCommand() As String,
                              CIND As Settings.CashierInfo)
        Try
            ' A command with fewer than two fields is ignored without a reply.
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) Then Return
                If Not CIND.CheckPermission(CashierPermission.EditClient) Then
                    ' Only API_Engine terminals are told of a missing permission; other terminals
                    ' get no reply.
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                    Return
                End If
                Dim user_id As Long = MyCommand(2)
                Dim _usrindex As Integer = -1
                Dim usr As User = FindUSRindexFromShortGUID(user_id, , , _usrindex)
                If Not IsNothing(usr) Then
                    ' The edit is logged before the selector is checked. An unknown selector or a
                    ' duplicate contract is still logged.
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client)
                    With usr.PersonalInfo
                        Select Case CInt(MyCommand(3))
                            Case 0
                                .FIO2 = MyCommand(4)
                            Case 1
                                ' Compared before SetAddressComponents stores the new address. The
                                ' coordinates are cleared only when the address actually changes.
                                If usr.PersonalInfo.Address <> MyCommand(4) Then usr.Billing.AdrCoords = ""
                                ReadToponyms()
                                SetAddressComponents(usr, MyCommand(4))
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
                                For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                    Dim u1 As User = UsersArray(i)
                                    ' The client being edited is skipped, so saving its own
                                    ' contract again is accepted. The check compares against
                                    ' ContractWithoutPreffix, while the value is stored in
                                    ' Contract.
                                    If u1.Autorize.ShortGUID <> usr.Autorize.ShortGUID Then
                                        If u1.PersonalInfo.ContractWithoutPreffix = MyCommand(4) Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), $"Client with contract '{MyCommand(4)}' already exist!"})
                                            Exit Sub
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
                                AddFieldValue(usr, MyCommand(4), MyCommand(5))
                            Case 35
                                .ContactPerson = MyCommand(4)
                            Case 36
                                ' Converts the bad decimal separator to the good one before
                                ' storing.
                                .VAT = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            Case 37
                                .UseBaseVAT = MyCommand(4)
                            Case 38
                                .ZIP_CODE = MyCommand(4)
                            ' Exit Sub skips the success reply.
                            Case Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                Exit Sub
                        End Select
                    End With
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' A non-numeric selector or client id ends up here. Only API_Engine terminals receive
            ' a failure reply.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
