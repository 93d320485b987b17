Namespace ZentaLia
Partial Class MT_Controller

    ''' <summary>
    ''' Reads the byte counters of the billing's simple queues on this router and charges each
    ''' client the traffic since the last reading (ProcessMoney). A queue belongs to the client
    ''' whose stored queue ID for this router it carries.
    ''' </summary>
    Protected Friend Sub ReadActive(MyConnection As Settings.Connection, MT_Obj As MikroTikObjects)
        Try
            If Not MyConnection.UseSimpleQueues Then Exit Sub
            Dim ByID As New Dictionary(Of String, User)
            For I As Integer = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray(I)
                If IsNothing(Usr) OrElse Usr.Autorize.IP_MAC.Count = 0 Then Continue For
                Dim QueueID As String = Usr.ActiveState.GetSPDLimID(MyConnection.GUID)
                If QueueID.Length > 0 And Not ByID.ContainsKey(QueueID) Then ByID.Add(QueueID, Usr)
            Next
            If ByID.Count = 0 Then Exit Sub
            MT_Obj.MTik.TemporaryNoWriteAPIlogs = True
            SyncLock MT_Obj.MTik.NetworkLock
                MT_Obj.MTik.Send("/queue/simple/print", False)
                MT_Obj.MTik.Send("=stats=", True)
            End SyncLock
            MT_Obj.MTik.TemporaryNoWriteAPIlogs = False
            Dim Lines As List(Of String) = MT_Obj.MTik.ReadToEnd
            If MT_Obj.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & MT_Obj.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
            For Each Line In Lines
                Dim Q As MTRI = MTstackF.FindParams_SimpleQueue(Line, MT_Obj)
                Dim Usr As User = Nothing
                If IsNothing(Q) OrElse Not ByID.TryGetValue(Q.ID, Usr) Then Continue For
                ProcessMoney(Usr, Q, Usr.Autorize.IP_MAC(0), MyConnection)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

End Class
End Namespace
