Namespace My.Resources
    Partial Friend Module Resources
        ''' <summary>
        ''' The tickets window's mark of an open ticket, under the name the server's console gives it.
        ''' </summary>
        Friend ReadOnly Property badmark_6326() As System.Drawing.Bitmap
            Get
                Return badmark
            End Get
        End Property
    End Module
End Namespace
