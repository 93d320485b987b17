' Returns the address of the first enabled list entry whose interface name matches, or an empty
' string.
Imports System.Text

Namespace ZentaLia
Partial Class SyncStates

  Public Function GetInterfaceAddress(InterfaceName As String, AdrS As List(Of MTRI)) As String
    Try
      For Each adr In AdrS
        If adr.InterfaceName = InterfaceName Then
          ' Disabled matches are skipped, so a later enabled entry with the same name can still be
          ' returned.
          If Not adr.Disabled Then
            Return adr.address
          End If
        End If
      Next
    Catch ex As Exception
      ' Errors are logged and not rethrown, so callers get the empty string.
      ErrorToLog(ex)
    End Try
    Return ""
  End Function
End Class
End Namespace
