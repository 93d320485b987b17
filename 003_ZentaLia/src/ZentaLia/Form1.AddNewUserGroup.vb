' Validates the fields of a user-adding form before they are accepted. The checks run only while
' UserFrame is enabled and rely on fields already coloured Bad_Data_Color. Name, login, IP and
' password are checked in that order, and the first problem shows a message from Core.Strings,
' selects that box and returns False.
Imports ZentaLia
Namespace ZentaLia
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    Friend Property SelectedUsers() As System.Collections.Generic.List(Of User)
        Get
            Return _SelectedUsers
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of User))
            _SelectedUsers = value
        End Set
    End Property
    Public Function CheckInput() As Boolean
        ' Runtime errors are not raised to the caller, and execution resumes at the following
        ' statement.
        On Error Resume Next
        If UserFrame.Enabled Then
            ' Most checks also require the form to be visible, so a hidden form passes them.
            If NameText.Text.Length = 0 And Me.Visible = True Then
                MsgBox(Core.Strings.Item(8), MsgBoxStyle.Exclamation) : Me.NameText.SelectAll() : Me.NameText.Select() : Return False
            ElseIf Me.NameText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                ' The length separates a too-short entry from a wrong one, so a flagged two-letter
                ' name like "ab" gets message 298.
                If Me.NameText.Text.Length >= 3 Then
                    MsgBox(Core.Strings.Item(297), MsgBoxStyle.Exclamation) 'неправильное имя
                Else
                    MsgBox(Core.Strings.Item(298), MsgBoxStyle.Exclamation) 'Имя должно состоять из 3-х и более символов
                End If
                Me.NameText.SelectAll() : Me.NameText.Select() : Return False
            ElseIf Me.LoginText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                If Me.LoginText.Text.Length >= 3 Then
                    MsgBox(Core.Strings.Item(299), MsgBoxStyle.Exclamation) 'неправильный логин
                Else
                    MsgBox(Core.Strings.Item(298), MsgBoxStyle.Exclamation) 'Имя должно состоять из 3-х и более символов
                End If
                Me.LoginText.SelectAll() : Me.LoginText.Select() : Return False
            ElseIf Me.IpText.Text.Length > 0 Then
                If Me.IpText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                    MsgBox(Core.Strings.Item(300), MsgBoxStyle.Exclamation) 'неправильный ip
                    Me.IpText.SelectAll() : Me.IpText.Select() : Return False
                End If
            End If
            If Me.PassText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                MsgBox(Core.Strings.Item(301), MsgBoxStyle.Exclamation) 'неправильный пароль
                Me.PassText.SelectAll() : Me.PassText.Select() : Return False
            ElseIf MyParams.UseAgent Or Me.DialIn_.SelectedIndex > 0 Then

            ElseIf Me.IpText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                ' A user lookup by this IP decides between the already-used message and the
                ' bad-address message.
                If Not IsNothing(FindUserFromIP_old(Me.IpText.Text, 0L, Nothing, Nothing, -1, False)) Then
                    MsgBox(Core.Strings.Item(9), MsgBoxStyle.Exclamation) 'Этот Ip уже используется
                Else
                    MsgBox(Core.Strings.Item(10), MsgBoxStyle.Exclamation) 'Неправильный ip адрес
                End If
                Me.IpText.SelectAll() : Me.IpText.Select() : Return False
            End If
        End If
        ' Also reached when UserFrame is disabled.
        Return True
    End Function
End Class
End Namespace
