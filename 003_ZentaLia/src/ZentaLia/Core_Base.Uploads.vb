Partial Module Core
    ''' <summary>
    ''' Files copied so far by a web-files upload to a local folder (ProgressForm2), for the
    ''' progress bar.
    ''' </summary>
    Friend FilesCopied As Integer = 0
End Module
