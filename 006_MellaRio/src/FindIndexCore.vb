Module FindIndexCore
    ''' <summary>
    ''' Time of the last rebuild of the sorted user search list triggered by
    ''' FastFindUSRindexFromShortGUID. It starts at module load, so a rebuild can first happen 30
    ''' seconds after that; it is only read and written while MyParams.UsersGUIDs is locked.
    ''' </summary>
    Friend LastReinitUsersForSerach As Date = Now

#Region "Find Index"

    ''' <summary>
    ''' Returns the RenameData entry whose ObjName equals ObjName exactly (case-sensitive). Because
    ''' the scan runs from the end, the entry added last wins when names repeat; Nothing comes back
    ''' when there is no match or when the scan throws, in which case the exception is logged first.
    ''' </summary>
    Public Function FindRenamedItem(ObjName As String) As Settings.RenameInfo
        Try

            Dim i As Integer

            For i = MyParams.RenameData.Count - 1 To 0 Step -1

                If MyParams.RenameData.Item(i).ObjName = ObjName Then
                    Return MyParams.RenameData(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Искал в иконках расширение файла
    ''' </summary>
    Friend Function FindShellIcon(Extension As String) As Icon
        ' The extension is upper-cased before comparing, but the stored Extension values are
        ' compared as they are, so only entries stored in upper case can match; for example "txt"
        ' is looked up as "TXT". Nothing is returned when nothing matches or on error.
        Try
            Extension = Extension.ToUpper
            For I2 = IconsAndExtensions.Count - 1 To 0 Step -2
                If IconsAndExtensions(I2).Extension = Extension Then
                    Return IconsAndExtensions(I2).Ico
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the speed-test record with this GUID, or Nothing; the last stored match wins if
    ''' GUIDs repeat.
    ''' </summary>
    Public Function FindSpeedTestFromGUID(GUID As Long) As Settings.SpeedTestInfo
        Try

            For i = MyParams.SpeedTest.Count - 1 To 0 Step -1
                If MyParams.SpeedTest.Item(i).GUID = GUID Then
                    Return MyParams.SpeedTest.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the money account with this GUID, or Nothing when absent or on a logged error.
    ''' </summary>
    Public Function FindMoneyAccountFromGUID(GUID As Long) As Settings.MoneyAccountInfo
        Try

            For i = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                If MyParams.MoneyAccounts.Item(i).GUID = GUID Then
                    Return MyParams.MoneyAccounts.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive name lookup: both the argument and each stored Name are upper-cased, so
    ''' "Cash" and "CASH" find the same account.
    ''' </summary>
    Public Function FindMoneyAccountFromName(Name As String) As Settings.MoneyAccountInfo
        Try
            Name = Name.ToUpper
            For i = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                If MyParams.MoneyAccounts.Item(i).Name.ToUpper = Name Then
                    Return MyParams.MoneyAccounts.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every payment whose PaymentType equals PaymentID. Because the scan runs from the
    ''' end, the result lists them in reverse storage order; for example payments stored as A, B, C
    ''' of the same type come back as C, B, A. An empty list means none matched, while Nothing means
    ''' the scan threw.
    ''' </summary>
    Friend Function GetPaymentsByType(PaymentID As Settings.PaymentTypeID) As List(Of Settings.PaymentTypeInfo)
        Try
            Dim FindPayments As New List(Of Settings.PaymentTypeInfo)
            For I = MyParams.Payments.Count - 1 To 0 Step -1
                Dim PayOBJ As Settings.PaymentTypeInfo = MyParams.Payments(I)
                If PayOBJ.PaymentType = PaymentID Then FindPayments.Add(PayOBJ)
            Next
            Return FindPayments
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the configured payment with this GUID, or Nothing. Each item is read once into a
    ''' local so the comparison and the returned object are the same reference.
    ''' </summary>
    Friend Function FindPaymentByGUID(GUID As Long) As Settings.PaymentTypeInfo
        Try
            Dim i As Integer

            For i = MyParams.Payments.Count - 1 To 0 Step -1
                Dim PTI As Settings.PaymentTypeInfo = MyParams.Payments.Item(i)
                If PTI.GUID = GUID Then Return PTI
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Builds a plugin list through GetPayPlugins on every call and returns the last plugin whose
    ''' ID equals the payment-type value, so each lookup pays the cost of building that list;
    ''' Nothing when none matches.
    ''' </summary>
    Friend Function FindPaymentByType(PayTypeID As Settings.PaymentTypeID, MenuObj As MenuForm) As Plugin
        Try

            Dim i As Integer

            Dim pl = GetPayPlugins(False, True, MenuObj, -1)
            For i = pl.Count - 1 To 0 Step -1
                Dim PTI As Plugin = pl.Item(i)
                If PTI.ID = PayTypeID Then Return PTI
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Both conditions must hold: PaymentType must match and Name must be equal exactly, case
    ''' included. A payment with the same name under another type is not returned.
    ''' </summary>
    Friend Function FindPaymentByName(Name As String, PaymentType As Settings.PaymentTypeID) As Settings.PaymentTypeInfo
        Try

            Dim i As Integer

            For i = MyParams.Payments.Count - 1 To 0 Step -1
                Dim PTI As Settings.PaymentTypeInfo = MyParams.Payments.Item(i)
                If PTI.PaymentType = PaymentType AndAlso PTI.Name = Name Then Return PTI
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the column object, not a position, whose ColumnID equals Tag; Nothing when no column
    ''' carries that ID.
    ''' </summary>
    Public Function FindColIndexFromTag2(Tag As Long) As ColumnInfo
        Try

            Dim i As Integer

            For i = MyParams.Columns.Count - 1 To 0 Step -1

                If MyParams.Columns.Item(i).ColumnID = Tag Then
                    Return MyParams.Columns(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Resolves the user's DHCP pool through the tariff. A tariff with an empty name yields 0
    ''' straight away; otherwise LinkedPoolGUID is turned into a list position by
    ''' FindDHCPPoolIndexFromGUID and the GUID at that position is returned. A link to a pool that
    ''' is no longer in the list gives T = -1, so the result stays 0.
    ''' </summary>
    Public Function FindDHCPPoolGUIDFromClient(Usr As User) As Long
        Dim T As Integer
        T = -1
        Dim Sel As Long = 0
        Try

            If Usr.Billing.Tarif.Name.Length > 0 Then
                T = FindDHCPPoolIndexFromGUID(Usr.Billing.Tarif.LinkedPoolGUID)
                If T > -1 Then Sel = MyParams.DHCPPools.Item(T).GUID
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Sel
    End Function

    ''' <summary>
    ''' Upper-cases the requested name and compares it with PoolNameUP, so it finds a pool only if
    ''' PoolNameUP already holds the upper-cased name. FindPoolIndexFromName further down compares
    ''' PoolName exactly.
    ''' </summary>
    Public Function FindDHCPPoolIndexFromName(PoolName As String) As DHCPpool
        Try

            PoolName = PoolName.ToUpper
            For i = MyParams.DHCPPools.Count - 1 To 0 Step -1
                Dim TI As DHCPpool = MyParams.DHCPPools.Item(i)
                If TI.PoolNameUP = PoolName Then
                    Return TI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' TikInd must be a valid position in ConnectParams; any other value returns Nothing without
    ''' logging. A valid position resolves that connection's BlockTarifGUID through
    ''' FindTarifIndexFromGUID, which gives Nothing when no tariff carries that GUID.
    ''' </summary>
    Public Function FindBlockTarif(TikInd As Integer) As Settings.TarifInfo
        If TikInd > -1 And TikInd < MyParams.ConnectParams.Count Then
            Return FindTarifIndexFromGUID(MyParams.ConnectParams.Item(TikInd).BlockTarifGUID)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Has no Try block, so an exception, for example from a Nothing Usr, reaches the caller.
    ''' Nothing entries inside ScheduledPaying are skipped rather than compared.
    ''' </summary>
    Public Function FindScheduledPayFromGUID(Usr As User, GUID As Integer) As User.BillingInfo.ScheduledPayingInfo
        For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
            Dim SPI As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(i)
            If IsNothing(SPI) Then Continue For
            If SPI.GUID = GUID Then
                Return SPI
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same search as FindScheduledPayFromGUID, but over a money account's ScheduledPaying list,
    ''' which holds the same ScheduledPayingInfo type as a user's.
    ''' </summary>
    Public Function FindScheduledPayFromGUID2(MoneyAcc As Settings.MoneyAccountInfo, GUID As Integer) As User.BillingInfo.ScheduledPayingInfo
        For i = MoneyAcc.ScheduledPaying.Count - 1 To 0 Step -1
            Dim SPI As User.BillingInfo.ScheduledPayingInfo = MoneyAcc.ScheduledPaying.Item(i)
            If IsNothing(SPI) Then Continue For
            If SPI.GUID = GUID Then
                Return SPI
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the list position of the selling point with this GUID, or -1.
    ''' FindSellingPointIndexFromGUID2 below returns the object instead.
    ''' </summary>
    Public Function FindSellingPointIndexFromGUID(GUID As Long) As Integer
        Try

            For i = MyParams.SellingPoints.Count - 1 To 0 Step -1

                If MyParams.SellingPoints.Item(i).GUID = GUID Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function
    ''' <summary>
    ''' Object form of FindSellingPointIndexFromGUID: same GUID match, returning the item or
    ''' Nothing.
    ''' </summary>
    Public Function FindSellingPointIndexFromGUID2(GUID As Long) As Settings.SellingPointInfo
        Try

            For i = MyParams.SellingPoints.Count - 1 To 0 Step -1

                If MyParams.SellingPoints.Item(i).GUID = GUID Then
                    Return MyParams.SellingPoints.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Reloads the Liqpay list through ReadLiqpays before every search, so the returned position
    ''' refers to the list as just read; NowClosing is handed to that reader by reference and may
    ''' come back changed. Names are compared case-insensitively, and -1 means no match or an error.
    ''' </summary>
    Public Function FindLiqpayFromName(LiqpayName As String, ByRef NowClosing As Boolean) As Integer
        Try

            ReadLiqpays(Nothing, NowClosing)

            LiqpayName = LiqpayName.ToUpper
            For i = MyParams.Liqpays.Count - 1 To 0 Step -1
                If MyParams.Liqpays.Item(i).Name.ToUpper = LiqpayName Then
                    Return i
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Like FindLiqpayFromName, it refreshes the list with ReadLiqpays first and then matches by
    ''' GUID, returning the position or -1.
    ''' </summary>
    Public Function FindLiqpayFromGUID(GUID As Long, ByRef NowClosing As Boolean) As Integer
        Try

            ReadLiqpays(Nothing, NowClosing)

            For i = MyParams.Liqpays.Count - 1 To 0 Step -1
                If MyParams.Liqpays.Item(i).GUID = GUID Then
                    Return i
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Refreshes the Yandex list through ReadYandexes before searching, then compares upper-cased
    ''' names; returns the position or -1.
    ''' </summary>
    Public Function FindYandexFromName(YandexName As String, ByRef NowClosing As Boolean) As Integer
        Try

            ReadYandexes(Nothing, NowClosing)

            YandexName = YandexName.ToUpper
            For i = MyParams.Yandexes.Count - 1 To 0 Step -1
                If MyParams.Yandexes.Item(i).Name.ToUpper = YandexName Then
                    Return i
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Refreshes the Yandex list through ReadYandexes, then returns the position whose GUID
    ''' matches, or -1.
    ''' </summary>
    Public Function FindYandexFromGUID(GUID As Long, ByRef NowClosing As Boolean) As Integer
        Try

            ReadYandexes(Nothing, NowClosing)

            For i = MyParams.Yandexes.Count - 1 To 0 Step -1
                If MyParams.Yandexes.Item(i).GUID = GUID Then
                    Return i
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Returns the position, not the pool, of the DHCP pool with this GUID;
    ''' FindDHCPPoolGUIDFromClient uses this position to read the pool back.
    ''' </summary>
    Public Function FindDHCPPoolIndexFromGUID(GUID As Long) As Integer
        Try

            For i = MyParams.DHCPPools.Count - 1 To 0 Step -1

                If MyParams.DHCPPools.Item(i).GUID = GUID Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Matches against each trigger's NameUP after upper-casing the request, so NameUP must hold
    ''' the upper-cased name; returns the position or -1.
    ''' </summary>
    Public Function FindTriggerIndexFromName(TriggerName As String) As Integer
        Try

            TriggerName = TriggerName.ToUpper

            For i = MyParams.Triggers.Count - 1 To 0 Step -1
                If MyParams.Triggers.Item(i).NameUP = TriggerName Then
                    Return i
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Returns the TriggerInfo itself, not a position, for the given GUID, or Nothing.
    ''' </summary>
    Public Function FindTriggerIndexFromGUID(GUID As Long) As Settings.TriggerInfo
        Try

            For i = MyParams.Triggers.Count - 1 To 0 Step -1
                Dim TI As Settings.TriggerInfo = MyParams.Triggers.Item(i)
                If TI.GUID = GUID Then
                    Return TI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the turbo record with this GUID, or Nothing.
    ''' </summary>
    Public Function FindTurboFromGUID(GUID As Long) As Settings.TurboInfo
        Try

            For i = MyParams.Turbos.Count - 1 To 0 Step -1
                Dim TI As Settings.TurboInfo = MyParams.Turbos.Item(i)
                If TI.GUID = GUID Then
                    Return TI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the delayed-payment record with this GUID, or Nothing.
    ''' </summary>
    Public Function FindDelayedPayFromGUID(GUID As Long) As Settings.DelayedFeeInfo
        Try

            For i = MyParams.DelayedPays.Count - 1 To 0 Step -1
                Dim TI As Settings.DelayedFeeInfo = MyParams.DelayedPays.Item(i)
                If TI.GUID = GUID Then
                    Return TI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the reservation with this GUID, or Nothing.
    ''' </summary>
    Public Function FindReservationFromGUID(GUID As Long) As Settings.ReservingInfo
        Try
            For i = MyParams.Reservings.Count - 1 To 0 Step -1
                Dim TI As Settings.ReservingInfo = MyParams.Reservings.Item(i)
                If TI.GUID = GUID Then
                    Return TI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Ищу индекс Турбо по имени
    ''' </summary>
    Public Function FindTurboFromName(Name As String) As Integer
        ' Exact, case-sensitive name comparison; returns the position of the last turbo with that
        ' name, or -1.
        Try

            For i = MyParams.Turbos.Count - 1 To 0 Step -1

                If MyParams.Turbos.Item(i).Name = Name Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс обещанного платежа по имени
    ''' </summary>
    Public Function FindDelayedPayFromName(Name As String) As Integer
        ' Exact, case-sensitive name comparison over DelayedPays; returns the position or -1.
        Try

            For i = MyParams.DelayedPays.Count - 1 To 0 Step -1

                If MyParams.DelayedPays.Item(i).Name = Name Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс сервера телнет по GUID
    ''' </summary>
    Public Function FindTelnetIndexFromGUID(GUID As Long) As Integer
        ' Any GUID below 10000 returns -1 before the list is touched, so telnet entries are never
        ' found by such small values even if one is stored.
        Try
            If GUID < 10000 Then Return -1
            For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                If MyParams.MyTelnetConnections.Item(i).GUID = GUID Then
                    Return i
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Поиск телнет по GUID
    ''' </summary>
    Public Function FindTelnetFromGUID(GUID As Long) As Settings.TelnetConnectionInfo
        ' Applies the same below-10000 cut-off as FindTelnetIndexFromGUID and returns the
        ' connection object instead of its position.
        Try
            If GUID < 10000 Then Return Nothing
            For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                If MyParams.MyTelnetConnections.Item(i).GUID = GUID Then
                    Return MyParams.MyTelnetConnections(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу индекс сервера телнет
    ''' </summary>
    Public Function FindTelnetIndex(TelnetID As String) As Integer

        ' The key is rebuilt from each entry as IP & ":" & Port and compared as a string; an entry
        ' with IP a.b.c.d and Port 23 matches only "a.b.c.d:23", with no trimming or case folding.
        ' There is no Try block, so errors reach the caller.
        For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1

            If (MyParams.MyTelnetConnections.Item(i).IP & ":" & MyParams.MyTelnetConnections.Item(i).Port) = TelnetID Then
                Return i
            End If

        Next

        Return -1

    End Function

    Public Function FindTelnetIndex2(TelnetID As String) As Settings.TelnetConnectionInfo

        ' Same IP:Port key match as FindTelnetIndex, returning the connection object or Nothing.
        For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1

            If (MyParams.MyTelnetConnections.Item(i).IP & ":" & MyParams.MyTelnetConnections.Item(i).Port) = TelnetID Then
                Return MyParams.MyTelnetConnections.Item(i)
            End If

        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Ищем телнет настройки по имени кроссировки
    ''' </summary>
    Public Function FindTelnetIndexFromName(TelnetName As String) As Settings.TelnetConnectionInfo

        ' Exact name match over the telnet connections; there is no Try block, so an exception
        ' reaches the caller.
        For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
            Dim MyInfo As Settings.TelnetConnectionInfo

            MyInfo = MyParams.MyTelnetConnections.Item(i)

            If MyInfo.Name = TelnetName Then
                Return MyInfo
            End If


        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the last user in UsersArray whose Billing.MasterGUID equals GUID; only one user is
    ''' returned even if several share that master.
    ''' </summary>
    Public Function FindClientLinkedToMasterGUID(GUID As Long) As User
        Try
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim CL As User = UsersArray(i)
                If CL.Billing.MasterGUID = GUID Then
                    Return CL
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindGroupIndex(Name As String) As Settings.GroupInfo

        Try
            ' An empty name returns Nothing before any scan; otherwise the upper-cased name is
            ' compared with each group's NameUP.
            If Name.Length < 1 Then Return Nothing
            Name = Name.ToUpper

            For i = MyParams.Groups.Count - 1 To 0 Step -1
                Dim Grp As Settings.GroupInfo = MyParams.Groups(i)
                If Grp.NameUP = Name Then
                    Return MyParams.Groups.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Circular scan: it starts at StartIndex, runs to the end, then wraps round from 0 up to
    ''' StartIndex - 1, so every group is checked once. For example, with 10 groups and StartIndex 7
    ''' the order is 7, 8, 9, 0, 1 … 6. A StartIndex outside the list is reset to 0, and a Nothing
    ''' Groups argument falls back to MyParams.Groups.
    ''' </summary>
    Public Function FindGroupIndexFromGUID(GUID As Long, Optional StartIndex As Integer = 0, Optional Groups As List(Of Settings.GroupInfo) = Nothing) As Settings.GroupInfo
        Try

            If IsNothing(Groups) Then Groups = MyParams.Groups

            If StartIndex >= Groups.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0

            For i = StartIndex To Groups.Count - 1
                Dim GrI As Settings.GroupInfo = Groups.Item(i)

                If GrI.GUID = GUID Then
                    Return GrI
                End If

            Next

            For i = 0 To StartIndex - 1

                Dim GrI As Settings.GroupInfo = Groups.Item(i)
                If GrI.GUID = GUID Then
                    Return GrI
                End If

            Next


        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Ищу индекс сценария
    ''' </summary>
    Public Function FindScriptFromGUID(GUID As Long) As Integer
        ' Returns the position of the script with this GUID, or -1; FindScriptFromGUID2 returns
        ' the ScriptInfo itself.
        Try

            For i = MyParams.ScriptsList.Count - 1 To 0 Step -1

                If MyParams.ScriptsList.Item(i).GUID = GUID Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Returns the network-activity master with this GUID, or Nothing. ErrorToLog is called here
    ''' with an extra third argument, unlike most lookups in this module.
    ''' </summary>
    Public Function FindNetworkActivityMasterFromGUID(GUID As Long) As Settings.NetActivityMasterInfo
        Try
            For i = MyParams.NetActivityMasters.Count - 1 To 0 Step -1
                Dim TICM As Settings.NetActivityMasterInfo = MyParams.NetActivityMasters.Item(i)
                If TICM.GUID = GUID Then
                    Return TICM
                End If
            Next


        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the tickets master with this GUID, or Nothing.
    ''' </summary>
    Public Function FindMasterFromGUID(GUID As Long) As Settings.MasterInfo

        Try

            For i = MyParams.TicketsMasters.Count - 1 To 0 Step -1

                If MyParams.TicketsMasters.Item(i).GUID = GUID Then
                    Return MyParams.TicketsMasters.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' When WithSystemTypes is set, IDs 0, 1 and 2 name three built-in ticket types that are not
    ''' stored in TicketsTypes, and higher IDs are shifted down by 2 before the stored list is
    ''' searched; without the flag the ID is matched as given.
    ''' </summary>
    Public Function FindTicketTypeByID(ID As Long, Optional WithSystemTypes As Boolean = False) As Settings.TicketsTypeInfo

        Try
            If WithSystemTypes Then
                If ID < 3 Then
                    ' The three old-style time settings are placed in an array so that the type ID
                    ' can pick its time: ID 0 takes OldTicketsRemontTime, 1 takes
                    ' OldTicketsConnectTime and 2 takes OldTicketsOtherTime.
                    Dim MyTimes() As Integer = {MyParams.OldTicketsRemontTime, MyParams.OldTicketsConnectTime, MyParams.OldTicketsOtherTime}
                    Dim MyItemID As Integer = ID

                    ' A new TicketsTypeInfo is built on every call for a built-in type, with its
                    ' name from the string table at 1649 + ID and its visibility from
                    ' OldTicketsVisible at the same ID, so changing the returned object does not
                    ' change any stored list.
                    Dim SystemItem As New Settings.TicketsTypeInfo(MyItemID, Strings(1649 + MyItemID), MyTimes(MyItemID), MyParams.OldTicketsVisible(MyItemID))
                    Return SystemItem
                Else
                    ' Stored types sit after the three built-in ones in this numbering, so for
                    ' example ID 5 looks up the stored type whose ID is 3.
                    ID -= 2
                End If
            End If

            For i = MyParams.TicketsTypes.Count - 1 To 0 Step -1
                Dim TT As Settings.TicketsTypeInfo = MyParams.TicketsTypes.Item(i)
                If TT.ID = ID Then
                    Return TT
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' When WithSystemTypes is set, the name is first checked against the three built-in type
    ''' names; a hit builds a fresh TicketsTypeInfo and sets ThisIsSystemTypes to True. That flag is
    ''' never set back to False here, so callers should start it at False. Otherwise the stored
    ''' types are searched by exact name.
    ''' </summary>
    Public Function FindTicketTypeByName(Name As String, Optional WithSystemTypes As Boolean = False, Optional ByRef ThisIsSystemTypes As Boolean = False) As Settings.TicketsTypeInfo

        Try

            If WithSystemTypes Then
                Dim SysTypes As New List(Of String) From {Strings(1649), Strings(1650), Strings(1651)}
                ' IndexOf on the three built-in names gives 0, 1 or 2, and that position is used
                ' directly as the type ID, as the index into the time array and as the
                ' OldTicketsVisible index, matching the numbering in FindTicketTypeByID.
                Dim SysTypeInd As Integer = SysTypes.IndexOf(Name)
                If SysTypeInd > -1 Then
                    ThisIsSystemTypes = True
                    Dim MyTimes() As Integer = {MyParams.OldTicketsRemontTime, MyParams.OldTicketsConnectTime, MyParams.OldTicketsOtherTime}
                    Dim SystemItem As New Settings.TicketsTypeInfo(SysTypeInd, Strings(1649 + SysTypeInd), MyTimes(SysTypeInd), MyParams.OldTicketsVisible(SysTypeInd))
                    Return SystemItem
                End If
            End If

            For i = MyParams.TicketsTypes.Count - 1 To 0 Step -1
                Dim TT As Settings.TicketsTypeInfo = MyParams.TicketsTypes.Item(i)
                If TT.Name = Name Then
                    Return TT
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' An empty FIO returns Nothing. Otherwise both the request and each master's FIO2 are trimmed
    ''' and upper-cased, so " ivanov " matches a stored "Ivanov".
    ''' </summary>
    Public Function FindMasterFromName(FIO As String) As Settings.MasterInfo

        Try
            If FIO.Length > 0 Then
                FIO = FIO.ToUpper.Trim

                For i = MyParams.TicketsMasters.Count - 1 To 0 Step -1

                    If MyParams.TicketsMasters.Item(i).FIO2.ToUpper.Trim = FIO Then
                        Return MyParams.TicketsMasters.Item(i)
                    End If

                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Compares each plugin's ID with the value passed in as GUID; returns the last matching plugin
    ''' or Nothing.
    ''' </summary>
    Public Function FindPluginFromID(GUID As Long) As Plugin
        Try
            For i = PluginsList.Count - 1 To 0 Step -1
                Dim SI As Plugin = PluginsList.Item(i)
                If SI.ID = GUID Then
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Object form of FindScriptFromGUID: returns the ScriptInfo with this GUID, or Nothing.
    ''' </summary>
    Public Function FindScriptFromGUID2(GUID As Long) As ScriptInfo
        Try
            For i = MyParams.ScriptsList.Count - 1 To 0 Step -1
                Dim SI As ScriptInfo = MyParams.ScriptsList.Item(i)
                If SI.GUID = GUID Then
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу индекс сценария по имени
    ''' </summary>
    Public Function FindScriptFromName(Name As String) As Integer

        ' Case-insensitive name search over ScriptsList; returns the position or -1.
        Try
            Name = Name.ToUpper

            For i = MyParams.ScriptsList.Count - 1 To 0 Step -1

                If MyParams.ScriptsList.Item(i).Name.ToUpper = Name Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Ищу сценарий по имени
    ''' </summary>
    Public Function FindScriptFromName2(Name As String) As ScriptInfo

        ' Same case-insensitive name match as FindScriptFromName, returning the ScriptInfo or
        ' Nothing.
        Try
            Name = Name.ToUpper
            For i = MyParams.ScriptsList.Count - 1 To 0 Step -1
                If MyParams.ScriptsList.Item(i).Name.ToUpper = Name Then
                    Return MyParams.ScriptsList.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Ищет индекс в списке запретов
    ''' </summary>
    Public Function FindDenyIndex(GUID As Long) As Integer

        ' Returns the deny-list position for this GUID, or -1. A String argument resolves to the
        ' other FindDenyIndex overload, which matches by name instead.
        Try

            For i = MyParams.DenyList.Count - 1 To 0 Step -1

                If MyParams.DenyList.Item(i).GUID = GUID Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Ищет элемент в списке запретов
    ''' </summary>
    Public Function FindDenyIndex2(GUID As Long) As Settings.DenyListInfo

        ' Object form of the GUID deny-list search: returns the DenyListInfo or Nothing.
        Try

            For i = MyParams.DenyList.Count - 1 To 0 Step -1

                If MyParams.DenyList.Item(i).GUID = GUID Then
                    Return MyParams.DenyList.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Поиск поля в пользователе
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function FindFieldInList(Fields As List(Of User.PersonalInfo2.FieldsAndValues), GUID As Long) As User.PersonalInfo2.FieldsAndValues
        ' Extension over a field list: finds the field with this FieldGUID, scanning from the end.
        ' A Stock-typed field counts only when its FieldValue is an array; otherwise the search
        ' goes on to earlier entries. Nothing is returned when nothing qualifies or on error.
        Try
            For i = Fields.Count - 1 To 0 Step -1
                Dim PDI As User.PersonalInfo2.FieldsAndValues = Fields.Item(i)
                If PDI.FieldGUID = GUID Then
                    ' A Stock field whose value is not an array is passed over, so an older entry
                    ' with the same FieldGUID that does hold an array can still be returned.
                    If PDI.FieldType = FieldTypeInfo.Stock Then If IsArray(PDI.FieldValue) = False Then Continue For
                    Return PDI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Поиск поля в пользователе
    ''' </summary>
    Public Function FindFieldInUser(Usr As User, GUID As Long) As User.PersonalInfo2.FieldsAndValues
        ' Matches by FieldGUID, like FindFieldInList but over the user's own fields and without
        ' the Stock array condition.
        Try
            For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                Dim PDI As User.PersonalInfo2.FieldsAndValues = Usr.PersonalInfo.Fields.Item(i)
                If PDI.FieldGUID = GUID Then
                    Return PDI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike FindFieldInUser, this compares each entry's own GUID, not its FieldGUID, and returns
    ''' the position in Usr.PersonalInfo.Fields or -1.
    ''' </summary>
    Public Function FindFieldInUser2(Usr As User, GUID As Long) As Integer
        Try
            For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                Dim SI As User.PersonalInfo2.FieldsAndValues = Usr.PersonalInfo.Fields.Item(i)
                If SI.GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу элемент на складе по GUID
    ''' </summary>
    Public Function FindStockItems(GUID As Long) As Settings.StockItemInfo
        ' Returns the stock item with this GUID, or Nothing.
        Try
            For i = MyParams.StockItems.Count - 1 To 0 Step -1
                Dim SI As Settings.StockItemInfo = MyParams.StockItems.Item(i)
                If SI.GUID = GUID Then
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the field definition with this GUID and writes its position into Ind. Ind is left
    ''' unchanged on a miss, so callers should start it at -1.
    ''' </summary>
    Public Function FindFields(GUID As Long, Optional ByRef Ind As Integer = -1) As Settings.Fields
        Try
            For i = MyParams.FieldsList.Count - 1 To 0 Step -1
                Dim FI As Settings.Fields = MyParams.FieldsList.Item(i)
                If FI.GUID = GUID Then
                    Ind = i
                    Return FI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Exact, case-sensitive FieldName match over the field definitions; returns the definition or
    ''' Nothing.
    ''' </summary>
    Public Function FindFields2(FieldName As String) As Settings.Fields
        Try

            For i = MyParams.FieldsList.Count - 1 To 0 Step -1
                Dim FI As Settings.Fields = MyParams.FieldsList.Item(i)
                If FI.FieldName = FieldName Then
                    Return FI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks for another user already holding Search, compared case-insensitively, in the field
    ''' defined by DstField. It returns the first clashing field value found, or Nothing when the
    ''' value is free. WhiteGUID excludes one specific field entry by its GUID.
    ''' </summary>
    Public Function FindUniqueInUserFields(Usr As User, DstField As Settings.Fields, Search As String, Optional WhiteGUID As Long = -1) As User.PersonalInfo2.FieldsAndValues
        Try

            ' The users are copied into a private list while UsersArray is locked, so the nested
            ' scan below runs on a snapshot and does not hold the lock.
            Dim _UsersArray As New List(Of User)
            SyncLock UsersArray
                _UsersArray.AddRange(UsersArray)
            End SyncLock
            ' A Nothing Usr is replaced by a fresh User so that the self-exclusion test below can
            ' still read a ShortGUID.
            If IsNothing(Usr) Then Usr = New User

            Search = Search.ToUpper

            For i = _UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = _UsersArray.Item(i)
                ' The user being checked is skipped by ShortGUID, so their own current value is
                ' never reported as a clash.
                If TestUsr.Autorize.ShortGUID = Usr.Autorize.ShortGUID Then Continue For
                For i2 = TestUsr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                    Dim FI = TestUsr.PersonalInfo.Fields.Item(i2)
                    ' WhiteGUID defaults to -1, so by default no entry is excluded by this test,
                    ' assuming no field entry has GUID -1.
                    If FI.FieldGUID = DstField.GUID And FI.GUID <> WhiteGUID Then
                        If FI.FieldValue.ToString.ToUpper = Search Then
                            Return FI
                        End If
                    End If
                Next
            Next

            _UsersArray.Clear
            _UsersArray = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks value uniqueness among stock items of the same stock type. It looks only at fields
    ''' defined by DstField, skips the entry whose GUID is GoodGUID, and compares FieldValue text
    ''' case-insensitively; it returns the first clash or Nothing.
    ''' </summary>
    Public Function FindUniqueInStockFields(StockType As Settings.StockTypeInfo, DstField As Settings.Fields, GoodGUID As Long, Search As String) As User.PersonalInfo2.FieldsAndValues
        Try
            Search = Search.ToUpper


            For i = MyParams.StockItems.Count - 1 To 0 Step -1
                Dim StockIt = MyParams.StockItems.Item(i)
                If StockIt.StockType.GUID = StockType.GUID Then
                    For i2 = StockIt.Fields.Count - 1 To 0 Step -1
                        Dim FI = StockIt.Fields.Item(i2)
                        If FI.FieldGUID = DstField.GUID And FI.GUID <> GoodGUID Then
                            If FI.FieldValue.ToString.ToUpper = Search Then
                                Return FI
                            End If
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindStatus(GUID As Long) As Settings.UsersStatusesInfo
        Try

            For i = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                Dim SI As Settings.UsersStatusesInfo = MyParams.UsersStatuses.Item(i)
                If SI.GUID = GUID Then
                    Return SI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the connection that serves one of the addresses in SrvIp (separated by ";") on port
    ''' SrvPort. Each entry of ConnectionArray is trimmed and upper-cased and compared with each
    ''' upper-cased part; the parts themselves are not trimmed. OtherNum, when 0 or more, rules out
    ''' that one position, so a caller can look for a second connection with the same address.
    ''' </summary>
    Public Function FindTikIndex(SrvIp As String, SrvPort As Integer, Optional AutoZero As Boolean = True, Optional OtherNum As Integer = -1) As Integer
        Try
            SrvIp = SrvIp.ToUpper
            ' A negative port is replaced by 8728 before comparing.
            If SrvPort < 0 Then SrvPort = 8728
            Dim SrvL As New List(Of String)
            SrvL.AddRange(SrvIp.Split(";"))

            For Ind = MyParams.ConnectParams.Count - 1 To 0 Step -1
                Dim myCon3 = MyParams.ConnectParams(Ind)

                For Ind2 = myCon3.ConnectionArray.Count - 1 To 0 Step -1
                    Dim TestIP = myCon3.ConnectionArray(Ind2).Trim.ToUpper

                    If TestIP.Length > 0 Then
                        For I3 = SrvL.Count - 1 To 0 Step -1
                            If SrvL.Item(I3).Length > 0 Then
                                If TestIP = SrvL.Item(I3) Then
                                    If MyParams.ConnectParams.Item(Ind).Port = SrvPort Then
                                        ' Example: SrvIp "host1;host2" with port 8728 and OtherNum
                                        ' 3. If only connection 3 lists HOST2 on port 8728, it is
                                        ' skipped, and the search goes on to the fallback below.
                                        If OtherNum < 0 Or OtherNum <> Ind Then
                                            Return Ind
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            Next

            ' When nothing matched, AutoZero makes the result 0 as long as at least one connection
            ' exists; without AutoZero, or when the list is empty, the result is -1.
            If MyParams.ConnectParams.Count > 0 Then
                If AutoZero Then Return 0 Else Return -1
            Else
                Return -1
            End If

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс Микротика по имени
    ''' </summary>
    Public Function FindTikIndexFromName(Name As String) As Integer
        ' Case-insensitive match on ConnectionName; returns the position or -1.
        Try
            Name = Name.ToUpper
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1

                If MyParams.ConnectParams.Item(i).ConnectionName.ToUpper = Name Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс Микроторика по GUID
    ''' </summary>
    Public Function FindTikIndexFromGUID(GUID As Long) As Integer

        ' Returns the position of the connection with this GUID, or -1.
        Try

            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1

                If MyParams.ConnectParams.Item(i).GUID = GUID Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Returns the connection object and also writes its position into TikInd. TikInd is unchanged
    ''' on a miss.
    ''' </summary>
    Public Function FindTikIndexFromGUID2(GUID As Long, Optional ByRef TikInd As Integer = -1) As Settings.Connection

        Try

            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1

                If MyParams.ConnectParams.Item(i).GUID = GUID Then
                    TikInd = i
                    Return MyParams.ConnectParams.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Case-insensitive name match over router types; the position is also written into
    ''' RouterTypeInd on a hit.
    ''' </summary>
    Public Function FindRouterTypeIndexByName(Name As String, Optional ByRef RouterTypeInd As Integer = -1) As Settings.RouterTypeInfo
        Try
            Name = Name.ToUpper
            For i = MyParams.RouterTypes.Count - 1 To 0 Step -1
                If MyParams.RouterTypes.Item(i).Name.ToUpper = Name Then
                    RouterTypeInd = i
                    Return MyParams.RouterTypes.Item(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищем индекс пользователя по номеру договора
    ''' </summary>
    Friend Function FindUSRIndexFromContract(Contract As String) As User
        ' The contract text decides the mode. Non-numeric text is compared, upper-cased, with each
        ' user's _Contract. Numeric text is converted to Long and compared numerically with
        ' ContractWithoutPreffix, so "007" finds a user whose contract without prefix is "7".
        Try
            Contract = Contract.ToUpper

            If Not IsNumeric(Contract) Then
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr = UsersArray.Item(i)
                    If Usr.PersonalInfo._Contract.ToUpper = Contract Then
                        Return Usr
                    End If
                Next
            Else
                ' Assigning the String to a Long relies on the implicit conversion allowed by the
                ' project settings. IsNumeric above has already accepted the text, but text that
                ' IsNumeric allows and Long cannot hold would raise and be logged.
                Dim LongContract As Long = Contract
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArray.Item(i)
                    Dim TestContract As String = Usr.PersonalInfo.ContractWithoutPreffix
                    ' Users whose prefix-less contract is not numeric are skipped in numeric mode
                    ' rather than compared as text.
                    If IsNumeric(TestContract) Then
                        If CLng(TestContract) = LongContract Then
                            Return Usr
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns all users in the group with this GUID, optionally only those that
    ''' Billing.LinkedToTik3 links to MyConnection. The list is in reverse UsersArray order;
    ''' GroupGUID 0 gives an empty list at once, and on error the users collected so far are
    ''' returned.
    ''' </summary>
    Friend Function FindUSRsFromGroup(GroupGUID As Long, Optional MyConnection As Settings.Connection = Nothing) As List(Of User)
        Dim Res As New List(Of User)

        Try


            If GroupGUID = 0 Then Return Res

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If IsNothing(MyConnection) Then
                    If Usr.Billing.Group.GUID = GroupGUID Then
                        Res.Add(Usr)
                    End If
                Else
                    If Usr.Billing.LinkedToTik3(MyConnection) Then
                        If Usr.Billing.Group.GUID = GroupGUID Then
                            Res.Add(Usr)
                        End If
                    End If
                End If

                i2 += 1
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Same as FindUSRsFromGroup but matches Billing.Tarif.GUID. TariffGUID 0 gives an empty list,
    ''' and MyConnection again narrows the result to linked users.
    ''' </summary>
    Friend Function FindUSRsFromTariff(TariffGUID As Long, Optional MyConnection As Settings.Connection = Nothing) As List(Of User)
        Dim Res As New List(Of User)

        Try


            If TariffGUID = 0 Then Return Res

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If IsNothing(MyConnection) Then
                    If Usr.Billing.Tarif.GUID = TariffGUID Then
                        Res.Add(Usr)
                    End If
                Else
                    If Usr.Billing.LinkedToTik3(MyConnection) Then
                        If Usr.Billing.Tarif.GUID = TariffGUID Then
                            Res.Add(Usr)
                        End If
                    End If
                End If

                i2 += 1
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Ищу обработчик услуги по GUID
    ''' </summary>
    Friend Function FindServiceHandlerFromGUID(Usr As User, GUID As Long) As CurServiceInfo
        ' Matches each current service's DstGUID, not its own identifier, against GUID; returns
        ' the last such handler or Nothing.
        Try
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim CLSI As CurServiceInfo = Usr.Billing.CurServices.Item(i)
                If CLSI.DstGUID = GUID Then
                    Return CLSI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the position within the given list, not within MyParams, of the service with this
    ''' GUID, or -1.
    ''' </summary>
    Friend Function FindServiceInListFromGUID(ServicesToProcess As List(Of Settings.CustomServiceInfo), GUID As Long) As Integer
        Try
            For i = ServicesToProcess.Count - 1 To 0 Step -1
                Dim CSSI As Settings.CustomServiceInfo = ServicesToProcess.Item(i)
                If CSSI.GUID = GUID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс пользователя по имени Турбо
    ''' </summary>
    Friend Function FindUSRsIndexInTurbo(TurboGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        ' Collects entries for users whose TurboGUID matches and for whom IsTurbo is true; a
        ' TikInd other than -1 also requires Billing.LinkedToTik2(TikInd). On error the entries
        ' gathered so far are returned.
        Dim Res As New List(Of Integer)

        Try

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If TikInd = -1 Then
                    If Usr.Billing.TurboGUID = TurboGUID Then
                        If IsTurbo(Usr) Then Res.Add(i2)
                    End If
                Else
                    If Usr.Billing.TurboGUID = TurboGUID Then
                        If Usr.Billing.LinkedToTik2(TikInd) Then
                            If IsTurbo(Usr) Then Res.Add(i2)
                        End If
                    End If
                End If

                i2 += 1
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function


    ''' <summary>
    ''' Ищу индекс пользователя по GUID обещанного платежа
    ''' </summary>
    Friend Function FindUSRsIndexInDelayedFee(DelayedFeeGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        ' Mirrors FindUSRsIndexInTurbo for delayed fees: DelayedFeeGUID must match, IsPromisedPay
        ' must be true, and TikInd optionally narrows the result to linked users.
        Dim Res As New List(Of Integer)

        Try

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If TikInd = -1 Then
                    If Usr.Billing.DelayedFeeGUID = DelayedFeeGUID Then
                        If IsPromisedPay(Usr) Then Res.Add(i2)
                    End If
                Else
                    'With TikInd
                    If Usr.Billing.DelayedFeeGUID = DelayedFeeGUID Then
                        If Usr.Billing.LinkedToTik2(TikInd) Then
                            If IsPromisedPay(Usr) Then Res.Add(i2)
                        End If
                    End If
                End If

                i2 += 1
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    Friend Function FindUSRindexFromTel(Tel As String) As User
        Try
            ' Both the requested number and each stored MobileTel are trimmed, but no other
            ' formatting is removed, so "+7 123" and "+7123" do not match.
            Tel = Tel.Trim
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i)

                If Usr.PersonalInfo.MobileTel.Trim = Tel Then
                    Return Usr
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Friend Function FastFindUSRindexFromShortGUID(ShortGUID As Long, Optional ByRef LastCenter As Integer = -1, Optional ForInitUsersSearch As Boolean = False) As User
        Try
            ' When SortedUsersGUIDs is set, a binary search runs over MyParams.UsersGUIDs;
            ' otherwise a plain scan of UsersArray from the end is used, skipping Nothing entries.
            If MyParams.SortedUsersGUIDs Then

                ' The lock on UsersGUIDs covers both the search and any rebuild, so other threads
                ' calling this method wait until both are done.
                SyncLock MyParams.UsersGUIDs

                    ' The upper bound normally comes from UsersArray.Count, but ForInitUsersSearch
                    ' switches it to UsersGUIDs.Count. The core routine checks every position
                    ' against UsersGUIDs.Count, so a larger UsersArray cannot push it past the
                    ' end.
                    Dim FindVal As User = FastFindUSRindexFromShortGUID_Core(ShortGUID, 0, If(ForInitUsersSearch, MyParams.UsersGUIDs.Count, UsersArray.Count) - 1, LastCenter)

                    Try
                        If IsNothing(FindVal) Then

                            'If not found and array different then update it
                            If Not MyParams.UsersGUIDs.Count = UsersArray.Count Then
                                ' Rebuilds run at most once per 30 seconds: after a rebuild,
                                ' misses at 10 s and 25 s do nothing, and one at 31 s rebuilds
                                ' again. The timestamp is written before and after, so a slow
                                ' rebuild also delays the next one.
                                If (Now - LastReinitUsersForSerach).TotalSeconds > 30 Then
                                    LastReinitUsersForSerach = Now
                                    InitUsersForSearch()
                                    LastReinitUsersForSerach = Now
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ' Returning inside SyncLock still releases the lock, because leaving the block
                    ' by Return ends the lock.
                    Return FindVal

                End SyncLock

            Else
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim LI As User = UsersArray.Item(i)
                    If IsNothing(LI) Then Continue For
                    If LI.Autorize.ShortGUID = ShortGUID Then
                        Return LI
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Recursive binary search over MyParams.UsersGUIDs, which must be sorted ascending by
    ''' ShortGUID. On a hit LastCenter is set to one past the hit; on a miss from the narrow-range
    ''' scan it is set to an insertion hint. Example: ShortGUIDs [10, 20, 30, 40] searched for 25
    ''' over 0..3 ends in the narrow scan of 1..2 and leaves LastCenter at 2, the place where 25
    ''' would be inserted.
    ''' </summary>
    Private Function FastFindUSRindexFromShortGUID_Core(ShortGUID As Long, StartPos As Integer, EndPos As Integer, Optional ByRef LastCenter As Integer = -1) As User
        Dim Center As Integer = -1
        Try
            Dim RangeLen As Integer = EndPos - StartPos
            ' Ranges wider than one step are halved; a range of two adjacent positions or fewer is
            ' scanned directly in the Else branch.
            If RangeLen > 1 Then

                ' Example: StartPos 0 and EndPos 3 give Center floor(1.5) = 1, and both position 1
                ' and position 2 are tested before recursing.
                Center = Math.Floor((EndPos + StartPos) / 2)
                ' If Center or Center + 1 is past the end of UsersGUIDs or holds Nothing, the
                ' search gives up with Nothing and leaves LastCenter unchanged.
                If Not MyParams.UsersGUIDs.Count > Center Then Return Nothing
                If IsNothing(MyParams.UsersGUIDs.Item(Center)) Then Return Nothing
                If MyParams.UsersGUIDs.Count > Center + 1 Then If IsNothing(MyParams.UsersGUIDs.Item(Center + 1)) Then Return Nothing

                ' A hit at Center sets LastCenter to Center + 1; for example, a hit at position 12
                ' leaves 13.
                If MyParams.UsersGUIDs.Item(Center).Autorize.ShortGUID = ShortGUID Then
                    LastCenter = Center + 1
                    Return MyParams.UsersGUIDs.Item(Center)
                ElseIf MyParams.UsersGUIDs.Count > Center + 1 Then
                    If MyParams.UsersGUIDs.Item(Center + 1).Autorize.ShortGUID = ShortGUID Then
                        LastCenter = Center + 2
                        Return MyParams.UsersGUIDs.Item(Center + 1)
                    End If
                End If

                ' The next range includes Center itself, so it shrinks by roughly half each time:
                ' 0..3 becomes 1..3, then 2..3, which falls into the direct scan.
                If MyParams.UsersGUIDs.Item(Center).Autorize.ShortGUID < ShortGUID Then
                    Return FastFindUSRindexFromShortGUID_Core(ShortGUID, Center, EndPos, LastCenter)
                Else
                    Return FastFindUSRindexFromShortGUID_Core(ShortGUID, StartPos, Center, LastCenter)
                End If

            Else
                ' Direct scan of the last one or two positions, each checked against the list
                ' length first; a hit sets LastCenter to one past it.
                For i = StartPos To EndPos
                    If MyParams.UsersGUIDs.Count > i Then
                        If MyParams.UsersGUIDs.Item(i).Autorize.ShortGUID = ShortGUID Then
                            LastCenter = i + 1
                            Return MyParams.UsersGUIDs.Item(i)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Center is still -1 only when the direct scan missed, or when an exception happened
        ' before Center was set; this block then turns LastCenter into an insertion hint.
        If Center < 0 Then

            'Not found but not found case. check min/max
            Dim SG As Long = 0
            Dim SG2 As Long = 99999999999999999
            If MyParams.UsersGUIDs.Count > 0 Then
                SG = MyParams.UsersGUIDs.Item(0).Autorize.ShortGUID
                SG2 = MyParams.UsersGUIDs.Item(MyParams.UsersGUIDs.Count - 1).Autorize.ShortGUID
                ' A key below the first ShortGUID gives 0, a key above the last gives Count, and
                ' any other key gives the midpoint of the final range plus 1; for a final range
                ' 1..2 that is floor(1.5) + 1 = 2. An empty list gives 0.
                Center = Math.Floor((EndPos + StartPos) / 2)
                If ShortGUID < SG Then
                    Center = 0
                ElseIf ShortGUID > SG2 Then
                    Center = MyParams.UsersGUIDs.Count
                Else
                    Center = Center + 1
                End If
            Else
                Center = 0
            End If

        End If

        LastCenter = Center
        Return Nothing
    End Function

    Friend Function FindChatInMessage(DstChat As Settings.ChatInfo, ID As Long) As Settings.ChatInfo.MessageInfo
        Try
            ' Looks up the message directly in the chat's Messages dictionary by ID; Nothing when
            ' the key is absent.
            If DstChat.Messages.ContainsKey(ID) Then Return DstChat.Messages(ID)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу пользователя по ShortGUID
    ''' </summary>
    Friend Function FindUSRindexFromShortGUID(ShortGUID As Long, Optional StartIndex As Integer = -1, Optional NoSlowFind As Boolean = False, Optional ZeroEqNothin As Boolean = False) As User
        ' Tries FastFindUSRindexFromShortGUID first. Only if that misses, and NoSlowFind is False,
        ' does a plain scan of UsersArray follow. That scan skips Nothing entries and, when
        ' StartIndex is 0 or more, goes round circularly from StartIndex as in
        ' FindGroupIndexFromGUID.
        Try
            ' With ZeroEqNothin set, ShortGUID 0 returns Nothing straight away instead of being
            ' searched for.
            If ZeroEqNothin Then If ShortGUID = 0 Then Return Nothing

            Dim id = ShortGUID
            Dim res = FastFindUSRindexFromShortGUID(id)
            If Not IsNothing(res) Then Return res

            ' Exit Function here returns the function's default value, Nothing, so NoSlowFind
            ' turns a fast-path miss into a final miss.
            If NoSlowFind Then Exit Function


            If StartIndex < 0 Then
                For i = 0 To UsersArray.Count - 1
                    Dim LI As User = UsersArray.Item(i)
                    If IsNothing(LI) Then Continue For
                    If LI.Autorize.ShortGUID = ShortGUID Then
                        Return UsersArray.Item(i)
                    End If
                Next
            Else

                ' A StartIndex past the end is reset to 0, and the first loop then covers the
                ' whole list while the wrap-around loop runs zero times.
                If StartIndex >= UsersArray.Count Then StartIndex = 0

                For i = StartIndex To UsersArray.Count - 1
                    Dim LI As User = UsersArray.Item(i)
                    If IsNothing(LI) Then Continue For
                    If LI.Autorize.ShortGUID = ShortGUID Then
                        Return UsersArray.Item(i)
                    End If
                Next

                For i = 0 To StartIndex - 1
                    Dim LI As User = UsersArray.Item(i)
                    If IsNothing(LI) Then Continue For
                    If LI.Autorize.ShortGUID = ShortGUID Then
                        Return UsersArray.Item(i)
                    End If
                Next

            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу шаблон веб морды по Имени
    ''' </summary>
    Friend Function FindWEBTemplateByName(Name As String) As Settings.WEB_Template_Info
        ' Goes through MyParams.Templates from the first entry; each template with this exact
        ' FileName is turned into a web template through FindWEBTemplateByID(TI.ID). A template
        ' with no matching web template is passed over, so a later template with the same name can
        ' still succeed.
        Try

            For i = 0 To MyParams.Templates.Count - 1
                Dim TI As User.PersonalInfo2.UserFilesInfo = MyParams.Templates.Item(i)
                If TI.FileName = Name Then
                    Dim CL As Settings.WEB_Template_Info = FindWEBTemplateByID(TI.ID)
                    If Not IsNothing(CL) Then
                        Return CL
                    Else
                        Continue For
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу шаблон веб морды по ID
    ''' </summary>
    Friend Function FindWEBTemplateByID(ID As Long) As Settings.WEB_Template_Info
        ' Matches the stored DB_ID against ID, scanning from the first entry, so the lowest
        ' position wins when IDs repeat.
        Try

            For i = 0 To MyParams.WEB_Templates.Count - 1
                Dim TI As Settings.WEB_Template_Info = MyParams.WEB_Templates.Item(i)
                If TI.DB_ID = ID Then
                    Return TI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first template in MyParams.Templates with this ID, or Nothing.
    ''' </summary>
    Friend Function FindTemplateByID(ID As Long) As User.PersonalInfo2.UserFilesInfo
        Try

            For i = 0 To MyParams.Templates.Count - 1
                If MyParams.Templates.Item(i).ID = ID Then
                    Return MyParams.Templates.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches removed users rather than UsersArray, matching ShortGUID; Nothing when absent.
    ''' </summary>
    Friend Function FindRemovedUSRindexFromShortGUID(ShortGUID As Long) As User
        Try

            For i = MyParams.RemovedUsers.Count - 1 To 0 Step -1
                Dim Usr As User = MyParams.RemovedUsers.Item(i)

                If Usr.Autorize.ShortGUID = ShortGUID Then
                    Return Usr
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Circular scan of UsersArray from StartIndex that matches ShortGUID2 rather than ShortGUID.
    ''' An out-of-range StartIndex is reset to 0, and Nothing entries are not skipped here.
    ''' </summary>
    Friend Function FindUSRindexFromShort2GUID(ShortGUID As Integer, Optional StartIndex As Integer = 0) As User
        Try

            If StartIndex >= UsersArray.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0

            For i = StartIndex To UsersArray.Count - 1

                Dim LI As User = UsersArray.Item(i)
                If LI.Autorize.ShortGUID2 = ShortGUID Then
                    Return LI
                End If

            Next

            For i = 0 To StartIndex - 1

                Dim LI As User = UsersArray.Item(i)
                If LI.Autorize.ShortGUID2 = ShortGUID Then
                    Return LI
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Ищу индекс пользователя из MAC адреса
    ''' </summary>
    Friend Function FindUSRindexFromMAC2(MAC As Long) As Integer
        ' Returns the UsersArray position of the first user, from the start, with any IP_MAC entry
        ' whose MAC_INT equals MAC; -1 otherwise.
        Try
            For i = 0 To UsersArray.Count - 1
                Dim R As User = UsersArray.Item(i)
                For i3 = 0 To R.Autorize.IP_MAC.Count - 1
                    If R.Autorize.IP_MAC.Item(i3).MAC_INT = MAC Then
                        Return i
                    End If
                Next
            Next


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс пользователя по MAC адресу
    ''' </summary>
    Friend Function FindUSRindexFromMAC_old(MAC As String) As Integer
        ' String form of the MAC search: text shorter than 8 characters returns -1, and the rest
        ' is lower-cased and compared with each stored MAC, so the stored MAC must be lower-case
        ' and formatted the same way to match.
        Try
            If MAC.Length < 8 Then Return -1
            MAC = MAC.ToLower

            For i = 0 To UsersArray.Count - 1
                Dim R As User = UsersArray.Item(i)
                For i3 = 0 To R.Autorize.IP_MAC.Count - 1
                    If R.Autorize.IP_MAC.Item(i3).MAC = MAC Then
                        Return i
                    End If
                Next
            Next


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function


    ''' <summary>
    ''' Ищу индекс пользователя по номеру телефона или мылу
    ''' </summary>
    Friend Function FindUsrIndexFromTelOrEmail(TelOrMail As String) As User
        ' Matches either the e-mail exactly or the last 9 characters of the mobile number. Input
        ' shorter than 9 characters is rejected. Mid from Length - 8 takes the final 9 characters:
        ' "+71234567890" (12 characters) becomes "234567890", so prefixes such as +7 and 8 compare
        ' equal.
        Try
            If TelOrMail.Length < 9 Then Return Nothing

            Dim ShortTel As String = Mid(TelOrMail, TelOrMail.Length - 8)

            For i = UsersArray.Count - 1 To 0 Step -1
                Dim LI As User = UsersArray.Item(i)

                ' The e-mail comparison is exact and case-sensitive, and it is tried before the
                ' phone test for each user.
                If LI.PersonalInfo.Mail = TelOrMail Then
                    Return LI
                End If

                ' Stored numbers shorter than 9 characters are never compared by phone, although
                ' the e-mail test above still applies to that user.
                If LI.PersonalInfo.MobileTel.Length >= 9 Then
                    Dim TestTel As String = Mid(LI.PersonalInfo.MobileTel, LI.PersonalInfo.MobileTel.Length - 8)
                    If TestTel = ShortTel Then
                        Return LI
                    End If
                End If

            Next


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Ищу индекс пользователя
    ''' </summary>
    Friend Function FindUSRindexI(Name As String, Optional R As Boolean = False, Optional TikInd As Integer = -1, Optional SkipArchived As Boolean = False) As Integer
        ' Returns a UsersArray position, scanning from the start so the lowest position wins,
        ' while FindUSRindex returns the user and scans from the end. Names are compared through
        ' ClientUP, so matching is case-insensitive; TikInd other than -1 also requires
        ' LinkedToTik2, and SkipArchived leaves out users on archived tariffs.
        Try
            ' MyParams.UniqueAndArchive overrides SkipArchived, so archived users are included
            ' whenever it is set.
            If MyParams.UniqueAndArchive Then SkipArchived = False
            R = True

            If Not R Then
                Dim MyName As String = Name
                For i = 0 To UsersArray.Count - 1
                    If SkipArchived And UsersArray.Item(i).Billing.Tarif.Archive Then Continue For
                    If UsersArray.Item(i).Autorize.Client = MyName Then
                        If TikInd = -1 Then
                            Return i
                        Else
                            If UsersArray.Item(i).Billing.LinkedToTik2(TikInd) Then Return i
                        End If
                    End If
                Next
            Else
                Dim Name2 As String = Name.ToUpper
                For i = 0 To UsersArray.Count - 1
                    If SkipArchived And UsersArray.Item(i).Billing.Tarif.Archive Then Continue For
                    If UsersArray.Item(i).Autorize.ClientUP = Name2 Then
                        If TikInd = -1 Then
                            Return i
                        Else
                            If UsersArray.Item(i).Billing.LinkedToTik2(TikInd) Then Return i
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Ищу индекс пользователя
    ''' </summary>
    Friend Function FindUSRindex(Name As String, Optional R As Boolean = False, Optional TikInd As Integer = -1, Optional SkipArchived As Boolean = False) As User
        ' Returns the last user, by UsersArray position, whose ClientUP equals the upper-cased
        ' name. It takes the same TikInd and SkipArchived filters as FindUSRindexI, and
        ' UniqueAndArchive again forces archived users in.
        Try

            If MyParams.UniqueAndArchive Then SkipArchived = False
            R = True

            If Not R Then
                Dim MyName As String = Name
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim LI As User = UsersArray.Item(i)
                    If SkipArchived And LI.Billing.Tarif.Archive Then Continue For
                    If LI.Autorize.Client = MyName Then
                        If TikInd = -1 Then
                            Return LI
                        ElseIf LI.Billing.LinkedToTik2(TikInd) Then
                            Return LI
                        End If
                    End If

                Next
            Else
                Dim MyNameUP As String = Name.ToUpper
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim LI As User = UsersArray.Item(i)
                    If SkipArchived And LI.Billing.Tarif.Archive Then Continue For
                    If LI.Autorize.ClientUP = MyNameUP Then
                        If TikInd = -1 Then
                            Return UsersArray.Item(i)
                        ElseIf LI.Billing.LinkedToTik2(TikInd) Then
                            Return LI
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу индекс пользователя по логину
    ''' </summary>
    Friend Function FindUSRindex2(Name As String, Optional TikInd As Integer = -1, Optional SkipArchived As Boolean = False, Optional StartPos As Integer = 0, Optional ByRef LoginNumber As Integer = -1) As User
        ' Finds a user by main login or by an additional credential login, case-insensitively. An
        ' empty name returns Nothing. The search starts at StartPos and moves outward: StartPos,
        ' StartPos-1, StartPos+1, StartPos-2 and so on. For example, with StartPos 5 the order is
        ' 5, 4, 6, 3, 7, 2 …
        Try

            If MyParams.UniqueAndArchive Then SkipArchived = False

            If Name.Length < 1 Then Return Nothing
            Dim MyNameUP As String = Name.ToUpper

            ' StartPos is clamped to a valid position, with anything out of range becoming 0, so
            ' Pos and PosNeg start inside the list.
            If StartPos >= UsersArray.Count Then StartPos = 0
            If StartPos < 0 Then StartPos = 0
            Dim iStart As Integer = 0
            ' The Do loop runs at most two passes; the second one starts again from 0, and it is
            ' skipped when StartPos was already 0.
            Do
                Dim Pos As Integer = StartPos
                Dim PosNeg As Integer = StartPos - 1

                While PosNeg > -1 Or Pos < UsersArray.Count

                    If Pos < UsersArray.Count Then
                        Dim LI As User = UsersArray.Item(Pos)
                        ' Archived users are skipped on this side by jumping to InL1, which still
                        ' lets the downward side run in the same round.
                        If SkipArchived And LI.Billing.Tarif.Archive Then GoTo InL1
                        If TikInd > -1 Then
                            If LI.Billing.LinkedToTik2(TikInd) Then
                                Dim LogN2 As New List(Of String)
                                LogN2.Add(LI.Autorize.LoginUP)
                                ' The candidate list holds the main login at slot 0 and then the
                                ' additional logins of IP_MAC entries from the last down to
                                ' position 1, with entry 0 excluded. With three entries the list
                                ' is [main, IP_MAC(2), IP_MAC(1)], so a match on IP_MAC(1) sets
                                ' LoginNumber to 2.
                                For I4 = LI.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                    LogN2.Add(LI.Autorize.IP_MAC.Item(I4).AdditionalCrendential.LoginUP)
                                Next
                                ' LoginNumber reports which slot matched; it is overwritten for
                                ' every user examined, so it ends at -1 if the last user checked
                                ' did not match.
                                LoginNumber = LogN2.IndexOf(MyNameUP)
                                If LoginNumber > -1 Then
                                    Return LI
                                End If
                            End If
                        Else
                            Dim LogN2 As New List(Of String)
                            LogN2.Add(LI.Autorize.LoginUP)
                            For I4 = LI.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                LogN2.Add(LI.Autorize.IP_MAC.Item(I4).AdditionalCrendential.LoginUP)
                            Next
                            LoginNumber = LogN2.IndexOf(MyNameUP)
                            If LoginNumber > -1 Then
                                Return LI
                            End If
                        End If
                    End If
InL1:
                    ' Downward side of the outward scan, using the position just below the upward
                    ' one; archived users jump to InL2.
                    If PosNeg > -1 Then
                        Dim LI As User = UsersArray.Item(PosNeg)
                        If SkipArchived And LI.Billing.Tarif.Archive Then GoTo InL2
                        If LI.Autorize.LoginUP = MyNameUP Then
                            If TikInd > -1 Then
                                If LI.Billing.LinkedToTik2(TikInd) Then
                                    Dim LogN2 As New List(Of String)
                                    LogN2.Add(LI.Autorize.Login)
                                    For I4 = LI.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                        LogN2.Add(LI.Autorize.IP_MAC.Item(I4).AdditionalCrendential.LoginUP)
                                    Next
                                    LoginNumber = LogN2.IndexOf(MyNameUP)
                                    If LoginNumber > -1 Then
                                        Return LI
                                    End If
                                End If
                            Else
                                Dim LogN2 As New List(Of String)
                                LogN2.Add(LI.Autorize.Login)
                                For I4 = LI.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                    LogN2.Add(LI.Autorize.IP_MAC.Item(I4).AdditionalCrendential.LoginUP)
                                Next
                                LoginNumber = LogN2.IndexOf(MyNameUP)
                                If LoginNumber > -1 Then
                                    Return LI
                                End If
                            End If
                        End If
                    End If
InL2:

                    Pos += 1
                    PosNeg -= 1
                End While

                iStart += 1
                If iStart >= 2 Then Exit Do
                If StartPos = 0 Then Exit Do
                StartPos = 0
            Loop

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the stock type with this GUID and writes its position into Ind; Ind is unchanged on
    ''' a miss.
    ''' </summary>
    Public Function FindStockType(GUID As Long, Optional ByRef Ind As Integer = -1) As Settings.StockTypeInfo
        Try
            For i = MyParams.StockTypes.Count - 1 To 0 Step -1
                Dim SI As Settings.StockTypeInfo = MyParams.StockTypes.Item(i)
                If SI.GUID = GUID Then
                    Ind = i
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindStockType2(StockItemName As String) As Settings.StockTypeInfo
        Try
            ' Exact, case-sensitive comparison of the stock type Name with StockItemName; returns
            ' the last match or Nothing.
            For i = MyParams.StockTypes.Count - 1 To 0 Step -1
                Dim SI As Settings.StockTypeInfo = MyParams.StockTypes.Item(i)
                If SI.Name = StockItemName Then
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindFieldsInStock(Field_GUID As Long, Stock As Settings.StockTypeInfo) As Settings.Fields
        Try

            ' Looks only inside the given stock type's field definitions and matches their GUID;
            ' on error it logs and returns Nothing.
            For i = Stock.Fields.Count - 1 To 0 Step -1
                Dim PDI As Settings.Fields = Stock.Fields.Item(i)
                If PDI.GUID = Field_GUID Then
                    Return PDI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    Public Function FindFieldsInStockItem(Field_GUID As Long, StockItem As Settings.StockItemInfo) As User.PersonalInfo2.FieldsAndValues
        Try

            ' Looks inside one stock item's field values, matching FieldGUID rather than the
            ' entry's own GUID.
            For i = StockItem.Fields.Count - 1 To 0 Step -1
                Dim PDI As User.PersonalInfo2.FieldsAndValues = StockItem.Fields.Item(i)
                If PDI.FieldGUID = Field_GUID Then
                    Return PDI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ищем индекс услуги по GUID
    ''' </summary>
    Friend Function FindServiceIndexFromGUID(GUID As Long) As Settings.CustomServiceInfo
        ' Returns the client service with this GUID, or Nothing.
        Try
            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim GrI As Settings.CustomServiceInfo = MyParams.ClientServices.Item(i)
                If GrI.GUID = GUID Then
                    Return GrI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Ищем индекс услуги по имени
    ''' </summary>
    Friend Function FindServiceIndex(Name As String) As Settings.CustomServiceInfo
        ' Upper-cases the name and compares it with each service's NameUP, so NameUP must already
        ' be upper-case; returns the service or Nothing.
        Try
            Name = Name.ToUpper

            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim GrI As Settings.CustomServiceInfo = MyParams.ClientServices.Item(i)
                If GrI.NameUP = Name Then
                    Return GrI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Ищем резервацию по Имени
    ''' </summary>
    Friend Function FindReservationIndex(Name As String) As Settings.ReservingInfo
        ' Case-insensitive match on the reservation Name; returns the reservation or Nothing.
        Try
            Name = Name.ToUpper
            For i = MyParams.Reservings.Count - 1 To 0 Step -1
                Dim GrI As Settings.ReservingInfo = MyParams.Reservings.Item(i)
                If GrI.Name.ToUpper = Name Then
                    Return GrI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищем индекс друга по имени
    ''' </summary>
    Friend Function FindFriendlyIndex(Name As String) As Settings.CustomServiceInfo
        ' Like FindServiceIndex, but services whose type is not FriendlyAccess are skipped, and
        ' the name is upper-cased on the fly instead of using NameUP.
        Try
            Name = Name.ToUpper

            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim GrI As Settings.CustomServiceInfo = MyParams.ClientServices.Item(i)
                If GrI.ServiceType <> Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then Continue For
                If GrI.Name.ToUpper = Name Then
                    Return GrI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищем индекс Тарифной группы по Имени
    ''' </summary>
    Friend Function FindTarifIndex(Name As String, Optional AlsoArchive As Boolean = False, Optional Tarifs As List(Of Settings.TarifInfo) = Nothing) As Settings.TarifInfo
        ' Case-insensitive name match through NameUP. Archived tariffs are skipped unless
        ' AlsoArchive is set. A Tarifs list, when passed, is searched instead of MyParams.Tarifs,
        ' and an empty name returns Nothing.
        Try
            If Name.Length < 1 Then Return Nothing
            Dim Name2 As String = Name.ToUpper
            If IsNothing(Tarifs) Then
                For i = MyParams.Tarifs.Count - 1 To 0 Step -1
                    Dim TarifInf As Settings.TarifInfo = MyParams.Tarifs.Item(i)
                    ' Not binds tighter than Or, so this reads (Not Archive) Or AlsoArchive: a
                    ' live tariff always qualifies, and an archived one only with AlsoArchive.
                    If Not TarifInf.Archive Or AlsoArchive Then
                        If TarifInf.NameUP = Name2 Then
                            Return TarifInf
                        End If
                    End If
                Next
            Else
                For i = Tarifs.Count - 1 To 0 Step -1
                    Dim TarifInf As Settings.TarifInfo = Tarifs.Item(i)
                    If Not TarifInf.Archive Or AlsoArchive Then
                        If TarifInf.NameUP = Name2 Then
                            Return TarifInf
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищем индекс Тарифной группы Archive
    ''' </summary>
    Friend Function FindArchiveIndex() As Settings.TarifInfo
        ' Returns the archived tariff stored last in MyParams.Tarifs, or Nothing when no tariff is
        ' flagged Archive.
        Try
            For i = MyParams.Tarifs.Count - 1 To 0 Step -1
                If MyParams.Tarifs.Item(i).Archive Then
                    Return MyParams.Tarifs.Item(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищем индекс Тарифной группы по GUID
    ''' </summary>
    Friend Function FindTarifIndexFromGUID(GUID As Long, Optional StartIndex As Integer = 0) As Settings.TarifInfo
        ' Circular GUID scan over MyParams.Tarifs from StartIndex, wrapping round to 0. StartIndex
        ' outside the list becomes 0, so each tariff is checked once.
        Try

            If StartIndex >= MyParams.Tarifs.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0

            For i = StartIndex To MyParams.Tarifs.Count - 1
                Dim LI As Settings.TarifInfo = MyParams.Tarifs.Item(i)
                If LI.GUID = GUID Then
                    Return LI
                End If
            Next

            For i = 0 To StartIndex - 1
                Dim LI As Settings.TarifInfo = MyParams.Tarifs.Item(i)
                If LI.GUID = GUID Then
                    Return LI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу индекс Пула по IP
    ''' </summary>
    Friend Function FindPoolIndex(IP As String) As Integer

        Try

            If IsNothing(IP) Then Return -1
            If IP.Length < 7 Then Return -1

            For i = Core.DHCP_POOL.Count - 1 To 0 Step -1

                If Core.DHCP_POOL.Item(i).IP = IP Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Ищу индекс Пула по IPINT
    ''' </summary>
    Friend Function FindPoolIndex2(IP_INT As Integer) As DHCP

        ' Returns the Core.DHCP_POOL entry whose IP_INT equals IP_INT, scanning from the end;
        ' unlike FastFindIPindexInPool it needs no sort order.
        Try


            For i = Core.DHCP_POOL.Count - 1 To 0 Step -1

                If Core.DHCP_POOL.Item(i).IP_INT = IP_INT Then
                    Return Core.DHCP_POOL.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Ищу индекс Пула по GUID
    ''' </summary>
    Friend Function FindPoolIndexFromGUID(GUID As Long) As DHCPpool

        ' Returns the DHCPpool object with this GUID, where FindDHCPPoolIndexFromGUID returns its
        ' position.
        Try


            For i = MyParams.DHCPPools.Count - 1 To 0 Step -1

                If MyParams.DHCPPools.Item(i).GUID = GUID Then
                    Return MyParams.DHCPPools.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Ищу индекс Пула по имени
    ''' </summary>
    Friend Function FindPoolIndexFromName(Name As String) As DHCPpool

        ' Exact, case-sensitive comparison on PoolName, unlike FindDHCPPoolIndexFromName, which
        ' uses the upper-cased PoolNameUP.
        Try


            For i = MyParams.DHCPPools.Count - 1 To 0 Step -1

                If MyParams.DHCPPools.Item(i).PoolName = Name Then
                    Return MyParams.DHCPPools.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Binary search over DHCP_POOL2, which must be sorted ascending by IP_INT; LastCenter receives
    ''' the hit position plus one, or an insertion hint on a miss.
    ''' </summary>
    Friend Function FastFindIPindexInPool(IP_INT As Integer, Optional ByRef LastCenter As Integer = -1) As Integer
        Dim Obb As Integer
        Try
            Obb = FastFindIPindexInPool_Core(IP_INT, 0, DHCP_POOL2.Count - 1, LastCenter)

            ' Several entries may share an IP_INT, and the binary search can land on any of them,
            ' so the result is walked back to the first one. For example, equal addresses at
            ' positions 7, 8 and 9 with a hit at 9 return 7.
            If Obb > -1 Then
                While Obb > 0
                    If Obb > 0 Then
                        If DHCP_POOL2.Item(Obb - 1).IP_INT = IP_INT Then
                            Obb -= 1
                        Else
                            Exit While
                        End If
                    Else
                        Exit While
                    End If

                End While

            End If

            Return Obb
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Same halving scheme as FastFindUSRindexFromShortGUID_Core, applied to IP_INT in
    ''' Core.DHCP_POOL2. It checks Center and Center + 1, recurses with Center kept in the range,
    ''' and scans ranges of one step or less directly; a Nothing at Center or Center + 1 ends the
    ''' search with -1.
    ''' </summary>
    Private Function FastFindIPindexInPool_Core(IP_INT As Integer, StartPos As Integer, EndPos As Integer, Optional ByRef LastCenter As Integer = -1) As Integer
        Dim Center As Integer = -1
        Try
            Dim RangeLen As Integer = EndPos - StartPos
            If RangeLen > 1 Then

                Center = Math.Floor((EndPos + StartPos) / 2)
                If IsNothing(Core.DHCP_POOL2.Item(Center)) Then Return -1
                If Core.DHCP_POOL2.Count > Center + 1 Then If IsNothing(Core.DHCP_POOL2.Item(Center + 1)) Then Return -1

                If DHCP_POOL2.Item(Center).IP_INT = IP_INT Then
                    LastCenter = Center + 1
                    Return Center
                ElseIf DHCP_POOL2.Count > Center + 1 Then
                    If DHCP_POOL2.Item(Center + 1).IP_INT = IP_INT Then
                        LastCenter = Center + 2
                        Return Center + 1
                    End If
                End If

                If Core.DHCP_POOL2.Item(Center).IP_INT < IP_INT Then
                    Return FastFindIPindexInPool_Core(IP_INT, Center, EndPos, LastCenter)
                Else
                    Return FastFindIPindexInPool_Core(IP_INT, StartPos, Center, LastCenter)
                End If

            Else
                For i = StartPos To EndPos
                    If DHCP_POOL2.Count > i Then
                        If Core.DHCP_POOL2.Item(i).IP_INT = IP_INT Then
                            LastCenter = i + 1
                            Return i
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' On a miss from the direct scan, LastCenter becomes 0 for an address below the first
        ' entry, Count for one above the last, or the final midpoint plus 1 otherwise; an empty
        ' pool gives 0.
        If Center < 0 Then

            'Not found but not found case. check min/max
            Dim SG As Long = -99999999999999999
            Dim SG2 As Long = 99999999999999999
            If DHCP_POOL2.Count > 0 Then
                SG = DHCP_POOL2.Item(0).IP_INT
                SG2 = DHCP_POOL2.Item(DHCP_POOL2.Count - 1).IP_INT
                Center = Math.Floor((EndPos + StartPos) / 2)
                If IP_INT < SG Then
                    Center = 0
                ElseIf IP_INT > SG2 Then
                    Center = DHCP_POOL2.Count
                Else
                    Center = Center + 1
                End If
            Else
                Center = 0
            End If

        End If

        LastCenter = Center
        Return -1
    End Function


    ''' <summary>
    ''' Returns the timely-payment discount with this GUID, or Nothing.
    ''' </summary>
    Public Function FindDiscountFromGUID(GUID As Long) As Settings.TimelyPaymentDiscountInfo
        Try

            For i = MyParams.TimelyPaymentDiscounts.Count - 1 To 0 Step -1

                If MyParams.TimelyPaymentDiscounts.Item(i).GUID = GUID Then
                    Return MyParams.TimelyPaymentDiscounts.Item(i)
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the pay bonus with this GUID, or Nothing; FindPayBonusFromGUID2 below also skips
    ''' Nothing entries.
    ''' </summary>
    Public Function FindPayBonusFromGUID(GUID As Long) As Settings.BonusInfo


        Try

            For i = MyParams.PayBonuses.Count - 1 To 0 Step -1

                If MyParams.PayBonuses.Item(i).GUID = GUID Then
                    Return MyParams.PayBonuses.Item(i)
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing

    End Function

    Friend Function FindLanIndex(Name As String) As Integer


        ' A Nothing LansList returns -1 instead of throwing. Names are matched case-insensitively
        ' through NameUP, and the result is the position.
        Try
            If IsNothing(MyParams.LansList) = False Then

                Dim Name2 As String = Name.ToUpper

                For i = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim LI As Settings.LanListInfo = MyParams.LansList.Item(i)
                    If LI.NameUP = Name2 Then
                        Return i
                    End If
                Next

                Return -1

            Else
                Return -1
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try

        Return -1

    End Function

    Friend Function FindLanIndex2(GUID As Long) As Settings.LanListInfo


        ' Object form by GUID over LansList; a Nothing list gives Nothing.
        Try
            If IsNothing(MyParams.LansList) = False Then

                For i = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim LI As Settings.LanListInfo = MyParams.LansList.Item(i)
                    If LI.GUID = GUID Then
                        Return MyParams.LansList.Item(i)
                    End If
                Next

                Return Nothing

            Else
                Return Nothing
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try

        Return Nothing

    End Function

    Friend Function FindLanIndex3(Name As String) As Settings.LanListInfo


        ' Object form of FindLanIndex: case-insensitive NameUP match, with Nothing when the list
        ' is missing or has no match.
        Try
            If IsNothing(MyParams.LansList) = False Then

                Dim Name2 As String = Name.ToUpper

                For i = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim LI As Settings.LanListInfo = MyParams.LansList.Item(i)
                    If LI.NameUP = Name2 Then
                        Return MyParams.LansList.Item(i)
                    End If
                Next

                Return Nothing

            Else
                Return Nothing
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try

        Return Nothing

    End Function

    Friend Function FindDenyIndex(Name As String) As Integer

        ' Name overload of FindDenyIndex: upper-cases both sides and returns the position; a
        ' Nothing DenyList gives -1.
        Try
            If IsNothing(MyParams.DenyList) = False Then

                Dim Name2 As String = Name.ToUpper

                For i = MyParams.DenyList.Count - 1 To 0 Step -1
                    Dim LI As Settings.DenyListInfo = MyParams.DenyList.Item(i)
                    If LI.Name.ToUpper = Name2 Then
                        Return i
                    End If
                Next

                Return -1

            Else
                Return -1
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Friend Function FindCashierIndex(Name As String) As Settings.CashierInfo
        ' Matches CashierLogin case-insensitively and returns the cashier or Nothing.
        Try

            Name = Name.ToUpper
            For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                Dim GrI As Settings.CashierInfo = MyParams.CashiersList.Item(i)
                If GrI.CashierLogin.ToUpper = Name Then
                    Return GrI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindCashierGroupIndex(Name As String) As Settings.CashierGroupInfo
        ' Case-insensitive name match over cashier groups.
        Try

            Name = Name.ToUpper
            For i = MyParams.CashierGroups.Count - 1 To 0 Step -1
                Dim GrI As Settings.CashierGroupInfo = MyParams.CashierGroups.Item(i)
                If GrI.Name.ToUpper = Name Then
                    Return GrI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindCashierGroupIndexFromGUID(GUID) As Settings.CashierGroupInfo
        ' GUID has no declared type, so it is an Object and the comparison with each group's GUID
        ' is resolved at run time.
        Try

            For i = MyParams.CashierGroups.Count - 1 To 0 Step -1
                Dim GrI As Settings.CashierGroupInfo = MyParams.CashierGroups.Item(i)
                If GrI.GUID = GUID Then
                    Return GrI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindCashierIndexFromGUID(GUID As Long) As Settings.CashierInfo
        ' Returns the cashier with this GUID, or Nothing.
        Try

            For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                Dim GrI As Settings.CashierInfo = MyParams.CashiersList.Item(i)
                If GrI.GUID = GUID Then
                    Return GrI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindCashierIndexFromMasterGUID(GUID As Long) As Settings.CashierInfo
        ' Matches each cashier's MasterGUID rather than its own GUID, returning the last such
        ' cashier.
        Try

            For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                Dim GrI As Settings.CashierInfo = MyParams.CashiersList.Item(i)
                If GrI.MasterGUID = GUID Then
                    Return GrI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindContractIndex(Contract As String) As User

        ' Compares the text exactly with each user's ContractWithoutPreffix, with no numeric
        ' folding; FindUSRIndexFromContract treats "007" and "7" as equal, but this method does
        ' not.
        Try


            For i = UsersArray.Count - 1 To 0 Step -1
                Dim LU As User = UsersArray.Item(i)

                If LU.PersonalInfo.ContractWithoutPreffix = Contract Then
                    Return LU
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing

    End Function

    Friend Function FindSMSCardIndex2(GUID As Long, Optional ByRef Ind As Integer = -1) As SMSCardsInfo
        ' Returns the SMS card with this GUID and writes its position into Ind on a hit; a Nothing
        ' card list gives Nothing.
        Try
            If IsNothing(MyParams.SMSCards) = False Then


                For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim LI As SMSCardsInfo = MyParams.SMSCards.Item(i)
                    If LI.GUID = GUID Then
                        Ind = i
                        Return LI
                    End If
                Next

                Return Nothing

            Else
                Return Nothing
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Friend Function FindSMSCardIndex3(Optional Name As String = "", Optional ID As String = "") As SMSCardsInfo
        ' A card matches when either its upper-cased name equals Name or its ID equals ID.
        Try
            If IsNothing(MyParams.SMSCards) = False Then

                Dim Name2 As String = Name.ToUpper
                ' An empty ID is replaced by Chr(0) before comparing, so the ID test cannot match
                ' cards whose ID is empty and only the name test can select a card.
                If ID.Length = 0 Then ID = Chr(0)
                For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim LI As SMSCardsInfo = MyParams.SMSCards.Item(i)
                    If LI.CardNameUP = Name2 Or LI.ID = ID Then
                        Return LI
                    End If
                Next

                Return Nothing

            Else
                Return Nothing
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindSMSinStackFromGUID(GUID) As Integer
        ' GUID is an untyped Object compared at run time, and any exception is swallowed without
        ' logging; the result is the position or -1.
        Try

            For i = MyParams.SMS_Stack.Count - 1 To 0 Step -1
                If MyParams.SMS_Stack.Item(i).GUID = GUID Then
                    Return i
                End If
            Next

        Catch ex As Exception
        End Try

        Return -1

    End Function

    Public Function FindSMSinStackFromGUID2(GUID) As Settings.SMS_SEND_INFO
        ' Object form of FindSMSinStackFromGUID; it also swallows exceptions silently and returns
        ' Nothing.
        Try

            For i = MyParams.SMS_Stack.Count - 1 To 0 Step -1
                If MyParams.SMS_Stack.Item(i).GUID = GUID Then
                    Return MyParams.SMS_Stack.Item(i)
                End If
            Next

        Catch ex As Exception
        End Try

        Return Nothing

    End Function


    Public Function FindTISyncGroupIndex(GroupName As String) As Integer
        Try

            ' Setting the function name assigns the return value, so if an exception is logged the
            ' final Return -1 gives the same result.
            FindTISyncGroupIndex = -1
            GroupName = GroupName.ToUpper

            ' A Nothing GroupsToSync returns -1; otherwise group names are compared
            ' case-insensitively.
            If Not IsNothing(MyParams.TIConnectionInfo.GroupsToSync) Then
                For i = MyParams.TIConnectionInfo.GroupsToSync.Count - 1 To 0 Step -1
                    If MyParams.TIConnectionInfo.GroupsToSync.Item(i).ToUpper = GroupName Then
                        Return i
                    End If
                Next
            End If


        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function


    Public Function GetFirstAliveCard(Optional Queit As Boolean = True) As Integer
        Try

            ' The fallback is 0 when any card exists and -1 for an empty list, so a non-empty list
            ' always yields some card position.
            Dim res As Integer = If(MyParams.SMSCards.Count > 0, 0, -1)

            For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim SMSC = MyParams.SMSCards.Item(i)

                ' A card marked IsDefault wins over any active one; the scan from the end picks
                ' the last default card if several are flagged.
                If SMSC.IsDefault Then
                    Return i
                End If
            Next

            ' Without a default card, the active card with the highest position is chosen. For
            ' example, active cards at 1 and 3 give 3, and no active card leaves the fallback 0.
            For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim SMSC As SMSCardsInfo = MyParams.SMSCards.Item(i)
                If SMSC.Active Then
                    res = i
                    Exit For
                End If
            Next

            Return res

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

#End Region

#Region "List"

    ''' <summary>
    ''' Получаем все выделенные элементы из списка
    ''' </summary>
    Friend Function GetSelectedItems(ListObj As ListView) As String

        ' Joins the Text of the selected items with ", ", stopping after 36 items. Three selected
        ' items "a", "b" and "c" give "a, b, c".
        Try

            GetSelectedItems = ""

            Dim Index As Long = 0

            For Each TmpIndex As Integer In ListObj.SelectedIndices

                GetSelectedItems &= ListObj.Items.Item(TmpIndex).Text & ", "

                Index += 1

                ' Index is counted after each item is added, so the loop ends once the 36th item
                ' is in the text.
                If Index > 35 Then Exit For

            Next

            ' Removes the final ", ". With nothing selected the length passed to Mid is -2, which
            ' raises; the handler logs it and returns "".
            GetSelectedItems = Mid(GetSelectedItems, 1, GetSelectedItems.Length - 2)

        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try

    End Function

#End Region

#Region "More"

    ''' <summary>
    ''' Ищеп индекс юхера из IP
    ''' </summary>
    Public Function FindUserFromIP_old(IP As String, Optional StartPoint As Long = 0, Optional TikInd As Integer = -1, Optional DialIn As Integer = -1, Optional SearchInArchive As Boolean = False) As User
        ' Finds the user holding the IP given as text, scanning outward from StartPoint:
        ' StartPoint, StartPoint-1, StartPoint+1 and so on, checking both sides in each round.
        ' FindIPIndex does the matching on the integer form from ConvertIPtoINT. Empty text
        ' returns Nothing.
        Try

            If IP.Length = 0 Then Return Nothing

            ' With OnePoolForAll every connection shares one pool, so the TikInd restriction is
            ' dropped.
            If MyParams.OnePoolForAll Then TikInd = -1
            If StartPoint > UsersArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0

            ' UniqueAndArchive forces archived users into the search even when SearchInArchive was
            ' False.
            If MyParams.UniqueAndArchive Then SearchInArchive = True

            Dim I As Integer = CInt(StartPoint)
            Dim I2 As Integer = CInt(StartPoint - 1)
            Dim IP_Int As Integer = ConvertIPtoINT(IP)


            While I2 > -1 Or I < UsersArray.Count

                If I < UsersArray.Count Then
                    Dim User As User = UsersArray.Item(I)

                    If Not SearchInArchive Then If User.Billing.Tarif.Archive Then GoTo IN1

                    ' DialIn acts as a three-way filter: 0 skips dial-in users, 1 keeps only
                    ' dial-in users, and any other value, such as the default -1, keeps everyone.
                    Select Case DialIn
                        Case 0
                            If User.Autorize.DialIn Then GoTo IN1
                        Case 1
                            If Not User.Autorize.DialIn Then GoTo IN1
                    End Select

                    If TikInd > -1 Then
                        If User.Billing.LinkedToTik2(TikInd) Then
                            If Not IsNothing(FindIPIndex(User, IP_Int)) Then Return User
                        End If
                    Else
                        If Not IsNothing(FindIPIndex(User, IP_Int)) Then Return User
                    End If
                End If

IN1: 'Нижняя часть

                ' Downward side of the round; a user skipped by the archive or DialIn filter jumps
                ' to IN2, which advances both positions.
                If I2 > -1 Then
                    Dim User As User = UsersArray.Item(I2)

                    If Not SearchInArchive Then If User.Billing.Tarif.Archive Then GoTo IN2

                    Select Case DialIn
                        Case 0
                            If User.Autorize.DialIn Then GoTo IN2
                        Case 1
                            If Not User.Autorize.DialIn Then GoTo IN2
                    End Select

                    If TikInd > -1 Then
                        If User.Billing.LinkedToTik2(TikInd) Then
                            If Not IsNothing(FindIPIndex(User, IP_Int)) Then Return User
                        End If
                    Else
                        If Not IsNothing(FindIPIndex(User, IP_Int)) Then Return User
                    End If

                End If
IN2:
                I += 1
                I2 -= 1
            End While


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищеп индекс юхера из IP
    ''' </summary>
    Public Function FindUserFromIP2(IP As Integer, Optional StartPoint As Integer = 0, Optional MyConnection As Settings.Connection = Nothing, Optional SearchInArchive As Boolean = False, Optional ByRef UserIndex As Integer = -1, Optional ByRef IP_Obj As Settings.IP_MAC_Info = Nothing) As User
        ' Integer form of the outward IP search. It uses FindIPIndexNew, can narrow the search to
        ' users that LinkedToTik3 links to MyConnection, and reports the user's position in
        ' UserIndex and the matching entry in IP_Obj. IP 0 returns Nothing.
        Try

            If IP = 0 Then Return Nothing

            ' StartPoint is clamped into UsersArray, with out-of-range values becoming 0, so the
            ' first round reads a valid position.
            If StartPoint > UsersArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0

            Dim I As Integer = StartPoint
            Dim I2 As Integer = StartPoint - 1

            ' UniqueAndArchive forces archived users into the search, as in FindUserFromIP_old.
            If MyParams.UniqueAndArchive Then SearchInArchive = True

            While I2 > -1 Or I < UsersArray.Count

                If I < UsersArray.Count Then
                    Dim User As User = UsersArray.Item(I)

                    If Not SearchInArchive Then If User.Billing.Tarif.Archive Then GoTo IN1

                    If Not IsNothing(MyConnection) Then
                        If User.Billing.LinkedToTik3(MyConnection) Then
                            Dim IP_Index = -1
                            If Not IsNothing(FindIPIndexNew(User, IP, , , IP_Index, IP_Obj)) Then
                                UserIndex = I
                                Return User
                            End If
                        End If
                    Else
                        Dim IP_Index = -1
                        If Not IsNothing(FindIPIndexNew(User, IP, , , IP_Index, IP_Obj)) Then
                            UserIndex = I
                            Return User
                        End If
                    End If
IN1: 'Нижняя часть
                End If


                If I2 > -1 Then
                    Dim User As User = UsersArray.Item(I2)

                    If Not SearchInArchive Then If User.Billing.Tarif.Archive Then GoTo IN2

                    If Not IsNothing(MyConnection) Then
                        If User.Billing.LinkedToTik3(MyConnection) Then
                            Dim IP_Index = -1
                            If Not IsNothing(FindIPIndexNew(User, IP, , , IP_Index, IP_Obj)) Then
                                UserIndex = I2
                                Return User
                            End If
                        End If
                    Else
                        Dim IP_Index = -1
                        If Not IsNothing(FindIPIndexNew(User, IP, , , IP_Index, IP_Obj)) Then
                            UserIndex = I2
                            Return User
                        End If
                    End If
                End If
IN2:
                I += 1
                I2 -= 1
            End While


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Найти индекс юзера по IP
    ''' </summary>
    Public Function FindUsersFromIP(IP As String, Optional TikInd As Integer = -1, Optional DialIn As Integer = -1, Optional WithoutEdges As Boolean = False, Optional AlsoInArchive As Boolean = True) As List(Of User)
        ' Returns every user that owns the given IP, in reverse UsersArray order; the same DialIn
        ' and TikInd filters as above apply. Text containing "/" is expanded by GetIpList and
        ' handed to the list overload below.
        Dim Res As New List(Of User)
        Try

            If IP.Length = 0 Then Return Res

            If MyParams.OnePoolForAll Then TikInd = -1

            If InStrRev(IP, "/") > 0 Then
                Return FindUsersFromIP(GetIpList(IP), TikInd, DialIn, WithoutEdges)
            End If

            ' Both numeric forms are needed. The Integer value is compared with IP_INT, and the
            ' Long value with the AdditionalIPs of entries whose IP_INT is 0.
            Dim IP_Int As Integer = ConvertIPtoINT(IP)
            Dim IP_Long As Long = ConvertIPtoINT2(IP)

            For i = UsersArray.Count - 1 To 0 Step -1
                Dim User As User = UsersArray.Item(i)
                Select Case DialIn
                    Case 0
                        If User.Autorize.DialIn Then Continue For
                    Case 1
                        If Not User.Autorize.DialIn Then Continue For
                End Select

                ' AlsoInFields is passed as True, so a user whose personal IP_Address field holds
                ' this address also counts as an owner.
                Dim LI As Settings.IP_MAC_Info = FindIPIndex(User, IP_Int, , , True, IP_Long)
                If Not IsNothing(LI) Then
                    If TikInd > -1 Then
                        If User.Billing.LinkedToTik2(TikInd) Then
                            Res.Add(User)
                        End If
                    Else
                        Res.Add(User)
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' List form: converts each address with ConvertIPtoINT2, drops those that convert to 0, and
    ''' returns every user with any IP_MAC entry whose AdditionalIPs contain one of them. An empty
    ''' input list returns an empty result.
    ''' </summary>
    Public Function FindUsersFromIP(IP As List(Of String), Optional TikInd As Integer = -1, Optional DialIn As Integer = -1, Optional WithoutEdges As Boolean = False) As List(Of User)
        Dim Res As New List(Of User)
        Try
            Dim IntList As New List(Of Long)
            If IP.Count = 0 Then Return Res

            If MyParams.OnePoolForAll Then TikInd = -1

            For Each s In IP
                Dim resint As Long = ConvertIPtoINT2(s)
                If Not resint = 0 Then IntList.Add(resint)
            Next

            For i = UsersArray.Count - 1 To 0 Step -1
                Dim User As User = UsersArray.Item(i)
                Select Case DialIn
                    Case 0
                        If User.Autorize.DialIn Then Continue For
                    Case 1
                        If Not User.Autorize.DialIn Then Continue For
                End Select
                ' Here archived users are skipped unless UniqueAndArchive is set, and no
                ' SearchInArchive option is offered.
                If MyParams.UniqueAndArchive = False Then If User.Billing.Tarif.Archive Then Continue For
                Dim LI As Settings.IP_MAC_Info = FindIPIndex(User, IntList, WithoutEdges)

                If Not IsNothing(LI) Then
                    If TikInd > -1 Then
                        If User.Billing.LinkedToTik2(TikInd) Then
                            Res.Add(User)
                        End If
                    Else
                        Res.Add(User)
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    Friend Function FindUsrFromIPList(ByRef Ip_Index As Settings.IP_MAC_Info, IP As Long) As User
        Try
            ' The single address is wrapped in a list so that the list form of FindIPIndex can be
            ' reused. Ip_Index is overwritten for every user, so it holds the matching entry on
            ' success and Nothing on a miss.
            Dim rr As New List(Of Long)
            rr.Add(IP)
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim LI As User = UsersArray.Item(i)
                Ip_Index = FindIPIndex(LI, rr, False)
                If Not IsNothing(Ip_Index) Then
                    Return LI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindIPIndex(Usr As User, IP As List(Of Long), WithoutEdges As Boolean) As Settings.IP_MAC_Info
        Try
            ' Returns the first IP_MAC entry, scanning from the last, whose AdditionalIPs list
            ' contains any of the given numeric addresses; it compares only AdditionalIPs, never
            ' IP_INT.
            For i4 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i4)

                For I3 As Integer = 0 To IP.Count - 1 - Int(WithoutEdges)
                    If MyIpMac.AdditionalIPs.IndexOf(IP(I3)) > -1 Then
                        Return MyIpMac
                    End If
                Next

            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindIPIndexNew(Usr As User, IP As Integer, Optional FindInPPP As Boolean = False, Optional IPs As String = "", Optional ByRef AccIndex As Integer = -1, Optional ByRef IP_Obj As Settings.IP_MAC_Info = Nothing) As Settings.IP_MAC_Info
        Try

            ' A non-zero IP is matched against IP_INT, and only for entries with a non-empty IP
            ' string; on a hit the entry's position goes to AccIndex and the entry to IP_Obj. With
            ' FindInPPP the same test is then tried on PPP_IP_INT.
            If IP <> 0 Then

                For i4 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i4)
                    If MyIpMac.IP_INT = IP And MyIpMac.IP.Length > 0 Then
                        AccIndex = i4
                        IP_Obj = MyIpMac
                        Return MyIpMac
                    End If
                Next

                If FindInPPP Then
                    For i4 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i4)
                        If MyIpMac.PPP_IP_INT = IP And MyIpMac.IP.Length > 0 Then
                            AccIndex = i4
                            IP_Obj = MyIpMac
                            Return MyIpMac
                        End If
                    Next
                End If
            Else
                ' With IP 0 the text in IPs is used instead, and only entries whose IP_INT is 0,
                ' meaning no numeric form, are compared by their IP string.
                For i4 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i4)
                    If MyIpMac.IP_INT = 0 Then
                        If MyIpMac.IP = IPs Then
                            AccIndex = i4
                            IP_Obj = MyIpMac
                            Return MyIpMac
                        End If
                    End If
                Next

                If FindInPPP Then
                    For i4 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i4)
                        If MyIpMac.PPP_IP_INT = 0 Then
                            If MyIpMac.PPP_IP = IPs And MyIpMac.IP.Length > 0 Then
                                AccIndex = i4
                                IP_Obj = MyIpMac
                                Return MyIpMac
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindAccIndex(USR As User, Acc As Integer) As Settings.IP_MAC_Info
        Try
            ' Matches the entry's Acc_index field rather than its position in the list; returns
            ' the entry or Nothing.
            For i4 As Integer = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim MyIpMac As Settings.IP_MAC_Info = USR.Autorize.IP_MAC.Item(i4)
                If USR.Autorize.IP_MAC.Item(i4).Acc_index = Acc Then
                    Return MyIpMac
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindIPIndex(Usr As User, IP As Integer, Optional FindInPPP As Boolean = False, Optional IPs As String = "", Optional AlsoInFields As Boolean = False, Optional IP_LONG As Long = 0) As Settings.IP_MAC_Info
        Try

            ' A non-zero IP is matched against each entry in this order: IP_INT when it is set;
            ' AdditionalIPs against IP_LONG for entries with IP_INT 0, when IP_LONG is positive;
            ' IP_Address personal fields when AlsoInFields is set; and finally PPP_IP_INT when
            ' FindInPPP is set.
            If IP <> 0 Then

                For i2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i2)

                    ' Entries with a numeric address are compared only on IP_INT, so their
                    ' AdditionalIPs are not consulted.
                    If MyIpMac.IP_INT <> 0 Then
                        If MyIpMac.IP_INT = IP And MyIpMac.IP.Length > 0 Then
                            Return MyIpMac
                        End If
                    ElseIf IP_LONG > 0 Then
                        For i3 As Integer = MyIpMac.AdditionalIPs.Count - 1 To 0 Step -1
                            If MyIpMac.AdditionalIPs.Item(i3) = IP_LONG Then
                                Return MyIpMac
                            End If
                        Next
                    End If

                Next

                If AlsoInFields Then
                    For i3 As Integer = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1

                        Dim FlDS As User.PersonalInfo2.FieldsAndValues = Usr.PersonalInfo.Fields.Item(i3)

                        If FlDS.FieldType = FieldTypeInfo.IP_Address Then
                            ' A personal IP_Address field holding the IP returns the user's first
                            ' IP_MAC entry, whichever entry actually carries the address; the
                            ' extra check keeps a zero field value from ever matching.
                            If FlDS.FieldValue2 = IP Then
                                If FlDS.FieldValue2 <> 0 Then
                                    Return Usr.Autorize.IP_MAC.Item(0)
                                End If
                            End If
                        End If

                    Next
                End If


                If FindInPPP Then
                    For i2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i2)
                        If MyIpMac.PPP_IP_INT = IP And MyIpMac.IP.Length > 0 Then
                            Return MyIpMac
                        End If
                    Next
                End If
            Else
                ' With IP 0 the text in IPs is compared with the IP string of entries that have no
                ' numeric form, and with FindInPPP also with PPP_IP where PPP_IP_INT is 0.
                For i2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i2)
                    If MyIpMac.IP_INT = 0 Then
                        If MyIpMac.IP = IPs Then
                            Return MyIpMac
                        End If
                    End If
                Next

                If FindInPPP Then
                    For i2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim MyIpMac As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC.Item(i2)
                        If MyIpMac.PPP_IP_INT = 0 Then
                            If MyIpMac.PPP_IP = IPs And MyIpMac.IP.Length > 0 Then
                                Return MyIpMac
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindIPIndexFromGUID(USR As User, GUID As Long) As Settings.IP_MAC_Info
        Try
            ' Returns the IP_MAC entry with this GUID, scanning from the first entry.
            For i2 As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                Dim MyIpMac As Settings.IP_MAC_Info = USR.Autorize.IP_MAC.Item(i2)
                If MyIpMac.GUID = GUID Then
                    Return MyIpMac
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Friend Function FindIPIndex2(USR As User, IP As String) As Settings.IP_MAC_Info
        Try

            ' Exact string comparison with each entry's IP text; the Integer overload below
            ' compares IP_INT instead.
            For i2 As Integer = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim MyIpMac As Settings.IP_MAC_Info = USR.Autorize.IP_MAC.Item(i2)
                If USR.Autorize.IP_MAC.Item(i2).IP = IP Then
                    Return MyIpMac
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindIPIndex2(USR As User, IP As Integer) As Settings.IP_MAC_Info
        Try

            ' Compares IP_INT with the given integer; with 0 it can return an entry that has no
            ' numeric address.
            For i2 As Integer = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim MyIpMac As Settings.IP_MAC_Info = USR.Autorize.IP_MAC.Item(i2)
                If USR.Autorize.IP_MAC.Item(i2).IP_INT = IP Then
                    Return MyIpMac
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Friend Function FindUSRindexFromLeaseMAC3(MAC As Long) As Boolean
        Try

            ' The result is inverted: False means some stock item already has a MAC_Address field
            ' whose value converts through MACtoLong to this MAC, and True means none does. An
            ' exception is logged and also ends in True.
            For i3 = MyParams.StockItems.Count - 1 To 0 Step -1
                Dim StockI As Settings.StockItemInfo = MyParams.StockItems.Item(i3)

                For i = StockI.Fields.Count - 1 To 0 Step -1
                    Dim SearchField As User.PersonalInfo2.FieldsAndValues = StockI.Fields.Item(i)

                    If SearchField.FieldType = Core.FieldTypeInfo.MAC_Address Then
                        If Not IsNothing(SearchField.FieldValue) Then
                            If MACtoLong(SearchField.FieldValue) = MAC Then
                                Return False
                            End If
                        End If
                    End If

                Next

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return True
    End Function

    Friend Function FindUSRindexFromLeaseMAC2(MAC As Long, TikInd As Integer, OnlyCurMac As Boolean, DialIn As Integer, Optional StartIndex As Integer = 0) As List(Of User)
        Dim Res As New List(Of User)
        Try

            For i = StartIndex To UsersArray.Count - 1

                ' DialIn filter based on DialInName rather than the DialIn flag: 0 skips users
                ' with a dial-in name, 1 keeps only those, and other values keep everyone.
                Select Case DialIn
                    Case 0
                        If UsersArray.Item(i).Autorize.DialInName.Length > 0 Then Continue For
                    Case 1
                        If UsersArray.Item(i).Autorize.DialInName.Length = 0 Then Continue For
                End Select

                ' TikInd -1 means no connection filter; any other value keeps only users that
                ' LinkedToTik2(TikInd) links to that connection.
                If TikInd = -1 Then
                Else
                    If Not UsersArray.Item(i).Billing.LinkedToTik2(TikInd) Then Continue For
                End If

                ' Every matching IP_MAC entry adds the user, so a user with two entries carrying
                ' this MAC appears twice in the result. The scan starts at StartIndex and goes
                ' upward.
                For i3 = 0 To UsersArray.Item(i).Autorize.IP_MAC.Count - 1
                    If UsersArray.Item(i).Autorize.IP_MAC.Item(i3).MAC_INT = MAC Then
                        Res.Add(UsersArray.Item(i))
                    End If
                Next

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    Friend Function FindFieldTypeFromXML(FieldGUID As Long) As Core.FieldTypeInfo
        Try
            ' Returns the FieldType recorded for this field GUID in FieldsAndTypes, or
            ' FieldTypeInfo.Unknown when none is recorded or an error is logged.
            For i = MyParams.FieldsAndTypes.Count - 1 To 0 Step -1
                Dim FAT As Settings.FieldsAndTypesInfo = MyParams.FieldsAndTypes.Item(i)
                If FAT.FieldGUID = FieldGUID Then
                    Return FAT.FieldType
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try

        Return Core.FieldTypeInfo.Unknown
    End Function


    Public Function FindUserFromIP3withRanger(IP_with_Range As String, Optional StartPoint As Integer = 0, Optional SearchInArchive As Boolean = False, Optional ByRef UserIndex As Integer = -1, Optional ByRef IP_Obj As Settings.IP_MAC_Info = Nothing, Optional Users As List(Of User) = Nothing, Optional ByRef IP_index As Integer = -1) As User
        ' Parses "a.b.c.d" or "a.b.c.d/nn" and turns it into a list of numeric addresses through
        ' GetIpList2. It then scans users outward from StartPoint and returns the first one with
        ' an IP_MAC entry that CompareIPwithRange accepts, reporting the entry, its position and
        ' the user's position through the ByRef outputs. Users can replace UsersArray as the list
        ' searched.
        Try

            If IP_with_Range.Length = 0 Then Return Nothing
            If IsNothing(Users) Then Users = UsersArray
            Dim IPaddress() As String = Split(IP_with_Range, ".")   ' parse "a.b.c.d/nn" format string
            Dim HasInterval As Boolean = False                      ' by default has not ranger symbol

            ' Text that does not split into exactly four dot-separated parts is rejected before
            ' the prefix is examined.
            If IPaddress.Length <> 4 Then Return Nothing            ' Bad IP address
            Dim IPRanges() As String = Split(IPaddress(3), "/")     ' and for last In Edges Split ranger
            Dim IPNumber As Byte                                    ' and parse ranger number
            ' Without a "/nn" part the prefix stays 32, so a bare address is treated as a
            ' single-address range.
            IPNumber = 32

            If IPRanges.Length = 2 Then                             ' if here is has 2 IP blocks then correct ranger
                ' Byte.TryParse already rejects negative or non-numeric prefixes and values above
                ' 255; the explicit test then limits the prefix to 0..32, so "/33" returns
                ' Nothing.
                If Byte.TryParse(IPRanges(1), IPNumber) = True Then
                    If IPNumber < 0 Or IPNumber > 32 Then Return Nothing                                ' Bad Ranger
                Else
                    Return Nothing      ' Bad Ranger
                End If
                IPaddress(3) = IPRanges(0)
                HasInterval = True
            ElseIf IPRanges.Length = 1 Then
                'Is Ok
            Else
                Return Nothing        ' Bad Ranger
            End If

            Dim NewIP(3) As Byte                        ' and testing again correct IP address
            For IpPart = 0 To 3
                ' Each octet must parse as a Byte, so "300" or "x" in any position gives Nothing.
                If Not Byte.TryParse(IPaddress(IpPart), NewIP(IpPart)) Then
                    Return Nothing    ' Bad IP address
                End If
            Next

            Dim AdditionalIPs As List(Of Long) = GetIpList2(NewIP, IPNumber)
            ' An empty expansion returns Nothing before any user is visited.
            If AdditionalIPs.Count = 0 Then Return Nothing

            If StartPoint > Users.Count - 1 Then StartPoint = 0             ' if bad startpoint then correct it
            If StartPoint < 0 Then StartPoint = 0
            Dim I As Integer = StartPoint           ' then scan array and testing compare only with enabled addresses
            Dim I2 As Integer = StartPoint - 1
            If MyParams.UniqueAndArchive Then SearchInArchive = True

            While I2 > -1 Or I < Users.Count
                If I < Users.Count Then
                    Dim User As User = Users.Item(I)
                    If Not SearchInArchive Then If User.Billing.Tarif.Archive Then GoTo IN1
                    ' Within one user the entries are tested from the last, so the highest
                    ' matching entry position is the one reported in IP_index.
                    For I2b As Integer = User.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IPMAC As Settings.IP_MAC_Info = User.Autorize.IP_MAC.Item(I2b)
                        If CompareIPwithRange(IPMAC, AdditionalIPs) Then
                            IP_index = I2b
                            IP_Obj = IPMAC
                            UserIndex = I
                            Return User

                        End If
                    Next

IN1:
                End If

                I += 1
                If I2 > -1 Then
                    Dim User As User = Users.Item(I2)
                    If Not SearchInArchive Then If User.Billing.Tarif.Archive Then GoTo IN2
                    For I2b As Integer = User.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IPMAC As Settings.IP_MAC_Info = User.Autorize.IP_MAC.Item(I2b)
                        If CompareIPwithRange(IPMAC, AdditionalIPs) Then
                            IP_index = I2b
                            IP_Obj = IPMAC
                            UserIndex = I2
                            Return User
                        End If
                    Next
                End If
IN2:

                I2 -= 1
            End While


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function GetIpList3(IP As String) As List(Of Long)
        ' Turns a single address, an "a.b.c.d-e.f.g.h" range or an "a.b.c.d/nn" block into numeric
        ' addresses via ConvertIPtoINT2 and a byte-weight formula. Empty text returns an empty
        ' list, and errors are logged with the text that caused them.
        Dim Res As New List(Of Long), Int64IP As Long = 0
        If IP.Length = 0 Then Return Res

        Try
            Dim Lenght() As String = IP.Split("/")

            ' Text without exactly one "/" is first tried as a single address; if ConvertIPtoINT2
            ' gives 0, it is tried as a dash range, and anything else gives an empty list.
            If Lenght.Length <> 2 Then
                Int64IP = 0
                Int64IP = ConvertIPtoINT2(IP)
                If Int64IP = 0 Then
                    Lenght = IP.Split("-")
                    If Lenght.Length = 2 Then

                        Dim FirstI() As String = Split(Lenght(0).Trim(" "), ".")
                        Dim SecondI() As String = Split(Lenght(1).Trim(" "), ".")

                        If FirstI.Length = 4 And SecondI.Length = 4 Then

                            ' Example: "a.b.0.250-a.b.1.3" yields a.b.0.250 to a.b.0.255 and then
                            ' a.b.1.1 to a.b.1.3, nine addresses in all. The inner bounds stop at
                            ' the end octets only when the enclosing octet has reached its end
                            ' value, and otherwise run to 255.
                            For i1 As Integer = CInt(FirstI(0)) To CInt(SecondI(0))
                                For i2 As Integer = CInt(FirstI(1)) To CInt(SecondI(1))
                                    For i3 As Integer = CInt(FirstI(2)) To If(i2 = SecondI(1), CInt(SecondI(2)), 255)
                                        For i4 As Integer = CInt(FirstI(3)) To If(i3 = SecondI(2), CInt(SecondI(3)), 255)
                                            ' Last octets of 0 are never emitted.
                                            If i4 > 0 Then
                                                Dim StrIP As String = ""
                                                StrIP = i1 & "." & i2 & "." & i3 & "." & i4
                                                Int64IP = ConvertIPtoINT2(StrIP)
                                                If Int64IP <> 0 Then Res.Add(Int64IP)
                                            End If
                                        Next
                                        ' After the first inner run, the starting octets are reset
                                        ' to 1, so later blocks begin at .1 instead of repeating
                                        ' the first address's octet.
                                        FirstI(3) = "1"
                                    Next
                                    FirstI(2) = "1"
                                Next
                                FirstI(1) = "1"
                            Next
                        End If
                    End If
                Else
                    Res.Add(Int64IP)
                End If

                Return Res
            End If

            ' The prefix text is converted to UInt32; text that cannot be converted raises, is
            ' logged with the address, and an empty list is returned.
            Dim Prefix As UInt32 = CType(Lenght(1), UInt32)
            Dim suffixLen As UInt32 = 32 - Prefix
            ' Prefixes below 18 return an empty list, which caps the expansion at 1 << 14 = 16384
            ' addresses.
            If Prefix < 18 Then Return Res
            Dim Cnt As UInt32 = 1 << suffixLen

            Dim ipBytes As Byte() = Net.IPAddress.Parse(Lenght(0)).GetAddressBytes()

            ' Shifting all ones right by the prefix leaves only the host bits set; /24 gives &HFF.
            ' BitConverter returns the bytes in machine order, and the reverse puts the most
            ' significant byte first on little-endian machines, matching the order GetAddressBytes
            ' uses.
            Dim networkMask As UInt32 = &HFFFFFFFFUI >> CInt(Prefix)
            Dim networkMaskBytes As Byte() = BitConverter.GetBytes(networkMask)
            Array.Reverse(networkMaskBytes)

            Dim lowerBytes(0 To ipBytes.Length - 1) As Byte
            For i As Integer = 0 To ipBytes.Length - 1
                ' OR-ing the host bits into the address gives the last address of the block, so
                ' lowerBytes actually holds the top address; for "x.y.z.5/30" it holds x.y.z.7.
                lowerBytes(i) = CByte(ipBytes(i) Or networkMaskBytes(i))
            Next

            Dim LowerLong() As Long 'in Integers
            LowerLong = {lowerBytes(0), lowerBytes(1), lowerBytes(2), lowerBytes(3)}

            Dim Lower As Net.IPAddress = New Net.IPAddress(lowerBytes)


            ' Emits Cnt values counting down from that top address, weighting the octets by
            ' IP_Octet_0, IP_Octet_1, 256 and 1. For "x.y.z.5/30" the list is x.y.z.7, .6, .5, .4.
            For i As Integer = 0 To Cnt - 1
                Res.Add(LowerLong(0) * IP_Octet_0 + LowerLong(1) * IP_Octet_1 + LowerLong(2) * 256 + LowerLong(3))
                LowerLong(3) -= 1
                ' When the last octet drops below 0 it wraps to 255 and borrows from the octet
                ' above, and the loop carries the borrow further up if needed.
                If LowerLong(3) < 0 Then
                    LowerLong(3) = 255
                    LowerLong(2) -= 1
                    For i3 As Integer = 2 To 0 Step -1
                        If LowerLong(i3) < 0 Then
                            LowerLong(i3) = 255
                            If i3 > 0 Then LowerLong(i3 - 1) -= 1
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, "ErrIP = " & IP)
        End Try

        Return Res
    End Function

    Public Function FindUsrIndexFrom_IPTVPORTAL_ID(IPTVPORTAL_ID As Integer, ExcludeGUID As Long) As User
        Try
            'Needs for IPTVPORTAL.RU
            If IPTVPORTAL_ID <= -1 Then Return Nothing

            ' Returns another user whose IPTVPORTAL_UserID equals the given ID, skipping the user
            ' whose ShortGUID is ExcludeGUID. The users are copied under the UsersArray lock
            ' first, so the scan runs on a snapshot. IDs of -1 or less return Nothing.
            Dim _UsersArray As New List(Of User)
            SyncLock UsersArray
                _UsersArray.AddRange(UsersArray)
            End SyncLock

            For i = _UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = _UsersArray.Item(i)
                If TestUsr.Billing.IPTVPORTAL_UserID = IPTVPORTAL_ID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

            _UsersArray.Clear
            _UsersArray = Nothing

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFromProstoID(Prosto_ID As Integer, ExcludeGUID As Long) As User
        Try
            'Needs for ProstoTV
            If Prosto_ID <= -1 Then Return Nothing

            ' Same snapshot-and-scan pattern as the IPTVPORTAL lookup, matching ProstoTV_UserID
            ' and excluding the ExcludeGUID user.
            Dim _UsersArray As New List(Of User)
            SyncLock UsersArray
                _UsersArray.AddRange(UsersArray)
            End SyncLock

            For i = _UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = _UsersArray.Item(i)
                If TestUsr.Billing.ProstoTV_UserID = Prosto_ID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

            _UsersArray.Clear
            _UsersArray = Nothing

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFromSmotreshkaID(SmotreshkaID As String, ExcludeGUID As Long) As User
        Try
            'Needs for smotreshka
            If SmotreshkaID.Length = 0 Then Return Nothing
            ' The ID string itself is not stored; the text's GetHashCode value is compared with
            ' SmotreshkaUserID_INT, and users whose stored value is 0 are skipped. A user matches
            ' only if that stored value was produced from the same text in the same way. This scan
            ' reads UsersArray directly, without taking a snapshot.
            Dim HHH As Integer = SmotreshkaID.GetHashCode
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = UsersArray.Item(i)
                If TestUsr.Billing.SmotreshkaUserID_INT <> 0 Then
                    If TestUsr.Billing.SmotreshkaUserID_INT = HHH Then
                        If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFromTvimeID(TvimeID As String, ExcludeGUID As Long) As User
        Try
            'Needs for tvime
            If TvimeID.Length = 0 Then Return Nothing
            ' Both sides are lower-cased and trimmed, so login text that differs only in case or
            ' surrounding spaces still matches.
            TvimeID = TvimeID.ToLower.Trim
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = UsersArray.Item(i)
                If TestUsr.Billing.Tvime_UserLogin.ToLower.Trim = TvimeID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFromUserSideID(UserSideID As Integer, ExcludeGUID As Long) As User
        Try
            'Needs for UserSide
            If UserSideID <= -1 Then Return Nothing
            ' Returns another user with this UserSideID, excluding the ExcludeGUID user; IDs of -1
            ' or less return Nothing.
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = UsersArray.Item(i)
                If TestUsr.Billing.UserSideID = UserSideID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFromOmegaID(OmegaID As Integer, ExcludeGUID As Long) As User
        Try
            'Needs for OmegaTV
            If OmegaID <= -1 Then Return Nothing
            ' Returns another user with this OmegaTVUserID, excluding ExcludeGUID; IDs of -1 or
            ' less return Nothing.
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = UsersArray.Item(i)
                If TestUsr.Billing.OmegaTVUserID = OmegaID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFrom24hID(TV24hID As Integer, ExcludeGUID As Long) As User
        Try
            'Needs for 24h TV
            If TV24hID <= -1 Then Return Nothing
            ' Returns another user with this TV24hUserID, excluding ExcludeGUID; IDs of -1 or less
            ' return Nothing.
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = UsersArray.Item(i)
                If TestUsr.Billing.TV24hUserID = TV24hID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindUsrIndexFromIPTVmediaID(UserID As Integer, ExcludeGUID As Long) As User
        Try
            'Needs for IPTVmedia
            If UserID <= -1 Then Return Nothing
            ' Returns another user with this IPTVmedia_UserID, excluding ExcludeGUID; IDs of -1 or
            ' less return Nothing.
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim TestUsr = UsersArray.Item(i)
                If TestUsr.Billing.IPTVmedia_UserID = UserID Then
                    If Not TestUsr.Autorize.ShortGUID = ExcludeGUID Then Return TestUsr
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Friend Function FindToponymByID(ID As Long) As Settings.ToponymsClass
        Try

            ' Linear scan for the toponym with this id; it needs no sort order, unlike
            ' FindInToponymsByID.
            For i = MyParams.Toponyms.Count - 1 To 0 Step -1
                Dim obj2 As Settings.ToponymsClass = MyParams.Toponyms.Item(i)
                If obj2.id = ID Then
                    Return obj2
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindToponymWithParentAndName(Name As String, Parent As Long)
        Try

            ' The function has no declared return type, so it returns Object and callers receive
            ' the toponym late-bound. Both Parent and the exact Name must match.
            For i = MyParams.Toponyms.Count - 1 To 0 Step -1
                If MyParams.Toponyms.Item(i).Parent = Parent Then
                    If MyParams.Toponyms.Item(i).Name = Name Then
                        Return MyParams.Toponyms.Item(i)
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindShortcuts(GUID As Long) As Settings.ShortcutInfo
        Try
            ' Returns the shortcut with this GUID, or Nothing.
            For i = MyParams.Shortcuts.Count - 1 To 0 Step -1
                Dim SI As Settings.ShortcutInfo = MyParams.Shortcuts.Item(i)
                If SI.GUID = GUID Then
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Топонимы отсортированы при чтении, делаем быстрый и медленный поиск
    ''' </summary>
    Public Function FindInToponymsByParent(SearchVal As Long, StartPos As Integer, PrevStartPos As Integer, EndRangePos As Integer) As Integer
        ' Jump search over MyParams.Toponyms, which must be ordered by Parent; it returns the
        ' first position whose Parent equals SearchVal, or -1. Each call compares the value at
        ' StartPos, then jumps halfway toward EndRangePos or back toward the previous start, and
        ' switches to a linear scan once the jump is short. Example: StartPos 100, PrevStartPos 0,
        ' EndRangePos 200 with a larger value wanted jumps to 151; if 151 then overshoots, it
        ' steps back to 126 with 151 as the new end, and since 126 - 151 is less than 6 the range
        ' 126..151 is scanned linearly.
        Try
            Dim FirstToponimID As Long
            ' A StartPos outside the list returns -1 before anything is read.
            If StartPos >= 0 And StartPos < MyParams.Toponyms.Count Then
                FirstToponimID = MyParams.Toponyms.Item(StartPos).Parent
            Else
                Return -1
            End If

            ' A jump shorter than 6, including any backward jump where the difference is negative,
            ' ends the halving, and StartPos..EndRangePos is scanned position by position for the
            ' first equal Parent.
            If StartPos - PrevStartPos < 6 Then
                For i = StartPos To EndRangePos
                    If MyParams.Toponyms.Item(i).Parent = SearchVal Then
                        Return i
                    End If
                Next
                Return -1
            End If

            While StartPos < MyParams.Toponyms.Count
                Dim newStartPos As Integer
                If SearchVal < FirstToponimID Then
                    ' Moving back: newStartPos lies half the distance to EndRangePos behind
                    ' StartPos, minus 1, clamped at 0, and the old StartPos becomes the new end of
                    ' the range.
                    newStartPos = CInt(Math.Ceiling(StartPos + (StartPos - EndRangePos) / 2.0) - 1)
                    If newStartPos < StartPos Then
                        If newStartPos < 0 Then
                            newStartPos = 0
                        End If
                        EndRangePos = StartPos
                        Return FindInToponymsByParent(SearchVal, newStartPos, StartPos, EndRangePos)
                    Else
                        If MyParams.Toponyms.Item(StartPos).Parent = SearchVal Then
                            Return StartPos
                        Else
                            Return -1
                        End If
                    End If
                ElseIf SearchVal = FirstToponimID Then
                    Dim Pos As Integer
                    Pos = StartPos
                    ' On an exact hit the position is walked back over equal Parents, so the first
                    ' entry of the run is returned; for example, equal values at 40..44 and a hit
                    ' at 43 return 40.
                    While MyParams.Toponyms.Item(Pos).Parent = SearchVal And Pos >= 0
                        Pos -= 1
                        If Pos < 0 Then Exit While
                    End While

                    Return Pos + 1
                Else
                    ' Moving forward: half the distance to EndRangePos plus 1; for StartPos 100
                    ' and EndRangePos 200 that is 151. If no forward step remains, StartPos itself
                    ' decides the result.
                    newStartPos = CInt(Math.Ceiling(StartPos + (EndRangePos - StartPos) / 2.0) + 1)
                    If newStartPos <= StartPos Then
                        If MyParams.Toponyms.Item(StartPos).Parent = SearchVal Then
                            Return StartPos
                        Else
                            Return -1
                        End If
                    Else
                        Return FindInToponymsByParent(SearchVal, newStartPos, StartPos, EndRangePos)
                    End If
                End If
            End While
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function

    Friend Function FindDeletedMasterFromGUID(GUID As Long) As Settings.DeletedMasterInfo
        Try
            ' Returns the deleted master with this GUID, skipping Nothing entries in the list.
            For i = MyParams.DeletedMasters.Count - 1 To 0 Step -1
                Dim DM As Settings.DeletedMasterInfo = MyParams.DeletedMasters.Item(i)
                If IsNothing(DM) Then Continue For
                If DM.GUID = GUID Then
                    Return DM
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindInToponymsByID(SearchVal As Long, StartPos As Integer, PrevStartPos As Integer, EndRangePos As Integer) As Integer
        Try
            ' Same jump-search scheme as FindInToponymsByParent, but keyed on id. It needs
            ' MyParams.Toponyms ordered by id, rejects negative ids at once, and checks positions
            ' and Nothing entries before reading them.
            If SearchVal < 0 Then Return -1
            ' Short or backward jumps fall back to a bounded linear scan of StartPos..EndRangePos
            ' that ignores positions outside the list and Nothing entries.
            If StartPos - PrevStartPos < 6 Then
                For i = StartPos To EndRangePos
                    If i >= 0 AndAlso i < MyParams.Toponyms.Count Then

                        Dim XX As Settings.ToponymsClass = MyParams.Toponyms.Item(i)

                        If Not IsNothing(XX) Then
                            If XX.id = SearchVal Then
                                Return i
                            End If
                        End If

                    End If
                Next
                Return -1
            End If

            Dim x As Long
            If StartPos >= 0 And StartPos < MyParams.Toponyms.Count Then
                x = MyParams.Toponyms.Item(StartPos).id
            Else
                Return -1
            End If

            Do While StartPos < MyParams.Toponyms.Count
                Dim newStartPos As Integer
                If SearchVal < x Then
                    newStartPos = CInt(Math.Ceiling(StartPos + (StartPos - EndRangePos) / 2.0) - 1)
                    If newStartPos < StartPos Then
                        ' When the range has already collapsed onto StartPos, the search returns
                        ' -1 instead of recursing again with the same bounds.
                        If EndRangePos = StartPos Then Return -1
                        If newStartPos < 0 Then
                            newStartPos = 0
                        End If
                        EndRangePos = StartPos
                        Return FindInToponymsByID(SearchVal, newStartPos, StartPos, EndRangePos)
                    Else
                        If StartPos >= 0 And StartPos < MyParams.Toponyms.Count Then
                            If MyParams.Toponyms.Item(StartPos).id = SearchVal Then
                                Return StartPos
                            Else
                                Return -1
                            End If
                        Else
                            Return -1
                        End If
                    End If


                ElseIf SearchVal = x Then
                    Dim Pos As Integer
                    ' On an exact hit the position is walked back to the first entry with the same
                    ' id, as in the Parent search.
                    Pos = StartPos
                    If Pos >= 0 And Pos < MyParams.Toponyms.Count Then
                        While MyParams.Toponyms.Item(Pos).id = SearchVal And Pos >= 0
                            Pos -= 1
                            If Pos < 0 Then
                                Exit While
                            End If
                        End While
                    End If
                    Return Pos + 1
                Else
                    newStartPos = CInt(Math.Ceiling(StartPos + (EndRangePos - StartPos) / 2.0) + 1)
                    If newStartPos <= StartPos Then
                        If StartPos >= 0 And StartPos < MyParams.Toponyms.Count Then
                            If MyParams.Toponyms.Item(StartPos).id = SearchVal Then
                                Return StartPos
                            Else
                                Return -1
                            End If
                        Else
                            Return -1
                        End If
                    Else
                        ' A collapsed range also stops the forward step with -1, so the recursion
                        ' always ends.
                        If EndRangePos = StartPos Then Return -1
                        Return FindInToponymsByID(SearchVal, newStartPos, StartPos, EndRangePos)
                    End If
                End If
            Loop
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function

#End Region

#Region "Find from GUID (the lists the server sends)"

    Public Function FindTriggerIndexFromGUID2(GUID As Long) As Settings.TriggerInfo
        Try
            ' Unlike FindTriggerIndexFromGUID, Nothing entries are skipped, because AndAlso does
            ' not read GUID from a missing item.
            For i As Integer = MyParams.Triggers.Count - 1 To 0 Step -1
                If Not IsNothing(MyParams.Triggers(i)) AndAlso MyParams.Triggers(i).GUID = GUID Then Return MyParams.Triggers(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindTelnetIndexFromGUID2(GUID As Long) As Settings.TelnetConnectionInfo
        Try
            ' Telnet lookup that tolerates Nothing entries; unlike FindTelnetFromGUID it has no
            ' below-10000 cut-off.
            For i As Integer = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                If Not IsNothing(MyParams.MyTelnetConnections(i)) AndAlso MyParams.MyTelnetConnections(i).GUID = GUID Then Return MyParams.MyTelnetConnections(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindLanIndexFromGUID2(GUID As Long) As Settings.LanListInfo
        Try
            ' GUID lookup over LansList that skips Nothing entries. Unlike FindLanIndex2 it does
            ' not check whether LansList itself is Nothing, so a missing list raises inside the
            ' Try, is logged and gives Nothing.
            For i As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                If Not IsNothing(MyParams.LansList(i)) AndAlso MyParams.LansList(i).GUID = GUID Then Return MyParams.LansList(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindPayBonusFromGUID2(GUID As Long) As Settings.BonusInfo
        Try
            ' Pay-bonus lookup that skips Nothing entries through AndAlso; otherwise it is the
            ' same as FindPayBonusFromGUID.
            For i As Integer = MyParams.PayBonuses.Count - 1 To 0 Step -1
                If Not IsNothing(MyParams.PayBonuses(i)) AndAlso MyParams.PayBonuses(i).GUID = GUID Then Return MyParams.PayBonuses(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

#End Region

End Module
