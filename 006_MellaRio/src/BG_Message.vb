''' <summary>
''' Keeps a message text and its box style so Show can later pass both to GetYesOrNo, with
''' DialogResult.OK as the last argument.
''' </summary>
Class BG_Message
    Friend Msg As String = ""
    Friend MsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Information

    Sub New(_Msg As String, _MsgBoxStyle As MsgBoxStyle)
        Msg = _Msg
        MsgBoxStyle = _MsgBoxStyle
    End Sub

    Friend Sub Show()
        GetYesOrNo(Msg, "", MsgBoxStyle, -1, False, DialogResult.OK)
    End Sub
End Class
