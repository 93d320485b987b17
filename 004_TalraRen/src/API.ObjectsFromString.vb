Partial Public Class API

#Region "Parsers of the records the server sends"

    ''' <summary>
    ''' A router from its record (MikroTikItem, fields split on DVD): GUID, name, enabled, address,
    ''' port, login, comment, password, ... DHCP servers (12), linked tariffs (13), PPP profiles
    ''' (14), ... and its location last. Its interfaces are those of the interface list that name
    ''' it.
    ''' </summary>
    Friend Function GetMikrotikFromString2(Record As String) As MikroTik
        Try
            Dim F = Record.Split(DVD)
            Dim Items = Function(i As Integer) F(i).Split({"**"}, StringSplitOptions.RemoveEmptyEntries).ToList
            Dim GUID As Long = CLng(F(0))
            Dim Linked = Items(13).Where(Function(S) IsNumeric(S)).Select(Function(S) CLng(S)).ToList
            Dim Result As New MikroTik(GUID, CBool(CInt(F(2))), F(3), CInt(F(4)), F(5), F(7), F(6), New List(Of LANInterface), False, Items(14), Items(12), API_BG, Linked, F(F.Length - 1))
            Result._Name = F(1)
            SyncLock Interfaces
                Result._Interfaces.AddRange(Interfaces.Where(Function(I) Not IsNothing(I._ParentMikroTik) AndAlso I._ParentMikroTik.GUID = GUID))
            End SyncLock
            Return Result
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A group from its record (GroupItem, fields split on DVD): its name and GUID.
    ''' </summary>
    Friend Function GetGroupFromString2(Record As String) As Group
        Try
            Dim F = Record.Split(DVD)
            Return New Group(CLng(F(1)), F(0), API_BG)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A client from the server's full record (UserItem, as the removed clients come; fields
    ''' split on "||"): his name (Autorize 0), login (5), GUID (19), the password (decrypted by
    ''' the caller) and his balance (Billing 1). The rest of the record is not read.
    ''' </summary>
    Friend Function CreateUserFromString(Autorize As String, Billing As String, MonthTrafLimits As String, DayTrafLimits As String, PersonalInfo As String, TimeBillingData As String, CFG_VER As Integer, Password As String, NoAddUsrToTarifArray As Boolean, Parent As Client) As Client
        Dim A = Split(Autorize, "||")
        Dim B = Split(Billing, "||")
        Dim NewUser As New Client(CLng(A(19)), API_BG)
        Dim Account As New Client.AutorizeInfo.AccountsInfo("", "", 0, "", NewUser, Date.MinValue, Date.MinValue, 0, 0, 0, 0, 0, 0, A(5), Password, 0, "")
        NewUser.Authorize = New Client.AutorizeInfo(New List(Of Client.AutorizeInfo.AccountsInfo) From {Account}, AuthorizationType.IP_MAC, NewUser, A(0))
        NewUser.Status = New Client.StatusInfo(False, False, NewUser, "", False, 0, 0, 0, 0, False)
        NewUser.Billing = New Client.BillingInfo(Date.MinValue, Date.MinValue, Nothing, CSng(B(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), Date.MinValue, 0, 0, Nothing, Date.MinValue,
                                                 New List(Of Client.BillingInfo.ConnectedServiceInfo), Date.MinValue, Nothing, 0, PersonalCreditAlgoritmType.AsTariff, 0, PersonalFeeAlgoritmType.AsTariff,
                                                 Date.MinValue, 0, 0, 0, NewUser, 0, New List(Of Client.BillingInfo.ScheduledPayingInfo), Date.MinValue, New Dictionary(Of MikroTik, String),
                                                 Nothing, False, Date.MinValue, Date.MinValue, Date.MinValue, "", Date.MinValue, Date.MinValue)
        Return NewUser
    End Function

#End Region

End Class
