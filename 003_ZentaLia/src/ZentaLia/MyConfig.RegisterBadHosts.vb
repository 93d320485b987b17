Namespace ZentaLia
Partial Class MyConfig

    ''' <summary>
    ''' The blocked-sites register (RegisterBadHosts): whether it is taken, the operator's details
    ''' for the request and how it is read. The button stands beside the routers' control options
    ''' (Button9), the register being an address list the routers block.
    ''' </summary>
    Private Sub Button20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button20.Click
        Using F As New RegisterBadHosts
            F.ShowDialog()
        End Using
    End Sub

End Class
End Namespace
