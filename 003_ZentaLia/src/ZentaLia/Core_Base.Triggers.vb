Imports System.IO
Imports System.Text
Imports System.Xml

Partial Module Core

#Region "Triggers"
    ''' <summary>
    ''' The GUID a trigger's LinkedObjects holds when it is linked to every client.
    ''' </summary>
    Friend Const TRIGGER_ALL_OBJECTS As Long = 12211221122112

    ''' <summary>
    ''' Starts every enabled trigger of type TrigType that is linked to the client's tariff or
    ''' group (or to all clients). Param goes to the queued item (TriggerStackInfo.Others).
    ''' RunNow runs the trigger's script on this thread before returning (a trigger that must see
    ''' the client as he is now); otherwise the script is queued for the scripts monitor.
    ''' </summary>
    Friend Sub StartTrigger(Usr As User, TrigType As TriggerTypeInfo, Param As String, RunNow As Boolean, Optional FromRemoveUser As Boolean = False)
        Try
            If IsNothing(MyParams) OrElse IsNothing(MyParams.Triggers) Then Exit Sub
            For i As Integer = MyParams.Triggers.Count - 1 To 0 Step -1
                Dim trig As Settings.TriggerInfo = MyParams.Triggers(i)
                If IsNothing(trig) OrElse Not trig.Enabled OrElse trig.TriggerType <> TrigType Then Continue For
                If Not TriggerLinkedTo(trig, Usr) Then Continue For
                RunTrigger(trig, Usr, Settings.ScritStackObjectType.Other, 0, Param, RunNow, FromRemoveUser)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the enabled triggers of type TrigType linked to the object ObjGUID (a tariff, a
    ''' service, a money account) or to all objects; they run without a client.
    ''' </summary>
    Private Sub StartObjectTrigger(TrigType As TriggerTypeInfo, ObjType As Settings.ScritStackObjectType, ObjGUID As Long)
        Try
            If IsNothing(MyParams) OrElse IsNothing(MyParams.Triggers) Then Exit Sub
            For i As Integer = MyParams.Triggers.Count - 1 To 0 Step -1
                Dim trig As Settings.TriggerInfo = MyParams.Triggers(i)
                If IsNothing(trig) OrElse Not trig.Enabled OrElse trig.TriggerType <> TrigType Then Continue For
                If trig.LinkedObjects.IndexOf(TRIGGER_ALL_OBJECTS) < 0 And trig.LinkedObjects.IndexOf(ObjGUID) < 0 Then Continue For
                RunTrigger(trig, Nothing, ObjType, ObjGUID, "", False)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A trigger is linked to a client through his tariff, his group, or the all-clients GUID.
    ''' </summary>
    Private Function TriggerLinkedTo(trig As Settings.TriggerInfo, Usr As User) As Boolean
        If trig.LinkedObjects.IndexOf(TRIGGER_ALL_OBJECTS) > -1 Then Return True
        If IsNothing(Usr) Then Return False
        If Not IsNothing(Usr.Billing.Tarif) AndAlso trig.LinkedObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1 Then Return True
        If Not IsNothing(Usr.Billing.Group) AndAlso trig.LinkedObjects.IndexOf(Usr.Billing.Group.GUID) > -1 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Runs one trigger: its script (UseScript) with the client's login in CLIENTEXT, or else its
    ''' telnet commands, one a line, queued on its telnet connection. The run is counted. The
    ''' script is queued for the scripts monitor, except with RunNow (run on this thread before
    ''' returning) and FromRemoveUser (a thread of its own whose script finds the client among the
    ''' removed ones).
    ''' </summary>
    Friend Sub RunTrigger(trig As Settings.TriggerInfo, Usr As User, ObjType As Settings.ScritStackObjectType, ObjGUID As Long, Param As Object, RunNow As Boolean, Optional FromRemoveUser As Boolean = False)
        Try
            trig.RunsCount += 1
            If trig.UseScript Then
                Dim SI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(trig.ScriptGUID)
                If IsNothing(SI) Then Exit Sub
                If RunNow Or FromRemoveUser Then
                    SI.LastRun = Now
                    SI.RunsCount += 1
                    Dim SE As New ScriptEngine(SI.Text.Replace(vbLf, ";"), CStr(SI.GUID))
                    SE.FromRemoveUserTrigger = FromRemoveUser
                    If Not IsNothing(Usr) Then
                        SE.Variables.Add(New VariablesInfo("CLIENTEXT", Usr.Autorize.Login))
                        SE.NoScanVariables = True
                    End If
                    If RunNow Then
                        SE.GO_Sub()
                    Else
                        Dim th As New Threading.Thread(AddressOf SE.GO_Sub)
                        th.Name = "Script_" & SI.GUID
                        th.Start()
                    End If
                Else
                    RunScript(SI, Usr, ObjType, ObjGUID)
                End If
            Else
                Dim T As Integer = FindIndexCore.FindTelnetIndexFromGUID(trig.TelnetGUID)
                If T < 0 Then Exit Sub
                Dim TelnetBG = MyParams.MyTelnetConnections(T).TelnetBG
                SyncLock TelnetBG.ActionStack
                    For Each Line As String In Split(trig.TelnetCommands.Replace(vbCr, ""), vbLf)
                        If Line.Trim.Length > 0 Then TelnetBG.ActionStack.Add(Line.Trim)
                    Next
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the triggers queued on MyParams.TriggerStack (balance triggers of the clients) and
    ''' takes them off the stack. Items that name no trigger are left for their own reader.
    ''' </summary>
    Friend Sub ProcessTriggersStack()
        Try
            If IsNothing(MyParams) OrElse IsNothing(MyParams.TriggerStack) Then Exit Sub
            Dim Queued As New List(Of Settings.TriggerStackInfo)
            SyncLock MyParams.TriggerStack
                For i As Integer = MyParams.TriggerStack.Count - 1 To 0 Step -1
                    Dim Item = MyParams.TriggerStack(i)
                    If IsNothing(Item) Then
                        MyParams.TriggerStack.RemoveAt(i)
                    ElseIf Not IsNothing(FindTriggerFromGUID(Item.TriggerGUID)) Then
                        Queued.Insert(0, Item)
                        MyParams.TriggerStack.RemoveAt(i)
                    End If
                Next
            End SyncLock
            For Each Item In Queued
                RunTrigger(FindTriggerFromGUID(Item.TriggerGUID), Item.Usr, Item.ObjType, Item.ObjGUID, Item.Others, False)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Function FindTriggerFromGUID(GUID As Long) As Settings.TriggerInfo
        For i As Integer = MyParams.Triggers.Count - 1 To 0 Step -1
            If Not IsNothing(MyParams.Triggers(i)) AndAlso MyParams.Triggers(i).GUID = GUID Then Return MyParams.Triggers(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs before a client's IP, MAC or tariff changes, while he still has the old ones, so the
    ''' trigger's script sees (and can clear) what is about to change.
    ''' </summary>
    Friend Sub preClientEditedNetIdent_Trigger(Usr As User)
        If IsNothing(Usr) Then Exit Sub
        StartTrigger(Usr, TriggerTypeInfo.NetIdentEdited, "", True)
    End Sub

    Friend Sub ClientEdited_Trigger(Usr As User, RunNow As Boolean)
        If IsNothing(Usr) Then Exit Sub
        StartTrigger(Usr, TriggerTypeInfo.ClientEdited, "", RunNow)
    End Sub

    ''' <summary>
    ''' The script runs on a thread of its own and looks the client up among the removed ones
    ''' (ScriptEngine.FromRemoveUserTrigger).
    ''' </summary>
    Friend Sub ClientRemoved_Trigger(Usr As User)
        If IsNothing(Usr) Then Exit Sub
        StartTrigger(Usr, TriggerTypeInfo.ClientRemoved, "", False, True)
    End Sub

    Friend Sub Trigger_TariffEdited(Tarif As Settings.TarifInfo)
        If IsNothing(Tarif) Then Exit Sub
        StartObjectTrigger(TriggerTypeInfo.TariffEdited, Settings.ScritStackObjectType.Tarif, Tarif.GUID)
    End Sub

    Friend Sub Trigger_ServiceEdited(Service As Settings.CustomServiceInfo)
        If IsNothing(Service) Then Exit Sub
        StartObjectTrigger(TriggerTypeInfo.ServiceEdited, Settings.ScritStackObjectType.Service, Service.GUID)
    End Sub

    Friend Sub Trigger_MoneyAccReplanish(MoneyAcc As Settings.MoneyAccountInfo)
        If IsNothing(MoneyAcc) Then Exit Sub
        StartObjectTrigger(TriggerTypeInfo.MoneyAccReplanish, Settings.ScritStackObjectType.Other, MoneyAcc.GUID)
    End Sub
#End Region

#Region "Pushing changes to the consoles and the web"
    ''' <summary>
    ''' Sends the client's state record at once (NEW_USERS_LIST) to the logged-on consoles whose
    ''' cashier sees his tariff or group, or only to Terminal when one is given. Index is his
    ''' number in UsersArray (-1: looked up).
    ''' </summary>
    Friend Sub UpdateUserInREMOTE(Usr As User, Optional Terminal As Settings.ConnectedTerminalInfo = Nothing, Optional Index As Integer = -1)
        Try
            If IsNothing(Usr) Or IsNothing(SLC2) Then Exit Sub
            If Index < 0 Then
                SyncLock UsersArray
                    Index = UsersArray.IndexOf(Usr)
                End SyncLock
            End If
            If Index < 0 Then Exit Sub
            Dim State As String = SLC2.GetUsersStates(Usr, Index, True)
            If String.IsNullOrEmpty(State) Then Exit Sub

            Dim Data As Byte()
            Using MS As New MemoryStream
                Dim XW As New XmlTextWriter(MS, New UTF8Encoding(False))
                XW.WriteStartDocument()
                XW.WriteStartElement("UserStateItems")
                XW.WriteStartElement("UserStateItem")
                XW.WriteAttributeString("UserStateItem", State)
                XW.WriteEndElement()
                XW.WriteEndElement()
                XW.WriteEndDocument()
                XW.Flush()
                Data = MS.ToArray
            End Using
            Dim Packed As String = Waiter_BG.PackList(Data, "UserStates.xml")

            Dim Terminals As New List(Of Settings.ConnectedTerminalInfo)
            If IsNothing(Terminal) Then
                SyncLock ServiceBG_Core.ConnectedTerminals
                    Terminals.AddRange(ServiceBG_Core.ConnectedTerminals)
                End SyncLock
            Else
                Terminals.Add(Terminal)
            End If
            For Each T In Terminals
                If IsNothing(T) Then Continue For
                If Not (T.GoodLogin And T.FirstUsersSended) Then Continue For
                If T.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Continue For
                Dim CIND = T.ParentCashier
                If IsNothing(CIND) Then Continue For
                If Not Waiter_BG.IsVisible(Usr, CIND) Then Continue For
                If T.UsrStr.Length > Index Then T.UsrStr(Index) = State.GetHashCode
                Dim SBG As ServiceBG = If(SVCc, New ServiceBG)
                SBG.Send(T, "NEW_USERS_LIST" & Chr(1) & Packed, Nothing, False)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the client's rows of the web cabinet (users and the extra fields) through the SQL
    ''' queue, whether or not they changed since the last export.
    ''' </summary>
    Friend Sub UpdateUserInWEB(Usr As User)
        Try
            If IsNothing(Usr) Then Exit Sub
            If IsNothing(NW) Then NW = New NewWeb()
            Dim Queries As New List(Of String)
            NW.MakeUserString(Usr, Queries, True)
            NW.MakeUserString2(Usr, Queries, True)
            For Each Q As String In Queries
                AddToSQLStack(Q)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the money accounts (MONEY_ACCOUNTS_LIST) to every logged-on console after one of them
    ''' changed.
    ''' </summary>
    Friend Sub SendMoneyAccInfo(MoneyAcc As Settings.MoneyAccountInfo)
        Try
            If IsNothing(MoneyAcc) Or IsNothing(SVCc) Then Exit Sub
            Dim Terminals As New List(Of Settings.ConnectedTerminalInfo)
            SyncLock ServiceBG_Core.ConnectedTerminals
                Terminals.AddRange(ServiceBG_Core.ConnectedTerminals)
            End SyncLock
            For Each T In Terminals
                If IsNothing(T) Then Continue For
                If T.GoodLogin And T.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SVCc.SendMoneyAccounts(T)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Windows, routers, address lists, services"
    ''' <summary>
    ''' How many router threads (MT_ThreadController) the routers are spread over: one a processor.
    ''' </summary>
    Friend THREADS_CPU_COUNT As Integer = Environment.ProcessorCount

    ''' <summary>
    ''' The router thread that serves the fewest routers, or Nothing when there is none.
    ''' </summary>
    Friend Function GetMinLoadedMT_Thread() As MT_ControllerObject
        Dim Result As MT_ControllerObject = Nothing
        Try
            If IsNothing(MT_ThreadController) Then Return Nothing
            For Each TC As MT_ControllerObject In MT_ThreadController.ToArray
                If IsNothing(TC) OrElse IsNothing(TC.MT_Base_Obj) OrElse IsNothing(TC.MT_Base_Obj.MT_Objs) Then Continue For
                If IsNothing(Result) OrElse TC.MT_Base_Obj.MT_Objs.Count < Result.MT_Base_Obj.MT_Objs.Count Then Result = TC
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The characters an address field may hold (digits, dots and the "/" of a prefix).
    ''' </summary>
    Friend Const IPGoods As String = "0123456789./"

    ''' <summary>
    ''' The entries of an address list, one a line ("||" or a line break between them): an
    ''' address, a range "a-b", a network "a/n" or, for anything else, a host name (IsHost, its
    ''' addresses resolved later).
    ''' </summary>
    Friend Function GetAddressesRangeFromLanList(LanText As String) As List(Of IPRange)
        Dim Result As New List(Of IPRange)
        Try
            If IsNothing(LanText) Then Return Result
            For Each Entry As String In Split(LanText.Replace(vbCrLf, "||").Replace(vbLf, "||"), "||")
                Dim Line As String = Entry.Trim
                If Line.Length = 0 Then Continue For
                If Line.Contains("-") Then
                    Dim P As String() = Line.Split("-"c)
                    If P.Length = 2 AndAlso IsIPv4(P(0).Trim) AndAlso IsIPv4(P(1).Trim) Then
                        Result.Add(New IPRange(P(0).Trim, P(1).Trim, Line, False, 0))
                        Continue For
                    End If
                ElseIf Line.Contains("/") Then
                    Dim P As String() = Line.Split("/"c)
                    Dim Bits As Integer
                    If P.Length = 2 AndAlso IsIPv4(P(0).Trim) AndAlso Integer.TryParse(P(1).Trim, Bits) AndAlso Bits >= 0 AndAlso Bits <= 32 Then
                        Dim B As Byte() = Net.IPAddress.Parse(P(0).Trim).GetAddressBytes
                        Dim V As ULong = (CULng(B(0)) << 24) Or (CULng(B(1)) << 16) Or (CULng(B(2)) << 8) Or CULng(B(3))
                        Dim Size As ULong = CULng(1) << (32 - Bits)
                        Dim First As ULong = V - (V Mod Size)
                        Result.Add(New IPRange(ULongToIP(First), ULongToIP(First + Size - CULng(1)), Line, False, 0))
                        Continue For
                    End If
                ElseIf IsIPv4(Line) Then
                    Result.Add(New IPRange(Line, Line, Line, False, 0))
                    Continue For
                End If
                Result.Add(New IPRange("", "", Line, True, 0))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Result
    End Function

    Private Function IsIPv4(Text As String) As Boolean
        Dim Parts As String() = Text.Split("."c)
        If Parts.Length <> 4 Then Return False
        For Each Part In Parts
            Dim N As Integer
            If Not Integer.TryParse(Part, N) OrElse N < 0 OrElse N > 255 Then Return False
        Next
        Return True
    End Function

    Private Function ULongToIP(V As ULong) As String
        Return ((V >> 24) And 255UL) & "." & ((V >> 16) And 255UL) & "." & ((V >> 8) And 255UL) & "." & (V And 255UL)
    End Function

    ''' <summary>
    ''' Adds to NewList the services whose parent (RootService) is ParentGUID, each followed by its
    ''' own children, one RootLevel deeper; Count counts the services added. From the top
    ''' (ParentGUID 0) a service whose parent is missing counts as a top one, so none is lost.
    ''' </summary>
    Friend Sub ProcessRootServices(NewList As List(Of Settings.CustomServiceInfo), ParentGUID As Long, ByRef Count As Integer, Optional Level As Integer = 0)
        Try
            For Each SI As Settings.CustomServiceInfo In MyParams.ClientServices.ToArray
                If IsNothing(SI) OrElse NewList.Contains(SI) Then Continue For
                Dim IsChild As Boolean = SI.RootService = ParentGUID
                If ParentGUID = 0 AndAlso Not IsChild Then IsChild = IsNothing(MyParams.ClientServices.Find(Function(X) Not IsNothing(X) AndAlso X.GUID = SI.RootService)) OrElse SI.RootService = SI.GUID
                If Not IsChild Then Continue For
                SI.RootLevel = Level
                NewList.Add(SI)
                Count += 1
                ProcessRootServices(NewList, SI.GUID, Count, Level + 1)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the service processes of the billing (EldaTor_svc) that still run.
    ''' </summary>
    Friend Sub KillService()
        Try
            For Each P As Process In Process.GetProcessesByName("EldaTor_svc")
                Try
                    P.Kill()
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the Windows service "EldaTor" (sc create) that runs EldaTor_svc.exe of the
    ''' program's folder at system start. True when sc reports success.
    ''' </summary>
    Friend Function AddNewService() As Boolean
        Try
            Dim PI As New ProcessStartInfo("sc", "create EldaTor binPath= """ & GetProcessPath() & "EldaTor_svc.exe"" start= auto")
            PI.UseShellExecute = False
            PI.CreateNoWindow = True
            Using P As Process = Process.Start(PI)
                P.WaitForExit(30000)
                Return P.HasExited AndAlso P.ExitCode = 0
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The link time (UTC) written in the PE header of the file: the seconds since 1970 at offset
    ''' 8 of the header whose position stands at 60.
    ''' </summary>
    Friend Function RetrieveLinkerTimestampUTC(FilePath As String) As Date
        Try
            Dim B(2047) As Byte
            Using S As New FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                S.Read(B, 0, B.Length)
            End Using
            Dim HeaderOffset As Integer = BitConverter.ToInt32(B, 60)
            Dim Seconds As Integer = BitConverter.ToInt32(B, HeaderOffset + 8)
            Return New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(Seconds)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Date.MinValue
    End Function
#End Region

#Region "Console"
    ''' <summary>
    ''' The module an activation is started for (StartActivation, ActFRM0.Tag): 2 the TV module.
    ''' </summary>
    Friend Enum ActivateModules
        TV = 2
    End Enum

#End Region

End Module
