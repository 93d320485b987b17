Imports System.Threading

Namespace ZentaLia
Partial Class NetReport

    ''' <summary>
    ''' Looks up, in the background, the host names of the given rows of the result list whose
    ''' second column holds an address (through ResolveCache) and writes each found name in its
    ''' place (on the window's thread); the list's repaint timer shows them. Closing the window
    ''' stops it.
    ''' </summary>
    Private Sub Resolve(Indixes() As Integer)
        Dim Items As New List(Of ListViewItem.ListViewSubItem)
        For Each I In Indixes
            If I >= 0 And I < ItemsList.Count Then
                If ItemsList(I).SubItems.Count > 1 Then Items.Add(ItemsList(I).SubItems(1))
            End If
        Next
        If Items.Count = 0 Then Exit Sub
        Dim IPs As New List(Of String)
        For Each Item In Items
            IPs.Add(Item.Text)
        Next
        Dim Trd As New Thread(Sub()
                                  For i = 0 To IPs.Count - 1
                                      If StopAll Then Exit For
                                      Dim Host As String = GetCachedHost(IPs(i), False)
                                      If Host.Length = 0 Then Continue For
                                      Dim Item = Items(i)
                                      Try
                                          If Not IsDisposed Then BeginInvoke(Sub() Item.Text = Host)
                                      Catch
                                      End Try
                                  Next
                              End Sub)
        Trd.IsBackground = True
        Trd.Start()
    End Sub

End Class
End Namespace
