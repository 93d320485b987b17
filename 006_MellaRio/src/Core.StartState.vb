Partial Module Core
    ''' <summary>
    ''' The console's folder, ended by a path separator (the installer window looks for its
    ''' package there).
    ''' </summary>
    Friend ExecutablePath As String = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar
    ''' <summary>
    ''' A quiet start shows no error window (ErrBox); the console always starts with its windows.
    ''' </summary>
    Friend QUIET_START As Boolean

    ''' <summary>
    ''' Puts a text on the clipboard from its own STA thread (CopyToClipboard).
    ''' </summary>
    Friend Class ClipboardClass
        Private ReadOnly Text As String

        Friend Sub New(Text_ As String)
            Text = Text_
        End Sub

        Friend Sub Go()
            Try
                Clipboard.SetText(Text)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
        End Sub
    End Class
End Module
