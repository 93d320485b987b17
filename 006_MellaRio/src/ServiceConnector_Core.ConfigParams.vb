' Applies settings pushed in as positional string arrays to the shared MyParams object, one
' handler per settings group, each reading fixed indexes starting at 1. Each handler copies fields
' in order, letting Visual Basic's implicit conversion turn the strings into the property types,
' and first swaps BadDecimalSeparator for GoodDecimalSeparator in decimal-valued fields.
' Semicolon-separated IP lists and numeric ID lists are rebuilt from scratch on every call. Any
' exception is sent to ErrorToLog and the handler stops, so fields assigned before the failing
' index keep their new values while later ones keep their old ones.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System
Imports System.Net.Mail
Imports MikroTikZTPRemote
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Sockets
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports ObjectListView
Imports Ionic.Zip
Imports System.Reflection
Imports TaskPlanner.AlertManager
Imports System.Xml.Serialization
Imports MellaRio.MikroFunctions
Imports MellaRio.API_IP_Pool_MT
Imports MellaRio.Settings
Imports MessagingToolkit.QRCode.Codec
Imports MellaRio.VPN_Sessions.API_VPN_TASK_List
Imports MellaRio.Profile_Speed.Speed_Control_PreferingHotSpotUpZoneLimit
Imports MellaRio.MTQueue
Imports MellaRio.SMS_Base.SMSText
Imports MellaRio.PingPackets_Functions

Partial Module ServiceConnector_Core

    ''' <summary>
    ''' Reads MyCommand(1) through MyCommand(11). If the array is shorter, for example nine
    ''' elements, indexes 1 to 8 are applied, then the access at index 9 throws and the remaining
    ''' fields are left untouched.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_YAKASSA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UseYaKassa = MyCommand(1)

                ' The separator swap happens before the string is assigned, so the implicit
                ' numeric conversion sees GoodDecimalSeparator whichever separator the sender
                ' used.
                .OnlinePayComm_YaKassa = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                .UseYandexIPFilter = MyCommand(3)
                ' The list is cleared before it is refilled, so a failure during the refill leaves
                ' it partly filled rather than restored.
                .YaKassaAllowedIP.Clear()
                .YaKassaAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                ' An empty MyCommand(4) splits into a single empty string; removing it leaves the
                ' list empty instead of holding one blank address.
                .YaKassaAllowedIP.Remove("")

                .YaKassaShopID = MyCommand(5)
                .YaKassaShopKey = MyCommand(6)

                ' Only numeric parts are kept and converted to Long, e.g. "12;abc;;34" yields 12
                ' and 34; blank parts fail IsNumeric and are skipped, so no separate Remove is
                ' needed here.
                .YaKassa_LinkedGUIDs.Clear()
                Dim GuidPools As String() = MyCommand(7).Split(";"c)
                For Each tmpGuid In GuidPools
                    If IsNumeric(tmpGuid) Then
                        .YaKassa_LinkedGUIDs.Add(CLng(tmpGuid))
                    End If
                Next

                ' Index 8 is the standard-title flag and index 9 the title text; the two fields
                ' are written together.
                .UseYandexKassaStdTitle = MyCommand(8)
                .YandexKassaTitle = MyCommand(9)

                ' The two further commission fields come after the title fields, at indexes 10 and
                ' 11, and get the same separator swap.
                .OnlinePayComm_YaKassa2 = MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                .OnlinePayComm_YaKassa3 = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator)

            End With

        Catch ex As Exception
            ' Errors are only logged; the caller gets no sign of failure, and MyParams may hold a
            ' mix of old and new values.
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the YaKassa handler, but with a different index order: the IP list is at
    ''' index 8 and the linked IDs at index 9.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_YANDEX_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UseYa = MyCommand(1)
                .Ya_ProviderComission = MyCommand(2)
                .OnlinePayComm_Ya = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                .OnlinePayComm_Ya2 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                .Ya_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                ' UseYandexIPFilter is also written by the YaKassa handler, so whichever of the
                ' two runs last decides its value.
                .UseYandexIPFilter = MyCommand(6)
                .Ya_PhonePay = MyCommand(7)

                ' Rebuilt the same way as the YaKassa list: cleared, split on semicolons with the
                ' outer ones trimmed, then one blank entry dropped.
                .YandexAllowedIP.Clear()
                .YandexAllowedIP.AddRange(Split(MyCommand(8).Trim(";"c), ";"))
                .YandexAllowedIP.Remove("")
                ' Entries that are not numeric are silently dropped rather than rejected.
                .YaMoney_LinkedGUIDs.Clear()
                Dim GuidPools As String() = MyCommand(9).Split(";"c)
                For Each tmpGuid In GuidPools
                    If IsNumeric(tmpGuid) Then
                        .YaMoney_LinkedGUIDs.Add(CLng(tmpGuid))
                    End If
                Next

                .UseYandexStdTitle = MyCommand(10)
                .YandexTitle = MyCommand(11)

            End With

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A four-field handler: enable flag, IP-filter flag, allowed IP list and commission. The
    ''' PayBerry, Kassa24 and Ckassa handlers use the same index layout.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GOSBANKSU_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UseGosBankSU = MyCommand(1)
                .UseGosBankSU_IPFilter = MyCommand(2)
                .GosBankSU_AllowedIP.Clear()
                ' An empty MyCommand(3) ends up as an empty allow list once the single blank entry
                ' is removed.
                .GosBankSU_AllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                .GosBankSU_AllowedIP.Remove("")

                .OnlinePayComm_GosBankSU = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End With

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same four-field layout as the GosBankSU handler, with the IP list at index 3 and
    ''' the commission at index 4.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PayBerry_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UsePayBerry = MyCommand(1)
                .UsePayBerry_IPFilter = MyCommand(2)
                .PayBerry_AllowedIP.Clear()
                .PayBerry_AllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                .PayBerry_AllowedIP.Remove("")

                .OnlinePayComm_PayBerry = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End With

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same layout as the other four-field handlers; only the target properties differ.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_KASSA24_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UseKassa24 = MyCommand(1)
                .UseKassa24IPFilter = MyCommand(2)
                .Kassa24AllowedIP.Clear()
                .Kassa24AllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                .Kassa24AllowedIP.Remove("")

                .OnlinePayComm_Kassa24 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same four-field layout, writing the Ckassa properties.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CKASSA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UseCkassa = MyCommand(1)
                .UseCkassaIPFilter = MyCommand(2)
                .CkassaAllowedIP.Clear()
                .CkassaAllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                .CkassaAllowedIP.Remove("")

                .OnlinePayComm_Ckassa = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, the IP-filter flag and list come first, at indexes 1 and 2, and
    ''' the enable flag follows at index 3.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_VIVAWALLET_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams

                ' Twelve indexes are read, so the array must have at least thirteen elements for
                ' every field to be applied.
                .UseVivaWalletIPFilter = MyCommand(1)
                .VivaWalletAllowedIP.Clear()
                .VivaWalletAllowedIP.AddRange(Split(MyCommand(2).Trim(";"c), ";"))
                .VivaWalletAllowedIP.Remove("")

                .UseVivaWallet = MyCommand(3)
                .VivaWallet_Merchant = MyCommand(4)
                .VivaWallet_Key = MyCommand(5)
                .OnlinePayComm_VivaWallet = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                .VivaWalletMinPlat = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                .VivaWallet_SourceCode = MyCommand(8)

                ' Linked IDs are parsed as in the other handlers: numeric parts become Long values
                ' and all other parts are dropped.
                .VivaWallet_LinkedGUIDs.Clear()
                Dim GuidPools As String() = MyCommand(9).Split(";"c)
                For Each tmpGuid In GuidPools
                    If IsNumeric(tmpGuid) Then
                        .VivaWallet_LinkedGUIDs.Add(CLng(tmpGuid))
                    End If
                Next

                .UseVivaWalletStdTitle = MyCommand(10)
                .VivaWalletTitle = MyCommand(11)
                .OnlinePayComm_VivaWallet2 = MyCommand(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets two fields, the default-payment flag from index 1 and the payment ID from index 2.
    ''' </summary>
    Friend Sub Service_SET_DEFAULT_PAYMENT_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try

            With MyParams
                .UseDefaultPayment = MyCommand(1)
                .DefaultPaymentID = MyCommand(2)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Fields 1 to 4 are converted implicitly on assignment, while index 5 goes through an explicit
    ''' CBool.
    ''' </summary>
    Friend Sub Service_SET_WEBAUTH_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            MyParams.WEBAuthAutoAdd = MyCommand(1)
            MyParams.WEBAuthAutoAddMaxNums = MyCommand(2)
            MyParams.AutoWEBAuth = MyCommand(3)
            MyParams.WebAuthorityTimeout = MyCommand(4)
            ' CBool accepts "True"/"False" or a numeric string, where any nonzero value is True;
            ' other text throws, and the exception goes to ErrorToLog.
            MyParams.WEB_AuthAddOnlyGrayIP = CBool(MyCommand(5))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Twelve login-related fields are assigned strictly by position, so the sender's field order
    ''' must match this index order exactly.
    ''' </summary>
    Friend Sub Service_SET_ENTER_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With MyParams
                .AutoLogonIfIPMatch = MyCommand(1)
                .SingleIPLogon = MyCommand(2)
                .JavaIP = MyCommand(3)
                .UseWEBAuth = MyCommand(4)
                .WhenLogonGotoHotspot = MyCommand(5)
                .ShowContractOnFirstLogon = MyCommand(6)
                .FirstLogonPage = MyCommand(7)
                .NoCaseSensitiveLogin = MyCommand(8)
                .UseMaskedLogin = MyCommand(9)
                .LoginPattern = MyCommand(10)
                .LoginPlaceholder = MyCommand(11)
                .LoginInputSlot = MyCommand(12)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the first seven values into the nested MailInfo object, then the NTLM flag at index 8
    ''' directly on MyParams.
    ''' </summary>
    Friend Sub Service_SET_MAIL_CONFIG(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            MyParams.MailInfo.SrvAdr = MyCommand(1)
            MyParams.MailInfo.SrvPass = MyCommand(2)
            MyParams.MailInfo.SrvPort = MyCommand(3)
            MyParams.MailInfo.SrvAcc = MyCommand(4)
            MyParams.MailInfo.Theme = MyCommand(5)
            MyParams.MailInfo.SenderName = MyCommand(6)
            MyParams.MailInfo.UseSSL = MyCommand(7)
            ' MailUseNTLM sits on MyParams itself rather than on MailInfo, even though it arrives
            ' with the mail fields.
            MyParams.MailUseNTLM = MyCommand(8)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sixteen backup fields are read in order; a conversion failure partway through leaves the
    ''' earlier backup fields already changed.
    ''' </summary>
    Friend Sub Service_SET_BACKUP_CONFIG(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With MyParams
                .BackupToEmail = MyCommand(1)
                .BackUpName = MyCommand(2)
                .UseDBBackup = MyCommand(3)
                .Backup_FTP = MyCommand(4)
                .Backup_FTP_Path = MyCommand(5)
                .BackupFolderPath = MyCommand(6)
                .BackupToFolder = MyCommand(7)
                ' The backup time does not use implicit conversion; the string is decoded by
                ' DateFromBinary.
                .BackupTime = DateFromBinary(MyCommand(8))
                .Backup_FTP_Login = MyCommand(9)
                .Backup_FTP_Pass = MyCommand(10)
                ' The retention value is the only separator-normalised field in this group.
                .BackUPsaveTime = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                ' The FTP passive-mode and SFTP flags use explicit CBool, which has the same
                ' accepted inputs as in the web-auth handler.
                .Backup_FTP_PassiveMode = CBool(MyCommand(12))
                .FTP_BackupUseSFTP = CBool(MyCommand(13))
                .FTP_BackupSFTPpath = MyCommand(14)
                .UseObjectsDBbackup = MyCommand(15)
                .UseMikroTikBackup = MyCommand(16)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nine logging and update settings are applied in order from indexes 1 to 9, with no separator
    ''' handling.
    ''' </summary>
    Friend Sub Service_SET_UPD_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With MyParams
                .WriteLogs2 = MyCommand(1)
                .CheckUpdates = MyCommand(2)
                .BetaUpdate = MyCommand(3)
                .AnonymStat = MyCommand(4)
                .MaxLogFileSize = MyCommand(5)
                .EverydayUpdates = MyCommand(6)
                .DebugLogMode = MyCommand(7)
                .MinSpaceForLogs = MyCommand(8)
                .UseFullLogs = MyCommand(9)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads indexes 1 through 8 and rebuilds the accident-linked ID list at the end.
    ''' </summary>
    Friend Sub Service_SET_ACCIDENT_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            MyParams.UseAccidentMode = MyCommand(1)
            MyParams.AccidentUseAutoDisable = MyCommand(2)
            ' MyCommand(3) is a duration in seconds counted from the moment of the call, not an
            ' absolute time; "3600" sets the end time to one hour after now.
            MyParams.AccidentModeEndTime = Now.AddSeconds(MyCommand(3))
            MyParams.UseAccidentSpeed = MyCommand(4)
            MyParams.AccidentSpeedType = MyCommand(5)
            MyParams.AccidentSpeedValue = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            MyParams.AccidentInformation = MyCommand(7)

            ' The linked-ID list is cleared first, so an empty MyCommand(8) leaves no IDs linked.
            MyParams.AccidentLinkedGUIDs.Clear()
            Dim GuidPools As String() = MyCommand(8).Split(";"c)
            For Each tmpGuid In GuidPools
                If IsNumeric(tmpGuid) Then
                    MyParams.AccidentLinkedGUIDs.Add(CLng(tmpGuid))
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the web stub targets: two page values, two IP/port pairs with a flag between them, the
    ''' server IP and the accident flag.
    ''' </summary>
    Friend Sub Service_SET_WEB_STUBS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            MyParams.NoMoneyToWEB = MyCommand(1)
            MyParams.NoMoneyToWEB2 = MyCommand(2)

            MyParams.WEB_CapIP = MyCommand(3)
            MyParams.WEB_CapPort = MyCommand(4)
            MyParams.WebCapNew = MyCommand(5)

            MyParams.WEB_CapIP2 = MyCommand(6)
            MyParams.WEB_CapPort2 = MyCommand(7)

            MyParams.Server_IP = MyCommand(8)
            ' UseAccidentMode is also set by the accident handler, so the most recent of the two
            ' calls determines the flag.
            MyParams.UseAccidentMode = MyCommand(9)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Eighteen money settings are applied by position; only BlockMoneySize, RecMarkup and
    ''' GlobalVAT get the separator swap.
    ''' </summary>
    Friend Sub Service_SET_MONEY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            MyParams.CurrencyName = MyCommand(1)
            ' The swap runs before the implicit conversion to the property's numeric type.
            MyParams.BlockMoneySize = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            MyParams.FeeTime = MyCommand(3)
            MyParams.PrintPaymentMonth = MyCommand(4)
            MyParams.RocomendedSummWithCredit = MyCommand(5)
            MyParams.RocomendedSummOnInteger = MyCommand(6)
            MyParams.RocomendedSummGretherTariff = MyCommand(7)
            MyParams.DaysBeforePay = MyCommand(8)
            MyParams.RecMarkup = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            MyParams.TrafficMoneySaveInterval = MyCommand(10)
            MyParams.GlobalVAT = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            MyParams.MonthDiscountType = MyCommand(12)
            MyParams.AllowAccessOnWeekend = MyCommand(13)
            MyParams.NO_SYNC_BALLANCE = MyCommand(14)
            MyParams.NO_SYNC_FEE_DATE = MyCommand(15)
            MyParams.FixMoneyGap = MyCommand(16)
            MyParams.ChangePortPayName = MyCommand(17)
            MyParams.PortPayName = MyCommand(18)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nine timing and connection settings; the two activity thresholds at indexes 8 and 9 are the
    ''' decimal fields.
    ''' </summary>
    Friend Sub Service_SET_TIKS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            MyParams.RefreshTime = MyCommand(1)
            MyParams.CMDsPerTick = MyCommand(2)
            MyParams.InfiniteAPIConnection = MyCommand(3)
            MyParams.ActivateInAllTiks = MyCommand(4)
            MyParams.Kbit_SizeExt = MyCommand(5)
            MyParams.FullReReadTime = MyCommand(6)
            MyParams.SlowConnectionMode = MyCommand(7)
            ' Both thresholds get the separator swap; the earlier fields in this handler are
            ' converted without it.
            MyParams.ActivityThreshold2 = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            MyParams.ActivityThreshold3 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
