' The trigger window's work that both consoles' windows share (the server's triggers window and the
' remote console's lists window): 006_MellaRio links this file into its Core module.
Partial Module Core

    ''' <summary>
    ''' Shows the trigger window (AddTrigger) for this trigger, or for a new one when T is Nothing.
    ''' After OK it returns the trigger: T with the window's values, or a new trigger; Nothing
    ''' when the window is cancelled.
    ''' </summary>
    Friend Function AskTrigger(T As Settings.TriggerInfo) As Settings.TriggerInfo
        Dim CNF As New AddTrigger
        Try
            Dim TrigType As Integer
            If IsNothing(T) Then
                CNF.Text = Strings(1025)
            Else
                TrigType = T.TriggerType
                ' Reverse of the stored mapping: type 14 shows as index 2, type 15 as index 3, and
                ' types 2 to 13 shift up by 2 (type 3 shows as index 5).
                If TrigType >= 16 Then
                Else
                    If TrigType = 14 Then
                        TrigType = 2
                    ElseIf TrigType = 15 Then
                        TrigType = 3
                    ElseIf TrigType > 1 Then
                        TrigType += 2
                    End If
                End If
                CNF.TypeText.SelectedIndex = TrigType

                CNF.Text = Strings(1027) & " - " & T.Name
                ' The original name is kept in Tag, apart from the editable text.
                CNF.NameText.Tag = T.Name
                CNF.NameText.Text = T.Name
                ' Both control sets get the same values, so the fields are filled whichever set the
                ' trigger type shows.
                CNF.TriggerEnabled.Checked = T.Enabled
                CNF.TriggerEnabled2.Checked = T.Enabled

                Dim scr As Integer = FindScriptFromGUID(T.ScriptGUID)
                CNF.ScriptsList.Text = If(scr > -1, MyParams.ScriptsList(scr).Name, "")
                CNF.ScriptsList2.Text = If(scr > -1, MyParams.ScriptsList(scr).Name, "")

                CNF.TelnetCommands.Text = T.TelnetCommands
                CNF.TelnetCommands2.Text = T.TelnetCommands
                Dim TI As Integer = FindTelnetIndexFromGUID(T.TelnetGUID)

                CNF.TelnetConnectionsList.Text = If(TI > -1, MyParams.MyTelnetConnections(TI).IP & ":" & MyParams.MyTelnetConnections(TI).Port, "")
                CNF.TelnetConnectionsList2.Text = If(TI > -1, MyParams.MyTelnetConnections(TI).IP & ":" & MyParams.MyTelnetConnections(TI).Port, "")
                ' The marker GUID has no matching connection, so the combo text would be empty.
                ' Restore the first entry explicitly.
                If T.TelnetGUID = 77777777777 Then
                    CNF.TelnetConnectionsList.SelectedIndex = 0
                    CNF.TelnetConnectionsList2.SelectedIndex = 0
                End If

                CNF.TrafficLimit.Text = T.TrafLimit
                CNF.TrafType.SelectedIndex = T.TrafType
                CNF.TrafCalculationType.SelectedIndex = T.TrafCalculationType

                If T.UseScript Then
                    CNF.UseScript.Checked = True
                Else
                    CNF.UseTelnet.Checked = True
                End If
            End If

            If CNF.ShowDialog <> Windows.Forms.DialogResult.OK Then Return Nothing

            Dim scriptguid As Long = 0, telnetguid As Long = 0

            ' The script list's rows are MyParams.ScriptsList, from the first one.
            If CNF.ScriptsList.SelectedIndex > -1 Then
                scriptguid = MyParams.ScriptsList(CNF.ScriptsList.SelectedIndex).GUID
            End If

            Dim telnetindex As Integer = -1
            ' Type index 0 edits the connection in the first control set. Every other type
            ' edits it in the second set.
            telnetindex = FindTelnetIndex(If(CNF.TypeText.SelectedIndex = 0, _
                                             CNF.TelnetConnectionsList.Text, _
                                             CNF.TelnetConnectionsList2.Text))
            If telnetindex > -1 Then
                telnetguid = MyParams.MyTelnetConnections(telnetindex).GUID
            End If

            ' Choosing the first entry of the connection list stores the marker GUID
            ' 77777777777 instead of a real connection GUID; editing reselects that entry.
            If CNF.TypeText.SelectedIndex = 0 Then
                If CNF.TelnetConnectionsList.SelectedIndex = 0 Then
                    telnetguid = 77777777777
                End If
            Else
                If CNF.TelnetConnectionsList2.SelectedIndex = 0 Then
                    telnetguid = 77777777777
                End If
            End If

            ' Combo index and stored TriggerType differ. Index 2 maps to type 14, index 3 to
            ' type 15, and indexes 4 to 15 shift down by 2 (index 5 becomes type 3). Indexes
            ' 0, 1 and 16 or more are stored unchanged.
            TrigType = CNF.TypeText.SelectedIndex
            If TrigType >= 16 Then
            Else
                If TrigType = 2 Then
                    TrigType = 14
                ElseIf TrigType = 3 Then
                    TrigType = 15
                ElseIf TrigType > 1 Then
                    TrigType -= 2
                End If
            End If

            If IsNothing(T) Then
                T = New Settings.TriggerInfo(0, CNF.NameText.Text, _
                                            TrigType, CNF.TriggerEnabled.Checked, _
                                            telnetguid, CNF.TelnetCommands.Text, scriptguid, _
                                            CNF.TrafficLimit.Text, CNF.UseScript.Checked, _
                                            CNF.TrafType.SelectedIndex, _
                                            CNF.TrafCalculationType.SelectedIndex, 0, 0)
            Else
                T.Enabled = CNF.TriggerEnabled.Checked
                T.Name = CNF.NameText.Text
                T.ScriptGUID = scriptguid
                T.TelnetCommands = CNF.TelnetCommands.Text
                T.TelnetGUID = telnetguid
                T.TrafLimit = CNF.TrafficLimit.Text
                T.TrafType = CNF.TrafType.SelectedIndex
                T.TrafCalculationType = CNF.TrafCalculationType.SelectedIndex
                T.TriggerType = TrigType
                T.UseScript = CNF.UseScript.Checked
            End If

            ' A trigger with TrafType 10 is stored with TicksWithoutPing set to -1.
            If T.TrafType = 10 Then T.TicksWithoutPing = -1
            Return T
        Finally
            CNF.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The triggers list's row of the trigger at this index of the triggers; its Tag is that index.
    ''' </summary>
    Friend Function GetTriggerLVI(Index As Integer, List As ListView) As ListViewItem

        Dim LI As ListViewItem

        Try

            LI = New ListViewItem(MyParams.Triggers(Index).Name, 0)
            ' Disabled triggers are drawn grey.
            LI.ForeColor = If(MyParams.Triggers(Index).Enabled, _
                          System.Drawing.Color.Black, _
                          System.Drawing.Color.FromKnownColor( _
                          KnownColor.ControlDarkDark))

        Catch ex As Exception
            ' A virtual list must always receive an item, so a failed lookup gets a substitute row
            ' instead.
            LI = RetGoodItem(List)
        End Try

        LI.Tag = Index
        Return LI
    End Function

    ''' <summary>
    ''' A time-billing limit of this moment's hour.
    ''' </summary>
    Friend Function HourLimit(Limits As Single(), T As Date) As Long
        Return CLng(Limits(T.Hour))
    End Function

    ''' <summary>
    ''' A time-billing limit of this moment's day of the week (Monday first) and hour.
    ''' </summary>
    Friend Function HourLimit(Limits As Single(,), T As Date) As Long
        Return CLng(Limits((CInt(T.DayOfWeek) + 6) Mod 7, T.Hour))
    End Function

End Module
