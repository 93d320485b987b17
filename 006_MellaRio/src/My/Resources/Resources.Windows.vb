' The images the linked 003 windows of the main window's menus (the message to the agent, the
' logs) name as My.Resources.Resources.X: read from the console's resources by name, Nothing where
' it has none.
Namespace My.Resources

    Partial Friend Module Resources

        Private Function GetImage(Name As String) As System.Drawing.Bitmap
            Return TryCast(ResourceManager.GetObject(Name, resourceCulture), System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property Color As System.Drawing.Bitmap
            Get
                Return GetImage("Color")
            End Get
        End Property

        Friend ReadOnly Property Left As System.Drawing.Bitmap
            Get
                Return GetImage("Left")
            End Get
        End Property

        Friend ReadOnly Property Center As System.Drawing.Bitmap
            Get
                Return GetImage("Center")
            End Get
        End Property

        Friend ReadOnly Property Right As System.Drawing.Bitmap
            Get
                Return GetImage("Right")
            End Get
        End Property

        Friend ReadOnly Property inline_image_9231 As System.Drawing.Bitmap
            Get
                Return GetImage("inline_image_9231")
            End Get
        End Property

        Friend ReadOnly Property page_2_copy_6168 As System.Drawing.Bitmap
            Get
                Return GetImage("page_2_copy_6168")
            End Get
        End Property

        Friend ReadOnly Property page_paste_5993 As System.Drawing.Bitmap
            Get
                Return GetImage("page_paste_5993")
            End Get
        End Property

        Friend ReadOnly Property cut_6573 As System.Drawing.Bitmap
            Get
                Return GetImage("cut_6573")
            End Get
        End Property

        Friend ReadOnly Property FontBold16 As System.Drawing.Bitmap
            Get
                Return GetImage("FontBold16")
            End Get
        End Property

        Friend ReadOnly Property FontSlope16 As System.Drawing.Bitmap
            Get
                Return GetImage("FontSlope16")
            End Get
        End Property

        Friend ReadOnly Property FontUnderline16 As System.Drawing.Bitmap
            Get
                Return GetImage("FontUnderline16")
            End Get
        End Property

        Friend ReadOnly Property r16 As System.Drawing.Bitmap
            Get
                Return GetImage("r16")
            End Get
        End Property

        Friend ReadOnly Property Left16 As System.Drawing.Bitmap
            Get
                Return GetImage("Left16")
            End Get
        End Property

        Friend ReadOnly Property Center16 As System.Drawing.Bitmap
            Get
                Return GetImage("Center16")
            End Get
        End Property

        Friend ReadOnly Property Right16 As System.Drawing.Bitmap
            Get
                Return GetImage("Right16")
            End Get
        End Property

        Friend ReadOnly Property clock4_9203 As System.Drawing.Bitmap
            Get
                Return GetImage("clock4_9203")
            End Get
        End Property

        Friend ReadOnly Property stock_slide_showhide As System.Drawing.Bitmap
            Get
                Return GetImage("stock_slide_showhide")
            End Get
        End Property

    End Module

End Namespace
