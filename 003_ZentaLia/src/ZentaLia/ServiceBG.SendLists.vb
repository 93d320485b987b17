' Builds XML snapshots of the configuration lists held in MyParams and delivers them to a
' connected terminal, one list per method. Each method wraps the per-item XML strings produced by
' SLC3 in a single root element. It then either sends the result with Send under a list-specific
' command name, or appends it to the caller's ByRef Ret string so that several lists can be
' combined into one reply. For API engine terminals, several methods follow the list with a WAITER
' message that echoes the numeric second element of MyCommand. Every method catches its own
' exceptions and passes them to ErrorToLog, so a failure is logged and never reaches the caller.
Imports ZentaLia.Settings
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports System.Net.Sockets
Imports System.ServiceModel
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml
Imports System.Xml.Serialization
Namespace ZentaLia
Partial Class ServiceBG
    ''' <summary>
    ''' Concatenates every telnet connection into
    ''' &lt;TelnetConnections&gt;…&lt;/TelnetConnections&gt;. With no connections it produces just
    ''' the empty pair of root tags.
    ''' </summary>
    Public Sub SendTelnet(ByVal ConnectedTerminal As ConnectedTerminalInfo, Optional ByVal MyCommand() As String = Nothing, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<TelnetConnections>")
            For Each i As Settings.TelnetConnectionInfo In MyParams.MyTelnetConnections
                ForSend.Append(SLC3.GetTelnetConnectionXMLstring(i))
            Next
            ForSend.Append("</TelnetConnections>")
            ' Ret acts as both a switch and a buffer. The default empty Ret sends the list. A
            ' caller that passes a non-empty Ret, for example "<Reply>", gets
            ' "<Reply><TelnetConnections>…" appended and nothing is sent.
            If Ret.Length > 0 Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "TELNET_LIST", {ForSend.ToString}, False)
                ' WAITER is only considered after the list has been sent. It needs a MyCommand
                ' array, an API engine terminal and a numeric MyCommand(1). For example,
                ' {"X","17"} sends WAITER {"17", True}, while {"X","abc"} or a one-element array
                ' sends nothing more.
                If Not IsNothing(MyCommand) Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            If MyCommand.Length > 1 AndAlso IsNumeric(MyCommand(1)) Then
                                Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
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
    ''' Triggers follow the same Ret and WAITER rules as SendTelnet. Here the Nothing check on
    ''' MyCommand is folded into the same condition as the length and numeric tests.
    ''' </summary>
    Public Sub SendTriggers(ByVal ConnectedTerminal As ConnectedTerminalInfo, Optional ByVal MyCommand() As String = Nothing, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<TriggersItems>")
            For Each i As Settings.TriggerInfo In MyParams.Triggers
                ForSend.Append(SLC3.GetTriggerXMLstring(i))
            Next
            ForSend.Append("</TriggersItems>")
            If Ret.Length > 0 Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "TRIGGERS_LIST", {ForSend.ToString}, False)
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If Not IsNothing(MyCommand) AndAlso MyCommand.Length > 1 AndAlso IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Money accounts have no Ret mode and no connection-type filter, so every terminal type
    ''' receives MONEY_ACCOUNTS_LIST.
    ''' </summary>
    Public Sub SendMoneyAccounts(ByVal ConnectedTerminal As ConnectedTerminalInfo)
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<MoneyAccounts>")
            For Each POL As Settings.MoneyAccountInfo In MyParams.MoneyAccounts
                ForSend.Append(SLC3.GetMoneyAccountXMLstring(POL))
            Next
            ForSend.Append("</MoneyAccounts>")
            Send(ConnectedTerminal, "MONEY_ACCOUNTS_LIST", {ForSend.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendBonuses(ByVal ConnectedTerminal As ConnectedTerminalInfo)
        Try
            ' API engine terminals get nothing from this method: neither the bonus list nor the
            ' config message is sent.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<PayBonuses>")
            For Each POL As Settings.BonusInfo In MyParams.PayBonuses
                ForSend.Append(SLC3.GetPayBonusXMLstring(POL))
            Next
            ForSend.Append("</PayBonuses>")
            Send(ConnectedTerminal, "BONUSES_LIST", {ForSend.ToString}, False)
            ' A second message follows the list and carries the ManyBonuses setting passed through
            ' Int, so the receiver gets BONUSES_LIST first and then BONUSES_CONFIG.
            Send(ConnectedTerminal, "BONUSES_CONFIG", {Int(MyParams.ManyBonuses)}, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendDiscounts(ByVal ConnectedTerminal As ConnectedTerminalInfo)
        Try
            ' Like SendBonuses, discount lists go only to terminals that are not API engines.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<PayDiscounts>")
            For Each POL As Settings.TimelyPaymentDiscountInfo In MyParams.TimelyPaymentDiscounts
                ForSend.Append(SLC3.GetDiscountXMLstring(POL))
            Next
            ForSend.Append("</PayDiscounts>")
            Send(ConnectedTerminal, "DISCOUNTS_LIST", {ForSend.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' MyCommand is not optional here, but it is read only for API engine terminals, and only after
    ''' POOLS_LIST has already gone out.
    ''' </summary>
    Public Sub SendPools(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal MyCommand() As String, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<DHCPpools>")
            For Each POL As DHCPpool In MyParams.DHCPPools
                ForSend.Append(SLC3.GetDHCPpoolXMLstring(POL))
            Next
            ForSend.Append("</DHCPpools>")
            If Ret.Length > 0 Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "POOLS_LIST", {ForSend.ToString}, False)
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If MyCommand.Length > 1 Then
                        If IsNumeric(MyCommand(1)) Then
                            Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendTurbos(ByVal ConnectedTerminal As ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<TurbosItems>")
            For Each TurboItem As Settings.TurboInfo In MyParams.Turbos
                ForSend.Append(SLC3.GetTurboXMLstring(TurboItem))
            Next
            ForSend.Append("</TurbosItems>")
            ' Unlike the Ret-length test used by SendTelnet, this method decides by connection
            ' type. API engine terminals always have the XML appended to Ret and are never sent
            ' anything, whatever Ret held before.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "TURBOS_LIST", {ForSend.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendReserv(ByVal ConnectedTerminal As ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<ReservingItems>")
            For Each ReservingItem As Settings.ReservingInfo In MyParams.Reservings
                ForSend.Append(SLC3.GetReservingXMLstring(ReservingItem))
            Next
            ForSend.Append("</ReservingItems>")
            ' Reservations use the same connection-type split as SendTurbos.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "RESERV_LIST", {ForSend.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendDelayedFee(ByVal ConnectedTerminal As ConnectedTerminalInfo, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<DelayedPaysItems>")
            For Each DOF As Settings.DelayedFeeInfo In MyParams.DelayedPays
                ForSend.Append(SLC3.GetDelayedPayXMLstring(DOF))
            Next
            ForSend.Append("</DelayedPaysItems>")
            ' Delayed fees also use the connection-type split, so API engine callers must read Ret
            ' to get this list.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "DELAYED_FEE_LIST", {ForSend.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendInterfaces(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal MyCommand() As String, Optional ByRef Ret As String = "")
        Try
            Dim ForSend As New Text.StringBuilder
            ForSend.Append("<InterfacesBallance>")
            ' Interface balances are nested inside each connection, so each entry is serialized
            ' together with its parent connection. The result is one flat list across all
            ' connections.
            For Each HRCS As Settings.Connection In MyParams.ConnectParams
                For Each HRC As InterfaceBallanceInfo In HRCS.InterfaceBallance
                    ForSend.Append(SLC3.GetInterfaceXMLstring(HRC, HRCS))
                Next
            Next
            ForSend.Append("</InterfacesBallance>")
            ' This method uses the Ret-length rule, and no WAITER message follows INTERFACES_LIST.
            If Ret.Length > 0 Then
                Ret &= ForSend.ToString
            Else
                Send(ConnectedTerminal, "INTERFACES_LIST", {ForSend.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendCashiers(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal MyCommand() As String)
        Try
            Dim ms As New MemoryStream()
            ' UTF8Encoding(False) keeps a byte order mark out of the stream, so the text read back
            ' starts directly with the XML declaration.
            Dim utf8 As Encoding = New UTF8Encoding(False)
            Dim writedData As XmlTextWriter = New XmlTextWriter(ms, utf8)
            writedData.WriteStartDocument()
            writedData.Formatting = System.Xml.Formatting.Indented
            writedData.Indentation = 2
            writedData.WriteStartElement("Cashiers")
            For Each POL As Settings.CashierInfo In MyParams.CashiersList
                ' WriteRaw copies each cashier string into the document exactly as SLC3 returns
                ' it. The writer does not escape or check it, so well-formedness depends on those
                ' strings.
                writedData.WriteRaw(SLC3.GetCashierXMLstring(POL))
            Next
            writedData.WriteEndElement()
            writedData.WriteEndDocument()
            ' Flushing pushes the writer's buffered output into the memory stream. Rewinding to
            ' position 0 before ReadToEnd is also needed, because otherwise the reader starts at
            ' the end and returns an empty string.
            writedData.Flush()
            Dim sr = New StreamReader(ms)
            ms.Position = 0
            ' Unlike the other lists, this payload starts with an XML declaration. It goes out
            ' with two extra values after it, and API callers receive it too.
            ' The cashier groups follow, as the console reads them (CashierGroups/CashierGroupItem).
            Dim Groups As New StringBuilder("<CashierGroups>")
            ' Iteration holds a lock on the CashierGroups collection itself. This only keeps out
            ' other code that locks the same object while changing it.
            SyncLock MyParams.CashierGroups
                For Each G In MyParams.CashierGroups
                    Groups.Append(SLC3.GetCashierGroupXMLstring(G))
                Next
            End SyncLock
            Groups.Append("</CashierGroups>")
            ' The receiver reads positional values: the cashiers document, the EnableKassa flag,
            ' the preemptive authorization flag (both passed through Int) and the groups XML.
            ' Reordering these values would break that mapping.
            Send(ConnectedTerminal, "CASHIERS_LIST", {sr.ReadToEnd(), Int(MyParams.BillParams.EnableKassa), Int(MyParams.CashiersPreemptiveAuthorization), Groups.ToString}, False)
            ' The cashier list is sent to every terminal type. API engine terminals additionally
            ' get WAITER when MyCommand(1) is numeric, and MyCommand must be non-Nothing for that
            ' check.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub SendDBParams(ByVal ConnectedTerminal As ConnectedTerminalInfo)
        Try
            ' Address data is pushed only to terminals that are not API engines. The
            ' InterfacesList value is sent as the single SET_ADDRESSES argument without any XML
            ' wrapping.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            Send(ConnectedTerminal, "SET_ADDRESSES", {InterfacesList}, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
