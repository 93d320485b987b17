' Turns the settings of one MikroTik connection object into a single MikroTikItem XML element and
' returns it as text, for a caller to place into a larger saved document. The element is built in
' a memory stream with the shared encoding Enc, then read back from that stream. Scalar settings
' become attributes. List settings are joined into delimited strings, and each list uses its own
' delimiter. Per-interface balancing entries are nested as raw XML from GetInterfaceXMLstring. Any
' exception is logged and turns into an empty string, so callers must treat "" as a failed
' serialization.
Imports System.IO
Imports System.Xml
Imports System.Text


Namespace ZentaLia
Partial Class SaveLoadCore3

    Friend Function GetMikrotikXMLstring(ConnectMtikObject As MikroTikObjects) As String
        Try
            ' No WriteStartDocument is called, so the output has no XML declaration and is a bare
            ' element fragment that can be embedded in another document.
            Dim XMLstream As New MemoryStream
            Dim Xw As New XmlTextWriter(XMLstream, Enc)
            Xw.WriteStartElement("MikroTikItem")
            Xw.WriteAttributeString("GUID", ConnectMtikObject.MyConnection.GUID)
            Xw.WriteAttributeString("ConnectionName", ConnectMtikObject.MyConnection.ConnectionName)
            ' Flag settings are passed through Int so that each one is written as a number rather
            ' than as the word form of the value.
            Xw.WriteAttributeString("Enabled", Int(ConnectMtikObject.MyConnection.Enabled))
            Xw.WriteAttributeString("IP", ConnectMtikObject.MyConnection.IP)
            Xw.WriteAttributeString("Port", ConnectMtikObject.MyConnection.Port)
            Xw.WriteAttributeString("Login", ConnectMtikObject.MyConnection.Login)
            Xw.WriteAttributeString("Comment", ConnectMtikObject.MyConnection.Comment)
            ' Only the password is stored through Crp.Encrypt, and the loading side has to reverse
            ' it with the matching Crp call.
            Xw.WriteAttributeString("Pass", Crp.Encrypt(ConnectMtikObject.MyConnection.Pass, False))
            Xw.WriteAttributeString("ApiVer", ConnectMtikObject.MyConnection.ApiVer)
            Xw.WriteAttributeString("LocationInfo", ConnectMtikObject.MyConnection.LocationInfo)
            ' The Info attribute is written only when both MTik and its Ver are present. For
            ' example, MajorVer 6 and MinorVer 49 give "6.49". If either is missing, the attribute
            ' is left out.
            If Not IsNothing(ConnectMtikObject.MTik) Then
                If Not IsNothing(ConnectMtikObject.MTik.Ver) Then
                    Xw.WriteAttributeString("Info", ConnectMtikObject.MTik.Ver.MajorVer & "." & ConnectMtikObject.MTik.Ver.MinorVer)
                End If
            End If
            ' Join puts "**" only between items, so {"q1","q2"} becomes "q1**q2", and an empty
            ' list gives an empty attribute.
            Xw.WriteAttributeString("NoBillSimpleQueue", Join(ConnectMtikObject.MyConnection.NoBillSimpleQueue.ToArray, "**"))
            Xw.WriteAttributeString("InterfacesList", Join(ConnectMtikObject.MyConnection.InterfacesList.ToArray, "**"))
            Xw.WriteAttributeString("DHCP_Servers", Join(ConnectMtikObject.MyConnection.DHCP_Servers.ToArray, "**"))
            Dim sb As New StringBuilder
            ' Unlike Join, this loop leaves a trailing separator. LinkedTarifs {5, 12} is written
            ' as "5**12**", so a reader splitting on "**" will get an empty last piece.
            For Each nby As Long In ConnectMtikObject.MyConnection.LinkedTarifs
                sb.Append(nby & "**")
            Next
            Xw.WriteAttributeString("LinkedTarifs", sb.ToString)

            Xw.WriteAttributeString("PPPprofiles", Join(ConnectMtikObject.MyConnection.PPPprofiles.ToArray, "**"))
            ' Resetting the length reuses the same builder for ServerIPList, which is read from
            ' the connection object itself rather than from MyConnection. It also ends with a
            ' trailing "**".
            sb.Length = 0
            For Each st As String In ConnectMtikObject.ServerIPList
                sb.Append(st & "**")
            Next
            Xw.WriteAttributeString("ServerIPList", sb.ToString)
            Xw.WriteAttributeString("BlockTarifGUID", ConnectMtikObject.MyConnection.BlockTarifGUID)

            Xw.WriteAttributeString("GetTrafficAndSpeedFrom", ConnectMtikObject.MyConnection.GetTrafficAndSpeedFrom)

            Xw.WriteAttributeString("UseSimpleQueues", Int(ConnectMtikObject.MyConnection.UseSimpleQueues))
            Xw.WriteAttributeString("UsePCQforSimpleQueues", Int(ConnectMtikObject.MyConnection.UsePCQforSimpleQueues))
            Xw.WriteAttributeString("SimpleQueuesWithOnlyConnectedUsers", Int(ConnectMtikObject.MyConnection.SimpleQueuesWithOnlyConnectedUsers))

            Xw.WriteAttributeString("ProcessPPP", Int(ConnectMtikObject.MyConnection.ProcessPPP))
            Xw.WriteAttributeString("ProcessPPP2", Int(ConnectMtikObject.MyConnection.ProcessPPP2))
            Xw.WriteAttributeString("NoSendOthersLimitsDown", Int(ConnectMtikObject.MyConnection.NoSendOthersLimitsDown))


            Xw.WriteAttributeString("CreateNATrules", Int(ConnectMtikObject.MyConnection.CreateNATrules))
            Xw.WriteAttributeString("OtherNAT", Int(ConnectMtikObject.MyConnection.OtherNAT))
            Xw.WriteAttributeString("OtherMangle", Int(ConnectMtikObject.MyConnection.OtherMangle))
            Xw.WriteAttributeString("OtherFirewall", Int(ConnectMtikObject.MyConnection.OtherFirewall))
            Xw.WriteAttributeString("ProcessRoutes", Int(ConnectMtikObject.MyConnection.ProcessRoutes))
            Xw.WriteAttributeString("ProcessMangle", Int(ConnectMtikObject.MyConnection.ProcessMangle))
            Xw.WriteAttributeString("CreatePPPserv", Int(ConnectMtikObject.MyConnection.CreatePPPserv))
            Xw.WriteAttributeString("WriteMACtoHotSpot", Int(ConnectMtikObject.MyConnection.WriteMACtoHotSpot))
            Xw.WriteAttributeString("RemoveArchivePPP", Int(ConnectMtikObject.MyConnection.RemoveArchivePPP))
            Xw.WriteAttributeString("PoolsInMikroTik", Int(ConnectMtikObject.MyConnection.PoolsInMikroTik))

            Xw.WriteAttributeString("MaxPing", ConnectMtikObject.MyConnection.MaxPing)
            Xw.WriteAttributeString("PingPacketSize", ConnectMtikObject.MyConnection.PingPacketSize)
            Xw.WriteAttributeString("PingHosts", ConnectMtikObject.MyConnection.PingHosts)
            ' The attribute names differ from the property names here (PingCheckInterval from
            ' CheckInterval, and UseOthersFirewall from UseFirewall below), so the loading code
            ' must match the attribute names.
            Xw.WriteAttributeString("PingCheckInterval", ConnectMtikObject.MyConnection.CheckInterval)

            Xw.WriteAttributeString("UseOthersFirewall", Int(ConnectMtikObject.MyConnection.UseFirewall))
            Xw.WriteAttributeString("ReadIPFromDHCP", Int(ConnectMtikObject.MyConnection.ReadIPFromDHCP))
            Xw.WriteAttributeString("ReadARPFromList", Int(ConnectMtikObject.MyConnection.ReadARPFromList))
            Xw.WriteAttributeString("AlwaysDynamicAdrLists", Int(ConnectMtikObject.MyConnection.AlwaysDynamicAdrLists))

            Xw.WriteAttributeString("ReadHotspot", Int(ConnectMtikObject.MyConnection.ReadHotspot))
            Xw.WriteAttributeString("HotSpotIP", ConnectMtikObject.MyConnection.HotSpotIP)
            Xw.WriteAttributeString("UseHotSpotRedirect", Int(ConnectMtikObject.MyConnection.UseHotSpotRedirect))

            Xw.WriteAttributeString("ProcessUserManager", Int(ConnectMtikObject.MyConnection.ProcessUserManager))
            Dim sb2 As New StringBuilder
            ' Customers use the three-character delimiter "|+|". After the loop, the final
            ' delimiter is cut by shortening the builder by 3, so {"a","b"} gives "a|+|b". The
            ' length check above the cut keeps an empty list from making the length negative.
            For Each cc As String In ConnectMtikObject.MyConnection.UserManagerCustomers
                sb2.Append(cc & "|+|")
            Next
            If sb2.Length > 0 Then
                sb2.Length -= 3
            End If
            Xw.WriteAttributeString("UserManagerCustomers", sb2.ToString)
            sb2.Clear()
            ' The profiles collection is enumerated while holding its own lock. Another thread
            ' that holds the same lock while editing it therefore cannot change the list during
            ' the loop.
            SyncLock ConnectMtikObject.MyConnection.UserManagerProfiles
                For Each cc As String In ConnectMtikObject.MyConnection.UserManagerProfiles
                    sb2.Append(cc & "|+|")
                Next
            End SyncLock
            If sb2.Length > 0 Then
                sb2.Length -= 3
            End If
            Xw.WriteAttributeString("UserManagerProfiles", sb2.ToString)

            Xw.WriteAttributeString("AfterPayGetOutFromBlockTariff", Int(ConnectMtikObject.MyConnection.AfterPayGetOutFromBlockTariff))

            Xw.WriteAttributeString("UseNetFlow", Int(ConnectMtikObject.MyConnection.UseNetFlow))
            Xw.WriteAttributeString("NetFlowStatMode", ConnectMtikObject.MyConnection.NetFlowStatMode)
            Xw.WriteAttributeString("OnlyStaticPortNetFlow", Int(ConnectMtikObject.MyConnection.OnlyStaticPortNetFlow))
            Xw.WriteAttributeString("NoCreateNetFlowTarget", Int(ConnectMtikObject.MyConnection.NoCreateNetFlowTarget))

            sb2.Clear()
            ' Empty interface names are skipped. The ";" separators are trimmed from the end, so
            ' {"ether1","","ether2"} becomes "ether1;ether2".
            For Each s As String In ConnectMtikObject.MyConnection.NetFlowInterface
                If s.Length > 0 Then
                    sb2.Append(s & ";")
                End If
            Next
            Xw.WriteAttributeString("NetFlowInterface", sb2.ToString.TrimEnd(";"c))

            Xw.WriteAttributeString("NoWriteGetway", Int(ConnectMtikObject.MyConnection.NoWriteGetway))
            Xw.WriteAttributeString("UseQueueTree", Int(ConnectMtikObject.MyConnection.UseQueueTree))
            Xw.WriteAttributeString("FlowPort", Int(ConnectMtikObject.MyConnection.FlowPort))

            Xw.WriteAttributeString("Address_Lists_CreateFor_Tarifs", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Tarifs))
            Xw.WriteAttributeString("Address_Lists_CreateFor_Tarifs_OFF", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Tarifs_OFF))
            Xw.WriteAttributeString("Address_Lists_CreateFor_Tarifs_Credit", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Tarifs_Credit))
            Xw.WriteAttributeString("Address_Lists_CreateFor_Groups", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Groups))
            Xw.WriteAttributeString("Address_Lists_CreateFor_Services", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Services))
            Xw.WriteAttributeString("Address_Lists_CreateFor_Turbo", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Turbo))
            Xw.WriteAttributeString("Address_Lists_CreateFor_DelayedFee", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_DelayedFee))
            Xw.WriteAttributeString("Address_Lists_CreateFor_OFFClients", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_OFFClients))

            Xw.WriteAttributeString("SlowMode", Int(ConnectMtikObject.MyConnection.SlowMode))
            sb2.Clear()
            ' The CycleIntervals loop holds the lock on the UserManagerProfiles object, not on
            ' CycleIntervals itself. Values are joined with a single "*", and the last one is
            ' removed by shortening by 1, so {30, 60} gives "30*60".
            SyncLock ConnectMtikObject.MyConnection.UserManagerProfiles
                For Each In1 As Integer In ConnectMtikObject.MyConnection.CycleIntervals
                    sb2.Append(In1 & "*")
                Next
            End SyncLock
            If sb2.Length > 0 Then
                sb2.Length -= 1
            End If
            Xw.WriteAttributeString("CycleIntervals", sb2.ToString)
            Xw.WriteAttributeString("UseOutBalance", Int(ConnectMtikObject.MyConnection.UseOutBalance))

            Xw.WriteAttributeString("AlertWhenWANdown", Int(ConnectMtikObject.MyConnection.AlertWhenWANdown))
            Xw.WriteAttributeString("NotificationToMaster", ConnectMtikObject.MyConnection.NotificationToMaster)

            sb.Length = 0
            ' TrimEnd removes every trailing "*" character, so {5, 12} first becomes "5**12**" and
            ' is then written as "5**12".
            For Each lng As Long In ConnectMtikObject.MyConnection.ObjectsForBallancing
                sb.Append(lng & "**")
            Next
            Xw.WriteAttributeString("ObjectsForBallancing", sb.ToString.TrimEnd("*"c))

            Xw.WriteAttributeString("CheckAliveOnBallance", Int(ConnectMtikObject.MyConnection.CheckAliveOnBallance))

            Xw.WriteStartElement("InterfacesBallance")
            ' WriteRaw inserts each interface fragment without escaping, so GetInterfaceXMLstring
            ' must return well-formed XML or the nested element will be broken.
            For Each ibi As InterfaceBallanceInfo In ConnectMtikObject.MyConnection.InterfaceBallance
                Xw.WriteRaw(GetInterfaceXMLstring(ibi, ConnectMtikObject.MyConnection))
            Next
            Xw.WriteEndElement()

            ' The outer end element closes MikroTikItem. Flush must then push the buffered writer
            ' output into the stream before the stream is read.
            Xw.WriteEndElement()
            Xw.Flush()
            Dim sr As New StreamReader(XMLstream, Enc)
            ' The writer leaves the stream position at the end, so it is reset to 0. Without this
            ' reset, ReadToEnd would return nothing.
            XMLstream.Position = 0
            Dim rettext As String = ""
            ' The four leading spaces indent the element for the enclosing saved document, since
            ' the writer itself does no formatting.
            rettext = "    " & sr.ReadToEnd
            sr.Close()
            XMLstream.Close()
            XMLstream.Dispose()
            XMLstream = Nothing
            sb.Length = 0
            sb = Nothing
            Return rettext
        Catch ex As Exception
            ' The three False arguments are passed as they stand. Execution then reaches the final
            ' Return, which gives "" for any failure.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

End Class
End Namespace
