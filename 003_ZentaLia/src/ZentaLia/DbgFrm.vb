Namespace ZentaLia
''' <summary>
''' Shows a script variable, with one row per array element: index, then value. BackLink is the
''' AddScript editor that receives this window's keystrokes.
''' </summary>
Friend Class DbgFrm
    Friend BackLink As AddScript
    Friend MyVar

    ''' <summary>
    ''' Only an array changes the row count, one more than the upper bound of dimension 1. Any other
    ''' value still replaces MyVar but keeps the previous count.
    ''' </summary>
    Friend Sub SetVariable(ByVal _MyVar)
        ArrayList.BeginUpdate()
        If IsArray(_MyVar) Then
            ArrayList.VirtualListSize = UBound(_MyVar, 1) + 1
        End If
        MyVar = _MyVar
        ArrayList.EndUpdate()
    End Sub

    Private Sub VariableName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariableName.Click

    End Sub

    Private Sub VariableName_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VariableName.SizeChanged
        ' Keeps the value label just right of the name label whenever the name's width changes.
        VariableValue.Left = VariableName.Left + VariableName.Width
    End Sub

    Private Sub VariableName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VariableName.TextChanged

    End Sub

    Private Sub DbgFrm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    Private Sub DbgFrm_BackgroundImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackgroundImageChanged

    End Sub

    Private Sub DbgFrm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Key presses here go to the script editor's handler, so its shortcuts still work while
        ' this window has focus.
        BackLink.ScriptText_KeyUp(BackLink.ScriptText, e)
    End Sub

    Private Sub DbgFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        VariableValue.Text = ""
        VariableName.Text = ""
    End Sub

    Private Sub DbgFrm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub

    Private Sub DbgFrm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Done once the form is shown, when the list's handle exists.
        EnableDoubleBuffer(ArrayList)
    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows.
        Me.InitializeComponent()


        ' Добавьте все инициализирующие действия после вызова метода InitializeComponent().
    End Sub

    Private Sub ArrayList_KeyUp(sender As Object, e As KeyEventArgs) Handles ArrayList.KeyUp
        BackLink.ScriptText_KeyUp(BackLink.ScriptText, e)
    End Sub

    Private Sub ArrayList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles ArrayList.RetrieveVirtualItem
        On Error Resume Next
        Dim ThisItem As New ListViewItem(CStr(e.ItemIndex))
        Dim NewSbItm As ListViewItem.ListViewSubItem
        Dim MyStr As String = ""
        ' Surrounding double quotes are trimmed, so "abc" shows as abc. If the element can't be
        ' read, the value column stays empty.
        MyStr = MyVar(e.ItemIndex).ToString.Trim(""""c)
        NewSbItm = New ListViewItem.ListViewSubItem(ThisItem, MyStr)
        ThisItem.SubItems.Add(NewSbItm)
        e.Item = ThisItem
    End Sub

    Private Sub ArrayList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ArrayList.SelectedIndexChanged

    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub КопироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КопироватьToolStripMenuItem.Click
        On Error Resume Next
        If ArrayList.SelectedIndices.Count > 0 Then
            ' Clearing first matters because SetText throws on an empty string. An empty value
            ' therefore just leaves the clipboard empty.
            Clipboard.Clear()
            ' Copies the value column of the first selected row, never the index.
            Clipboard.SetText(ArrayList.Items(ArrayList.SelectedIndices(0)).SubItems(1).Text)
        End If
    End Sub
End Class
End Namespace
