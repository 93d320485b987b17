' The Windows calls (user32) of the windows both consoles share, answered outside Windows from the
' program's own forms; the server program (003_ZentaLia) links this piece, where (Mikrotik) the
' module stands in the ZentaLia namespace.
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Module Core_Unix
    ''' <summary>
    ''' The foreground window: the handle of the program's active form, the one that holds the
    ''' keyboard focus (Mono's Form.ActiveForm waits for the window manager, which leaves a borderless
    ''' menu window just shown out); while a mouse button is held, the form under the pointer (a
    ''' click elsewhere takes no focus from a menu window); zero when none of its forms has it.
    ''' </summary>
    Friend Function ActiveFormHandle() As IntPtr
        If Control.MouseButtons <> MouseButtons.None Then
            For Each F As Form In Application.OpenForms.Cast(Of Form).Reverse
                If F.Visible AndAlso F.Bounds.Contains(Control.MousePosition) Then Return F.Handle
            Next
            Return IntPtr.Zero
        End If
        For Each F As Form In Application.OpenForms
            If F.ContainsFocus Then Return F.Handle
        Next
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' The screen rectangle of the control or form of this handle as user32 gives it: left and top
    ''' in X and Y, right and bottom in Width and Height; 0 for a handle of no control.
    ''' </summary>
    Friend Function WindowRect(ByVal hWnd As IntPtr, ByRef lpRect As Rectangle) As Integer
        Dim C As Control = Control.FromHandle(hWnd)
        If IsNothing(C) Then Return 0
        Dim R As Rectangle = If(IsNothing(C.Parent), C.Bounds, C.Parent.RectangleToScreen(C.Bounds))
        lpRect = New Rectangle(R.Left, R.Top, R.Right, R.Bottom)
        Return 1
    End Function
End Module
#If Mikrotik Then
End Namespace
#End If
