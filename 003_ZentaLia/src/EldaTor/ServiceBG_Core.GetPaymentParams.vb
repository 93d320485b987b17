' Answers terminal requests for the stored online-payment provider settings, one handler per
' provider, each reading its fields from the shared MyParams object without changing it. Every
' handler follows the same path: it requires a non-Nothing cashier with Administration permission,
' packs that provider's fields in a fixed order with AddArgsToString, and sends the packed text as
' the only argument of a SET_ONLINE_PAYMENT_..._PARAMS message. It then sends WAITER with the
' request's MyCommand(1) and True. A thrown exception ends instead in WAITER_BAD with MyCommand(1)
' and False, followed by ErrorToLog.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Sends the TelCell layout of four fields: enable flag, OnlinePayComm_TelCell, IP-filter flag,
    ''' then the allowed-IP list.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_TELCELL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' When CIND is Nothing, or lacks Administration permission on the next line, the sub
            ' returns without sending anything. The caller then gets neither WAITER nor WAITER_BAD
            ' for that request.
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    ' The allowed addresses are joined with ";" into one field. The Nothing check
                    ' on the next line turns a Nothing result into an empty string, so the Trim
                    ' call in the packed array cannot throw on a Nothing reference.
                    Dim TelCell_AllowedIPString As String = .TelCellAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(TelCell_AllowedIPString) Then TelCell_AllowedIPString = ""
                    AddArgsToString(TempSB, New String() {CStr(.UseTelCell), CStr(.OnlinePayComm_TelCell), CStr(.UseTelCellIPFilter), TelCell_AllowedIPString.Trim(";"c)})
                End With
                ' The parameters message is sent before the acknowledgement, so WAITER always
                ' follows data that has already gone out.
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_TELCELL_PARAMS", New String() {TempSB.ToString})

                ' MyCommand(1) is echoed back so the acknowledgement can be matched to its
                ' request. MyCommand needs at least two elements; otherwise this index throws
                ' after the parameters were already sent.
                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            ' Reached for a failure in any earlier step, including a throw from the WAITER send,
            ' so WAITER_BAD can follow a parameters message that was already delivered. A
            ' MyCommand shorter than two elements throws again here from inside the Catch, and
            ' ErrorToLog is then not reached.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ' Logging comes after the failure reply, so it runs only if the WAITER_BAD send itself
            ' succeeds.
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_CITYPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim Citypay_AllowedIPString As String = .CitypayAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(Citypay_AllowedIPString) Then Citypay_AllowedIPString = ""
                    ' The Citypay layout has six fields: flag, Citypay_SecretCode, commission,
                    ' Citypay_Service, IP-filter flag, IP list. The two text settings are passed
                    ' without conversion.
                    AddArgsToString(TempSB, New String() {CStr(.UseCitypay), .Citypay_SecretCode, CStr(.OnlinePayComm_Citypay), .Citypay_Service, CStr(.UseCityPayIPFilter), Citypay_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CITYPAY_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_LUGAPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim LugaPay_AllowedIPString As String = .LugaPayAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(LugaPay_AllowedIPString) Then LugaPay_AllowedIPString = ""
                    ' LugaPay uses the same four-field layout as TelCell.
                    AddArgsToString(TempSB, New String() {CStr(.UseLugaPay), CStr(.OnlinePayComm_LugaPay), CStr(.UseLugaPayIPFilter), LugaPay_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_LUGAPAY_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ' LugaPay and City24 pass an empty string and True to ErrorToLog as extra arguments,
            ' while the other handlers pass only the exception.
            ErrorToLog(ex, "", True)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_CITY24_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim City24_AllowedIPString As String = .City24AllowedIP.ToArray.MyJoin(";")
                    If IsNothing(City24_AllowedIPString) Then City24_AllowedIPString = ""
                    ' City24 wraps its two flags in Int before CStr, so these fields carry the
                    ' text of the Int result. Handlers that apply CStr to the flag directly can
                    ' produce a different text for the same kind of setting, and each message's
                    ' form must be read as its handler writes it.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseCity24)), CStr(.OnlinePayComm_City24), CStr(Int(.UseCity24IPFilter)), City24_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CITY24_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex, "", True)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_MOBIDRAM_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim MobiDRAM_AllowedIPString As String = .MobiDramAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(MobiDRAM_AllowedIPString) Then MobiDRAM_AllowedIPString = ""
                    ' MobiDRAM appends MobiDRAM_Token as a fifth field after the IP list, so the
                    ' token's position depends on the list field that precedes it.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseMobiDRAM)), CStr(.OnlinePayComm_MobiDRAM), CStr(Int(.UseMobiDramIPFilter)), MobiDRAM_AllowedIPString.Trim(";"c), .MobiDRAM_Token})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_MOBIDRAM_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_SISTEMA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim Sistema_AllowedIPString As String = .SistemaAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(Sistema_AllowedIPString) Then Sistema_AllowedIPString = ""
                    ' Sistema sends the four-field layout with Int-converted flags, like City24.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseSistema)), CStr(.OnlinePayComm_Sistema), CStr(Int(.UseSistemaIPFilter)), Sistema_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_SISTEMA_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_EASYPAY_AM_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim EasyPayAM_AllowedIPString As String = .EasyPayAMAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(EasyPayAM_AllowedIPString) Then EasyPayAM_AllowedIPString = ""
                    ' EasyPay.AM adds EasyPayAM_Token and EasyPayAM_Language as fields five and
                    ' six, after the IP list.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseEasypayAM)), CStr(.OnlinePayComm_EasypayAM), CStr(Int(.UseEasyPayAMIPFilter)), EasyPayAM_AllowedIPString.Trim(";"c), .EasyPayAM_Token, .EasyPayAM_Language})
                End With
                ' The sent message name contains a dot ("EASYPAY.AM"), although the sub name uses
                ' an underscore. The dot is part of the command text that goes out.
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_EASYPAY.AM_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_EASYPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim EasyPay_AllowedIPString As String = .EasyPayAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(EasyPay_AllowedIPString) Then EasyPay_AllowedIPString = ""
                    ' EasyPay sends eleven fields. After the four common ones come service ID,
                    ' minimum and maximum amount, the web flag, shop ID, the standard-title flag
                    ' and the title. The three flags pass through Int, while the amounts use CStr
                    ' directly.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseEasypaySU)), CStr(.OnlinePayComm_EasypaySU), CStr(Int(.UseEasyPayIPFilter)), EasyPay_AllowedIPString.Trim(";"c), .EasyPayServiceID, CStr(.EasyPay_MinPlat), CStr(.EasyPay_MaxPlat), CStr(Int(.EasyPayInWEB)), .EasyPayShopID, CStr(Int(.UseEasyPayStdTitle)), .EasyPayTitle})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_EASYPAY_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_HAYPOST_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim HayPost_AllowedIPString As String = .HayPostAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(HayPost_AllowedIPString) Then HayPost_AllowedIPString = ""
                    ' HayPost places HayPostToken second, between the enable flag and the
                    ' commission. This differs from the providers that put their extra values
                    ' after the IP list.
                    AddArgsToString(TempSB, New String() {CStr(.UseHayPost), .HayPostToken, CStr(.OnlinePayComm_HayPost), CStr(.UseHayPostIPFilter), HayPost_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_HAYPOST_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_TINKOFF_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim Tinkoff_AllowedIPString As String = .TinkoffAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(Tinkoff_AllowedIPString) Then Tinkoff_AllowedIPString = ""
                    ' The linked IDs are built into one field by appending each Long followed by
                    ' ";". For example, IDs 5 and 12 give "5;12;", and TrimEnd in the packed array
                    ' cuts this to "5;12". An empty collection yields an empty field.
                    Dim TempSB2 As New Text.StringBuilder
                    ' Inside the With block MyParams is named in full here, which refers to the
                    ' same object as the With target.
                    For Each N As Long In MyParams.Tinkoff_LinkedGUIDs
                        TempSB2.Append(N & ";")
                    Next
                    ' Tinkoff sends eleven fields: flag, password, terminal ID, commission,
                    ' IP-filter flag, IP list, minimum amount, the linked-ID list, the
                    ' Int-converted standard-title flag, the title, and OnlinePayComm_Tinkoff2
                    ' last. Only the title flag uses Int; the other flags go through CStr
                    ' directly.
                    AddArgsToString(TempSB, New String() {CStr(.UseTinkoff), .TinkoffPassword, .TinkoffTerminalID, CStr(.OnlinePayComm_Tinkoff), CStr(.UseTinkoffIPFilter), Tinkoff_AllowedIPString.Trim(";"c), CStr(.TinkoffMinPlat), TempSB2.ToString.TrimEnd(";"c), CStr(Int(.UseTinkoffStdTitle)), .TinkoffTitle, CStr(.OnlinePayComm_Tinkoff2)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_TINKOFF_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_KRASPLAT_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim KrasPlat_AllowedIPString As String = .KrasplatAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(KrasPlat_AllowedIPString) Then KrasPlat_AllowedIPString = ""
                    ' Krasplat sends both secret words as fields two and three, ahead of the
                    ' commission. Its two flags are Int-converted.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseKrasplat)), .KrasplatSecretWord, .KrasplatSecretWord2, CStr(.OnlinePayComm_Krasplat), CStr(Int(.UseKrasplatIPFilter)), KrasPlat_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_KRASPLAT_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_GOROD74_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim Gorod74_AllowedIPString As String = .Gorod74_AllowedIP.ToArray.MyJoin(";")
                    If IsNothing(Gorod74_AllowedIPString) Then Gorod74_AllowedIPString = ""
                    ' This uses the same linked-ID building as the Tinkoff handler: each Long gets
                    ' a trailing ";", and TrimEnd in the packed array removes the last one.
                    Dim TempSB2 As New Text.StringBuilder
                    For Each N As Long In MyParams.Gorod74_LinkedGUIDs
                        TempSB2.Append(N & ";")
                    Next
                    ' Gorod74 also sends eleven fields, but its order differs from Tinkoff. Login
                    ' and password come second and third, the ID list follows the IP list, and the
                    ' minimum amount and Gorod74ServiceID come after the title, with the service
                    ' ID last.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseGorod74)), .Gorod74Login, .Gorod74Password, CStr(.OnlinePayComm_Gorod74), CStr(Int(.UseGorod74IPFilter)), Gorod74_AllowedIPString.Trim(";"c), TempSB2.ToString.TrimEnd(";"c), CStr(Int(.UseGorod74StdTitle)), .Gorod74Title, CStr(.Gorod74MinPlat), .Gorod74ServiceID})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_GOROD74_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_COMEPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim Comepay_AllowedIPString As String = .ComepayAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(Comepay_AllowedIPString) Then Comepay_AllowedIPString = ""
                    ' Comepay sends five fields with the secret word second. Its flags use CStr
                    ' without Int.
                    AddArgsToString(TempSB, New String() {CStr(.UseComepay), .ComepaySecretWord, CStr(.OnlinePayComm_Compay), CStr(.UseComepayIPFilter), Comepay_AllowedIPString.Trim(";"c)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_COMEPAY_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
                Dim TempSB As New Text.StringBuilder
                With MyParams
                    Dim GlobalMoney_AllowedIPString As String = .GlobalMoneyAllowedIP.ToArray.MyJoin(";")
                    If IsNothing(GlobalMoney_AllowedIPString) Then GlobalMoney_AllowedIPString = ""
                    ' GlobalMoney sends seven fields: the four common ones, then service ID and
                    ' the minimum and maximum amounts, in the same trailing order that EasyPay
                    ' uses.
                    AddArgsToString(TempSB, New String() {CStr(Int(.UseGlobalMoney)), CStr(.OnlinePayComm_GlobalMoney), CStr(Int(.UseGlobalMoneyIPFilter)), GlobalMoney_AllowedIPString.Trim(";"c), .GlobalMoneyServiceID, CStr(.GlobalMoney_MinPlat), CStr(.GlobalMoney_MaxPlat)})
                End With
                SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS", New String() {TempSB.ToString})

                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

End Module
End Namespace
