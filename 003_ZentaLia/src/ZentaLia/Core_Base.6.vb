Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Functions of the server: conversions of the protocol's texts, client files, router tags, the
' database connection of the windows and the NetFlow listeners.
Partial Module Core

#Region "Conversions"
    Friend Function GetStringFromByteArray(ByVal buf() As Byte, Optional NoReplaceCommandChars As Boolean = False) As String
        Dim myStr As New Text.StringBuilder(buf.Length)
        For Each b As Byte In buf
            myStr.Append(Chr(b))
        Next
        If NoReplaceCommandChars = True Then
            Return myStr.ToString()
        Else
            Return myStr.ToString().Replace("||", "/*/")
        End If
    End Function

    ''' <summary>
    ''' Builds one byte per character with Asc. An empty string gives an empty array.
    ''' </summary>
    Friend Function GetByteArrayFromString(ByVal Text As String) As Byte()
        Dim buf(Text.Length - 1) As Byte
        For i As Integer = 0 To Text.Length - 1
            buf(i) = Asc(Text(i))
        Next
        Return buf
    End Function

    ''' <summary>
    ''' Returns the first position whose ColumnID matches, or -1 when there is none.
    ''' </summary>
    Public Function FindColIndex(Columns As List(Of ColumnInfo), ColumnID As Long) As Integer
        Try
            For i As Integer = 0 To Columns.Count - 1
                If Columns(i).ColumnID = ColumnID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Matches a column by a numeric Tag. Late binding compares a numeric string such as "5" by
    ''' value. Returns the first match, or -1.
    ''' </summary>
    Public Function FindColIndex2(MyListView As ListView, ColumnID As Long) As Integer
        Try
            For i As Integer = 0 To MyListView.Columns.Count - 1
                If IsNumeric(MyListView.Columns(i).Tag) Then
                    If Not IsNothing(MyListView.Columns(i).Tag) Then
                        If MyListView.Columns(i).Tag = ColumnID Then
                            Return i
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Only the top level of DST_Path is searched. A file that cannot be deleted is skipped
    ''' silently, but a missing directory throws to the caller.
    ''' </summary>
    Friend Sub KillTMPinPath(DST_Path As String)
        Dim T() As String = Directory.GetFiles(DST_Path, "*.tmp")
        For Each s As String In T
            Try
                Kill(s)
            Catch : End Try
        Next
    End Sub

    Friend Function GetProtocolInd(ProtocolName As String) As Integer
        Select Case ProtocolName.ToUpper

            ' Input is upper-cased first, so "IPX-in-IP" from the reverse lookup maps back to 111.
            ' Unknown names give 0.
            Case "ICMP" : Return 1
            Case "IGMP" : Return 2
            Case "GGP" : Return 3
            Case "IP-ENCAP" : Return 4
            Case "ST" : Return 5
            Case "TCP" : Return 6
            Case "EGP" : Return 8
            Case "PUP" : Return 12
            Case "UDP" : Return 17
            Case "HMP" : Return 20
            Case "XNS-IDP" : Return 22
            Case "RDP" : Return 27
            Case "ISO-TP4" : Return 29
            Case "XTP" : Return 36
            Case "DDP" : Return 37
            Case "IDPR-CMTP" : Return 39
            Case "GRE" : Return 47
            Case "IPSEC-ESP" : Return 50
            Case "IPSEC-AH" : Return 51
            Case "RSPF" : Return 73
            Case "VMTP" : Return 81
            Case "OSPF" : Return 89
            Case "IPIP" : Return 94
            Case "ENCAP" : Return 98
            Case "IPX-IN-IP" : Return 111
            Case "VRRP" : Return 112
            Case "SM" : Return 122
        End Select

        Return 0
    End Function

    Friend Function GetProtocolFromIND2(Protocol As Byte) As String
        Select Case Protocol

            Case 1 : Return "ICMP"
            Case 2 : Return "IGMP"
            Case 3 : Return "GGP"
            Case 4 : Return "IP-ENCAP"
            Case 5 : Return "ST"
            Case 6 : Return "TCP"
            Case 8 : Return "EGP"
            Case 12 : Return "PUP"
            Case 17 : Return "UDP"
            Case 20 : Return "HMP"
            Case 22 : Return "XNS-IDP"
            Case 27 : Return "RDP"
            Case 29 : Return "ISO-TP4"
            Case 36 : Return "XTP"
            Case 37 : Return "DDP"
            Case 39 : Return "IDPR-CMTP"
            Case 47 : Return "GRE"
            Case 50 : Return "IPSEC-ESP"
            Case 51 : Return "IPSEC-AH"
            Case 73 : Return "RSPF"
            Case 81 : Return "VMTP"
            Case 89 : Return "OSPF"
            Case 94 : Return "IPIP"
            Case 98 : Return "ENCAP"
            Case 111 : Return "IPX-in-IP"
            Case 112 : Return "VRRP"
            Case 122 : Return "SM"
        End Select

        ' Unknown numbers come back as their decimal text, so 58 gives "58".
        Return Protocol

    End Function

    Friend Function CheckIpFromFilter(FiltersList As List(Of Integer), IP As Integer)
        Try
            ' Each filter value is an index into MyParams.LansList.
            For Each FilterIndx As Integer In FiltersList
                For I As Integer = 0 To MyParams.LansList(FilterIndx).IpRanges.Count - 1
                    If MyParams.LansList(FilterIndx).IpRanges(I).IsHost Then
                        ' Host entries match the raw integer exactly against the list. Other
                        ' entries use the combined value computed below.
                        If MyParams.LansList(FilterIndx).IpRanges(I).HostAddresses3.IndexOf(IP) > -1 Then Return True
                    Else
                        Dim A() As Byte = BitConverter.GetBytes(IP)
                        ' Bytes come in BitConverter's machine order and are weighted by 255, not
                        ' 256. IP1 and IP2 must be built the same way. Example: bytes 1,2,3,4 give
                        ' 1*16581375 + 2*65025 + 3*255 + 4 = 16712194.
                        Dim Ln As Long = CLng(A(0)) * 255 * 255 * 255 + CLng(A(1)) * 255 * 255 + CLng(A(2)) * 255 + CLng(A(3))
                        If MyParams.LansList(FilterIndx).IpRanges(I).IP1 <= Ln And MyParams.LansList(FilterIndx).IpRanges(I).IP2 >= Ln Then Return True
                    End If
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    Friend Function BASE64ToString(SourceText As String) As String
        Dim b As Byte() = Convert.FromBase64String(SourceText)
        Return GetStringFromByteArray(b, True)
    End Function

    Friend Function BASE64ToByteArray(SourceText As String) As Byte()
        Dim b As Byte() = Convert.FromBase64String(SourceText)
        Return b
    End Function

    Friend Function GetHEHstringFromByteArray(b As Byte()) As String
        'Возвращает строковое представление хеш-суммы
        Try
            Dim hashString = New System.Text.StringBuilder()
            For Each x In b
                ' "x2" gives two lowercase digits per byte, so 10 becomes "0a". A null array is
                ' logged and gives "".
                hashString.Append(x.ToString("x2"))
            Next
            Return hashString.ToString()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Appends CurComponent to NameString with one space between parts. Empty components are
    ''' skipped, so there is no leading or doubled space. A Nothing argument throws, is logged, and
    ''' leaves NameString as it was.
    ''' </summary>
    Friend Sub GetFIOcomponent(ByRef NameString As String, CurComponent As String)
        Try
            If CurComponent.Length > 0 Then
                If NameString.Length > 0 Then NameString += " "
                NameString += CurComponent
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Function DaysFromUNIXtime(Days As Integer) As DateTime
        ' Days are counted from BaseDate, not from 1970.
        Return BaseDate.AddDays(Days)
    End Function

    Friend Function GetFilesStr(Files As List(Of User.PersonalInfo2.UserFilesInfo)) As String
        Dim Str As New System.Text.StringBuilder()
        For Each fi In Files
            Str.Append(fi.ID & "/*\" & DateToBinary(fi.LoadDate) & "/*\" & fi.FileName & "/*\" & fi.Comment & "/*\" & fi.Parent & "/|\")
        Next
        Return Str.ToString
    End Function

    Friend Sub AddFilesToObj(ByVal Files As List(Of User.PersonalInfo2.UserFilesInfo), ByVal D As String)
        Dim t() As String = Split(D, "/|\")
        For Each s As String In t
            Dim val As String() = Split(s, "/*\")
            ' A record needs at least four fields and a numeric ID. The empty piece after the
            ' final "/|\" has one field and is skipped.
            If val.Length >= 4 And IsNumeric(val(0)) Then
                ' Each record has its own Try, so one bad record is logged without dropping the
                ' rest.
                Try
                    ' Four-field records have no parent and get "0", while a non-numeric parent
                    ' becomes -1.
                    If val.Length < 5 Then
                        ReDim Preserve val(4)
                        val(4) = "0"
                    End If
                    If IsNumeric(val(1)) = False Then val(1) = DateToBinary(Now)
                    If IsNumeric(val(4)) = False Then val(4) = -1
                    Dim D2 = DateFromBinary(val(1))
                    ' A decoded year before 2000 means the value is read again as Unix time, so
                    ' both date encodings are accepted.
                    If D2.Year < 2000 Then D2 = DateFromUNIXtime(val(1))
                    Files.Add(New User.PersonalInfo2.UserFilesInfo(CLng(val(0)), val(3), val(2), D2, CLng(val(4))))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If
        Next
    End Sub

    Friend Function ProcessTelnetTags(ByVal USR As User, ByVal Command As String) As String
        Try

            ' The unnumbered tags take entry 0 of IP_MAC. An empty IP_MAC throws, and the method
            ' then returns "" instead of the command.
            Command = Command.Replace("#IP#", USR.Autorize.IP_MAC(0).IP).Replace("#MAC#", USR.Autorize.IP_MAC(0).MAC).Replace("#LOGIN#", USR.Autorize.Login).Replace("#PASS#", USR.Autorize.Pass)
            ' Numbered tags start at 1, so "#IP1#" is the second address. "#IP#" is not part of
            ' "#IP1#", so the replace order is harmless.
            For i As Integer = 1 To USR.Autorize.IP_MAC.Count - 1
                Command = Command.Replace(String.Format("#IP{0}#", CStr(i)), USR.Autorize.IP_MAC(i).IP).Replace(String.Format("#MAC{0}#", CStr(i)), USR.Autorize.IP_MAC(i).MAC).Replace(String.Format("#LOGIN{0}#", CStr(i)), USR.Autorize.IP_MAC(i).AdditionalCrendential.Login).Replace(String.Format("#PASS{0}#", CStr(i)), USR.Autorize.IP_MAC(i).AdditionalCrendential.Pass)
            Next

            Command = Command.Replace("#COMMENT#", USR.PersonalInfo.Comments).Replace("#COMMENT2#", USR.PersonalInfo.Comments2).Replace("#COMMENT3#", USR.PersonalInfo.Comments3).Replace("#COMMENT4#", USR.PersonalInfo.Comments4).Replace("#CONTRACT#", USR.PersonalInfo.Contract)

            For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                Command = Command.Replace("#FIELD_" & MyParams.FieldsList(i).FieldName & "#", GetFieldValue(USR, MyParams.FieldsList(i).GUID))
            Next

            Return Command

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    Friend Sub WriteToLog2(Msg As String)
        Try
            ' Unlike WriteToLog, there is no MyParams check here. A Nothing value throws and is
            ' swallowed by the Catch.
            If Not MyParams.WriteLogs Then Exit Sub
            If TestMode Then
                If MyParams.LogStack.Count >= 99999 Then Exit Sub
                MyParams.LogStack.Add(Date.Now & " || " & Msg)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The value of a client's extra field, or "".
    ''' </summary>
    Friend Function GetFieldValue(ByVal Usr As User, ByVal FieldGUID As Long) As String
        Try
            Dim MyField As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInUser(Usr, FieldGUID)
            If Not IsNothing(MyField) Then Return MyField.FieldValue
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Base64 of the bytes.
    ''' </summary>
    Friend Function GenerateBASE64_2byte(SourceBytes As Byte()) As String
        Return Convert.ToBase64String(SourceBytes)
    End Function

    ''' <summary>
    ''' Whole days since 01.01.2018, as the balance statistics store dates.
    ''' </summary>
    Friend Function DaysToUNIXtime2018(MyData As Date) As Integer
        Return CInt(Math.Floor((MyData.Date - #01/01/2018#).TotalDays))
    End Function

    Friend Function DaysFromUNIXtime2018(Days As Integer) As Date
        Return #01/01/2018#.AddDays(Days)
    End Function
#End Region

#Region "Database"
    ''' <summary>
    ''' Opens a database connection on a worker thread while the window keeps drawing; BackLabel
    ''' shows the wait. Setting NowClosing gives up and returns Nothing.
    ''' </summary>
    Friend Function GetNewSQLConnection(Optional IsNetFlowDB As Boolean = False, Optional BackLabel As Object = Nothing, Optional ByRef NowClosing As Boolean = False, Optional WriteErrors As Boolean = True) As SQL
        Try
            If Not IsNothing(BackLabel) Then BackLabel.text = Strings(1057) & " "
            Application.DoEvents()
            Dim MyC As New MySQLConnectorBG(IsNetFlowDB, WriteErrors)
            Dim Thx As New Thread(AddressOf MyC.Go)
            Thx.IsBackground = True
            Thx.Start()
            Dim Ticks As Integer
            Do
                Thread.Sleep(1)
                Application.DoEvents()
                If Not IsNothing(BackLabel) Then
                    Ticks += 1
                    If Ticks > 500 Then
                        BackLabel.text = BackLabel.text & "."
                        If BackLabel.text.ToString.Length > 35 Then BackLabel.text = ""
                        Ticks = 0
                    End If
                End If
                If NowClosing Then Return Nothing
            Loop Until Thx.ThreadState = ThreadState.Stopped
            If Not IsNothing(BackLabel) Then BackLabel.text = ""
            Return MyC.Ret
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function
#End Region

#Region "NetFlow"
    ''' <summary>
    ''' The NetFlow listeners: one UDP listener per router that sends NetFlow.
    ''' </summary>
    Friend FlowListeners As New FlowMonitor_new

    ''' <summary>
    ''' Matches the NetFlow listeners to the routers: each router with UseNetFlow and a flow port
    ''' gets a listener on that port; listeners of routers that are gone, no longer send NetFlow
    ''' or moved to another port are closed.
    ''' </summary>
    Friend Sub CheckFlowThreads()
        Try
            If IsNothing(MyParams) OrElse IsNothing(MyParams.MTikObjects) Then Exit Sub
            SyncLock FlowListeners.States
                For i = FlowListeners.States.Count - 1 To 0 Step -1
                    Dim S = FlowListeners.States(i)
                    Dim Keep As Boolean = MyParams.MTikObjects.IndexOf(S.TikObject) > -1
                    If Keep Then Keep = S.TikObject.MyConnection.UseNetFlow And CType(S.UDP.Client.LocalEndPoint, IPEndPoint).Port = S.TikObject.MyConnection.FlowPort
                    If Not Keep Then
                        S.BreakMe = True
                        Try
                            S.UDP.Close()
                        Catch
                        End Try
                        FlowListeners.States.RemoveAt(i)
                    End If
                Next
                For Each T In MyParams.MTikObjects.ToArray
                    If IsNothing(T) OrElse IsNothing(T.MyConnection) Then Continue For
                    If Not T.MyConnection.UseNetFlow Or T.MyConnection.FlowPort < 1 Then Continue For
                    If FlowListeners.States.Exists(Function(S) S.TikObject Is T) Then Continue For
                    Try
                        Dim EP As New IPEndPoint(IPAddress.Any, T.MyConnection.FlowPort)
                        FlowListeners.States.Add(New FlowMonitor_new.UdpState(New UdpClient(EP), EP, T))
                    Catch ex As Exception
                        ErrorToLog(ex, "NetFlow port " & T.MyConnection.FlowPort, False, False, False)
                    End Try
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The first NetFlow port, from the port of the settings (2055 when unset), that no router
    ''' uses yet.
    ''' </summary>
    Friend Function GetFirstFreeFlowPort() As Integer
        Dim Port As Integer = If(MyParams.FlowPort > 0, MyParams.FlowPort, 2055)
        Do While MyParams.ConnectParams.Exists(Function(C) C.FlowPort = Port)
            Port += 1
        Loop
        Return Port
    End Function
#End Region


#Region "Files from the consoles"
    ''' <summary>
    ''' Writes a file a console sent to DstPath: the fields of MyCommand from StartIndex on are
    ''' its bytes in base64, one piece after another; a zip archive (as Waiter_BG.PackList makes
    ''' them) gives the content of its first entry. False when nothing could be written.
    ''' </summary>
    Friend Function UnpackFile(StartIndex As Integer, MyCommand As String(), DstPath As String) As Boolean
        Try
            If IsNothing(MyCommand) OrElse MyCommand.Length <= StartIndex Then Return False
            Dim Data As New MemoryStream
            For i = StartIndex To MyCommand.Length - 1
                If String.IsNullOrEmpty(MyCommand(i)) Then Continue For
                Dim Piece As Byte() = Convert.FromBase64String(MyCommand(i))
                Data.Write(Piece, 0, Piece.Length)
            Next
            Dim Bytes As Byte() = Data.ToArray
            If Bytes.Length > 3 AndAlso Bytes(0) = &H50 AndAlso Bytes(1) = &H4B AndAlso Bytes(2) = 3 AndAlso Bytes(3) = 4 Then
                Using ZF As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(New MemoryStream(Bytes))
                    If ZF.Count > 0 Then
                        Using Out As New MemoryStream
                            ZF(0).Extract(Out)
                            Bytes = Out.ToArray
                        End Using
                    End If
                End Using
            End If
            File.WriteAllBytes(DstPath, Bytes)
            Return True
        Catch ex As Exception
            ErrorToLog(ex, DstPath, False, False, False)
        End Try
        Return False
    End Function
#End Region

End Module
