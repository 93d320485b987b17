' Keeps the blocked-hosts dump current and turns it into a firewall address list. ProcessSIGN runs
' when the refresh interval has passed or BG_Worker asks to force it. It prepares a request file
' and its signature, either taken from the Static folder or generated and signed with openssl. It
' sends both through SendRequest, then polls GetResult with the returned code until an archive
' comes back, and ExtractBadHosts unpacks that archive. LoadBadHostFile reads the XML at
' BadHostFile into the "BadHosts" LAN list, creates a deny rule for it when there is none, and
' queues the list for every connected linked device object. The NowReadNewBadHosts and
' NowBadHostReading flags stop overlapping runs of the download and the load.
#If Mikrotik Then
  Imports ZentaLia.BadHosts
Imports System.ServiceModel
Imports System.Text

Namespace ZentaLia
Class NewBadHost
  ''' <summary>
  ''' Read once when the object is built, so later changes to the service URL need a new instance.
  ''' </summary>
  Private VigruzkaURL As String = MyParams.BadHostsServiceURL
  ''' <summary>
  ''' Set by the caller before LoadBadHostFile runs. If it is empty or unreadable, the load fails,
  ''' the error is logged, and nothing changes.
  ''' </summary>
  Friend BadHostFile As String = ""

  ''' <summary>
  ''' The declared windows-1251 encoding matches the writer used in ProcessSIGN, so the bytes that
  ''' get signed agree with the header.
  ''' </summary>
  Friend Function GeneratingRequest() As String
    Dim _Result As New StringBuilder
    _Result.Append("<?xml version=""1.0"" encoding=""windows-1251""?>" & NewLineConst)
    _Result.Append("<request>" & NewLineConst)
    _Result.Append("<requestTime>" & DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fffzzz") & "</requestTime>" & NewLineConst)
    _Result.Append("<operatorName><![CDATA[""" & MyParams.BadHost_Operator & """]]></operatorName>" & NewLineConst)
    _Result.Append("<inn>" & MyParams.BadHost_INN & "</inn>" & NewLineConst)
    _Result.Append("<ogrn>" & MyParams.BadHost_OGRN & "</ogrn>" & NewLineConst)
    _Result.Append("<email>" & MyParams.BadHost_Email & "</email>" & NewLineConst)
    _Result.Append("</request>" & NewLineConst)
    Return _Result.ToString
  End Function

  Friend Sub ProcessSIGN()
    Try
      Dim BadTime As Double = ( _
        DateAndTime.Now - MyParams.BadHost_LastDumpDate _
        ).TotalHours
      ' For example, a last dump 10 hours ago with a refresh time of 6 goes ahead.
      If BadTime > MyParams.BAD_HOST_REFRESH_TIME Or BG_Worker.IgnoreBadHostsTime Then
        ' Leaving here skips the reset at the end of the method, so the run already in progress
        ' keeps its flag and clears it itself.
        If NowReadNewBadHosts Then Exit Sub
        ' The force flag is consumed, so a forced refresh happens only once.
        BG_Worker.IgnoreBadHostsTime = False


        Dim BadHostPath As String = PreparePath(ConfPath & "\BadHosts\")
        Try
          If Not System.IO.Directory.Exists(BadHostPath) Then MkDir(BadHostPath)
        Catch ex As Exception
        End Try

        ' This flag is cleared after the outer Try, so an exception below cannot leave it set.
        NowReadNewBadHosts = True

        Dim BadEventFilePath As String = BadHostPath & "request.xml"
        Try
          ' The old request and signature are removed so that a stale file is never sent with a new one.
          If System.IO.File.Exists(BadEventFilePath) Then System.IO.File.Delete(BadEventFilePath)
          If System.IO.File.Exists(BadEventFilePath & ".sign") Then System.IO.File.Delete(BadEventFilePath & ".sign")
        Catch ex As Exception
        End Try
        ' A hand-made request in Static takes priority over the generated one.
        If Not System.IO.File.Exists(PreparePath(BadHostPath & "Static\request.xml")) Then
          Dim XML_SOURCE_1 As String = GeneratingRequest()
          Using SR As New IO.StreamWriter(BadEventFilePath, False, System.Text.Encoding.GetEncoding("Windows-1251"))
            SR.Write(XML_SOURCE_1)
          End Using
        Else
          FileCopy(PreparePath(BadHostPath & "Static\request.xml"), BadEventFilePath)
          WriteToLog(Strings(961))
        End If

        ' The static signature may end in .sign or .sig; xmloflag records which one was found so
        ' the copy below uses the right name.
        Dim BadEventSignFilePath As String = PreparePath(BadHostPath & "Static\request.xml.sign")
        Dim xmloflag As Boolean = False
        If Not System.IO.File.Exists(BadEventSignFilePath) Then
          BadEventSignFilePath = PreparePath(BadHostPath & "Static\request.xml.sig")
          xmloflag = True
        End If

        If Not System.IO.File.Exists(BadEventSignFilePath) Then
          MyParams.OpenSSL_Path = PreparePath(ConfPath & "\OpenSSL\")
          ' Openssl signs only when the folder path looks usable. Its output is a detached DER
          ' signature named request.xml.sign, which the existence check below then finds.
          If MyParams.OpenSSL_Path.Length > 3 Then
            If (MyParams.OpenSSL_Path(MyParams.OpenSSL_Path.Length - 1) <> PathDelemiter) Then MyParams.OpenSSL_Path &= PathDelemiter
            Dim OpenSSLParammetersSING As String = String.Format("smime -sign -in ""{0}"" -out ""{1}"" -signer ""{2}"" -outform DER -binary", _
              BadEventFilePath, _
              BadEventFilePath & ".sign", _
              MyParams.PEM_FilePath)

            Core_Base.BG_CMD_Worker(MyParams.OpenSSL_Path & "openssl.exe", OpenSSLParammetersSING, MyParams.OpenSSL_Path, False)
            WriteToLog("OpenSSL: " & OpenSSLParammetersSING)
          End If
        Else
          FileCopy(PreparePath(BadHostPath & "Static\request.xml" & If(xmloflag, ".sig", ".sign")), BadEventFilePath & ".sign")
          WriteToLog(Strings(962))
        End If

        Dim ResultEventDump As String = ""
        Dim code As String = ""

        Dim reqE = System.IO.File.Exists(BadEventFilePath)
        Dim reqES = System.IO.File.Exists(BadEventFilePath & ".sign")

        ' Both files must exist, because openssl may have failed without raising an error.
        If reqE And reqES Then
          If SendRequest(ResultEventDump, code, System.IO.File.ReadAllBytes(BadEventFilePath), System.IO.File.ReadAllBytes(BadEventFilePath & ".sign")) Then
            WriteToLog("BadHosts: " & ResultEventDump)
            ' About ten seconds pass before the first poll.
            For i = 0 To 9
              System.Threading.Thread.Sleep(999)
            Next
            ' Up to 78 polls about one second apart. A failure is logged and flagged only on the
            ' last two passes (i = 76 and 77).
            For i = 0 To 77
              ' GetResult replaces this array, setting it to Nothing first.
              Dim ResultEventList(0) As Byte
              If GetResult(ResultEventDump, ResultEventList, code) Then
                ' The dump date moves forward on any successful poll, even one that returns no
                ' archive.
                MyParams.BadHost_LastDumpDate = DateAndTime.Now
                MyParams.BadHostError = False

                If Not IsNothing(ResultEventList) Then
                  ExtractBadHosts(ResultEventList)
                  ' The request and signature are deleted only after a successful extract, so the
                  ' next run builds them again.
                  System.IO.File.Delete(BadEventFilePath)
                  System.IO.File.Delete(BadEventFilePath & ".sign")

                  BG_Worker.ReadOnlyBadhostDump = True
                  BG_Worker.IgnoreBadHostsTime = True
                End If
                Exit For
              Else
                If i >= 76 Then
                  WriteToLog("BadHosts: " & ResultEventDump)
                  MyParams.BadHostError = True
                End If
              End If
              System.Threading.Thread.Sleep(999)
            Next
          Else
            WriteToLog("BadHosts: " & ResultEventDump)
            MyParams.BadHostError = True
          End If
        Else
          If Not reqE Then WriteToLog("BadHosts: No Request file!")
          If Not reqES Then WriteToLog("BadHosts: No signature file!")
        End If
      End If
    Catch ex As Exception
      ErrorToLog(ex)
    End Try
    NowReadNewBadHosts = False
  End Sub

  Friend Sub ExtractBadHosts(ByVal BFH() As Byte)
    Try
      Try
        Dim BadHostPath As String = PreparePath(ConfPath & "\BadHosts\")
        If Not System.IO.Directory.Exists(BadHostPath) Then MkDir(BadHostPath)
      Catch ex As Exception
      End Try

      ' The old dump.xml is removed first, so a stale copy cannot remain if the new archive lacks
      ' it.
      Dim BadEventFile As String = PreparePath(ConfPath & "\BadHosts\dump.xml")
      Dim BadEventZip As String = PreparePath(ConfPath & "\BadHosts\dump.zip")
      If System.IO.File.Exists(BadEventFile) Then System.IO.File.Delete(BadEventFile)
      System.IO.File.WriteAllBytes(BadEventZip, BFH)
      Try
        If System.IO.File.Exists(PreparePath(ConfPath & "\BadHosts\dump.xml.tmp")) Then _
          System.IO.File.Delete(PreparePath(ConfPath & "\BadHosts\dump.xml.tmp"))
      Catch ex As Exception
      End Try
      Using zip As New Ionic.Zip.ZipFile(BadEventZip)
        zip.ExtractAll(PreparePath(ConfPath & "\BadHosts\"), Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
      End Using
      ' The archive is deleted only after extraction succeeds. On failure it stays on disk and the
      ' error is logged.
      System.IO.File.Delete(BadEventZip)
      BG_Worker.IgnoreBadHostsTime = True
    Catch ex As Exception
      ErrorToLog(ex)
    End Try

    ' The download flag is cleared here as well, so the caller's flag is released as soon as the
    ' archive is unpacked.
    NowReadNewBadHosts = False
  End Sub

  Friend Function SendRequest(ByRef resultComment As String, ByRef code As String, ByVal requestFile() As Byte, ByVal signatureFile() As Byte) As Boolean
    Dim Result As Boolean = False
    Try
      ' The code is filled in only when the service accepts the request, so callers get an empty
      ' code on rejection or on an exception.
      code = ""
      Dim basicBinding = New BasicHttpBinding
      ' The limit is Kbit_Size cubed; with Kbit_Size = 1024 that is 1,073,741,824 bytes.
      basicBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
      Using myChannelFactory = New ChannelFactory(Of OperatorRequestPortType)(basicBinding, New EndpointAddress(VigruzkaURL))
        Dim Myclient As OperatorRequestPortType = myChannelFactory.CreateChannel()

        Dim body As New sendRequestRequestBody
        body.requestFile = requestFile
        body.signatureFile = signatureFile
        body.dumpFormatVersion = "2.2"

        Dim resp As sendRequestResponse = Myclient.sendRequest(New sendRequestRequest(body))

        resultComment = resp.Body.resultComment
        Result = resp.Body.result
        If Result Then code = resp.Body.code
      End Using
    Catch ex As Exception
      ' Exceptions are logged and reported as False, and resultComment keeps whatever it held
      ' before.
      ErrorToLog(ex, "", True)
    End Try
    Return Result
  End Function

  Friend Function GetResult(ByRef resultComment As String, ByRef registerZipArchive() As Byte, ByVal code As String) As Boolean
    Dim Result As Boolean = False
    Try
      registerZipArchive = Nothing
      Dim basicBinding = New BasicHttpBinding
      basicBinding.MaxReceivedMessageSize = 1 * MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size
      ' Raised so that the large archive byte array passes the reader quota when the reply is
      ' deserialized.
      basicBinding.ReaderQuotas.MaxArrayLength = 99999999
      Using myChannelFactory = New ChannelFactory(Of OperatorRequestPortType)(basicBinding, New EndpointAddress(VigruzkaURL))
        Dim Myclient As OperatorRequestPortType = myChannelFactory.CreateChannel()

        Dim body As New getResultRequestBody
        body.code = code

        Dim resp As getResultResponse = Myclient.getResult(New getResultRequest(body))

        resultComment = resp.Body.resultComment
        Result = resp.Body.result
        ' The archive is returned only with a positive result; otherwise it stays Nothing.
        If Result Then registerZipArchive = resp.Body.registerZipArchive
      End Using
    Catch ex As Exception
      ErrorToLog(ex, "", True)
    End Try
    Return Result
  End Function

  Friend Sub LoadBadHostFile()
    Try
      ' A load already in progress wins, and this call leaves without touching that run's flag.
      If NowBadHostReading Then Exit Sub
      Dim LastReadTime As Date = Now
      Dim IP_List As New List(Of String)
      Dim IP_List_Subnets As New List(Of String)
      Dim IP_List_Domains As New List(Of String)

      ' With both kinds of entry turned off, nothing is parsed, and the LAN list below is
      ' rewritten with empty text.
      If MyParams.NewBadHostsWithoutDomains And MyParams.NewBadHostsWithoutIPs Then
        'Do Nothing
      Else
        NowBadHostReading = True
        FullLog("BG_C - ReadBadHosts Load")

        Dim StartReadDateTime As Date = DateAndTime.Now

        Dim xmlReader As Xml.XmlReader
        Dim FieldValue As String
        Try
          xmlReader = Xml.XmlReader.Create(BadHostFile)
          Try
          While (xmlReader.Read())
            If xmlReader.NodeType = Xml.XmlNodeType.Element Then
              If Not MyParams.NewBadHostsWithoutDomains AndAlso xmlReader.Name = "domain" Then
                FieldValue = xmlReader.ReadString()
                ' Wildcard domains are skipped.
                If Not FieldValue.Contains("*") Then IP_List_Domains.Add(FieldValue)
              End If
              If Not MyParams.NewBadHostsWithoutIPs Then
                If xmlReader.Name = "ip" Then
                  FieldValue = xmlReader.ReadString()
                  If Not MyParams.CombineBadHostIPs Then
                    IP_List.Add(FieldValue)
                  Else
                    Try
                      ' An address with no dot makes Mid get a length of -1 and throw. The error
                      ' is logged and only that entry is dropped.
                      Dim MidIP As String = Mid(FieldValue, 1, InStrRev(FieldValue, ".") - 1)
                      ' Entries are always added to IP_List and IP_List_Subnets together,
                      ' including ipSubnet entries, so an index found in one list points to the
                      ' matching entry in the other.
                      Dim MidIdx As Integer = IP_List_Subnets.IndexOf(MidIP)
                      If MidIdx > -1 Then
                        IP_List(MidIdx) = MidIP & ".0/24"
                      Else
                        IP_List.Add(FieldValue)
                        IP_List_Subnets.Add(MidIP)
                      End If
                    Catch ex As Exception
                      ErrorToLog(ex)
                    End Try

                  End If
                ElseIf xmlReader.Name = "ipSubnet" Then
                  FieldValue = xmlReader.ReadString()
                  IP_List.Add(FieldValue)
                  IP_List_Subnets.Add(FieldValue)
                End If
              End If
            End If
          End While
          Finally
            xmlReader.Close()
          End Try
          xmlReader = Nothing
        Catch ex As Exception
          Throw
        End Try
        ' Sorting brings duplicates next to each other. The loop runs backwards so RemoveAt never
        ' shifts an entry it has not checked yet.
        IP_List.Sort()
        Try
          For i = IP_List.Count - 1 To 1 Step -1
            If IP_List(i) = IP_List(i - 1) Then
              IP_List.RemoveAt(i)
            End If
          Next
        Catch ex As Exception
        End Try
        Dim EndReadDateTimeTotalSeconds As Single = (DateAndTime.Now - StartReadDateTime).TotalSeconds
        Dim msg As String = ""
      End If
      ' Domains are added after the sort and duplicate removal, so they keep file order and any
      ' repeats.
      IP_List.AddRange(IP_List_Domains)
N_Lan:
      Dim FindLanIndex As Integer = FindIndexCore.FindLanIndex("BadHosts")
      Dim BadHostLAN As Settings.LanListInfo
      ' Creates the "BadHosts" list on first use; after that, only the text of the existing list
      ' is replaced.
      If FindLanIndex < 0 Then
        BadHostLAN = New Settings.LanListInfo("BadHosts", Join(IP_List.ToArray, vbLf), False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
        WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, BadHostLAN.GUID, 0, BadHostLAN.Name)
        MyParams.LansList.Add(BadHostLAN)
      Else
        Dim LAN_STR As String = Join(IP_List.ToArray, vbLf)
        If Not IsNothing(LAN_STR) Then
          MyParams.LansList(FindLanIndex).LanText = LAN_STR
        Else
          MyParams.LansList(FindLanIndex).LanText = ""
        End If

        BadHostLAN = MyParams.LansList(FindLanIndex)
      End If

N_Deny:
      Dim FindDenyIndex As Integer = FindIndexCore.FindDenyIndex("BadHosts")
      Dim BadHostsDeny As Settings.DenyListInfo
      ' An existing deny rule is left as it is; only a missing one is created and linked to the
      ' list's GUID.
      If FindDenyIndex < 0 Then
        BadHostsDeny = New Settings.DenyListInfo("", Settings.DenyListInfo.TargetType.AllAdr, CStr(BadHostLAN.GUID), Settings.DenyListInfo.TargetType.AdrList, False, True, "", "", 66666116666, 6, New List(Of Long), "BadHosts", 0, False)
        WriteActionLog(InitiatorAction.FirewallRuleAdd, InitiatorType.Auto, 0, BadHostsDeny.GUID, 0, BadHostsDeny.Name)
        MyParams.DenyList.Add(BadHostsDeny)
      End If
      MyParams.LastRefHostIPs = Nothing
      For MT_Index As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
        Dim _MT As MikroTikObjects = MyParams.MTikObjects(MT_Index)
        Dim MT As Settings.Connection = _MT.MyConnection
        If IsNothing(MT) Then Continue For
        ' Only device objects that have a connection, are linked to this list, and are currently
        ' connected get the update.
        If BadHostLAN.LinkedToTik.IndexOf(MT.GUID) < 0 Then Continue For
        If Not _MT.MTik.Connected Then Continue For

        _MT.Mikro.LansListToEdit.Add(New String() {BadHostLAN.Name, BadHostLAN.Name, BadHostLAN.LanText, CStr(BadHostLAN.GUID)})
        If Not IsNothing(_MT.MT_Sync) Then
          ' OnlyLansLists is added once, and NeedToSync asks for the queued list edit to be
          ' pushed.
          If _MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then _MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
          _MT.NeedToSync = True
        End If
      Next
      IP_List = Nothing
      GC.Collect()
    Catch ex As Exception
      ErrorToLog(ex)
    End Try
    ' Cleared after the Try, so a failed load does not block the next one.
    NowBadHostReading = False
    FullLog("BG_C - ReadBadHosts Load END")
  End Sub

End Class
End Namespace
#End If
