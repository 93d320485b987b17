' Turns one MikroTik connection's settings into a single delimited text record, which is then
' wrapped as an attribute of a MikroTikItem XML element. GetMikrotikString2 reads the connection
' settings and, when present, the live router object's version and login state and its server IP
' list, in a fixed order. It hands each balancing interface to GetInterfaceString2, which builds a
' nested record with its own DvD2 separator. GetInterfaceXMLstring renders the same interface
' fields as attributes of a BallanceItem element. Each function logs any exception and returns an
' empty string.
Imports MikroTikClasses
Imports MySqlConnector

Namespace ZentaLia
Partial Friend Class SaveLoadCore3

    ''' <summary>
    '''     Получение описания подключения в виде строки
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetMikrotikString2(ConnectMtikObject As MikroTikObjects) As String
        ' Fields are appended in a fixed order, with DvD after each one except the final
        ' LocationInfo. A reader can only recover them by position, so inserting, removing or
        ' reordering a field shifts the index of every field after it.
        Try
            Dim MyConnection = ConnectMtikObject.MyConnection
            Dim sXml = New Text.StringBuilder
            sXml.Append(MyConnection.GUID)
            sXml.Append(DvD)
            sXml.Append(MyConnection.ConnectionName)
            sXml.Append(DvD)
            ' Boolean settings here and below go through Int, so they are stored in numeric form
            ' rather than as True/False text.
            sXml.Append(Int(ConnectMtikObject.MyConnection.Enabled))
            sXml.Append(DvD)
            sXml.Append(MyConnection.IP)
            sXml.Append(DvD)
            sXml.Append(MyConnection.Port)
            sXml.Append(DvD)
            sXml.Append(MyConnection.Login)
            sXml.Append(DvD)
            sXml.Append(MyConnection.Comment)
            sXml.Append(DvD)
            sXml.Append(MyConnection.Pass)
            sXml.Append(DvD)
            sXml.Append(MyConnection.ApiVer)
            sXml.Append(DvD)
            ' The version stays empty when there is no live router object or it has no version
            ' yet. Otherwise it is Major.Minor, e.g. major 6 and minor 49 give "6.49".
            Dim Ver = ""
            If Not IsNothing(ConnectMtikObject.MTik) Then
                If Not IsNothing(ConnectMtikObject.MTik.Ver) Then
                    Ver = ConnectMtikObject.MTik.Ver.MajorVer & "." & ConnectMtikObject.MTik.Ver.MinorVer
                End If
            End If
            sXml.Append(Ver)
            sXml.Append(DvD)
            ' Join puts "**" only between items, so ["a","b"] becomes "a**b" and an empty list
            ' gives an empty field.
            sXml.Append(Join(MyConnection.NoBillSimpleQueue.ToArray, "**"))
            sXml.Append(DvD)
            sXml.Append(Join(MyConnection.InterfacesList.ToArray, "**"))
            sXml.Append(DvD)

            sXml.Append(Join(MyConnection.DHCP_Servers.ToArray, "**"))
            sXml.Append(DvD)
            Dim sTmp = New Text.StringBuilder
            ' Unlike the Join fields, this loop leaves "**" after every item, so ["t1","t2"] is
            ' written as "t1**t2**".
            For Each li In MyConnection.LinkedTarifs
                sTmp.Append(li & "**")
            Next
            sXml.Append(sTmp)
            sXml.Append(DvD)
            sXml.Append(Join(MyConnection.PPPprofiles.ToArray, "**"))
            sXml.Append(DvD)
            sTmp.Clear()
            ' Server IPs come from the router object rather than the connection settings, in the
            ' same trailing-"**" form, and the buffer was cleared just before so the tariff text
            ' is not repeated.
            For Each li In ConnectMtikObject.ServerIPList
                sTmp.Append(li & "**")
            Next
            sXml.Append(sTmp)
            sXml.Append(DvD)
            sXml.Append(MyConnection.BlockTarifGUID)
            sXml.Append(DvD)
            sXml.Append(MyConnection.GetTrafficAndSpeedFrom)
            sXml.Append(DvD)
            sXml.Append(MyConnection.UseSimpleQueues)
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.UsePCQforSimpleQueues))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.SimpleQueuesWithOnlyConnectedUsers))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ProcessPPP))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ProcessPPP2))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.NoSendOthersLimitsDown))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.CreateNATrules))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.OtherNAT))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.OtherMangle))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.OtherFirewall))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ProcessRoutes))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ProcessMangle))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.CreatePPPserv))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.WriteMACtoHotSpot))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.RemoveArchivePPP))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.PoolsInMikroTik))
            sXml.Append(DvD)
            sXml.Append(MyConnection.MaxPing)
            sXml.Append(DvD)
            sXml.Append(MyConnection.PingPacketSize)
            sXml.Append(DvD)
            sXml.Append(MyConnection.PingHosts)
            sXml.Append(DvD)
            sXml.Append(MyConnection.CheckInterval)
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.UseFirewall))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ReadIPFromDHCP))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ReadARPFromList))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.AlwaysDynamicAdrLists))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ReadHotspot))
            sXml.Append(DvD)
            sXml.Append(MyConnection.HotSpotIP)
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.UseHotSpotRedirect))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.ProcessUserManager))
            sXml.Append(DvD)
            ' Customers are separated by "|+|". The last separator is cut by shortening the buffer
            ' by three characters, so ["a","b"] gives "a|+|b". The length check keeps an empty
            ' list from setting a negative length.
            sTmp.Clear()
            For Each li In MyConnection.UserManagerCustomers
                sTmp.Append(li & "|+|")
            Next
            If sTmp.Length > 0 Then
                sTmp.Length -= 3
            End If
            sXml.Append(sTmp)
            sXml.Append(DvD)
            sTmp.Clear()
            ' Profiles follow the same "|+|" rule as the customers above.
            For Each li In MyConnection.UserManagerProfiles
                sTmp.Append(li & "|+|")
            Next
            If sTmp.Length > 0 Then
                sTmp.Length -= 3
            End If
            sXml.Append(sTmp)
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.AfterPayGetOutFromBlockTariff))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.UseNetFlow))
            sXml.Append(DvD)
            sXml.Append(MyConnection.NetFlowStatMode)
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.OnlyStaticPortNetFlow))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.NoCreateNetFlowTarget))
            sXml.Append(DvD)

            sTmp.Clear()

            ' Empty interface names are skipped and the rest are joined with ";". For example,
            ' ["ether1","","ether2"] gives "ether1;ether2" once TrimEnd drops the final separator.
            For Each strIf In MyConnection.NetFlowInterface
                If strIf.Length > 0 Then
                    sTmp.Append(strIf & ";")
                End If
            Next
            sXml.Append(sTmp.ToString.TrimEnd(";"c))


            sXml.Append(DvD)

            sXml.Append(Int(MyConnection.NoWriteGetway))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.UseQueueTree))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.FlowPort))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_Tarifs))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_Tarifs_OFF))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_Tarifs_Credit))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_Groups))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_Services))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_Turbo))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_DelayedFee))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.Address_Lists_CreateFor_OFFClients))
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.SlowMode))
            sXml.Append(DvD)
            sTmp.Clear()
            ' Cycle intervals use a single "*", and the last one is removed by cutting one
            ' character, so [5,10] gives "5*10".
            For Each li In MyConnection.CycleIntervals
                sTmp.Append(li & "*")
            Next
            If sTmp.Length > 0 Then
                sTmp.Length -= 1
            End If
            sXml.Append(sTmp)
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.UseOutBalance))
            sXml.Append(DvD)
            ' Setting Length to 0 empties the buffer just as Clear does. TrimEnd below removes
            ' every trailing asterisk, which drops the final "**" and also any asterisks that end
            ' the last item.
            sTmp.Length = 0
            For Each li In MyConnection.ObjectsForBallancing
                sTmp.Append(li & "**")
            Next
            sXml.Append(sTmp.ToString.TrimEnd("*"c))

            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.CheckAliveOnBallance))
            sXml.Append(DvD)
            sTmp.Clear()
            For Each li In MyConnection.InterfaceBallance
                sTmp.Append(GetInterfaceString2(li, ConnectMtikObject.MyConnection) & "/*\")
            Next
            sXml.Append(sTmp)
            sXml.Append(DvD)
            ' Without a live router object, the login state is written as 0, the same as logged
            ' out.
            If Not IsNothing(ConnectMtikObject.MTik) Then
                sXml.Append(Int(ConnectMtikObject.MTik.LogedIn))
            Else
                sXml.Append(0)
            End If
            sXml.Append(DvD)
            sXml.Append(Int(MyConnection.AlertWhenWANdown))
            sXml.Append(DvD)
            sXml.Append(MyConnection.NotificationToMaster)
            sXml.Append(DvD)
            sXml.Append(MyConnection.LocationInfo)

            ' Placing the whole record in one attribute lets XmlTextWriter escape quotes,
            ' ampersands and angle brackets in any field. No WriteStartDocument is called, so no
            ' XML declaration is emitted.
            Dim ms As New IO.MemoryStream
            Dim XMLformated = New Xml.XmlTextWriter(ms, Enc)
            XMLformated.Formatting = Xml.Formatting.Indented
            XMLformated.Indentation = 0
            XMLformated.WriteStartElement("MikroTikItem")
            XMLformated.WriteAttributeString("MikroTik", sXml.ToString)
            XMLformated.WriteEndElement()
            XMLformated.Flush()
            Dim sr As New IO.StreamReader(ms, Enc)
            ' The writer leaves the stream at its end, so it must be rewound, or ReadToEnd would
            ' return an empty string. Reading with the same Enc the writer used decodes the bytes
            ' back to the text that was written.
            ms.Position = 0
            Dim str = sr.ReadToEnd
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing
            Return str

        Catch ex As Exception
            ' Any failure, such as a Nothing connection, list or router field, is logged, and the
            ' caller gets an empty string instead of an exception.
            ErrorToLog(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Emits a BallanceItem element carrying the same interface fields as GetInterfaceString2, each
    ''' as a named attribute, with the parent connection's GUID and the flags passed through Int.
    ''' The result is prefixed with four spaces of indentation.
    ''' </summary>
    Friend Function GetInterfaceXMLstring(Interf As InterfaceBallanceInfo, ParentConnection As Settings.Connection) As String
        Try

            Dim ms As New IO.MemoryStream
            Dim XMLformated = New Xml.XmlTextWriter(ms, Enc)

            XMLformated.WriteStartElement("BallanceItem")
            XMLformated.WriteAttributeString("InterfaceName", Interf.InterfaceName)
            XMLformated.WriteAttributeString("GUID", Interf.GUID)
            XMLformated.WriteAttributeString("GatewayIP", Interf.GatewayIP)
            XMLformated.WriteAttributeString("GatewayOption", Interf.GatewayOption)
            XMLformated.WriteAttributeString("ParentMikroTikGUID", ParentConnection.GUID)
            XMLformated.WriteAttributeString("TopRx", Interf.TopRx)
            XMLformated.WriteAttributeString("TopTx", Interf.TopTx)
            XMLformated.WriteAttributeString("IsWAN", Int(Interf.IsWAN))
            XMLformated.WriteAttributeString("IsVisible", Int(Interf.IsVisible))
            XMLformated.WriteAttributeString("UseTimeBilling", Int(Interf.UseTimeBilling))
            ' TimeBillingData is joined with "/\" through MyJoin, the same separator
            ' GetInterfaceString2 uses with Join.
            XMLformated.WriteAttributeString("TimeBillingData", Interf.TimeBilling.TimeBillingData.MyJoin("/\"))
            XMLformated.WriteEndElement()
            XMLformated.Flush()
            Dim sr As New IO.StreamReader(ms, Enc)
            ' As in GetMikrotikString2, the stream must be rewound before the element can be read
            ' back.
            ms.Position = 0
            Dim str1 = ""
            str1 = "    " & sr.ReadToEnd
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing
            Return str1
        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the interface record stored in the InterfaceBallance field of GetMikrotikString2. It
    ''' uses DvD2 between its fields instead of the outer DvD, and unlike the outer record, it
    ''' places DvD2 after every value, including the last.
    ''' </summary>
    Friend Function GetInterfaceString2(Interf As InterfaceBallanceInfo, ParentConnection As Settings.Connection) As String
        Try

            Dim sxml = New Text.StringBuilder

            sxml.Append(Interf.InterfaceName)
            sxml.Append(DvD2)
            sxml.Append(Interf.GUID)
            sxml.Append(DvD2)
            sxml.Append(Interf.GatewayIP)
            sxml.Append(DvD2)
            sxml.Append(Interf.GatewayOption)
            sxml.Append(DvD2)
            sxml.Append(ParentConnection.GUID)
            sxml.Append(DvD2)
            sxml.Append(Interf.TopRx)
            sxml.Append(DvD2)
            sxml.Append(Interf.TopTx)
            sxml.Append(DvD2)
            sxml.Append(Int(Interf.IsWAN))
            sxml.Append(DvD2)
            sxml.Append(Int(Interf.IsVisible))
            sxml.Append(DvD2)
            sxml.Append(Int(Interf.UseTimeBilling))
            sxml.Append(DvD2)
            ' TimeBilling must be set. If it is Nothing, the exception is logged and the whole
            ' interface record comes back empty.
            sxml.Append(Join(Interf.TimeBilling.TimeBillingData, "/\"))
            sxml.Append(DvD2)
            Return sxml.ToString

        Catch ex As Exception
            ErrorToLog(ex)
            Return ""
        End Try

    End Function

End Class
End Namespace
