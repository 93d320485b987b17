' Keeps the columns of MsgsList in step with MyParams.TicketColumns. It adds shown columns that
' are missing, removes hidden ones, and re-titles three columns with the currency name. Each
' column is matched to its setting through the ColumnID kept in the header Tag. A context-menu
' handler opens the editor for the selected row.
#If Mikrotik Then
Namespace ZentaLia
#End If
    Partial Friend Class UsrMessages
        Inherits System.Windows.Forms.Form

#Region "Динамическая Колонка"
        Friend Sub InitializeColumns()
            ' Any failing statement is skipped and execution continues, so one bad column entry
            ' does not stop the remaining passes.
            On Error Resume Next
            ' Until InitializedColumns is True, the call does nothing.
            If InitializedColumns = True Then
                Dim VibColIndex As Integer
                Dim VibCurInd As Integer
                ' Redrawing is suspended for all three passes until EndUpdate.
                MsgsList.BeginUpdate()
                For VibCurInd = 0 To MyParams.TicketColumns.Count - 1

                    'Ищем текущий пункт в колонках грида
                    If MyParams.TicketColumns(VibCurInd).ShowColumn = True Then
                        ' Existing columns are looked up by ColumnID rather than by position, so a
                        ' user-reordered grid is still matched.
                        VibColIndex = Core.FindColIndex2(MsgsList, MyParams.TicketColumns(VibCurInd).ColumnID)
                        If VibColIndex < 0 Then
                            'Не нашли, добавляем
                            Dim NewCol As ColumnHeader = MsgsList.Columns.Add(MyParams.TicketColumns(VibCurInd).ColumnName, MyParams.TicketColumns(VibCurInd).Text)
                            ' The later removal and renaming passes find columns only through this
                            ' Tag.
                            NewCol.Tag = MyParams.TicketColumns(VibCurInd).ColumnID
                            'Проверяем индекс вывода относительно списка колонок
                            If MyParams.TicketColumns(VibCurInd).DisplayIndex < MsgsList.Columns.Count Then
                                NewCol.DisplayIndex = MyParams.TicketColumns(VibCurInd).DisplayIndex
                                MyParams.TicketColumns(VibCurInd).DisplayIndex = NewCol.DisplayIndex
                            Else
                                NewCol.DisplayIndex = MsgsList.Columns.Count - 1
                            End If
                        End If
                    End If
                Next

                'А теперь цикл удаления
                'Потому что могут оставаться колонки с уже не нужными числами
                'Пройдем в обратном порядке
                For VibColIndex = MsgsList.Columns.Count - 1 To 11 Step -1
                    ' The pass runs backwards so RemoveAt does not shift columns it has not yet
                    ' visited. It stops at index 11, so columns 0 to 10 are never removed, and
                    ' untagged columns are skipped.
                    If IsNothing(MsgsList.Columns(VibColIndex).Tag) = False Then

                        'Ищем текущий пункт в массиве колонок
                        VibCurInd = Core.FindColIndex(MyParams.TicketColumns, CByte(MsgsList.Columns(VibColIndex).Tag))
                        ' A column whose ID has no entry in TicketColumns is kept.
                        If VibCurInd > -1 Then
                            If MyParams.TicketColumns(VibCurInd).ShowColumn = False Then
                                MsgsList.Columns.RemoveAt(VibColIndex)
                            End If
                        End If
                    End If
                Next

                'И ПЕРЕИМЕНОВЫВАЕМ ВСЁ НА СВОИ МЕСТА!
                For VibColIndex = 0 To MsgsList.Columns.Count - 1
                    ' Only numeric Tags are compared. For example, Tag 34 becomes Strings(804) &
                    ' ", " & CurrencyName.
                    If IsNothing(MsgsList.Columns(VibColIndex).Tag) = False Then
                        If IsNumeric(MsgsList.Columns(VibColIndex).Tag) = True Then
                            Select Case MsgsList.Columns(VibColIndex).Tag
                                Case 4
                                    MsgsList.Columns(VibColIndex).Text = Strings(610) & ", " & MyParams.CurrencyName
                                Case 34
                                    MsgsList.Columns(VibColIndex).Text = Strings(804) & ", " & MyParams.CurrencyName
                                Case 41
                                    MsgsList.Columns(VibColIndex).Text = Strings(1005) & ", " & MyParams.CurrencyName
                            End Select
                        End If
                    End If
                Next

                MsgsList.EndUpdate()
            End If
        End Sub
#End Region

        Private Sub РедактироватьКлиентаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РедактироватьКлиентаToolStripMenuItem.Click
            Try
                ' The handler acts only when exactly one row is selected.
                If MsgsList.SelectedIndices.Count <> 1 Then Exit Sub
                Dim compname As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(0))
                ' The client ID is read from the Tag of the ninth sub-item and passed as a
                ' one-element array.
                MainFRM.EditUSR(New Integer() {CInt(compname.SubItems(8).Tag)}, True, False)
            Catch ex As Exception
                ' Errors are logged and not rethrown, so the menu click never fails visibly.
                ErrorToLog(ex, "", False, False)
            End Try
        End Sub
    End Class
#If Mikrotik Then
End Namespace
#End If
