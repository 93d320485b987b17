Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module FindIndexCore

    Public Function FindColIndexFromTag(Tag As Long) As Integer
        Try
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
    ''' The telnet lists show two fixed rows before the connections: row 1 stands for the
    ''' value 77777777777, a connection at index N stands at row N + 2.
    ''' </summary>
    Public Function GetTelnetGUID(Sender As ComboBox) As Object
        Dim T As Integer = -1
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

    Public Function FindLiqpayFromName(LiqpayName As String) As Integer
        Try
            Call ReadLiqpays(Nothing)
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

    Public Function FindYandexFromName(YandexName As String) As Integer
        Try
            Call ReadYandexes(Nothing)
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

    Public Function FindYandexFromGUID(GUID As Long) As Integer
        Try
            Call ReadYandexes(Nothing)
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
    ''' Index of the master whose full name matches, ignoring case; -1 when none.
    ''' </summary>
    Public Function FindMasterIndex(FIO As String) As Integer
        Try
            FIO = FIO.ToUpper
            For I = MyParams.TicketsMasters.Count - 1 To 0 Step -1
                If FIO = MyParams.TicketsMasters(I).FIO_UP Then Return I
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Index of an SMS card found by its name (ignoring case) or, when the name is empty, by
    ''' its GUID; -1 when none.
    ''' </summary>
    Friend Function FindSMSCardIndex(Name As String, GUID As Object) As Integer
        Try
            If IsNothing(MyParams.SMSCards) Then Return -1
            Dim NameUP As String = Name.ToUpper
            For I As Integer = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim Object1 As SMSCardsInfo = MyParams.SMSCards.Item(I)
                If IsNothing(Object1) Then Continue For
                If NameUP.Length > 0 Then
                    If Object1.Name.ToUpper = NameUP Then Return I
                ElseIf Object1.GUID = CLng(GUID) Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Index in UsersArray of the client with this short GUID; -1 when none.
    ''' </summary>
    Friend Function FindUSRindexFromShortGUID3I(ShortGUID As Long, Optional StartIndex As Integer = 0) As Integer
        Dim UserIndex As Integer = -1
        Try
            If IsNothing(FindUSRindexFromShortGUID(ShortGUID, StartIndex, Nothing, UserIndex)) Then Return -1
        Catch ex As Exception
            ErrorToLog(ex)
            Return -1
        End Try
        Return UserIndex
    End Function

    ''' <summary>
    ''' Indexes in UsersArray of the clients in the named group (ignoring case). A TikInd above
    ''' -1 keeps only the clients of that router.
    ''' </summary>
    Friend Function FindUSRsIndexFromGroup(GroupName As String, TikInd As Integer) As List(Of Integer)
        Dim Result As New List(Of Integer)
        Try
            Dim GroupUP = GroupName.ToUpper
            SyncLock UsersArray
                For I As Integer = 0 To UsersArray.Count - 1
                    Dim Obj As User = UsersArray(I)
                    If IsNothing(Obj) Then Continue For
                    If Obj.Billing.Group.NameUP <> GroupUP Then Continue For
                    If TikInd > -1 Then If Obj.Billing.LinkedToTik2(TikInd) = False Then Continue For
                    Result.Add(I)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The first client on the named tariff (ignoring case), or Nothing.
    ''' </summary>
    Friend Function FindUSRIndexFromTarif(TarifName As String) As User
        Try
            Dim TARIFUP = TarifName.ToUpper
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For I As Integer = 0 To UsersCopy.Count - 1
                Dim Obj = UsersCopy(I)
                If IsNothing(Obj) = False Then If Obj.Billing.Tarif.NameUP = TARIFUP Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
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
                Res.Add(LowerLong(0) * 16581375 + LowerLong(1) * 65025 + LowerLong(2) * 255 + LowerLong(3))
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

End Module
End Namespace
