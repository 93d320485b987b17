' Downloads a signed blocklist dump from a remote SOAP operator-request service and turns it into
' an address list with a firewall deny rule. ProcessSIGN builds or copies the XML request and
' signs it with OpenSSL or copies a ready signature. It sends both through SendRequest, then polls
' GetResult with the returned code until a zip archive arrives, which ExtractBadHosts unpacks into
' the BadHosts config folder. LoadBadHostFile later parses the XML named by BadHostFile into IP,
' subnet and domain entries and queues them for linked devices. NowReadNewBadHosts and
' NowBadHostReading keep each phase from overlapping itself, and BadHost_LastDumpDate decides when
' the next download is due.
Imports System.ServiceModel
Imports System.Xml
Imports Ionic.Zip


Namespace ZentaLia
Class NewBadHost

    ''' <summary>
    ''' Endpoint shared by SendRequest and GetResult; each call builds a fresh channel to it.
    ''' </summary>
    Private VigruzkaURL As String = "http://vigruzki.rkn.gov.ru/services/OperatorRequest/"
    ''' <summary>
    ''' Path of the extracted XML dump that LoadBadHostFile reads; it starts empty and must be set
    ''' before that method runs.
    ''' </summary>
    Friend BadHostFile As String = ""


    ''' <summary>
    ''' Builds the request document. Its declared windows-1251 encoding matches the encoder
    ''' ProcessSIGN writes it with, so the signed bytes agree with the declaration. The requestTime
    ''' format gives milliseconds and a +hh:mm local offset.
    ''' </summary>
    Friend Function GeneratingRequest() As String 'Формирование Запроса
        Dim sb As Text.StringBuilder = New Text.StringBuilder
        sb.Append("<?xml version=""1.0"" encoding=""windows-1251""?>" & NewLineConst)
        sb.Append("<request>" & NewLineConst)
        sb.Append("<requestTime>" & Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fffzzz") & "</requestTime>" & NewLineConst)
        ' The operator name sits inside CDATA and literal double quotes, so it appears quoted in
        ' the document; the other values are inserted as-is.
        sb.Append("<operatorName><![CDATA[""" & MyParams.BadHost_Operator & """]]></operatorName>" & NewLineConst)
        sb.Append("<inn>" & MyParams.BadHost_INN & "</inn>" & NewLineConst)
        sb.Append("<ogrn>" & MyParams.BadHost_OGRN & "</ogrn>" & NewLineConst)
        sb.Append("<email>" & MyParams.BadHost_Email & "</email>" & NewLineConst) 'Можно и не передавать
        sb.Append("</request>" & NewLineConst)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Runs one download cycle when the last dump is older than BAD_HOST_REFRESH_TIME hours or a
    ''' forced refresh is flagged. Failures set BadHost_LastDumpDate 0.75 of the interval into the
    ''' past, so a retry comes after a quarter of it: with 12 hours the date becomes now minus 9
    ''' hours and the next try is due in 3.
    ''' </summary>
    Friend Sub ProcessSIGN()
        Try
            If ((Now - MyParams.BadHost_LastDumpDate).TotalHours > MyParams.BAD_HOST_REFRESH_TIME Or BG_Worker.IgnoreBadHostsTime) Then
                ' Exit Sub here skips the reset at the end, so the running cycle keeps its hold on
                ' the flag.
                If NowReadNewBadHosts Then Exit Sub

                BG_Worker.IgnoreBadHostsTime = False
                Dim BH_Path As String = PreparePath(ConfPath & "\BadHosts\")

                Try
                    If Not IO.Directory.Exists(BH_Path) Then MkDir(BH_Path)
                Catch ex As Exception
                End Try

                ' Cleared after the outer Try, so a logged exception also releases it.
                NowReadNewBadHosts = True

                Dim NewXMLFile = BH_Path & "request.xml" 'Объявляем имя файла в который сохраняем XML запрос
                ' Old request and signature files are removed so the existence checks further down
                ' reflect only this cycle's files.
                Try
                    If IO.File.Exists(NewXMLFile) Then IO.File.Delete(NewXMLFile)
                    If IO.File.Exists(NewXMLFile & ".sign") Then IO.File.Delete(NewXMLFile & ".sign")
                Catch ex As Exception
                End Try
                ' A hand-made request in the Static folder overrides the generated one.
                If Not IO.File.Exists(PreparePath(BH_Path & "Static\request.xml")) Then 'Проверяем наличие статического файла
                    Dim XMLText As String = GeneratingRequest() 'Формируем XML Запрос
                    Using sw As New IO.StreamWriter(NewXMLFile, False, Text.Encoding.GetEncoding("Windows-1251"))
                        sw.Write(XMLText)
                        sw.Close()
                    End Using
                Else
                    FileCopy(PreparePath(BH_Path & "Static\request.xml"), NewXMLFile)
                    WriteToLog(Strings(961), False)
                End If

                ' A ready signature in Static is preferred, .sign over .sig; Sig records that the
                ' .sig name was chosen so the copy below takes the right source.
                Dim SigFileName = PreparePath(BH_Path & "Static\request.xml.sign")
                Dim Sig As Boolean = False
                If Not IO.File.Exists(SigFileName) Then
                    SigFileName = PreparePath(BH_Path & "Static\request.xml.sig")
                    Sig = True
                End If

                ' Without a static signature the request is signed with openssl smime using
                ' PEM_FilePath as signer, giving DER output; -binary signs the bytes without
                ' line-ending conversion. The result lands next to the request as
                ' request.xml.sign.
                If Not IO.File.Exists(SigFileName) Then
                    MyParams.OpenSSL_Path = PreparePath(ConfPath & "\OpenSSL\")
                    If MyParams.OpenSSL_Path.Length > 3 Then 'Подписываем
                        ' Ensures the folder ends with PathDelemiter before openssl.exe is
                        ' appended.
                        If MyParams.OpenSSL_Path(MyParams.OpenSSL_Path.Length - 1) <> PathDelemiter Then MyParams.OpenSSL_Path += PathDelemiter
                        Dim Command = String.Format("smime -sign -in ""{0}"" -out ""{1}"" -signer ""{2}"" -outform DER -binary", NewXMLFile, NewXMLFile & ".sign", MyParams.PEM_FilePath)
                        BG_CMD_Worker(MyParams.OpenSSL_Path & "openssl.exe", Command, MyParams.OpenSSL_Path, False)
                        WriteToLog("OpenSSL: " & Command, False)
                    End If
                Else
                    FileCopy(PreparePath(BH_Path & "Static\request.xml" & If(Sig, ".sig", ".sign")), NewXMLFile & ".sign")
                    WriteToLog(Strings(962), False)
                End If

                Dim resultComment As String = ""
                Dim errorcode As String = ""

                ' Both files must exist; a signing run that produced nothing shows up here as a
                ' missing signature and is logged below.
                Dim XMLCheck As Boolean = IO.File.Exists(NewXMLFile)
                Dim SignCheck As Boolean = IO.File.Exists(NewXMLFile & ".sign")

                If XMLCheck And SignCheck Then
                    If SendRequest(resultComment, errorcode, IO.File.ReadAllBytes(NewXMLFile), IO.File.ReadAllBytes(NewXMLFile & ".sign")) Then
                        WriteToLog("BadHosts: " & resultComment, False)
                        ' About ten seconds pass before the first poll.
                        For i As Integer = 0 To 9
                            Threading.Thread.Sleep(999)
                        Next
                        ' Up to 78 polls, about one second apart. On success the dump date is
                        ' recorded, the error flag cleared and the archive extracted if one came
                        ' back; the request files are deleted only after extraction returns. The
                        ' last two failed polls (i = 76 and 77) each log and apply the 0.75
                        ' backoff.
                        For i As Integer = 0 To 77
                            Dim BFH(0) As Byte
                            If GetResult(resultComment, BFH, errorcode) Then
                                BG_Worker.IgnoreBadHostsTime = False
                                MyParams.BadHost_LastDumpDate = Now
                                MyParams.BadHostError = False
                                ' Left True after success; while it stays True, ProcessSIGN's own
                                ' check passes regardless of elapsed time.
                                BG_Worker.IgnoreBadHostsTime = True
                                If Not IsNothing(BFH) Then
                                    ExtractBadHosts(BFH)
                                    IO.File.Delete(NewXMLFile)
                                    IO.File.Delete(NewXMLFile & ".sign")
                                    BG_Worker.ReadOnlyBadhostDump = True
                                End If
                                Exit For
                            ElseIf i >= 76 Then
                                WriteToLog("BadHosts: " & resultComment, False)
                                BG_Worker.IgnoreBadHostsTime = False
                                MyParams.BadHost_LastDumpDate = Now.AddHours(-MyParams.BAD_HOST_REFRESH_TIME * 0.75)
                                MyParams.BadHostError = True
                            End If
                            Threading.Thread.Sleep(999)
                        Next
                    Else
                        ' SendRequest failed or the service refused: same backoff as a timed-out
                        ' poll.
                        BG_Worker.IgnoreBadHostsTime = False
                        MyParams.BadHost_LastDumpDate = Now.AddHours(-MyParams.BAD_HOST_REFRESH_TIME * 0.75)
                        WriteToLog("BadHosts: " & resultComment, False)
                        MyParams.BadHostError = True
                    End If
                Else
                    ' Request or signature missing: the backoff is applied but BadHostError is
                    ' left as it was.
                    BG_Worker.IgnoreBadHostsTime = False
                    MyParams.BadHost_LastDumpDate = Now.AddHours(-MyParams.BAD_HOST_REFRESH_TIME * 0.75)
                    If Not XMLCheck Then WriteToLog("BadHosts: No Request file!", False)
                    If Not SignCheck Then WriteToLog("BadHosts: No signature file!", False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached after normal completion and after a logged exception, freeing the next cycle.
        NowReadNewBadHosts = False
    End Sub

    ''' <summary>
    ''' Writes the archive bytes to dump.zip, unpacks its entries into the BadHosts folder and
    ''' deletes the zip. Any old dump.xml is deleted first, so an archive without it leaves no stale
    ''' dump behind.
    ''' </summary>
    Friend Sub ExtractBadHosts(ByVal BFH() As Byte)
        Try
            Try
                Dim BH_Path As String = PreparePath(ConfPath & "\BadHosts\") 'Проверяем наличие папки BadHosts
                If Not IO.Directory.Exists(BH_Path) Then MkDir(BH_Path)
            Catch ex As Exception
            End Try

            Dim BadHostsFile = PreparePath(ConfPath & "\BadHosts\dump.xml")
            Dim BadHostsZipFile = PreparePath(ConfPath & "\BadHosts\dump.zip")
            If IO.File.Exists(BadHostsFile) Then IO.File.Delete(BadHostsFile)
            IO.File.WriteAllBytes(BadHostsZipFile, BFH)

            Try
                If IO.File.Exists(PreparePath(ConfPath & "\BadHosts\dump.xml.tmp")) Then IO.File.Delete(PreparePath(ConfPath & "\BadHosts\dump.xml.tmp"))
            Catch ex As Exception
            End Try

            Dim BHZ As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(BadHostsZipFile)
            Try
            Dim ExtractPath As String = PreparePath(ConfPath & "\BadHosts\")
            ' Entries are extracted only if their resolved full path starts with the folder's full
            ' path. The appended separator matters: without it a sibling folder such as BadHostsX
            ' would pass the prefix test. An entry named ..\x.txt resolves outside, so it is
            ' logged and skipped.
            Dim ExtractFullPath As String = IO.Path.GetFullPath(ExtractPath)
            If Not ExtractFullPath.EndsWith(IO.Path.DirectorySeparatorChar) Then ExtractFullPath &= IO.Path.DirectorySeparatorChar
            For Each Entry As ZipEntry In BHZ.Entries
                Dim EntryFullPath As String = IO.Path.GetFullPath(IO.Path.Combine(ExtractFullPath, Entry.FileName))
                If EntryFullPath.StartsWith(ExtractFullPath, StringComparison.Ordinal) Then
                    Entry.Extract(ExtractPath, ExtractExistingFileAction.OverwriteSilently)
                Else
                    WriteToLog("BadHosts: Skipped archive entry " & Entry.FileName, False)
                End If
            Next
            Finally
            ' Disposed before the zip is deleted below so its file handle is released.
            BHZ.Dispose()
            BHZ = Nothing
            End Try

            IO.File.Delete(BadHostsZipFile)
            BG_Worker.IgnoreBadHostsTime = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Cleared here as well as in ProcessSIGN, so a direct call also leaves the flag free.
        NowReadNewBadHosts = False
    End Sub

    ''' <summary>
    ''' Sends the request and signature bytes with dump format version 2.2 and returns the service's
    ''' result flag. code is filled only when that flag is True and stays empty otherwise. An
    ''' exception is logged and yields False, leaving resultComment as the caller passed it.
    ''' </summary>
    Friend Function SendRequest(ByRef resultComment As String, ByRef code As String, ByVal requestFile() As Byte, ByVal signatureFile() As Byte) As Boolean
        Dim Result = False
        Try
            code = ""
            Dim MBinding As New BasicHttpBinding
            ' Receive limit is the cube of Kbit_Size; the leading 1 does not change it.
            MBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
            Using cf As New ChannelFactory(Of BadHosts.OperatorRequestPortType)(MBinding, New EndpointAddress(VigruzkaURL))
                Dim ChanelClient As BadHosts.OperatorRequestPortType = cf.CreateChannel
                Dim ReqRequest = New BadHosts.sendRequestRequestBody

                ReqRequest.requestFile = requestFile
                ReqRequest.signatureFile = signatureFile
                ReqRequest.dumpFormatVersion = "2.2"
                Dim result2 = ChanelClient.sendRequest(New BadHosts.sendRequestRequest(ReqRequest))
                resultComment = result2.Body.resultComment
                Result = result2.Body.result
                If Result Then code = result2.Body.code
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Asks for the dump belonging to code. registerZipArchive is set to Nothing first, so any
    ''' False result, including an exception, leaves it Nothing; on True it holds the body's
    ''' archive, which may still be Nothing, hence the caller's check.
    ''' </summary>
    Friend Function GetResult(ByRef resultComment As String, ByRef registerZipArchive() As Byte, ByVal code As String) As Boolean
        Dim Result = False
        Try
            registerZipArchive = Nothing
            Dim MBinding As New BasicHttpBinding
            MBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
            ' Raises the array quota so a large archive byte array in the reply can be read.
            MBinding.ReaderQuotas.MaxArrayLength = 99999999
            Using cf As New ChannelFactory(Of BadHosts.OperatorRequestPortType)(MBinding, New EndpointAddress(VigruzkaURL))
                Dim ChanelClient As BadHosts.OperatorRequestPortType = cf.CreateChannel
                Dim ReqResult = New BadHosts.getResultRequestBody
                ReqResult.code = code
                Dim result2 = ChanelClient.getResult(New BadHosts.getResultRequest(ReqResult))
                resultComment = result2.Body.resultComment
                Result = result2.Body.result
                If Result Then registerZipArchive = result2.Body.registerZipArchive
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Parses BadHostFile into the BadHosts address list, ensures a deny rule points at it and
    ''' queues the new text for connected linked devices. IPs and subnets are sorted and
    ''' deduplicated; domains are appended afterwards, so they keep file order and are not
    ''' deduplicated.
    ''' </summary>
    Friend Sub LoadBadHostFile()
        Try
            If NowBadHostReading Then Exit Sub
            Dim SI As DateTime = Now
            Dim NewBadHosts As New List(Of String)
            Dim NewBadHostsSubnet As New List(Of String)
            Dim NewBadHostsDomens As New List(Of String)

            ' With both domains and IPs disabled nothing is read, and the list is rebuilt from
            ' empty collections.
            If MyParams.NewBadHostsWithoutDomains And MyParams.NewBadHostsWithoutIPs Then
            Else
                NowBadHostReading = True
                FullLog("BG_C - " & "ReadBadHosts Load")
                Dim StartDate = Now
                Try
                    Dim reader As XmlReader = XmlReader.Create(BadHostFile)
                    Try

                    While (reader.Read())
                        If reader.NodeType = XmlNodeType.Element Then
                            If Not MyParams.NewBadHostsWithoutDomains Then 'Домены
                                If reader.Name = "domain" Then
                                    Dim D = reader.ReadString
                                    ' Wildcard domains containing * are dropped.
                                    If Not D.Contains("*") Then NewBadHostsDomens.Add(D)
                                End If
                            End If
                            If Not MyParams.NewBadHostsWithoutIPs Then 'IP
                                If reader.Name = "ip" Then
                                    Dim IP = reader.ReadString
                                    If Not MyParams.CombineBadHostIPs Then
                                        NewBadHosts.Add(IP)
                                    Else
                                        Try
                                            ' A value without a dot gives Mid a negative length,
                                            ' which throws; the error is logged and that IP
                                            ' skipped.
                                            Dim I2 = Mid(IP, 1, InStrRev(IP, ".") - 1)
                                            Dim f1 As Integer = NewBadHostsSubnet.IndexOf(I2)
                                            If f1 > -1 Then
                                                NewBadHosts(f1) = I2 & ".0/24"
                                            Else
                                                NewBadHosts.Add(IP)
                                                NewBadHostsSubnet.Add(I2)
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                    End If
                                ElseIf reader.Name = "ipSubnet" Then
                                    ' Subnets go into both lists so indexes stay aligned for the
                                    ' combine step above.
                                    Dim ips = reader.ReadString
                                    NewBadHosts.Add(ips)
                                    NewBadHostsSubnet.Add(ips)
                                End If
                            End If
                        End If
                    End While
                    Finally
                    reader.Close()
                    reader = Nothing
                    End Try
                Catch ex As Exception
                    ' Rethrown after the reader is closed; the outer handler logs it and the list
                    ' update is skipped.
                    Throw
                End Try
                NewBadHosts.Sort()
                Try
                    ' Sorting puts equal entries side by side; walking backwards removes each
                    ' repeat without shifting entries still to be checked, so a, a, b becomes a,
                    ' b.
                    For i As Integer = NewBadHosts.Count - 1 To 1 Step -1
                        If NewBadHosts(i) = NewBadHosts(i - 1) Then NewBadHosts.RemoveAt(i)
                    Next
                Catch ex As Exception
                End Try
                Dim Duration As Single = (DateTime.Now - StartDate).TotalSeconds

                Dim StrDuration As String = ""
            End If

            NewBadHosts.AddRange(NewBadHostsDomens)

            Dim il = FindLanIndex("BadHosts")
            Dim ll As Settings.LanListInfo
            ' The first run creates the BadHosts address list and logs the addition; later runs
            ' only replace its text, storing empty text when MyJoin returns Nothing.
            If il < 0 Then
                ll = New Settings.LanListInfo("BadHosts", NewBadHosts.ToArray.MyJoin("" & vbLf), False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
                WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, ll.GUID, 0, ll.Name, "", "")
                MyParams.LansList.Add(ll)
            Else
                Dim E1 = NewBadHosts.ToArray.MyJoin("" & vbLf)
                If Not IsNothing(E1) Then
                    MyParams.LansList(il).LanText = E1
                Else
                    MyParams.LansList(il).LanText = ""
                End If
                ll = MyParams.LansList(il)
            End If

            Dim id = FindDenyIndex("BadHosts")
            Dim ld As Settings.DenyListInfo
            ' A deny rule targeting this list is created only when FindDenyIndex finds none; an
            ' existing rule is left unchanged.
            If id < 0 Then
                ld = New Settings.DenyListInfo("", Settings.DenyListInfo.TargetType.AllAdr, ll.GUID, Settings.DenyListInfo.TargetType.AdrList, False, True,
                                       "", "", 66666116666, Settings.DenyListInfo.ProtocolTypes.All, New List(Of Long), "BadHosts", 0, False)
                WriteActionLog(InitiatorAction.FirewallRuleAdd, InitiatorType.Auto, 0, ld.GUID, 0, ld.Name, "", "")
                MyParams.DenyList.Add(ld)
            End If
            MyParams.LastRefHostIPs = New DateTime
            ' Only connected objects whose connection GUID appears in the list's LinkedToTik get
            ' the new text queued; where a sync object exists, OnlyLansLists is added once and
            ' NeedToSync set.
            For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim MT = MyParams.MTikObjects(i)
                Dim MTConnet = MT.MyConnection
                If Not IsNothing(MTConnet) Then
                    If ll.LinkedToTik.IndexOf(MTConnet.GUID) > -1 Then
                        If MT.MTik.Connected Then
                            MT.Mikro.LansListToEdit.Add(New String() {ll.Name, ll.Name, ll.LanText, ll.GUID})
                            If Not IsNothing(MT.MT_Sync) Then
                                If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                MT.NeedToSync = True
                            End If
                        End If
                    End If
                End If
            Next
            NewBadHosts = Nothing
            cleanlUp()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Cleared after success and after a logged failure; the early exit when a load is already
        ' running returns before this, leaving that load's flag in place.
        NowBadHostReading = False
        FullLog("BG_C - " & "ReadBadHosts Load END")
    End Sub

End Class
End Namespace
