''' <summary>
''' Viewer of the server's RTF messages. Every message received in this run is kept, newest first;
''' SetRTF("") shows the earlier ones.
''' </summary>
Public Class MikroRTFmsg
    Private Shared Messages As New List(Of String)

    Public Sub SetRTF(ByVal RTF As String)
        If RTF.Length > 0 Then Messages.Insert(0, RTF)
        RTFBox.Clear()
        For Each Msg As String In Messages
            RTFBox.Select(RTFBox.TextLength, 0)
            RTFBox.SelectedRtf = Msg
        Next
        RTFBox.Select(0, 0)
    End Sub
End Class
