Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Class ServiceBG

    Sub SendParams(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim Admin As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Admin) = True Then Exit Sub
            Dim MyParams As Settings = Core_Base.MyParams
            Dim magic_date As Long = 0
            Dim XMLText As New System.Text.StringBuilder
            For i = 0 To Core_Base.MyParams.Templates.Count - 1
                If Not i >= Core_Base.MyParams.Templates.Count Then
                    Dim PrInf = Core_Base.MyParams.Templates(i)
                    XMLText.Append(PrInf.ID & "/*\" & Core_Base.DateToBinary(PrInf.LoadDate) & "/*\" & PrInf.FileName & "/*\" & PrInf.Comment & "/*\" & PrInf.Parent & "/|\")
                End If
            Next
            Try : magic_date = Core_Base.DateToBinary(Core_Base.MyParams.Magic_Date) : Catch ex As Exception : Core_Base.ErrorToLog(ex, "", False, False, False) : End Try

            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                With System.TimeZoneInfo.Local
                    Dim TimeOffsetSec = CSng(.BaseUtcOffset.Hours)

                    Dim ticks_s = ""
                    For i = 0 To Core_Base.MyParams.TicketsTypes.Count - 1
                        If Not i >= Core_Base.MyParams.TicketsTypes.Count Then
                            Dim tt = Core_Base.MyParams.TicketsTypes(i)
                            ticks_s &= tt.Name & "**" & tt.DaysToExpired & "**" & Int(tt.IsVisible) & "**" & tt.ID & ";"
                        End If
                    Next
                    ticks_s = ticks_s.TrimEnd(";")
                    If IsNothing(ticks_s) = True Then ticks_s = ""

                    Dim htypes As New System.Text.StringBuilder
                    For i = 0 To Core_Base.MyParams.FieldsAndTypes.Count - 1
                        If Not i >= Core_Base.MyParams.FieldsAndTypes.Count Then
                            Dim FndT = Core_Base.MyParams.FieldsAndTypes(i)
                            htypes.Append(FndT.FieldGUID & "~" & FndT.FieldType & "~")
                        End If
                    Next

                    Dim zzz As New System.Text.StringBuilder
                    For Each ss In Core_Base.MyParams.AccidentLinkedGUIDs
                        zzz.Append(ss & ";")
                    Next

                    Dim RF = JsonConversionExtensions.MyJoin(Core_Base.MyParams.RequiredFields.ToArray, ";")
                    If IsNothing(RF) = True Then RF = ""
                    Dim winvers As Integer = Environment.OSVersion.Version.Major & Environment.OSVersion.Version.Minor

                    Dim IFcanFiscalze_ = JsonConversionExtensions.IFcanFiscalze(False, 0.0F, Nothing)

                    Dim sdmc As New System.Text.StringBuilder
                    With MyParams
                        For i = 0 To .DeletedMasters.Count - 1
                            Dim m = .DeletedMasters(i)
                            sdmc.Append(m.GUID & "**" & m.PublicName & "**")
                        Next
                    End With

                    Send(ConnectedTerminal, "SET_PARAMS", {Int(1) & "||" & MyParams.MySQLSrv & "||" & MyParams.MySQL_Port & "||" & MyParams.MySQL_Login & "||" & MyParams.MySQL_Pass & "||" & MyParams.MySQL_DB_Name & "||" & Int(MyParams.UseOhterMySQL_NetFlow) & "||" & MyParams.MySQLSrv_NetFlow & "||" & MyParams.MySQL_Port_NetFlow & "||" & MyParams.MySQL_Login_NetFlow & "||" & MyParams.MySQL_Pass_NetFlow & "||" & MyParams.MySQL_DB_Name_NetFlow & "||" & MyParams.PaySite & "||" & MyParams.MikroBILL_Secret & "||" & MyParams.BlockMoneySize & "||" & MyParams.ClientContractLen & "||" & JsonConversionExtensions.MyJoin(MyParams.CharsToLogin, "") & "||" & MyParams.LoginLenght & "||" & MyParams.PassLenght & "||0||0||" & Int(MyParams.BillParams.GenCrendals) & "||" & ConnectedTerminal.ParentCashierGUID & "||" & Int(MyParams.CashiersCanSeeAllTickets) & "||" & Int(MyParams.KashiersCanSeeMoneyStat) & "||" & Int(MyParams.BillParams.GenCrendalsIP) & "||" & MyParams.CurrencyName & "||" & MyParams.MailInfo.SrvAdr & "||" & MyParams.MailInfo.SrvPass & "||" & MyParams.MailInfo.SrvPort & "||" & MyParams.MailInfo.SrvAcc & "||" & MyParams.MailInfo.Theme & "||" & MyParams.MailInfo.SenderName & "||" & Int(MyParams.MailInfo.UseSSL) & "||" & Int(MyParams.GenIPifSelectInGroup) & "||" & Core_Base.DBCharset & "||" & Int(MyParams.SaveSpeeds) & "||" & Int(NoTik) & "||" & Int(MyParams.MastersSMStranslit) & "||" & Int(MyParams.FreeArchiveIP) & "||" & Int(NEW_FLOW_ALGORITM) & "||" & Int(NEW_NEWS) & "||" & Int(MyParams.WEB_OLD_ALLERT) & "||" & MyParams.EmailsToTickets & "||" & MyParams.DB_IV & "||" & MyParams.DB_Key & "||" & Int(MyParams.BadHostError) & "||" & Int(True) & "||" & XMLText.ToString & "||" & MyParams.SmotreshkaNeedFIO & "||" & MyParams.MikroREMOTE_Port & "||" & Int(CAN_DEMO) & "||" & MyParams.PrevMikroBILLver & "||" & JsonConversionExtensions.MyJoin(MyParams.CharsToLogin2, "") & "||" & Int(MyParams.UseSMSPayment) & "||" & Int(MyParams.UseEmailPayment) & "||" & Int(MyParams.UseYa) & "||" & Int(MyParams.Use_ROBOKASSA) & "||" & Int(MyParams.EnablePayWithPayeer) & "||" & Int(MyParams.EnablePayCreditCards) & "||" & Int(MyParams.UsePayplug) & "||" & Int(MyParams.UseQiwiBox) & "||" & Int(MyParams.UseQiwi) & "||" & Int(MyParams.UsePrivat24) & "||" & Int(MyParams.UseOnpay) & "||" & Int(MyParams.UseComepay) & "||" & Int(MyParams.UseKrasplat) & "||" & Int(MyParams.UseTinkoff) & "||" & Int(MyParams.UseHayPost) & "||" & Int(MyParams.UseEasypaySU) & "||" & Int(MyParams.UseCity24) & "||" & Int(MyParams.UseCitypay) & "||" & Int(MyParams.UseTelCell) & "||" & Int(MyParams.UseCitypaySU) & "||" & Int(MyParams.UseNonStop) & "||" & Int(MyParams.EnablePayCards) & "||" & Int(MyParams.TicketsToEmail) & "||" & MyParams.WebAuthorityTimeout & "||" & Int(MyParams.SelectOldTickets) & "||" & MyParams.OldTicketsRemontTime & "||" & MyParams.OldTicketsConnectTime & "||" & MyParams.OldTicketsOtherTime & "||" & Int(MyParams.UseSmotreshka) & "||" & Int((Now - Core_Base.BILLstartTime).TotalSeconds) & "||" & Int(NEW_PAY_ENGINE) & "||" & Int(MyParams.UsePayBonus) & "||" & Int(MyParams.UseEasypayAM) & "||" & Int(MyParams.UseOmegaTV) & "||" & Int(MyParams.Use24hTV) & "||" & Int(MyParams.OmegaTVNeedFIO) & "||" & Int(MyParams.TV24hNeedFIO) & "||" & Int(MyParams.UseTrinityTV) & "||" & Int(MyParams.TrinityTVNeedFIO) & "||" & Core_Base.DateToBinary(Now) & "||" & MyParams.PHP_API_Port & "||" & Int(MyParams.UseYaKassa) & "||" & Int(MyParams.UseSberbank) & "||" & CSng(TimeOffsetSec) & "||" & Int(MyParams.UseKASPI) & "||0||" & Int(MyParams.UseOSMP) & "||" & Int(MyParams.UseKASService) & "||" & Int(MyParams.UseVivaWallet) & "||" & Int(x64) & "||" & Int(MyParams.AllowAutoCredit) & "||" & magic_date & "||" & Int(MyParams.UseTimelyPaymentDiscount) & "||" & MyParams.ShortAddressSize & "||" & Int(MyParams.Kbit_SizeExt) & "||" & Int(MyParams.MySQL_SSL) & "||" & Int(MyParams.MySQL_SSL_NetFlow) & "||" & ticks_s & "||" & Int(MyParams.UseGosBankSU) & "||" & Int(MyParams.UseOSMP_SBRF) & "||" & Int(MyParams.UseProstoTV) & "||" & Int(MyParams.UseMegogoTV) & "||" & Int(MyParams.UseKassa24) & "||" & MyParams.HTTP_Back & "||" & Int(MyParams.UseProdamus) & "||" & Int(MyParams.UseGlobalMoney) & "||" & Int(UNLOCK_USER_LENGHT) & "||" & Int(MyParams.UseAccidentMode) & "||" & Int(MyParams.AccidentUseAutoDisable) & "||" & CLng((MyParams.AccidentModeEndTime - Now).TotalSeconds) & "||" & htypes.ToString.TrimEnd("~") & "||" & Int(MyParams.UseBusinessRU) & "||" & Int(UNLOCK_BUSINESS) & "||" & zzz.ToString.TrimEnd(";") & "||" & Int(MyParams.NetFlowWideStatForLAW) & "||" & Int(MyParams.UseIPTVPORTAL) & "||" & Int(MyParams.UseLugaPay) & "||" & Int(MyParams.UseSweetTV) & "||" & Int(MyParams.SweetTVNeedFIO) & "||" & Int(MyParams.UsePHPapi) & "||" & Int(Core_Base.CustomConfDir) & "||" & Int(MyParams.UseMobiDRAM) & "||" & Int(MyParams.UseClick) & "||" & Int(MyParams.UseiPay) & "||" & Int(MyParams.UseClick2) & "||" & Int(MyParams.CashFromUsersToMoneyAcc) & "||" & MyParams.TikForActivation & "||" & RF & "||" & Int(MyParams.UseInitPRO) & "||" & Int(MyParams.UsePayMe) & "||" & Int(UNLOCK_ZAJZEV) & "||" & Int(MyParams.OnePoolForAll) & "||" & Int(MyParams.UseWink) & "||" & Int(MyParams.UseCkassa) & "||" & MyParams.GlobalVAT & "||" & Int(MyParams.UsePayHUB) & "||" & winvers & "||" & Int(MyParams.UseApartmentPrefix) & "||" & MyParams.ApartmentPrefix & "||" & ConnectedTerminal.TerminalGUID & "||" & MyParams.DefMasterGUID & "||" & Int(MyParams.UsePayBerry) & "||" & Int(MyParams.UseGorod74) & "||" & Int(MyParams.NewUserSide) & "||" & MyParams.DefaultTicketMaster & "||" & Int(MyParams.IncorrectLoad) & "||" & Int(MyParams.OldTicketsVisible(0)) & "||" & Int(MyParams.OldTicketsVisible(1)) & "||" & Int(MyParams.OldTicketsVisible(2)) & "||" & Int(IsWin) & "||" & Int(MyParams.UseModulbank) & "||" & Int(ULOCKED_p500_LIC) & "||" & Int(MyParams.LockStockItemsToMasters) & "||" & Int(IntegrityCheckFiled) & "||" & IntegrityBadFile & "||" & Int(MyParams.UseSistema) & "||" & MyParams.LostPayments.Count & "||" & Int(MyParams.UseKITonline) & "||" & Int(MyParams.UseRNKB) & "||" & Int(MyParams.UsePSB) & "||" & MyParams.Language & "||" & Int(MyParams.UseAlphabank) & "||" & Int(MyParams.FullPayRecomendationOnMoneyAccAdmin) & "||" & Int(IFcanFiscalze_) & "||" & Int(MyParams.UseiDRAM) & "||" & sdmc.ToString & "||" & CInt(MyParams.GenLoginType) & "||" & Int(MyParams.UsePayAnyway) & "||" & Int(MyParams.LogScriptsStartStack) & "||" & Int(MyParams.UsePayKeeper) & "||" & Int(MyParams.AutoCompleateTicketsAddress)})

                    XMLText.Length = 0
                    XMLText = Nothing
                    If Admin.CheckPermission(CashierPermission.Administration) = True Then MyParams.IncorrectLoad = False
                End With
            Else
                Send(ConnectedTerminal, "SET_PARAMS", {MyParams.ClientContractLen, MyParams.BlockMoneySize, MyParams.CurrencyName})
            End If

            Send(ConnectedTerminal, "SET_PARAMS2", {Admin.PersonalParams})

            SendUpdParams(ConnectedTerminal, Nothing)

            MyParams = Nothing
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
