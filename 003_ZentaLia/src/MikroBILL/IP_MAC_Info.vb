Namespace ZentaLia
Partial Class Settings
    Partial Friend Class IP_MAC_Info

        ''' <summary>
        ''' Wraps this entry in a DelayedAction2 with DelayedActionID.DHCPrecordID and
        ''' ActionType.Change, passing Priority through, and queues it for MT_Obj. The record is
        ''' only enqueued here, not read or written. A failure in construction or in
        ''' AddToActionStack is logged and swallowed, so the caller cannot tell whether anything was
        ''' queued.
        ''' </summary>
        Friend Sub CheckDHCPrecordID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False)
            Try
                'add
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Change, Priority, "")

                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Same queuing pattern with DelayedActionID.UserManager. It is Private, so only
        ''' RefreshAddressLists and RefreshCrendentials reach it from here.
        ''' </summary>
        Private Sub CheckUserManagerID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False)
            Try
                'add
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Change, Priority, "")

                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern with DelayedActionID.AllUsrAdrListID, plus an optional Tag copied onto the
        ''' action.
        ''' </summary>
        Private Sub CheckAllUsersAdrListID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                'add
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                ' Tag is assigned after construction, so it replaces whatever the constructor's
                ' last argument set. With the default, the queued action carries an empty Tag,
                ' which is what every caller shown here produces.
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues DelayedActionID.OnUsrAdrListID with the caller's Tag. It is Friend, so other code
        ''' can queue it on its own, outside a full refresh.
        ''' </summary>
        Friend Sub CheckOnUsersAdrListID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub


        ''' <summary>
        ''' Queues DelayedActionID.WhiteUsrAdrListID with the caller's Tag.
        ''' </summary>
        Friend Sub CheckWhiteUsersAdrListID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues DelayedActionID.OffUsrAdrListID with the caller's Tag.
        ''' </summary>
        Friend Sub CheckOffUsersAdrListID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues DelayedActionID.TariffOnAdrListID with the caller's Tag.
        ''' </summary>
        Friend Sub CheckOnTariffAdrListID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues DelayedActionID.TariffOffAdrListID with the caller's Tag.
        ''' </summary>
        Friend Sub CheckOffTariffAdrListID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues DelayedActionID.GroupAdrListID. Unlike most address-list checks it takes no Tag,
        ''' so the action keeps whatever Tag the constructor gave it.
        ''' </summary>
        Private Sub CheckGroupUsersAdrListIDs(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False)
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues DelayedActionID.CreditAdrListID with the caller's Tag.
        ''' </summary>
        Private Sub CheckCreditUsersTariffAdrListIDs(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues DelayedActionID.DelayedPayAdrListID with the caller's Tag.
        ''' </summary>
        Private Sub CheckDelayedPayAdrListIDs(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' The action queued is DelayedActionID.BalanceAdrListID, and no Tag is set. Go by that ID
        ''' rather than the method name when tracing what runs.
        ''' </summary>
        Friend Sub CheckLanBallanceLimIndexAndID(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False)
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues DelayedActionID.TurboAdrListID with the caller's Tag.
        ''' </summary>
        Private Sub CheckTurboUsersAdrListIDs(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False, Optional Tag As String = "")
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                DAC.Tag = Tag
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub


        ''' <summary>
        ''' Queues DelayedActionID.SpdLimID, without a Tag.
        ''' </summary>
        Private Sub CheckSpdIDs(MT_Obj As MikroTikObjects, Optional Priority As Boolean = False)
            Try
                Dim DAC As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DAC, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' FullRead bypasses every connection filter. NoDropPPP suppresses the PPP-active check.
        ''' OnlyIfPPPipfromProfile limits the run to connections whose pooled PPP profiles include
        ''' this entry's billing profile, and it also skips the PPP-user check. Priority is
        ''' forwarded to nearly every Check* call.
        ''' </summary>
        Friend Sub RefreshAddressLists(Optional NoDropPPP As Boolean = False, Optional FullRead As Boolean = False, Optional OnlyIfPPPipfromProfile As Boolean = False, Optional Priority As Boolean = False)
            Try
                Dim MyRange As Integer = 0
                If IsCorrectIP Then
                    If IP.Length > 6 Then
                        Dim StartAddress As String = Mid(IP, 1, InStrRev(IP, ".")) & "0"

                        MyRange = ConvertIPtoINT(StartAddress)
                    End If
                End If
                Dim LogStr As String
                Dim Tmr As Date = Now()
                ' Walks the list from the last index down to 0. The bounds are fixed when the loop
                ' starts, and an empty list runs no iterations.
                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(i)
                    ' When FullRead is True the empty branch applies no filter at all. Every
                    ' MT_Obj is then processed, even one whose MyConnection is Nothing.
                    If FullRead Then
                    Else
                        Dim Connection As Connection = MT_Obj.MyConnection
                        If IsNothing(Connection) Then
                            Continue For
                        End If
                        ' VB's Or evaluates both LinkedToTik3 and LinkedToTik4 before testing. An
                        ' entry passes if either returns True for this connection.
                        If Not (Parent.Billing.LinkedToTik3(Connection, False) Or Parent.Billing.LinkedToTik4(Connection, False)) Then
                            Continue For
                        End If
                        If OnlyIfPPPipfromProfile Then
                            ' IndexOf returns -1 when Parent.Billing.PPPprofile is absent from
                            ' PPPprofilesWithPool, which makes the entry skipped. Example: list
                            ' {"p1","p2"} with profile "p3" gives -1, so the entry is skipped;
                            ' profile "p2" gives 1, so it is processed.
                            If Connection.PPPprofilesWithPool.IndexOf(Parent.Billing.PPPprofile) < 0 Then
                                Continue For
                            End If
                        End If
                    End If

                    ' Every call below only enqueues an action, and they are issued in this fixed
                    ' order for each MT_Obj. Reordering them changes the order in which they reach
                    ' AddToActionStack.
                    CheckServicesAddrLists(MT_Obj, Priority)
                    CheckACL(MT_Obj, Priority)
                    ' NoDropPPP=True leaves out only the PPP-active action; the other checks are
                    ' still queued.
                    If Not NoDropPPP Then
                        CheckPPPActiveID(MT_Obj, Priority)
                    End If
                    ' The same flag that filters connections above also drops the PPP-user action.
                    ' A profile-limited refresh therefore never queues PPP user changes.
                    If OnlyIfPPPipfromProfile = False Then
                        CheckPPPUserID(MT_Obj, Priority)
                    End If
                    CheckARPrecordID(MT_Obj, Priority)
                    CheckInterfaceRecordID(MT_Obj, Priority)
                    CheckDHCPrecordID(MT_Obj, Priority)
                    CheckHotSpotID(MT_Obj, Priority)
                    CheckUserManagerID(MT_Obj, Priority)
                    ' The address-list checks are called without a Tag, so each of these actions
                    ' carries an empty Tag.
                    CheckAllUsersAdrListID(MT_Obj, Priority)
                    CheckOnUsersAdrListID(MT_Obj, Priority)
                    CheckWhiteUsersAdrListID(MT_Obj, Priority)
                    CheckOffUsersAdrListID(MT_Obj, Priority)
                    CheckOnTariffAdrListID(MT_Obj, Priority)
                    CheckOffTariffAdrListID(MT_Obj, Priority)
                    CheckGroupUsersAdrListIDs(MT_Obj, Priority)
                    CheckCreditUsersTariffAdrListIDs(MT_Obj, Priority)
                    CheckDelayedPayAdrListIDs(MT_Obj, Priority)
                    CheckLanBallanceLimIndexAndID(MT_Obj, Priority)
                    CheckTurboUsersAdrListIDs(MT_Obj, Priority)
                    CheckSpdIDs(MT_Obj, Priority)
                    ' CheckDropLans gets this entry and MT_Obj but not Priority, unlike the calls
                    ' above it.
                    CheckDropLans(Me, MT_Obj)
                Next
                Dim DTime As Single = (Now() - Tmr).TotalSeconds
                LogStr = ""
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Reloads only the credential-type records: PPP user, user manager, hotspot, ARP and DHCP.
        ''' It goes backwards over MTikObjects like RefreshAddressLists. It has no FullRead override
        ''' and no PPP-profile filter.
        ''' </summary>
        Friend Sub RefreshCrendentials(Optional Priority As Boolean = False)
            Try
                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(i)
                    Dim Conn As Connection = MT_Obj.MyConnection
                    ' Entries without a connection are skipped, so nothing is queued for them.
                    If Not IsNothing(Conn) Then
                        ' Only LinkedToTik3 is tested here, whereas RefreshAddressLists also
                        ' accepts LinkedToTik4 connections.
                        If Parent.Billing.LinkedToTik3(Conn, False) Then
                            CheckPPPUserID(MT_Obj, Priority)
                            CheckUserManagerID(MT_Obj, Priority)
                            ' The hotspot check is always queued with Priority False, whatever the
                            ' caller asked for.
                            CheckHotSpotID(MT_Obj, False)
                            CheckARPrecordID(MT_Obj, Priority)
                            CheckDHCPrecordID(MT_Obj, Priority)
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Scans DHCPrecordIDs from the end and returns the ID of the first non-Nothing item whose
        ''' TikName matches. If duplicates exist, the most recently appended one wins. Returns ""
        ''' when nothing matches or when an exception was logged. The Int16 counter means the start
        ''' value Count-1 must fit in Int16; a larger list throws, and the method returns "".
        ''' </summary>
        Friend Function GetDHCPrecordID(TikName As Long) As String
            Try

                For i As Int16 = DHCPrecordIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks = DHCPrecordIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Upsert keyed by TikName. An existing item gets its ID replaced, and its Index changes
        ''' only when RecordIndex is above -1. A new item is appended with the given RecordIndex, -1
        ''' by default. Example: Set("A",5,3) creates {A,5,3}; Set("B",5) then gives {B,5,3};
        ''' Set("C",5,0) gives {C,5,0}.
        ''' </summary>
        Friend Sub SetDHCPrecordID(ID As String, TikName As Long, Optional RecordIndex As Integer = -1)
            Try
                For i As Int16 = DHCPrecordIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks = DHCPrecordIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            ' The found item is changed in place, so anything already holding a
                            ' reference to it sees the new ID.
                            Itm.ID = ID
                            If RecordIndex > -1 Then
                                Itm.Index = RecordIndex
                            End If
                            ' Returns after the first match from the end, so older duplicates for
                            ' the same TikName stay untouched.
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks(ID, TikName, RecordIndex)

                If Not IsNothing(NewIDAndTik) Then
                    DHCPrecordIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Same lookup as GetDHCPrecordID, but over ARPrecordIDs. It returns "" when nothing
        ''' matches or after a logged error.
        ''' </summary>
        Friend Function GetARPrecordID(TikName As Long) As String
            Try

                For i As Int16 = ARPrecordIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks = ARPrecordIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Same upsert rules as SetDHCPrecordID, applied to ARPrecordIDs. A RecordIndex of -1
        ''' preserves the existing Index.
        ''' </summary>
        Friend Sub SetARPrecordID(ID As String, TikName As Long, Optional RecordIndex As Integer = -1)
            Try
                For i As Int16 = ARPrecordIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks = ARPrecordIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            If RecordIndex > -1 Then
                                Itm.Index = RecordIndex
                            End If
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks(ID, TikName, RecordIndex)

                If Not IsNothing(NewIDAndTik) Then
                    ARPrecordIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the Index of the newest ARPrecordIDs item for TikName. A result of -1 is
        ''' ambiguous: no item matched, an error was logged, or the item was stored without a
        ''' RecordIndex, because the constructor receives -1 then.
        ''' </summary>
        Friend Function GetARPrecordIndex(TikName As Long) As Integer
            Try

                For i As Int16 = ARPrecordIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks = ARPrecordIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.Index
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return -1
        End Function

        ''' <summary>
        ''' Lookup over TarifOffUsersAdrListIDs, which holds IDsAndTiks4 items that carry no index.
        ''' Returns "" when nothing matches.
        ''' </summary>
        Friend Function GetTarifOffUsersAdrListID(TikName As Long) As String
            Try

                For i As Int16 = TarifOffUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = TarifOffUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Upsert keyed by TikName for TarifOffUsersAdrListIDs. It only ever replaces ID, because
        ''' IDsAndTiks4 is built from ID and TikName alone.
        ''' </summary>
        Friend Sub SetTarifOffUsersAdrListID(ID As String, TikName As Long)
            Try
                For i As Int16 = TarifOffUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = TarifOffUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks4(ID, TikName)

                If Not IsNothing(NewIDAndTik) Then
                    TarifOffUsersAdrListIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Upsert for TarifUsersAdrListIDs with the same newest-match-first rule as the other
        ''' setters.
        ''' </summary>
        Friend Sub SetTarifUsersAdrListID(ID As String, TikName As Long)
            Try
                For i As Int16 = TarifUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = TarifUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks4(ID, TikName)

                If Not IsNothing(NewIDAndTik) Then
                    TarifUsersAdrListIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the newest matching ID from TarifUsersAdrListIDs, or "".
        ''' </summary>
        Friend Function GetTarifUsersAdrListID(TikName As Long) As String
            Try

                For i As Int16 = TarifUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = TarifUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the newest matching ID from TurboUsersAdrListIDs, or "" when absent or after a
        ''' logged error.
        ''' </summary>
        Friend Function GetTurboUsersAdrListID(TikName As Long) As String
            Try

                For i As Int16 = TurboUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = TurboUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Upsert for TurboUsersAdrListIDs. A TikName seen for the first time adds exactly one new
        ''' item.
        ''' </summary>
        Friend Sub SetTurboUsersAdrListID(ID As String, TikName As Long)
            Try
                For i As Int16 = TurboUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = TurboUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks4(ID, TikName)

                If Not IsNothing(NewIDAndTik) Then
                    TurboUsersAdrListIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Upsert for LanBallanceLimIndexAndID. Despite the list name, it stores only an ID per
        ''' TikName.
        ''' </summary>
        Friend Sub SetLanBallanceID(ID As String, TikName As Long)
            Try
                For i As Int16 = LanBallanceLimIndexAndID.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = LanBallanceLimIndexAndID(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks4(ID, TikName)

                If Not IsNothing(NewIDAndTik) Then
                    LanBallanceLimIndexAndID.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the newest matching ID from LanBallanceLimIndexAndID, or "".
        ''' </summary>
        Friend Function GetLanBallanceID(TikName As Long) As String
            Try

                For i As Int16 = LanBallanceLimIndexAndID.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = LanBallanceLimIndexAndID(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the newest matching ID from DelayedPayAdrListIDs, or "".
        ''' </summary>
        Friend Function GetDelayedPayAdrListID(TikName As Long) As String
            Try

                For i As Int16 = DelayedPayAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = DelayedPayAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Upsert for DelayedPayAdrListIDs. It replaces the ID of the newest item with this
        ''' TikName, otherwise it appends one.
        ''' </summary>
        Friend Sub SetDelayedPayAdrListID(ID As String, TikName As Long)
            Try
                For i As Int16 = DelayedPayAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = DelayedPayAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks4(ID, TikName)

                If Not IsNothing(NewIDAndTik) Then
                    DelayedPayAdrListIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the newest matching ID from CreditUsersTariffAdrListIDs, or "".
        ''' </summary>
        Friend Function GetCreditUsersTariffAdrListID(TikName As Long) As String
            Try

                For i As Int16 = CreditUsersTariffAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = CreditUsersTariffAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Upsert for CreditUsersTariffAdrListIDs, following the same match-then-append rule as the
        ''' other setters.
        ''' </summary>
        Friend Sub SetCreditUsersTariffAdrListID(ID As String, TikName As Long)
            Try
                For i As Int16 = CreditUsersTariffAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = CreditUsersTariffAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Itm.ID = ID
                            Return
                        End If
                    End If
                Next
                Dim NewIDAndTik As New IDsAndTiks4(ID, TikName)

                If Not IsNothing(NewIDAndTik) Then
                    CreditUsersTariffAdrListIDs.Add(NewIDAndTik)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the newest matching ID from GroupUsersAdrListIDs. It returns "" when nothing
        ''' matches or after a logged error.
        ''' </summary>
        Friend Function GetGroupUsersAdrListID(TikName As Long) As String
            Try

                For i As Int16 = GroupUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim Itm As IDsAndTiks4 = GroupUsersAdrListIDs(i)
                    If Not IsNothing(Itm) Then
                        If Itm.TikName = TikName Then
                            Return Itm.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

    End Class
End Class
End Namespace
