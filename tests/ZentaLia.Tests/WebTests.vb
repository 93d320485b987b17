Imports Newtonsoft.Json.Linq
Imports Xunit
Imports ZentaLia

''' <summary>
''' The web cabinet's side: the JSON records NewWeb writes to `system_objects`, the free addresses
''' of a pool it lists, and a provider's JSON answer read for the TV packages.
''' </summary>
<Collection("Core state")>
Public Class WebTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    Private Shared Function AddPool(GUID As Long, FirstIP As String, LastIP As String) As DHCPpool
        Dim P As New DHCPpool("pool" & GUID, New List(Of IPRange) From {New IPRange(FirstIP, LastIP, GUID + 1)}, GUID, False)
        SyncLock Core.MyParams.DHCPPools
            Core.MyParams.DHCPPools.RemoveAll(Function(X) X.GUID = GUID)
            Core.MyParams.DHCPPools.Add(P)
        End SyncLock
        Return P
    End Function

    <Fact>
    Public Sub PoolRecordIsTheJsonOfItsNameAndRanges()
        Dim P = AddPool(7310000001, "10.1.0.1", "10.1.0.20")
        Dim SQL_A As New List(Of String)
        Call New NewWeb().MakeIPpoolString2(P, SQL_A)
        Assert.Single(SQL_A)
        Dim Start As Integer = SQL_A(0).IndexOf(",4,'") + 4
        Dim JsonText As String = SQL_A(0).Substring(Start, SQL_A(0).IndexOf("', '')", Start) - Start)
        Dim J As JObject = JObject.Parse(JsonText)
        Assert.Equal("pool7310000001", CStr(J("Name")))
        Assert.False(CBool(J("IsWhitePool")))
        Assert.Equal("10.1.0.1", CStr(J("IPrangeItems")(0)("FirstIP")))
        Assert.Equal("10.1.0.20", CStr(J("IPrangeItems")(0)("LastIP")))
    End Sub

    ''' <summary>
    ''' A tariff's RADIUS attribute whose value holds a backslash (a domain user) is stored as JSON
    ''' that reads back the same value.
    ''' </summary>
    <Fact>
    Public Sub TariffRecordKeepsABackslashOfARadiusValue()
        Dim T As New Settings.TarifInfo("Radius 1", 0, "1", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0)
        T.RADIUS_Attributes.Add(New Settings.RADIUS_Attribute_Info(1234567, "User-Name", "CORP\users"))
        Dim SQL_A As New List(Of String)
        Call New NewWeb().MakeTarifString2(T, SQL_A)
        Dim Start As Integer = SQL_A(0).IndexOf(",0,'") + 4
        ' The string literal's escapes undone as MySQL reads them.
        Dim JsonText As String = Text.RegularExpressions.Regex.Replace(SQL_A(0).Substring(Start, SQL_A(0).IndexOf("', '')", Start) - Start), "\\(.)", "$1")
        Assert.Equal("CORP\users", CStr(JObject.Parse(JsonText).SelectToken("$..RADattr[0].Value")))
    End Sub

    <Fact>
    Public Sub FreeAddressesAreCountedInTheGivenPoolOnly()
        AddPool(7310000011, "10.2.0.254", "10.2.1.1")
        AddPool(7310000021, "10.3.0.1", "10.3.0.9")
        Assert.Equal("10.2.0.254", Core.GetFirstFreeIP(True, 7310000011, 0))
        ' The range runs over the end of the third octet.
        Assert.Equal("10.2.1.0", Core.GetFirstFreeIP(True, 7310000011, 2))
        Assert.Equal("", Core.GetFirstFreeIP(True, 7310000011, 4))
    End Sub

    <Fact>
    Public Sub ProviderAnswerIsReadAsValuesInDocumentOrder()
        Dim BG As New BG_Class
        Dim L = BG.ProcessJSON("{""subscriptions"":[{""name"":""Base"",""channels"":[{""name"":""One"",""image"":""1.png""}]}]}")
        Dim Pairs = L.Cast(Of BG_Class.JSON).Select(Function(X) X.Param_Name & "=" & X.Param_Value).ToArray
        Assert.Equal({"name=Base", "name=One", "image=1.png"}, Pairs)
        Assert.Empty(BG.ProcessJSON("not json"))
    End Sub

    ''' <summary>
    ''' A daily planned payment of 10 with five days left to the next tariff fee counts 50 in the
    ''' planned sum of the client's web record.
    ''' </summary>
    <Fact>
    Public Sub DailyPlannedPayIsCountedForEachDayLeft()
        Dim T As New Settings.TarifInfo("Daily 1", 0, "1", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0)
        Core.MyParams.Tarifs.Add(T)
        Dim U As New User(False)
        U.Autorize.Client = "daily1"
        U.Autorize.Login = "daily1"
        U.Billing.SetTarif(T.Name)
        U.PersonalInfo.PassportVidan = "issuer"
        Dim PrevFee As FeeMonitor = Core.BG_Fee
        Core.BG_Fee = New FeeMonitor
        Dim SQL_A As New List(Of String)
        Try
            Dim FeeDate As Date = Core.BG_Fee.GetNextTariffFeeDateFromDate(U, U.Billing.Tarif, Now)
            U.Billing.ScheduledPaying.Add(New User.BillingInfo.ScheduledPayingInfo(FeeDate.AddDays(-5), 10, "", U, 0, User.BillingInfo.ScheduledPayingPeriod.Dayly))
            Call New NewWeb().MakeUserString(U, New List(Of Object), New List(Of User), SQL_A, New List(Of Integer), True)
        Finally
            Core.BG_Fee = PrevFee
        End Try
        Assert.Contains("issuer||50||", String.Join(vbLf, SQL_A))
    End Sub

End Class
