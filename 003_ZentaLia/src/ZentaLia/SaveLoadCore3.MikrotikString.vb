' Turns a router connection's settings and its balancing interfaces into delimited text.
' GetMikrotikString2 appends the Connection fields in a fixed order separated by DvD. Inside that
' record it nests one DvD2-delimited record per balancing interface, built by GetInterfaceString2.
' It then wraps the whole text in a single XML attribute. GetInterfaceXMLstring writes the same
' eleven interface values as named attributes of a standalone element. All three log any exception
' through ErrorToLog and return an empty string instead of throwing.
Imports ZentaLia.Settings

Namespace ZentaLia
Friend Partial Class SaveLoadCore3
    'Строка разделитель
    ''' <summary>
    ''' Builds one MikroTikItem XML element holding the connection settings and its balancing
    ''' interfaces. On any exception it logs the error and returns "".
    ''' </summary>
    Friend Function GetMikrotikString2(ConnectMtikObject As MikroTikObjects) As String
        Try
            ' Connection is only a shorter name for ConnectMtikObject.MyConnection, so the Enabled
            ' value read through the long path belongs to the same object.
            Dim Connection As Connection = ConnectMtikObject.MyConnection
            ' The record carries no field names, so a value's meaning is its position among the
            ' DvD separators. Inserting, removing or reordering an append shifts every later
            ' field.
            Dim SB As New Text.StringBuilder
            SB.Append(Connection.GUID)
            SB.Append(DvD)
            SB.Append(Connection.ConnectionName)
            SB.Append(DvD)
            SB.Append(Int(ConnectMtikObject.MyConnection.Enabled))
            SB.Append(DvD)
            SB.Append(Connection.IP)
            SB.Append(DvD)
            SB.Append(Connection.Port)
            SB.Append(DvD)
            SB.Append(Connection.Login)
            SB.Append(DvD)
            SB.Append(Connection.Comment)
            SB.Append(DvD)
            SB.Append(Connection.Pass)
            SB.Append(DvD)
            SB.Append(Connection.ApiVer)
            SB.Append(DvD)
            ' The version field stays empty when either MTik or its Ver is Nothing. Otherwise it
            ' is Major.Minor, e.g. MajorVer 6 and MinorVer 48 give "6.48".
            Dim ver As String = ""
            If Not IsNothing(ConnectMtikObject.MTik) Then
                If Not IsNothing(ConnectMtikObject.MTik.Ver) Then
                    ver = ConnectMtikObject.MTik.Ver.MajorVer & "." & ConnectMtikObject.MTik.Ver.MinorVer
                End If
            End If
            SB.Append(ver)
            SB.Append(DvD)
            ' Join puts "**" only between items, so an empty list yields an empty field and
            ' {"a","b"} yields "a**b".
            SB.Append(Join(Connection.NoBillSimpleQueue.ToArray, "**"))
            SB.Append(DvD)

            SB.Append(Join(Connection.InterfacesList.ToArray, "**"))
            SB.Append(DvD)


            SB.Append(Join(Connection.DHCP_Servers.ToArray, "**"))
            SB.Append(DvD)

            ' Unlike the Join fields, linked tariffs keep a trailing separator: {5, 7} becomes
            ' "5**7**".
            Dim TempParcString As New Text.StringBuilder
            For Each LinkedTarif As Long In Connection.LinkedTarifs
                TempParcString.Append(LinkedTarif & "**")
            Next
            SB.Append(TempParcString)
            SB.Append(DvD)


            SB.Append(Join(Connection.PPPprofiles.ToArray, "**"))
            SB.Append(DvD)

            ' The builder is reused for each list field, so it is cleared first. ServerIPList
            ' comes from ConnectMtikObject rather than Connection, and its trailing "**" is kept.
            TempParcString.Clear()
            For Each IP In ConnectMtikObject.ServerIPList
                TempParcString.Append(IP & "**")
            Next
            SB.Append(TempParcString)
            SB.Append(DvD)

            SB.Append(Connection.BlockTarifGUID)
            SB.Append(DvD)
            SB.Append(Connection.GetTrafficAndSpeedFrom)
            SB.Append(DvD)
            SB.Append(Connection.UseSimpleQueues)
            SB.Append(DvD)
            SB.Append(Int(Connection.UsePCQforSimpleQueues))
            SB.Append(DvD)
            SB.Append(Int(Connection.SimpleQueuesWithOnlyConnectedUsers))
            SB.Append(DvD)
            SB.Append(Int(Connection.ProcessPPP))
            SB.Append(DvD)
            SB.Append(Int(Connection.ProcessPPP2))
            SB.Append(DvD)
            SB.Append(Int(Connection.NoSendOthersLimitsDown))
            SB.Append(DvD)
            SB.Append(Int(Connection.CreateNATrules))
            SB.Append(DvD)
            SB.Append(Int(Connection.OtherNAT))
            SB.Append(DvD)
            SB.Append(Int(Connection.OtherMangle))
            SB.Append(DvD)
            SB.Append(Int(Connection.OtherFirewall))
            SB.Append(DvD)
            SB.Append(Int(Connection.ProcessRoutes))
            SB.Append(DvD)
            SB.Append(Int(Connection.ProcessMangle))
            SB.Append(DvD)
            SB.Append(Int(Connection.CreatePPPserv))
            SB.Append(DvD)
            SB.Append(Int(Connection.WriteMACtoHotSpot))
            SB.Append(DvD)
            SB.Append(Int(Connection.RemoveArchivePPP))
            SB.Append(DvD)
            SB.Append(Int(Connection.PoolsInMikroTik))
            SB.Append(DvD)
            SB.Append(Connection.MaxPing)
            SB.Append(DvD)
            SB.Append(Connection.PingPacketSize)
            SB.Append(DvD)
            SB.Append(Connection.PingHosts)
            SB.Append(DvD)
            SB.Append(Connection.CheckInterval)
            SB.Append(DvD)
            SB.Append(Int(Connection.UseFirewall))
            SB.Append(DvD)
            SB.Append(Int(Connection.ReadIPFromDHCP))
            SB.Append(DvD)
            SB.Append(Int(Connection.ReadARPFromList))
            SB.Append(DvD)
            SB.Append(Int(Connection.AlwaysDynamicAdrLists))
            SB.Append(DvD)
            SB.Append(Int(Connection.ReadHotspot))
            SB.Append(DvD)
            SB.Append(Connection.HotSpotIP)
            SB.Append(DvD)
            SB.Append(Int(Connection.UseHotSpotRedirect))
            SB.Append(DvD)
            SB.Append(Int(Connection.ProcessUserManager))
            SB.Append(DvD)

            ' User Manager entries use "|+|" as the separator.
            TempParcString.Clear()
            For Each clientInfo In Connection.UserManagerCustomers
                TempParcString.Append(clientInfo & "|+|")
            Next
            ' The length guard matters for an empty list, where subtracting 3 would set a negative
            ' length and throw. For {"x","y"}, "x|+|y|+|" is cut to "x|+|y".
            If TempParcString.Length > 0 Then TempParcString.Length -= 3
            SB.Append(TempParcString)
            SB.Append(DvD)

            TempParcString.Clear()
            For Each profile In Connection.UserManagerProfiles
                TempParcString.Append(profile & "|+|")
            Next
            If TempParcString.Length > 0 Then TempParcString.Length -= 3
            SB.Append(TempParcString)
            SB.Append(DvD)

            SB.Append(Int(Connection.AfterPayGetOutFromBlockTariff))
            SB.Append(DvD)

            SB.Append(Int(Connection.UseNetFlow))
            SB.Append(DvD)
            SB.Append(Connection.NetFlowStatMode)
            SB.Append(DvD)
            SB.Append(Int(Connection.OnlyStaticPortNetFlow))
            SB.Append(DvD)
            SB.Append(Int(Connection.NoCreateNetFlowTarget))
            SB.Append(DvD)

            TempParcString.Clear()
            ' Empty interface names are skipped, and the final ";" is trimmed, so
            ' {"eth1","","eth2"} becomes "eth1;eth2".
            For Each intrface In Connection.NetFlowInterface
                If intrface.Length > 0 Then
                    TempParcString.Append(intrface & ";")
                End If
            Next
            SB.Append(TempParcString.ToString().TrimEnd(";"c))
            SB.Append(DvD)

            SB.Append(Int(Connection.NoWriteGetway))
            SB.Append(DvD)
            SB.Append(Int(Connection.UseQueueTree))
            SB.Append(DvD)
            SB.Append(Int(Connection.FlowPort))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_Tarifs))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_Tarifs_OFF))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_Tarifs_Credit))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_Groups))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_Services))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_Turbo))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_DelayedFee))
            SB.Append(DvD)
            SB.Append(Int(Connection.Address_Lists_CreateFor_OFFClients))
            SB.Append(DvD)
            SB.Append(Int(Connection.SlowMode))
            SB.Append(DvD)
            TempParcString.Clear()
            ' Cycle intervals use a single "*" separator. The last one is removed by shortening
            ' the length by one, which only happens when at least one interval was written.
            For Each interv In Connection.CycleIntervals
                TempParcString.Append(interv & "*")
            Next
            If TempParcString.Length > 0 Then TempParcString.Length -= 1
            SB.Append(TempParcString)
            SB.Append(DvD)

            SB.Append(Int(Connection.UseOutBalance))
            SB.Append(DvD)
            ' Setting Length to 0 empties the builder just as Clear does.
            TempParcString.Length = 0
            For Each obj In Connection.ObjectsForBallancing
                TempParcString.Append(obj & "**")
            Next
            ' TrimEnd removes every trailing asterisk, not just the last pair, so {"a","b"} goes
            ' from "a**b**" to "a**b".
            SB.Append(TempParcString.ToString().TrimEnd("*"c))
            SB.Append(DvD)


            SB.Append(Int(Connection.CheckAliveOnBallance))
            SB.Append(DvD)
            TempParcString.Clear()
            For Each InterfaceBallance As InterfaceBallanceInfo In Connection.InterfaceBallance
                TempParcString.Append(GetInterfaceString2(InterfaceBallance, ConnectMtikObject.MyConnection) & "/*\")
            Next
            SB.Append(TempParcString)
            SB.Append(DvD)

            ' The logged-in flag is 0 whenever no MTik object is attached.
            If Not IsNothing(ConnectMtikObject.MTik) Then
                SB.Append(Int(ConnectMtikObject.MTik.LogedIn))
            Else
                SB.Append(0)
            End If
            SB.Append(DvD)
            SB.Append(Int(Connection.AlertWhenWANdown))
            SB.Append(DvD)
            SB.Append(Connection.NotificationToMaster)
            SB.Append(DvD)
            ' LocationInfo is the last field and is the only one not followed by DvD.
            SB.Append(Connection.LocationInfo)

            ' XmlTextWriter escapes characters such as &, < and quotes inside the attribute value,
            ' so the delimited text survives as one attribute. No WriteStartDocument call is made,
            ' so no XML declaration is written.
            Dim MS2 As New IO.MemoryStream
            Dim xml As New Xml.XmlTextWriter(MS2, Enc)
            xml.Formatting = Xml.Formatting.None
            xml.Indentation = 0
            xml.WriteStartElement("MikroTikItem")
            xml.WriteAttributeString("MikroTik", SB.ToString)
            xml.WriteEndElement()
            ' Flush pushes the buffered element into MS2. The position is then rewound, because
            ' writing left it at the end and reading from there would return nothing.
            xml.Flush()
            Dim SR2 As New IO.StreamReader(MS2, Enc)
            MS2.Position = 0
            Dim StrXml As String = SR2.ReadToEnd
            SR2.Close()
            MS2.Close()
            MS2.Dispose()
            MS2 = Nothing

            Return StrXml
        Catch ex As Exception
            ' A failure anywhere above discards the partially built text, and the method falls
            ' through to return an empty string.
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes one BallanceItem element whose attributes carry the same values, in the same order,
    ''' as the record from GetInterfaceString2. The parent GUID comes from the ParentConnection
    ''' argument, not from the interface. The element text is returned prefixed with four spaces, or
    ''' an empty string after logging an error.
    ''' </summary>
    Friend Function GetInterfaceXMLstring(Interf As InterfaceBallanceInfo, ParentConnection As Connection) As String
        Try
            Dim MS2 As New IO.MemoryStream
            Dim xml As New Xml.XmlTextWriter(MS2, Enc)
            xml.WriteStartElement("BallanceItem")
            xml.WriteAttributeString("InterfaceName", Interf.InterfaceName)
            xml.WriteAttributeString("GUID", Interf.GUID)
            xml.WriteAttributeString("GatewayIP", Interf.GatewayIP)
            xml.WriteAttributeString("GatewayOption", Interf.GatewayOption)
            xml.WriteAttributeString("ParentMikroTikGUID", ParentConnection.GUID)
            xml.WriteAttributeString("TopRx", Interf.TopRx)
            xml.WriteAttributeString("TopTx", Interf.TopTx)
            ' The three flags go through Int, the same conversion the delimited records use.
            xml.WriteAttributeString("IsWAN", Int(Interf.IsWAN))
            xml.WriteAttributeString("IsVisible", Int(Interf.IsVisible))
            xml.WriteAttributeString("UseTimeBilling", Int(Interf.UseTimeBilling))
            ' Time billing entries are joined with "/\". TimeBilling being Nothing raises an
            ' exception, which the Catch turns into an empty result.
            xml.WriteAttributeString("TimeBillingData", Join(Interf.TimeBilling.TimeBillingData, "/\"))
            xml.WriteEndElement()
            xml.Flush()
            ' The stream is rewound after flushing, so ReadToEnd returns the whole element.
            Dim SR2 As New IO.StreamReader(MS2, Enc)
            MS2.Position = 0
            Dim Str As String = ""
            Str = "    " & SR2.ReadToEnd
            SR2.Close()
            MS2.Close()
            MS2.Dispose()
            MS2 = Nothing

            Return Str
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    Friend Function GetInterfaceString2(Interf As InterfaceBallanceInfo, ParentConnection As Connection) As String
        Try
            Dim SB As New Text.StringBuilder
            SB.Append(Interf.InterfaceName)
            SB.Append(DvD2)
            SB.Append(Interf.GUID)
            SB.Append(DvD2)
            SB.Append(Interf.GatewayIP)
            SB.Append(DvD2)
            SB.Append(Interf.GatewayOption)
            SB.Append(DvD2)
            ' The parent GUID is taken from the caller's connection, so the same interface object
            ' serialized under another connection would carry that connection's GUID.
            SB.Append(ParentConnection.GUID)
            SB.Append(DvD2)
            SB.Append(Interf.TopRx)
            SB.Append(DvD2)
            SB.Append(Interf.TopTx)
            SB.Append(DvD2)
            SB.Append(Int(Interf.IsWAN))
            SB.Append(DvD2)
            SB.Append(Int(Interf.IsVisible))
            SB.Append(DvD2)
            SB.Append(Int(Interf.UseTimeBilling))
            SB.Append(DvD2)
            ' As in the XML variant, the billing entries are joined with "/\". A Nothing
            ' TimeBilling ends in the Catch, and the method returns an empty string.
            SB.Append(Join(Interf.TimeBilling.TimeBillingData, "/\"))
            SB.Append(DvD2)
            Return SB.ToString
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
End Class
End Namespace
