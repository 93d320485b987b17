Namespace ZentaLia
''' <summary>
''' What the console's cashier editing (EditCashierFromLVI) asks of 003's cashier window beside its
''' own controls: the cashier and group being edited, the addresses the cashier may work from, the
''' cashier group panel, the access hours and the list of the console's elements the cashier sees
''' (an unchecked element is hidden from the cashier: HideObjects holds the hash of its key).
''' </summary>
Partial Friend Class AddKassir

    Friend TP As Toponyms
    Friend SQLobj As SQL
    Friend CurCashier As Settings.CashierInfo
    ''' <summary>
    ''' The GUID of the cashier group the cashier belongs to.
    ''' </summary>
    Friend ParentCashierGroup As Long
    Friend Access(6, 23) As Boolean
    Private GroupMode As Boolean

    Friend WithEvents AvailableFrom As New TextBox
    Friend WithEvents GroupPanel As New Panel
    Friend WithEvents Name2 As New TextBox
    Friend WithEvents Comment2 As New TextBox
    Friend WithEvents AvailableFrom2 As New TextBox
    Friend WithEvents ElementsList As New ListView
    Friend WithEvents ExtraPanel As New Panel

    ''' <summary>
    ''' Group mode: the group's name, comment and addresses take the place of the cashier's login.
    ''' The login box follows the group name, so the window's own check of an empty login checks
    ''' the name.
    ''' </summary>
    Friend Sub SetCashierGroupPanel()
        GroupMode = True
        ChaiserLogin.Enabled = False
        ChaiserLogin.Text = Name2.Text
    End Sub

    Private Sub Name2_TextChanged(sender As Object, e As EventArgs) Handles Name2.TextChanged
        If GroupMode Then ChaiserLogin.Text = Name2.Text
    End Sub

    ''' <summary>
    ''' Puts the console's controls in a panel on the right of the window's own ones (which scroll
    ''' in theirs as they did in the window) and fills the elements list.
    ''' </summary>
    Private Sub AddKassir_Console_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            SuspendLayout()
            Dim Body As New Panel With {.Size = ClientSize, .AutoScroll = AutoScroll}
            Dim Own(Controls.Count - 1) As Control
            Controls.CopyTo(Own, 0)
            Body.Controls.AddRange(Own)

            ExtraPanel.Width = 240
            AvailableFrom.Dock = DockStyle.Top
            Name2.Dock = DockStyle.Top
            Comment2.Dock = DockStyle.Top
            AvailableFrom2.Dock = DockStyle.Top
            GroupPanel.Dock = DockStyle.Top
            GroupPanel.Height = Name2.Height * 3
            GroupPanel.Controls.AddRange(New Control() {AvailableFrom2, Comment2, Name2})
            GroupPanel.Visible = GroupMode
            AvailableFrom.Visible = Not GroupMode
            ElementsList.Dock = DockStyle.Fill
            ElementsList.View = View.Details
            ElementsList.CheckBoxes = True
            ElementsList.HeaderStyle = ColumnHeaderStyle.None
            ElementsList.Columns.Add("", 210)
            ExtraPanel.Controls.AddRange(New Control() {ElementsList, GroupPanel, AvailableFrom})

            ClientSize = New Size(ClientSize.Width + ExtraPanel.Width, ClientSize.Height)
            Body.Dock = DockStyle.Fill
            ExtraPanel.Dock = DockStyle.Right
            Controls.Add(Body)
            Controls.Add(ExtraPanel)
            ResumeLayout()

            FillElements()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The elements the console lets a cashier hide, keyed as the console checks them: the client
    ''' list's columns (name plus "_ColumnMain") and context menu items (name plus "_MenuMain"), and
    ''' the menu items checked by name. An element is checked unless the edited cashier hides it.
    ''' </summary>
    Private Sub FillElements()
        Dim Hidden As List(Of ULong) = If(IsNothing(CurCashier), New List(Of ULong), CurCashier.HideObjects)
        ElementsList.BeginUpdate()
        ElementsList.Items.Clear()
        Dim AddElement = Sub(Text As String, Key As String)
                             Dim Itm As ListViewItem = ElementsList.Items.Add(Text)
                             Itm.Tag = Key
                             Itm.Checked = Hidden.IndexOf(GetInt64HashCode(Key)) < 0
                         End Sub
        For Each Col As ColumnInfo In MyParams.Columns
            AddElement(Col.ColumnName, Col.ColumnName & "_ColumnMain")
        Next
        If Not IsNothing(MainFRM) Then
            Dim AddMenu As Action(Of ToolStripMenuItem) = Nothing
            AddMenu = Sub(M As ToolStripMenuItem)
                          AddElement(Trim(M.Text), M.Name & "_MenuMain")
                          For Each Sub_M As ToolStripItem In M.DropDownItems
                              If TypeOf Sub_M Is ToolStripMenuItem Then AddMenu(Sub_M)
                          Next
                      End Sub
            For Each M As ToolStripItem In MainFRM.ContextMenuStrip1.Items
                If TypeOf M Is ToolStripMenuItem Then AddMenu(M)
            Next
        End If
        For Each Key As String In {"EditClientMenu", "AddCashMenu"}
            AddElement(Key, Key)
        Next
        ElementsList.EndUpdate()
    End Sub

End Class
End Namespace
