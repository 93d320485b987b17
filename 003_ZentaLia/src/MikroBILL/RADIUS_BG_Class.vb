' Drains the shared queue MyParams.freeRADIUS_Stack_Commands into the database through an SQL
' object, in a loop that never returns and pauses 1 ms between passes. Commands run in queue
' order. Each one is removed only after ExecuteSQL returns. When Activation.NoProblemSoft is
' false, the queue is cleared without running anything and a throttled warning is logged.
Imports System.Net.Sockets
Imports System.Threading

Namespace ZentaLia
Class RADIUS_BG_Class
    ''' <summary>
    ''' Time of the last license warning; starting at Date.MinValue makes the first warning go out
    ''' at once.
    ''' </summary>
    Friend LastLicError As Date = Date.MinValue

    Friend Sub Go()
        While True
            Try
                If MyParams.UseFreeRADIUS And MyParams.freeRADIUS_Stack_Commands.Count > 0 Then
                    If MyParams.Activation.NoProblemSoft Then
                        Dim SQLT As New SQL("", False, False, False, True, False, False, False, True, True, 0)
                        If SQLT.isConnected Then
                            While MyParams.freeRADIUS_Stack_Commands.Count > 0
                                SQLT.ExecuteSQL(MyParams.freeRADIUS_Stack_Commands(0), False)
                                ' Removing after execution means a command whose ExecuteSQL throws
                                ' stays at the head and is retried on the next pass.
                                MyParams.freeRADIUS_Stack_Commands.RemoveAt(0)
                            End While
                        Else
                            ' Queued commands are kept while waiting before a new connection
                            ' attempt.
                            Thread.Sleep(9999)
                        End If
                    Else
                        MyParams.freeRADIUS_Stack_Commands.Clear()
                        ' At most one warning per five minutes: after a warning at minute 0,
                        ' commands dropped at minute 3 log nothing, and the next warning can come
                        ' after minute 5.
                        If (Now - LastLicError).TotalMinutes > 5 Then
                            LastLicError = Now
                            WriteToLog("freeRADIUS module license required! Changes will not be sent to the DB!", True)
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Thread.Sleep(1)
        End While
    End Sub

End Class
End Namespace
