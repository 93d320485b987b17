' Keeps a message text and its MsgBox style together, so the message can be prepared now and shown
' later by Show.
Imports System.Windows.Forms

Namespace ZentaLia
    Class BG_Message
        Friend Msg As String = ""
        Friend MsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Information
        Public Sub New(_Msg As String, _MsgBoxStyle As MsgBoxStyle)
            Msg = _Msg
            MsgBoxStyle = _MsgBoxStyle
        End Sub
        Friend Sub Show()
            MsgBox(Msg, MsgBoxStyle)
        End Sub
    End Class

End Namespace
