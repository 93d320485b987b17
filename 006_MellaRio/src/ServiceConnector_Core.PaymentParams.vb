' Applies online-payment provider settings, received as positional text commands, to the shared
' MyParams object, with one handler per provider. Each handler reads fields from MyCommand
' starting at index 1, converts them with CBool, CSng, CInt or CLng, and overwrites the matching
' MyParams members in the order shown. Allowed-IP lists and linked-ID lists are cleared and
' rebuilt from semicolon-separated text, so each call replaces the earlier values rather than
' adding to them. A conversion or indexing error jumps to the handler's Catch block and goes to
' ErrorToLog; members assigned before the failing field keep their new values, and the rest keep
' their old ones.
Imports MellaRio.Core

Partial Module ServiceConnector_Core

    '-------------------------------------------------- СБЕРБАНК -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_SISTEMA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            ' Layout read here: 1 enable flag, 2 commission, 3 IP-filter flag, 4 allowed IPs.
            ' MyCommand must have at least five elements, or reading index 4 throws and the IP
            ' list is left as it was.
            With MyParams
                .UseSistema = CBool(MyCommand(1))
                ' CSng parses with the current culture, so the incoming separator is swapped
                ' first. If BadDecimalSeparator were "." and GoodDecimalSeparator ",", then "2.5"
                ' would become "2,5" before parsing. Text that still cannot be parsed throws, and
                ' the following fields are skipped.
                .OnlinePayComm_Sistema = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseSistemaIPFilter = CBool(MyCommand(3))
                ' Clearing first makes the list hold only the addresses from this command. If
                ' Split or Trim throws, the list stays empty, because the Clear has already run.
                .SistemaAllowedIP.Clear()
                .SistemaAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                ' VB Split on an empty string returns one empty element, so "" or ";" would
                ' otherwise leave a single blank address. This check clears that case, including a
                ' whitespace-only entry such as " ", so an empty list means no addresses were
                ' given.
                If .SistemaAllowedIP.Count = 1 Then
                    If .SistemaAllowedIP(0).Trim.Length = 0 Then
                        .SistemaAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ' Every handler ends the same way: any exception from indexing or conversion is logged
            ' here and not rethrown, so the caller gets no sign that the update was partial.
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- Easypay AM -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_EASYPAY_AM_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseEasypayAM = CBool(MyCommand(1))
                ' Same separator normalisation as in the other handlers. Parsing happens before
                ' the IP list is touched, so a bad commission leaves that list unchanged.
                .OnlinePayComm_EasypayAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseEasyPayAMIPFilter = CBool(MyCommand(3))
                .EasyPayAMAllowedIP.Clear()
                .EasyPayAMAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                ' Same single-blank-entry cleanup as in the other handlers, applied to this
                ' provider's list.
                If .EasyPayAMAllowedIP.Count = 1 Then
                    If .EasyPayAMAllowedIP(0).Trim.Length = 0 Then
                        .EasyPayAMAllowedIP.Clear()
                    End If
                End If
                ' Fields 5 and 6 are stored as raw text with no trimming or validation. A command
                ' with only five fields throws here, after the IP list has already been replaced.
                .EasyPayAM_Token = MyCommand(5)
                .EasyPayAM_Language = MyCommand(6)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- Easypay STREST -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_EASYPAY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseEasypaySU = CBool(MyCommand(1))
                .OnlinePayComm_EasypaySU = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseEasyPayIPFilter = CBool(MyCommand(3))
                .EasyPayAllowedIP.Clear()
                ' Fields 1–4 use the same layout as the other simple handlers. This one then reads
                ' seven more fields, so it needs twelve elements in all.
                .EasyPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                If .EasyPayAllowedIP.Count = 1 Then
                    If .EasyPayAllowedIP(0).Trim.Length = 0 Then
                        .EasyPayAllowedIP.Clear()
                    End If
                End If
                .EasyPayServiceID = MyCommand(5)
                ' Minimum and maximum payments are parsed the same way as the commission. Each is
                ' stored independently, so a failure in field 7 leaves the new minimum in place.
                .EasyPay_MinPlat = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .EasyPay_MaxPlat = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' Fields 8 and 10 must be text that CBool accepts, for example "True", "False" or
                ' a number, where 0 is False. Fields 9 and 11 are copied as text.
                .EasyPayInWEB = CBool(MyCommand(8))
                .EasyPayShopID = MyCommand(9)
                .UseEasyPayStdTitle = CBool(MyCommand(10))
                .EasyPayTitle = MyCommand(11)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- Haypost -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_HAYPOST_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseHayPost = CBool(MyCommand(1))
                ' The layout differs from the other providers: the token sits at field 2 and the
                ' commission at field 3, so the allowed-IP text is at field 5, not 4.
                .HayPostToken = MyCommand(2)
                .OnlinePayComm_HayPost = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseHayPostIPFilter = CBool(MyCommand(4))
                .HayPostAllowedIP.Clear()
                .HayPostAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))
                If .HayPostAllowedIP.Count = 1 Then
                    If .HayPostAllowedIP(0).Trim.Length = 0 Then
                        .HayPostAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- TINKOFF -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_TINKOFF_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseTinkoff = CBool(MyCommand(1))
                ' Password and terminal ID are copied verbatim from fields 2 and 3, which pushes
                ' the commission to field 4 and the IP text to field 6.
                .TinkoffPassword = MyCommand(2)
                .TinkoffTerminalID = MyCommand(3)
                .OnlinePayComm_Tinkoff = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseTinkoffIPFilter = CBool(MyCommand(5))
                .TinkoffAllowedIP.Clear()
                .TinkoffAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                ' The minimum payment is parsed between building the IP list and the blank-entry
                ' check. If it fails, the list may keep a single blank entry, because the cleanup
                ' below never runs.
                .TinkoffMinPlat = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                If .TinkoffAllowedIP.Count = 1 Then
                    If .TinkoffAllowedIP(0).Trim.Length = 0 Then
                        .TinkoffAllowedIP.Clear()
                    End If
                End If
                .Tinkoff_LinkedGUIDs.Clear()
                ' Linked IDs are rebuilt from field 8, and entries that IsNumeric rejects are
                ' silently dropped. For example, "12;abc;;7" yields 12 and 7. IsNumeric also
                ' accepts decimals, which CLng rounds to even: "2.5" becomes 2. A numeric value
                ' too large for a Long throws and skips fields 9–11.
                For Each ss As String In MyCommand(8).Split(";")
                    If IsNumeric(ss) Then .Tinkoff_LinkedGUIDs.Add(CLng(ss))
                Next
                .UseTinkoffStdTitle = CBool(MyCommand(9))
                .TinkoffTitle = MyCommand(10)
                ' A second commission value is read from the last field, 11, so this handler needs
                ' twelve elements.
                .OnlinePayComm_Tinkoff2 = CSng(MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- Краспласт -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_KRASPLAT_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseKrasplat = CBool(MyCommand(1))
                ' Both secret words are stored exactly as received, with no trimming. The layout
                ' then continues with the commission at 4, the filter flag at 5 and the IPs at 6.
                .KrasplatSecretWord = MyCommand(2)
                .KrasplatSecretWord2 = MyCommand(3)
                .OnlinePayComm_Krasplat = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseKrasplatIPFilter = CBool(MyCommand(5))
                .KrasplatAllowedIP.Clear()
                .KrasplatAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                If .KrasplatAllowedIP.Count = 1 Then
                    If .KrasplatAllowedIP(0).Trim.Length = 0 Then
                        .KrasplatAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- Город74 -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_GOROD74_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseGorod74 = CBool(MyCommand(1))
                .Gorod74Login = MyCommand(2)
                .Gorod74Password = MyCommand(3)
                .OnlinePayComm_Gorod74 = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseGorod74IPFilter = CBool(MyCommand(5))
                .Gorod74_AllowedIP.Clear()
                ' Same rebuild and blank-entry cleanup as in the other handlers, with the IP text
                ' taken from field 6.
                .Gorod74_AllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                If .Gorod74_AllowedIP.Count = 1 Then
                    If .Gorod74_AllowedIP(0).Trim.Length = 0 Then
                        .Gorod74_AllowedIP.Clear()
                    End If
                End If
                .Gorod74_LinkedGUIDs.Clear()
                ' Field 7 is filtered the same way as the other linked-ID lists. Non-numeric
                ' pieces, including empty ones from ";;", are skipped.
                For Each ss As String In MyCommand(7).Split(";")
                    If IsNumeric(ss) Then .Gorod74_LinkedGUIDs.Add(CLng(ss))
                Next
                .UseGorod74StdTitle = CBool(MyCommand(8))
                .Gorod74Title = MyCommand(9)
                ' The minimum payment and the service ID come after the title fields here, at
                ' positions 10 and 11.
                .Gorod74MinPlat = CSng(MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .Gorod74ServiceID = MyCommand(11)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- Компей -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_COMEPAY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseComepay = CBool(MyCommand(1))
                .ComepaySecretWord = MyCommand(2)
                ' The commission is at field 3, after the secret word at 2. The member name is
                ' used as it stands.
                .OnlinePayComm_Compay = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseComepayIPFilter = CBool(MyCommand(4))
                .ComepayAllowedIP.Clear()
                .ComepayAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))
                If .ComepayAllowedIP.Count = 1 Then
                    If .ComepayAllowedIP(0).Trim.Length = 0 Then
                        .ComepayAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-----------------------------------------------------Донат стрим ------------------------------------------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_DONATE_STREAM_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseDonateStream = CBool(MyCommand(1))
                .OnlinePayComm_DonateStream = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseDonateStreamIPFilter = CBool(MyCommand(3))
                .DonateStreamAllowedIP.Clear()
                .DonateStreamAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                ' List.Remove deletes only the first element that equals "" exactly. "" yields an
                ' empty list, but "a;;b" still keeps one of any further empty entries, and a
                ' whitespace-only entry like " " is kept, unlike the Trim-based check used
                ' elsewhere.
                .DonateStreamAllowedIP.Remove("")
                ' Field 5 is stored as text, so this handler needs six elements.
                .DonateStreamCode = MyCommand(5)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '------------------------------------------------------ ONPAY --------------------------------------------------------------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_ONPAY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseOnpay = CBool(MyCommand(1))
                .Onpay_Login = MyCommand(2)
                .Onpay_SecretCode = MyCommand(3)
                ' Fields 2–5 (login, secret code, verify address, e-mail) are copied as text with
                ' no validation.
                .Onpay_VerifyAddress = MyCommand(4)
                .Onpay_Email = MyCommand(5)
                .OnlinePayComm_Onpay = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' Two separate commission values come from fields 6 and 7. Both go through the
                ' same separator swap before CSng.
                .OnlinePayComm_Onpay2 = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' The provider-commission flag and the minimum payment come before the IP settings
                ' in this layout, which moves the IP text to field 11.
                .Onpay_ProviderComission = CBool(MyCommand(8))
                .Onpay_MinPlat = CSng(MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseOnpayIPFilter = CBool(MyCommand(10))
                .OnpayAllowedIP.Clear()
                .OnpayAllowedIP.AddRange(Split(MyCommand(11).Trim(";"), ";"))
                If .OnpayAllowedIP.Count = 1 Then
                    If .OnpayAllowedIP(0).Trim.Length = 0 Then
                        .OnpayAllowedIP.Clear()
                    End If
                End If
                .Onpay_LinkedGUIDs.Clear()
                ' The linked-ID list comes from field 12 with the same IsNumeric/CLng filtering.
                ' The title flag and title follow at 13 and 14, so fifteen elements are required.
                For Each ss As String In MyCommand(12).Split(";")
                    If IsNumeric(ss) Then .Onpay_LinkedGUIDs.Add(CLng(ss))
                Next
                .UseOnpayStdTitle = CBool(MyCommand(13))
                .OnpayTitle = MyCommand(14)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- 2CLICK -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_CLICK2_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseClick2 = CBool(MyCommand(1))
                .OnlinePayComm_2Click = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseClick2IPFilter = CBool(MyCommand(3))
                ' CInt rounds non-integer text with banker's rounding, so "2.5" gives 2. Text that
                ' is not numeric throws before the IP list is rebuilt.
                .Click2IdentOptions = CInt(MyCommand(4))
                .Click2AllowedIP.Clear()
                .Click2AllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))
                If .Click2AllowedIP.Count = 1 Then
                    If .Click2AllowedIP(0).Trim.Length = 0 Then
                        .Click2AllowedIP.Clear()
                    End If
                End If
                ' The company ID is read from field 6 and the service ID from field 7, in that
                ' order, even though they are assigned in the reverse order here.
                .Click2ServiceID = MyCommand(7)
                .Click2CompanyID = MyCommand(6)
                .Click2ServiceName = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------------- ПРИВАТ 24 ----------------------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_PRIVAT24_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UsePrivat24 = CBool(MyCommand(1))
                .OnlinePayComm_Privat24 = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UsePrivat24IPFilter = CBool(MyCommand(3))
                ' The ident-options value is read with CInt at field 4, in the same position as in
                ' the preceding handler.
                .PrivatIdentOptions = CInt(MyCommand(4))
                .Privat24AllowedIP.Clear()
                .Privat24AllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))
                If .Privat24AllowedIP.Count = 1 Then
                    If .Privat24AllowedIP(0).Trim.Length = 0 Then
                        .Privat24AllowedIP.Clear()
                    End If
                End If
                ' As in the preceding handler, the service ID comes from field 7 and the company
                ' ID from field 6. The service name is at 8.
                .Privat24ServiceID = MyCommand(7)
                .Privat24CompanyID = MyCommand(6)
                .Privat24ServiceName = MyCommand(8)
                ' Fields 9–13 extend the layout with a web flag, a token, a title flag, a title
                ' and a minimum payment. Fourteen elements are needed, or the minimum payment
                ' keeps its old value.
                .Privat24InWEB = CBool(MyCommand(9))
                .Privat24_Token = MyCommand(10)
                .UsePrivat24StdTitle = CBool(MyCommand(11))
                .Privat24Title = MyCommand(12)
                .Privat24_MinPlat = CSng(MyCommand(13).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    '-------------------------------------------------- Kaspi -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_KASPI_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseKASPI = CBool(MyCommand(1))
                .OnlinePayComm_KASPI = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseKASPIIPFilter = CBool(MyCommand(3))
                .KASPIAllowedIP.Clear()
                ' This uses the plain layout: flag, commission, filter flag, IPs. The IP list is
                ' rebuilt with the usual blank-entry cleanup.
                .KASPIAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                If .KASPIAllowedIP.Count = 1 Then
                    If .KASPIAllowedIP(0).Trim.Length = 0 Then
                        .KASPIAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- РНКБ -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_RNKB_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseRNKB = CBool(MyCommand(1))
                .OnlinePayComm_RNKB = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseRNKBIPFilter = CBool(MyCommand(3))
                .RNKBAllowedIP.Clear()
                ' Same five-field layout and cleanup as the preceding handler, applied to this
                ' provider's members.
                .RNKBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                If .RNKBAllowedIP.Count = 1 Then
                    If .RNKBAllowedIP(0).Trim.Length = 0 Then
                        .RNKBAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- ОСМП СБЕРБАНК -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseOSMP_SBRF = CBool(MyCommand(1))
                .OnlinePayComm_OSMP_SBRF = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseOSMPIPFilter_SBRF = CBool(MyCommand(3))
                .OSMPAllowedIP_SBRF.Clear()
                .OSMPAllowedIP_SBRF.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                If .OSMPAllowedIP_SBRF.Count = 1 Then
                    If .OSMPAllowedIP_SBRF(0).Trim.Length = 0 Then
                        .OSMPAllowedIP_SBRF.Clear()
                    End If
                End If
                ' After the usual four fields, this handler reads a minimum payment and a QR flag,
                ' then seven text fields (fields 7–13) copied verbatim with no format checks.
                .OSMP_SBRF_MinPlat = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OSMP_SBRF_UseQR = CBool(MyCommand(6))
                .OSMP_SBRF_Company = MyCommand(7)
                .OSMP_SBRF_Bank = MyCommand(8)
                .OSMP_SBRF_LS = MyCommand(9)
                .OSMP_SBRF_KS = MyCommand(10)
                .OSMP_SBRF_KPP = MyCommand(11)
                .OSMP_SBRF_BIK = MyCommand(12)
                .OSMP_SBRF_INN = MyCommand(13)
                ' The title flag and title are at 14 and 15, before the linked IDs, unlike the
                ' other handlers that put the title last.
                .UseOSMP_SBRF_StdTitle = CBool(MyCommand(14))
                .OSMP_SBRF_Title = MyCommand(15)
                .OSMP_SBRF_LinkedGUIDs.Clear()
                ' The linked IDs come from field 16, the final field, so this handler needs
                ' seventeen elements. Parsing follows the same IsNumeric filter and CLng rounding
                ' as the other lists.
                For Each ss As String In MyCommand(16).Split(";")
                    If IsNumeric(ss) Then .OSMP_SBRF_LinkedGUIDs.Add(CLng(ss))
                Next
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    '-------------------------------------------------- ОСМП (две) -------------------------------------------------------

    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP2_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            With MyParams
                .UseOSMP = CBool(MyCommand(1))
                .OnlinePayComm_OSMP = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseOSMPIPFilter = CBool(MyCommand(3))
                .OSMPAllowedIP.Clear()
                ' This handler uses the base five-field layout and writes to the members without
                ' the _SBRF suffix, so it stays separate from the preceding handler's settings.
                .OSMPAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                If .OSMPAllowedIP.Count = 1 Then
                    If .OSMPAllowedIP(0).Trim.Length = 0 Then
                        .OSMPAllowedIP.Clear()
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

End Module
