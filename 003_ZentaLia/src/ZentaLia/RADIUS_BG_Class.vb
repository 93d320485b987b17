' Runs forever as a background worker that sends queued freeRADIUS SQL commands to the database in
' queue order when freeRADIUS is enabled. If the license check fails, the queue is discarded and a
' warning is logged at most once every five minutes. Errors are logged, and the loop resumes after
' a 1 ms pause.
Namespace ZentaLia
Class RADIUS_BG_Class
    ''' <summary>
    ''' Nothing here is Date.MinValue, so the first license warning is written at once.
    ''' </summary>
    Friend LastLicError As Date = Nothing
    Friend Sub Go()
Again:
        Try
            If MyParams.UseFreeRADIUS And MyParams.freeRADIUS_Stack_Commands.Count > 0 Then
                If MyParams.Activation.NoProblemSoft Then
                    ' A new connection is opened on each pass that finds work. If it does not
                    ' connect, the queue is kept for a later pass.
                    Dim MyDB As New SQL("", False, False, False, True, False, False, False, True, True, 0)
                    If MyDB.isConnected Then
                        Do While MyParams.freeRADIUS_Stack_Commands.Count > 0
                            MyDB.ExecuteSQLparams(MyParams.freeRADIUS_Stack_Commands(0).SQLtext, False, MyParams.freeRADIUS_Stack_Commands(0).Values)
                            ' A command is removed only after ExecuteSQLparams returns. If it throws, it
                            ' stays first and is retried on the next pass.
                            MyParams.freeRADIUS_Stack_Commands.RemoveAt(0)
                        Loop
                    End If
                Else
                    MyParams.freeRADIUS_Stack_Commands.Clear()
                    If (Now - LastLicError).TotalMinutes > 5 Then
                        LastLicError = Now
                        WriteToLog("freeRADIUS module license required! Changes will not be sent to the DB!", True)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Threading.Thread.Sleep(1)
        GoTo Again
    End Sub
End Class
End Namespace
