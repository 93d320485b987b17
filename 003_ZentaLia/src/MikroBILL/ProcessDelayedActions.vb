' Turns one delayed action on a user's address into RouterOS API words appended to DelayedCMD_arr,
' for the router behind MyConnection. Whether the router already holds an address record for this
' connection decides between add, set and remove. Add and Change fall through to each other
' through labels, and failed checks lead to a remove. Action2 is rewritten to match the command
' actually emitted.
Namespace ZentaLia
''' <summary>
''' Drives one router connection. It sends the three delayed queues through Parent.MTik4, and runs a
''' full consistency pass while the first sync has not finished. It also flushes API logs to disk.
''' </summary>
Partial Friend Class ProcessDelayedActions
    ''' <summary>
    ''' Keeps an address on the user's interface while NeedToSetInterfaceIP is set. Comments here
    ''' are prefixed "MikroBILL_", unlike the other records.
    ''' </summary>
    Public Sub GetInterface_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            ' An empty ID means this router has no address record for the IP yet, and that decides
            ' every branch below.
            Dim InterfaceRecordID As String = IP_Obj.GetInterfaceRecordID(MyConnection.GUID)
            ' With a record present, any failed check jumps to label2 so the stale record is
            ' removed. An Add is relabelled Change, so it becomes a set.
            If InterfaceRecordID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.NeedToSetInterfaceIP = False Then GoTo label2
                If IP_Obj.IsCorrectIP = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                ' With no record there is nothing to remove, so a failed check leaves the list
                ' untouched. IsCorrectIP is only tested later, in the Add branch.
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.NeedToSetInterfaceIP = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    ' If this is false, nothing is emitted and Action2 stays Add.
                    If IP_Obj.IsCorrectIP = True And Usr.Billing.NeedToSetInterfaceIP = True Then
                        If InterfaceRecordID.Length = 0 Then
                            Dim Interface1 As String = Usr.Autorize.InterfaseName
                            DelayedCMD_arr.Add("/ip/address/add")
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=interface=" & Interface1)
                            ' The network value comes from IP_HALF2, not from IP.
                            DelayedCMD_arr.Add("=network=" & IP_Obj.IP_HALF2)
                            DelayedCMD_arr.Add("=comment=MikroBILL_" & GetComment(Usr))
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
' A Change with no record falls back to label0 and adds one. A Change with a record that now fails
' the checks goes to label2 and removes it.
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If InterfaceRecordID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And Usr.Billing.NeedToSetInterfaceIP = True Then
                            Dim Interface1 As String = Usr.Autorize.InterfaseName
                            DelayedCMD_arr.Add("/ip/address/set")
                            DelayedCMD_arr.Add("=numbers=" & InterfaceRecordID)
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=interface=" & Interface1)
                            DelayedCMD_arr.Add("=network=" & IP_Obj.IP_HALF2)
                            DelayedCMD_arr.Add("=comment=MikroBILL_" & GetComment(Usr))
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If InterfaceRecordID.Length > 0 Then
' This is also reached by GoTo from the checks above. The remove needs only the record ID.
label2:
                        DelayedCMD_arr.Add("/ip/address/remove")
                        DelayedCMD_arr.Add("=numbers=" & InterfaceRecordID)
                    End If
                    ' This runs after label2 too, so every path that removes a record ends with
                    ' Action2 set to Remove.
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            ' The whole list is cleared, so no partly built command is sent after an exception.
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
