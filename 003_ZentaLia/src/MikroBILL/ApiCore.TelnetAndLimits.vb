' Provides script-engine functions: one queues commands on a named telnet connection, and two
' report a client's receive or transmit top limit. Each takes a parameter array whose first value
' is trimmed of spaces and double quotes before lookup. The telnet call returns a Boolean, while
' the limit calls return values wrapped in quotes for the script. Limit lookups search removed
' users when the engine runs from a remove-user trigger.
Imports System.Security.Cryptography.X509Certificates
Imports System.Collections.Concurrent
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ServiceModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports System.Xml.Serialization
Imports MikroBILL.Settings
Imports System.Globalization.CultureInfo
Imports System.Net.Security
Imports MySqlConnector
Imports OpenPop.Mime
Imports OpenPop.Pop3
Imports OpenPop.Common
Imports Connection

Namespace ZentaLia
Partial Module ApiCore

#Region "Scripts"

    Friend Function API_TelnetSend(Params() As String, ByVal SE As ScriptEngine) As Boolean
        'Отправляем данные профилю подключения TELNET (0 - Имя соединения, 1-x команда).
        If Not IsNothing(Params) Then
            If Params.Length >= 2 Then
                ' A negative index means no telnet connection matches the trimmed name, so the
                ' function falls through to return False.
                Dim TelnetGUID = FindTelnetIndex(Params(0).Trim(" "c).Trim(""""c))
                If TelnetGUID > -1 Then
                    'Ищем пользователя для телнет тегов.
                    Dim Var = SE.FindVariable("ClientExt")
                    Dim Usr As User = Nothing
                    ' Tags are substituted only when the script defines ClientExt and it resolves
                    ' to a user; otherwise commands are queued unchanged.
                    If Not IsNothing(Var) Then Usr = FindUSRindex2I2(Var.Value, UsersArray, False, 0, -1, -1)
                    'Отсылаем команду.
                    For I = 1 To Params.Length - 1
                        ' This overwrites the caller's array element with the tag-processed text.
                        If Not IsNothing(Usr) Then Params(I) = ProcessTelnetTags(Usr, Params(I))
                        If Params(I).Length > 0 Then MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.ActionStack.Add(Params(I).Trim(" "c).Trim(""""c))
                    Next
                    ' The result is the connection state at call time, not whether the commands
                    ' ran; commands are queued even when it is disconnected.
                    Return MyParams.MyTelnetConnections(TelnetGUID).TelnetBG.MyTelnet.IsConnected
                End If
            End If
        End If
        Return False
    End Function



    Friend Function API_GetClientLimitRx(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                ' Inside a remove-user trigger the client is looked up in the removed-user list
                ' rather than among active users.
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    ' A TopRx of 512 yields "512", with the quote characters included.
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopRx & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopRx & """"
                End If
            End If
        End If
        ' Missing parameters or an unknown client yield a quoted zero.
        Return """0"""
    End Function

    Friend Function API_GetClientLimitTx(Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim Client = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopTx & """"
                Else
                    Dim Client = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(Client) Then Return """" & Client.Billing.TopTx & """"
                End If
            End If
        End If
        ' Same quoted-zero fallback as the receive variant.
        Return """0"""
    End Function

#End Region

End Module
End Namespace
