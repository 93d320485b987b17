Namespace ZentaLia
Partial Friend Class MikroTik
    Implements IDisposable

    ''' <summary>
    ''' Closes the connection at the end of a Using block.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class
End Namespace
