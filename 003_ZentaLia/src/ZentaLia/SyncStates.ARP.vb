' Reconciles the ARP table read from a MikroTik router with the IP/MAC bindings stored on the
' users served by that router. A first pass walks the router entries and matches each one to a
' user by IP. It records the router ID and list position on the matching IP_MAC record, and marks
' which bindings are present. Unmatched or invalid entries carrying the program's comment are
' queued for removal. A second pass walks the users, uses the stored positions to detect a wrong
' MAC, interface or comment, and queues Change, Remove and Add actions; it then adds static
' entries for bindings the first pass never marked.
Option Explicit On
Option Strict On
Imports System.Net.Mail
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports System.IO.Compression
Imports System.Xml.Linq
Imports System.Text
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Management
Imports System.Net.Security
Imports System.Runtime.Remoting
Imports Ionic.Zip
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports MySql.Data.MySqlClient
Imports System.Linq
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms

Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Returns False when lease reading is disabled globally, when no user list is loaded, or when
    ''' a sync is interrupted. Returns True when the connection is set not to read ARP, after a
    ''' normal run, and after a logged exception.
    ''' </summary>
    Public Function ProcessARP(ARPList As List(Of MTRI), MyTik As MikroTik, MyConnection As Settings.Connection) As Boolean
        ' Each StringBuilder holds one complete "/ip/arp/remove" sentence; they are only sent
        ' through ProcessDelayed, either at the end or when a sync is broken off.
        Dim DelayedActions As New List(Of System.Text.StringBuilder)
        Try
            If Core_Base.NO_READ_DHCP_LEASE Then Return False
            If MyConnection.ReadARPFromList = False Then Return True
            If IsNothing(UsersOnThisTik) Then Return False
            ' The first dimension is the user's position in UsersOnThisTik, the second the
            ' position of a binding in that user's IP_MAC list. Example: if a router entry matches
            ' the second binding of the user at position 1, cell (1, 1) becomes True, and the zi =
            ' 1 step for i = 1 in the last loop queues no Add.
            Dim ChcekArrForStaticARP(Me.UsersOnThisTik.Count - 1, 1000 - 1) As Boolean 'запоминаем на каждом пользователе какие из его static ARP не удалять в конце
            Dim ChcekArrAllOk As Boolean = False 'запоминаем на каждом пользователе какие из его static ARP не удалять в конце

            ' i is stored on the matched binding by SetARPrecordID, so the second pass can jump
            ' straight back to this entry.
            For i = ARPList.Count - 1 To 0 Step -1

                Dim FindedUsers As Settings.IP_MAC_Info = Nothing
                ' The value read from the comment goes to FindUserFromIP3 with the entry's IP; the
                ' same variable then serves as the user's row in ChcekArrForStaticARP.
                Dim ind As Long() = Core_Base.GetStartIndex(ARPList(i).Comment)
                Dim indexStart As Integer = CType(ind(0), Integer)
                Dim FirsrtARPRecord As Settings.IP_MAC_Info = Nothing
                Dim index2 As Integer = 0 'порядковый номер arp на самом тике , начиная с 0, индекс static arp в секции IP_MAC
                Dim RemoveARP As Boolean = False

                ' On a match this yields the user and, through FirsrtARPRecord and index2, the
                ' binding for this IP and its position in IP_MAC; Nothing means no user owns the
                ' IP.
                Dim SELECTED_USER As User = FindIndexCore.FindUserFromIP3(ARPList(i).address2, indexStart, False, indexStart, FirsrtARPRecord, Me.UsersOnThisTik, index2)
                If Not IsNothing(SELECTED_USER) Then
                    ChcekArrForStaticARP(indexStart, index2) = True
                    ' The mark is set before this check, so a binding found on the wrong interface
                    ' still counts as present for the final loop.
                    If ARPList(i).InterfaceName <> SELECTED_USER.Autorize.InterfaseName Then indexStart = -1
                End If
                '' index2 Порядковый номер ip в списках static arp на нашей стороне. Не перепутать с тем что выше.

                If Not IsNothing(SELECTED_USER) Then
                    ' Entries on the user's interface, and all static entries, are checked
                    ' further; a dynamic entry on another interface is left as it is here.
                    If ARPList(i).InterfaceName = SELECTED_USER.Autorize.InterfaseName Or ARPList(i).Dynamic = False Then    'Если интерфейс не правильный, значит по пресонвязке. Может быть у нас и выбран правильный
                        'найден пользователь и IP, нужно проверить правильность MAC
                        FirsrtARPRecord.SetARPrecordID(ARPList(i).ID, MyConnection.GUID, i) 'ставим пометку что ip_mbookmas_record используется
                        ' A static entry whose binding holds an invalid MAC is removed; a dynamic
                        ' one only goes through the checks below.
                        If Not FirsrtARPRecord.IsCorrectMAC And ARPList(i).Dynamic = False Then
                            RemoveARP = True
                        Else
                            'проверка на то что делать данные ARP не нужно
                            If SELECTED_USER.Autorize.DialIn And SELECTED_USER.Billing.Group.NoDHCPandARPForPPP Then
                                RemoveARP = True
                            ElseIf ARPList(i).Dynamic = True And FirsrtARPRecord.MAC_INT <> 0 Then 'Возможно нужно перевести в static arp
                                Dim a As New DelayedAction2(Nothing, FirsrtARPRecord, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                AddToActionStack(a, Me.Back_MT_Controller.Parent)
                                Dim b As New DelayedAction2(Nothing, FirsrtARPRecord, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(b, Me.Back_MT_Controller.Parent)
                            End If
                        End If
                    End If
                    If Not RemoveARP Then
                        ' An empty tariff name is treated as no tariff; only a named tariff with
                        ' MakeStaticMACOnly clears DropStaticARP.
                        If SELECTED_USER.Billing.Tarif.Name.Length > 0 Then
                            If SELECTED_USER.Billing.Tarif.MakeStaticMACOnly = True Then
                                SELECTED_USER.Billing.DropStaticARP = False
                            End If
                        End If
                    End If
                Else
                    'не найден пользователь удаляем запись
                    If ARPList(i).Comment.Contains("MikroBill") Or ARPList(i).Comment.Contains("|") Then
                        RemoveARP = True
                    End If
                End If

                If RemoveARP Then
                    ' The command word and the "=numbers=" argument each go through ReturnWithLen,
                    ' and a null character closes the sentence.
                    Dim DA_X As New System.Text.StringBuilder
                    DA_X.Append(Core_Base.ReturnWithLen("/ip/arp/remove"))
                    DA_X.Append(Core_Base.ReturnWithLen("=numbers=" & ARPList(i).ID) & vbNullChar)
                    DelayedActions.Add(DA_X)
                    ' Skipping here means the BreakSyncOneTime check below runs only after entries
                    ' that are kept.
                    Continue For
                End If

                ' The flag is cleared so it fires once. The removals gathered so far are still
                ' sent, and False tells the caller the sync did not finish.
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(DelayedActions)
                    Return False
                End If
            Next


            ChcekArrAllOk = True
            For i = Me.UsersOnThisTik.Count - 1 To 0 Step -1
                Dim SELECTED_USER As User = Me.UsersOnThisTik(i)
                ' Every program-made entry of this user should carry this comment; a difference
                ' triggers a Change or a re-add below.
                Dim Comment As String = Core_Base.GetComment(SELECTED_USER, False) & " (MikroBill)"

                For Each item In SELECTED_USER.Autorize.IP_MAC
                    If item.IsCorrectIP = True Then
                        If item.IsCorrectMAC = True Then
                            'проверяем наличие в дальней базе

                            Dim AddedFirst As Boolean = False
                            Dim NeedReAdd As Boolean = False
                            ' A position of -1, or one past the end of ARPList, skips straight to
                            ' the re-add block below.
                            Dim IndexInRIArr As Integer = item.GetARPrecordIndex(MyConnection.GUID) 'Также обновляем индекс

                            If IndexInRIArr > -1 And IndexInRIArr <= ARPList.Count - 1 Then

                                ' The stored position is trusted only if the entry there still has
                                ' this binding's IP. Otherwise that entry is checked for this
                                ' binding's MAC under another IP.
                                If item.IP_INT = ARPList(IndexInRIArr).address2 Then
                                    Dim MAID As String = ARPList(IndexInRIArr).MAC_address
                                    Dim MAID_INT As Long = ARPList(IndexInRIArr).MAC2
                                    If String.IsNullOrEmpty(MAID) Then MAID = ARPList(IndexInRIArr).MAC
                                    ' A user without a known interface takes the one from its
                                    ' router entry, which also keeps the interface test below from
                                    ' firing.
                                    If String.IsNullOrEmpty(SELECTED_USER.Autorize.InterfaseName) Then SELECTED_USER.Autorize.InterfaseName = ARPList(IndexInRIArr).InterfaceName
                                    Dim CommentDonTMatch As Boolean = (ARPList(IndexInRIArr).Comment <> Comment)
                                    If CommentDonTMatch Then
                                        ' Comments the router could not decode are not counted as
                                        ' different, so they do not cause a Change on every sync.
                                        If ARPList(IndexInRIArr).CommentEncodeProblem Then
                                            CommentDonTMatch = False
                                        End If
                                    End If

                                    ' Example: same IP and MAC but a different interface, while
                                    ' the user's interface is in InterfacesList. That leads to a
                                    ' Change for a static entry, or to removal and re-add for a
                                    ' dynamic one.
                                    If item.MAC_INT <> MAID_INT Or (SELECTED_USER.Autorize.InterfaseName <> ARPList(IndexInRIArr).InterfaceName And MyConnection.InterfacesList.IndexOf(SELECTED_USER.Autorize.InterfaseName) > -1) Or CommentDonTMatch Then
                                        'Проверка сделана из за обновления сервера до старой версии 8.2  тогда все ProplemCommentDelete = True
                                        If SELECTED_USER.Billing.DropDynamicARP = True Then
                                            'поскольку есть динамическая привязка да еще на неправильном интерфейсе
                                            'удалять будем ее
                                            NeedReAdd = True
                                        Else
                                            item.SetARPrecordID(ARPList(IndexInRIArr).ID, MyConnection.GUID, IndexInRIArr) 'номер в базе сервера
                                            Dim DA_X_STAT_IP As DelayedAction2
                                            Dim DA_X_STATIC_MACONLY As DelayedAction2
                                            ' A dynamic entry is not corrected in place; it is
                                            ' removed and the binding falls through to the re-add
                                            ' block.
                                            If ARPList(IndexInRIArr).Dynamic = True Then
                                                DA_X_STAT_IP = New DelayedAction2(Nothing, item, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                AddToActionStack(DA_X_STAT_IP, Me.Back_MT_Controller.Parent)
                                                NeedReAdd = True
                                            Else
                                                ' AddedFirst stops the re-add block from adding a
                                                ' second entry for this binding.
                                                If (SELECTED_USER.Autorize.DialIn And SELECTED_USER.Billing.Group.NoDHCPandARPForPPP) = False Then
                                                    DA_X_STATIC_MACONLY = New DelayedAction2(Nothing, item, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                    AddToActionStack(DA_X_STATIC_MACONLY, Me.Back_MT_Controller.Parent)
                                                End If
                                                AddedFirst = True
                                            End If
                                        End If
                                    End If
                                    ' An entry that is correct, or corrected by a Change, finishes
                                    ' this binding here.
                                    If Not NeedReAdd Then Continue For
                                ElseIf ARPList(IndexInRIArr).MAC_address2 = item.MAC_INT Then
                                    Dim DA_X As New System.Text.StringBuilder
                                    DA_X.Append(Core_Base.ReturnWithLen("/ip/arp/remove"))
                                    DA_X.Append(Core_Base.ReturnWithLen("=numbers=" & ARPList(IndexInRIArr).ID) & vbNullChar)
                                    DelayedActions.Add(DA_X)
                                    AddedFirst = True
                                End If

                            End If

                            If Not NeedReAdd Then
                                '///////////////////////////////////////DropDynamicARP
                                If SELECTED_USER.Billing.DropDynamicARP = True Then
                                    SELECTED_USER.Billing.DropDynamicARP = False
                                End If
                                If AddedFirst Then
                                    Continue For 'против дублирования из открепленных arp
                                End If
                            End If

                            ' Re-adding happens only when the user's interface is set and exists
                            ' on this connection; otherwise the binding stays without an entry
                            ' this pass.
                            If SELECTED_USER.Autorize.InterfaseName.Length > 0 Then
                                If MyConnection.InterfacesList.IndexOf(SELECTED_USER.Autorize.InterfaseName) > -1 Then
                                    ' Every entry holding this IP or this MAC is removed, on any
                                    ' interface, before the Add queued below.
                                    For zr = ARPList.Count - 1 To 0 Step -1
                                        If ARPList(zr).address2 = item.IP_INT Or ARPList(zr).MAC2 = item.MAC_INT Then
                                            Dim DA_X As New System.Text.StringBuilder
                                            DA_X.Append(Core_Base.ReturnWithLen("/ip/arp/remove"))
                                            DA_X.Append(Core_Base.ReturnWithLen("=numbers=" & ARPList(zr).ID) & vbNullChar)
                                            DelayedActions.Add(DA_X)
                                        End If
                                    Next
                                    Dim DA_X_READD As New DelayedAction2(Nothing, item, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                    AddToActionStack(DA_X_READD, Me.Back_MT_Controller.Parent)
                                    ' The Add is skipped for dial-in users whose group disallows
                                    ' ARP for PPP, leaving only the Remove.
                                    If (SELECTED_USER.Autorize.DialIn And SELECTED_USER.Billing.Group.NoDHCPandARPForPPP) = False Then
                                        DA_X_READD = New DelayedAction2(Nothing, item, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                        AddToActionStack(DA_X_READD, Me.Back_MT_Controller.Parent)
                                    End If
                                End If
                            End If

                        End If
                    End If
                Next
                '///////////////////////////////////////DropDynamicARP
                If SELECTED_USER.Billing.DropDynamicARP = True Then
                    SELECTED_USER.Billing.DropDynamicARP = False
                End If
                '//////////////////////////////////////////////////////////////////////////////////END  OF DropDynamicARP

                'начинаем добавлять статичные arp
                For zi = SELECTED_USER.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    If ChcekArrForStaticARP.GetLength(0) > i Then
                        Dim TT As Boolean = ChcekArrForStaticARP(i, zi)
                        Dim lrem As Settings.IP_MAC_Info = SELECTED_USER.Autorize.IP_MAC(zi)
                        ' A new static entry is added only for a binding not seen on the router,
                        ' with a valid IP and MAC and a MAC string longer than 10 characters.
                        If lrem.IsCorrectMAC And lrem.IsCorrectIP And TT = False And lrem.MAC.Length > 10 Then
                            'если ip в базе нету то не добавляем. Подразумевается что на тике накопленно больше 5 static arp записей
                            'Нет проверки на одинаковые .MAC.Length > 10
                            lrem.SetARPrecordID("", Me.Back_MT_Controller.Parent.MyConnection.GUID, -1)
                            If (SELECTED_USER.Autorize.DialIn And SELECTED_USER.Billing.Group.NoDHCPandARPForPPP) = False Then
                                Dim DA_X_STATIC_MACONLY As New DelayedAction2(Nothing, lrem, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(DA_X_STATIC_MACONLY, Me.Back_MT_Controller.Parent)
                            End If
                        End If
                    End If
                Next

                ' The same interrupt handling as in the first pass, checked once per user.
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(DelayedActions)
                    Return False
                End If
            Next


        Catch ex As Exception
            ' After a logged error the method still falls through, sends the removals collected
            ' before the error and returns True.
            ErrorToLog(ex, "", False, False, False)
        End Try

        '/////////ОБРАБОТКА DELAYEDACTIONS
        ProcessDelayed(DelayedActions)
        'ОБРАБОТКА DELAYEDACTIONS///////////////////

        Return True
    End Function

End Class
End Namespace
