' Adds an address to a list only when it is absent, keeping the list free of duplicates, and
' declares Telnet negotiation byte values.
Namespace ZentaLia
Partial Friend Class WebConfig_Writer
    Public Sub Add_IP(ByVal IP As String, ByVal SB_IP As List(Of String))
        Try
            ' Matching is exact and case-sensitive, and an exception, for example from a Nothing
            ' list, is logged rather than rethrown.
            If SB_IP.IndexOf(IP) < 0 Then
                SB_IP.Add(IP)
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
Friend Enum Verbs As Integer
    WILL = 251
    WONT = 252
    [DO] = 253
    DONT = 254
    IAC = 255
End Enum

Friend Enum Options As Integer
    SGA = 3
End Enum
End Namespace
