Namespace ZentaLia
Partial Class UPD

    ''' <summary>
    ''' Set when the user asked for the check from the settings window (the check's outcome is for
    ''' the user to see).
    ''' </summary>
    Friend ShowUpdateStatus As Boolean

    ''' <summary>
    ''' The outcome of the check (UpdateStatus) as the remote console shows the server's
    ''' (CheckUpdatesNow): a newer version's notes (UpdInfo), whose OK starts the update while the
    ''' paid updates last (GLOBAL_M) and offers their purchase after; a beta (1) or regular (2)
    ''' build to install; no newer version (3); updates no longer paid for (5); else the check
    ''' failed. The update is started by the server's START_UPDATE.
    ''' </summary>
    Friend Sub ShowStatus()
        Try
            Select Case UpdateStatus
                Case 0
                    Dim UpdSNG As New UpdInfo
                    UpdSNG.UpdText.Rtf = UpdateText
                    UpdShown = True
                    If UpdSNG.ShowDialog = DialogResult.OK Then
                        If Today < DaysFromUNIXtime(GLOBAL_M).Date Then
                            SVC_Connector.CMD_Stack.Add("START_UPDATE" & Chr(1) & 0)
                        ElseIf GetYesOrNo(Strings(1397), "", vbOKCancel, -1, False, DialogResult.OK) Then
                            Core_Win.BuyUpdates()
                        End If
                    End If
                Case 1, 2
                    If GetYesOrNo(Strings(If(UpdateStatus = 1, 906, 1032)), "", vbOKCancel, -1, False, DialogResult.OK) Then SVC_Connector.CMD_Stack.Add("START_UPDATE" & Chr(1) & UpdateStatus)
                Case 5
                    If GetYesOrNo(Strings(1397), "", vbOKCancel, -1, False, DialogResult.OK) Then Core_Win.BuyUpdates()
                Case Else
                    GetYesOrNo(Strings(If(UpdateStatus = 3, 907, 908)), "", vbInformation, 3, False, DialogResult.OK)
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
End Namespace
