Imports System.Windows.Forms

''' <summary>
''' The operator's answers to the dialogs a window's handler opens, for the window tests of both
''' consoles (ZentaLia.Tests and MellaRio.Tests link this file): they run from a timer of the
''' window thread while the dialog waits.
''' </summary>
Friend Module WindowAnswers

    ''' <summary>
    ''' Answers the next dialog that opens over the window thread (a window the handler shows
    ''' modally, or a message box when TypeName is "MessageBoxForm"): Act runs on it from a timer
    ''' of the window thread while the dialog waits. Returns what was seen, for the asserts.
    ''' A modal dialog opened over another modal one is answered once the window manager has made
    ''' it the active window (till then Mono's Close ignores it), or after 5 s.
    ''' </summary>
    Friend Function Answer(Of T As Form)(Act As Action(Of T), Optional TypeName As String = Nothing) As List(Of T)
        Dim Seen As New List(Of T)
        Dim Known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim Tm As New Timer With {.Interval = 100}
        Dim Inactive As Integer
        Waiting.Add(Tm)
        AddHandler Tm.Tick, Sub()
                                Dim W As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(X) X.Visible And Not Known.Contains(X) And (TypeName Is Nothing OrElse X.GetType.Name = TypeName))
                                If IsNothing(W) Then Exit Sub
                                Dim Front As Form = Form.ActiveForm
                                If W.Modal AndAlso Front IsNot Nothing AndAlso Front IsNot W AndAlso Front.Modal AndAlso Inactive < 50 Then
                                    Inactive += 1
                                    Exit Sub
                                End If
                                Tm.Stop()
                                Seen.Add(W)
                                Act(W)
                            End Sub
        Tm.Start()
        Return Seen
    End Function

    Private ReadOnly Waiting As New List(Of Timer)

    ''' <summary>
    ''' Stops the answers whose dialog never opened, so that none answers a later test's dialog.
    ''' </summary>
    Friend Sub StopAnswers()
        For Each Tm As Timer In Waiting
            Tm.Dispose()
        Next
        Waiting.Clear()
    End Sub

    ''' <summary>
    ''' Answers the next save dialog (Mono's file dialog form) with FileName, and closes the
    ''' message box that follows it (the "saved" message of an export).
    ''' </summary>
    Friend Sub AnswerSaveDialog(FileName As String)
        Answer(Of Form)(Sub(D)
                            D.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                            Answer(Of Form)(Sub(M) M.Close(), "MessageBoxForm")
                            D.AcceptButton.PerformClick()
                        End Sub, "DialogForm")
    End Sub

    ''' <summary>
    ''' The text of the file Export writes to the temporary file it is given (the file is then
    ''' removed).
    ''' </summary>
    Friend Function ExportedText(Export As Action(Of String)) As String
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath, "export_" & Guid.NewGuid.ToString("N") & ".txt")
        Try
            Export(FileName)
            Return IO.File.ReadAllText(FileName)
        Finally
            If IO.File.Exists(FileName) Then IO.File.Delete(FileName)
        End Try
    End Function

    ''' <summary>
    ''' The filter panel's two conditions, checked: the client is in turbo, the client is on a
    ''' promised payment (the rows the main window's SetFilterData takes).
    ''' </summary>
    Friend Function TurboAndPromiseConditions() As List(Of ListViewItem)
        Return New List(Of ListViewItem) From {
            New ListViewItem("turbo") With {.Tag = "WithTurbo", .Checked = True},
            New ListViewItem("promised") With {.Tag = "WithDelauedFee", .Checked = True}}
    End Function

    ''' <summary>
    ''' Presses a logic item of the filter panel (AND, OR, NOT), refills the list with Fill and
    ''' returns how many rows List then shows.
    ''' </summary>
    Friend Function RowsAfter(Item As ToolStripItem, Fill As Action, List As ListView) As Integer
        Item.PerformClick()
        Fill()
        Return List.VirtualListSize
    End Function
End Module
