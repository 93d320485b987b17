Imports System.IO

Namespace ZentaLia

Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    Private Sub ToolStripMenuItem22_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem22.Click
        ' Same action as the toolbar button.
        ToolStripButton21_Click_1(Me, Nothing)
    End Sub

    Private Sub ToolStripButton23_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton23.Click
        On Error Resume Next
        If Me.ServicesList.SelectedIndices.Count = 0 Then Exit Sub
        If MsgBox(Strings(407), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Me.ServicesList.BeginUpdate()

            ' Walks the selection from the highest index down (assuming the selected indices
            ' ascend), so that RemoveAt on MyParams.ClientServices does not shift the positions
            ' still to be processed.
            For i As Integer = (Me.ServicesList.SelectedIndices.Count - 1) To 0 Step -1 ' Иду в обратном порядке!
                Dim it = Me.ServicesList.Items(Me.ServicesList.SelectedIndices(i))
                ' ImageIndex gives the row kind. Kinds 0, 1, 5, 6 and 7 use the row position as
                ' the index into MyParams.ClientServices. Kinds 2, 3 and 4 are looked up by the
                ' GUID held in Tag.
                Select Case it.ImageIndex

                    Case 0, 7 ' Клиентский сервис
                        Dim idx = Me.ServicesList.SelectedIndices.Item(i)
                        ' The delete statements are queued before RemoveAt, because both read the
                        ' GUID from the entry that RemoveAt drops.
                        If WEB_20 Then AddToSQLStack("DELETE FROM `services_list` WHERE `id` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        For j = 0 To UsersArray.Count - 1
                            ' Scans each customer's services from the end and stops at the first
                            ' match, so at most one entry per customer is removed for this
                            ' service.
                            For k = (UsersArray(j).Billing.CurServices.Count - 1) To 0 Step -1
                                If UsersArray(j).Billing.CurServices(k).DstGUID = MyParams.ClientServices(idx).GUID Then
                                    UsersArray(j).Billing.CurServices.RemoveAt(k)
                                    Exit For
                                End If
                            Next
                        Next
                        MyParams.ClientServices.RemoveAt(idx)

                    Case 1
                        Dim idx = Me.ServicesList.SelectedIndices.Item(i)
                        If WEB_20 Then AddToSQLStack("DELETE FROM `services_list` WHERE `id` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        For j = 0 To UsersArray.Count - 1
                            For k = (UsersArray(j).Billing.CurServices.Count - 1) To 0 Step -1
                                If UsersArray(j).Billing.CurServices(k).DstGUID = MyParams.ClientServices(idx).GUID Then
                                    UsersArray(j).Billing.CurServices.RemoveAt(k)
                                    Exit For
                                End If
                            Next
                        Next
                        MyParams.ClientServices.RemoveAt(idx)

                    Case 2 ' Турбо
                        ' When no entry matches the GUID, nothing is removed.
                        Dim Info = FindTurboFromGUID(CType(it.Tag, Long))
                        If Not IsNothing(Info) Then MyParams.Turbos.Remove(Info)

                    Case 3 ' отложенный платёж
                        Dim Info = FindDelayedPayFromGUID(CType(it.Tag, Long))
                        If Not IsNothing(Info) Then MyParams.DelayedPays.Remove(Info)

                    Case 4 ' резервирование
                        Dim Info = FindReservationFromGUID(CType(it.Tag, Long))
                        If Not IsNothing(Info) Then MyParams.Reservings.Remove(Info)

                    Case 5
                        Dim idx = Me.ServicesList.SelectedIndices.Item(i)
                        If WEB_20 Then AddToSQLStack("DELETE FROM `services_list` WHERE `id` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        For j = 0 To UsersArray.Count - 1
                            For k = (UsersArray(j).Billing.CurServices.Count - 1) To 0 Step -1
                                If UsersArray(j).Billing.CurServices(k).DstGUID = MyParams.ClientServices(idx).GUID Then
                                    UsersArray(j).Billing.CurServices.RemoveAt(k)
                                    Exit For
                                End If
                            Next
                        Next
                        MyParams.ClientServices.RemoveAt(idx)

                    Case 6
                        Dim idx = Me.ServicesList.SelectedIndices.Item(i)
                        If WEB_20 Then AddToSQLStack("DELETE FROM `services_list` WHERE `id` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CStr(MyParams.ClientServices(idx).GUID) & ";" & vbNewLine, False)
                        For j = 0 To UsersArray.Count - 1
                            For k = (UsersArray(j).Billing.CurServices.Count - 1) To 0 Step -1
                                If UsersArray(j).Billing.CurServices(k).DstGUID = MyParams.ClientServices(idx).GUID Then
                                    UsersArray(j).Billing.CurServices.RemoveAt(k)
                                    Exit For
                                End If
                            Next
                        Next
                        MyParams.ClientServices.RemoveAt(idx)

                End Select
            Next

            ' Перерисовка
            Call GRPForm_Activated(Me, Nothing)
            Me.ServicesList.SelectedIndices.Clear()
            Me.ServicesList.EndUpdate()
            Me.ServicesList.Refresh()
        End If
    End Sub

    Private Sub ToolStripMenuItem21_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem21.Click
        ' Same action as the delete toolbar button.
        ToolStripButton23_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton16_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton16.Click
        On Error Resume Next
        Dim frm As New TelnetsForm
        If ServicesList.SelectedIndices.Count > 0 Then
            Dim it = ServicesList.Items(ServicesList.SelectedIndices(0))
            If it.ImageIndex = 0 Then
                ' Only the first selected row is used, and only when it is kind 0. Its row
                ' position serves as the index into MyParams.ClientServices.
                frm.SelectAfterShow = MyParams.ClientServices(it.Index).TelnetConnection
            End If
        End If
        frm.ShowDialog()

        frm.Dispose()
        frm = Nothing
    End Sub

    Private Sub ToolStripButton1_Click_1(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        Call AddTarif()
        Call GRPForm_Activated(Me, Nothing)
    End Sub

    Private Sub ToolStripButton30_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton30.Click
        Dim frm As New TriggersFRM
        frm.ShowDialog()
        frm.Dispose()
        frm = Nothing
    End Sub

    Private Sub GRPForm_AutoSizeChanged(sender As System.Object, e As System.EventArgs) Handles MyBase.AutoSizeChanged

    End Sub

    Private Sub GRPForm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' CloseHalt cancels one close attempt and then resets, so the next close goes through.
        e.Cancel = Me.CloseHalt
        Me.CloseHalt = False
    End Sub

    Private Sub ПримерыСкриптовToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ПримерыСкриптовToolStripMenuItem.Click
        Try
            Dim file As String = My.Application.Info.DirectoryPath & "\Scripts\Examples.doc"
            ' The file opens with whatever application is associated with it. A missing file or a
            ' missing association is reported in a message box.
            Process.Start(file)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub ОписаниеОператоровToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ОписаниеОператоровToolStripMenuItem.Click
        Try
            Dim file As String = My.Application.Info.DirectoryPath & "\Scripts\Description.doc"
            Process.Start(file)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub ToolStripButton24_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton24.Click
        On Error Resume Next
        Dim frm As New RefreshLanInterval
        frm.RefreshText.Text = CStr(MyParams.RefreshLanListsInterval)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Under On Error Resume Next, text that CInt cannot convert skips this assignment and
            ' the old interval stays.
            MyParams.RefreshLanListsInterval = CInt(frm.RefreshText.Text)
        End If
        frm.Dispose()
        frm = Nothing
    End Sub

    Private Sub ServicesContext_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ServicesContext.Opening
        ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Visible = UsrsList.Count > 0
        ToolStripMenuItem23.Visible = UsrsList.Count > 0

        ' With nothing selected the item is disabled, and with several selected it is enabled.
        ' With one client service and exactly one customer, SVC_TMP at that row position decides,
        ' so SVC_TMP needs an entry for every client service row.
        If Me.ServicesList.SelectedIndices.Count = 0 Then
            ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled = False
        ElseIf Me.ServicesList.SelectedIndices.Count > 1 Then
            ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled = True
        Else
            ' Одна услуга выделена
            If Me.ServicesList.SelectedIndices(0) < MyParams.ClientServices.Count Then
                ' Это не групповая услуга
                If UsrsList.Count = 1 And UsrsList.Count <> 0 Then
                    ' Пользователей - один
                    ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled = Me.SVC_TMP(Me.ServicesList.SelectedIndices(0))
                Else
                    ' Пользователей - много и ни одного
                    ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled = True
                End If
            Else
                ' Это групповая услуга
                ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled = False
            End If
        End If
    End Sub

    Private Sub ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Click
        On Error Resume Next
        If Me.ServicesList.SelectedIndices.Count < 1 Then Exit Sub
        Dim frm As New CelendarFRM
        frm.ShowTime = False
        ' The last fee date cannot be set later than today.
        frm.MonthCalendar1.MaxDate = Today

        ' Собираю ID услуг в список
        Dim IDsArr(Me.ServicesList.SelectedIndices.Count - 1) As Integer
        Me.ServicesList.SelectedIndices.CopyTo(IDsArr, 0)
        Dim IDs As New List(Of Long)
        For i As Integer = 0 To IDsArr.Length - 1
            Dim it = Me.ServicesList.Items(IDsArr(i))
            ' Tag holds the service GUID, and the rest of this handler works with GUIDs rather
            ' than row positions.
            IDs.Add(CLng(it.Tag))
        Next

        ' Получаю дату первой выделенной услуги
        Dim Info = FindServiceIndexFromGUID(IDs(0))
        Dim OPERDATE As Date = Date.Today
        If Not IsNothing(Info) Then
            For s = (Me.UsrsList(0).Billing.CurServices.Count - 1) To 0 Step -1
                If Me.UsrsList(0).Billing.CurServices(s).DstGUID = IDs(0) Then
                    OPERDATE = Me.UsrsList(0).Billing.CurServices(s).LastFeeDate
                    Exit For
                End If
            Next
        End If
        ' Отображаю ту дату
        Call frm.SetTime(CStr(OPERDATE))
        If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If MsgBox(String.Format(Strings(766), Me.UsrsList.Count), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                For o = 0 To (Me.UsrsList.Count - 1) ' пользователи
                    For v = 0 To (IDs.Count - 1) ' базовые сервисы
                        ' Sets the date for every selected service on every selected customer. For
                        ' example, 3 customers and 2 services make 6 calls.
                        SetLastServiceFeeDate(UsrsList(o), IDs(v), frm.OutDate)
                    Next
                Next
            End If
        End If
        frm.Dispose()
        frm = Nothing
        ' This runs even when the calendar or the confirmation was cancelled.
        BG_Fee.PrevProcessFee = Now.AddMinutes(-5)
    End Sub

    Private Sub СброситьСчётчикЗапусковToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles СброситьСчётчикЗапусковToolStripMenuItem.Click
        Try
            If Me.ScriptsList.SelectedIndices.Count < 1 Then Exit Sub
            If MsgBox(Strings(1235), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim IDsArr(Me.ScriptsList.SelectedIndices.Count - 1) As Integer
                Me.ScriptsList.SelectedIndices.CopyTo(IDsArr, 0)
                Dim sb As New System.Text.StringBuilder
                For i As Integer = 0 To IDsArr.Length - 1
                    ' The position in the scripts list view is used directly as the index into
                    ' MyParams.ScriptsList.
                    MyParams.ScriptsList(IDsArr(i)).RunsCount = 0
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ToolStripButton31_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton31.Click
        Try
            If Me.GroupsList.SelectedIndices.Count > 0 Then
                For i As Integer = 0 To (Me.GroupsList.SelectedIndices.Count - 1)
                    Dim Gr = DirectCast(MyParams.Groups(Me.GroupsList.SelectedIndices(i)).Clone, Settings.GroupInfo)
                    Gr.UsersFromGroup = New List(Of User) ' Чтобы не перебирать список
                    ' Clearing the GUID keeps the copy from sharing the source group's GUID.
                    Gr.GUID = 0
                    Dim s As String = Gr.Name & " (" & Strings(599) & ")"
                    ' Appends the copy suffix until the name matches no existing tariff. For
                    ' example, "Basic" becomes "Basic (suffix)", and if that is taken, "Basic
                    ' (suffix) (suffix)".
                    While Not IsNothing(FindTarifIndex(s, False, Nothing))
                        s = s & " (" & Strings(599) & ")"
                    End While
                    Gr.Name = s
                    ' Inserting at Count appends the copy after all existing groups.
                    MyParams.Groups.Insert(MyParams.Groups.Count, Gr)
                Next
                ' GroupsList is virtual, so its size must follow MyParams.Groups.Count, or the
                ' appended copies are not shown.
                Me.GroupsList.VirtualListSize = MyParams.Groups.Count
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Call GRPForm_Activated(Me, Nothing)
    End Sub

End Class
End Namespace
