' Serializes one router connection's settings into a standalone XML fragment: a single
' MikroTikItem element that carries every setting as an attribute and holds a nested
' InterfacesBallance element. GetMikrotikXMLstring reads from the MyConnection settings object,
' the MTik version and the ServerIPList of the passed MikroTikObjects. It writes into an in-memory
' stream, reads the stream back as text with the same Enc encoding, and returns it. Per-interface
' XML comes from GetInterfaceXMLstring and is spliced in unescaped. Any exception is logged
' through ErrorToLog, and the caller then receives an empty string.
Imports System.Xml
Imports MySQLscripts

Namespace ZentaLia
Partial Class SaveLoadCore3

    Friend Function GetMikrotikXMLstring(ConnectMtikObject As MikroTikObjects) As String
        Try
            Dim mStream As New System.IO.MemoryStream()
            ' No WriteStartDocument call is made, so the output has no XML declaration, only the
            ' MikroTikItem element. Enc must match the encoding used for the StreamReader below,
            ' or the bytes would decode wrongly.
            Dim writer As New XmlTextWriter(mStream, Enc)
            writer.WriteStartElement("MikroTikItem")
            writer.WriteAttributeString("GUID", ConnectMtikObject.MyConnection.GUID)
            writer.WriteAttributeString("ConnectionName", ConnectMtikObject.MyConnection.ConnectionName)
            ' Boolean settings are passed through Int before writing. Whatever reads this XML back
            ' must turn these numeric strings back into booleans.
            writer.WriteAttributeString("Enabled", Int(ConnectMtikObject.MyConnection.Enabled))
            writer.WriteAttributeString("IP", ConnectMtikObject.MyConnection.IP)
            writer.WriteAttributeString("Port", ConnectMtikObject.MyConnection.Port)
            writer.WriteAttributeString("Login", ConnectMtikObject.MyConnection.Login)
            writer.WriteAttributeString("Comment", ConnectMtikObject.MyConnection.Comment)
            ' The password is stored only in the form returned by Crp.Encrypt, never as the plain
            ' value.
            writer.WriteAttributeString("Pass", Crp.Encrypt(ConnectMtikObject.MyConnection.Pass, False))
            writer.WriteAttributeString("ApiVer", ConnectMtikObject.MyConnection.ApiVer)
            writer.WriteAttributeString("LocationInfo", ConnectMtikObject.MyConnection.LocationInfo)
            ' The Info attribute is written only when both MTik and its Ver object exist, so it
            ' can be absent from the element. It joins the major and minor parts with a dot, so 6
            ' and 48 give "6.48".
            If Not IsNothing(ConnectMtikObject.MTik) Then
                If Not IsNothing(ConnectMtikObject.MTik.Ver) Then writer.WriteAttributeString("Info", ConnectMtikObject.MTik.Ver.MajorVer & "." & ConnectMtikObject.MTik.Ver.MinorVer)
            End If
            ' These lists are joined with "**" through MyJoin, while LinkedTarifs and ServerIPList
            ' below append "**" after every item. For example, items A and B give "A**B**", which
            ' leaves a trailing separator.
            writer.WriteAttributeString("NoBillSimpleQueue", ConnectMtikObject.MyConnection.NoBillSimpleQueue.ToArray.MyJoin("**"))
            writer.WriteAttributeString("InterfacesList", ConnectMtikObject.MyConnection.InterfacesList.ToArray.MyJoin("**"))
            writer.WriteAttributeString("DHCP_Servers", ConnectMtikObject.MyConnection.DHCP_Servers.ToArray.MyJoin("**"))
            Dim sb As New System.Text.StringBuilder()
            For Each i In ConnectMtikObject.MyConnection.LinkedTarifs
                sb.Append(i & "**")
            Next
            writer.WriteAttributeString("LinkedTarifs", sb.ToString)
            writer.WriteAttributeString("PPPprofiles", ConnectMtikObject.MyConnection.PPPprofiles.ToArray.MyJoin("**"))
            ' The same StringBuilder is reused for ServerIPList, so it must be emptied first.
            ' Otherwise the LinkedTarifs text would be prefixed to the server list.
            sb.Length = 0
            For Each i In ConnectMtikObject.ServerIPList
                sb.Append(i & "**")
            Next
            writer.WriteAttributeString("ServerIPList", sb.ToString)
            writer.WriteAttributeString("BlockTarifGUID", ConnectMtikObject.MyConnection.BlockTarifGUID)
            writer.WriteAttributeString("GetTrafficAndSpeedFrom", ConnectMtikObject.MyConnection.GetTrafficAndSpeedFrom)

            writer.WriteAttributeString("UseSimpleQueues", Int(ConnectMtikObject.MyConnection.UseSimpleQueues))
            writer.WriteAttributeString("UsePCQforSimpleQueues", Int(ConnectMtikObject.MyConnection.UsePCQforSimpleQueues))
            writer.WriteAttributeString("SimpleQueuesWithOnlyConnectedUsers", Int(ConnectMtikObject.MyConnection.SimpleQueuesWithOnlyConnectedUsers))
            writer.WriteAttributeString("ProcessPPP", Int(ConnectMtikObject.MyConnection.ProcessPPP))
            writer.WriteAttributeString("ProcessPPP2", Int(ConnectMtikObject.MyConnection.ProcessPPP2))
            writer.WriteAttributeString("NoSendOthersLimitsDown", Int(ConnectMtikObject.MyConnection.NoSendOthersLimitsDown))
            writer.WriteAttributeString("CreateNATrules", Int(ConnectMtikObject.MyConnection.CreateNATrules))
            writer.WriteAttributeString("OtherNAT", Int(ConnectMtikObject.MyConnection.OtherNAT))
            writer.WriteAttributeString("OtherMangle", Int(ConnectMtikObject.MyConnection.OtherMangle))
            writer.WriteAttributeString("OtherFirewall", Int(ConnectMtikObject.MyConnection.OtherFirewall))
            writer.WriteAttributeString("ProcessRoutes", Int(ConnectMtikObject.MyConnection.ProcessRoutes))
            writer.WriteAttributeString("ProcessMangle", Int(ConnectMtikObject.MyConnection.ProcessMangle))
            writer.WriteAttributeString("CreatePPPserv", Int(ConnectMtikObject.MyConnection.CreatePPPserv))
            writer.WriteAttributeString("WriteMACtoHotSpot", Int(ConnectMtikObject.MyConnection.WriteMACtoHotSpot))
            writer.WriteAttributeString("RemoveArchivePPP", Int(ConnectMtikObject.MyConnection.RemoveArchivePPP))
            writer.WriteAttributeString("PoolsInMikroTik", Int(ConnectMtikObject.MyConnection.PoolsInMikroTik))


            writer.WriteAttributeString("MaxPing", ConnectMtikObject.MyConnection.MaxPing)
            writer.WriteAttributeString("PingPacketSize", ConnectMtikObject.MyConnection.PingPacketSize)
            writer.WriteAttributeString("PingHosts", ConnectMtikObject.MyConnection.PingHosts)
            writer.WriteAttributeString("PingCheckInterval", ConnectMtikObject.MyConnection.CheckInterval)
            writer.WriteAttributeString("UseOthersFirewall", Int(ConnectMtikObject.MyConnection.UseFirewall))
            writer.WriteAttributeString("ReadIPFromDHCP", Int(ConnectMtikObject.MyConnection.ReadIPFromDHCP))
            writer.WriteAttributeString("ReadARPFromList", Int(ConnectMtikObject.MyConnection.ReadARPFromList))
            writer.WriteAttributeString("AlwaysDynamicAdrLists", Int(ConnectMtikObject.MyConnection.AlwaysDynamicAdrLists))
            writer.WriteAttributeString("ReadHotspot", Int(ConnectMtikObject.MyConnection.ReadHotspot))
            writer.WriteAttributeString("HotSpotIP", ConnectMtikObject.MyConnection.HotSpotIP)
            writer.WriteAttributeString("UseHotSpotRedirect", Int(ConnectMtikObject.MyConnection.UseHotSpotRedirect))
            writer.WriteAttributeString("ProcessUserManager", Int(ConnectMtikObject.MyConnection.ProcessUserManager))
            Dim sbum As New System.Text.StringBuilder
            ' Items are joined with "|+|", and the final three characters are then cut off. For
            ' example, "a" and "b" give "a|+|a|+|" trimmed to "a|+|b". An empty collection leaves
            ' the length at zero, so nothing is trimmed.
            For Each S As String In ConnectMtikObject.MyConnection.UserManagerCustomers
                sbum.Append(S & "|+|")
            Next
            If sbum.Length > 0 Then sbum.Length -= 3
            writer.WriteAttributeString("UserManagerCustomers", sbum.ToString)
            sbum.Clear()
            ' The profiles are enumerated under a lock on the collection itself.
            SyncLock ConnectMtikObject.MyConnection.UserManagerProfiles
                For Each S As String In ConnectMtikObject.MyConnection.UserManagerProfiles
                    sbum.Append(S & "|+|")
                Next
            End SyncLock
            If sbum.Length > 0 Then sbum.Length -= 3
            writer.WriteAttributeString("UserManagerProfiles", sbum.ToString)
            writer.WriteAttributeString("AfterPayGetOutFromBlockTariff", Int(ConnectMtikObject.MyConnection.AfterPayGetOutFromBlockTariff))
            writer.WriteAttributeString("UseNetFlow", Int(ConnectMtikObject.MyConnection.UseNetFlow))
            writer.WriteAttributeString("NetFlowStatMode", ConnectMtikObject.MyConnection.NetFlowStatMode)
            writer.WriteAttributeString("OnlyStaticPortNetFlow", Int(ConnectMtikObject.MyConnection.OnlyStaticPortNetFlow))
            writer.WriteAttributeString("NoCreateNetFlowTarget", Int(ConnectMtikObject.MyConnection.NoCreateNetFlowTarget))
            sbum.Clear()
            ' Empty interface names are skipped, and the rest are joined with ";", with the
            ' trailing ";" trimmed. For example, "ether1", "" and "ether2" give "ether1;ether2".
            For Each N In ConnectMtikObject.MyConnection.NetFlowInterface
                If N.Length > 0 Then sbum.Append(N & ";")
            Next
            writer.WriteAttributeString("NetFlowInterface", sbum.ToString.TrimEnd(";"))
            writer.WriteAttributeString("NoWriteGetway", Int(ConnectMtikObject.MyConnection.NoWriteGetway))
            writer.WriteAttributeString("UseQueueTree", Int(ConnectMtikObject.MyConnection.UseQueueTree))
            writer.WriteAttributeString("FlowPort", Int(ConnectMtikObject.MyConnection.FlowPort))

            writer.WriteAttributeString("Address_Lists_CreateFor_Tarifs", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Tarifs))
            writer.WriteAttributeString("Address_Lists_CreateFor_Tarifs_OFF", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Tarifs_OFF))

            writer.WriteAttributeString("Address_Lists_CreateFor_Tarifs_Credit", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Tarifs_Credit))
            writer.WriteAttributeString("Address_Lists_CreateFor_Groups", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Groups))

            writer.WriteAttributeString("Address_Lists_CreateFor_Services", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Services))
            writer.WriteAttributeString("Address_Lists_CreateFor_Turbo", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_Turbo))
            writer.WriteAttributeString("Address_Lists_CreateFor_DelayedFee", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_DelayedFee))
            writer.WriteAttributeString("Address_Lists_CreateFor_OFFClients", Int(ConnectMtikObject.MyConnection.Address_Lists_CreateFor_OFFClients))
            writer.WriteAttributeString("SlowMode", Int(ConnectMtikObject.MyConnection.SlowMode))

            sbum.Clear()
            ' The cycle intervals are joined with a single "*", and the last character is removed.
            ' For example, 5 and 10 give "5*10". The loop runs inside a SyncLock on
            ' UserManagerProfiles.
            SyncLock ConnectMtikObject.MyConnection.UserManagerProfiles
                For Each S In ConnectMtikObject.MyConnection.CycleIntervals
                    sbum.Append(S & "*")
                Next
            End SyncLock
            If sbum.Length > 0 Then sbum.Length -= 1
            writer.WriteAttributeString("CycleIntervals", sbum.ToString)
            writer.WriteAttributeString("UseOutBalance", Int(ConnectMtikObject.MyConnection.UseOutBalance))
            writer.WriteAttributeString("AlertWhenWANdown", Int(ConnectMtikObject.MyConnection.AlertWhenWANdown))
            writer.WriteAttributeString("NotificationToMaster", ConnectMtikObject.MyConnection.NotificationToMaster)

            ' TrimEnd("*") strips every trailing asterisk, including any that end the last item
            ' itself, not just one "**" pair.
            sb.Length = 0
            For Each i In ConnectMtikObject.MyConnection.ObjectsForBallancing
                sb.Append(i & "**")
            Next
            writer.WriteAttributeString("ObjectsForBallancing", sb.ToString.TrimEnd("*"))
            writer.WriteAttributeString("CheckAliveOnBallance", Int(ConnectMtikObject.MyConnection.CheckAliveOnBallance))

            ' Every attribute of MikroTikItem has to be written above this line. After a child
            ' element starts, the writer can no longer add attributes to the parent. Any new
            ' setting must therefore be inserted before this point.
            writer.WriteStartElement("InterfacesBallance")
            For Each B In ConnectMtikObject.MyConnection.InterfaceBallance
                ' WriteRaw copies the returned text without escaping or checking it, so
                ' GetInterfaceXMLstring must return well-formed XML. An empty string adds nothing.
                writer.WriteRaw(GetInterfaceXMLstring(B, ConnectMtikObject.MyConnection))
            Next
            ' The first WriteEndElement closes InterfacesBallance and the second closes
            ' MikroTikItem. Removing either would leave the fragment unbalanced.
            writer.WriteEndElement()
            writer.WriteEndElement()
            ' Flush pushes the writer's buffered output into the memory stream. Without it, the
            ' read below could see a partial or empty stream.
            writer.Flush()
            Dim tr As New System.IO.StreamReader(mStream, Enc)
            ' The stream must be rewound before ReadToEnd, because writing left the position at
            ' the end and reading from there would return nothing. This works even though the
            ' reader was created first, since the reader has not read anything yet.
            mStream.Position = 0
            Dim s1 As String = ""
            ' The result is prefixed with four spaces.
            s1 = "    " & tr.ReadToEnd()
            tr.Close()
            mStream.Close()
            mStream.Dispose()
            mStream = Nothing
            sb.Length = 0
            sb = Nothing
            Return s1
        Catch ex As Exception
            ' On failure the error is logged and the method falls through to return an empty
            ' string. Callers cannot tell a failed serialization apart from one that wrote
            ' nothing.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
End Class
End Namespace
