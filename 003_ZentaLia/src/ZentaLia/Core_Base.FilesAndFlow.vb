Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Functions of the server: conversions of the protocol's texts, client files, the database
' connection of the windows and the NetFlow listeners.
Partial Module Core

#Region "Conversions"
    Friend Function BASE64ToString(SourceText As String) As String
        Dim b As Byte() = Convert.FromBase64String(SourceText)
        Return GetStringFromByteArray(b, True)
    End Function

    Friend Function BASE64ToByteArray(SourceText As String) As Byte()
        Dim b As Byte() = Convert.FromBase64String(SourceText)
        Return b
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
