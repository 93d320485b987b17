' Copies the positional fields of a text command into the shared MyParams settings, with one
' handler per TV platform or online payment provider. Element 0 of MyCommand is never read, so
' values start at index 1, and their order must match whatever builds the command. Some fields are
' parsed further: "^"/"~" lists become Settings.TrinitYBaseInfo collections, ";" lists become
' allowed IPs, and amounts become Single after the decimal separator is swapped. Each handler uses
' one Try, so a short array or a bad number is logged through ErrorToLog. Fields assigned before
' the failure stay applied, and later ones keep their old values.
Partial Module ServiceConnector_Core
    ''' <summary>
    ''' Maps indexes 1 to 7 onto the 24h TV settings. An array with fewer than eight elements throws
    ''' at the first missing index, leaving the earlier settings already changed.
    ''' </summary>
    Friend Sub Service_SET_TV_24H_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .Use24hTV = MyCommand(1)
                .TV24h_Token = MyCommand(2)
                .TV24h_By_Client = MyCommand(3)
                .TV24hNeedFIO = MyCommand(4)
                .TV24hLoginOption = MyCommand(5)
                .h24_Logs = MyCommand(6)
                .TV24h_URL = MyCommand(7)
            End With
        Catch ex As Exception
            ' Logging is the only reaction, so the caller gets no sign that the update stopped
            ' partway.
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Index 6 carries the base list as "name~value" pairs joined by "^", and the other indexes are
    ''' plain values. The list is cleared before parsing and indexes 7 and 8 are set after it, so a
    ''' failure in between leaves an empty or partial list.
    ''' </summary>
    Friend Sub Service_SET_TV_TVIME_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            Dim DA() As String
            Dim tmp() As String
            Dim TI As Settings.TrinitYBaseInfo
            With MyParams
                .UseTvime = MyCommand(1)
                .TvimeToken = MyCommand(2)
                .Tvime_By_Client = MyCommand(3)
                .Tvime_NeedFIO = MyCommand(4)
                .Tvime_Logs = MyCommand(5)
                ' Clearing first makes the command replace the list rather than merge into it. An
                ' empty field splits into one empty item, fails the length test, and leaves the
                ' list empty.
                MyParams.TvimeBase.Clear()
                DA = MyCommand(6).Split(CChar("^"))
                For Each itm As String In DA
                    ' "a~1^b~2" yields two entries, (a,1) and (b,2). An item with no "~", such as
                    ' "a", has length 1 and is skipped. Parts after the second, as in "a~1~x", are
                    ' ignored.
                    tmp = itm.Split(CChar("~"))
                    If tmp.Length > 1 Then
                        TI = New Settings.TrinitYBaseInfo(tmp(0), tmp(1))
                        If Not IsNothing(TI) Then MyParams.TvimeBase.Add(TI)
                    End If
                Next
                .TvimeTestAcc = MyCommand(7)
                .TvimeSTBidFrom = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same layout as the Tvime handler, except that index 2 holds the host and base entries are
    ''' kept only when their second part is numeric.
    ''' </summary>
    Friend Sub Service_SET_TV_IPTVPORTAL_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            Dim DA() As String
            Dim tmp() As String
            Dim TI As Settings.TrinitYBaseInfo
            With MyParams
                .UseIPTVPORTAL = MyCommand(1)
                .IPTVPORTAL_Host = MyCommand(2)
                .IPTVPORTAL_By_Client = MyCommand(3)
                .IPTVPORTAL_NeedFIO = MyCommand(4)
                .IPTVPORTAL_Logs = MyCommand(5)
                MyParams.IPTVPORTAL_Base.Clear()
                DA = MyCommand(6).Split(CChar("^"))
                For Each itm As String In DA
                    tmp = itm.Split(CChar("~"))
                    If tmp.Length > 1 Then
                        ' IsNumeric rejects "a~b" but keeps "a~5", so only entries with a
                        ' number-like second part reach the constructor.
                        If IsNumeric(tmp(1)) Then
                            TI = New Settings.TrinitYBaseInfo(tmp(0), tmp(1))
                            If Not IsNothing(TI) Then MyParams.IPTVPORTAL_Base.Add(TI)
                        End If
                    End If
                Next
                .IPTVPORTAL_Login = MyCommand(7)
                .IPTVPORTAL_Password = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Moovi has no token field, so everything from the client flag onward sits one index lower
    ''' than in the IPTVPORTAL handler. The IP filter fields follow the credentials at indexes 8 and
    ''' 9.
    ''' </summary>
    Friend Sub Service_SET_TV_MOOVI_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            Dim DA() As String
            Dim tmp() As String
            Dim TI As Settings.TrinitYBaseInfo
            With MyParams
                .UseMoovi = MyCommand(1)
                .Moovi_By_Client = MyCommand(2)
                .Moovi_NeedFIO = MyCommand(3)
                .Moovi_Logs = MyCommand(4)
                MyParams.Moovi_Base.Clear()
                ' The base list is at index 5 here and follows the IPTVPORTAL rules: "^" separates
                ' entries, and a numeric second part is required.
                DA = MyCommand(5).Split(CChar("^"))
                For Each itm As String In DA
                    tmp = itm.Split(CChar("~"))
                    If tmp.Length > 1 Then
                        If IsNumeric(tmp(1)) Then
                            TI = New Settings.TrinitYBaseInfo(tmp(0), tmp(1))
                            If Not IsNothing(TI) Then MyParams.Moovi_Base.Add(TI)
                        End If
                    End If
                Next
                .Moovi_Login = MyCommand(6)
                .Moovi_Password = MyCommand(7)
                .UseMooviIPFilter = MyCommand(8)
                .MooviAllowedIP.Clear()
                .MooviAllowedIP.AddRange(Split(MyCommand(9).Trim(CChar(";")), ";"))
                ' An empty field still splits into one empty string. Remove drops that occurrence,
                ' so the allowed list ends up empty rather than holding "".
                .MooviAllowedIP.Remove("")
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Plain one-to-one mapping of indexes 1 to 9; no field here is parsed beyond the assignment
    ''' itself.
    ''' </summary>
    Friend Sub Service_SET_TV_IPTVMEDIA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseIPTVmedia = MyCommand(1)
                .IPTVmedia_By_Client = MyCommand(2)
                .IPTVmedia_NeedFIO = MyCommand(3)
                .IPTVmedia_Logs = MyCommand(4)
                .IPTVmedia_Login = MyCommand(5)
                .IPTVmedia_Password = MyCommand(6)
                .IPTVmedia_API_URL = MyCommand(7)
                .IPTVmedia_SyncUserPass = MyCommand(8)
                .IPTVmedia_DevsPerAcc = MyCommand(9)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same "^"/"~" base list format as Tvime at index 6, without a numeric check. Five
    ''' credential and partner fields follow at indexes 7 to 11.
    ''' </summary>
    Friend Sub Service_SET_TV_WINK_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            Dim DA() As String
            Dim tmp() As String
            Dim TI As Settings.TrinitYBaseInfo
            With MyParams
                .UseWink = MyCommand(1)
                .Wink_URL = MyCommand(2)
                .Wink_By_Client = MyCommand(3)
                .Wink_NeedFIO = MyCommand(4)
                .Wink_Logs = MyCommand(5)
                MyParams.Wink_Base.Clear()
                ' Any second part, numeric or not, goes to the constructor here. Anything it
                ' throws ends the handler before the user and token fields are set.
                DA = MyCommand(6).Split(CChar("^"))
                For Each itm As String In DA
                    tmp = itm.Split(CChar("~"))
                    If tmp.Length > 1 Then
                        TI = New Settings.TrinitYBaseInfo(tmp(0), tmp(1))
                        If Not IsNothing(TI) Then MyParams.Wink_Base.Add(TI)
                    End If
                Next
                .Wink_User = MyCommand(7)
                .Wink_Pass = MyCommand(8)
                .Wink_PartnerRegionId = MyCommand(9)
                .Wink_PartnerID = MyCommand(10)
                .Wink_Token = MyCommand(11)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the Wink layout up to the base list, with the secret code as the only field after it
    ''' at index 7.
    ''' </summary>
    Friend Sub Service_SET_TV_MICROIMPULS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            Dim DA() As String
            Dim tmp() As String
            Dim TI As Settings.TrinitYBaseInfo
            With MyParams
                .UseMicroimpuls = MyCommand(1)
                .Microimpuls_URL = MyCommand(2)
                .Microimpuls_By_Client = MyCommand(3)
                .Microimpuls_NeedFIO = MyCommand(4)
                .Microimpuls_Logs = MyCommand(5)
                MyParams.Microimpuls_Base.Clear()
                DA = MyCommand(6).Split(CChar("^"))
                For Each itm As String In DA
                    tmp = itm.Split(CChar("~"))
                    If tmp.Length > 1 Then
                        TI = New Settings.TrinitYBaseInfo(tmp(0), tmp(1))
                        If Not IsNothing(TI) Then MyParams.Microimpuls_Base.Add(TI)
                    End If
                Next
                .Microimpuls_SecretCode = MyCommand(7)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Plain mapping of seven fields, with the key pair at indexes 2 and 3 ahead of the client
    ''' flags.
    ''' </summary>
    Friend Sub Service_SET_TV_OMEGA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseOmegaTV = MyCommand(1)
                .OmegaTV_PrivateKey = MyCommand(2)
                .OmegaTV_PublicKey = MyCommand(3)
                .OmegaTV_By_Client = MyCommand(4)
                .OmegaTVNeedFIO = MyCommand(5)
                .Omega_Logs = MyCommand(6)
                .OmegaTV_API_URL = MyCommand(7)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other TV handlers, the enable flag sits at index 6 rather than 1, so senders must
    ''' keep this specific order.
    ''' </summary>
    Friend Sub Service_SET_TV_SMOTRESHKA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .SmotreshkaURL = MyCommand(1)
                .SmotreshkaPreffix = MyCommand(2)
                .Smotreshka_By_Client = MyCommand(3)
                .SmotreshkaNeedFIO = MyCommand(4)
                .SmotreshkaLoginOption = MyCommand(5)
                .UseSmotreshka = MyCommand(6)
                .SmotreshkaRootServices = MyCommand(7)
                .SmotreshkaRegion = MyCommand(8)
                .Smotreshka_Logs = MyCommand(9)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' The payment handlers share one pattern: an enable flag, a commission parsed as Single, an
    ''' IP-filter flag, and a ";" list of allowed IPs.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_KASSERVICE_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseKASService = MyCommand(1)
                ' The separator swap lets a value written with the other decimal mark parse under
                ' CSng, which uses the current culture. Text that still isn't a number throws, is
                ' logged, and leaves the filter fields at their previous values.
                .OnlinePayComm_KASService = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseKASServiceIPFilter = MyCommand(3)
                .KASServiceAllowedIP.Clear()
                .KASServiceAllowedIP.AddRange(Split(MyCommand(4).Trim(CChar(";")), ";"))
                ' That single blank entry is the only case cleared here, so an empty field yields
                ' an empty list. A blank item between two addresses, as in "a;;b", remains in the
                ' list.
                If .KASServiceAllowedIP.Count = 1 Then
                    If .KASServiceAllowedIP(0).Trim.Length = 0 Then
                        .KASServiceAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Besides the common payment fields, index 2 holds the secret code and index 4 the service
    ''' value. This pushes the commission to index 3 and the IP fields to 5 and 6.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_NONSTOP_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseNonStop = MyCommand(1)
                .NonStop_SecretCode = MyCommand(2)
                .OnlinePayComm_NonStop = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .NonStop_Service = MyCommand(4)
                .UseNonStopIPFilter = MyCommand(5)
                .NonStopAllowedIP.Clear()
                .NonStopAllowedIP.AddRange(Split(MyCommand(6).Trim(CChar(";")), ";"))
                If .NonStopAllowedIP.Count = 1 Then
                    If .NonStopAllowedIP(0).Trim.Length = 0 Then
                        .NonStopAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Two amounts are parsed here, the minimum payment at index 2 and the commission at index 3,
    ''' both through the same separator swap.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITYPAYSU_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseCitypaySU = MyCommand(1)
                .CitypaySU_MinPlat = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OnlinePayComm_CitypaySU = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseCityPaySUIPFilter = MyCommand(4)
                .CitypaySUAllowedIP.Clear()
                .CitypaySUAllowedIP.AddRange(Split(MyCommand(5).Trim(CChar(";")), ";"))
                If .CitypaySUAllowedIP.Count = 1 Then
                    If .CitypaySUAllowedIP(0).Trim.Length = 0 Then
                        .CitypaySUAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Minimal payment layout: flag, commission, IP-filter flag and IP list at indexes 1 to 4.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_TELCELL_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseTelCell = MyCommand(1)
                .OnlinePayComm_TelCell = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseTelCellIPFilter = MyCommand(3)
                .TelCellAllowedIP.Clear()
                .TelCellAllowedIP.AddRange(Split(MyCommand(4).Trim(CChar(";")), ";"))
                If .TelCellAllowedIP.Count = 1 Then
                    If .TelCellAllowedIP(0).Trim.Length = 0 Then
                        .TelCellAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' The login and password at indexes 6 and 7 are assigned only after the IP list. A bad
    ''' commission at index 3 therefore also leaves the credentials at their old values.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_UZPAYNET_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseUZpaynet = MyCommand(1)
                .UZpaynetServiceID = MyCommand(2)
                .OnlinePayComm_UZpaynet = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseUZpaynetIPFilter = MyCommand(4)
                .UZpaynetAllowedIP.Clear()
                .UZpaynetAllowedIP.AddRange(Split(MyCommand(5).Trim(CChar(";")), ";"))
                If .UZpaynetAllowedIP.Count = 1 Then
                    If .UZpaynetAllowedIP(0).Trim.Length = 0 Then
                        .UZpaynetAllowedIP.Clear()
                    End If
                End If
                .UZpaynetLogin = MyCommand(6)
                .UZpaynetPassword = MyCommand(7)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same index layout as the NonStop handler: secret code at 2, commission at 3, service at 4,
    ''' and IP fields at 5 and 6.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITYPAY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseCitypay = MyCommand(1)
                .Citypay_SecretCode = MyCommand(2)
                .OnlinePayComm_Citypay = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .Citypay_Service = MyCommand(4)
                .UseCityPayIPFilter = MyCommand(5)
                .CitypayAllowedIP.Clear()
                .CitypayAllowedIP.AddRange(Split(MyCommand(6).Trim(CChar(";")), ";"))
                If .CitypayAllowedIP.Count = 1 Then
                    If .CitypayAllowedIP(0).Trim.Length = 0 Then
                        .CitypayAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Minimal payment layout, identical to the TelCell handler.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_LUGAPAY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseLugaPay = MyCommand(1)
                .OnlinePayComm_LugaPay = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseLugaPayIPFilter = MyCommand(3)
                .LugaPayAllowedIP.Clear()
                .LugaPayAllowedIP.AddRange(Split(MyCommand(4).Trim(CChar(";")), ";"))
                If .LugaPayAllowedIP.Count = 1 Then
                    If .LugaPayAllowedIP(0).Trim.Length = 0 Then
                        .LugaPayAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Minimal payment layout, identical to the TelCell and LugaPay handlers.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITY24_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseCity24 = MyCommand(1)
                .OnlinePayComm_City24 = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseCity24IPFilter = MyCommand(3)
                .City24AllowedIP.Clear()
                .City24AllowedIP.AddRange(Split(MyCommand(4).Trim(CChar(";")), ";"))
                If .City24AllowedIP.Count = 1 Then
                    If .City24AllowedIP(0).Trim.Length = 0 Then
                        .City24AllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' The IP fields come first here, at indexes 2 and 3. Three amounts follow at 4 to 6, a ";"
    ''' list of linked numbers at 7, and title, merchant, receipt and provider commission settings
    ''' at 8 to 12.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_MODULBANK_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseModulbank = MyCommand(1)
                .UseModulbankIPFilter = MyCommand(2)
                .Modulbank_AllowedIP.Clear()
                .Modulbank_AllowedIP.AddRange(Split(MyCommand(3).Trim(CChar(";")), ";"))
                If .Modulbank_AllowedIP.Count = 1 Then
                    If .Modulbank_AllowedIP(0).Trim.Length = 0 Then
                        .Modulbank_AllowedIP.Clear()
                    End If
                End If
                ' Two commission values and a minimum payment are each parsed as Single. The first
                ' unparsable one stops the handler, leaving the linked list and later settings
                ' unchanged.
                .OnlinePayComm_Modulbank = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OnlinePayComm_Modulbank2 = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .Modulbank_MinPlat = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .Modulbank_LinkedGUIDs.Clear()
                ' Non-numeric items are dropped rather than causing a failure: "12;x;34" gives 12
                ' and 34, and an empty field gives an empty list.
                For Each itm As String In MyCommand(7).Split(CChar(";"))
                    If IsNumeric(itm) Then
                        .Modulbank_LinkedGUIDs.Add(CLng(itm))
                    End If
                Next

                .UseModulbankStdTitle = MyCommand(8)
                .ModulbankTitle = MyCommand(9)
                .ModulbankMerchant = MyCommand(10)
                .ModulbankUseReceipts = MyCommand(11)

                .Modulbank_ProviderComission = MyCommand(12)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Minimal payment layout, with a token added at index 5 after the IP list.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_MOBIDRAM_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseMobiDRAM = MyCommand(1)
                .OnlinePayComm_MobiDRAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseMobiDramIPFilter = MyCommand(3)
                .MobiDramAllowedIP.Clear()
                .MobiDramAllowedIP.AddRange(Split(MyCommand(4).Trim(CChar(";")), ";"))
                If .MobiDramAllowedIP.Count = 1 Then
                    If .MobiDramAllowedIP(0).Trim.Length = 0 Then
                        .MobiDramAllowedIP.Clear()
                    End If
                End If
                .MobiDRAM_Token = MyCommand(5)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
End Module
