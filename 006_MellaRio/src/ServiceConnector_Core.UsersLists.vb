' Applies list payloads received over a service connection to the program's shared in-memory
' state: groups, tarifs, lost payments, removed users, the user list, user states and plugins.
' Most handlers rejoin the command parts after index 0, Base64-decode them, extract every zip
' entry into one memory stream, and load that as XML. Each handler then parses the nodes through
' SBG.SLC2 into a temporary list. The handlers for groups, tarifs, lost payments, removed users
' and plugins clear and refill their shared list only after parsing has finished, so a failure
' while parsing leaves the old contents in place. Group and tarif refreshes also re-point every
' user's billing group or tarif by GUID, and every failure is written to ErrorToLog rather than
' rethrown.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Ionic.Zip
Imports System.Xml

Partial Module ServiceConnector_Core

    ''' <summary>
    ''' Replaces MyParams.Groups with the groups carried in a zipped, Base64-encoded XML payload,
    ''' keeping live counters from groups that already exist. All of the work runs under the
    ''' MyParams.Groups lock.
    ''' </summary>
    Friend Sub Service_GROUPS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try

            ' A command with only its name at index 0 carries no payload and is ignored.
            If MyCommand.Length > 1 Then
                SyncLock MyParams.Groups
                    Try
                        Dim s_base64 As New Text.StringBuilder
                        ' Parts 1 through Length-2 are each followed by StartParams and the last
                        ' part is added bare, so ["CMD","a","b","c"] becomes "a" & StartParams &
                        ' "b" & StartParams & "c". With exactly two parts the loop does not run
                        ' and only MyCommand(1) is used.
                        For i = 1 To MyCommand.Length - 2
                            s_base64.Append(MyCommand(i) & StartParams)
                        Next
                        s_base64.Append(MyCommand(MyCommand.Length - 1))
                        ' Any trailing Chr(1) characters are removed before decoding.
                        Dim base64 As String = s_base64.ToString.TrimEnd(Chr(1))
                        Dim stream As New IO.MemoryStream(BASE64ToByteArray(base64))
                        stream.Flush() : stream.Position = 0
                        Dim ms As New MemoryStream
                        Using z As ZipFile = ZipFile.Read(stream)
                            For Each e As ZipEntry In z
                                Try
                                    ' Every entry is extracted into the same stream, one after
                                    ' another. An entry that fails to extract is logged and
                                    ' skipped, and the rest are still read.
                                    e.Extract(ms)
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            Next
                        End Using
                        ' The stream is rewound because extraction left its position at the end,
                        ' and XmlDocument.Load reads from the current position.
                        ms.Position = 0
                        Dim doc As New XmlDocument
                        doc.Load(ms)
                        Dim nodeList As XmlNodeList = doc.SelectNodes("/GroupsItems/GroupItem")
                        Dim tmpGroups As New List(Of Settings.GroupInfo)
                        Dim gGroup As Settings.GroupInfo
                        For Each node As XmlNode In nodeList
                            ' Only the value of each node's first attribute is passed to the
                            ' parser. Nodes for which it returns Nothing are dropped.
                            gGroup = SBG.SLC2.GetGroupFromString2(node.Attributes(0).Value)
                            If Not IsNothing(gGroup) Then
                                tmpGroups.Add(gGroup)
                            End If
                        Next

                        ' Each user's group is looked up again by the GUID it currently holds. A
                        ' user whose GUID is not found is given NullGroup, so no user is left
                        ' holding Nothing.
                        For i = UsersArray.Count - 1 To 0 Step -1
                            Dim gr As Settings.GroupInfo = FindGroupIndexFromGUID(UsersArray(i).Billing._Group.GUID)
                            If IsNothing(gr) Then gr = NullGroup
                            UsersArray(i).Billing._Group = gr
                        Next

                        ' For each parsed group that FindGroupIndexFromGUID matches by GUID, the
                        ' user count and the current, daily, monthly and total traffic figures are
                        ' copied from the match. This keeps the counters from resetting on
                        ' refresh. A group that finds no match keeps whatever values the parser
                        ' gave it.
                        For i = 0 To tmpGroups.Count - 1
                            Dim group As Settings.GroupInfo = tmpGroups(i)
                            Dim gr As Settings.GroupInfo = FindGroupIndexFromGUID(group.GUID)
                            If Not IsNothing(gr) Then
                                group.UsersCount = gr.UsersCount
                                group.CurRx = gr.CurRx
                                group.CurTx = gr.CurTx
                                group.CurDayTraffic = gr.CurDayTraffic
                                group.CurDayTrafficOut = gr.CurDayTrafficOut
                                group.CurMonthTraffic = gr.CurMonthTraffic
                                group.CurMonthTrafficOut = gr.CurMonthTrafficOut
                                group.CurAllTraffic = gr.CurAllTraffic
                                group.CurAllTrafficOut = gr.CurAllTrafficOut
                            End If
                        Next

                        ' The list is cleared only after parsing has succeeded, so an exception
                        ' above leaves the previous groups untouched.
                        MyParams.Groups.Clear()
                        MyParams.Groups.AddRange(tmpGroups)
                    Catch ex As Exception : ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces MyParams.LostPayments under its lock. Unlike most handlers here, the payload is
    ''' plain XML in MyCommand(1), without Base64 or zip, and any further parts are ignored.
    ''' </summary>
    Friend Sub Service_LOST_PAYMENTS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.LostPayments
                    Try
                        Dim doc As New XmlDocument
                        doc.LoadXml(MyCommand(1))
                        Dim nodeList As XmlNodeList = doc.SelectNodes("/PaymentItems/PaymentItem")
                        Dim tmpPayments As New List(Of Settings.PaymentInfo)
                        Dim gPayment As Settings.PaymentInfo

                        For Each node As XmlNode In nodeList
                            ' Items for which GetPaymentFromXML returns Nothing are left out of
                            ' the new list.
                            gPayment = SBG.SLC2.GetPaymentFromXML(node, False)
                            If Not IsNothing(gPayment) Then
                                tmpPayments.Add(gPayment)
                            End If
                        Next
                        ' The shared list is cleared only once every node has been parsed.
                        MyParams.LostPayments.Clear()
                        MyParams.LostPayments.AddRange(tmpPayments)
                    Catch ex As Exception : ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces MyParams.Tarifs from a zipped, Base64-encoded XML payload under the Tarifs lock. It
    ''' re-points user tarifs, keeps an archive entry at the end of the list, and recalculates the
    ''' user counts.
    ''' </summary>
    Friend Sub Service_TARIFS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.Tarifs
                    Try
                        Dim s_base64 As New Text.StringBuilder
                        For i = 1 To MyCommand.Length - 2
                            s_base64.Append(MyCommand(i) & StartParams)
                        Next
                        s_base64.Append(MyCommand(MyCommand.Length - 1))
                        ' Trailing Chr(1) characters are stripped, as in the group handler, before
                        ' the text is decoded.
                        Dim base64 As String = s_base64.ToString.TrimEnd(Chr(1))
                        Dim stream As New MemoryStream(BASE64ToByteArray(base64))
                        stream.Flush()
                        stream.Position = 0
                        Dim ms As New IO.MemoryStream
                        Using zip As ZipFile = ZipFile.Read(stream)
                            For Each e As ZipEntry In zip
                                Try
                                    ' Each entry that fails to extract is logged and skipped. The
                                    ' entries that succeed are appended to the single output
                                    ' stream.
                                    e.Extract(ms)
                                Catch ex As Exception : ErrorToLog(ex)
                                End Try
                            Next
                        End Using
                        ms.Position = 0
                        Dim doc As New XmlDocument
                        doc.Load(ms)
                        Dim nodeList As XmlNodeList = doc.SelectNodes("/Tarifs/TarifItem")
                        Dim tmpTarifs As New List(Of Settings.TarifInfo)
                        Dim gTarif As Settings.TarifInfo
                        For Each node As XmlNode In nodeList
                            ' Each tarif is built from the value of its node's first attribute.
                            ' Nothing results are dropped.
                            gTarif = SBG.SLC2.GetTarifFromString2(node.Attributes(0).Value)
                            If Not IsNothing(gTarif) Then
                                tmpTarifs.Add(gTarif)
                            End If
                        Next

                        ' Each user's tarif is looked up by its current GUID, passing 0 as the
                        ' second argument. Users whose tarif is not found fall back to NullTarif.
                        For i = UsersArray.Count - 1 To 0 Step -1
                            Dim tr As Settings.TarifInfo = FindTarifIndexFromGUID(UsersArray(i).Billing.Tarif.GUID, 0)
                            If IsNothing(tr) Then tr = NullTarif
                            UsersArray(i).Billing.Tarif = tr
                        Next

                        ' If the current last tarif is marked Archive, it is carried over and
                        ' appended after the new tarifs. For example, [A, B, Arch] plus a payload
                        ' [X, Y] gives [X, Y, Arch].
                        Dim LastArch As Settings.TarifInfo = Nothing
                        If MyParams.Tarifs.Count > 0 Then
                            If MyParams.Tarifs(MyParams.Tarifs.Count - 1).Archive Then
                                LastArch = MyParams.Tarifs(MyParams.Tarifs.Count - 1)
                            End If
                        End If
                        MyParams.Tarifs.Clear()
                        MyParams.Tarifs.AddRange(tmpTarifs)
                        ' When no archive entry was carried over, whether because the old list was
                        ' empty or its last item was not an archive, AddArchive is called instead.
                        If Not IsNothing(LastArch) Then
                            MyParams.Tarifs.Add(LastArch)
                        Else
                            AddArchive()
                        End If
                        ' Counts are recalculated after the new list is installed and while the
                        ' lock is still held.
                        CalcUsersInGroupsAndTarifs()
                    Catch ex As Exception : ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces MyParams.RemovedUsers with the users parsed from "/RemovedUsers/UserItem" in a
    ''' zipped, Base64-encoded payload. The replacement happens only after every node has been
    ''' parsed.
    ''' </summary>
    Friend Sub Service_REMOVED_USERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.RemovedUsers
                    Try
                        Dim s_base64 As New Text.StringBuilder
                        For i = 1 To MyCommand.Length - 2
                            s_base64.Append(MyCommand(i) & StartParams)
                        Next
                        s_base64.Append(MyCommand(MyCommand.Length - 1))
                        Dim base64 As String = s_base64.ToString.TrimEnd(Chr(1))
                        Dim stream As New IO.MemoryStream(BASE64ToByteArray(base64))
                        stream.Flush()
                        stream.Position = 0
                        Dim ms As New IO.MemoryStream
                        Using zip As ZipFile = ZipFile.Read(stream)
                            For Each e As ZipEntry In zip
                                Try
                                    e.Extract(ms)
                                Catch ex As Exception : ErrorToLog(ex)
                                End Try
                            Next
                        End Using
                        Dim tmpRemovedUsers As New List(Of User)
                        Dim usr As User
                        Dim doc As New XmlDocument()
                        ms.Position = 0
                        doc.Load(ms)
                        Dim nodeList As XmlNodeList = doc.SelectNodes("/RemovedUsers/UserItem")
                        For Each node As Object In nodeList
                            ' GetUserFromXML is called with False, whereas the full user list
                            ' passes True. Nothing results are skipped.
                            usr = SBG.SLC2.GetUserFromXML(node, False)
                            If Not IsNothing(usr) Then
                                tmpRemovedUsers.Add(usr)
                            End If
                        Next
                        MyParams.RemovedUsers.Clear()
                        MyParams.RemovedUsers.AddRange(tmpRemovedUsers)
                    Catch ex As Exception : ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Identical to the removed-users refresh except that it never clears the list: parsed users
    ''' are appended to MyParams.RemovedUsers. No de-duplication is done, so a user sent twice
    ''' appears twice.
    ''' </summary>
    Friend Sub Service_NEW_REMOVED_USERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.RemovedUsers
                    Try
                        Dim s_base64 As New Text.StringBuilder
                        For i = 1 To MyCommand.Length - 2
                            s_base64.Append(MyCommand(i) & StartParams)
                        Next
                        s_base64.Append(MyCommand(MyCommand.Length - 1))
                        Dim base64 As String = s_base64.ToString.TrimEnd(Chr(1))
                        Dim stream As New IO.MemoryStream(BASE64ToByteArray(base64))
                        stream.Flush()
                        stream.Position = 0
                        Dim ms As New IO.MemoryStream
                        Using zip As ZipFile = ZipFile.Read(stream)
                            For Each e As ZipEntry In zip
                                Try
                                    e.Extract(ms)
                                Catch ex As Exception : ErrorToLog(ex)
                                End Try
                            Next
                        End Using
                        Dim tmpRemovedUsers As New List(Of User)
                        Dim usr As User
                        Dim doc As New XmlDocument()
                        ms.Position = 0
                        doc.Load(ms)
                        Dim nodeList As XmlNodeList = doc.SelectNodes("/RemovedUsers/UserItem")
                        For Each node As Object In nodeList
                            usr = SBG.SLC2.GetUserFromXML(node, False)
                            If Not IsNothing(usr) Then
                                tmpRemovedUsers.Add(usr)
                            End If
                        Next
                        ' Items are appended rather than replaced, under the same RemovedUsers
                        ' lock as the full refresh.
                        MyParams.RemovedUsers.AddRange(tmpRemovedUsers)
                    Catch ex As Exception : ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes a zipped user-state payload and passes each "/UserStateItems/UserStateItem" state
    ''' string to UsrParamsParse.ProcessUsersStates with 1 as its first argument. No lock is taken
    ''' here.
    ''' </summary>
    Friend Sub Service_NEW_USERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        ' This holds the extracted XML text so that the outer Catch can attach it to the error log
        ' entry.
        Dim logxml As String = ""
        Try
            If MyCommand.Length > 1 Then
                Try
                    Dim s_base64 As New Text.StringBuilder
                    For i = 1 To MyCommand.Length - 2
                        s_base64.Append(MyCommand(i) & StartParams)
                    Next
                    s_base64.Append(MyCommand(MyCommand.Length - 1))
                    Dim base64 As String = s_base64.ToString.TrimEnd(Chr(1))
                    Dim stream As New IO.MemoryStream(BASE64ToByteArray(base64))
                    stream.Flush()
                    stream.Position = 0
                    Dim ms As New IO.MemoryStream
                    Dim options As New ReadOptions()
                    ' Entry names in the zip are decoded using the console's output code page.
                    options.Encoding = System.Text.Encoding.GetEncoding(Console.OutputEncoding.CodePage)

                    Using zip As ZipFile = ZipFile.Read(stream, options)
                        For Each e As ZipEntry In zip
                            Try
                                e.Extract(ms)
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Next
                    End Using
                    ' The connector's MyUsersArray is emptied here and is not refilled by this
                    ' handler.
                    SBG.MyUsersArray.Clear()
                    ms.Position = 0
                    Dim sr As New StreamReader(ms)
                    ' The XML is first read as text for logging, then the stream is rewound again
                    ' so that doc.Load parses from the start.
                    Dim strXml = sr.ReadToEnd()
                    logxml = strXml
                    Dim doc As New XmlDocument()
                    ms.Position = 0
                    doc.Load(ms)
                    Dim nodeList As XmlNodeList = doc.SelectNodes("/UserStateItems/UserStateItem")
                    Dim strState As String = ""
                    Dim parseUsr As New Core.UsrParamsParse
                    ' A single UsrParamsParse instance handles every node. The state string comes
                    ' from the first attribute, and empty strings are skipped.
                    For Each node In nodeList
                        strState = ""
                        If Not IsNothing(node.Attributes(0)) Then
                            strState = node.Attributes(0).value
                            If strState.Length > 0 Then
                                parseUsr.ProcessUsersStates(1, strState)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex, If(logxml.Length > 0, "XML = " & logxml, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the full user list from "/Users/UserItem". The connector's MyUsersArray and
    ''' UsersGuids are refilled first, then UsersArray's contents are replaced with MyUsersArray and
    ''' the search data is reinitialised.
    ''' </summary>
    Friend Sub Service_USERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Try
                    Dim s_base64 As New Text.StringBuilder
                    For i = 1 To MyCommand.Length - 2
                        s_base64.Append(MyCommand(i) & StartParams)
                    Next
                    s_base64.Append(MyCommand(MyCommand.Length - 1))
                    Dim base64 As String = s_base64.ToString.TrimEnd(Chr(1))
                    Dim stream As New IO.MemoryStream(BASE64ToByteArray(base64))
                    stream.Flush()
                    stream.Position = 0
                    Dim ms As New IO.MemoryStream
                    ' The stream is rewound again before the zip is read with the console code
                    ' page encoding.
                    stream.Flush()
                    stream.Position = 0
                    Dim options As New ReadOptions()
                    options.Encoding = System.Text.Encoding.GetEncoding(Console.OutputEncoding.CodePage)
                    Using zip As ZipFile = ZipFile.Read(stream, options)
                        For Each e As ZipEntry In zip
                            Try
                                e.Extract(ms)
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Next
                    End Using
                    ' Both connector collections are emptied before parsing, so an exception
                    ' during parsing leaves them partly filled. UsersArray itself is untouched
                    ' until the swap below.
                    SBG.MyUsersArray.Clear()
                    SBG.UsersGuids.Clear()
                    Dim doc As New XmlDocument()
                    ms.Position = 0
                    doc.Load(ms)
                    Dim nodeList As XmlNodeList = doc.SelectNodes("/Users/UserItem")
                    For Each node As Object In nodeList
                        ' Only users that parse successfully are kept. Each one's short GUID is
                        ' recorded in SBG.UsersGuids while the MyParams.UsersGUIDs lock is held.
                        Dim Usr As User = SBG.SLC2.GetUserFromXML(node, True)
                        If Not IsNothing(Usr) Then
                            SBG.MyUsersArray.Add(Usr)
                            SyncLock (MyParams.UsersGUIDs)
                                SBG.UsersGuids.Add(Usr.Autorize.ShortGUID)
                            End SyncLock
                        End If
                    Next
                    SyncLock UsersArray
                        ' Clearing, refilling and InitUsersForSearch run in one step under the
                        ' UsersArray lock, so the search data is rebuilt from the new contents.
                        Try : UsersArray.Clear() : UsersArray.AddRange(SBG.MyUsersArray) : InitUsersForSearch() : Catch ex As Exception : ErrorToLog(ex) : End Try
                    End SyncLock
                    ' FilterTime on the main form, when one exists, is set to one minute before
                    ' the current time.
                    If Not IsNothing(MainFRM) Then MainFRM.FilterTime = Now.AddMinutes(-1)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes users from UsersArray by short GUID, one GUID per command part after index 0. A
    ''' command with no parts after the name does nothing.
    ''' </summary>
    Friend Sub Service_REMOVE_USERS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        SyncLock UsersArray
            Try
                ' Example: ["CMD","15","x","22"] removes the users with short GUIDs 15 and 22 and
                ' skips "x". A numeric part that finds no user is also ignored.
                For i = 1 To MyCommand.Length - 1
                    If IsNumeric(MyCommand(i)) Then
                        ' CLng throws on a numeric string outside the Long range. The Catch then
                        ' ends the loop, leaving later GUIDs unprocessed.
                        Dim u As User = FindUSRindexFromShortGUID(CLng(MyCommand(i)), -1)
                        If Not IsNothing(u) Then
                            ' The user is removed from the search data first, then from the list,
                            ' and USERS_TOTAL is refreshed after each removal.
                            DeInitDeletedSearchUser(u)
                            UsersArray.Remove(u)
                            USERS_TOTAL = UsersArray.Count
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replaces PluginsList with the plugins parsed from the plain XML in MyCommand(1). No lock is
    ''' taken.
    ''' </summary>
    Friend Sub Service_PLUGINS_LIST(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim LST = New List(Of Core.Plugin)
                Dim doc As New XmlDocument
                doc.LoadXml(MyCommand(1))
                Dim nodeList As XmlNodeList = doc.SelectNodes("/Plugins/PluginItem")
                For Each node In nodeList
                    Dim ipList As Core.Plugin = SBG.SLC2.GetPluginsFromXML(node, False)
                    If Not IsNothing(ipList) Then
                        LST.Add(ipList)
                    End If
                Next
                ' AddRange copies the plugin references, so clearing LST afterwards does not empty
                ' PluginsList.
                PluginsList.Clear()
                PluginsList.AddRange(LST)
                LST.Clear()
            End If
        Catch ex As Exception : ErrorToLog(ex)
        End Try
    End Sub

End Module
