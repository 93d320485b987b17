' Windows the console's files declare fields of.

''' <summary>
''' The informer window of the client list.
''' </summary>
Friend Class InfoFRM
    Inherits Form
End Class

''' <summary>
''' The chat window (Core.ChatAI).
''' </summary>
Friend Class ChatMain
    Inherits Form
End Class

''' <summary>
''' The window that adds an extra field to a client card.
''' </summary>
Friend Class AddField
    Inherits Form
End Class
