' Adds the IP only when it is absent, keeping entries unique. Any exception, such as a null list,
' is logged rather than thrown.
Namespace ZentaLia
Partial Friend Class WebConfig_Writer
    Sub Add_IP(IP As String, SB_IP As List(Of String))
        Try
            If SB_IP.IndexOf(IP) < 0 Then
                SB_IP.Add(IP)
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
