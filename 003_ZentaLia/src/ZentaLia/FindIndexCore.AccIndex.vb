Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' The client's address entry with this accounting index; Nothing when none.
    ''' </summary>
    Friend Function FindAccIndex(USR As User, Acc As Integer) As Settings.IP_MAC_Info
        Try
            For i As Integer = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                If USR.Autorize.IP_MAC.Item(i).Acc_index = Acc Then Return USR.Autorize.IP_MAC.Item(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

End Module
End Namespace
