' The image the runtime installer window (linked from 005_SelriVio/src/NetInstall.vb) names as
' My.Resources.dot_net_32, read from this program's own resources by name.
Namespace My.Resources

    Partial Friend Module Resources

        ''' <summary>
        ''' The image of that name in the program's resources, or Nothing when it has none.
        ''' </summary>
        Friend ReadOnly Property dot_net_32 As System.Drawing.Bitmap
            Get
                Return TryCast(ResourceManager.GetObject("dot_net_32"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
