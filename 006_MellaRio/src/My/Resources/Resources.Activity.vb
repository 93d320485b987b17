' The images the activity window and its traffic report name (My.Resources.X and
' Global.My.Resources.Resources.X): read from the console's resources by name, Nothing where it
' has none.
Namespace My.Resources

    Partial Friend Module Resources

        Friend ReadOnly Property filter_enabled As System.Drawing.Bitmap
            Get
                Return GetImage("filter_enabled")
            End Get
        End Property

        Friend ReadOnly Property help As System.Drawing.Bitmap
            Get
                Return GetImage("help")
            End Get
        End Property

        Friend ReadOnly Property package_network_8127 As System.Drawing.Bitmap
            Get
                Return GetImage("package_network_8127")
            End Get
        End Property

    End Module

End Namespace

Namespace Global.My.Resources

    Partial Friend Module Resources

        Friend ReadOnly Property help As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.help
            End Get
        End Property

        Friend ReadOnly Property package_network_8127 As System.Drawing.Bitmap
            Get
                Return Global.MellaRio.My.Resources.Resources.package_network_8127
            End Get
        End Property

    End Module

End Namespace
