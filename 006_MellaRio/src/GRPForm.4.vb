Partial Class GRPForm
    ''' <summary>
    ''' The services tab lists the client services, then the delayed fees, turbos and reservings
    ''' (the four kinds ServicesList_RetrieveVirtualItem draws); every row starts with its user
    ''' counts unread (-1).
    ''' </summary>
    Private Sub GRPForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsNothing(UsrsList) Then UsrsList = New List(Of User)
        MyServices = New List(Of Object)
        MyServices.AddRange(MyParams.ClientServices)
        MyServices.AddRange(MyParams.DelayedPays)
        MyServices.AddRange(MyParams.Turbos)
        MyServices.AddRange(MyParams.Reservings)
        Dim n = MyServices.Count
        ReDim ServicesLayoutList(n), UsersOnServices(n), UsersOnServices2(n), SVC_TMP(n), GlobalServicesState(n), GlobalServicesColor(n), GlobalDrawedCheckBoxes(n)
        For i = 0 To n - 1
            ServicesLayoutList(i) = i
            UsersOnServices(i) = -1
            UsersOnServices2(i) = -1
        Next
    End Sub

    Private Sub GRPForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
        ServicesList.Refresh()
    End Sub
End Class
