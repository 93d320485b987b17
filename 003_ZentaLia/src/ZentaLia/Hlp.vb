Namespace ZentaLia
''' <summary>
''' The help window that F1 opens (HelpProvider); it is shown again when hidden and restored when
''' minimised.
''' </summary>
Friend Class Hlp

    Sub New()
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub Hlp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
