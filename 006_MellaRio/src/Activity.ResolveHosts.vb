Imports System.Net
Imports System.Threading

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity

    ''' <summary>
    ''' Looks up, in the background, the host names of the destination addresses of the given rows
    ''' of the connection list (through ResolveCache); the list then shows a resolved name in place
    ''' of the address. Closing the window stops it.
    ''' </summary>
    Private Sub ResolveHosts(Indixes() As Integer)
        Dim IPs As New List(Of String)
        Try
            For Each I In Indixes
                If I < 0 Or I >= ActivityDATA.Count Then Continue For
                Dim IP As String = Split(CType(ActivityDATA(I)(1), MTRI).dst_address.ToString, ":")(0)
                If Not IPs.Contains(IP) Then IPs.Add(IP)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        If IPs.Count = 0 Then Exit Sub
        NowResolving2 = True
        NowResolving3 = True
        Dim Trd As New Thread(Sub()
                                  For Each IP In IPs
                                      If StopAll Or CancelResolve Then Exit For
                                      GetCachedHost(IP, False)
                                  Next
                                  NowResolving2 = False
                                  NowResolving3 = NowResolving
                                  Try
                                      If Not IsDisposed Then BeginInvoke(Sub() ActivityList.Refresh())
                                  Catch
                                  End Try
                              End Sub)
        Trd.IsBackground = True
        Trd.Start()
    End Sub

    ''' <summary>
    ''' Gives the rows of the flow list their host names ("=" and the name, as the list shows
    ''' them): from ResolveCache, and with name resolving on (MyParams.DNSResolve) the addresses
    ''' not in it are looked up, in the background. Reloading or closing the window (StopAll)
    ''' stops it. Given rows (Selected) are looked up whatever MyParams.DNSResolve says.
    ''' </summary>
    Private Sub ResolveHosts2(Optional Selected As FlowStruct2() = Nothing)
        If NowResolving Then Exit Sub
        Dim Rows As FlowStruct2() = If(Selected, FlowDATA2.ToArray)
        If Rows.Length = 0 Then Exit Sub
        Dim OnlyCached As Boolean = Not MyParams.DNSResolve AndAlso IsNothing(Selected)
        NowResolving = True
        NowResolving3 = True
        Dim Trd As New Thread(Sub()
                                  For Each Row In Rows
                                      If StopAll Or CancelResolve Then Exit For
                                      If Row.Port + 32768 = 0 Then Continue For
                                      If Not IsNothing(Row.Host) AndAlso Row.Host.StartsWith("=") Then Continue For
                                      Dim IP As String = New IPAddress(BitConverter.GetBytes(Row.IP)).ToString
                                      Dim Host As String = GetCachedHost(IP, OnlyCached)
                                      If Host.Length > 0 Then Row.Host = "=" & Host
                                  Next
                                  NowResolving = False
                                  NowResolving3 = NowResolving2
                                  Try
                                      If Not IsDisposed Then BeginInvoke(Sub() FlowList.Refresh())
                                  Catch
                                  End Try
                              End Sub)
        Trd.IsBackground = True
        Trd.Start()
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
