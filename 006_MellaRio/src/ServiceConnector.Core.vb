' Applies server configuration commands for online payment providers. Each handler receives a
' command already split into string fields and copies them, by fixed position, into the matching
' settings on the shared Core.MyParams object. Field 0 is never read, so each handler's data
' starts at index 1. Every handler sets an on/off flag, a commission with its decimal separator
' normalized, an IP filter flag and an allowed IP list, then adds provider fields such as a
' minimum amount, linked numeric IDs and a title. Positions differ per provider, so the sender
' must build each command in the exact order its handler reads.
Partial Module ServiceConnector_Core

#Region "Online Команды настроек сервера"
    ''' <summary>
    ''' Reads fields 1 to 8, with linked IDs at index 5 and the minimum amount last at index 8. Most
    ''' other handlers put the minimum at 5. A command with fewer than nine fields throws
    ''' IndexOutOfRangeException at the first missing index, and the settings assigned before it
    ''' stay changed.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_SELFWORK_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseSelfWork = MyCommand(1)
                ' The commission arrives as text and is stored after the replacement without
                ' further checks. Swapping Core.BadDecimalSeparator for Core.GoodDecimalSeparator
                ' lets a value written with the other separator parse later under the local one.
                .OnlinePayComm_SelfWork = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseSelfWorkIPFilter = MyCommand(3)
                ' The list is cleared first so that it holds only this command's addresses.
                ' Without this, addresses from an earlier command would stay in the list.
                .SelfWorkAllowedIP.Clear()
                .SelfWorkAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                ' Remove is called once, so it targets a single empty entry. This turns an empty
                ' field into an empty list. A run such as "a;;;b" yields two empty entries, and
                ' only one of them is removed here.
                .SelfWorkAllowedIP.Remove("")
                ' The linked ID list is also rebuilt from scratch. An empty or entirely
                ' non-numeric field leaves it empty.
                .SelfWork_LinkedGUIDs.Clear()
                ' Entries are split on ';' and only those passing IsNumeric are kept. Blanks and
                ' stray text are skipped silently rather than failing the whole command.
                For Each vp As String In MyCommand(5).Split(";")
                    If IsNumeric(vp) Then
                        ' CLng rounds a non-integer number to the nearest whole value, with ties
                        ' going to even: "7.5" becomes 8 and "6.5" becomes 6. A number beyond the
                        ' Long range throws OverflowException, which ends the handler and leaves
                        ' the remaining fields unchanged.
                        .SelfWork_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                ' Index 6 is the flag for using the standard title and index 7 is the custom title
                ' text; both are stored as received.
                .UseSelfWorkStdTitle = MyCommand(6)
                .SelfWorkTitle = MyCommand(7)
                ' The minimum amount is the last field here, at index 8, and gets the same
                ' separator normalization as the commission.
                .SelfWork_MinPlat = MyCommand(8).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ' Only the exception is passed to ErrorToLog here, while the later handlers in this
            ' region also pass True as its third argument.
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same nine-field layout as the SelfWork handler: linked IDs at 5, title settings at
    ''' 6 and 7, and the minimum at 8.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_OZON_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseOzon = MyCommand(1)
                .OnlinePayComm_Ozon = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseOzonIPFilter = MyCommand(3)
                .OzonAllowedIP.Clear()
                .OzonAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .OzonAllowedIP.Remove("")
                .Ozon_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(5).Split(";")
                    If IsNumeric(vp) Then
                        .Ozon_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseOzonStdTitle = MyCommand(6)
                .OzonTitle = MyCommand(7)
                .Ozon_MinPlat = MyCommand(8).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' iPay puts the minimum at index 5, which moves linked IDs to 6 and title settings to 7 and 8.
    ''' Index 9 carries a second commission, so the command needs ten fields.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_IPAYUA_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseiPay = MyCommand(1)
                .OnlinePayComm_iPay = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseiPayIPFilter = MyCommand(3)
                .iPayAllowedIP.Clear()
                .iPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .iPayAllowedIP.Remove("")
                .iPay_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .iPay_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .iPay_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseiPayStdTitle = MyCommand(7)
                .iPayTitle = MyCommand(8)
                ' This second commission is normalized like the first. It is read last, so a
                ' nine-field command fails only here, after every other iPay setting has been
                ' applied.
                .OnlinePayComm_iPay2 = MyCommand(9).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' Click uses the same ten-field layout as iPay, with a second commission at index 9.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CLICK_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseClick = MyCommand(1)
                .OnlinePayComm_Click = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseClickIPFilter = MyCommand(3)
                .ClickAllowedIP.Clear()
                .ClickAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .ClickAllowedIP.Remove("")
                .Click_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .Click_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .Click_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseClickStdTitle = MyCommand(7)
                .ClickTitle = MyCommand(8)
                .OnlinePayComm_Click2 = MyCommand(9).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' PayMe uses the same ten-field layout as iPay, with a second commission at index 9.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYME_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UsePayMe = MyCommand(1)
                .OnlinePayComm_PayMe = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UsePayMeIPFilter = MyCommand(3)
                .PayMeAllowedIP.Clear()
                .PayMeAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .PayMeAllowedIP.Remove("")
                .PayMe_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .PayMe_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .PayMe_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UsePayMeStdTitle = MyCommand(7)
                .PayMeTitle = MyCommand(8)
                .OnlinePayComm_PayMe2 = MyCommand(9).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' Sberbank has the longest command, thirteen fields. Credentials at 5 and 6 shift the minimum
    ''' to 7, the test-mode flag to 8 and linked IDs to 9. Title settings follow at 10 and 11, and a
    ''' second commission at 12.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_SBERBANK_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseSberbank = MyCommand(1)
                .OnlinePayComm_Sberbank = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseSberbankIPFilter = MyCommand(3)
                .SberbankAllowedIP.Clear()
                .SberbankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .SberbankAllowedIP.Remove("")
                ' The credentials are stored exactly as received, with no trimming or separator
                ' replacement.
                .SberbankUsername = MyCommand(5)
                .SberbankPassword = MyCommand(6)
                .Sberbank_MinPlat = MyCommand(7).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                ' The test-mode flag is taken from index 8 between the minimum and the linked IDs.
                ' A sender using the iPay order would put the wrong value here.
                .Sberbank_IsTest = MyCommand(8)
                .Sberbank_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(9).Split(";")
                    If IsNumeric(vp) Then
                        .Sberbank_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseSberbankStdTitle = MyCommand(10)
                .SberbankTitle = MyCommand(11)
                ' The second commission is read last, so a shorter command still applies all
                ' preceding Sberbank settings before failing.
                .OnlinePayComm_Sberbank2 = MyCommand(12).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' PSB uses nine fields: the iPay order without the trailing second commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PSB_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UsePSB = MyCommand(1)
                .OnlinePayComm_PSB = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UsePSBIPFilter = MyCommand(3)
                .PSBAllowedIP.Clear()
                .PSBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .PSBAllowedIP.Remove("")
                .PSB_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .PSB_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .PSB_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UsePSBStdTitle = MyCommand(7)
                .PSBTitle = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' Alphabank uses the same nine-field layout as PSB.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_ALPHABANK_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseAlphabank = MyCommand(1)
                .OnlinePayComm_Alphabank = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseAlphabankIPFilter = MyCommand(3)
                .AlphabankAllowedIP.Clear()
                .AlphabankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .AlphabankAllowedIP.Remove("")
                .Alphabank_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .Alphabank_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .Alphabank_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseAlphabankStdTitle = MyCommand(7)
                .AlphabankTitle = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' CryptoCloud uses the same nine-field layout as PSB. Its IP list property carries an
    ''' underscore in its name, unlike most others.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CRYPTOCLOUD_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseCryptoCloud = MyCommand(1)
                .OnlinePayComm_CryptoCloud = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseCryptoCloudIPFilter = MyCommand(3)
                .CryptoCloud_AllowedIP.Clear()
                .CryptoCloud_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .CryptoCloud_AllowedIP.Remove("")
                .CryptoCloud_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .CryptoCloud_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .CryptoCloud_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseCryptoCloudStdTitle = MyCommand(7)
                .CryptoCloudTitle = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' PayAnyway uses the same nine-field layout as PSB.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYANYWAY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UsePayAnyway = MyCommand(1)
                .OnlinePayComm_PayAnyway = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UsePayAnywayIPFilter = MyCommand(3)
                .PayAnyway_AllowedIP.Clear()
                .PayAnyway_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .PayAnyway_AllowedIP.Remove("")
                .PayAnyway_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .PayAnyway_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .PayAnyway_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UsePayAnywayStdTitle = MyCommand(7)
                .PayAnywayTitle = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' PayKeeper uses the same nine-field layout as PSB.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYKEEPER_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UsePayKeeper = MyCommand(1)
                .OnlinePayComm_PayKeeper = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UsePayKeeperIPFilter = MyCommand(3)
                .PayKeeper_AllowedIP.Clear()
                .PayKeeper_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .PayKeeper_AllowedIP.Remove("")
                .PayKeeper_MinPlat = MyCommand(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .PayKeeper_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(6).Split(";")
                    If IsNumeric(vp) Then
                        .PayKeeper_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UsePayKeeperStdTitle = MyCommand(7)
                .PayKeeperTitle = MyCommand(8)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' GlobalMoney has no linked IDs or title fields. Index 5 is a service identifier stored as
    ''' text, followed by the minimum and maximum amounts at 6 and 7, for eight fields in total.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseGlobalMoney = MyCommand(1)
                .OnlinePayComm_GlobalMoney = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseGlobalMoneyIPFilter = MyCommand(3)
                .GlobalMoneyAllowedIP.Clear()
                .GlobalMoneyAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .GlobalMoneyAllowedIP.Remove("")
                .GlobalMoneyServiceID = MyCommand(5)
                .GlobalMoney_MinPlat = MyCommand(6).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                ' Both limits are normalized and stored as given; nothing here compares the
                ' maximum with the minimum.
                .GlobalMoney_MaxPlat = MyCommand(7).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' Prodamus follows the SelfWork order for indexes 1 to 7, with linked IDs at 5. Index 8,
    ''' however, is a second commission rather than a minimum amount.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PRODAMUS_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UseProdamus = MyCommand(1)
                .OnlinePayComm_Prodamus = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UseProdamusIPFilter = MyCommand(3)
                .ProdamusAllowedIP.Clear()
                .ProdamusAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .ProdamusAllowedIP.Remove("")
                .Prodamus_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(5).Split(";")
                    If IsNumeric(vp) Then
                        .Prodamus_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UseProdamusStdTitle = MyCommand(6)
                .ProdamusTitle = MyCommand(7)
                .OnlinePayComm_Prodamus2 = MyCommand(8).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' PayHUB follows the SelfWork order through index 7, then reads a second commission at 8 and
    ''' the minimum at 9, for ten fields in total.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYHUB_PARAMS(ByVal SBG As ServiceConnector, ByVal MyCommand As String())
        Try
            With Core.MyParams
                .UsePayHUB = MyCommand(1)
                .OnlinePayComm_PayHUB = MyCommand(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                .UsePayHUBIPFilter = MyCommand(3)
                .PayHUBAllowedIP.Clear()
                .PayHUBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                .PayHUBAllowedIP.Remove("")
                .PayHUB_LinkedGUIDs.Clear()
                For Each vp As String In MyCommand(5).Split(";")
                    If IsNumeric(vp) Then
                        .PayHUB_LinkedGUIDs.Add(CLng(vp))
                    End If
                Next
                .UsePayHUBStdTitle = MyCommand(6)
                .PayHUBTitle = MyCommand(7)
                .OnlinePayComm_PayHUB2 = MyCommand(8).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                ' The minimum is the final field, so a nine-field command applies everything else
                ' and then throws here.
                .PayHUBMinPlat = MyCommand(9).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            End With
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
#End Region

End Module
