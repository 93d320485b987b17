' Members of 003_ZentaLia's menu and filter-order windows that the main window's shared pieces
' (MainForm.FilterElements.vb, MainForm.ColumnMenu.vb) use: both consoles build this file.
Namespace ZentaLia

    Partial Friend Class MenuForm

        ''' <summary>
        ''' The window that opened the menu.
        ''' </summary>
        Friend BackLink As Form

        ''' <summary>
        ''' The height the caller keeps under the rows.
        ''' </summary>
        Friend DownDiv As Integer

        ''' <summary>
        ''' Sizes the menu to its rows; CustomPos keeps the place the caller gave it instead of the mouse
        ''' pointer's.
        ''' </summary>
        Friend Sub ProcessSize(ByVal CustomPos As Boolean)
            Me.CustomPos = CustomPos
            ProcessSize()
        End Sub

    End Class

    Partial Public Class FilterConf

        ''' <summary>
        ''' The menu the filter list belongs to.
        ''' </summary>
        Friend ParentMenuForm As MenuForm

        ''' <summary>
        ''' Builds the window's list of filters. The linked window builds its controls, the list
        ''' included, in its constructor, so nothing is left to do here.
        ''' </summary>
        Friend Sub INIT()
        End Sub

    End Class

End Namespace
