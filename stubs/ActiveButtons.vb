' Stand-in for the TheCodeKing.ActiveButtons library (buttons in a window's title bar), which no package
' registry here serves. Only the members the report and message windows call: a plain small borderless
' window owned by the form, kept at the right end of its title bar left of the caption buttons, holds the
' buttons at the positions the caller gives them.

Namespace Global.TheCodeKing.ActiveButtons.Controls

    ''' <summary>
    ''' A title-bar button: an ordinary button.
    ''' </summary>
    Public Class ActiveButton
        Inherits Button
    End Class

    ''' <summary>
    ''' The title-bar buttons of one form.
    ''' </summary>
    Public Interface IActiveMenu
        ReadOnly Property Items As ActiveItemsCollection
        ReadOnly Property ToolTip As ToolTip
    End Interface

    ''' <summary>
    ''' The buttons of a menu; adding one puts it on the menu's window.
    ''' </summary>
    Public Class ActiveItemsCollection
        Inherits ObjectModel.Collection(Of ActiveButton)

        Private ReadOnly Host As ActiveMenu

        Friend Sub New(Host As ActiveMenu)
            Me.Host = Host
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ActiveButton)
            MyBase.InsertItem(index, item)
            Host.AddButton(item)
        End Sub
    End Class

    ''' <summary>
    ''' One menu per form (GetInstance gives the same one again), shown while the form is visible and not
    ''' minimised.
    ''' </summary>
    Public Class ActiveMenu
        Implements IActiveMenu

        Private Shared ReadOnly Menus As New Dictionary(Of Form, ActiveMenu)

        Private ReadOnly Owner As Form
        Private ReadOnly Bar As New Form
        Private ReadOnly _Items As ActiveItemsCollection
        Private ReadOnly _ToolTip As New ToolTip

        Public Shared Function GetInstance(Form As Form) As IActiveMenu
            SyncLock Menus
                Dim M As ActiveMenu = Nothing
                If Not Menus.TryGetValue(Form, M) Then
                    M = New ActiveMenu(Form)
                    Menus.Add(Form, M)
                End If
                Return M
            End SyncLock
        End Function

        Private Sub New(Form As Form)
            Owner = Form
            _Items = New ActiveItemsCollection(Me)
            With Bar
                .FormBorderStyle = FormBorderStyle.None
                .ShowInTaskbar = False
                .StartPosition = FormStartPosition.Manual
                .Size = New Size(1, 1)
                .BackColor = SystemColors.ActiveCaption
            End With
            AddHandler Owner.Move, AddressOf PlaceBar
            AddHandler Owner.Resize, AddressOf PlaceBar
            AddHandler Owner.VisibleChanged, AddressOf PlaceBar
            AddHandler Owner.FormClosed, AddressOf Owner_FormClosed
        End Sub

        Public ReadOnly Property Items As ActiveItemsCollection Implements IActiveMenu.Items
            Get
                Return _Items
            End Get
        End Property

        Public ReadOnly Property ToolTip As ToolTip Implements IActiveMenu.ToolTip
            Get
                Return _ToolTip
            End Get
        End Property

        Friend Sub AddButton(Button As ActiveButton)
            If Not Bar.Controls.Contains(Button) Then
                Bar.Controls.Add(Button)
                AddHandler Button.Resize, AddressOf PlaceBar
                AddHandler Button.Move, AddressOf PlaceBar
            End If
            PlaceBar(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Sizes the window to hold all buttons and puts it at the right of the owner's title bar.
        ''' </summary>
        Private Sub PlaceBar(sender As Object, e As EventArgs)
            If Owner.IsDisposed Then Exit Sub
            Dim W = 1, H = 1
            For Each C As Control In Bar.Controls
                W = Math.Max(W, C.Right)
                H = Math.Max(H, C.Bottom)
            Next
            Bar.Size = New Size(W, H)
            Dim CaptionButtons = SystemInformation.CaptionButtonSize.Width * 3
            Dim Border = SystemInformation.FrameBorderSize.Width
            Bar.Location = New Point(Owner.Right - Border - CaptionButtons - W, Owner.Top + Border + Math.Max(0, (SystemInformation.CaptionHeight - H) \ 2))
            Dim Show = Owner.Visible AndAlso Owner.WindowState <> FormWindowState.Minimized AndAlso Bar.Controls.Count > 0
            If Show And Not Bar.Visible Then
                Bar.Show(Owner)
            ElseIf Not Show And Bar.Visible Then
                Bar.Hide()
            End If
        End Sub

        Private Sub Owner_FormClosed(sender As Object, e As FormClosedEventArgs)
            SyncLock Menus
                Menus.Remove(Owner)
            End SyncLock
            _ToolTip.Dispose()
            Bar.Dispose()
        End Sub
    End Class

End Namespace
