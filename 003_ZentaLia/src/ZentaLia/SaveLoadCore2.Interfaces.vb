' Builds one interface billing record from an XML node's attributes, using zero, False or empty
' defaults for any attribute that is absent. The slash-joined time billing text is split into an
' array inside a TimeBillingInfo whose other arrays start empty, and that object is handed to
' TimeBill before the record is constructed. Any parse or call failure is logged and turns into a
' Nothing result.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Xml
Imports MikroTikAPI_V6.Tik
Namespace ZentaLia
Partial Friend Class SaveLoadCore2

#Region "XML Interface"

    ''' <summary>
    ''' Callers must check for Nothing, since one bad attribute discards the whole interface rather
    ''' than just that field.
    ''' </summary>
    Public Function GetInterfaceFromXML(Interface_Node As XmlNode, MyConnection As Settings.Connection, Optional IsImport As Boolean = False) As InterfaceBallanceInfo
        Try
            ' These starting values are what the record gets for every attribute the node lacks.
            Dim InterfaceName As String = ""
            Dim Tarif As Long = 0
            Dim TopRx As Long = 0
            Dim TopTx As Long = 0
            Dim wan As Boolean = False 'Признак WAN
            Dim IsVisible As Boolean = False
            Dim __TimeBillingData As String = ""
            Dim UseTimeBilling As Boolean = False
            Dim GUID As Long = 0

            Dim GatewayIP As String = ""
            Dim GatewayOption As Integer = 0


            If Not IsNothing(Interface_Node.Attributes("InterfaceName")) Then InterfaceName = Interface_Node.Attributes("InterfaceName").Value
            ' CLng throws on non-numeric text, which jumps to the Catch, and it rounds fractional
            ' text, so "12.5" becomes 12.
            If Not IsNothing(Interface_Node.Attributes("Tarif")) Then Tarif = CLng(Interface_Node.Attributes("Tarif").Value)
            If Not IsNothing(Interface_Node.Attributes("TopRx")) Then TopRx = CLng(Interface_Node.Attributes("TopRx").Value)
            If Not IsNothing(Interface_Node.Attributes("TopTx")) Then TopTx = CLng(Interface_Node.Attributes("TopTx").Value)
            ' CBool accepts "True"/"False" and numeric text, so "1" gives True and "0" gives
            ' False.
            If Not IsNothing(Interface_Node.Attributes("IsWAN")) Then wan = CBool(Interface_Node.Attributes("IsWAN").Value)
            If Not IsNothing(Interface_Node.Attributes("IsVisible")) Then IsVisible = CBool(Interface_Node.Attributes("IsVisible").Value)
            If Not IsNothing(Interface_Node.Attributes("TimeBillingData")) Then __TimeBillingData = Interface_Node.Attributes("TimeBillingData").Value
            If Not IsNothing(Interface_Node.Attributes("UseTimeBilling")) Then UseTimeBilling = CBool(Interface_Node.Attributes("UseTimeBilling").Value)
            If Not IsNothing(Interface_Node.Attributes("GUID")) Then GUID = CLng(Interface_Node.Attributes("GUID").Value)

            If Not IsNothing(Interface_Node.Attributes("GatewayIP")) Then GatewayIP = Interface_Node.Attributes("GatewayIP").Value
            If Not IsNothing(Interface_Node.Attributes("GatewayOption")) Then GatewayOption = CInt(Interface_Node.Attributes("GatewayOption").Value)

            ' The "/\" delimiter is the separator between stored time billing entries.
            Dim TB As User.TimeBillingInfo = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, Split(__TimeBillingData, "/\"), New Boolean() {})

            ' TimeBill runs on TB's own arrays before construction, so the record built below
            ' holds TB as TimeBill leaves it.
            TimeBill(TB.TimeBillingData, TB.TopRx24h, TB.TopTx24h, TB.Priority24h, TB.Comment24h, TB.Useds, False, False)

            RefDBoj()
            Return New InterfaceBallanceInfo(InterfaceName, TopRx, TopTx, Tarif, wan, IsVisible, TB, UseTimeBilling, GUID, GatewayIP, GatewayOption, MyConnection)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
