' The images the SMS log and SMS settings windows' designers (006_MellaRio/src/SMSstat.Designer.vb,
' SMSConfig.Designer.vb) name as My.Resources.Resources.X, read from this program's own resources
' by name.
Namespace My.Resources

    Partial Friend Module Resources

        ''' <summary>
        ''' The image of that name in the program's resources, or Nothing when it has none.
        ''' </summary>
        Private Function GetImage(Name As String) As System.Drawing.Bitmap
            Return TryCast(ResourceManager.GetObject(Name), System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property resend As System.Drawing.Bitmap
            Get
                Return GetImage("resend")
            End Get
        End Property

        Friend ReadOnly Property edit9 As System.Drawing.Bitmap
            Get
                Return GetImage("edit9")
            End Get
        End Property

        Friend ReadOnly Property family As System.Drawing.Bitmap
            Get
                Return GetImage("family")
            End Get
        End Property

        Friend ReadOnly Property calendar_left As System.Drawing.Bitmap
            Get
                Return GetImage("calendar_left")
            End Get
        End Property

        Friend ReadOnly Property clock4 As System.Drawing.Bitmap
            Get
                Return GetImage("clock4")
            End Get
        End Property

        Friend ReadOnly Property rus_s As System.Drawing.Bitmap
            Get
                Return GetImage("rus_s")
            End Get
        End Property

        Friend ReadOnly Property eng_s As System.Drawing.Bitmap
            Get
                Return GetImage("eng_s")
            End Get
        End Property

        Friend ReadOnly Property ukr_s As System.Drawing.Bitmap
            Get
                Return GetImage("ukr_s")
            End Get
        End Property

        Friend ReadOnly Property kaz_s2 As System.Drawing.Bitmap
            Get
                Return GetImage("kaz_s2")
            End Get
        End Property

        Friend ReadOnly Property uz_s2 As System.Drawing.Bitmap
            Get
                Return GetImage("uz_s2")
            End Get
        End Property

        Friend ReadOnly Property greek_s As System.Drawing.Bitmap
            Get
                Return GetImage("greek_s")
            End Get
        End Property

        Friend ReadOnly Property rom_s As System.Drawing.Bitmap
            Get
                Return GetImage("rom_s")
            End Get
        End Property

        Friend ReadOnly Property hay_s As System.Drawing.Bitmap
            Get
                Return GetImage("hay_s")
            End Get
        End Property

    End Module

End Namespace
