' Apply settings commands to the shared MyParams object by position: each handler receives a
' string array, reads fixed indices starting at 1 (index 0 is never read), and stores each element
' in a matching setting. Some elements are delimited lists: each is split, filtered, and reloaded
' into a MyParams collection after it is cleared. Every handler wraps its work in one Try and
' hands any exception to ErrorToLog. Assignments made before a failing index stay applied. Senders
' must therefore keep exactly the element order each handler reads.
Imports MikroTikService
Imports ZedGraph
Imports MikroTikWEB

Partial Module ServiceConnector_Core
    ''' <summary>
    ''' Indices 1–5 are scalar settings. Indices 6 and 7 are semicolon-separated lists that rebuild
    ''' AdsMikroTiks and AdsMikroTiks2.
    ''' </summary>
    Friend Sub Service_SET_ADS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .StopAds = MyCommand(1)
                .AdsToFW = MyCommand(2)
                .AdsToDNS = MyCommand(3)
                .ADsInterval = MyCommand(4)
                .ADhost = MyCommand(5)
                ' The clear happens before index 6 is read. An array with only six elements
                ' therefore leaves AdsMikroTiks empty when the read throws, and AdsMikroTiks2
                ' keeps its old entries.
                .AdsMikroTiks.Clear()
                ' Example: "12;abc;;7" splits into "12", "abc", "" and "7", and only "12" and "7"
                ' pass IsNumeric. An empty element yields one empty string, which fails IsNumeric,
                ' so the list stays empty.
                Dim AdsMikroTiks() As String = MyCommand(6).Split(";")
                For Each header As String In AdsMikroTiks
                    If IsNumeric(header) Then .AdsMikroTiks.Add(header)
                Next
                .AdsMikroTiks2.Clear()
                Dim AdsMikroTiks2() As String = MyCommand(7).Split(";")
                For Each header As String In AdsMikroTiks2
                    If IsNumeric(header) Then .AdsMikroTiks2.Add(header)
                Next
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Eleven positional fields, 1 through 11, are copied with no list parsing. A short array stops
    ''' at the first missing index, keeping the fields already set.
    ''' </summary>
    Friend Sub Service_SET_BADHOSTS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .ImportBadHosts = MyCommand(1)
                .BadHost_Operator = MyCommand(2)
                .BadHost_INN = MyCommand(3)
                .BadHost_OGRN = MyCommand(4)
                .BadHost_Email = MyCommand(5)
                .OpenSSL_Path = MyCommand(6)
                .PEM_FilePath = MyCommand(7)
                .NewBadHostsWithoutDomains = MyCommand(8)
                .NewBadHostsWithoutIPs = MyCommand(9)
                .NewBadHostsAlgoritm = MyCommand(10)
                .CombineBadHostIPs = MyCommand(11)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_GOODHOSTS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .ImportGoodHosts = MyCommand(1)
                .GoodHost_Operator = MyCommand(2)
                .GoodHost_INN = MyCommand(3)
                .GoodHost_OGRN = MyCommand(4)
                .GoodHost_Email = MyCommand(5)
                ' Index 6 is passed over, so the PEM path comes from index 7 and the remaining
                ' fields from 8–10.
                .GoodHosts_PEM_FilePath = MyCommand(7)
                .NewGoodHostsWithoutDomains = MyCommand(8)
                .NewGoodHostsWithoutIPs = MyCommand(9)
                .NewGoodHostsAlgoritm = MyCommand(10)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Indices 1–3 are always read, index 4 is not read, and index 5 holds an optional object list.
    ''' </summary>
    Friend Sub Service_SET_ARCHIVE_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .ToArchiveAfter = MyCommand(1)
                .AutoGetOutFromArchive = MyCommand(2)
                .ToArchiveIfNegativeBallance = MyCommand(3)
                ' With five or fewer elements, the block is skipped and ObjectsToArchive keeps its
                ' previous contents rather than being emptied.
                If MyCommand.Length > 5 Then
                    ' The VB Split function takes the two-character delimiter "**". For example,
                    ' "3**x**15" yields "3", "x" and "15", and only 3 and 15 are added.
                    Dim MyHeaders() As String = Split(MyCommand(5), "**")
                    .ObjectsToArchive.Clear()
                    For Each header As String In MyHeaders
                        If IsNumeric(header) Then .ObjectsToArchive.Add(header)
                    Next
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Indices 1 to 17 are read, as the server's GET_CLIENTS_EXTRA_PARAMS writes them, the object
    ''' list last. A failure leaves the flags before it already applied.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_EXTRA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .AllowAutoCredit = MyCommand(1)
                .UserCanStartAt1st = MyCommand(2)
                .TicketsToEmail = MyCommand(3)
                .EmailsToTickets = MyCommand(4)
                .ClientCanReadTickets = MyCommand(5)
                .ArchiveWEBLogin = MyCommand(6)
                .UsePhpTime = MyCommand(7)
                ' Index 8 is not read. Index 9 onward continues with the old-ticket settings.
                .SelectOldTickets = MyCommand(9)
                .OldTicketsRemontTime = MyCommand(10)
                .OldTicketsConnectTime = MyCommand(11)
                .OldTicketsOtherTime = MyCommand(12)
                .NoAccessWithoutPassport = MyCommand(13)
                .SVC_Language = MyCommand(14)
                .NoInternetWithoutOferta = MyCommand(15)
                .BookmarkMessage = MyCommand(16)
                .NoInternetWithoutOfertaObjects.Clear()
                ' The list is split on ";". It is cleared first, so a missing index 17 leaves it
                ' empty.
                Dim OfObjects As String() = MyCommand(17).Split(";")
                For Each headers As String In OfObjects
                    ' Only entries of three or more characters are considered. "123" is added,
                    ' while "12" and "7" are skipped even though they are numeric.
                    If headers.Length > 2 Then
                        Try
                            ' The inner Try discards any failure for one entry, so a single bad
                            ' entry does not stop the remaining entries or reach ErrorToLog.
                            If IsNumeric(headers) Then .NoInternetWithoutOfertaObjects.Add(headers)
                        Catch
                        End Try
                    End If
                Next
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Flags 1–6 are each followed by a matching interval seven positions later. For example,
    ''' SaveSpeeds is at 1 and SaveSpeedsInterval at 8, and UseCallerIDlogin is at 6 with its
    ''' interval at 13. CallerIDlogFrom, at 7, has no interval.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_LOGS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .SaveSpeeds = MyCommand(1)
                .SaveChangeOnOfflineStatus = MyCommand(2)
                .SavePPP_IPs = MyCommand(3)
                .SaveTrafOfDay = MyCommand(4)
                .ActionsLog = MyCommand(5)
                .UseCallerIDlogin = MyCommand(6)
                .CallerIDlogFrom = MyCommand(7)
                .SaveSpeedsInterval = MyCommand(8)
                .SaveChangeOnOfflineStatusInterval = MyCommand(9)
                .SavePPP_IPsInterval = MyCommand(10)
                .SaveTrafOfDayInterval = MyCommand(11)
                .ActionsLogInterval = MyCommand(12)
                .UseCallerIDloginInterval = MyCommand(13)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_EMAIL_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .Email_Registr_Tarif = MyCommand(1)
                .Email_Registr_Group = MyCommand(2)
                .Email_Registr_PPP = MyCommand(3)
                .Email_Registr_LoginEqMail = MyCommand(4)
                ' The text is split on the three-character delimiter "/|\" into an array. "A/|\B"
                ' gives {"A", "B"}, and text without the delimiter gives a one-element array.
                .SMSInformer.CreateClientEmailText = Split(MyCommand(5), "/|\")
                .GetClientsMAC3 = MyCommand(6)
                .EmailRegistrClientsIP = MyCommand(7)
                .Email_RegistrOnlyDirectLink = MyCommand(8)
                .Email_RegistrFullData = MyCommand(9)
                .Email_RegistrShowOferta = MyCommand(10)
                FillIntegerArr(.SMSInformer.CreateClientEmailText3, MyCommand(11))
                .Email_Registr_TariffInURL = MyCommand(12)
                .Email_Registr_AllLanguagesOneText = MyCommand(13)
                .Email_Registr_NeedPostAddress = MyCommand(14)
                .Email_Registr_NeedHomeAddress = MyCommand(15)
                .Email_Registr_NeedInstallationAddress = MyCommand(16)
                .Email_Registr_NeedPassportPhoto = MyCommand(17)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' The layout mirrors the email handler up to index 10. This array has no element for
    ''' FillIntegerArr, so TariffInURL and the later fields sit one position earlier, at 11–16
    ''' instead of 12–17.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_SMS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .SMS_Registr_Tarif = MyCommand(1)
                .SMS_Registr_Group = MyCommand(2)
                .SMS_Registr_PPP = MyCommand(3)
                .SMS_Registr_LoginEqTel = MyCommand(4)
                ' The same "/|\" split as the email text applies, so each piece becomes its own
                ' array element.
                .SMSInformer.CreateClientSMSText = Split(MyCommand(5), "/|\")
                .GetClientsMAC2 = MyCommand(6)
                .SmsRegistrClientsIP = MyCommand(7)
                .SMS_RegistrOnlyDirectLink = MyCommand(8)
                .SMS_RegistrFullData = MyCommand(9)
                .SMS_RegistrShowOferta = MyCommand(10)
                .SMS_Registr_TariffInURL = MyCommand(11)
                .SMS_Registr_AllLanguagesOneText = MyCommand(12)
                .SMS_Registr_NeedPostAddress = MyCommand(13)
                .SMS_Registr_NeedHomeAddress = MyCommand(14)
                .SMS_Registr_NeedInstallationAddress = MyCommand(15)
                .SMS_Registr_NeedPassportPhoto = MyCommand(16)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Eight positional fields are copied. There are no lists, so a short array leaves the earlier
    ''' fields updated and the rest unchanged.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_CARDS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .CardClientsIP = MyCommand(1)
                .CardClientsPPP = MyCommand(2)
                .TarifForUsersCreatedWithCard = MyCommand(3)
                .GroupForUsersCreatedWithCard = MyCommand(4)
                .GetClientsMAC = MyCommand(5)
                .Card_RegistrOnlyDirectLink = MyCommand(6)
                .Card_RegistrFullData = MyCommand(7)
                .Card_RegistrShowOferta = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_CLIENTS_SEND_MONEY_PARAMS2(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .SendMoneyPrice2 = MyCommand(1)
                ' Each BadDecimalSeparator in the commission text is replaced with
                ' GoodDecimalSeparator before storing, so the stored value always uses
                ' GoodDecimalSeparator. The price at index 1 is not altered.
                .SendMoneyCommission2 = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                .QiwiLogin = MyCommand(3)
                .QiwiToken = MyCommand(4)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_CLIENTS_SEND_MONEY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .SendMoneyPrice = MyCommand(1)
                .SendMoneyCommission = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Eighteen permission fields are read in order, 1 through 18. A shorter array applies the
    ''' leading ones and then logs the index failure.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_PERMISSIONS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UserCanChangeTarif = MyCommand(1)
                .EnablePayCards = MyCommand(2)
                .CanSendMoney = MyCommand(3)
                .EnableUseServices = MyCommand(4)
                .UseCardEnter = MyCommand(5)
                .SMS_Registr = MyCommand(6)
                .Email_Registr = MyCommand(7)
                .UserCanChangePassword = MyCommand(8)
                .WEB_Pass_Restore = MyCommand(9)
                .WEB_Pass_Restore_Email = MyCommand(10)
                .SMS_RestoreWithoutLogin = MyCommand(11)
                .CanSendMoney2 = MyCommand(12)
                .ClientCanChangeMAC = MyCommand(13)
                .HideServicesList = MyCommand(14)
                .UseSpeedTest = MyCommand(15)
                .UseExtermalSpeedTest = MyCommand(16)
                .UseTicketsForUsers = MyCommand(17)
                .AutoTicketFromError = MyCommand(18)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_TV_SWEET_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseSweetTV = MyCommand(1)
                .Sweet_By_Client = MyCommand(2)
                .SweetTVNeedFIO = MyCommand(3)
                .Sweet_Salt = MyCommand(4)
                .Sweet_PartnerID = MyCommand(5)
                ' Clearing precedes the read of index 6, so a missing element leaves SweetYBase
                ' empty, and indices 7–9 are not applied.
                MyParams.SweetYBase.Clear()
                ' Records are separated by "^" and fields within a record by "~". For
                ' "A~10^B~x^C", only A with 10 is added: B fails IsNumeric and C has a single
                ' field.
                Dim Members = MyCommand(6).Split("^")
                For Each member In Members
                    Dim MemberInfo() = member.Split("~")
                    If MemberInfo.Length > 1 Then
                        If IsNumeric(MemberInfo(1)) Then
                            Dim MyNewCity As Settings.TrinitYBaseInfo = New Settings.TrinitYBaseInfo(MemberInfo(0), MemberInfo(1))
                            If Not IsNothing(MyNewCity) Then MyParams.SweetYBase.Add(MyNewCity)
                        End If
                    End If
                Next
                .Sweet_Logs = MyCommand(7)
                .Sweet_Autostop = MyCommand(8)
                .Sweet_AutostopAfter = MyCommand(9)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_TV_TRINITY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseTrinityTV = MyCommand(1)
                .TrinitY_By_Client = MyCommand(2)
                .TrinityTVNeedFIO = MyCommand(3)
                .TrinitY_Salt = MyCommand(4)
                .TrinitY_PartnerID = MyCommand(5)
                ' Same record format and clearing order as the Sweet handler, applied to
                ' TrinitYBase. Index 6 is the list and indices 7–9 follow it.
                MyParams.TrinitYBase.Clear()
                Dim Members = MyCommand(6).Split("^")
                For Each member In Members
                    Dim MemberInfo() = member.Split("~")
                    If MemberInfo.Length > 1 Then
                        If IsNumeric(MemberInfo(1)) Then
                            Dim MyNewCity As Settings.TrinitYBaseInfo = New Settings.TrinitYBaseInfo(MemberInfo(0), MemberInfo(1))
                            If Not IsNothing(MyNewCity) Then MyParams.TrinitYBase.Add(MyNewCity)
                        End If
                    End If
                Next

                .Trinity_Logs = MyCommand(7)
                .Trinity_Autostop = MyCommand(8)
                .Trinity_AutostopAfter = MyCommand(9)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_TV_MEGOGO_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseMegogoTV = MyCommand(1)
                .MegogoPartnerID = MyCommand(2)
                .MegogoTV_By_Client = MyCommand(3)
                .MegogoTVNeedFIO = MyCommand(4)
                ' Here the list sits at index 5, one earlier than in the other TV handlers,
                ' because the partner ID precedes the client flag at index 2.
                MyParams.MegogoBase.Clear()
                Dim Members = MyCommand(5).Split("^")

                For Each member In Members
                    Dim MemberInfo() = member.Split("~")
                    ' Only the field count is checked. The second field goes to the constructor
                    ' without an IsNumeric test, so "B~x" is added here.
                    If MemberInfo.Length > 1 Then
                        Dim MyNewCity As Settings.TrinitYBaseInfo = New Settings.TrinitYBaseInfo(MemberInfo(0), MemberInfo(1))
                        If Not IsNothing(MyNewCity) Then MyParams.MegogoBase.Add(MyNewCity)
                    End If
                Next
                .MegogoIsTest = MyCommand(6)
                .MegogoSuffix = MyCommand(7)
                .Megogo_Logs = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub Service_SET_TV_PROSTO_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseProstoTV = MyCommand(1)
                .ProstoTV_Login = MyCommand(2)
                .ProstoTV_Password = MyCommand(3)
                .ProstoTV_By_Client = MyCommand(4)
                .ProstoTVNeedFIO = MyCommand(5)
                ' Index 7 is read before the list at index 6. A seven-element array therefore
                ' fails here, before the clear, and ProstoBase keeps its old entries.
                .Prosto_Logs = MyCommand(7)
                MyParams.ProstoBase.Clear()
                ' Same "^" and "~" format as the other TV lists. Entries need two fields and a
                ' numeric second field to be added.
                Dim Members = MyCommand(6).Split("^")
                For Each member In Members
                    Dim MemberInfo() = member.Split("~")
                    If MemberInfo.Length > 1 Then
                        If IsNumeric(MemberInfo(1)) Then
                            Dim MyNewCity As Settings.TrinitYBaseInfo = New Settings.TrinitYBaseInfo(MemberInfo(0), MemberInfo(1))
                            If Not IsNothing(MyNewCity) Then MyParams.ProstoBase.Add(MyNewCity)
                        End If
                    End If
                Next

            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub


End Module
