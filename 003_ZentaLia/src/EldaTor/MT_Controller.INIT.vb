' Binds the controller's parent router object to its settings and creates missing helpers before
' Go runs. It links the connection by list position, creates the delayed-action processor, the
' sync object and the second API client if they are absent, and stamps the diagnose time. Each
' step has its own Try, so a failure is logged and the later steps still run.
Imports EldaTor

Namespace ZentaLia
Partial Class MT_Controller

    Friend Sub INIT() 'Параметры устанавливаются до запуска функции Go() 
        Try


            Try
                Dim Index As Integer = MyParams.MTikObjects.IndexOf(Parent) 'Ищем номер соединения

                ' The parent's position in MTikObjects selects the ConnectParams entry with the
                ' same index. An index outside that list leaves MyConnection as it was.
                If Index > -1 And Index < MyParams.ConnectParams.Count Then Parent.MyConnection = MyParams.ConnectParams(Index)
                If IsNothing(Parent.DelayedActionsObj) Then Parent.DelayedActionsObj = New ProcessDelayedActions
                Parent.DelayedActionsObj.Parent = Parent
                Parent.DelayedActionsObj.LastDiagnoseDate = Now
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                If IsNothing(Parent.MT_Sync) Then Parent.MT_Sync = New EldaTor.SyncStates With {.Back_MT_Controller = Me}
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try
                ' MTik2 takes the GUID of the connection bound above. If MyConnection is still
                ' Nothing, the access throws and the error is only logged.
                If IsNothing(Parent.MTik2) Then Parent.MTik2 = New MikroTik(Parent.MyConnection.GUID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

        Catch ex As Exception
            ErrorToLog(ex)

        End Try
    End Sub

End Class
End Namespace
