Namespace ZentaLia
Partial Class NetReport

    ''' <summary>
    ''' Empties the list of client GUIDs (USR) the report fills while it is built. A finished build
    ''' leaves USR as Nothing, so a new list is made then.
    ''' </summary>
    Private Sub ClearGUIDBuffer()
        If IsNothing(USR) Then
            USR = New List(Of String)
        Else
            USR.Clear()
        End If
    End Sub

End Class
End Namespace
