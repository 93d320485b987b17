' Builds an InterfaceBallanceInfo from one interface XML node. Each known attribute is read only
' if it is present; otherwise its default is kept. The time-billing text is split into a
' TimeBillingInfo, which Core_Base.TimeBill then fills in. The finished object is returned
' together with the given connection. Any exception is logged and Nothing is returned, so callers
' must test the result for Nothing.
Imports System.Xml

Namespace ZentaLia
Partial Friend Class SaveLoadCore2

#Region "Import Load"

    ''' <summary>
    ''' Чтение конфигурации отдельного интерфейса из XML документа
    ''' </summary>
    ''' <param name="Interface_Node">Узел интерфейса</param>
    ''' <param name="MyConnection">ПОдключение к микротику</param>
    ''' <param name="IsImport">Импортирующийся интерфейс?</param>
    Public Function GetInterfaceFromXML(ByVal Interface_Node As XmlNode, ByVal MyConnection As Settings.Connection, Optional ByVal IsImport As Boolean = False) As InterfaceBallanceInfo
        Try
            ' These defaults (empty string, 0, False) stand in for any missing attribute, so an
            ' absent attribute is never an error.
            Dim Name As String = ""
            Dim CurTarif As Long = 0
            Dim TopRx As Long = 0
            Dim TopTx As Long = 0
            Dim IsWan As Boolean = False
            Dim IsVisible As Boolean = False
            Dim TimeBillingData As String = ""
            Dim UseTimeBilling As Boolean = False
            Dim GUID As Long = 0
            Dim GwIP As String = ""
            Dim GwOpt As Integer = 0
            If Not IsNothing(Interface_Node.Attributes("InterfaceName")) Then Name = Interface_Node.Attributes("InterfaceName").Value
            ' CLng, CBool and CInt throw on text they cannot convert, which discards the whole
            ' interface through the Catch; for example Tarif="abc" yields Nothing.
            If Not IsNothing(Interface_Node.Attributes("Tarif")) Then CurTarif = CLng(Interface_Node.Attributes("Tarif").Value)
            If Not IsNothing(Interface_Node.Attributes("TopRx")) Then TopRx = CLng(Interface_Node.Attributes("TopRx").Value)
            If Not IsNothing(Interface_Node.Attributes("TopTx")) Then TopTx = CLng(Interface_Node.Attributes("TopTx").Value)
            If Not IsNothing(Interface_Node.Attributes("IsWAN")) Then IsWan = CBool(Interface_Node.Attributes("IsWAN").Value)
            If Not IsNothing(Interface_Node.Attributes("IsVisible")) Then IsVisible = CBool(Interface_Node.Attributes("IsVisible").Value)
            If Not IsNothing(Interface_Node.Attributes("TimeBillingData")) Then TimeBillingData = Interface_Node.Attributes("TimeBillingData").Value
            If Not IsNothing(Interface_Node.Attributes("UseTimeBilling")) Then UseTimeBilling = CBool(Interface_Node.Attributes("UseTimeBilling").Value)
            If Not IsNothing(Interface_Node.Attributes("GUID")) Then GUID = CLng(Interface_Node.Attributes("GUID").Value)
            If Not IsNothing(Interface_Node.Attributes("GatewayIP")) Then GwIP = Interface_Node.Attributes("GatewayIP").Value
            If Not IsNothing(Interface_Node.Attributes("GatewayOption")) Then GwOpt = CInt(Interface_Node.Attributes("GatewayOption").Value)

            ' Only the time-billing data slot is given content, from TimeBillingData split on
            ' "/\"; the other arrays start empty for TimeBill to populate.
            Dim TimeBillingInfo As New User.TimeBillingInfo(New Single(,) {}, New Single(,) {}, New Single(,) {}, New String(,) {}, Split(TimeBillingData, "/\"), New Boolean(,) {}, New Boolean(,) {})
            ' The last argument is True only while Core_Base.MyParams is not yet initialized.
            Core_Base.TimeBill(TimeBillingInfo.TimeBillingData, TimeBillingInfo.TopRx24h, TimeBillingInfo.TopTx24h, TimeBillingInfo.Priority24h, TimeBillingInfo.Comment24h, TimeBillingInfo.Useds, TimeBillingInfo.Access, False, True, Not Core_Base.MyParams.Initialized)
            RefDBoj()

            ' The constructor takes TopRx and TopTx before CurTarif, unlike the order in which
            ' they were read.
            Return New InterfaceBallanceInfo(Name, TopRx, TopTx, CurTarif, IsWan, IsVisible, TimeBillingInfo, UseTimeBilling, GUID, GwIP, GwOpt, MyConnection)
        Catch ex As Exception
            ' The caller receives Nothing after the error is logged.
            Core_Base.ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
