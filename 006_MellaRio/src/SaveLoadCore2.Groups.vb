Imports MellaRio.User

Namespace ZentaLia
' The console's reader of the groups the server sends in GROUPS_LIST: one record per group, with
' its fields in the order SaveLoadCore3.GetGroupString2 writes them.
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Parses one group record whose fields sit at fixed positions after splitting on Chr(3)
    ''' (0 to 76, the last being DefaultMaster). A group already known by its GUID is updated in
    ''' place, so the users linked to it stay linked; otherwise a new group is made. A missing
    ''' position or a failed conversion is logged and gives Nothing.
    ''' </summary>
    Friend Function GetGroupFromString2(GroupString As String) As Settings.GroupInfo
        Try
            Dim F As String() = GroupString.Split(Chr(3))
            Dim GUID As Long = CLng(F(1))
            Dim newGrp As Settings.GroupInfo = FindGroupIndexFromGUID(GUID)
            If IsNothing(newGrp) Then
                newGrp = New Settings.GroupInfo(F(0), GUID, F(9), CLng(F(10)), CLng(F(11)))
            Else
                newGrp.Name = F(0)
                newGrp.DefInterface = F(9)
                newGrp.LinkedPoolGUID = CLng(F(10))
                newGrp.LinkedPoolGUID2 = CLng(F(11))
            End If
            newGrp.UseGroupAccount = CBool(F(2))
            newGrp.Balance = CSng(F(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            newGrp.ParentSMSCard = CLng(F(4))
            newGrp.ParentTelegramCard = CLng(F(5))
            newGrp.NoDHCPandARPForPPP = CBool(F(6))
            newGrp.ContractPreffix = F(7)
            newGrp.DHCP_Server = F(8)
            newGrp.AutoAdd = CBool(F(12))
            newGrp.AddOnlyOnCreate = CBool(F(13))
            newGrp.SyncToUserManager = CBool(F(14))
            newGrp.UserManagerCustomer = F(15)
            newGrp.UserManagerProfile = F(16)
            newGrp.UserManagerChangeUserState = CBool(F(17))
            newGrp.LinkedLiqpay = CLng(F(18))
            newGrp.LinkedYandex = CLng(F(19))
            newGrp.LinkedPayeer = CLng(F(20))
            newGrp.LinkedOnpay = CLng(F(21))
            newGrp.LinkedVivaWallet = CLng(F(22))
            newGrp.LinkedYaKassa = CLng(F(23))
            newGrp.LinkedSberbank = CLng(F(24))
            newGrp.LinkedClickUZ = CLng(F(25))
            newGrp.LinkediPayUA = CLng(F(26))
            newGrp.LinkedTinkoff = CLng(F(27))
            newGrp.LinkedQiwiBOX = F(28)
            newGrp.LinkedPayPlug = CLng(F(29))
            newGrp.LinkedROBOKASSA = CLng(F(30))
            newGrp.LinkedProdamus = CLng(F(31))
            newGrp.LinkedBusinessRU = CLng(F(32))
            newGrp.LinkedInitPRO = CLng(F(33))
            newGrp.LinkedPayMe = CLng(F(34))
            newGrp.LinkedPayHUB = CLng(F(35))
            newGrp.UseInterfaceSpeedLimit = CBool(F(36))
            ' Each router link is followed by "||"; the empty piece after the last one is skipped.
            newGrp.LinkedTiks = New List(Of Long)
            For Each tik In Split(F(37), "||")
                If IsNumeric(tik) Then If newGrp.LinkedTiks.IndexOf(CLng(tik)) < 0 Then newGrp.LinkedTiks.Add(CLng(tik))
            Next
            newGrp.NoWriteGetway = CBool(F(38))
            newGrp.ChangePortStatus = CBool(F(39))
            ' Ranges are "start||stop||id" joined by "**"; as in the tariff record, entries of ten
            ' characters or fewer are skipped and a missing or non-numeric id gives 0.
            newGrp.AutoAddRanges = New List(Of IPRange)
            If F(40).Length > 0 Then
                For Each ipls In Split(F(40), "**")
                    If ipls.Length > 10 Then
                        Dim idsa = Split(ipls, "||")
                        Dim rangeID As Long = 0
                        If idsa.Length > 2 Then
                            If IsNumeric(idsa(2)) Then rangeID = CLng(idsa(2))
                        End If
                        newGrp.AutoAddRanges.Add(New IPRange(idsa(0), idsa(1), rangeID))
                    End If
                Next
            End If
            newGrp.OutInterface2 = F(41)
            newGrp.BlockWithoutAgent = CBool(F(42))
            newGrp.PPPprofile = F(43)
            newGrp.PPPprofile2 = F(44)
            newGrp.InputTrafWithOutput = CBool(F(45))
            newGrp.GetUsersFirstMAC = CBool(F(46))
            newGrp.PersonalWebAuth = CBool(F(47))
            newGrp.SQkind = F(48)
            newGrp.WriteToACL = CBool(F(49))
            newGrp.InfineteAdrList = CBool(F(50))
            newGrp.Information = F(51)
            newGrp.UseClientID = CBool(F(52))
            newGrp.UseTelnet = CBool(F(53))
            newGrp.TelnetConnection = CLng(F(54))
            newGrp.TelnetOnCommands = F(55)
            newGrp.TelnetOffCommands = F(56)
            newGrp.UseScript = CBool(F(57))
            newGrp.LinkedOnScriptGUID = CLng(F(58))
            newGrp.LinkedOffScriptGUID = CLng(F(59))
            newGrp.AbsoluteSpeed = CBool(F(60))
            newGrp.AbsoluteSpeedProz = CSng(F(61).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            newGrp.AbsoluteSpeedType = CInt(F(62))
            newGrp.TotalSpeed = CBool(F(63))
            newGrp.TotalSpeedProz = CSng(F(64).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            newGrp.TotalQueueType = F(65)
            newGrp.LimitsOnOFF = CBool(F(66))
            newGrp.TopRx = CLng(F(67))
            newGrp.TopTx = CLng(F(68))
            newGrp.UseTimeBilling = CBool(F(69))
            Dim RADIUS_Attributes As New List(Of Settings.RADIUS_Attribute_Info)
            AddRADIUSAttributes(F(70), RADIUS_Attributes)
            newGrp.RADIUS_Attributes = RADIUS_Attributes

            ' The limits use the tariff record's part layout (SLC.GetGroupString).
            Dim ML As MonthLimits = MonthLimitsFromString(F(71))
            If Not IsNothing(ML) Then newGrp.MonthTrafLimits = ML
            Dim DL As DayLimits = DayLimitsFromString(F(72))
            If Not IsNothing(DL) Then newGrp.DayTrafLimits = DL

            ' The schedule rows are joined by "/\". Every hour starts at the group's flat speeds,
            ' so TopRx and TopTx must be set above; TimeBill keeps a priority already set.
            newGrp.TimeBilling = New User.TimeBillingInfo(New Single(6, 23) {}, New Single(6, 23) {}, New Single(6, 23) {}, Split(F(73), "/\"), New Boolean(6, 23) {})
            For y = 0 To 23
                For x = 0 To 6
                    newGrp.TimeBilling.TopTx24h(x, y) = newGrp.TopTx
                    newGrp.TimeBilling.TopRx24h(x, y) = newGrp.TopRx
                Next
            Next
            TimeBill(newGrp.TimeBilling.TimeBillingData, newGrp.TimeBilling.TopRx24h, newGrp.TimeBilling.TopTx24h, newGrp.TimeBilling.Priority24h, newGrp.TimeBilling.Comment24h, newGrp.TimeBilling.Useds, newGrp.TimeBilling.Access, False, True)

            newGrp.OnlySMS = CBool(F(74))
            newGrp.LinkedModulbank = CLng(F(75))
            newGrp.DefaultMaster = CLng(F(76))
            Return newGrp
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
