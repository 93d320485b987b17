Imports System.Xml

Partial Module ServiceConnector_Core

    ''' <summary>
    ''' All StatusItem nodes are parsed into a local list before the lock is taken, so the lock
    ''' covers only the swap. If LoadXml throws, the outer Catch logs it and UsersStatuses keeps its
    ''' old content. A well-formed payload with no StatusItem nodes empties the list.
    ''' </summary>
    Friend Sub Service_STATUSES_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            ' Element 0 is never read, and a command with only that element changes nothing.
            If MyCommand.Length > 1 Then
                Dim U50Tmp As List(Of Settings.UsersStatusesInfo) = New List(Of Settings.UsersStatusesInfo)
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.LoadXml(MyCommand(1))
                Dim xList As XmlNodeList = xmlDoc.SelectNodes("/Statuses/StatusItem")
                For Each node As XmlNode In xList
                    ' A node the converter returns Nothing for is skipped, so one unreadable item
                    ' does not cost the other items.
                    Dim U As Settings.UsersStatusesInfo = SBG.SLC2.GetStatusFromXML(node, False)
                    If Not IsNothing(U) Then
                        U50Tmp.Add(U)
                    End If
                Next
                ' Clear and AddRange run under one lock, so code that locks on the same list never
                ' sees it empty between the two calls.
                SyncLock MyParams.UsersStatuses
                    Try
                        MyParams.UsersStatuses.Clear()
                        MyParams.UsersStatuses.AddRange(U50Tmp)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
                U50Tmp.Clear()
                U50Tmp = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the statuses handler, reading ShortcutItem nodes under a Shortcuts root into
    ''' MyParams.Shortcuts.
    ''' </summary>
    Friend Sub Service_SHORTCUTS_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim U50Tmp As List(Of Settings.ShortcutInfo) = New List(Of Settings.ShortcutInfo)
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.LoadXml(MyCommand(1))
                Dim xList As XmlNodeList = xmlDoc.SelectNodes("/Shortcuts/ShortcutItem")
                For Each node As XmlNode In xList
                    Dim U As Settings.ShortcutInfo = SBG.SLC2.GetShortcutFromXML(node, False)
                    If Not IsNothing(U) Then
                        U50Tmp.Add(U)
                    End If
                Next
                SyncLock MyParams.Shortcuts
                    MyParams.Shortcuts.Clear()
                    Try
                        MyParams.Shortcuts.AddRange(U50Tmp)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
                U50Tmp.Clear()
                U50Tmp = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces FieldsList from FieldItem nodes, as the statuses handler does, and then rebuilds
    ''' the field-based entries of MyParams.Columns from the new list.
    ''' </summary>
    Friend Sub Service_FIELDS_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim U50Tmp As List(Of Settings.Fields) = New List(Of Settings.Fields)
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.LoadXml(MyCommand(1))
                Dim xList As XmlNodeList = xmlDoc.SelectNodes("/Fields/FieldItem")
                For Each node As XmlNode In xList
                    Dim U As Settings.Fields = SBG.SLC2.GetFieldsFromXML(node, False)
                    If Not IsNothing(U) Then
                        U50Tmp.Add(U)
                    End If
                Next
                SyncLock MyParams.FieldsList
                    Try
                        MyParams.FieldsList.Clear()
                        MyParams.FieldsList.AddRange(U50Tmp)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
                U50Tmp.Clear()
                U50Tmp = Nothing
                ' Only columns whose ColumnID is above 999 are removed. The loop runs from the end
                ' so RemoveAt does not shift entries not yet visited. Example: IDs [1, 1000, 2,
                ' 1001] become [1, 2].
                For i = MyParams.Columns.Count - 1 To 0 Step -1
                    If MyParams.Columns(i).ColumnID > 999 Then
                        MyParams.Columns.RemoveAt(i)
                    End If
                Next
                ' One column is appended per field, in FieldsList order. Its header is
                ' Translit(FieldName), FieldName and GUID are passed as well, and the arguments
                ' 76, 80, False, False and True are the same for every field column.
                For i = 0 To MyParams.FieldsList.Count - 1
                    MyParams.Columns.Add(New ColumnInfo(Translit(MyParams.FieldsList(i).FieldName), 76, 80, MyParams.FieldsList(i).FieldName, False, MyParams.FieldsList(i).GUID, False, True))
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_MIKROTIKS_STATES(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim MT_CMD As String() = Split(MyCommand(1), "/*\")
                For Each MT_Item As String In MT_CMD
                    If MT_Item.Length > 0 Then
                        Dim D As String() = Split(MT_Item, "||")
                        Dim z As Integer = -1
                        ' FindTikIndexFromGUID gives an index into ConnectParams, and -1 means no
                        ' match, which is why only z > -1 is used.
                        z = FindTikIndexFromGUID(D(0))
                        If z > -1 Then
                            With MyParams.ConnectParams(z)
                                ' The fields are strings, and any conversion to the property types
                                ' happens on assignment. If a conversion throws, the outer Catch
                                ' ends processing of the whole command, so later records are not
                                ' applied.
                                .LastConnectState = D(1)
                                .ErrText = D(2)
                                .Ver = New Settings.Connection.VerInfo(D(3), D(4))
                                .ActionProz = D(5)
                                .ActionProz2 = D(6)
                                .RedAlert = D(7)
                                ' Fields 8, 10 and 12 each replace one sublist under that
                                ' sublist's own lock. The field is split on "**" and empty entries
                                ' are dropped, so "a**b**" gives [a, b], and an empty field leaves
                                ' the list empty.
                                SyncLock .UserManagerCustomers
                                    Try
                                        .UserManagerCustomers.Clear()
                                        If D(8).Length > 0 Then
                                            Dim Items() As String = Split(D(8), "**")
                                            For Each M As String In Items
                                                If M.Length > 0 Then
                                                    .UserManagerCustomers.Add(M)
                                                End If
                                            Next
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                End SyncLock
                                .FasttrackAlert = D(9)
                                SyncLock .ServerIPList
                                    Try
                                        .ServerIPList.Clear()
                                        If D(10).Length > 0 Then
                                            Dim Items() As String = Split(D(10), "**")
                                            For Each M As String In Items
                                                If M.Length > 0 Then
                                                    .ServerIPList.Add(M)
                                                End If
                                            Next
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                End SyncLock
                                .Enabled = D(11)
                                SyncLock .UserManagerProfiles
                                    Try
                                        .UserManagerProfiles.Clear()
                                        If D(12).Length > 0 Then
                                            Dim Items() As String = Split(D(12), "**")
                                            For Each M As String In Items
                                                If M.Length > 0 Then
                                                    .UserManagerProfiles.Add(M)
                                                End If
                                            Next
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                End SyncLock
                                ' Field 13 is decoded by DateFromBinary. In field 14 every
                                ' BadDecimalSeparator is replaced by GoodDecimalSeparator before
                                ' assignment.
                                .LastReadActivity = DateFromBinary(D(13))
                                .CycleInterval = D(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            End With
                        End If
                    End If
                Next
                ' The global list is rebuilt as the union of all connections' customers, with
                ' IndexOf keeping out duplicates. Both loops run backwards. Example: connection 0
                ' with [a, b] and connection 1 with [b, c] gives [c, b, a].
                SyncLock MyParams.UserManagerCustomers
                    Try
                        MyParams.UserManagerCustomers.Clear()
                        For C = MyParams.ConnectParams.Count - 1 To 0 Step -1
                            For U = MyParams.ConnectParams(C).UserManagerCustomers.Count - 1 To 0 Step -1
                                If Not MyParams.UserManagerCustomers.IndexOf(MyParams.ConnectParams(C).UserManagerCustomers(U)) >= 0 Then
                                    MyParams.UserManagerCustomers.Add(MyParams.ConnectParams(C).UserManagerCustomers(U))
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock

            End If
            ' This part and the BadTiks part run outside the MyCommand.Length > 1 block. Element 2
            ' must be exactly two numeric parts joined by "|". For example, "12|34" gives {12,
            ' 34}, while "12", "1|2|3" or "x|4" give {-1, -1}.
            If MyCommand(2).Length > 2 Then
                Dim CMD2Tmp() As String = MyCommand(2).Split("|"c)
                If CMD2Tmp.Length = 2 Then
                    If IsNumeric(CMD2Tmp(0)) And IsNumeric(CMD2Tmp(1)) Then
                        MyParams.DoubledMikroTiks = {CLng(CMD2Tmp(0)), CLng(CMD2Tmp(1))}
                    Else
                        MyParams.DoubledMikroTiks = {-1, -1}
                    End If
                Else
                    MyParams.DoubledMikroTiks = {-1, -1}
                End If
            Else
                MyParams.DoubledMikroTiks = {-1, -1}
            End If

            ' BadTiks is always cleared. It is refilled only when element 3 is longer than three
            ' characters, one entry per CRLF-separated line, and empty lines stay as empty
            ' strings.
            MyParams.BadTiks.Clear()
            If MyCommand(3).Length > 3 Then
                MyParams.BadTiks.AddRange(Split(MyCommand(3), vbCrLf))
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_LANS_STATES(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim MT_CMD As String() = Split(MyCommand(1), "/*\")
                Dim LT As Settings.LanListInfo
                For Each MT_Item As String In MT_CMD
                    If MT_Item.Length > 0 Then
                        Dim D As String() = Split(MT_Item, "||")
                        LT = FindLanIndex2(D(0))
                        If Not IsNothing(LT) Then
                            LT.CurDayTraffic = D(1)
                            LT.CurDayTrafficOut = D(2)
                            LT.CurMonthTraffic = D(3)
                            LT.CurMonthTrafficOut = D(4)
                            LT.Traffic = D(5)
                            LT.TrafficOut = D(6)
                        End If
                    End If
                Next
                UpdStatic()
                SyncLock MyParams.NoBillSimpleQueue
                    Try
                        MyParams.NoBillSimpleQueue.Clear()
                        ' The empty string is added first, so the merged list always begins with
                        ' "". Because IndexOf then finds it, an empty entry from a connection is
                        ' not added a second time.
                        MyParams.NoBillSimpleQueue.Add("")
                        ' Example: connection 0 with [q1] and connection 1 with [q2, q1] are
                        ' walked backwards and give ["", q1, q2].
                        For C = MyParams.ConnectParams.Count - 1 To 0 Step -1
                            For U = MyParams.ConnectParams(C).NoBillSimpleQueue.Count - 1 To 0 Step -1
                                If Not MyParams.NoBillSimpleQueue.IndexOf(MyParams.ConnectParams(C).NoBillSimpleQueue(U)) >= 0 Then
                                    MyParams.NoBillSimpleQueue.Add(MyParams.ConnectParams(C).NoBillSimpleQueue(U))
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Element 1 holds entries separated by "/\", each of the form "first||second". Entries with
    ''' fewer than two parts are skipped, and parts after the second are ignored. Example: "a||x/\b"
    ''' adds a single entry built from "a" and "x".
    ''' </summary>
    Friend Sub Service_SERIES_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.SeriesComment
                    Try
                        ' The list is cleared before the length check, so an empty element 1
                        ' leaves SeriesComment empty.
                        MyParams.SeriesComment.Clear()
                        If MyCommand(1).Length > 0 Then
                            Dim D() As String = Split(MyCommand(1), "/\")
                            For Each DI As String In D
                                Dim DII() As String = Split(DI, "||")
                                If DII.Length > 1 Then
                                    MyParams.SeriesComment.Add(New Settings.SeriesCommentInfo(DII(0), DII(1)))
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the statuses handler, parsing happens inside the lock (before Clear, as there). If
    ''' the XML fails to load, the exception is logged here and the old Reservings are kept.
    ''' </summary>
    Friend Sub Service_RESERV_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.Reservings
                    Try
                        Dim U50Tmp As List(Of Settings.ReservingInfo) = New List(Of Settings.ReservingInfo)
                        Dim xmlDoc As XmlDocument = New XmlDocument()
                        xmlDoc.LoadXml(MyCommand(1))
                        ' The root element is ReservingItems with ReservingItem children, and a
                        ' node the converter returns Nothing for is skipped.
                        Dim xList As XmlNodeList = xmlDoc.SelectNodes("/ReservingItems/ReservingItem")
                        For Each node As XmlNode In xList
                            Dim U As Settings.ReservingInfo = SBG.SLC2.GetReservingFromXML(node, False)
                            If Not IsNothing(U) Then
                                U50Tmp.Add(U)
                            End If
                        Next
                        MyParams.Reservings.Clear()
                        MyParams.Reservings.AddRange(U50Tmp)
                        U50Tmp.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the reservations handler. DelayedPayItem nodes under a DelayedPaysItems root are
    ''' parsed while the DelayedPays lock is held, and the list is replaced only after every node is
    ''' read. A LoadXml failure is logged and leaves the list as it was.
    ''' </summary>
    Friend Sub Service_DELAYED_FEE_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.DelayedPays
                    Try
                        Dim U50Tmp As List(Of Settings.DelayedFeeInfo) = New List(Of Settings.DelayedFeeInfo)
                        Dim xmlDoc As XmlDocument = New XmlDocument()
                        xmlDoc.LoadXml(MyCommand(1))
                        Dim xList As XmlNodeList = xmlDoc.SelectNodes("/DelayedPaysItems/DelayedPayItem")
                        For Each node As XmlNode In xList
                            Dim U As Settings.DelayedFeeInfo = SBG.SLC2.GetDelayedPayFromXML(node, False)
                            If Not IsNothing(U) Then
                                U50Tmp.Add(U)
                            End If
                        Next
                        MyParams.DelayedPays.Clear()
                        MyParams.DelayedPays.AddRange(U50Tmp)
                        U50Tmp.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the reservations handler, for TurboItem nodes under a TurbosItems root.
    ''' MyParams.Turbos stays locked from parsing to replacement, and a load failure keeps the old
    ''' entries.
    ''' </summary>
    Friend Sub Service_TURBOS_LIST(SBG As ServiceConnector, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                SyncLock MyParams.Turbos
                    Try
                        Dim U50Tmp As List(Of Settings.TurboInfo) = New List(Of Settings.TurboInfo)
                        Dim xmlDoc As XmlDocument = New XmlDocument()
                        xmlDoc.LoadXml(MyCommand(1))
                        Dim xList As XmlNodeList = xmlDoc.SelectNodes("/TurbosItems/TurboItem")
                        For Each node As XmlNode In xList
                            Dim U As Settings.TurboInfo = SBG.SLC2.GetTurboFromXML(node, False)
                            If Not IsNothing(U) Then
                                U50Tmp.Add(U)
                            End If
                        Next
                        MyParams.Turbos.Clear()
                        MyParams.Turbos.AddRange(U50Tmp)
                        U50Tmp.Clear()
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
