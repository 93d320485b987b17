Partial Class GRPForm
    ''' <summary>
    ''' The services tab lists the client services, then the delayed fees, turbos and reservings
    ''' (the four kinds ServicesList_RetrieveVirtualItem draws).
    ''' </summary>
    Private Function ServerServices() As List(Of Object)
        Return MyParams.ClientServices.Cast(Of Object).Concat(MyParams.DelayedPays).Concat(MyParams.Turbos).Concat(MyParams.Reservings).ToList
    End Function

    ''' <summary>
    ''' Takes the services the console holds; every row starts with its user counts unread (-1).
    ''' </summary>
    Private Sub TakeServices()
        MyServices = ServerServices()
        Dim n = MyServices.Count
        ReDim ServicesLayoutList(n), UsersOnServices(n), UsersOnServices2(n), SVC_TMP(n), GlobalServicesState(n), GlobalServicesColor(n), GlobalDrawedCheckBoxes(n)
        For i = 0 To n - 1
            ServicesLayoutList(i) = i
            UsersOnServices(i) = -1
            UsersOnServices2(i) = -1
        Next
    End Sub

    Private Sub GRPForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsNothing(UsrsList) Then UsrsList = New List(Of User)
        TakeServices()
        ' The services the one client the window is for has are checked.
        NowCheckedServices = New List(Of Long)
        If UsrsList.Count = 1 Then NowCheckedServices.AddRange(UsrsList(0).Billing.CurServices.ConvertAll(Function(C) C.DstGUID))
        For Each Box As ToolStripTextBox In {SearchBOX1, SearchBOX2, SearchBOX3}
            KeepResourceWidth(Box, GetType(GRPForm))
            Box.Text = Strings(127)
            Box.ForeColor = Color.FromKnownColor(KnownColor.ControlDarkDark)
        Next
        ' The server sends its lists again when they change: the lists follow within a second.
        aTimer = New Timer With {.Interval = 1000, .Enabled = True}
        AddHandler aTimer.Tick, Sub()
                                    If Not MyServices.SequenceEqual(ServerServices()) Then TakeServices() : FillLists()
                                    If TarifsLayoutList.Length <> MyParams.Tarifs.Count Or GroupsLayoutList.Length <> MyParams.Groups.Count Or LansList.VirtualListSize <> MyParams.LansList.Count Or DenyList.VirtualListSize <> MyParams.DenyList.Count Or CardsList.VirtualListSize <> MyParams.SMSCards.Count Or ScriptsList.VirtualListSize <> MyParams.ScriptsList.Count Or TriggersList.VirtualListSize <> MyParams.Triggers.Count Then
                                        If SearchText(SearchBOX1).Length = 0 And SearchText(SearchBOX2).Length = 0 Then FillLists()
                                    End If
                                End Sub
        FillLists()
        ' The page the window opens on does its work as a change to it does (the SMS cards are asked for).
        TabControl1_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub GRPForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
        FillLists()
    End Sub

    Private Sub GRPForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not IsNothing(aTimer) Then aTimer.Dispose()
    End Sub
End Class
