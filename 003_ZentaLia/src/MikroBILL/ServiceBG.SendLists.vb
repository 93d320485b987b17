' Serializes the service's in-memory settings lists from MyParams into XML text and pushes each to
' one connected terminal as a named message through Send. Each list method wraps its items' XML
' fragments, built by the matching SLC3 helper, in a single root element. Several methods return
' early for API_Engine connections, so those terminals never receive SMS, master, status, bonus,
' discount or address data. Some methods can instead append their XML to a caller's ByRef Ret
' string, letting the caller collect several lists into one reply. API_Engine callers may also get
' a trailing WAITER message echoing the numeric second command field. Every method catches its own
' exceptions and logs them, so a failure never reaches the caller.
Imports System.Net.Sockets
Imports System.Text

Namespace ZentaLia
Partial Class ServiceBG

    ''' <summary>
    ''' Sends the SMS informer settings as one SMS_PARAMS message with positional fields rather than
    ''' XML.
    ''' </summary>
    Sub SendSMSParams(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            ' API_Engine terminals do not take these settings, so nothing is sent to them.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            With MyParams
                ' Fields are positional, so inserting, removing or reordering one shifts every
                ' field after it for whoever reads the message. Boolean flags go through Int, and
                ' text arrays are flattened by ArrToStr. The literal "" keeps a slot in the
                ' sequence filled.
                Send(ConnectedTerminal, "SMS_PARAMS", Int(.SMSInformer.UseSMSInformer), Int(.SMSInformer.UseDateAlarmCheck), Int(.SMSInformer.UseMoneyAlarmCheck), Int(.SMSInformer.UseSMSInformerWithAddCash), .SMSInformer.SMSSenderName, .SMSInformer.SMSSendPeriod, .SMSInformer.SMSSendPeriod2, JsonConversionExtensions.ArrToStr(.SMSInformer.SMSInformerTextCash), JsonConversionExtensions.ArrToStr(.SMSInformer.SMSInformerAddCashText), Int(.SMSInformer.UseDelayedFeeSMS), Int(.SMSInformer.UseDelayedFeeEndSMS), JsonConversionExtensions.ArrToStr(.SMSInformer.DelayedFeeSMSText), JsonConversionExtensions.ArrToStr(.SMSInformer.DelayedFeeEndSMSText), .SMSInformer.SendStartHour, .SMSInformer.SendStopHour, .SMSInformer.MinBal, .SMSInformer.MinBal2, Int(.SMSInformer.SendInSleepTime), Int(.SMSInformer.NoSMSifAgent), Int(.UseEmail), Int(.SMS_ToArchive), Int(.AutoSMSservice), Int(.AllSMSTranslit), "", Int(.SMSInformer.DelayedFeeEndSMSifNoMoney), Int(.AutoEmailService), JsonConversionExtensions.ArrToStr(.SMSInformer.Signature), .SMS_Tel_RemovePrefix, .SMS_Tel_AddPrefix, .SMS_Send_Interval, Int(.SMSInformer.AllLanguagesOneText))
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the ticket masters as a &lt;TicketMasters&gt; XML block in a MASTERS_LIST message.
    ''' API_Engine terminals are skipped.
    ''' </summary>
    Sub SendMasters(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim PCommand As New StringBuilder
            PCommand.Append("<TicketMasters>")
            ' An empty list still produces the bare root pair "<TicketMasters></TicketMasters>",
            ' so the terminal always gets a message.
            For i As Integer = 0 To MyParams.TicketsMasters.Count - 1 Step 1
                If i < MyParams.TicketsMasters.Count Then
                    PCommand.Append(SLC3.GetTicketMasterXMLstring(MyParams.TicketsMasters.Item(i)))
                End If
            Next
            PCommand.Append("</TicketMasters>")
            Send(ConnectedTerminal, "MASTERS_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as SendMasters for network-activity masters, sent as NET_ACTIVITY_MASTERS_LIST.
    ''' API_Engine terminals are skipped.
    ''' </summary>
    Sub SendNetActivityMasters(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim PCommand As New StringBuilder
            PCommand.Append("<NetActivityMasters>")
            For i As Integer = 0 To MyParams.NetActivityMasters.Count - 1 Step 1
                If i < MyParams.NetActivityMasters.Count Then
                    PCommand.Append(SLC3.GetNetActivityMasterXMLstring(MyParams.NetActivityMasters.Item(i)))
                End If
            Next
            PCommand.Append("</NetActivityMasters>")
            Send(ConnectedTerminal, "NET_ACTIVITY_MASTERS_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends shortcuts as SHORTCUTS_LIST. It has no connection-type check, so API_Engine terminals
    ''' receive it too.
    ''' </summary>
    Sub SendShortcuts(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<Shortcuts>")
            ' Unlike most loops here, this one indexes the list without a bounds test.
            For i As Integer = 0 To MyParams.Shortcuts.Count - 1 Step 1
                PCommand.Append(SLC3.GetShortcutXMLstring(MyParams.Shortcuts.Item(i)))
            Next
            PCommand.Append("</Shortcuts>")
            Send(ConnectedTerminal, "SHORTCUTS_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends no data, only the REFRESH_STOCK_TYPES command name, for any connection type.
    ''' </summary>
    Sub SendStocksTypes(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Send(ConnectedTerminal, "REFRESH_STOCK_TYPES")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends custom fields as FIELDS_LIST to every connection type, API_Engine included.
    ''' </summary>
    Sub SendFields(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<Fields>")
            For i As Integer = 0 To MyParams.FieldsList.Count - 1 Step 1
                PCommand.Append(SLC3.GetFieldXMLstring(MyParams.FieldsList.Item(i)))
            Next
            PCommand.Append("</Fields>")
            Send(ConnectedTerminal, "FIELDS_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends user statuses as STATUSES_LIST. API_Engine terminals are skipped.
    ''' </summary>
    Sub SendStatuses(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim PCommand As New StringBuilder
            PCommand.Append("<Statuses>")
            For i As Integer = 0 To MyParams.UsersStatuses.Count - 1 Step 1
                PCommand.Append(SLC3.GetStatusXMLstring(MyParams.UsersStatuses.Item(i)))
            Next
            PCommand.Append("</Statuses>")
            Send(ConnectedTerminal, "STATUSES_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the telnet connection list. If the caller passes a non-empty Ret, the XML is appended
    ''' to it and nothing is sent. Otherwise it sends TELNET_LIST and, for API_Engine only, a WAITER
    ''' message.
    ''' </summary>
    Sub SendTelnet(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional ByVal MyCommand() As String = Nothing, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<TelnetConnections>")
            For i As Integer = 0 To MyParams.MyTelnetConnections.Count - 1 Step 1
                If i < MyParams.MyTelnetConnections.Count Then
                    PCommand.Append(SLC3.GetTelnetConnectionXMLstring(MyParams.MyTelnetConnections.Item(i)))
                End If
            Next
            PCommand.Append("</TelnetConnections>")
            ' The choice depends only on whether Ret is empty, not on connection type. For
            ' example, Ret = "<R>" becomes "<R><TelnetConnections>…</TelnetConnections>", and no
            ' WAITER follows.
            If Ret.Length > 0 Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "TELNET_LIST", PCommand.ToString)
                ' MyCommand is optional here, so it is tested for Nothing before its length and
                ' second field are read.
                If Not IsNothing(MyCommand) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Only a numeric second field is echoed. For example, MyCommand =
                            ' {"GET", "42"} sends WAITER "42", while {"GET"} or {"GET", "abc"}
                            ' sends nothing more.
                            If MyCommand.Length > 1 AndAlso IsNumeric(MyCommand(1)) Then
                                Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            End If
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as SendTelnet for triggers. A non-empty Ret collects the XML, and
    ''' otherwise it sends TRIGGERS_LIST and, for API_Engine, an optional WAITER echo.
    ''' </summary>
    Sub SendTriggers(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional ByVal MyCommand() As String = Nothing, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<TriggersItems>")
            For i As Integer = 0 To MyParams.Triggers.Count - 1 Step 1
                If i < MyParams.Triggers.Count Then
                    PCommand.Append(SLC3.GetTriggerXMLstring(MyParams.Triggers.Item(i)))
                End If
            Next
            PCommand.Append("</TriggersItems>")
            ' When Ret is non-empty, Ret is extended and the send and WAITER steps are skipped
            ' together.
            If Ret.Length > 0 Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "TRIGGERS_LIST", PCommand.ToString)
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        ' MyCommand is checked for Nothing and length before indexing, as in
                        ' SendTelnet and SendPools.
                        If Not IsNothing(MyCommand) AndAlso MyCommand.Length > 1 AndAlso IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends money accounts as MONEY_ACCOUNTS_LIST to every connection type.
    ''' </summary>
    Sub SendMoneyAccounts(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<MoneyAccounts>")
            For i As Integer = 0 To MyParams.MoneyAccounts.Count - 1 Step 1
                If i < MyParams.MoneyAccounts.Count Then
                    PCommand.Append(SLC3.GetMoneyAccountXMLstring(MyParams.MoneyAccounts.Item(i)))
                End If
            Next
            PCommand.Append("</MoneyAccounts>")
            Send(ConnectedTerminal, "MONEY_ACCOUNTS_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends bonuses as two messages in order: the BONUSES_LIST XML, then BONUSES_CONFIG carrying
    ''' only the ManyBonuses flag. API_Engine terminals get neither.
    ''' </summary>
    Sub SendBonuses(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim PCommand As New StringBuilder
            PCommand.Append("<PayBonuses>")
            For i As Integer = 0 To MyParams.PayBonuses.Count - 1 Step 1
                If i < MyParams.PayBonuses.Count Then
                    PCommand.Append(SLC3.GetPayBonusXMLstring(MyParams.PayBonuses.Item(i)))
                End If
            Next
            PCommand.Append("</PayBonuses>")
            Send(ConnectedTerminal, "BONUSES_LIST", PCommand.ToString)
            ' The config travels separately, so a terminal that handles only the list message
            ' still receives the items.
            Send(ConnectedTerminal, "BONUSES_CONFIG", Int(MyParams.ManyBonuses))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends timely-payment discounts as DISCOUNTS_LIST under a &lt;PayDiscounts&gt; root.
    ''' API_Engine terminals are skipped.
    ''' </summary>
    Sub SendDiscounts(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Dim PCommand As New StringBuilder
            PCommand.Append("<PayDiscounts>")
            For i As Integer = 0 To MyParams.TimelyPaymentDiscounts.Count - 1 Step 1
                If i < MyParams.TimelyPaymentDiscounts.Count Then
                    PCommand.Append(SLC3.GetDiscountXMLstring(MyParams.TimelyPaymentDiscounts.Item(i)))
                End If
            Next
            PCommand.Append("</PayDiscounts>")
            Send(ConnectedTerminal, "DISCOUNTS_LIST", PCommand.ToString)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the DHCP pool list, with the same Ret-or-send choice as SendTelnet. MyCommand is
    ''' required here and its Length is read directly, so callers must pass an array, not Nothing.
    ''' </summary>
    Sub SendPools(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal MyCommand() As String, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<DHCPpools>")
            For i As Integer = 0 To MyParams.DHCPPools.Count - 1 Step 1
                If i < MyParams.DHCPPools.Count Then
                    PCommand.Append(SLC3.GetDHCPpoolXMLstring(MyParams.DHCPPools.Item(i)))
                End If
            Next
            PCommand.Append("</DHCPpools>")
            ' A non-empty Ret gets the <DHCPpools> block appended, and nothing is sent.
            If Ret.Length > 0 Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "POOLS_LIST", PCommand.ToString)
                ' The WAITER echo is sent only to API_Engine terminals, and only when the second
                ' command field is numeric.
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If MyCommand.Length > 1 Then
                        If IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the turbo list but chooses the destination by connection type, not by Ret. API_Engine
    ''' callers always get the XML appended to Ret, even when Ret starts empty, and nothing is sent.
    ''' Other terminals get TURBOS_LIST, and Ret stays untouched.
    ''' </summary>
    Sub SendTurbos(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<TurbosItems>")
            For i As Integer = 0 To MyParams.Turbos.Count - 1 Step 1
                If i < MyParams.Turbos.Count Then
                    PCommand.Append(SLC3.GetTurboXMLstring(MyParams.Turbos.Item(i)))
                End If
            Next
            PCommand.Append("</TurbosItems>")
            ' For example, an API_Engine call with Ret = "" leaves Ret =
            ' "<TurbosItems>…</TurbosItems>".
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "TURBOS_LIST", PCommand.ToString)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same connection-type routing as SendTurbos for reservations. API_Engine appends to Ret, and
    ''' other terminals receive RESERV_LIST.
    ''' </summary>
    Sub SendReserv(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<ReservingItems>")
            For i As Integer = 0 To MyParams.Reservings.Count - 1 Step 1
                If i < MyParams.Reservings.Count Then
                    PCommand.Append(SLC3.GetReservingXMLstring(MyParams.Reservings.Item(i)))
                End If
            Next
            PCommand.Append("</ReservingItems>")
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "RESERV_LIST", PCommand.ToString)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same connection-type routing as SendTurbos for delayed payments. API_Engine appends to Ret,
    ''' and other terminals receive DELAYED_FEE_LIST.
    ''' </summary>
    Sub SendDelayedFee(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<DelayedPaysItems>")
            For i As Integer = 0 To MyParams.DelayedPays.Count - 1 Step 1
                If i < MyParams.DelayedPays.Count Then
                    PCommand.Append(SLC3.GetDelayedPayXMLstring(MyParams.DelayedPays.Item(i)))
                End If
            Next
            PCommand.Append("</DelayedPaysItems>")
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "DELAYED_FEE_LIST", PCommand.ToString)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Flattens the interface balances of every ConnectParams entry into one
    ''' &lt;InterfacesBallance&gt; block. A non-empty Ret collects the block, and otherwise it is
    ''' sent as INTERFACES_LIST.
    ''' </summary>
    Sub SendInterfaces(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal MyCommand() As String, Optional ByRef Ret As String = "")
        Try
            Dim PCommand As New StringBuilder
            PCommand.Append("<InterfacesBallance>")
            For i As Integer = 0 To MyParams.ConnectParams.Count - 1 Step 1
                If i < MyParams.ConnectParams.Count Then
                    With MyParams.ConnectParams.Item(i)
                        ' The inner loop walks each entry's own InterfaceBallance list. Each
                        ' fragment is built from the interface together with its parent entry. For
                        ' example, entries with 3 and 0 interfaces yield 3 fragments, all inside
                        ' one root.
                        For j As Integer = 0 To .InterfaceBallance.Count - 1 Step 1
                            PCommand.Append(SLC3.GetInterfaceXMLstring(.InterfaceBallance.Item(j), MyParams.ConnectParams.Item(i)))
                        Next
                    End With
                End If
            Next
            PCommand.Append("</InterfacesBallance>")
            If Ret.Length > 0 Then
                Ret = Ret & PCommand.ToString
            Else
                Send(ConnectedTerminal, "INTERFACES_LIST", PCommand.ToString)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the StringBuilder methods, this one builds the cashier list with an XmlTextWriter
    ''' over a memory stream. The output is indented and has an XML declaration. It is sent as
    ''' CASHIERS_LIST together with the EnableKassa and preemptive-authorization flags, followed by
    ''' an optional WAITER for API_Engine.
    ''' </summary>
    Sub SendCashiers(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal MyCommand() As String)
        Try
            Dim xmlString As New IO.MemoryStream()
            ' UTF8Encoding(False) writes no byte-order mark, so the text read back starts directly
            ' with the XML declaration.
            Dim encoder = New UTF8Encoding(False)
            Dim xmlTextWriter As New Xml.XmlTextWriter(xmlString, encoder)
            xmlTextWriter.WriteStartDocument()
            xmlTextWriter.Formatting = Xml.Formatting.Indented
            xmlTextWriter.Indentation = 2
            ' WriteRaw inserts each cashier fragment as-is, without escaping. The fragments must
            ' already be well-formed XML, or the document sent will not parse.
            xmlTextWriter.WriteStartElement("Cashiers")
            For i As Integer = 0 To MyParams.CashiersList.Count - 1 Step 1
                If i < MyParams.CashiersList.Count Then
                    xmlTextWriter.WriteRaw(SLC3.GetCashierXMLstring(MyParams.CashiersList.Item(i)))
                End If
            Next
            xmlTextWriter.WriteEndElement()
            xmlTextWriter.WriteEndDocument()
            ' Flush pushes any text still buffered in the writer into the memory stream. Without
            ' it the text read back could be cut short.
            xmlTextWriter.Flush()
            Dim listReader As New IO.StreamReader(xmlString)
            ' The writer leaves the stream positioned at its end, so it is rewound before
            ' ReadToEnd. Otherwise an empty string would be sent.
            xmlString.Position = 0
            Send(ConnectedTerminal, "CASHIERS_LIST", listReader.ReadToEnd(), Int(MyParams.BillParams.EnableKassa), Int(MyParams.CashiersPreemptiveAuthorization))
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' MyCommand is required and its Length is read directly, so a Nothing array fails
                ' here. That exception is caught and logged after CASHIERS_LIST has already gone
                ' out.
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the service's InterfacesList as SET_ADDRESSES to non-API_Engine terminals only.
    ''' </summary>
    Sub SendDBParams(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Exit Sub
            End If
            Send(ConnectedTerminal, "SET_ADDRESSES", InterfacesList)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
