' Reconciles a router's firewall address list, and for ad lists its static DNS entries, with a
' newline-separated list of addresses passed in Params. EDIT_LAN_LIST builds RouterOS API command
' words with ReturnWithLen, compares hashes of the wanted addresses with hashes of the entries
' already read into AddressLists, and queues add, set and remove commands. Add commands go
' straight into Back_MT_Controller.Parent.DelayedActions under its lock. All other commands gather
' in StbList and are handed to ProcessDelayed once at the end. Routers whose version number is
' below 636 are handled by old_EDIT_LAN_LIST instead.
Imports MikroBILL.Settings
Imports Newtonsoft.Json
Imports MySqlConnector
Imports System.Collections.Concurrent
Imports System.Text
Imports Renci.SshNet
Imports System.Data.Common
Imports System.Net
Imports System.Net.Sockets
Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Params(0) is the target list name, Params(1) the list name the existing entries carry,
    ''' Params(2) the address text and Params(3) the GUID of the configured LAN list; only three
    ''' elements are checked for, yet the version 636+ path reads Params(3).
    ''' </summary>
    Friend Sub EDIT_LAN_LIST(Params() As String, ByVal AddressLists As List(Of MTRI), ByVal MyConnection As Settings.Connection, ByVal MT_Obj As MikroTikObjects)
        Dim LanListIndex As Integer = -1
        Dim StbList As New List(Of StringBuilder)
        Try
            If Params.Length < 3 Then Return
            If Params(0) = "BadHosts" And Core_Base.MyParams.ImportBadHosts = False Then Return

#Region "Read LanList"

            Dim UseV6 As Boolean = True
            Dim IndexArray As New List(Of ULong)
            Dim IndexArray_RAW As New List(Of ULong)
            Dim JsonListV6 As New List(Of LAN_LIST_INFO_CLASS)
            If IsNothing(MT_Obj.MTik.Ver) = False Then
                ' A missing version object leaves UseV6 True, so unknown routers take the newer
                ' path.
                If MT_Obj.MTik.Ver.Ver_INT < 636 Then
                    UseV6 = False
                    WriteToLog($"[DBG Tik ver] {MT_Obj.MTik.Ver.Ver_INT} | {MT_Obj.MTik.Ver.VerSTR}", False)
                End If
            End If

            If UseV6 = False Then
                old_EDIT_LAN_LIST(Params, AddressLists, MyConnection)
                ' The old path still resolves the LAN list so that the DNS section below can run
                ' for ad lists.
                If Params.Length > 3 Then LanListIndex = FindIndexCore.FindLanIndexFromGUID(CLng(Params(3)))
                If Params(0) = "ADs_List" Then
                    ' Only spaces are removed here, and the stored LI keeps its case while the
                    ' hash is taken of the lower-cased text, so DNS names are matched
                    ' case-insensitively.
                    Dim L As String() = Params(2).Replace(" ", "").Split(vbLf)
                    For Each adr As String In L
                        Dim LInf As New LAN_LIST_INFO_CLASS
                        LInf.LI = adr
                        LInf.LI_Hash_Int = GetInt64HashCode(adr.ToLower)
                        IndexArray_RAW.Add(LInf.LI_Hash_Int)
                        JsonListV6.Add(LInf)
                    Next
                End If
            Else
                Dim SW As DateTime = Now

                Dim Temp_lan_list As New List(Of String)
                Dim LanComDone As New List(Of ULong)
                Dim hl As Integer = -1
                Temp_lan_list.AddRange(Params(2).Split(vbLf))
                ' Sorting puts equal raw lines next to each other, which lets the check against
                ' the last kept entry drop repeats without a search.
                Temp_lan_list.Sort()
                For Each Address As String In Temp_lan_list
                    ' Lines of two characters or fewer, such as empty lines or a stray carriage
                    ' return, are ignored.
                    If Address.Length > 2 Then
                        Address = Address.Trim.Trim("."c).Trim(","c).Trim
                        If Address.EndsWith("/32") Then Address = Address.Substring(0, Address.Length - 3)
                        If Params(0) = "ADs_List" Then Address = Address.ToLower
                        If JsonListV6.Count > 0 AndAlso JsonListV6(hl).LI = Address Then Continue For

                        Dim LInf As New LAN_LIST_INFO_CLASS
                        Dim int_Hash As ULong = GetInt64HashCode(Address)
                        LInf.LI = Address
                        LInf.LI_Hash_Int = int_Hash
                        ' Above 10240 lines the linear IndexOf over LanComDone is skipped, so only
                        ' adjacent repeats are removed and a hash seen earlier can be added again.
                        If Temp_lan_list.Count > 10240 Then
                            IndexArray_RAW.Add(LInf.LI_Hash_Int)
                            JsonListV6.Add(LInf)
                            hl += 1
                        Else
                            ' For smaller lists LanComDone also catches repeats that became equal
                            ' only after trimming but were not adjacent after sorting.
                            If LanComDone.IndexOf(LInf.LI_Hash_Int) < 0 Then
                                IndexArray_RAW.Add(LInf.LI_Hash_Int)
                                JsonListV6.Add(LInf)
                                LanComDone.Add(LInf.LI_Hash_Int)
                                hl += 1
                            End If
                        End If
                    End If
                Next

                SW = Now

#If DEBUG Then
                AnyThreadSyncClass.DebugInputSUB_A_Time = JsonListV6.Count
#End If

                ' additionally set to remove
                Dim RemoveList As New List(Of MTRI)
                ' An empty Params(1) means the entries already carry the target name; if both
                ' names are empty there is nothing to match, so the method returns.
                If String.IsNullOrEmpty(Params(1)) And String.IsNullOrEmpty(Params(0)) = False Then Params(1) = Params(0)
                If String.IsNullOrEmpty(Params(1)) Then Return
                ' Existing entries are picked by comparing this hash of the upper-cased name with
                ' ListUP_IntHash, so that field must be computed the same way for the match to
                ' work.
                Dim HashList_numbers As Integer = Params(1).ToUpper.GetHashCode
                ' When the names differ the call renames a list, and matching entries are later
                ' moved to Params(0) with a set command rather than re-added.
                Dim NeedToClear As Boolean = Params(0) <> Params(1)

                For i = AddressLists.Count - 1 To 0 Step -1
                    If AddressLists(i).ListUP_IntHash = HashList_numbers Then
                        RemoveList.Add(AddressLists(i))
                        IndexArray.Add(AddressLists(i).address_Hash_Int)
                    End If
                Next
                ' IndexArray is sorted before FindIn searches it over its whole index range.
                IndexArray.Sort()

                LanListIndex = FindIndexCore.FindLanIndexFromGUID(CLng(Params(3)))

                If LanListIndex > -1 Then
                    ' If the LAN list is linked neither to this connection's GUID nor to the ID
                    ' 12211221122112, the router should not hold it. Every entry of the old list
                    ' is removed unless the list is a bad-hosts or white-hosts list.
                    If Core_Base.MyParams.LansList(LanListIndex).LinkedToTik.IndexOf(MyConnection.GUID) < 0 And Core_Base.MyParams.LansList(LanListIndex).LinkedToTik.IndexOf(12211221122112L) < 0 Then
                        If Core_Base.MyParams.LansList(LanListIndex).IsBadHosts = True Or Core_Base.MyParams.LansList(LanListIndex).IsWhiteHosts = True Then GoTo GoOn1
                        For i = RemoveList.Count - 1 To 0 Step -1
                            Dim StrV6 As New StringBuilder
                            StrV6.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                            StrV6.Append($"{ReturnWithLen($"=numbers={RemoveList(i).ID}")}" & vbNullChar)
                            StbList.Add(StrV6)
                        Next
                        ' Return leaves the method before the ProcessDelayed call at its end, so
                        ' the removals are flushed here, and the DNS section is skipped.
                        ProcessDelayed(StbList)
                        Return
                    End If
                End If
GoOn1:

                Dim iDO As DateTime = Now
                Dim IndID As New List(Of String)
                Dim tim As New List(Of StringBuilder)
                Dim iinAdd As Integer = 0
                For i = 0 To JsonListV6.Count - 1
                    Try
                        ' An address whose hash is absent from the router's entries gets an add
                        ' command tagged with the MIKROBILL_LAN_LIST comment.
                        If FindIn(IndexArray, JsonListV6(i).LI_Hash_Int, 0, 0, IndexArray.Count - 1, 0) = False Then
                            Dim Str As New StringBuilder
                            Str.Append(ReturnWithLen($"/ip/firewall/address-list/add"))
                            Str.Append(ReturnWithLen($"=list={Params(0)}"))
                            Str.Append(ReturnWithLen($"=comment=MIKROBILL_LAN_LIST"))
                            Str.Append($"{ReturnWithLen($"=address={JsonListV6(i).LI}")}" & vbNullChar)
                            tim.Add(Str)
                            iinAdd += 1
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                ' The import setting is checked again here, and all adds are dropped while
                ' bad-host import is off.
                If Params(0) = "BadHosts" And Core_Base.MyParams.ImportBadHosts = False Then
                    tim.Clear()
                End If
                ' Adds bypass StbList and are queued directly on the shared DelayedActions list,
                ' so the lock is needed against other threads using it.
                SyncLock Back_MT_Controller.Parent.DelayedActions
                    Back_MT_Controller.Parent.DelayedActions.AddRange(tim)
                End SyncLock
                tim.Clear()
                tim = New List(Of StringBuilder)

#If DEBUG Then
                Dim mySw As Single = (Now - iDO).TotalSeconds
                Dim myTime As Single = (Now - SW).TotalSeconds
                WriteToLog($"Set lan List => Add {Params(3)} | {mySw} | {myTime} new {iinAdd}", False)
#End If
                Dim iDOtemp As DateTime = Now

                ' A sorted copy is searched so that IndexArray_RAW keeps the same order as
                ' JsonListV6, which the DNS section indexes in parallel.
                Dim IndexArray_Sorted As New List(Of ULong)(IndexArray_RAW)
                IndexArray_Sorted.Sort()
                For i = RemoveList.Count - 1 To 0 Step -1
                    Try
                        ' Existing entries whose address is no longer wanted are collected for
                        ' removal, while kept ones are only rewritten when the list is being
                        ' renamed.
                        If FindIn(IndexArray_Sorted, RemoveList(i).address_Hash_Int, 0, 0, IndexArray_Sorted.Count - 1, 0) = False Then
                            IndID.Add(RemoveList(i).ID)
                        Else
                            If NeedToClear = True Then
                                Dim StrV6 As New StringBuilder
                                StrV6.Append(ReturnWithLen($"/ip/firewall/address-list/set"))
                                StrV6.Append(ReturnWithLen($"=numbers={RemoveList(i).ID}"))
                                StrV6.Append(ReturnWithLen($"=comment=MIKROBILL_LAN_LIST"))
                                StrV6.Append($"{ReturnWithLen($"=list={Params(0)}")}" & vbNullChar)
                                tim.Add(StrV6)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                If Params(0) = "BadHosts" And Core_Base.MyParams.ImportBadHosts = False Then
                    tim.Clear()
                End If
                StbList.AddRange(tim)
                Dim iSw As Single = (Now - iDOtemp).TotalSeconds
                Dim iSwAll As Single = (Now - SW).TotalSeconds
#If DEBUG Then
                WriteToLog($"Set lan List => Run {Params(3)} | {iSw} | {iSwAll} remove start : {IndID.Count}", False)
#End If
                ' additionally REMOVE BECAUSE (is missing From Remove List) 
                For Each iDr As String In IndID
                    Try
                        Dim StrV6 As New StringBuilder
                        StrV6.Append(ReturnWithLen($"/ip/firewall/address-list/remove"))
                        StrV6.Append($"{ReturnWithLen($"=numbers={iDr}")}" & vbNullChar)
                        StbList.Add(StrV6)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                RemoveList.Clear()
                RemoveList = Nothing
                Dim iSW1A As Single = (Now - SW).TotalSeconds
#If DEBUG Then
                WriteToLog($"Set lan List => End {Params(3)} | {iSW1A}  unixtime={System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss fff")}", False)
                AddDebinInfo($"Add / set / removefrom remove list", IndexArray.Count, JsonListV6.Count, iSW1A - mySw, False, True)
#End If
            End If

            ' Z is True when this router is not in AdsMikroTiks2, either by its GUID or by the ID
            ' 12211221122112, and then every MikroBILL DNS entry on it is removed.
            Dim Z As Boolean = Not (Core_Base.MyParams.AdsMikroTiks2.IndexOf(MyConnection.GUID) > -1 Or Core_Base.MyParams.AdsMikroTiks2.IndexOf(12211221122112L) > -1)
            If LanListIndex > -1 AndAlso Core_Base.MyParams.LansList(LanListIndex).IsADs_List = True Then
                ' API logging is turned off around the print so the DNS dump is not written to the
                ' log, and NetworkLock keeps the two command words together on the shared
                ' connection.
                MT_Obj.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock MT_Obj.MTik.NetworkLock
                    MT_Obj.MTik.Send("/ip/dns/static/print", False)
                    MT_Obj.MTik.Send("=.proplist=.id,name,address,comment", True)
                End SyncLock
                MT_Obj.MTik.TemporaryNoWriteAPIlogs = False

                Dim gStr As New List(Of String)
                gStr = MT_Obj.MTik.ReadToEnd(False, 0L, False, False)
                ' After a lost connection the method returns without calling ProcessDelayed, so
                ' the commands already in StbList are not sent.
                If MT_Obj.MTik.Connected = False Then
                    WriteToLog($"[dbg] Connection lost to '{MT_Obj.MTik.ConnectID}'.{Environment.NewLine}{GetStackTrace()}", False)
                    Return
                End If

                ' NotFoundADlist(i) is set to True once the name at index i of IndexArray_RAW
                ' already exists as a DNS entry, despite its name. Any index left False gets an
                ' add command later.
                Dim NotFoundADlist(IndexArray_RAW.Count - 1) As Boolean

                For Each tem In gStr
                    Dim GData As MTRI = MTstackF.FindParams_DNS(tem)

                    ' Only entries whose comment starts with "MikroBILL_" are touched, so DNS
                    ' entries made by other means are left alone.
                    If GData.Comment.StartsWith("MikroBILL_") Then
                        If Core_Base.MyParams.AdsToDNS = False Or Z = True Then
                            Dim StrV6 As New StringBuilder
                            StrV6.Append(ReturnWithLen($"/ip/dns/static/remove"))
                            StrV6.Append($"{ReturnWithLen($"=.id={GData.ID}")}" & vbNullChar)
                            StbList.Add(StrV6)
                            GoTo GoOn4
                        End If

                        ' IndexOf returns the first match, so when a hash appears twice only its
                        ' first index is marked as found.
                        Dim II As Integer = IndexArray_RAW.IndexOf(GData.NameIntHash)
                        If II < 0 Then
                            Try
                                Dim StrV6 As New StringBuilder
                                StrV6.Append(ReturnWithLen($"/ip/dns/static/remove"))
                                StrV6.Append($"{ReturnWithLen($"=.id={GData.ID}")}" & vbNullChar)
                                StbList.Add(StrV6)
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Else
                            ' A kept name that points anywhere other than ADhost is redirected
                            ' with a set command instead of being removed and added again.
                            If GData.address <> Core_Base.MyParams.ADhost Then
                                Dim StrV6 As New StringBuilder
                                StrV6.Append(ReturnWithLen($"/ip/dns/static/set"))
                                StrV6.Append($"{ReturnWithLen($"=.id={GData.ID}")}")
                                StrV6.Append($"{ReturnWithLen($"=address={Core_Base.MyParams.ADhost}")}" & vbNullChar)
                                StbList.Add(StrV6)
                            End If
                            NotFoundADlist(II) = True
                        End If
                    End If
GoOn4:
                Next

                If Core_Base.MyParams.AdsToDNS = True Then
                    If Z = False Then
                        ' Index i matches JsonListV6(i) because both lists were filled together on
                        ' every path that feeds this loop.
                        For i = 0 To IndexArray_RAW.Count - 1
                            If NotFoundADlist(i) = False Then
                                NotFoundADlist(i) = True
                                Try
                                    Dim StrV6 As New StringBuilder
                                    StrV6.Append(ReturnWithLen($"/ip/dns/static/add"))
                                    StrV6.Append(ReturnWithLen($"=name={JsonListV6(i).LI.ToLower}"))
                                    StrV6.Append(ReturnWithLen($"=address={Core_Base.MyParams.ADhost}"))
                                    ' Each new static entry gets a one-hour TTL and the
                                    ' MikroBILL_ADs_List comment, which lets later runs recognise
                                    ' it through the "MikroBILL_" prefix check.
                                    StrV6.Append(ReturnWithLen($"=ttl=01:00:00"))
                                    StrV6.Append(ReturnWithLen($"=comment=MikroBILL_ADs_List") & vbNullChar)
                                    StbList.Add(StrV6)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            End If
                        Next
                    End If
                End If
            End If

            ' The working lists are emptied and released before the commands are flushed.
            JsonListV6.Clear()
            JsonListV6 = Nothing
            IndexArray.Clear()
            IndexArray = Nothing
            IndexArray_RAW.Clear()
            IndexArray_RAW = Nothing

#End Region
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' This also runs after an exception has been logged, so commands built before the failure
        ' are still passed on.
        ProcessDelayed(StbList)
    End Sub

End Class
End Namespace
