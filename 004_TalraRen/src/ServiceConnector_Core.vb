Imports System.IO
Imports System.Xml
Imports Ionic.Zip

''' <summary>
''' The verbs the server pushes to the library (the connector calls Service_VERB): the server's
''' settings and the lists it sends before it answers a list request, read into the caches of
''' the API object by its parsers.
''' </summary>
Friend Module ServiceConnector_Core

    Friend Sub Service_SET_PARAMS(SBG As ServiceConnector, MyCommand As String())
        MyParams.ClientContractLen = CInt(MyCommand(1))
        MyParams.BlockMoneySize = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
    End Sub

    Friend Sub Service_TARIFS_LIST(SBG As ServiceConnector, MyCommand As String())
        With SBG.API_Parent
            Dim Items = ReadItems(Unpack(MyCommand(1)), Function(N) .GetTarifFromString2(N.Attributes(0).Value))
            Replace(.Tarifs, Items)
            Replace(.TarifsOUT, Items)
        End With
    End Sub

    Friend Sub Service_GROUPS_LIST(SBG As ServiceConnector, MyCommand As String())
        With SBG.API_Parent
            Dim Items = ReadItems(Unpack(MyCommand(1)), Function(N) .GetGroupFromString2(N.Attributes(0).Value))
            Replace(.Groups, Items)
            Replace(.GroupsOUT, Items)
        End With
    End Sub

    Friend Sub Service_MIKROTIKS_LIST(SBG As ServiceConnector, MyCommand As String())
        With SBG.API_Parent
            Replace(.MikroTiks, ReadItems(Unpack(MyCommand(1)), Function(N) .GetMikrotikFromString2(N.Attributes(0).Value)))
        End With
    End Sub

    ''' <summary>
    ''' The cashiers; the entry of the logged-on cashier also gives the library its rights.
    ''' </summary>
    Friend Sub Service_CASHIERS_LIST(SBG As ServiceConnector, MyCommand As String())
        Dim Root = Load(MyCommand(1))
        Dim Own = Root.SelectSingleNode("CashierItem[@CashierLogin=" & XPathText(SBG.Login) & "]/@CashierPrevilegies")
        If Not IsNothing(Own) Then SBG.API_Parent.Permissions = Own.Value
        Replace(SBG.API_Parent.Cashiers, ReadItems(Root, Function(N) SBG.API_Parent.GetCashierFromXML(N)))
    End Sub

    Friend Sub Service_TELNET_LIST(SBG As ServiceConnector, MyCommand As String())
        Replace(SBG.API_Parent.Telnets, ReadItems(Load(MyCommand(1)), AddressOf SBG.API_Parent.GetTelnetFromXML))
    End Sub

    Friend Sub Service_SCRIPTS_LIST(SBG As ServiceConnector, MyCommand As String())
        Replace(SBG.API_Parent.Scripts, ReadItems(Load(MyCommand(1)), AddressOf SBG.API_Parent.GetScriptFromXML))
    End Sub

    Friend Sub Service_POOLS_LIST(SBG As ServiceConnector, MyCommand As String())
        Replace(SBG.API_Parent.DHCPPools, ReadItems(Load(MyCommand(1)), Function(N) SBG.API_Parent.GetDHCPpoolFromXML(N)))
    End Sub

    Friend Sub Service_INTERFACES_LIST(SBG As ServiceConnector, MyCommand As String())
        Replace(SBG.API_Parent.Interfaces, ReadItems(Load(MyCommand(1)), AddressOf SBG.API_Parent.GetInterfaceFromXML))
    End Sub

    Friend Sub Service_FIELDS_LIST(SBG As ServiceConnector, MyCommand As String())
        Replace(SBG.API_Parent.FieldsList, ReadItems(Load(MyCommand(1)), Function(N) SBG.API_Parent.GetFieldsFromXML(N)))
    End Sub

    Friend Sub Service_MONEY_ACCOUNTS_LIST(SBG As ServiceConnector, MyCommand As String())
        Replace(SBG.API_Parent.MoneyAccounts, ReadItems(Load(MyCommand(1)), Function(N) SBG.API_Parent.GetMoneyAccountFromXML(N)))
    End Sub

    ''' <summary>
    ''' The services of the service lists: the client services (ServiceItem), the turbos, the
    ''' reservations and the promised payments, each a service of its type.
    ''' </summary>
    Friend Sub Service_SERVICES_LIST(SBG As ServiceConnector, MyCommand As String())
        ReadServices(SBG.API_Parent, Load(MyCommand(1)))
    End Sub

    Private Sub ReadServices(API As API, Services As XmlNode)
        Dim Items = ReadItems(Services.SelectSingleNode("CustomServices"), AddressOf API.GetServiceFromXML)
        Items.AddRange(ReadItems(Services.SelectSingleNode("TurbosItems"), Function(N) ReadTurbo(API, N)))
        Items.AddRange(ReadItems(Services.SelectSingleNode("ReservingItems"), Function(N) New API.Service(CLng(N.Attributes("GUID").Value), N.Attributes("Name").Value, API.ServiceTypeInfo.Reserving, API) With {._ServiceObject = New API.Service.ReservingInfo}))
        Items.AddRange(ReadItems(Services.SelectSingleNode("DelayedPaysItems"), Function(N) New API.Service(CLng(N.Attributes("GUID").Value), N.Attributes("DelayedFeeName").Value, API.ServiceTypeInfo.PromisedPayment, API) With {._ServiceObject = New API.Service.PromisedPaymentInfo}))
        Replace(API.ServicesObj, Items)
    End Sub

    ''' <summary>
    ''' A turbo (TurboItem) as a service of the type Turbo, with its settings.
    ''' </summary>
    Private Function ReadTurbo(API As API, N As XmlNode) As API.Service
        Dim S As New API.Service(CLng(N.Attributes("GUID").Value), N.Attributes("TurboName").Value, API.ServiceTypeInfo.Turbo, API)
        Dim V = Function(Name As String) N.Attributes(Name).Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
        S._ServiceObject = New API.Service.TurboInfo(API, S) With {._Enabled = CInt(V("Enabled")) <> 0, ._TurboCost = CSng(V("TurboCost")),
            ._TurboLen = CInt(V("TurboLen")), ._TurboPause = CInt(V("TurboPause")), ._PaymentType = CInt(V("PayTime")),
            ._BurstType = CInt(V("TurboType")), ._BurstInput = CSng(V("TurboProzRx")), ._BurstOutput = CSng(V("TurboProzTx"))}
        Return S
    End Function

    ''' <summary>
    ''' What a tariff and a group refer to, in one document: routers (read first, as the
    ''' interfaces name their router), interfaces, pools, telnet connections, scripts, services.
    ''' </summary>
    Friend Sub Service_TARIFF_DEPENDENCE_LIST(SBG As ServiceConnector, MyCommand As String())
        Dim Root = Load(MyCommand(1))
        With SBG.API_Parent
            Replace(.MikroTiks, ReadItems(Root.SelectSingleNode("MikroTiks"), Function(N) .GetMikrotikFromString2(N.Attributes(0).Value)))
            Replace(.Interfaces, ReadItems(Root.SelectSingleNode("InterfacesBallance"), AddressOf .GetInterfaceFromXML))
            Replace(.DHCPPools, ReadItems(Root.SelectSingleNode("DHCPpools"), Function(N) .GetDHCPpoolFromXML(N)))
            Replace(.Telnets, ReadItems(Root.SelectSingleNode("TelnetConnections"), AddressOf .GetTelnetFromXML))
            Replace(.Scripts, ReadItems(Root.SelectSingleNode("Scripts"), AddressOf .GetScriptFromXML))
            ReadServices(SBG.API_Parent, Root.SelectSingleNode("Services"))
        End With
    End Sub

    ''' <summary>
    ''' A list packed as the server packs it for a console: one zip entry, as base64.
    ''' </summary>
    Private Function Unpack(Base64 As String) As XmlNode
        Using Z = ZipFile.Read(New MemoryStream(Convert.FromBase64String(Base64)))
            Using MS As New MemoryStream
                Z(0).Extract(MS)
                MS.Position = 0
                Dim Doc As New XmlDocument
                Doc.Load(MS)
                Return Doc.DocumentElement
            End Using
        End Using
    End Function

    Private Function Load(Xml As String) As XmlNode
        Dim Doc As New XmlDocument
        Doc.LoadXml(Xml)
        Return Doc.DocumentElement
    End Function

    ''' <summary>
    ''' The items a parser makes of the child elements of Root (none when Root is Nothing); an
    ''' element the parser refuses (Nothing) is left out.
    ''' </summary>
    Private Function ReadItems(Of T)(Root As XmlNode, Parser As Func(Of XmlNode, T)) As List(Of T)
        Dim Items As New List(Of T)
        If IsNothing(Root) Then Return Items
        For Each N As XmlNode In Root.ChildNodes
            If N.NodeType <> XmlNodeType.Element Then Continue For
            Dim Item = Parser(N)
            If Not IsNothing(Item) Then Items.Add(Item)
        Next
        Return Items
    End Function

    ''' <summary>
    ''' The cache keeps its list object, so the collections handed out show the new items.
    ''' </summary>
    Private Sub Replace(Of T)(Cache As List(Of T), Items As List(Of T))
        SyncLock Cache
            Cache.Clear()
            Cache.AddRange(Items)
        End SyncLock
    End Sub

    Private Function XPathText(S As String) As String
        Return If(S.Contains("'"), """" & S & """", "'" & S & "'")
    End Function

End Module
