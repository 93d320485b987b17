' Small types of the console that its files declare fields and parameters of.

''' <summary>
''' A client another console has open for editing (SET_TEMP_USERS): its ShortGUID, since when
''' (Unix time) and that console's session.
''' </summary>
Friend Class RecentlyUsers
    Friend GUID As Long
    Friend TimeVal As Long
    Friend SessionID As String = ""
End Class

''' <summary>
''' A client this console has just edited; its own echo from the server is not taken for a
''' change made elsewhere.
''' </summary>
Friend Class RecentlyEditedInfo
    Friend GUID As Long
    Friend Sub New(GUID As Long)
        Me.GUID = GUID
    End Sub
End Class

''' <summary>
''' A client this console has just removed; a user state for it that arrives within ten minutes
''' does not bring it back.
''' </summary>
Friend Class RecentlyDeleted
    Friend GUID As Long
    Friend ActionDate As Date = Now
    Friend Sub New(GUID As Long)
        Me.GUID = GUID
    End Sub
End Class

''' <summary>
''' The shell icon of a file extension, kept so it is looked up once.
''' </summary>
Friend Class IconsAndExtensionsInfo
    Friend Extension As String
    Friend Ico As Icon
    Friend Sub New(Extension As String, Ico As Icon)
        Me.Extension = Extension
        Me.Ico = Ico
    End Sub
End Class

Friend Class HostCacheItem
End Class

Friend Class DNS_Cache_Info
End Class

Friend Class ChangedFieldInfo
End Class

Friend Class Toponyms
End Class

Friend Class ListViewScrollWatcher
End Class

Friend Class ListViewScrollInterceptor
End Class
