' Downloads a signed list of permitted hosts from a remote SOAP service and turns it into the
' "GoodHosts" LAN list that is pushed to connected routers. ProcessSIGN runs when the last dump is
' older than the refresh period or a forced-refresh flag is set. It builds or copies request.xml,
' takes its signature from a static file or from openssl, calls SendRequest for a code, and then
' polls GetResult with that code until a zip archive arrives. ExtractGoodHosts unpacks the archive
' into the GoodHosts folder, and LoadGoodHostFile later parses the XML at GoodHostFile into IPs,
' subnets and domains and queues router sync. The shared flags NowReadNewGoodHosts and
' NowGoodHostReading keep each phase from running twice at once.
Imports System.ServiceModel
Imports System.Xml

Namespace ZentaLia
Friend Class NewGoodHost
    ''' <summary>
    ''' Endpoint for both SendRequest and GetResult; each of those calls builds its own channel
    ''' factory against it.
    ''' </summary>
    Private VigruzkaURL As String = "http://vigruzki2.rkn.gov.ru/services/OperatorRequest/"
    Friend GoodHostFile As String = ""
    ''' <summary>
    ''' Set by ExtractGoodHosts when any step throws, and read by ProcessSIGN right after the call
    ''' to choose between scheduling a retry and cleaning up.
    ''' </summary>
    Private GoodHostsExtractFailed As Boolean = False

#Region "Load dump"


    ''' <summary>
    ''' Builds the request text by hand. The declaration names windows-1251 because ProcessSIGN
    ''' writes the file in that encoding, and openssl signs those exact bytes, so the declared and
    ''' the written encodings must stay in step.
    ''' </summary>
    Friend Function GeneratingRequest() As String
        Dim GeneratingStr As New System.Text.StringBuilder

        GeneratingStr.Append("<?xml version=""1.0"" encoding=""windows-1251""?>" & NewLineConst)
        GeneratingStr.Append("<request>" & NewLineConst)
        ' Local time with milliseconds and the zone offset, which the zzz specifier writes in a
        ' form such as +03:00.
        GeneratingStr.Append("<requestTime>" & Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fffzzz") & "</requestTime>" & NewLineConst)
        ' The operator name is wrapped in literal double quotes inside the CDATA section.
        GeneratingStr.Append("<operatorName><![CDATA[" & Chr(34) & MyParams.GoodHost_Operator & Chr(34) & "]]></operatorName>" & NewLineConst)
        GeneratingStr.Append("<inn>" & MyParams.GoodHost_INN & "</inn>" & NewLineConst)
        GeneratingStr.Append("<ogrn>" & MyParams.GoodHost_OGRN & "</ogrn>" & NewLineConst)
        GeneratingStr.Append("<email>" & MyParams.GoodHost_Email & "</email>" & NewLineConst)
        GeneratingStr.Append("</request>" & NewLineConst)

        Return GeneratingStr.ToString
    End Function
    Friend Sub ProcessSIGN()
        Try
            ' Example: with a refresh time of 24 hours, a dump taken 25 hours ago gives TotalHours
            ' 25 > 24 and a request is sent; at 23 hours nothing happens unless
            ' IgnoreGoodHostsTime is set.
            If ((Now - MyParams.GoodHost_LastDumpDate).TotalHours > MyParams.GOOD_HOST_REFRESH_TIME Or BG_Worker.IgnoreGoodHostsTime) Then
                ' Another pass holds the flag. Exit Sub also skips the reset at the end of the
                ' method, so that other pass keeps ownership of the flag.
                If NowReadNewGoodHosts Then Exit Sub
                BG_Worker.IgnoreGoodHostsTime = False
                Dim GoodHostDirectory As String = PreparePath(ConfPath + "\GoodHosts\")

                Try
                    If Not IO.Directory.Exists(GoodHostDirectory) Then MkDir(GoodHostDirectory)
                Catch ex As Exception
                End Try

                ' Set only after both guards pass; the last line clears it both on success and
                ' after a logged exception.
                NowReadNewGoodHosts = True
                Dim RequestXMLFile As String = GoodHostDirectory + "request.xml"
                Try
                    ' The old request and signature are removed so the existence checks before
                    ' sending reflect only this run.
                    If IO.File.Exists(RequestXMLFile) Then IO.File.Delete(RequestXMLFile)
                    If IO.File.Exists(RequestXMLFile + ".sign") Then IO.File.Delete(RequestXMLFile + ".sign")
                Catch ex As Exception
                End Try
                ' A prepared Static\request.xml takes priority and is copied unchanged. Otherwise
                ' a fresh request is generated and written in windows-1251 to match its XML
                ' declaration.
                If Not IO.File.Exists(GoodHostDirectory + "Static\request.xml") Then
                    Dim Request As String = GeneratingRequest()
                    Dim MyFile As System.IO.StreamWriter = New System.IO.StreamWriter(RequestXMLFile, False, System.Text.Encoding.GetEncoding("Windows-1251"))
                    MyFile.Write(Request)
                    MyFile.Close()
                Else
                    FileCopy(GoodHostDirectory + "Static\request.xml", RequestXMLFile)
                    WriteToLog(Core_Base.Strings(961).Replace("BadHosts", "GoodHosts"))
                End If

                ' The static signature is looked for first as .sign and then as .sig; in either
                ' case it is copied to request.xml.sign, the one name the later checks use.
                Dim SignFile As String = GoodHostDirectory + "Static\request.xml.sign"
                Dim SigFile As Boolean = False
                If Not IO.File.Exists(SignFile) Then
                    SignFile = GoodHostDirectory + "Static\request.xml.sig"
                    SigFile = True
                End If

                ' With no static signature, openssl signs the request just written, using the PEM
                ' file as signer.
                If Not IO.File.Exists(SignFile) Then
                    MyParams.OpenSSL_Path = PreparePath(ConfPath + "\OpenSSL\")
                    ' A path of three characters or fewer skips signing, so the request is later
                    ' logged as having no signature file.
                    If MyParams.OpenSSL_Path.Length > 3 Then
                        If Not MyParams.OpenSSL_Path.Chars(MyParams.OpenSSL_Path.Length - 1) = "\" Then
                            MyParams.OpenSSL_Path += "\"
                        End If
                        ' Produces a detached S/MIME signature in binary DER next to the request,
                        ' with the same name plus .sign.
                        Dim arg As String = String.Format("smime -sign -in ""{0}"" -out ""{1}"" -signer ""{2}"" -outform DER -binary", RequestXMLFile, RequestXMLFile + ".sign", MyParams.PEM_FilePath)
                        BG_CMD_Worker(MyParams.OpenSSL_Path + "openssl.exe", arg, MyParams.OpenSSL_Path)
                        WriteToLog("OpenSSL: " + arg)
                    End If
                Else
                    FileCopy(GoodHostDirectory + "Static\request.xml" + If(SigFile, ".sig", ".sign"), RequestXMLFile + ".sign")
                    WriteToLog(Core_Base.Strings(962).Replace("BadHosts", "GoodHosts"))
                End If


                Dim ResultComment As String = ""
                Dim RequestCode As String = ""

                Dim FileExists As Boolean = IO.File.Exists(RequestXMLFile)
                Dim SignExists As Boolean = IO.File.Exists(RequestXMLFile + ".sign")

                ' Both files must exist; their raw bytes are sent as they are, so the signature
                ' matches the file on disk.
                If FileExists And SignExists Then
                    If SendRequest(ResultComment, RequestCode, IO.File.ReadAllBytes(RequestXMLFile), IO.File.ReadAllBytes(RequestXMLFile + ".sign")) Then
                        WriteToLog("GoodHosts: " + ResultComment)
                        'тут задержка для проверки
                        For i As Integer = 0 To 9
                            ' About ten seconds pass before the first poll for the result.
                            System.Threading.Thread.Sleep(999)
                        Next

                        ' Polls up to 78 times, about a second apart. Only failures at i = 76 and
                        ' 77 log the comment and set the error flag, and a success leaves the loop
                        ' at once.
                        For i As Integer = 0 To 77
                            Dim Л_Результат_zip_архива(0) As Byte
                            If GetResult(ResultComment, Л_Результат_zip_архива, RequestCode) Then
                                ' The dump date is updated whenever the service reports success,
                                ' even if no archive came back. A failed extract sets it back so
                                ' the request is retried after a quarter of the refresh period.
                                MyParams.GoodHost_LastDumpDate = Now
                                MyParams.GoodHostError = False
                                If Not IsNothing(Л_Результат_zip_архива) Then
                                    ExtractGoodHosts(Л_Результат_zip_архива)
                                    If GoodHostsExtractFailed Then
                                        MyParams.GoodHostError = True
                                        ' Example: with a 24-hour refresh time the dump date
                                        ' becomes now minus 18 hours, so the age test passes again
                                        ' after about 6 hours, a quarter of the period.
                                        MyParams.GoodHost_LastDumpDate = Now.AddHours((-MyParams.GOOD_HOST_REFRESH_TIME) * 0.75)
                                    Else
                                        ' Removing the request and its signature means the next
                                        ' pass generates or copies them afresh.
                                        IO.File.Delete(RequestXMLFile)
                                        IO.File.Delete(RequestXMLFile & ".sign")
                                        BG_Worker.ReadOnlyGoodhostDump = True
                                        BG_Worker.IgnoreGoodHostsTime = True
                                    End If

                                End If
                                Exit For
                            Else
                                If i >= 76 Then
                                    WriteToLog("GoodHosts: " + ResultComment)
                                    MyParams.GoodHostError = True
                                End If
                            End If
                            'тут задержка для проверки
                            System.Threading.Thread.Sleep(999)
                        Next
                    Else
                        WriteToLog("GoodHosts: " + ResultComment)
                        MyParams.GoodHostError = True
                    End If
                Else
                    If Not FileExists Then WriteToLog("GoodHosts: No Request file!")
                    If Not SignExists Then WriteToLog("GoodHosts: No signature file!")
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        NowReadNewGoodHosts = False
    End Sub

    ''' <summary>
    ''' Writes the archive bytes to dump.zip and extracts entries that stay inside the GoodHosts
    ''' folder, overwriting existing files. It then deletes the zip. Any exception is logged and
    ''' reported only through GoodHostsExtractFailed.
    ''' </summary>
    Friend Sub ExtractGoodHosts(ByVal BFH() As Byte)
        Dim DumpFile As String
        Dim DumpFileZip As String
        GoodHostsExtractFailed = False
        Try
            Try
                If Not IO.Directory.Exists(PreparePath(ConfPath + "\GoodHosts\")) Then MkDir(PreparePath(ConfPath + "\GoodHosts\"))
            Catch ex As Exception
            End Try

            DumpFile = PreparePath(ConfPath + "\GoodHosts\dump.xml")
            DumpFileZip = PreparePath(ConfPath + "\GoodHosts\dump.zip")

            ' The old dump.xml is removed first, so an archive that fails or lacks that file does
            ' not leave the previous dump in place.
            If IO.File.Exists(DumpFile) Then IO.File.Delete(DumpFile)
            IO.File.WriteAllBytes(DumpFileZip, BFH)

            Try
                If IO.File.Exists(PreparePath(ConfPath + "\GoodHosts\dump.xml.tmp")) Then IO.File.Delete(PreparePath(ConfPath + "\GoodHosts\dump.xml.tmp"))
            Catch ex As Exception
            End Try
            Dim ExtractDirectory As String = PreparePath(ConfPath + "\GoodHosts\")
            Dim zip As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(DumpFileZip)
            Try
                For Each entry As Ionic.Zip.ZipEntry In zip
                    ' Entries whose path would resolve outside the extract folder are skipped
                    ' silently rather than failing the whole extract.
                    If IsInsideFolder(ExtractDirectory, entry.FileName) Then
                        entry.Extract(ExtractDirectory, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                    End If
                Next
            Finally
                ' Disposed before the delete below, and on an extract error, so the archive file is released.
                zip.Dispose()
            End Try
            zip = Nothing
            IO.File.Delete(DumpFileZip)
            ' Sets the flag that ProcessSIGN tests alongside the dump age, so its next call passes
            ' that test without waiting for the refresh period.
            BG_Worker.IgnoreGoodHostsTime = True
        Catch ex As Exception
            ErrorToLog(ex)
            GoodHostsExtractFailed = True
        End Try
        NowReadNewGoodHosts = False
    End Sub

    ''' <summary>
    ''' Resolves the entry against the base folder and requires the result to keep the base as its
    ''' prefix. Example: base C:\Conf\GoodHosts\ and entry ..\x.txt resolve to C:\Conf\x.txt, which
    ''' fails the test. Any path error also returns False.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal entryName As String) As Boolean
        Try
            Dim basePath As String = IO.Path.GetFullPath(baseFolder)
            ' The trailing separator stops a sibling such as GoodHosts2 from passing the prefix
            ' test.
            If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then basePath &= IO.Path.DirectorySeparatorChar
            Dim targetPath As String = IO.Path.GetFullPath(IO.Path.Combine(basePath, entryName))
            Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Submits the request and its signature and returns the service's result flag. The code is set
    ''' only on success and is cleared first, so callers never see a stale one. On an exception the
    ''' error is logged and False is returned, with resultComment left as it was.
    ''' </summary>
    Friend Function SendRequest(ByRef resultComment As String, ByRef code As String, ByVal requestFile() As Byte, ByVal signatureFile() As Byte) As Boolean
        Dim Result As Boolean = False
        Try
            code = ""
            Dim myBinding As ServiceModel.Channels.Binding
            Dim myBasicHttpBinding As New BasicHttpBinding()
            ' The limit is the cube of Kbit_Size; for example, 1024 gives 1,073,741,824 bytes.
            myBasicHttpBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size

            myBinding = myBasicHttpBinding
            Using factory As ChannelFactory(Of GoodHosts.OperatorRequestPortType) = New ChannelFactory(Of GoodHosts.OperatorRequestPortType)(myBinding, New EndpointAddress(VigruzkaURL))
                Dim client As GoodHosts.OperatorRequestPortType = factory.CreateChannel()
                Dim DumpRequest As New GoodHosts.sendRequestRequestBody()
                DumpRequest.requestFile = requestFile
                DumpRequest.signatureFile = signatureFile
                ' Dump format version sent with every request.
                DumpRequest.dumpFormatVersion = "2.2"
                Dim DumpResults As GoodHosts.sendRequestResponse = client.sendRequest(New GoodHosts.sendRequestRequest(DumpRequest))
                resultComment = DumpResults.Body.resultComment
                Result = DumpResults.Body.result
                If Result Then code = DumpResults.Body.code
            End Using
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Fetches the outcome for a code from SendRequest. The archive is reset to Nothing first and
    ''' filled only when the service reports success, so ProcessSIGN's Nothing check covers both
    ''' failure and success without data.
    ''' </summary>
    Friend Function GetResult(ByRef resultComment As String, ByRef registerZipArchive() As Byte, ByVal code As String) As Boolean
        Dim Result As Boolean = False
        Try
            registerZipArchive = Nothing
            Dim myBinding As ServiceModel.Channels.Binding
            Dim myBasicHttpBinding As New BasicHttpBinding()
            myBasicHttpBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
            ' Raised so the deserializer accepts a large byte array for the zip archive.
            myBasicHttpBinding.ReaderQuotas.MaxArrayLength = 99999999
            myBinding = myBasicHttpBinding
            Using factory As ChannelFactory(Of GoodHosts.OperatorRequestPortType) = New ChannelFactory(Of GoodHosts.OperatorRequestPortType)(myBinding, New EndpointAddress(VigruzkaURL))
                Dim client As GoodHosts.OperatorRequestPortType = factory.CreateChannel()
                Dim DumpRequest As New GoodHosts.getResultSocResourcesRequestBody()
                DumpRequest.code = code
                Dim DumpResults As GoodHosts.getResultResponse = client.getResultSocResources(New GoodHosts.getResultSocResourcesRequest(DumpRequest))
                resultComment = DumpResults.Body.resultComment
                Result = DumpResults.Body.result
                If Result Then registerZipArchive = DumpResults.Body.registerZipArchive
            End Using
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Result
    End Function


#End Region

#Region "Process zip file"
    ''' <summary>
    ''' Parses the dump XML into IP, subnet and domain strings and stores them as the
    ''' newline-separated text of the "GoodHosts" LAN list. It then queues a LAN-list edit and sync
    ''' for each connected router linked to that list. NowGoodHostReading guards against overlapping
    ''' runs, and Exit Sub on the guard skips the reset at the end.
    ''' </summary>
    Friend Sub LoadGoodHostFile()
        Try
            If NowGoodHostReading Then Exit Sub
            Dim ExecuteTime As Date = Now
            Dim GoodHostIPList As New List(Of String)
            Dim GoodHostIPListSi As New List(Of String)
            Dim GoodHostDomainsList As New List(Of String)
            ' When both the domain and IP parts are disabled, nothing is read, and the LAN list is
            ' still updated, with empty text.
            If MyParams.NewGoodHostsWithoutDomains And MyParams.NewGoodHostsWithoutIPs Then
            Else
                NowGoodHostReading = True
                FullLog("BG_C - ReadGoodHosts Load")
                Dim ReaderTime As Date = Now
#Region "NewMethod"
                Dim reader As XmlReader = Nothing
                Try

                    reader = XmlReader.Create(GoodHostFile)
                    Do While (reader.Read())
                        If (reader.NodeType = XmlNodeType.Element) Then
                            If Not MyParams.NewGoodHostsWithoutDomains Then
                                If reader.Name = "domain" Then
                                    ' ReadString returns the element's text content and moves the
                                    ' reader past it.
                                    Dim Domain As String = reader.ReadString()
                                    ' Domains containing a wildcard are dropped.
                                    If Domain.Contains("*") Then
                                    Else
                                        GoodHostDomainsList.Add(Domain)
                                    End If
                                End If
                            End If
                            If Not MyParams.NewGoodHostsWithoutIPs Then
                                If reader.Name = "ip" Then
                                    Dim IP As String = reader.ReadString()
                                    GoodHostIPList.Add(IP)
                                ElseIf reader.Name = "ipSubnet" Then
                                    Dim IP As String = reader.ReadString()
                                    GoodHostIPList.Add(IP)
                                    GoodHostIPListSi.Add(IP)
                                End If
                            End If
                        End If
                    Loop
                    reader.Close()
                    reader = Nothing
                Catch ex As Exception
                    Throw
                Finally
                    If Not IsNothing(reader) Then reader.Close()
                End Try

                ' Sorting places equal entries next to each other, so comparing each one with its
                ' predecessor removes later copies and keeps the first.
                GoodHostIPList.Sort()
                Try
                    For i As Integer = GoodHostIPList.Count - 1 To 0 Step -1
                        If GoodHostIPList(i) = GoodHostIPList(i - 1) Then GoodHostIPList.RemoveAt(i)
                    Next
                Catch ex As Exception
                End Try

#End Region
            End If

            ' Domains are appended after the IP cleanup, so they follow the IPs unsorted and
            ' without duplicate removal.
            GoodHostIPList.AddRange(GoodHostDomainsList)


            Dim LanListInd As Integer = FindLanIndex("GoodHosts")
            Dim LList As Settings.LanListInfo

            ' The list is created only when no "GoodHosts" entry exists, and the creation is
            ' logged as an automatic action; otherwise only the text of the existing entry is
            ' replaced.
            If LanListInd < 0 Then
                LList = New Settings.LanListInfo("GoodHosts",
                           Join(GoodHostIPList.ToArray, vbLf),
                           False,
                           0,
                           0,
                           0,
                           0, 0, New List(Of Long),
                           0, 0,
                           0, 0,
                           0, 0)
                WriteActionLog(Core_Base.InitiatorAction.LanListAdd, Core_Base.InitiatorType.Auto, 0, LList.GUID, 0, LList.Name)
                MyParams.LansList.Add(LList)
            Else
                Dim GoodHost_Str As String
                GoodHost_Str = Join(GoodHostIPList.ToArray, vbLf)

                If Not IsNothing(GoodHost_Str) Then
                    MyParams.LansList(LanListInd).LanText = GoodHost_Str
                Else
                    MyParams.LansList(LanListInd).LanText = ""
                End If
                LList = MyParams.LansList(LanListInd)
            End If

            ' Resetting the last host-IP refresh time to the minimum value makes it look overdue.
            MyParams.LastRefHostIPs = Date.MinValue
            ' Only routers whose connection GUID appears in the list's LinkedToTik and that are
            ' connected are updated.
            For Router As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                With MyParams.MTikObjects(Router)
                    Dim MyConnection As Settings.Connection = .MyConnection
                    If Not IsNothing(MyConnection) Then
                        If LList.LinkedToTik.IndexOf(MyConnection.GUID) > -1 Then
                            If .MTik.Connected Then
                                ' The list name is passed twice with its text and GUID as one edit
                                ' entry.
                                .Mikro.LansListToEdit.Add({LList.Name, LList.Name, LList.LanText, LList.GUID})
                                If Not IsNothing(.MT_Sync) Then
                                    ' The OnlyLansLists action is added once at most, and
                                    ' NeedToSync is set only for routers that have a sync state.
                                    If .MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then .MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                    .NeedToSync = True
                                End If
                            End If
                        End If
                    End If
                End With
            Next

            GoodHostIPList = Nothing
            GC.Collect()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        NowGoodHostReading = False
        FullLog("BG_C - ReadGoodHosts Load END")
    End Sub

#End Region
    Public Sub New()

    End Sub
End Class

End Namespace
