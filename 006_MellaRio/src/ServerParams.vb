''' <summary>
''' The settings dialogs of the settings window (MyConfig_new) that hold no fields of their own. The
''' window asks the server for a payment system's or service's parameters (GET_Name_PARAMS with a
''' request number, which the dialog keeps in its Tag); the server answers SET_Name_PARAMS, then the
''' WAITER of that number. The dialog shows the answer's fields, a box a field in the answer's
''' order; OK sends them back as SET_Name_PARAMS, which the server's handler of that name reads in
''' the same order, and the console takes them as it took the answer.
''' </summary>
Partial Module Core

    ''' <summary>
    ''' Asks the server for the parameters Name stands for (e.g. ONLINE_PAYMENT_GOROD74) and opens
    ''' a plain dialog that shows them.
    ''' </summary>
    Friend Sub OpenServerParams(Name As String)
        Try
            Dim nnoo As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            SVC_Connector.CMD_Stack.Add($"GET_{Name}_PARAMS{Chr(1)}" & nnoo.ToString)
            Dim frm As New Form With {.Tag = nnoo, .Name = Name, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent}
            AddHandler frm.Shown, Sub() ShowServerParams(frm, Name)
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills Frm with the fields of the server's last SET_Name_PARAMS, once the answer to the
    ''' request in Frm.Tag has come (at once when Tag holds none), and an OK and a Cancel button.
    ''' With no answer there is nothing to send: OK stays off.
    ''' </summary>
    Friend Sub ShowServerParams(Frm As Form, Name As String)
        Try
            Dim Verb As String = "SET_" & Name & "_PARAMS"
            If IsNumeric(Frm.Tag) Then GetWaiter(CLng(Frm.Tag))
            If Frm.IsDisposed Then Exit Sub
            Dim Fields As String() = Nothing
            SyncLock SVC_Connector.LastParams
                SVC_Connector.LastParams.TryGetValue(Verb, Fields)
            End SyncLock
            Dim Grid As New TableLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .ColumnCount = 2}
            Grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
            Grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Dim Boxes As New List(Of TextBox)
            If Not IsNothing(Fields) Then
                For i = 1 To Fields.Length - 1
                    Dim Box As New TextBox With {.Text = Fields(i), .Name = Name & "_" & i, .Dock = DockStyle.Fill}
                    Grid.Controls.Add(New Label With {.Text = CStr(i), .AutoSize = True, .Anchor = AnchorStyles.Left})
                    Grid.Controls.Add(Box)
                    Boxes.Add(Box)
                Next
            End If
            Dim Bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim CancelBtn As New Button With {.Name = "CButton", .Text = Strings(86), .DialogResult = DialogResult.Cancel}
            Dim OkBtn As New Button With {.Name = "OkButtonMain", .Text = Strings(85), .Enabled = Boxes.Count > 0}
            AddHandler OkBtn.Click, Sub()
                                        Dim Parts As New List(Of String) From {Verb}
                                        Parts.AddRange(Boxes.Select(Function(B) B.Text))
                                        SVC_Connector.Send(Verb, Parts.Skip(1).ToArray)
                                        SVC_Connector.Apply(Parts.ToArray)
                                        Frm.DialogResult = DialogResult.OK
                                    End Sub
            Bottom.Controls.Add(CancelBtn)
            Bottom.Controls.Add(OkBtn)
            Frm.SuspendLayout()
            Frm.Controls.Clear()
            Frm.Controls.Add(Grid)
            Frm.Controls.Add(Bottom)
            Frm.AcceptButton = OkBtn
            Frm.CancelButton = CancelBtn
            Frm.ClientSize = New Size(Math.Max(Frm.ClientSize.Width, 400), Math.Min(600, 28 * Boxes.Count + 60))
            Frm.ResumeLayout()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module

Partial Friend Class ServiceConnector

    ''' <summary>
    ''' The last SET_..._PARAMS message of each verb the server sent (verb first), for the settings
    ''' dialogs that show and send back those fields (ShowServerParams).
    ''' </summary>
    Friend LastParams As New Dictionary(Of String, String())

    Private Sub KeepParams(Verb As String, Parts As String())
        If Verb.StartsWith("SET_") AndAlso Verb.EndsWith("_PARAMS") Then
            SyncLock LastParams
                LastParams(Verb) = Parts
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Takes a message the console itself made as if the server had sent it: it is kept and goes
    ''' to its Service_VERB handler.
    ''' </summary>
    Friend Sub Apply(Parts As String())
        Dispatch(Parts(0), Parts)
    End Sub
End Class
