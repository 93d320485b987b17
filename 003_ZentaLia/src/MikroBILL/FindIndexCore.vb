' Linear lookups over the shared in-memory configuration collections in MyParams, over
' DirectMessages and over the global UsersArray, matching elements by GUID, numeric ID, type or
' name. Every method wraps its scan in Try/Catch and falls back to a not-found value: Nothing for
' object results, -1 for index results and 0 for the pool GUID. Most loops walk from the last
' element down, so when duplicates exist the highest-index match wins; the two web template
' lookups walk forward and return the first. Most external-TV user lookups copy UsersArray under
' SyncLock and scan the copy, so the lock is held only while copying. Index results point into the
' live MyParams lists and stay meaningful only until those lists change.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' Scans MyParams.TicketsTypes from the end and returns the matching entry, writing its
    ''' position into Ind. Ind is assigned only on a match; when nothing matches or an exception is
    ''' logged it keeps the caller's value, so callers should test the return for Nothing rather
    ''' than rely on Ind.
    ''' </summary>
    Public Function FindTicketTypeByID(ID As Int64, ByRef Ind As Integer) As TicketsTypeInfo
        Try
            For i = MyParams.TicketsTypes.Count - 1 To 0 Step -1
                Dim TT = MyParams.TicketsTypes(i)
                If TT.ID = ID Then
                    Ind = i
                    Return TT
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Forward scan of MyParams.WEB_Templates comparing DB_ID, so with duplicate IDs the
    ''' lowest-index template is returned; Nothing when none matches.
    ''' </summary>
    Friend Function FindWEBTemplateByID(ID As Int64) As Settings.WEB_Template_Info
        Try
            For i = 0 To MyParams.WEB_Templates.Count - 1
                Dim WT As Settings.WEB_Template_Info = MyParams.WEB_Templates(i)
                If WT.DB_ID = ID Then
                    Return WT
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Loose, case-insensitive match of a template by file name: the argument and each stored
    ''' FileName are both upper-cased before comparing.
    ''' </summary>
    Friend Function FindWEBTemplateByName(Name As String) As Settings.WEB_Template_Info
        Try
            ' Upper-casing happens before the directory and extension are stripped, so a full path
            ' such as C:\Web\Index.htm reduces to INDEX and only that stem is searched for.
            Name = Name.ToUpper
            Name = IO.Path.GetFileNameWithoutExtension(Name)
            For i = 0 To MyParams.WEB_Templates.Count - 1
                Dim WT = DirectCast(MyParams.WEB_Templates(i), Settings.WEB_Template_Info)
                ' A stored name qualifies only if it contains the stem and is more than 7
                ' characters longer than it. With stem INDEX (5 chars), templates\index.html (20
                ' chars) passes because 15 > 7, while INDEX.HTML (10 chars) fails because 5 is not
                ' more than 7. The first qualifying entry in list order wins.
                If WT.FileName.ToUpper.Contains(Name) And WT.FileName.Length - Name.Length > 7 Then
                    Return WT
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects every non-Nothing entry of MyParams.Payments whose PaymentType equals PaymentID.
    ''' Because the scan runs backwards, the returned list is in reverse of the configured order.
    ''' </summary>
    Friend Function GetPaymentsByType(PaymentID As Settings.PaymentTypeID) As List(Of PaymentTypeInfo)
        Try
            Dim ret As New List(Of PaymentTypeInfo)
            For i = MyParams.Payments.Count - 1 To 0 Step -1
                Dim Payment As Settings.PaymentTypeInfo = MyParams.Payments.Item(i)
                If IsNothing(Payment) = False Then
                    If Payment.PaymentType = PaymentID Then ret.Add(Payment)
                End If
            Next
            ' An empty list means no payment of that type; Nothing is returned only when an
            ' exception was caught and logged, so callers need to handle both.
            Return ret
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the single last-listed lost payment whose GUID matches, skipping Nothing entries, or
    ''' Nothing when there is none.
    ''' </summary>
    Friend Function GetLostPayments(GUID As Int64) As Settings.PaymentInfo
        Try
            For i = MyParams.LostPayments.Count - 1 To 0 Step -1
                Dim Payment As Settings.PaymentInfo = MyParams.LostPayments.Item(i)
                If IsNothing(Payment) = False Then
                    If Payment.GUID = GUID Then Return Payment
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Resolves the DHCP pool tied to the user's tariff and returns that pool's GUID. The result is
    ''' 0 when the tariff name is empty, when FindDHCPPoolIndexFromGUID gives -1 for the tariff's
    ''' LinkedPoolGUID, or when an exception is caught, for example for a user whose Billing or
    ''' Tarif is Nothing.
    ''' </summary>
    Public Function FindDHCPPoolGUIDFromClient(Usr As User) As Int64
        Dim Ret As Int64 = 0
        Try
            Dim PoolIndex As Integer = -1
            ' An empty tariff name is treated as no tariff, so the pool lookup is skipped and 0 is
            ' returned.
            If Usr.Billing.Tarif.Name.Length > 0 Then
                PoolIndex = FindDHCPPoolIndexFromGUID(Usr.Billing.Tarif.LinkedPoolGUID)
                If PoolIndex > -1 Then
                    ' The GUID is read back from the pool found at that index rather than
                    ' returning LinkedPoolGUID directly, so a link to a pool that is not in
                    ' MyParams.DHCPPools yields 0.
                    Ret = MyParams.DHCPPools(PoolIndex).GUID
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        FindDHCPPoolGUIDFromClient = Ret
    End Function
    ''' <summary>
    ''' Case-insensitive pool lookup: the argument is upper-cased and compared with each pool's
    ''' NameUP, returning the highest matching index or -1.
    ''' </summary>
    Public Function FindDHCPPoolIndexFromName(PoolName As String) As Integer
        Try
            PoolName = PoolName.ToUpper
            For i As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                If MyParams.DHCPPools(i).NameUP = PoolName Then
                    Return i
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Same match as FindDHCPPoolIndexFromName, but returns the DHCPpool object itself instead of
    ''' its index, or Nothing.
    ''' </summary>
    Public Function FindDHCPPoolIndexFromName2(PoolName As String) As DHCPpool
        Try
            PoolName = PoolName.ToUpper
            For i As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                If MyParams.DHCPPools(i).NameUP = PoolName Then
                    Return MyParams.DHCPPools(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Searches the caller-supplied attribute list rather than MyParams, returning the list element
    ''' itself whose GUID matches; Nothing entries are skipped.
    ''' </summary>
    Public Function FindRadiusAttrFromGUID(GUID As Int64, ByVal RADIUS_Attributes As List(Of Settings.RADIUS_Attribute_Info)) As Settings.RADIUS_Attribute_Info
        Try
            For i As Integer = RADIUS_Attributes.Count - 1 To 0 Step -1
                Dim RADIUS_AttrT As Settings.RADIUS_Attribute_Info = RADIUS_Attributes(i)
                If IsNothing(RADIUS_AttrT) = False Then
                    If RADIUS_AttrT.GUID = GUID Then Return RADIUS_AttrT
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Compares each attribute's NameUP with Name and, on a match, returns the result of Clone cast
    ''' to RADIUS_Attribute_Info instead of the stored element, unlike the GUID variant above.
    ''' </summary>
    Public Function FindRadiusAttrFromName(Name As String, ByVal RADIUS_Attributes As List(Of Settings.RADIUS_Attribute_Info)) As Settings.RADIUS_Attribute_Info
        Try
            For i As Integer = RADIUS_Attributes.Count - 1 To 0 Step -1
                Dim RADIUS_AttrT As Settings.RADIUS_Attribute_Info = RADIUS_Attributes(i)
                If IsNothing(RADIUS_AttrT) = False Then
                    If RADIUS_AttrT.NameUP = Name Then Return (CType(RADIUS_AttrT.Clone, RADIUS_Attribute_Info))
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Obj selects which collection is searched: AutoAddRanges of a TarifInfo or GroupInfo, or
    ''' Ranges of a DHCPpool. Any other type, including Nothing, fails every TypeOf test and yields
    ''' Nothing.
    ''' </summary>
    Public Function FindIPRangeFromGUID(GUID As Int64, Obj As Object) As IPRange
        Try
            If TypeOf Obj Is Settings.TarifInfo Then
                Dim T = CType(Obj, TarifInfo)
                For i As Integer = T.AutoAddRanges.Count - 1 To 0 Step -1
                    Dim IPR = T.AutoAddRanges(i)
                    If IsNothing(IPR) = False Then
                        If IPR.GUID = GUID Then Return IPR
                    End If
                Next
            ElseIf TypeOf Obj Is Settings.GroupInfo Then
                Dim G = CType(Obj, GroupInfo)
                For i As Integer = G.AutoAddRanges.Count - 1 To 0 Step -1
                    Dim IPR = G.AutoAddRanges(i)
                    If IsNothing(IPR) = False Then
                        If IPR.GUID = GUID Then Return IPR
                    End If
                Next

            ElseIf TypeOf Obj Is DHCPpool Then
                ' Pools keep their ranges in Ranges rather than AutoAddRanges, so this branch
                ' reads a different member from the two above.
                Dim D As DHCPpool = CType(Obj, DHCPpool)
                For i As Integer = D.Ranges.Count - 1 To 0 Step -1
                    Dim IPR As IPRange = D.Ranges(i)
                    If IsNothing(IPR) = False Then
                        If IPR.GUID = GUID Then
                            Return IPR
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
    ''' Two-step lookup: the field name is first resolved to a definition in MyParams.FieldsList
    ''' through FindFields2 (case-insensitive), then the user's own field values are searched for
    ''' one whose FieldGUID equals that definition's GUID.
    ''' </summary>
    Public Function FindFieldInUser(Usr As User, FieldName As String) As User.PersonalInfo2.FieldsAndValues
        Try
            Dim Fld As Fields = FindFields2(FieldName)
            Dim Fld2 As User.PersonalInfo2.FieldsAndValues = Nothing
            ' An unknown field name leaves Fld as Nothing, and the method returns Nothing without
            ' reading the user's fields.
            If IsNothing(Fld) = False Then
                For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                    Dim Fld3 = Usr.PersonalInfo.Fields(i)
                    If IsNothing(Fld3) = False Then
                        If Fld3.FieldGUID = Fld.GUID Then Return Fld3
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Overload that skips name resolution and matches the user's field values directly on
    ''' FieldGUID; Nothing if absent, or if Usr or its PersonalInfo is Nothing, since that exception
    ''' is caught.
    ''' </summary>
    Public Function FindFieldInUser(Usr As User, GUID As Int64) As User.PersonalInfo2.FieldsAndValues
        Try
            For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                Dim Fld3 = Usr.PersonalInfo.Fields(i)
                If IsNothing(Fld3) = False Then
                    If Fld3.FieldGUID = GUID Then Return Fld3
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Looks in the module-level DirectMessages collection, not in MyParams, for a message with the
    ''' given ID.
    ''' </summary>
    Friend Function FindDirectMessageFromID(ID As Int64) As DirectMesageInfo
        Try
            For i As Integer = DirectMessages.Count - 1 To 0 Step -1
                Dim DM As Core_Base.DirectMesageInfo = DirectMessages.Item(i)
                If IsNothing(DM) = False Then
                    If DM.ID = ID Then Return DM
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' GUID lookup in MyParams.FieldsList returning the definition; FindFields3 does the same match
    ''' but returns the index.
    ''' </summary>
    Public Function FindFields(GUID As Int64) As Fields
        Try
            For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                Dim Fld = MyParams.FieldsList(i)
                If IsNothing(Fld) = False Then
                    If Fld.GUID = GUID Then
                        Return Fld
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Both the argument and each FieldName are upper-cased before comparison, so the match ignores
    ''' case.
    ''' </summary>
    Public Function FindFields2(FieldName As String) As Fields
        Try
            FieldName = FieldName.ToUpper
            For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                Dim Fld = MyParams.FieldsList(i)
                If IsNothing(Fld) = False Then
                    If Fld.FieldName.ToUpper = FieldName Then
                        Return Fld
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Index form of FindFields; -1 means not found or an exception was logged.
    ''' </summary>
    Public Function FindFields3(GUID As Int64) As Integer
        Try
            For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                Dim Fld = MyParams.FieldsList(i)
                If IsNothing(Fld) = False Then
                    If Fld.GUID = GUID Then
                        Return i
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
            Return -1
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' GUID lookup in MyParams.Shortcuts; the last matching entry wins.
    ''' </summary>
    Public Function FindShortcuts(GUID As Int64) As ShortcutInfo
        Try
            For i As Integer = MyParams.Shortcuts.Count - 1 To 0 Step -1
                Dim Fld = MyParams.Shortcuts(i)
                If IsNothing(Fld) = False Then
                    If Fld.GUID = GUID Then
                        Return Fld
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Public Function FindShortcuts2(Name As String) As ShortcutInfo
        Try
            For i As Integer = MyParams.Shortcuts.Count - 1 To 0 Step -1
                Dim Fld = MyParams.Shortcuts(i)
                If IsNothing(Fld) = False Then
                    ' Unlike the other name lookups in this module, this comparison is exact and
                    ' case-sensitive.
                    If Fld.Name = Name Then
                        Return Fld
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' GUID lookup in MyParams.UsersStatuses returning the status; FindStatus2 returns its index
    ''' instead.
    ''' </summary>
    Public Function FindStatus(GUID As Int64) As UsersStatusesInfo
        Try
            For i As Integer = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                Dim Fld = MyParams.UsersStatuses(i)
                If IsNothing(Fld) = False Then
                    If Fld.GUID = GUID Then
                        Return Fld
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Index form of FindStatus; -1 when absent or after a logged exception.
    ''' </summary>
    Public Function FindStatus2(GUID As Int64) As Integer
        Try
            For i As Integer = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                Dim Fld = MyParams.UsersStatuses(i)
                If IsNothing(Fld) = False Then
                    If Fld.GUID = GUID Then
                        Return i
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
            Return -1
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Returns the queued SMS in MyParams.SMS_Stack whose GUID matches. The parameter has no
    ''' declared type, so it is an Object and the comparison is resolved at run time. Exceptions
    ''' here are caught without logging.
    ''' </summary>
    Public Function FindSMSinStackFromGUID2(GUID) As Settings.SMS_SEND_INFO
        Try
            For i As Integer = MyParams.SMS_Stack.Count - 1 To 0 Step -1
                Dim SMS_SI = MyParams.SMS_Stack.Item(i)
                If IsNothing(SMS_SI) = False Then
                    If SMS_SI.GUID = GUID Then Return MyParams.SMS_Stack(i)
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Index form of the SMS stack lookup; returns -1 when absent, and like the Object version it
    ''' catches exceptions without logging.
    ''' </summary>
    Public Function FindSMSinStackFromGUID(GUID As Int64) As Integer
        Try
            For i As Integer = MyParams.SMS_Stack.Count - 1 To 0 Step -1
                Dim SMS_SI = MyParams.SMS_Stack.Item(i)
                If IsNothing(SMS_SI) = False Then
                    If SMS_SI.GUID = GUID Then Return i
                End If
            Next
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Finds the user whose stored Smotreshka identifier matches. Users are matched on
    ''' Billing.SmotreshkaUserID_INT, which is compared with the String.GetHashCode of the given
    ''' identifier rather than with the identifier text.
    ''' </summary>
    Public Function FindUsrIndexFromSmotreshkaID(SmotreshkaID As String) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try
            ' An empty identifier returns Nothing immediately, before any hashing or copying.
            If SmotreshkaID.Length = 0 Then Return Nothing
            Dim SmotreshkaHash As Integer = SmotreshkaID.GetHashCode

            TMpUsrArr = New List(Of User)
            ' The user list is copied under SyncLock and scanned outside it, so other threads can
            ' change UsersArray during the scan without disturbing this loop.
            SyncLock UsersArray

                TMpUsrArr.AddRange(UsersArray)
            End SyncLock


            For i = TMpUsrArr.Count - 1 To 0 Step -1
                Dim Usr = TMpUsrArr(i)
                If IsNothing(Usr) = False Then
                    ' Zero is treated as no identifier stored, so such a user is never returned
                    ' even if the computed hash is 0.
                    If Usr.Billing.SmotreshkaUserID_INT <> 0 Then
                        If Usr.Billing.SmotreshkaUserID_INT = SmotreshkaHash Then
                            Return Usr
                        End If
                    End If
                End If
            Next
            ' Reached only when no user matched; an early Return leaves the copy to the garbage
            ' collector.
            TMpUsrArr.Clear()
            TMpUsrArr = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a user by Billing.UserSideID. Negative IDs return Nothing without scanning, while 0 is
    ''' searched like any other value.
    ''' </summary>
    Public Function FindUsrIndexFromUserSideID(UserSideID As Integer) As User
        Try

            If UserSideID > -1 Then
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr = UsersArray(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.UserSideID = UserSideID Then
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
    ''' Finds the user whose Billing.OmegaTVUserID equals OmegaID by scanning a locked snapshot of
    ''' UsersArray from the end. A negative ID returns Nothing without scanning; 0 is a valid search
    ''' value.
    ''' </summary>
    Public Function FindUsrIndexFromOmegaID(OmegaID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If OmegaID > -1 Then
                TMpUsrArr = New List(Of User)
                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.OmegaTVUserID = OmegaID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same snapshot-and-scan pattern, matching Billing.TV24hUserID; negative IDs return Nothing
    ''' immediately.
    ''' </summary>
    Public Function FindUsrIndexFrom24hID(TV24hID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If TV24hID > -1 Then
                TMpUsrArr = New List(Of User)
                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.TV24hUserID = TV24hID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Snapshot-and-scan match on Billing.Sweet_UserID; negative IDs skip the scan and return
    ''' Nothing.
    ''' </summary>
    Public Function FindUsrIndexFromSweetID(Sweet_ID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If Sweet_ID > -1 Then
                TMpUsrArr = New List(Of User)

                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.Sweet_UserID = Sweet_ID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Snapshot-and-scan match on Billing.TrinitY_UserID; a negative ID returns Nothing.
    ''' </summary>
    Public Function FindUsrIndexFromTrinityID(TrinitY_ID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If TrinitY_ID > -1 Then
                TMpUsrArr = New List(Of User)

                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.TrinitY_UserID = TrinitY_ID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Snapshot-and-scan match on Billing.IPTVPORTAL_UserID; a negative ID returns Nothing.
    ''' </summary>
    Public Function FindUsrIndexFrom_IPTVPORTAL_ID(IPTVPORTAL_ID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If IPTVPORTAL_ID > -1 Then
                TMpUsrArr = New List(Of User)

                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.IPTVPORTAL_UserID = IPTVPORTAL_ID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Snapshot-and-scan match on Billing.ProstoTV_UserID; a negative ID returns Nothing.
    ''' </summary>
    Public Function FindUsrIndexFromProstoID(Prosto_ID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If Prosto_ID > -1 Then
                TMpUsrArr = New List(Of User)

                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.ProstoTV_UserID = Prosto_ID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Snapshot-and-scan match on Billing.MegogoTV_UserID; a negative ID returns Nothing.
    ''' </summary>
    Public Function FindUsrIndexFromMegogoID(Megogo_ID As Integer) As User
        Dim TMpUsrArr As List(Of User) = Nothing
        Try

            If Megogo_ID > -1 Then
                TMpUsrArr = New List(Of User)

                SyncLock UsersArray

                    TMpUsrArr.AddRange(UsersArray)
                End SyncLock


                For i = TMpUsrArr.Count - 1 To 0 Step -1
                    Dim Usr = TMpUsrArr(i)
                    If IsNothing(Usr) = False Then
                        If Usr.Billing.MegogoTV_UserID = Megogo_ID Then
                            Return Usr
                        End If
                    End If
                Next
                TMpUsrArr.Clear()
                TMpUsrArr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' GUID lookup in MyParams.PayBonuses returning the last matching bonus, or Nothing.
    ''' </summary>
    Public Function FindPayBonusFromGUID2(GUID As Int64) As BonusInfo
        Try
            For i = MyParams.PayBonuses.Count - 1 To 0 Step -1
                If MyParams.PayBonuses.Item(i).GUID = GUID Then
                    Return MyParams.PayBonuses(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Case-insensitive account lookup: the argument and each account Name are upper-cased, and the
    ''' last matching account in MyParams.MoneyAccounts is returned.
    ''' </summary>
    Public Function FindMoneyAccountFromName(Name As String) As MoneyAccountInfo
        Try
            Name = Name.ToUpper
            For i = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                If MyParams.MoneyAccounts(i).Name.ToUpper = Name Then
                    Return MyParams.MoneyAccounts(i)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
End Module
End Namespace
