' Builds, signs and submits an operator request to a SOAP service, then polls for the resulting
' zip archive, unpacks it and turns the dump into a "GoodHosts" LAN list pushed to linked MikroTik
' routers. ProcessSIGN drives the flow: it writes or copies request.xml and its signature, calls
' SendRequest for a code, polls GetResult with that code, and passes the archive to
' ExtractGoodHosts. LoadGoodHostFile separately parses the XML named by GoodHostFile. The
' NowReadNewGoodHosts and NowGoodHostReading flags stop overlapping runs.
' MyParams.GoodHost_LastDumpDate and BG_Worker.IgnoreGoodHostsTime control when the next download
' is attempted.
Imports System.ServiceModel

Namespace ZentaLia
Class NewGoodHost
    Dim VigruzkaURL As String = "http://vigruzki2.rkn.gov.ru/services/OperatorRequest/"
    Friend GoodHostFile As String = "" 'файл с хостами
    ''' <summary>
    ''' Set by ExtractGoodHosts and read by ProcessSIGN right after the call, so extraction errors
    ''' can reach the caller without an exception.
    ''' </summary>
    Private GoodHostsExtractFailed As Boolean = False


    ''' <summary>
    ''' Returns the request body as a windows-1251 XML string with one element per line, filled from
    ''' MyParams.GoodHost_* values.
    ''' </summary>
    Friend Function GeneratingRequest() As String

        Dim RequestXML As New System.Text.StringBuilder
        RequestXML.Append("<?xml version=""1.0"" encoding=""windows-1251""?>" & NewLineConst)
        RequestXML.Append("<request>" & NewLineConst)
        'Время выпуска запроса            <xs:element name="requestTime" type='xs:dateTime'/>
        RequestXML.Append("<requestTime>" & DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fffzzz") & "</requestTime>" & NewLineConst)
        'Наименование Оператора            <xs:element name="operatorName" type='xs:string'/>
        RequestXML.Append("<operatorName><![CDATA[""" & MyParams.GoodHost_Operator & """]]></operatorName>" & NewLineConst)
        'ИНН Оператора            <xs:element name="inn" type="tns:innType"/>
        RequestXML.Append("<inn>" & MyParams.GoodHost_INN & "</inn>" & NewLineConst)
        '<!--    ОГРН Оператора        -->            <xs:element name="ogrn" type="tns:ogrnType"/>
        RequestXML.Append("<ogrn>" & MyParams.GoodHost_OGRN & "</ogrn>" & NewLineConst)
        'Контактный адрес электронной почты Оператора            <xs:element name="email" type="xs:string"/>
        RequestXML.Append("<email>" & MyParams.GoodHost_Email & "</email>" & NewLineConst)
        RequestXML.Append("</request>" & NewLineConst)

        Return RequestXML.ToString


    End Function

    ''' <summary>
    ''' Runs one full download cycle if the refresh interval has passed or a forced refresh is
    ''' flagged; on any failure it sets LastDumpDate back so the next attempt comes sooner.
    ''' </summary>
    Friend Sub ProcessSIGN()
        Try

            ' Or evaluates both sides; the flag forces a run regardless of time and is cleared at
            ' once so it acts only once.
            If (Now - MyParams.GoodHost_LastDumpDate).TotalHours > MyParams.GOOD_HOST_REFRESH_TIME Or BG_Worker.IgnoreGoodHostsTime Then
                ' Guards against a second concurrent cycle; exiting here skips the reset at the
                ' end, leaving the running cycle to clear the flag.
                If NowReadNewGoodHosts Then Exit Sub
                BG_Worker.IgnoreGoodHostsTime = False
                'Lets check Config folder
                Dim GoodHostsFolderPath As String = PreparePath(ConfPath + "\GoodHosts\")
                Try
                    If Not System.IO.Directory.Exists(GoodHostsFolderPath) Then MkDir(GoodHostsFolderPath)
                Catch ex As Exception
                End Try
                NowReadNewGoodHosts = True
                Dim FullXMLFlePath As String = GoodHostsFolderPath & "request.xml"
                Try
                    ' Old request and signature files are removed first, so the existence checks
                    ' later only see files from this cycle.
                    If System.IO.File.Exists(FullXMLFlePath) Then System.IO.File.Delete(FullXMLFlePath)
                    If System.IO.File.Exists(FullXMLFlePath & ".sign") Then System.IO.File.Delete(FullXMLFlePath & ".sign")
                Catch ex As Exception

                End Try

                'Now lets generate xml file name F1
                If Not System.IO.File.Exists(GoodHostsFolderPath + "Static\request.xml") Then
                    ' A generated request is used only when no Static\request.xml is provided; a
                    ' static copy takes priority.
                    Dim XML_Txt As String = GeneratingRequest()
                    Dim _Request As New IO.StreamWriter(FullXMLFlePath, False, System.Text.Encoding.GetEncoding("Windows-1251"))
                    _Request.Write(XML_Txt)
                    _Request.Close()
                Else

                    FileCopy(GoodHostsFolderPath + "Static\request.xml", FullXMLFlePath)
                    WriteToLog(Strings(LOG_ID.Core__New_C__Reading_ROSCOM_Hosts__Using_from_the_file_BadHostsRequestXml).Replace("BadHosts", "GoodHosts"), False)
                End If

                'Now lets prepare sign for the file
                Dim SignFilePath As String = GoodHostsFolderPath + "Static\request.xml.sign"
                Dim XMLSIGs As Boolean = False
                ' A ".sign" file in Static is preferred; ".sig" is tried only when it is missing,
                ' and XMLSIGs records which one was found.
                If Not System.IO.File.Exists(SignFilePath) Then
                    SignFilePath = GoodHostsFolderPath + "Static\request.xml.sig"
                    XMLSIGs = True
                End If
                If Not System.IO.File.Exists(SignFilePath) Then
                    'Now generatr SIGN
                    MyParams.OpenSSL_Path = PreparePath(ConfPath + "\OpenSSL\")
                    ' Signing runs only when the prepared OpenSSL path is longer than three
                    ' characters; otherwise no signature is produced and the existence check below
                    ' reports it.
                    If MyParams.OpenSSL_Path.Length > 3 Then
                        If Not MyParams.OpenSSL_Path(MyParams.OpenSSL_Path.Length - 1) = "\" Then MyParams.OpenSSL_Path += "\"
                        ' openssl smime writes a detached DER signature of the request, signed
                        ' with the PEM at PEM_FilePath, to request.xml.sign.
                        Dim CMD_ As String = $"smime -sign -in ""{FullXMLFlePath}"" -out ""{FullXMLFlePath + ".sign"}"" -signer ""{MyParams.PEM_FilePath}"" -outform DER -binary"
                        BG_CMD_Worker(MyParams.OpenSSL_Path + "openssl.exe", CMD_, MyParams.OpenSSL_Path, False)
                        WriteToLog("OpenSSL: " + CMD_, False)
                    End If
                Else
                    'Now copy Sign file
                    FileCopy(GoodHostsFolderPath & "Static\request.xml" & If(XMLSIGs, ".sig", ".sign"), FullXMLFlePath & ".sign")
                    WriteToLog(Strings(LOG_ID.Core__New_C__Reading_ROSCOM_Hosts__Using_from_the_file_BadHostsRequestXmlSign).Replace("BadHosts", "GoodHosts"), False)
                End If
                'Now lets make send REQUEST
                Dim _Code As String = ""
                Dim _H_rez As String = ""
                ' The request is sent only when both files exist; the signature comes from either
                ' OpenSSL or the static copy.
                Dim XMLFIL As Boolean = System.IO.File.Exists(FullXMLFlePath)
                Dim SIGNFI As Boolean = System.IO.File.Exists(FullXMLFlePath & ".sign")

                If XMLFIL And SIGNFI Then
                    If SendRequest(_H_rez, _Code, System.IO.File.ReadAllBytes(FullXMLFlePath), System.IO.File.ReadAllBytes(FullXMLFlePath & ".sign")) Then
                        WriteToLog("GoodHosts: " & _H_rez, False)
                        ' Waits about ten seconds before the first poll, giving the service time
                        ' to prepare the result.
                        For w As Integer = 0 To 9
                            Threading.Thread.Sleep(999)
                        Next
                        ' Polls up to 78 times about a second apart; the loop exits on the first
                        ' successful GetResult.
                        For i As Integer = 0 To 77
                            ' A placeholder array; GetResult resets it to Nothing and fills it
                            ' only on success.
                            Dim byteArrayZIP(0) As Byte
                            If GetResult(_H_rez, byteArrayZIP, _Code) Then
                                MyParams.GoodHost_LastDumpDate = Now
                                MyParams.GoodHostError = False
                                BG_Worker.IgnoreGoodHostsTime = True
                                If Not IsNothing(byteArrayZIP) Then
                                    ExtractGoodHosts(byteArrayZIP)
                                    If GoodHostsExtractFailed Then
                                        BG_Worker.IgnoreGoodHostsTime = False
                                        MyParams.GoodHostError = True
                                        ' Sets the last dump time back by three quarters of the
                                        ' interval, so a retry comes after one quarter of it; with
                                        ' a 24-hour interval the date becomes 18 hours ago and the
                                        ' next attempt comes about 6 hours later.
                                        MyParams.GoodHost_LastDumpDate = Now.AddHours((-MyParams.GOOD_HOST_REFRESH_TIME) * 0.75)
                                    Else
                                        ' The request files are deleted only after a clean
                                        ' extraction, so the next cycle builds a fresh request.
                                        System.IO.File.Delete(FullXMLFlePath)
                                        System.IO.File.Delete(FullXMLFlePath & ".sign")
                                        BG_Worker.ReadOnlyGoodhostDump = True
                                    End If
                                End If
                                Exit For
                            Else
                                ' Error handling starts once i reaches 76, so each of the last two
                                ' failed polls marks the error and moves the date back.
                                If i >= 76 Then
                                    WriteToLog("GoodHosts: " & _H_rez, False)
                                    BG_Worker.IgnoreGoodHostsTime = False
                                    MyParams.GoodHostError = True
                                    MyParams.GoodHost_LastDumpDate = Now.AddHours((-MyParams.GOOD_HOST_REFRESH_TIME) * 0.75)
                                End If
                            End If
                            System.Threading.Thread.Sleep(999)
                        Next
                    Else
                        WriteToLog("GoodHosts: " & _H_rez, False)
                        BG_Worker.IgnoreGoodHostsTime = False
                        MyParams.GoodHostError = True
                        MyParams.GoodHost_LastDumpDate = Now.AddHours((-MyParams.GOOD_HOST_REFRESH_TIME) * 0.75)
                    End If
                Else
                    ' No request is sent without both files; the date is still moved back, so the
                    ' cycle is retried after a quarter of the interval.
                    BG_Worker.IgnoreGoodHostsTime = False
                    MyParams.GoodHost_LastDumpDate = Now.AddHours((-MyParams.GOOD_HOST_REFRESH_TIME) * 0.75)
                    If Not XMLFIL Then WriteToLog("GoodHosts: No Request file!", False)
                    If Not SIGNFI Then WriteToLog("GoodHosts: No signature file!", False)
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Runs after success or a caught exception, releasing the guard for the next cycle.
        NowReadNewGoodHosts = False
    End Sub

    ''' <summary>
    ''' Writes the archive bytes to dump.zip in the GoodHosts folder, extracts its entries there,
    ''' then deletes the zip; errors are logged and reported through GoodHostsExtractFailed.
    ''' </summary>
    Friend Sub ExtractGoodHosts(BFH() As Byte)
        ' Reset on each call so an earlier failure does not carry over.
        GoodHostsExtractFailed = False
        Try
            Try
                If Not System.IO.Directory.Exists(PreparePath(ConfPath + "\GoodHosts\")) Then MkDir(PreparePath(ConfPath + "\GoodHosts\"))
            Catch ex As Exception
            End Try
            Dim NewDumpFile As String = PreparePath(ConfPath + "\GoodHosts\dump.xml")
            Dim zipFileName As String = PreparePath(ConfPath + "\GoodHosts\dump.zip")
            ' Deleting the old dump.xml first means a failed extraction leaves no stale dump to be
            ' read later.
            If System.IO.File.Exists(NewDumpFile) Then System.IO.File.Delete(NewDumpFile)
            System.IO.File.WriteAllBytes(zipFileName, BFH)
            Try
                If System.IO.File.Exists(PreparePath(ConfPath + "\GoodHosts\dump.xml.tmp")) Then System.IO.File.Delete(PreparePath(ConfPath + "\GoodHosts\dump.xml.tmp"))
            Catch ex As Exception
            End Try
            Dim _ExtractZipMod As New Ionic.Zip.ZipFile(zipFileName)
            Try

            Dim ExtractFolder As String = PreparePath(ConfPath + "\GoodHosts\")
            Dim ExtractFolderFull As String = System.IO.Path.GetFullPath(ExtractFolder)
            ' A trailing separator keeps a sibling folder such as "GoodHosts2" from passing the
            ' prefix test below.
            If Not ExtractFolderFull.EndsWith(System.IO.Path.DirectorySeparatorChar) Then ExtractFolderFull += System.IO.Path.DirectorySeparatorChar
            For Each _Entry As Ionic.Zip.ZipEntry In _ExtractZipMod
                ' Each entry name is resolved against the target folder; an entry such as "..\x"
                ' resolves outside it and is skipped by the next line.
                Dim EntryTarget As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(ExtractFolderFull, _Entry.FileName))
                If Not EntryTarget.StartsWith(ExtractFolderFull, StringComparison.OrdinalIgnoreCase) Then Continue For
                _Entry.Extract(ExtractFolder, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
            Next
            Finally
                ' Dispose runs in Finally so the zip file is released even when extraction throws,
                ' and can then be deleted below.
                _ExtractZipMod.Dispose()
            End Try
            _ExtractZipMod = Nothing

            System.IO.File.Delete(zipFileName)
            BG_Worker.IgnoreGoodHostsTime = True
        Catch ex As Exception
            ErrorToLog(ex)
            GoodHostsExtractFailed = True
        End Try
        ' Also clears the guard that ProcessSIGN set, since extraction finishes that cycle's work.
        NowReadNewGoodHosts = False
    End Sub


    ''' <summary>
    ''' Sends the request and signature bytes; returns the service's result flag and sets code only
    ''' when that flag is true. On an exception it logs, returns False and leaves resultComment
    ''' unchanged.
    ''' </summary>
    Friend Function SendRequest(ByRef resultComment As String, ByRef code As String, requestFile As Byte(), signatureFile As Byte()) As Boolean
        Dim R As Boolean = False
        Try
            code = ""

            Dim myBinding As New BasicHttpBinding
            ' The receive limit is the cube of MyParams.Kbit_Size, and the same formula is used in
            ' GetResult.
            myBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
            Using myChannelFactory = New ChannelFactory(Of GoodHosts.OperatorRequestPortType)(myBinding, New EndpointAddress(VigruzkaURL))
                Dim myService = myChannelFactory.CreateChannel

                Dim reqbodytype2 As New GoodHosts.sendRequestRequestBody()
                reqbodytype2.requestFile = requestFile
                reqbodytype2.signatureFile = signatureFile
                ' Тег "dumpFormatVersion" (Версия формата выгрузки) может принимать только следующее значение: "2.2"
                reqbodytype2.dumpFormatVersion = "2.2"

                Dim reqtype2 As New GoodHosts.sendRequestRequest(reqbodytype2)
                Dim sendRequestResponse_fromsend As GoodHosts.sendRequestResponse = myService.sendRequest(reqtype2)
                resultComment = sendRequestResponse_fromsend.Body.resultComment
                R = sendRequestResponse_fromsend.Body.result
                If R Then code = sendRequestResponse_fromsend.Body.code
            End Using
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Asks the service for the result of an earlier request by its code; on success
    ''' registerZipArchive receives the archive bytes, otherwise it stays Nothing.
    ''' </summary>
    Friend Function GetResult(ByRef resultComment As String, ByRef registerZipArchive As Byte(), code As String) As Boolean
        Dim R As Boolean = False
        Try
            registerZipArchive = Nothing

            Dim myBinding As New BasicHttpBinding
            myBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
            ' Raises the reader quota on array length so a large archive in the response can be
            ' read into a byte array.
            myBinding.ReaderQuotas.MaxArrayLength = 99999999
            Using myChannelFactory = New ChannelFactory(Of GoodHosts.OperatorRequestPortType)(myBinding, New EndpointAddress(VigruzkaURL))
                Dim myService = myChannelFactory.CreateChannel

                Dim reqbodytype2 As New GoodHosts.getResultSocResourcesRequestBody()
                reqbodytype2.code = code
                Dim reqtype2 As New GoodHosts.getResultSocResourcesRequest(reqbodytype2)
                Dim getResultResponse1 As GoodHosts.getResultResponse = myService.getResultSocResources(reqtype2)
                resultComment = getResultResponse1.Body.resultComment
                R = getResultResponse1.Body.result
                If R Then registerZipArchive = getResultResponse1.Body.registerZipArchive
            End Using

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Parses GoodHostFile into one newline-separated list, stores it as the "GoodHosts" LAN list
    ''' and queues an update to each connected router linked to that list.
    ''' </summary>
    Friend Sub LoadGoodHostFile()
        Try
            If NowGoodHostReading Then Exit Sub

            Dim DTN As DateTime = Now
            Dim GoodList As New List(Of String)
            Dim GoodListRoot As New List(Of String)
            Dim GoodListDomains As New List(Of String)

            ' When both domains and IPs are excluded nothing is parsed, and the LAN list is set to
            ' empty text.
            If MyParams.NewGoodHostsWithoutDomains And MyParams.NewGoodHostsWithoutIPs Then
            Else
                ' Set only when parsing is needed; the end of the method always clears it.
                NowGoodHostReading = True
                FullLog("BG_C - ReadGoodHosts Load")
                Dim DTstart As DateTime = Now
                Dim reader As System.Xml.XmlReader = Nothing
                Try
                    reader = System.Xml.XmlReader.Create(GoodHostFile)
                    Do While reader.Read()
                        If reader.NodeType = Xml.XmlNodeType.Element Then
                            If Not MyParams.NewGoodHostsWithoutDomains Then
                                If reader.Name = "domain" Then
                                    Dim curDom As String = reader.ReadString()
                                    ' Domains containing "*" are skipped and are not added to the
                                    ' list.
                                    If Not curDom.Contains("*") Then
                                        GoodListDomains.Add(curDom)
                                    End If
                                End If
                            End If
                            If Not MyParams.NewGoodHostsWithoutIPs Then
                                If reader.Name = "ip" Then
                                    Dim Currectip As String = reader.ReadString()
                                    GoodList.Add(Currectip)
                                ElseIf reader.Name = "ipSubnet" Then
                                    Dim Currectip As String = reader.ReadString()
                                    GoodList.Add(Currectip)
                                    GoodListRoot.Add(Currectip)
                                End If
                            End If
                        End If
                    Loop
                    ' Setting the reader to Nothing after closing keeps the Finally block from
                    ' closing it a second time.
                    reader.Close()
                    reader = Nothing
                Catch ex As Exception
                    ' Rethrows to the outer handler, which logs it; the list is then not updated.
                    Throw
                Finally
                    If Not IsNothing(reader) Then reader.Close()
                End Try
                'Now we check for Dublicates
                GoodList.Sort()
                Try
                    ' Sorting puts equal values next to each other, and walking backward lets
                    ' RemoveAt work without shifting the indices still to be checked.
                    For i As Integer = GoodList.Count - 1 To 0 Step -1
                        If GoodList(i) = GoodList(i - 1) Then
                            GoodList.RemoveAt(i)
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If
            ' Domains are added after the duplicate pass, so only IP and subnet entries are
            ' deduplicated.
            GoodList.AddRange(GoodListDomains)

            Dim Find As Integer = FindIndexCore.FindLanIndex("GoodHosts")
            Dim NewInfo As Settings.LanListInfo
            ' A missing list is created and logged as an automatic action; an existing one keeps
            ' its identity and gets only new text.
            If Find < 0 Then ' not Found 
                NewInfo = New Settings.LanListInfo("GoodHosts", GoodList.ToArray.MyJoin(vbLf), False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
                WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, NewInfo.GUID, 0, NewInfo.Name, "", "")
                MyParams.LansList.Add(NewInfo)
            Else
                Dim CurTxt As String = GoodList.ToArray.MyJoin(vbLf)
                If Not IsNothing(CurTxt) Then MyParams.LansList(Find).LanText = CurTxt Else MyParams.LansList(Find).LanText = ""
                NewInfo = MyParams.LansList(Find)
            End If
            ' The cached value is cleared each time the list text changes.
            MyParams.LastRefHostIPs = Nothing

            ' Only routers that are connected and whose connection GUID is in the list's
            ' LinkedToTik get the edit queued.
            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim _MTObject As MikroTikObjects = MyParams.MTikObjects(i)
                Dim MyConnectionUser As Settings.Connection = _MTObject.MyConnection
                If Not IsNothing(MyConnectionUser) Then
                    If NewInfo.LinkedToTik.IndexOf(MyConnectionUser.GUID) > -1 Then
                        If _MTObject.MTik.Connected Then
                            _MTObject.Mikro.LansListToEdit.Add({NewInfo.Name, NewInfo.Name, NewInfo.LanText, NewInfo.GUID})

                            If Not IsNothing(_MTObject.MT_Sync) Then
                                ' The OnlyLansLists action is added once, so repeated loads do not
                                ' grow the list; NeedToSync marks the object for syncing.
                                If _MTObject.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then _MTObject.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                _MTObject.NeedToSync = True
                            End If
                        End If
                    End If
                End If
            Next

            GoodList = Nothing
            CleanlUp()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        NowGoodHostReading = False
        FullLog("BG_C - ReadGoodHosts Load END")
    End Sub

End Class

End Namespace
