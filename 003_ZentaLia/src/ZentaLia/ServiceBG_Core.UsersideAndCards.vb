' Server-side handlers for terminal commands covering RADIUS, Zajzev, USERSIDE and card-designer
' settings, plus news and card action logging; all share one signature of terminal, SBG, the split
' command array and the cashier. Each handler returns without a reply when CIND is Nothing, and
' the settings handlers also require the Administration permission. GET handlers pack fields of
' MyParams into one string with AddArgsToString and send a SET_* message followed by WAITER
' echoing MyCommand(1). SET handlers read positional fields of MyCommand back into MyParams, so
' both sides must keep the same field order. Most handlers log exceptions and answer with
' WAITER_BAD.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Net.Sockets
Imports Ionic.Zip

Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "RADIUS"
    ''' <summary>
    ''' Sends the RADIUS settings to an administrator terminal in a fixed order, with the attribute
    ''' list flattened into the last argument.
    ''' </summary>
    Friend Sub Service_GET_RADIUS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub
            Dim sb As New StringBuilder
            With MyParams
                Dim rls As New StringBuilder
                For Each SR In MyParams.RADIUS_Attributes
                    ' Each attribute becomes GUID||Name||Value**, so GUID g1, Name A and Value 1
                    ' give "g1||A||1**", and the receiver must split on "**" and then on "||".
                    rls.Append(SR.GUID & "||" & SR.Name & "||" & SR.Value & "**")
                Next
                ' Boolean flags go through Int before packing; the receiver reads the arguments by
                ' position, so any reordering here must be matched there.
                AddArgsToString(sb, {Int(.UseFreeRADIUS), .MySQLSrv_RADIUS, .MySQL_Port_RADIUS, .MySQL_DB_Name_RADIUS, .MySQL_Login_RADIUS, .MySQL_Pass_RADIUS, Int(.freeRADIUS_AlwaysPPP), rls.ToString})
                ' The data message goes out before WAITER, so the terminal already holds the
                ' settings when WAITER arrives for MyCommand(1).
                SBG.Send(ConnectedTerminal, "SET_RADIUS_PARAMS", {sb.ToString}, False)
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True}, False)
        End Try


    End Sub
#End Region

#Region "zazaev"
    ''' <summary>
    ''' Sends the Zajzev settings in the positional format that Service_SET_ZAJZEV_PARAMS parses
    ''' back.
    ''' </summary>
    Friend Sub Service_GET_ZAJZEV_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub
            Dim sb As New StringBuilder
            With MyParams
                Dim sOBJS As New StringBuilder
                For Each SR In .ZajzevObjects
                    ' Object ids are written as "id;" each, matching the ";" split on the SET
                    ' side.
                    sOBJS.Append(SR & ";")
                Next
                Dim SBase As New StringBuilder
                For i As Integer = 0 To .ZajzevBase.Count - 1
                    With .ZajzevBase(i)
                        ' Base entries are written as Name~ID^, so entries A/1 and B/2 give
                        ' "A~1^B~2^".
                        SBase.Append(.Name & "~" & .ID & "^")
                    End With
                Next
                AddArgsToString(sb, {Int(.UseZajzev), .ZajzevKEY, sOBJS.ToString, Int(.ZajzevLogs), SBase.ToString})
                SBG.Send(ConnectedTerminal, "SET_ZAJZEV_PARAMS", {sb.ToString}, False)
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the Zajzev settings from MyCommand(1) to MyCommand(5), then makes sure every base
    ''' entry has a matching client service.
    ''' </summary>
    Friend Sub Service_SET_ZAJZEV_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub

            Dim sb As New StringBuilder
            With MyParams
                .ZajzevObjects.Clear()
                ' MyCommand(1) is the enable flag here, converted to the Boolean property by VB's
                ' implicit string conversion.
                .UseZajzev = MyCommand(1)
                .ZajzevKEY = MyCommand(2)
                Dim ARR() As String = MyCommand(3).Split(";")
                Dim ckAdded As Boolean
                For Each SR In ARR
                    ' Items of two characters or fewer are skipped, so "12" is ignored while "123"
                    ' is added as a Long.
                    If SR.Length > 2 Then
                        Try
                            ' A numeric string too large for Long makes CLng throw; the inner
                            ' Catch drops only that item.
                            If IsNumeric(SR) Then
                                .ZajzevObjects.Add(CLng(SR))
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
                .ZajzevLogs = MyCommand(4)
                .ZajzevBase.Clear()
                ' A trailing "^" yields an empty last item, which has fewer than two "~" parts and
                ' is skipped.
                Dim arrBase() As String = MyCommand(5).Split("^")
                For Each ss As String In arrBase
                    Dim ssS() As String = ss.Split("~")
                    If ssS.Length > 1 Then
                        Dim xrr As New Settings.TrinitYBaseInfo(ssS(0), ssS(1))
                        If IsNothing(xrr) = False Then .ZajzevBase.Add(xrr)
                    End If
                Next
                ckAdded = False
                For i As Integer = 0 To Core_Base.MyParams.ZajzevBase.Count - 1
                    With Core_Base.MyParams.ZajzevBase(i)
                        ' The service GUID is "128508" followed by the first 10 characters of the
                        ' ID's 64-bit hash, e.g. hash text 1234567890123 gives "1285081234567890",
                        ' so the same ID always maps back to the same service.
                        Dim ntXX As String = Core_Base.GetInt64HashCode(.ID).ToString.Substring(0, 10)
                        Dim IDI As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID("128508" & ntXX)
                        ' A service is created only when no service with that GUID exists, so
                        ' repeating the command adds no duplicates.
                        If IsNothing(IDI) Then
                            ' New services get the Zajzev type and a name prefixed with "Zajzev -
                            ' ".
                            IDI = New Settings.CustomServiceInfo("Zajzev - " & .Name, 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128508" & ntXX, 0, False, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.Zajzev, False, 0, 0, New List(Of Long)())
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.ServiceAdd, Core_Base.InitiatorType.Auto, 0, IDI.GUID, 0, IDI.Name, "", "")
                            ' The payment type is switched to Everymonth after construction, and
                            ' Tag keeps the base ID so the service can be traced back to its
                            ' entry.
                            IDI.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                            IDI.GetoutAfterPeriod = 0
                            IDI.Tag = .ID
                            Core_Base.MyParams.ClientServices.Add(IDI)
                            ckAdded = True
                        End If
                    End With
                Next
                ' Services are flagged for resending only when this call added at least one and
                ' SVCc exists.
                If ckAdded = True Then
                    If Not IsNothing(SVCc) Then Core_Base.NeedToResend_Services = True
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True}, False)
        End Try
    End Sub
#End Region

#Region "USERSIDE"
    ''' <summary>
    ''' Applies the USERSIDE settings from MyCommand(1) to MyCommand(12), starts the background
    ''' UserSide_BG thread when needed, and pushes users and tariffs when the feature is on.
    ''' </summary>
    Friend Sub Service_SET_USERSIDE_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub

            Try
                Dim sb As New StringBuilder
                With MyParams
                    .UserSideAddress = MyCommand(2).ToLower.Replace("api.php", "").TrimEnd("/")
                    .UserSideKey = MyCommand(3)
                    .UserSideBillingID = MyCommand(4)
                    .UseUserSideLogs = MyCommand(5)
                    .UseUserSideTariffs = MyCommand(6)
                    .NewUserSide = MyCommand(7)
                    .UseUserSideIPFilter = MyCommand(8)
                    .UserSide_AllowedIP.Clear()
                    ' Outer ";" are trimmed first so that the ends produce no empty items.
                    ' RemoveAll then drops every empty item that remains.
                    .UserSide_AllowedIP.AddRange(Split(MyCommand(9).Trim(";"), ";"))
                    .UserSide_AllowedIP.RemoveAll(Function(ip) ip = "")
                    .UserSideCashier = MyCommand(10)
                    .TalraRen_IP = MyCommand(11)
                    ' This check runs before UseUserSide is overwritten further down, so the
                    ' balance-check time is reset only when the flag goes from off to on.
                    If .UseUserSide <> MyCommand(1) And MyCommand(1) = True Then MyParams.LastCheckBalanceInUserSide = Now
                    .UsersideAddresses.Clear()
                    ' Only numeric items are kept; a value that passes IsNumeric but exceeds the
                    ' Short range makes CShort throw, which lands in the inner Catch and leaves
                    ' the fields assigned so far in place.
                    For Each ccv As String In MyCommand(12).Split(";")
                        If IsNumeric(ccv) Then
                            .UsersideAddresses.Add(CShort(ccv))
                        End If
                    Next
                    ' Exactly eight values are required; "1;2;3" gives three, so the fixed default
                    ' list is used instead.
                    If .UsersideAddresses.Count <> 8 Then
                        .UsersideAddresses = New List(Of Short) From {2, 0, 3, 1, 4, 2, 5, 3}
                    End If
                    ' An existing thread that is neither Running nor WaitSleepJoin, for example
                    ' one that has stopped, is replaced by jumping to CC to start a fresh one,
                    ' whatever NewUserSide is.
                    If Not IsNothing(UserSide_Thread) Then
                        If UserSide_Thread.ThreadState <> System.Threading.ThreadState.Running And UserSide_Thread.ThreadState <> System.Threading.ThreadState.WaitSleepJoin Then
                            GoTo CC
                        End If
                    End If
                    ' VB's And evaluates all operands; together with the Else branch, a new thread
                    ' starts whenever none exists and NewUserSide is False, and the flag
                    ' comparison only decides which branch reaches CC.
                    If .UseUserSide <> MyCommand(1) And MyCommand(1) = True And IsNothing(UserSide_Thread) = True And .NewUserSide = False Then
CC:
                        Dim UserSide_BG As New UserSide_BG
                        UserSide_Thread = New Thread(AddressOf UserSide_BG.Go)
                        UserSide_Thread.Start()
                        WriteWEBConfig()
                    Else
                        If IsNothing(UserSide_Thread) = True And .NewUserSide = False Then GoTo CC
                    End If
                    ' UseUserSide is stored only after the checks above, which compare its old
                    ' value with MyCommand(1).
                    .UseUserSide = MyCommand(1)
                    If .UseUserSide = True Then
                        ' When enabled, every user in UsersArray and every tariff in
                        ' MyParams.Tarifs is passed to the update routines, walking the indexes
                        ' from last to first.
                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                            UpdateUserInUserSide(UsersArray(i), False)
                        Next
                        For i As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                            UpdateUserSideTariff(MyParams.Tarifs(i))
                        Next
                    End If
                    ' The web config is written on every call, as well as right after a thread
                    ' start.
                    WriteWEBConfig()
                End With
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub
    ''' <summary>
    ''' Sends the USERSIDE settings in the field order that Service_SET_USERSIDE_PARAMS reads, with
    ''' the enable flag first.
    ''' </summary>
    Friend Sub Service_GET_USERSIDE_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub

            Dim sb As New StringBuilder
            With MyParams
                ' The allowed IPs are joined with ";", the same separator the SET handler splits
                ' on, and a Nothing result is sent as an empty string.
                Dim INlist As String = Join(.UserSide_AllowedIP.ToArray, ";")
                If IsNothing(INlist) Then INlist = ""
                Dim ynt As String = ""
                ' The address codes are sent as "v;" each, so the default list gives
                ' "2;0;3;1;4;2;5;3;", which the SET side splits back into numeric items.
                For Each xrr As Short In .UsersideAddresses
                    ynt &= xrr & ";"
                Next
                AddArgsToString(sb, {Int(.UseUserSide), .UserSideAddress, .UserSideKey, .UserSideBillingID, Int(.UseUserSideLogs), Int(.UseUserSideTariffs), Int(.NewUserSide), Int(.UseUserSideIPFilter), INlist, .UserSideCashier, .TalraRen_IP, ynt})
                SBG.Send(ConnectedTerminal, "SET_USERSIDE_PARAMS", {sb.ToString}, False)
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True}, False)
        End Try


    End Sub
#End Region

#Region "Cards Designer"
    ''' <summary>
    ''' Stores the card designer settings and unpacks the Base64 zip from MyCommand(5) into the
    ''' configuration folder.
    ''' </summary>
    Friend Sub Service_SET_CARDS_DESIGNER_INFO(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)

        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub
            Try
                With MyParams
                    .CardsDesignerInfo = MyCommand(1)
                    ' The array is sized to the string length and filled one character at a time,
                    ' so "abc" gives three elements; an empty string gives an empty array.
                    ReDim .CharsToLogin2(MyCommand(2).Length - 1)
                    For xi As Integer = 0 To Core_Base.MyParams.CharsToLogin2.Length - 1
                        .CharsToLogin2(xi) = MyCommand(2)(xi)
                    Next
                    ' Width and height are converted implicitly from text, and a non-numeric value
                    ' throws into the Catch that answers WAITER_BAD.
                    .CardsConfig.CardWidth = MyCommand(3)
                    .CardsConfig.CardHeight = MyCommand(4)

                    ' Errors in the unpack step are logged and answered with WAITER_BAD here, while
                    ' the settings assigned above stay in place.
                    Try
                        Dim output As New MemoryStream(BASE64ToByteArray(MyCommand(5)))
                        output.Flush()
                        output.Position = 0
                        Dim output2 As New MemoryStream()
                        output.Flush()
                        output.Position = 0
                        Dim ns As String = Core_Base.PreparePath(ConfPath & "\")
                        ' Temporary files in the configuration folder are cleared before the new
                        ' archive is unpacked.
                        Core_Base.KillTMPinPath(ns)

                        Try
                            ' The old CardImg.dat is deleted first, so an archive without that
                            ' entry leaves no image behind; a failed delete is ignored.
                            If System.IO.File.Exists(Core_Base.PreparePath(ns & "\CardImg.dat")) Then
                                System.IO.File.Delete(Core_Base.PreparePath(ns & "\CardImg.dat"))
                            End If
                        Catch ex As Exception
                        End Try

                        ' The base path ends in a separator so the prefix test below cannot match
                        ' a sibling folder whose name merely starts the same way.
                        Dim baseFull As String = Path.GetFullPath(ns).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
                        Using zip = Ionic.Zip.ZipFile.Read(output)
                            For Each entry As Ionic.Zip.ZipEntry In zip
                                Try
                                    Dim targetFull As String = Path.GetFullPath(Path.Combine(ns, entry.FileName))
                                    ' Entries whose resolved path falls outside the configuration
                                    ' folder, such as "..\x.dat", are skipped without being
                                    ' extracted.
                                    If Not targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then Continue For
                                    entry.Extract(ns, ExtractExistingFileAction.OverwriteSilently)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Next
                        End Using

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
                    End Try
                End With
            Catch ex As Exception
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub

    ''' <summary>
    ''' Packs CardImg.dat, if present, into an uncompressed zip and returns it as Base64 together
    ''' with the designer settings in one WAITER reply.
    ''' </summary>
    Friend Sub Service_GET_CARDS_DESIGNER_INFO(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub
            Try

                With MyParams
                    Dim bt As New MemoryStream
                    Dim zip As New Ionic.Zip.ZipFile()
                    zip.UseUnicodeAsNecessary = True
                    zip.CompressionLevel = Ionic.Zlib.CompressionLevel.None
                    ' Without the file, an empty archive is still sent, so the reply always has
                    ' six arguments.
                    If System.IO.File.Exists(Core_Base.PreparePath(ConfPath & "\CardImg.dat")) Then
                        Dim inns As New MemoryStream(File.ReadAllBytes(Core_Base.PreparePath(ConfPath & "\CardImg.dat")))
                        zip.AddEntry("CardImg.dat", inns)
                    End If
                    zip.Save(bt)
                    bt.Flush()
                    zip = Nothing
                    Dim sss As String = Core_Base.GenerateBASE64_2byte(bt.ToArray)
                    ' The arguments follow the order of MyCommand(1) to MyCommand(5) in
                    ' Service_SET_CARDS_DESIGNER_INFO, and the login characters are joined back
                    ' into one string.
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), .CardsDesignerInfo, Join(.CharsToLogin2, ""), .CardsConfig.CardWidth, .CardsConfig.CardHeight, sss}, False)
                    bt.Close()
                    bt = Nothing
                End With

            Catch ex As Exception
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub
#End Region

#Region "News"
    ''' <summary>
    ''' Only writes NewsRemove action-log entries; the arguments come in pairs starting at index 1,
    ''' with a numeric id followed by its text.
    ''' </summary>
    Friend Sub Service_REMOVE_NEWS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub

            ' With {cmd, "5", "Title", "x", "y"} the pair 5/Title is logged and the pair starting
            ' with "x" is skipped because it is not numeric.
            For i As Integer = 1 To MyCommand.Length - 1 Step 2
                If IsNumeric(MyCommand(i)) Then
                    WriteActionLog(InitiatorAction.NewsRemove, InitiatorType.Cashier, CIND.GUID, MyCommand(i), 0, MyCommand(i + 1), "", "")
                End If
            Next
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same pair format as Service_REMOVE_NEWS, logged as NewsEdit.
    ''' </summary>
    Friend Sub Service_EDIT_NEWS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub

            For i As Integer = 1 To MyCommand.Length - 1 Step 2
                If IsNumeric(MyCommand(i)) Then
                    WriteActionLog(InitiatorAction.NewsEdit, InitiatorType.Cashier, CIND.GUID, MyCommand(i), 0, MyCommand(i + 1), "", "")
                End If
            Next
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same pair format as Service_REMOVE_NEWS, logged as NewsCreate.
    ''' </summary>
    Friend Sub Service_ADD_NEWS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            For i As Integer = 1 To MyCommand.Length - 1 Step 2
                If IsNumeric(MyCommand(i)) Then
                    WriteActionLog(InitiatorAction.NewsCreate, InitiatorType.Cashier, CIND.GUID, MyCommand(i), 0, MyCommand(i + 1), "", "")
                End If
            Next

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Cards"
    ''' <summary>
    ''' Writes a CardSetSelingpoint log entry for each group of three arguments starting at index 1.
    ''' </summary>
    Friend Sub Service_UPDATED_CARDS_SELLING_POINT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            For i As Integer = 1 To MyCommand.Length - 1 Step 3
                ' Triples whose first item is empty are skipped; the second item goes to the log's
                ' id position and the first and third to its text fields.
                If MyCommand(i).Length > 0 Then
                    WriteActionLog(InitiatorAction.CardSetSelingpoint, InitiatorType.Cashier, CIND.GUID, MyCommand(i + 1), 0, MyCommand(i), MyCommand(i + 2), "")
                End If
            Next

        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one CardRemove log entry for each non-empty argument after the command name.
    ''' </summary>
    Friend Sub Service_REMOVED_CARDS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If IsNothing(CIND) Then Exit Sub
            For i As Integer = 1 To MyCommand.Length - 1
                If MyCommand(i).Length > 0 Then
                    WriteActionLog(InitiatorAction.CardRemove, InitiatorType.Cashier, CIND.GUID, 0, 0, MyCommand(i), "", "")
                End If
            Next
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

End Module
End Namespace
