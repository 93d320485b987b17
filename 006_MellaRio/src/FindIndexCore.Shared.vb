' The console's lookups that the server program (003_ZentaLia) links too; there (Mikrotik) the module stands in the ZentaLia namespace.
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Module FindIndexCore
    Public Function FindShortcutByIconID(IconID As Long) As Settings.ShortcutInfo
        Try
            For i = MyParams.Shortcuts.Count - 1 To 0 Step -1
                Dim SI As Settings.ShortcutInfo = MyParams.Shortcuts.Item(i)
                If SI.IconID = IconID Then
                    Return SI
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindRouterTypeIndexFromGUID(GUID As Long, Optional ByRef RouterTypeInd As Integer = -1) As Settings.RouterTypeInfo
        Try
            For i = MyParams.RouterTypes.Count - 1 To 0 Step -1
                If MyParams.RouterTypes.Item(i).GUID = GUID Then
                    RouterTypeInd = i
                    Return MyParams.RouterTypes.Item(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function FindCashierGroupIndexFromGUID(GUID As Long) As Settings.CashierGroupInfo
        Try

            For i = MyParams.CashierGroups.Count - 1 To 0 Step -1
                Dim GrI As Settings.CashierGroupInfo = MyParams.CashierGroups.Item(i)
                If IsNothing(GrI) Then Continue For
                If GrI.GUID = GUID Then
                    Return GrI
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function FindColIndexFromTag(Tag As Long) As Integer
        Try

            Dim i As Integer

            For i = MyParams.Columns.Count - 1 To 0 Step -1

                If MyParams.Columns.Item(i).ColumnID = Tag Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    Public Function GetTelnetGUID(Sender As ComboBox) As Object
        Dim T As Integer
        T = -1
        Dim Sel As Long = 0
        Try

            T = FindTelnetIndex(Sender.Text)
            If T > -1 Then Sel = MyParams.MyTelnetConnections.Item(T).GUID
            If Sender.SelectedIndex = 1 Then Sel = 77777777777

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Sel
    End Function

    Public Sub SetTelnetIndex(ByRef Sender As ComboBox, TelnetGUID As Long)
        Try

            If TelnetGUID = 77777777777 Then
                Sender.SelectedIndex = 1
            Else
                Dim Ind As Integer = FindTelnetIndexFromGUID(TelnetGUID)
                If Ind > -1 Then
                    Sender.SelectedIndex = Ind + 2
                Else
                    Sender.SelectedIndex = -1
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Function FindSellingPointIndexFromName(Name As String) As Integer
        Try
            Name = Name.ToUpper

            For i = MyParams.SellingPoints.Count - 1 To 0 Step -1

                If MyParams.SellingPoints.Item(i).NameUP = Name Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    Public Function FindColIndexFromName(ColumnName As String) As Integer
        Try
            For i = MyParams.Columns.Count - 1 To 0 Step -1

                If MyParams.Columns.Item(i).ColumnName = ColumnName Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return -1

    End Function

    ''' <summary>
    ''' Ищу индекс пользователя по имени Тарифа
    ''' </summary>
    Friend Function FindUSRIndexFromTarif(GroupName As String) As User

        Try

            If GroupName.Length = 0 Then Return Nothing
            GroupName = GroupName.ToUpper

            'custom find users
            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If Usr.Billing.Tarif.NameUP = GroupName Then
                    Return Usr
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ищу индекс пользователя по имени Тарифа
    ''' </summary>
    Friend Function FindUSRsIndexFromTarif(TarifName As String, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Res As New List(Of Integer)
        Try

            If TarifName.Length = 0 Then Return Res
            TarifName = TarifName.ToUpper

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If TikInd = -1 Then
                    If Usr.Billing.Tarif.NameUP = TarifName Then
                        Res.Add(i3)
                    End If
                Else
                    If Usr.Billing.LinkedToTik2(TikInd) Then
                        If Usr.Billing.Tarif.NameUP = TarifName Then
                            Res.Add(i3)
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
    ''' Ищу индекс пользователя по имени группы
    ''' </summary>
    Friend Function FindUSRsIndexFromGroup(GroupName As String, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Res As New List(Of Integer)

        Try

            If GroupName.Length = 0 Then Return Res
            GroupName = GroupName.ToUpper

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If TikInd = -1 Then
                    If Usr.Billing.Group.NameUP = GroupName Then
                        Res.Add(i3)
                    End If
                Else
                    If Usr.Billing.LinkedToTik2(TikInd) Then
                        If Usr.Billing.Group.NameUP = GroupName Then
                            Res.Add(i3)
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
    ''' Ищу индекс пользователя по GUID услуги
    ''' </summary>
    Friend Function FindUSRsIndexFromService(ServiceGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Res As New List(Of Integer)

        Try

            Dim ServiceExists As Settings.CustomServiceInfo = FindServiceIndexFromGUID(ServiceGUID)
            If Not IsNothing(ServiceExists) Then

                'custom find users
                Dim i2 = 0

                For i3 = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArray.Item(i3)
                    If TikInd = -1 Then
                        'no TikInd
                        For Each CSI As CurServiceInfo In Usr.Billing.CurServices
                            If CSI.DstGUID = ServiceExists.GUID Then
                                Res.Add(i2)
                                Exit For
                            End If
                        Next
                    Else
                        'with TikInd
                        If Usr.Billing.LinkedToTik2(TikInd) Then
                            For Each CSI As CurServiceInfo In Usr.Billing.CurServices
                                If CSI.DstGUID = ServiceExists.GUID Then
                                    Res.Add(i2)
                                    Exit For
                                End If
                            Next
                        End If
                    End If


                    i2 += 1
                Next

            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Ищу индекс пользователя по GUID Резервирования
    ''' </summary>
    Friend Function FindUSRsIndexInReserving(ReservingGUID As Long, Optional TikInd As Integer = -1) As List(Of Integer)
        Dim Res As New List(Of Integer)
        Try

            'custom find users
            Dim i2 = 0

            For i3 = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray.Item(i3)
                If TikInd = -1 Then
                    If Usr.Billing.ReservingParentGUID = ReservingGUID Then
                        If IsReserving(Usr) Then Res.Add(i2)
                    End If
                Else
                    'With TikInd
                    If Usr.Billing.ReservingParentGUID = ReservingGUID Then
                        If Usr.Billing.LinkedToTik2(TikInd) Then
                            If IsReserving(Usr) Then Res.Add(i2)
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

    Friend Function FindUSRindexFromShortGUID3I(ShortGUID As Long, Optional StartIndex As Integer = 0) As Integer
        Try

            If StartIndex >= UsersArray.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0

            For i = StartIndex To UsersArray.Count - 1

                If UsersArray.Item(i).Autorize.ShortGUID = ShortGUID Then
                    Return i
                End If

            Next

            For i = 0 To StartIndex - 1

                If UsersArray.Item(i).Autorize.ShortGUID = ShortGUID Then
                    Return i
                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Friend Function FindSMSCardIndex(Optional Name As String = "", Optional ID As String = "") As Integer
        Try
            If IsNothing(MyParams.SMSCards) = False Then

                Dim Name2 As String = Name.ToUpper
                If ID.Length = 0 Then ID = Chr(0)
                For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim LI As SMSCardsInfo = MyParams.SMSCards.Item(i)
                    If LI.CardNameUP = Name2 Or LI.ID = ID Then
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

    ''' <summary>
    ''' Получаем все выделенные ЧЕКЕД элементы из списка
    ''' </summary>
    Friend Function GetCheckedItems2(ListObj As ListView) As Long()
        Dim cache As New List(Of Long)
        Try
            For Each TmpIndex In ListObj.CheckedIndices
                cache.Add(CLng(ListObj.Items.Item(TmpIndex).tag))
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return cache.ToArray
    End Function

    Public Function CompareIPwithRange(IP_Obj As Settings.IP_MAC_Info, AdditionalIPs As List(Of Long)) As Boolean
        Try
            If IP_Obj.AdditionalIPs.Count <> AdditionalIPs.Count Then Return False
            For i4 = IP_Obj.AdditionalIPs.Count - 1 To 0 Step -1
                If IP_Obj.AdditionalIPs.Item(i4) <> AdditionalIPs.Item(i4) Then
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    Public Function GetIpList2(ipBytes As Byte(), Suffix As Byte) As List(Of Long)
        Dim Res As New List(Of Long)

        Try
            Dim Prefix As UInt32 = CType(Suffix, UInt32)
            Dim suffixLen As UInt32 = 32 - Prefix
            If Prefix < 18 Then Return Res
            Dim Cnt As UInt32 = 1 << suffixLen

            Dim networkMask As UInt32 = &HFFFFFFFFUI >> CInt(Prefix)
            Dim networkMaskBytes As Byte() = BitConverter.GetBytes(networkMask)
            Array.Reverse(networkMaskBytes)

            Dim lowerBytes(0 To ipBytes.Length - 1) As Byte
            For i As Integer = 0 To ipBytes.Length - 1
                lowerBytes(i) = CByte(ipBytes(i) Or networkMaskBytes(i))
            Next

            Dim LowerLong() As Long 'in Integers
            LowerLong = {lowerBytes(0), lowerBytes(1), lowerBytes(2), lowerBytes(3)}


            For i As Integer = 0 To Cnt - 1
                Res.Add(LowerLong(0) * 16777216 + LowerLong(1) * 65536 + LowerLong(2) * 256 + LowerLong(3))
                LowerLong(3) -= 1
                If LowerLong(3) < 0 Then
                    LowerLong(3) = 255
                    LowerLong(2) -= 1
                    For i3 As Integer = 2 To 0 Step -1
                        If LowerLong(i3) < 0 Then
                            LowerLong(i3) = 255
                            LowerLong(i3 - 1) -= 1
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try

        Return Res

    End Function
    ''' <summary>
    ''' The client with this short GUID, searched from StartIndex; Nothing when none.
    ''' </summary>
    Friend Function FindUSRindexFromShortGUID3(ShortGUID As Long, Optional StartIndex As Integer = 0) As User
        Try
            Return FindUSRindexFromShortGUID(ShortGUID, StartIndex, Nothing)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Index of the master whose full name matches, ignoring case; -1 when none.
    ''' </summary>
    Public Function FindMasterIndex(FIO As String) As Integer
        Try
            FIO = FIO.ToUpper
            For I = MyParams.TicketsMasters.Count - 1 To 0 Step -1
                If FIO = MyParams.TicketsMasters(I).FIO_UP.Trim.ToUpper Then Return I
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' The scan runs down from StartIndex to 0, then up from StartIndex to the end, so matches near
    ''' the hint are found first. With MyConnection given, users with this ShortGUID that are not
    ''' linked to that router are skipped.
    ''' </summary>
    Friend Function FindUSRindexFromShortGUID2(ShortGUID As Long, Optional StartIndex As Integer = 0, Optional MyConnection As Settings.Connection = Nothing) As Integer
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            If UsersCopy.Count = 0 Then Return -1
            ' An out-of-range StartIndex is reset to 0 rather than failing.
            If StartIndex >= UsersCopy.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0
            For I = StartIndex To 0 Step -1
                Dim Obj = UsersCopy(I)
                If IsNothing(Obj) = False Then
                    If Obj.Autorize.ShortGUID = ShortGUID Then
                        If IsNothing(MyConnection) = False Then
                            If Obj.Billing.LinkedToTik3(MyConnection) = True Then Return I
                        Else
                            Return I
                        End If
                    End If
                End If
            Next
            For I = StartIndex To UsersCopy.Count - 1
                Dim Obj = UsersCopy(I)
                If IsNothing(Obj) = False Then
                    If Obj.Autorize.ShortGUID = ShortGUID Then
                        If IsNothing(MyConnection) = False Then
                            If Obj.Billing.LinkedToTik3(MyConnection) = True Then Return I
                        Else
                            Return I
                        End If
                    End If
                End If
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' The scan runs from StartIndex to the end, then wraps over 0..StartIndex-1, so every user is
    ''' checked once. Example: with 5 users and StartIndex 3, the order is 3,4,0,1,2.
    ''' </summary>
    Friend Function FindUSRindexFromShort2GUID2(ShortGUID As Integer, Optional StartIndex As Integer = 0) As User
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            If StartIndex >= UsersCopy.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0
            For I = StartIndex To UsersCopy.Count - 1
                If UsersCopy(I).Autorize.ShortGUID2 = ShortGUID Then Return UsersCopy(I)
            Next
            For I = 0 To StartIndex - 1
                If UsersCopy(I).Autorize.ShortGUID2 = ShortGUID Then Return UsersCopy(I)
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
End Module
#If Mikrotik Then
End Namespace
#End If
