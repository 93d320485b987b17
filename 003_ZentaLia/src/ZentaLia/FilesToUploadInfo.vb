Namespace ZentaLia

''' <summary>
''' A client file opened for editing from the client files window: the client, the file's record,
''' the local copy and its write time when it was opened (a later time means it was changed).
''' </summary>
Friend Class FilesToUploadInfo
    Friend Usr As User
    Friend FileInfo As User.PersonalInfo2.UserFilesInfo
    Friend LocalPath As String
    Friend LastWriteTime As Date

    Friend Sub New(Usr_ As User, FileInfo_ As User.PersonalInfo2.UserFilesInfo, LocalPath_ As String, LastWriteTime_ As Date)
        Usr = Usr_
        FileInfo = FileInfo_
        LocalPath = LocalPath_
        LastWriteTime = LastWriteTime_
    End Sub
End Class

End Namespace
