Imports System.Windows.Forms
Namespace ZentaLia
''' <summary>
''' Drop-down list of suggestions for an AddUsr form, shown in virtual mode so rows are built from
''' MyItems on demand. Tag holds the input control it serves; it gets focus back and is passed to
''' CloseAutoSyntax.
''' </summary>
Friend Class AutoSyntax
    Friend MyItems As New List(Of String)
    Friend BackLink As AddUsr

    ''' <summary>
    ''' Runs every 10 ms from creation. The list hides as soon as the foreground window is neither
    ''' this list nor BackLink, so it never lingers over another window.
    ''' </summary>
    Private Sub HideTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        On Error Resume Next
        If Me.Visible = True Then
            Dim MYHWND As IntPtr = GetForegroundWindow()
            If (Me.Handle <> MYHWND) And (BackLink.Handle <> MYHWND) Then
                Me.Visible = False
            End If
        End If
    End Sub

    Private Sub AutoSyntax_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        ' From 17 rows on, the list is taken to scroll, so 25 px are left for the scroll bar
        ' instead of 5. On the 300 px form this gives 275 or 295.
        SyntaxBox.Columns(0).Width = If(SyntaxBox.VirtualListSize >= 17, Me.Width - 25, Me.Width - 5)
    End Sub

 
    Private Sub SyntaxBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyntaxBox.Click
        BackLink.CloseAutoSyntax(Me.Tag)
    End Sub

    Private Sub SyntaxBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SyntaxBox.KeyDown
        If e.KeyCode = Keys.Up Then
            If SyntaxBox.SelectedIndices.Count > 0 Then
                ' Up on the first row hands focus back to the input control instead of leaving the
                ' list.
                If SyntaxBox.SelectedIndices(0) = 0 Then
                    Me.Tag.Focus()
                End If
            End If

        Else
            ' Enter and Space pick the row as a click does. The Click handler gets Me and Nothing
            ' here, so it must not rely on its arguments.
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
                Me.SyntaxBox_Click(Me, Nothing)
            End If

            If e.KeyCode = Keys.Escape Then
                Me.Visible = False
            End If
        End If

    End Sub

    Private Sub SyntaxBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SyntaxBox.KeyUp


    End Sub

    Private Sub SyntaxBox_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles SyntaxBox.RetrieveVirtualItem
        Try
            ' If VirtualListSize runs past MyItems, the row shows blank instead of throwing while
            ' the list paints.
            e.Item = New ListViewItem(MyItems(e.ItemIndex))
        Catch ex As Exception
            e.Item = New ListViewItem("")
        End Try
    End Sub

    Private Sub AutoSyntax_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub

    Private Sub SyntaxBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SyntaxBox.SelectedIndexChanged

    End Sub
End Class
End Namespace
