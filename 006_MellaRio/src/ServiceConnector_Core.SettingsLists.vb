' Applies settings lists pushed by the service. Each handler takes a split command array whose
' element 1 carries the payload (for the MikroTik list, elements 1 onward). It parses that payload
' and replaces the matching shared collection in MyParams. While holding a SyncLock on the target
' collection, a list handler first builds the new items into a local list, and only then clears
' and refills the shared collection, so a payload that throws while being loaded or parsed is only
' logged and leaves the old contents in place. Items come from the per-type parsers on SBG.SLC2,
' and nodes for which a parser returns Nothing are dropped; some handlers also carry state over
' the replacement, such as SMS card balances, MikroTik online flags, money account client counts
' and column captions.
Imports System.Xml

Partial Module ServiceConnector_Core
    ''' <summary>
    ''' Rebuilds MyParams.SMSCards from the SMSCards/SMSCardItem nodes in MyCommand(1); a command
    ''' with only one element is ignored and nothing changes.
    ''' </summary>
    Friend Sub Service_SMS_CARDS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.SMSCards
                    Try
                        Dim _SMSCards As New List(Of SMSCardsInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/SMSCards/SMSCardItem")
                        For Each node As XmlNode In mylist
                            Dim NewSSMCard As SMSCardsInfo = SBG.SLC2.GetSMScardFromXML(node, False)
                            If Not IsNothing(NewSSMCard) Then
                                ' For smspilot_ru cards the parsed balance is replaced by the one
                                ' already held for the same ID. The scan runs backwards, so if old
                                ' cards at indexes 0 and 3 both have ID 7, index 0's balance is
                                ' assigned last and kept. With no matching ID the parsed balance
                                ' stays.
                                If NewSSMCard.CardType = SMScard.smspilot_ru Then
                                    For index = MyParams.SMSCards.Count - 1 To 0 Step -1
                                        Dim Card_SMS As SMSCardsInfo = MyParams.SMSCards(index)
                                        If Card_SMS.ID = NewSSMCard.ID Then ' пришли свежие данные по балансу с сервера
                                            NewSSMCard.Ballance = Card_SMS.Ballance 'оставляем старые данные
                                        End If
                                    Next
                                End If
                                _SMSCards.Add(NewSSMCard)
                            End If
                        Next
                        ' The existing list object is cleared and refilled rather than replaced by
                        ' assignment, so the object used as the SyncLock target and any references
                        ' other code holds to it remain the same.
                        MyParams.SMSCards.Clear()
                        MyParams.SMSCards.AddRange(_SMSCards)
                        _SMSCards.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.DenyList from LansDeny/DenyItem nodes, following the same parse-then-swap
    ''' order as the other list handlers.
    ''' </summary>
    Friend Sub Service_DENY_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.DenyList
                    Try
                        Dim _DenyList As New List(Of Settings.DenyListInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/LansDeny/DenyItem")
                        For Each node As XmlNode In mylist
                            Dim NewNodeItem As Settings.DenyListInfo = SBG.SLC2.GetDenyFromXML(node, False)
                            If Not IsNothing(NewNodeItem) Then _DenyList.Add(NewNodeItem)
                        Next
                        MyParams.DenyList.Clear()
                        MyParams.DenyList.AddRange(_DenyList)
                        _DenyList.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.LansList from Lans/LanItem nodes; unlike the sibling handlers it passes
    ''' True as the second parser argument.
    ''' </summary>
    Friend Sub Service_LANS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.LansList
                    Try
                        Dim _LansList As New List(Of Settings.LanListInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/Lans/LanItem")
                        For Each node As XmlNode In mylist
                            Dim NewServerLanInfo As Settings.LanListInfo = SBG.SLC2.GetLanListFromXML(node, True)
                            If Not IsNothing(NewServerLanInfo) Then _LansList.Add(NewServerLanInfo)
                        Next
                        MyParams.LansList.Clear()
                        MyParams.LansList.AddRange(_LansList)
                        _LansList.Clear()
                        _LansList = Nothing
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.ConnectParams from a Base64 zip archive spread over elements 1 to the end
    ''' of MyCommand, keeping the online flag of connections that were online before the swap.
    ''' </summary>
    Friend Sub Service_MIKROTIKS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.ConnectParams
                    Try
                        ' Online state lives only on the old Connection objects that are about to
                        ' be discarded, so their GUIDs are captured first and looked up again
                        ' after the new objects are parsed.
                        Dim _LastStateOnline As New List(Of Long)
                        For index = MyParams.ConnectParams.Count - 1 To 0 Step -1
                            If MyParams.ConnectParams(index).LastConnectState Then _LastStateOnline.Add(MyParams.ConnectParams(index).GUID) ' online state = True
                        Next
                        Dim myXML As New Text.StringBuilder
                        ' Elements 1 to Length-2 are appended each followed by StartParams, then
                        ' the last element is appended bare; e.g. [cmd, a, b, c] gives
                        ' a+StartParams+b+StartParams+c. With Length 2 the loop does not run and
                        ' only element 1 is used.
                        For index = 1 To MyCommand.Length - 2 ' пропускаем первую команду (список имен в XML) и последнюю (она грязная, возможно)
                            myXML.Append(MyCommand(index) & StartParams)
                        Next
                        ' так добавляем последнюю чистую
                        myXML.Append(MyCommand(MyCommand.Length - 1))
                        ' Trailing ChrW(1) characters are trimmed before Base64 decoding, because
                        ' the decoded bytes must be exactly the zip archive for ZipFile.Read to
                        ' open it.
                        Dim MyStreamXML As IO.MemoryStream = New IO.MemoryStream(Core.BASE64ToByteArray(myXML.ToString.TrimEnd(ChrW(1))))
                        MyStreamXML.Flush()
                        MyStreamXML.Position = 0
                        Dim MyUnzip As New IO.MemoryStream 'поток для разархивации
                        ' Every archive entry is extracted into the same MyUnzip stream in turn,
                        ' so several entries would end up concatenated. An entry that fails is
                        ' logged and skipped without stopping the remaining ones.
                        Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(MyStreamXML) 'архив
                            For Each e As Ionic.Zip.ZipEntry In zip1 'e это файл из архива
                                Try
                                    e.Extract(MyUnzip)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try
                            Next
                        End Using
                        ' Extraction leaves the position at the end of the written data; without
                        ' rewinding, Load would start reading at the end of the stream.
                        MyUnzip.Position = 0
                        Dim MyCloud As New List(Of Settings.Connection)
                        Dim xmlDoc As New XmlDocument
                        xmlDoc.Load(MyUnzip) ' получаем объект XMLDocument спарсив XML
                        ' A document without MikroTiks/MikroTikItem nodes yields an empty node
                        ' list, so ConnectParams is cleared to empty rather than left as it was.
                        Dim mylist As XmlNodeList = xmlDoc.SelectNodes("/MikroTiks/MikroTikItem")
                        For Each node As XmlNode In mylist
                            ' Only the first attribute of each item is read, by position rather
                            ' than by name, and passed as a string to GetMikrotikFromString2. An
                            ' item with no attributes throws here, which is caught below and
                            ' leaves ConnectParams unchanged.
                            Dim NewConnection As Settings.Connection = SBG.SLC2.GetMikrotikFromString2(node.Attributes(0).Value)
                            If Not IsNothing(NewConnection) Then
                                ' IndexOf is a linear search over the saved GUIDs, so each
                                ' connection costs one pass over the previously online list.
                                If _LastStateOnline.IndexOf(NewConnection.GUID) > -1 Then NewConnection.LastConnectState = True ' вернем онлайн если был в списке
                                MyCloud.Add(NewConnection)
                            End If
                        Next
                        MyParams.ConnectParams.Clear()
                        MyParams.ConnectParams.AddRange(MyCloud)
                        MyCloud.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.TicketsMasters from TicketMasters/MasterItem nodes with the same
    ''' parse-then-swap order.
    ''' </summary>
    Friend Sub Service_MASTERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.TicketsMasters
                    Try
                        Dim _TicketMasters As New List(Of Settings.MasterInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/TicketMasters/MasterItem")
                        For Each node As XmlNode In mylist
                            Dim NewMaster As Settings.MasterInfo = SBG.SLC2.GetMasterFromXML(node, False)
                            If Not IsNothing(NewMaster) Then _TicketMasters.Add(NewMaster)
                        Next
                        MyParams.TicketsMasters.Clear()
                        MyParams.TicketsMasters.AddRange(_TicketMasters)
                        _TicketMasters.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.ScriptsList from Scripts/ScriptItem nodes with the same parse-then-swap
    ''' order.
    ''' </summary>
    Friend Sub Service_SCRIPTS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.ScriptsList
                    Try
                        Dim _mylist As New List(Of ScriptInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/Scripts/ScriptItem")
                        For Each node As XmlNode In mylist
                            Dim NewScript As ScriptInfo = SBG.SLC2.GetScriptFromXML(node, False)
                            If Not IsNothing(NewScript) Then _mylist.Add(NewScript)
                        Next
                        MyParams.ScriptsList.Clear()
                        MyParams.ScriptsList.AddRange(_mylist)
                        _mylist.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.NetActivityMasters from NetActivityMasters/NetMasterItem nodes with the
    ''' same parse-then-swap order.
    ''' </summary>
    Friend Sub Service_NET_ACTIVITY_MASTERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.NetActivityMasters
                    Try
                        Dim _NetActivityMasters As New List(Of Settings.NetActivityMasterInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/NetActivityMasters/NetMasterItem")
                        For Each node As XmlNode In mylist
                            Dim NewMaster As Settings.NetActivityMasterInfo = SBG.SLC2.GetNetActivityMasterFromXML(node, False)
                            If Not IsNothing(NewMaster) Then _NetActivityMasters.Add(NewMaster)
                        Next
                        MyParams.NetActivityMasters.Clear()
                        MyParams.NetActivityMasters.AddRange(_NetActivityMasters)
                        _NetActivityMasters.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.ClientServices from CustomServices/ServiceItem nodes and may trigger a
    ''' recount of users afterwards.
    ''' </summary>
    Friend Sub Service_SERVICES_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.ClientServices
                    Try
                        Dim _mylist As New List(Of Settings.CustomServiceInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/CustomServices/ServiceItem")
                        For Each node As XmlNode In mylist
                            Dim NewService As Settings.CustomServiceInfo = SBG.SLC2.GetServiceFromXML(node, False)
                            If Not IsNothing(NewService) Then _mylist.Add(NewService)
                        Next
                        ' This SyncLock takes the same object already locked above; a Monitor lock
                        ' can be re-entered by the thread that holds it, so this does not block.
                        SyncLock MyParams.ClientServices
                            MyParams.ClientServices.Clear()
                            MyParams.ClientServices.AddRange(_mylist)
                            ' After the service list is replaced, user figures are recalculated
                            ' through CalcUsersInGroupsAndTarifs, but only when ChangedServiceGUID is set.
                            If ChangedServiceGUID Then
                                ' The flag is reset before the recalculation runs, so a later list
                                ' arrival recalculates again only if something sets
                                ' ChangedServiceGUID anew.
                                ChangedServiceGUID = False
                                CalcUsersInGroupsAndTarifs()
                            End If
                        End SyncLock
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.PayBonuses from PayBonuses/BonusItem nodes with the same parse-then-swap
    ''' order.
    ''' </summary>
    Friend Sub Service_BONUSES_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.PayBonuses
                    Try
                        Dim _mylist As New List(Of Settings.BonusInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/PayBonuses/BonusItem")
                        For Each node As XmlNode In mylist
                            Dim NewBonus As Settings.BonusInfo = SBG.SLC2.GetPayBonusFromXML(node, False)
                            If Not IsNothing(NewBonus) Then _mylist.Add(NewBonus)
                        Next
                        MyParams.PayBonuses.Clear()
                        MyParams.PayBonuses.AddRange(_mylist)
                        _mylist.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.MoneyAccounts from MoneyAccounts/MoneyAccountItem nodes, then recounts how
    ''' many users point at each account.
    ''' </summary>
    Friend Sub Service_MONEY_ACCOUNTS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.MoneyAccounts
                    Try
                        Dim _mylist As New List(Of Settings.MoneyAccountInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/MoneyAccounts/MoneyAccountItem")
                        For Each node As XmlNode In mylist
                            Dim NewMoneyAccount As Settings.MoneyAccountInfo = SBG.SLC2.GetMoneyAccountFromXML(node, False)
                            If Not IsNothing(NewMoneyAccount) Then _mylist.Add(NewMoneyAccount)
                        Next
                        MyParams.MoneyAccounts.Clear()
                        MyParams.MoneyAccounts.AddRange(_mylist)
                        _mylist.Clear()
                        ' Every account's Clients count is zeroed before the recount, so repeated
                        ' list arrivals never accumulate counts.
                        For I = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                            Dim MoneyAcc As Settings.MoneyAccountInfo = MyParams.MoneyAccounts(I)
                            MoneyAcc.Clients = 0
                        Next
                        ' Each user whose Billing.MoneyAccountObj is set adds one to that object's
                        ' Clients; e.g. three users, two on account A and one with none, give
                        ' A.Clients = 2.
                        For U = UsersArray.Count - 1 To 0 Step -1
                            Dim User As User = UsersArray(U)
                            Dim obj As Settings.MoneyAccountInfo = User.Billing.MoneyAccountObj
                            If Not IsNothing(obj) Then obj.Clients += 1
                        Next
                        ' The recount has just been done here, so the flag is cleared to mark the
                        ' counts as current.
                        MyParams.NeedREcalculateMoneyAccUsers = False
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.TimelyPaymentDiscounts from PayDiscounts/DiscountItem nodes with the same
    ''' parse-then-swap order.
    ''' </summary>
    Friend Sub Service_DISCOUNTS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.TimelyPaymentDiscounts
                    Try
                        Dim _mylist As New List(Of Settings.TimelyPaymentDiscountInfo)
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/PayDiscounts/DiscountItem")
                        For Each node As XmlNode In mylist
                            Dim NewMoneyAccount As Settings.TimelyPaymentDiscountInfo = SBG.SLC2.GetDiscountFromXML(node, False)
                            If Not IsNothing(NewMoneyAccount) Then _mylist.Add(NewMoneyAccount)
                        Next
                        MyParams.TimelyPaymentDiscounts.Clear()
                        MyParams.TimelyPaymentDiscounts.AddRange(_mylist)
                        _mylist.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies renames sent as a "||"-separated text in MyCommand(1). It first restores default
    ''' column captions, then applies each pair to a column and stores all pairs in
    ''' MyParams.RenameData.
    ''' </summary>
    Friend Sub Service_SET_RENAME_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim _mylist As New List(Of Settings.RenameInfo)
                ' A freshly created Settings provides the default column captions. Each MyParams
                ' column is reset by index to that text, so renames from an earlier command are
                ' dropped unless they are sent again. The double Count check skips indexes that
                ' exist in only one of the two lists.
                Dim FakeSettings As New Settings
                FakeSettings.CreateLists()
                FakeSettings.CreateColumnsList()
                For i = MyParams.Columns.Count - 1 To 0 Step -1
                    If MyParams.Columns.Count > i And FakeSettings.Columns.Count > i Then MyParams.Columns(i).Text = FakeSettings.Columns(i).Text
                Next
                ' The text is read as alternating key and caption. With an odd count the last lone
                ' key is ignored: "a||b||c" yields only the pair (a, b), because for Z = 2 the
                ' length 3 is not greater than 3.
                Dim myArray() As String = Split(MyCommand(1), "||")
                For Z = 0 To myArray.Length - 1 Step 2
                    If myArray.Length > Z + 1 Then
                        ' Every complete pair is recorded with an empty middle argument, even when
                        ' no column matches the key below.
                        _mylist.Add(New Settings.RenameInfo(myArray(Z), "", myArray(Z + 1)))
                        ' A result of -1 means the key maps to no column, so only RenameData gets
                        ' the pair; any other index is looked up by tag, and a Nothing result is
                        ' skipped.
                        Dim ColIndex As Integer = AccociateRemoved(myArray(Z))
                        If ColIndex > -1 Then
                            Dim col As ColumnInfo = FindColIndexFromTag2(ColIndex)
                            If Not IsNothing(col) Then col.Text = myArray(Z + 1)
                        End If
                    End If
                Next
                ' Only RenameData is updated under its own lock; the column captions above are
                ' changed without taking a lock.
                SyncLock MyParams.RenameData
                    MyParams.RenameData.Clear()
                    MyParams.RenameData.AddRange(_mylist)
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MyParams.SpeedTest from SpeedTest/SpeedTestItem nodes with the same parse-then-swap
    ''' order.
    ''' </summary>
    Friend Sub Service_SPEEDTEST_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.SpeedTest
                    Try
                        Dim MyXML As New XmlDocument
                        MyXML.LoadXml(MyCommand(1))
                        Dim mylist As XmlNodeList = MyXML.SelectNodes("/SpeedTest/SpeedTestItem")
                        Dim _mylist As New List(Of Settings.SpeedTestInfo)
                        For Each node As XmlNode In mylist
                            Dim NewSpeedTestItem As Settings.SpeedTestInfo = SBG.SLC2.GetSpeedTestFromXML(node, False)
                            If Not IsNothing(NewSpeedTestItem) Then _mylist.Add(NewSpeedTestItem)
                        Next
                        MyParams.SpeedTest.Clear()
                        MyParams.SpeedTest.AddRange(_mylist)
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

End Module
