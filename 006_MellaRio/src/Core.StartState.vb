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

End Module
