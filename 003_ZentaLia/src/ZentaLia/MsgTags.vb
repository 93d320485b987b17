' Shows a window of clickable labels whose text is inserted into a text box on another form. The
' caller must assign ParentTextBox before any label is clicked. Clicking a label inserts its text
' at that box's caret, keeps the previous selection and returns focus to the box. Hovering over a
' label makes it bold and underlined, and leaving it makes it bold only. Button1 and OKButton both
' just close the form.
Namespace ZentaLia
Public Class MsgTags

    ''' <summary>
    ''' Target of every insertion. If it is Nothing, the click handler's Try block catches the
    ''' resulting exception and the click has no effect.
    ''' </summary>
    Friend ParentTextBox As TextBox

    ''' <summary>
    ''' Button1 and OKButton behave the same way: each closes this form and leaves ParentTextBox as
    ''' it is.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub MsgTags_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Single click handler for all fifteen inserting labels, including Label2 and Label6, which
    ''' have no hover styling. sender.Text is late bound, so any sender that has a Text member
    ''' works.
    ''' </summary>
    Private Sub Label15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label25.Click, Label24.Click, Label23.Click, Label22.Click, Label21.Click, Label20.Click, Label19.Click, Label18.Click, Label17.Click, Label16.Click, Label15.Click, Label2.Click, Label3.Click, Label4.Click, Label6.Click
        ' If any step throws, the remaining steps are skipped and no message is shown. Steps
        ' already done, such as collapsing the selection, are not undone.
        Try
            ' The caret and selection length are saved first, because the steps below overwrite
            ' both.
            Dim x As Integer = ParentTextBox.SelectionStart
            Dim y As Integer = ParentTextBox.SelectionLength
            ' Collapsing the selection makes the next line insert text rather than replace it. For
            ' example, with "abcd", start 1 and length 2 ("bc"), inserting "XY" gives "aXYbcd".
            ParentTextBox.SelectionLength = 0
            ParentTextBox.SelectedText = sender.text
            ' Moves the start past the inserted text. In the example, 1 + 2 = 3, and with length 2
            ' the selection is "bc" again.
            ParentTextBox.SelectionStart = x + sender.text.ToString.Length
            ParentTextBox.SelectionLength = y
            ' The text box receives focus after the label click, so the user can keep typing at
            ' the new caret position.
            ParentTextBox.Parent.Focus()
            ParentTextBox.Focus()
        Catch ex As Exception


        End Try
    End Sub
    ''' <summary>
    ''' Builds a new Font from the label's current one with Bold and Underline set. Hover handlers
    ''' for the other labels forward here with their own sender.
    ''' </summary>
    Private Sub Label15_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label15.MouseHover
        CType(sender, Label).Font = New Font(CType(sender, Label).Font, FontStyle.Bold Or FontStyle.Underline)
    End Sub
    ''' <summary>
    ''' Each of these small handlers just forwards to the Label15 handler, so changes to the hover
    ''' style belong there.
    ''' </summary>
    Private Sub Label16_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label16.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label17_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label17.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label18_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label18.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label19_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label19.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label20_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label20.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label21_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label21.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label22_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label22.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label23_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label23.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label24_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label24.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label25_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label25.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    ''' <summary>
    ''' Sets the style to Bold alone, which removes the underline and any other style the font had,
    ''' such as italic.
    ''' </summary>
    Private Sub Label15_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label15.MouseLeave
        CType(sender, Label).Font = New Font(CType(sender, Label).Font, FontStyle.Bold)
    End Sub
    Private Sub Label16_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label16.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label17_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label17.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label18_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label18.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label19_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label19.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label20_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label20.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label21_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label21.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label22_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label22.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label23_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label23.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label24_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label24.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label25_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label25.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub
    ''' <summary>
    ''' Label3 and Label4 share the same hover and leave styling. Their clicks also reach the
    ''' inserting handler through its Handles list.
    ''' </summary>
    Private Sub Label3_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label3_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub

    Private Sub Label4_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.MouseHover
        Label15_MouseHover(sender, e)
    End Sub
    Private Sub Label4_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.MouseLeave
        Label15_MouseLeave(sender, e)
    End Sub
End Class
End Namespace
