' Pings a user's first IP address through a router connection and stores a report in the
' workparams table under the UID given at construction. Go picks the connection, logs in, runs
' nine single-packet pings, and turns each reply line into running totals. The report, or a
' connection-error text, goes through AddToSQLStack; an exception stores "Error!" instead.
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings
Imports System.Text
Imports MySql.Data.MySqlClient
Namespace ZentaLia
Friend Class Ping_BG
    Private U As User
    Private UID As String = ""
    Friend Result As String = ""
    Private Received As Integer = 0
    Private Loss As Integer = 0
    Sub New(ByVal _U As User, ByVal _UID As String)
        U = _U
        UID = _UID
    End Sub
    Friend Sub Go()
        Try
            Dim Content As New Text.StringBuilder
            Dim ExtraText As String = ""
            ' The router of the user's last activity is tried first. Failing that, the list is
            ' walked from its last entry down and the first linked entry is taken, so if entries 0
            ' and 3 are both linked, entry 3 wins.
            Dim M As Connection = FindIndexCore.FindTikIndexFromGUID2(U.ActiveState._LastActivityFromTikGUID)
            If IsNothing(M) Then
                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    If U.Billing.LinkedToTik3(MyParams.ConnectParams(i), False) Then M = MyParams.ConnectParams(i) : Exit For
                Next
            End If
            ' An empty first IP skips the ping and leaves Content empty, so the connection-error
            ' text is stored with no extra detail.
            If U.Autorize.IP_MAC(0).IP.Length < 1 Then
            ElseIf IsNothing(M) = False Then
                Dim MM As MikroTik = New MikroTik(M.GUID) With {.ParentGUID = M.GUID}
                Try
                If IsNothing(MM.ConnectToMikroTik(False)) = False Then
                    If MM.Login(M.Login, M.Pass, False, False) = False Then
                        MM.Close()
                    End If
                End If
                If MM.Connected = False Then
                    ExtraText = MM.ErrText
                Else
                    Content.AppendLine("<b>Ping - " & U.Autorize.Client & " (" & U.Autorize.IP_MAC(0).IP & ")</b>" & "<br><br>")
                    ' Nine rounds, numbered 1 to 9 in the report, each after a 111 ms pause.
                    For i As Integer = 0 To 8
                        Threading.Thread.Sleep(111)
                        MM.Send("/ping", False)
                        MM.Send("=address=" & U.Autorize.IP_MAC(0).IP, False)
                        MM.Send("=size=1024", False)
                        MM.Send("=interval=0.11", False)
                        MM.Send("=count=1", True)

                        Dim Tmp As List(Of String) = MM.ReadToEnd(False, 0, False, False)
                        For Each MyString As String In Tmp
                            Dim MTR As MTRI = MTstackF.FindParams(MyString, Nothing)
                            ' Received and Loss are running sums over all replies: loss 0 then 100
                            ' is shown as 0, then 100.
                            If IsNumeric(MTR.received) Then Received += MTR.received
                            ' Leading zeros are trimmed. A loss made only of zeros becomes empty
                            ' and counts as 0.
                            Dim LossT As String = MTR.packet_loss.TrimStart("0")
                            If IsNumeric(LossT) = False Then LossT = 0
                            Loss += LossT

                            Content.AppendLine(String.Format(Core_Base.Strings(1039).Replace("<b>", "#b#").Replace("</b>", "#/b#"), MTR.Time, MTR.size, Str(i + 1), Received, Loss))
                        Next
                    Next
                    Result = Content.ToString
                End If
                Finally
                    If MM.Connected Then MM.Close()
                End Try
            Else
                Result = Core_Base.Strings(548)
            End If
            Dim Content2 As String = ""
            ' Content is empty whenever no ping ran; otherwise a timestamp from Now closes the
            ' report.
            If Content.Length = 0 Then
                Content.Append("[Connection error!]" & NewLineConst & ExtraText)
                Content2 = Content.ToString.Replace(NewLineConst, "#br#")
            Else
                Content2 = Content.ToString.Replace(NewLineConst, "#br#") & "#br##br##b#" & Core_Base.Strings(517) & ": #/b#" & Now.ToString
            End If
            ' UID and content are both escaped before being placed in the quoted values, and a
            ' Nothing UID becomes an empty string.
            AddToSQLStack(String.Format("INSERT INTO `workparams` VALUES('{0}','{1}');", MySqlHelper.EscapeString(If(UID, "")), MySqlHelper.EscapeString(Content2)), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            AddToSQLStack(String.Format("INSERT INTO `workparams` VALUES('{0}','{1}');", MySqlHelper.EscapeString(If(UID, "")), "Error!"), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
        End Try
    End Sub
End Class
End Namespace
