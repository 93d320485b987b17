' Groups a text with a list of telephone numbers, both starting empty.
Imports System.Collections.Generic

Namespace ZentaLia
Class SMS_RequesInfo
    Public TelNumbers As New List(Of String)
    Public Text As String = ""
End Class
End Namespace
