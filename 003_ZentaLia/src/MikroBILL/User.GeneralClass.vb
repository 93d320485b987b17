' Holds one subscriber's state as separate parts: authorization, billing, monthly and daily
' traffic limits, activity status and personal data. Each part is built with a back-reference to
' the owning User. The constructor either builds empty defaults for every part or leaves them all
' unset for a caller to fill in. Clone makes an independent copy by rebuilding the authorization
' part and cloning the other parts, and Dispose clears and drops the parts.
Imports Newtonsoft.Json


Namespace ZentaLia
Partial Friend Class User
    Implements ICloneable

    Friend Autorize As AutorizeSettings
    Friend Billing As BillingInfo
    Friend MonthTrafLimits As MonthLimits
    Friend DayTrafLimits As DayLimits
    Friend ActiveState As UserActiveStatus
    Friend PersonalInfo As PersonalInfo2

    Friend NoEvents As Boolean

    Friend LastRefDate As Date = CDate(Nothing)
    Friend Property Ind() As Integer = 0
    Friend FullCreated As Boolean = False

    ''' <summary>
    ''' Passing True leaves every part Nothing; Clone and Dispose dereference those parts, so a
    ''' caller using that option must assign them first.
    ''' </summary>
    Sub New(Optional NoInitClasses As Boolean = False)
        If NoInitClasses = False Then
            Dim EmptyIPs As New List(Of Settings.IP_MAC_Info)
            Autorize = New AutorizeSettings("", "", "", EmptyIPs, "", "", "", False, "any", -1, Me)
            Billing = New BillingInfo(Nothing, Nothing, Nothing, 0, 0, False, 0, 0, 8, False, 0, 0, Nothing, Nothing, Me)
            MonthTrafLimits = New MonthLimits(0, Me, 0, 0, 0, 0, 0, 8, False, 0, 0)
            DayTrafLimits = New DayLimits(0, Me, 0, 0, 0, 0, 0, 8, False, 0, 0)

            PersonalInfo = New PersonalInfo2("", "", "", "", "", "", "", "", "", "7", #1/1/1900#, "", "", "", "", "", "", "", "", "", "", Me, "", "", "", "", "", "", "", "", "", "", #1/1/1900#, "", "", "", "", "", "", "", "", 20, True, True)
            ActiveState = New UserActiveStatus(0, 0, Me)
        End If
    End Sub

    Sub Dispose()
        ' Any failure, for example a part that is already Nothing, is logged rather than thrown,
        ' and the remaining steps are skipped.
        Try
            Autorize.IP_MAC.Clear()
            Autorize.IP_MAC = Nothing
            Autorize = Nothing

            Billing.CurServices.Clear()
            Billing.CurServices = Nothing
            Billing = Nothing
            DayTrafLimits = Nothing
            MonthTrafLimits = Nothing
            PersonalInfo = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone copies only references, so each part below is replaced to keep the copy
        ' from sharing mutable state with the source.
        Dim ret As User = MemberwiseClone()

        Dim NewIPMACList As New List(Of Settings.IP_MAC_Info)

        Dim co As Integer = ret.Autorize.IP_MAC.Count - 1
        ' Walking from the last index down builds NewIPMACList in reverse order of the source
        ' entries, and each new entry is parented to the clone rather than the source.
        For i As Integer = co To 0 Step -1
            Dim CurLimit As Settings.IP_MAC_Info = ret.Autorize.IP_MAC(i)
            Dim NewLimit As New Settings.IP_MAC_Info(CurLimit.IP, CurLimit.MAC, CurLimit.IP_INT, CurLimit.Comment, CurLimit.GUID, ret)
            NewIPMACList.Add(NewLimit)
        Next

        ret.Autorize = New AutorizeSettings(ret.Autorize.Client, ret.Autorize.Login, ret.Autorize.Pass, NewIPMACList, "", ret.Autorize.Date1, ret.Autorize.Date2, ret.Autorize.Enabled, ret.Autorize.DialInName, ret.Autorize.ShortGUID, ret)
        ret.Autorize.IP_MAC.Clear()
        ret.Autorize.IP_MAC.AddRange(NewIPMACList)

        ret.Billing = DirectCast(Billing.Clone(), BillingInfo)
        ret.ActiveState = DirectCast(ActiveState.Clone(), UserActiveStatus)
        ret.PersonalInfo = DirectCast(PersonalInfo.Clone(), PersonalInfo2)
        ' The cloned personal info would otherwise share the source's file list, so it gets a
        ' fresh list holding the same entries.
        ret.PersonalInfo.UserFiles = New List(Of PersonalInfo2.UserFilesInfo)
        ret.PersonalInfo.UserFiles.AddRange(PersonalInfo.UserFiles)
        ret.DayTrafLimits = DirectCast(DayTrafLimits.Clone, DayLimits)
        ret.MonthTrafLimits = DirectCast(MonthTrafLimits.Clone, MonthLimits)

        Return ret
    End Function
End Class

End Namespace
