' Polls keyboard and mouse state each time Go runs and publishes it in shared flags used
' elsewhere, such as NowShiftDown, GlobalCtrlDown and the mouse button flags. F1 opens or restores
' the help form, but only when the foreground window belongs to this executable. PrevEnterState
' and the two timestamps carry state between calls, so Go is meant to be called repeatedly. Help
' form access goes through MainFRM.Invoke, so it runs on the thread that owns MainFRM. Any
' exception silently ends the current poll, which also skips the later long-press updates.
Imports System.Windows.Forms

Namespace ZentaLia
    Class HelpProvider

        Private Declare Function GetAsyncKeyState Lib "user32.dll" (ByVal key As IntPtr) As Short

        Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer

        Private HelpFRM As New Hlp
        Private PrevEnterState As Boolean
        Private LastLongMB1Time As Date = Date.MinValue
        Private LastLongF5Time As Date = Date.MinValue

        Sub New()

        End Sub

        Friend Sub Go()

            Try

                If NO_HELP_WORKER Then Exit Sub

                ' GetAsyncKeyState gives a negative value while a key is down. The tests against 5
                ' and -5 treat 0 and 1 (pressed earlier but up now) as up.
                Dim F1State As Long = GetAsyncKeyState(&H70), ShiftState As Long = GetAsyncKeyState(&H10), MB1State As Long = GetAsyncKeyState(&H1), MB3State As Long = GetAsyncKeyState(&H4)
                Dim MB2State As Long = GetAsyncKeyState(&H2), CtrlState As Long = GetAsyncKeyState(&H11), EnterStete As Long = GetAsyncKeyState(&HD), F5State As Long = GetAsyncKeyState(&H74)

                NowShiftDown = If(ShiftState > 5 Or ShiftState < -5, True, False)
                NowMB1Presssed = If(MB1State > 5 Or MB1State < -5, True, False)
                NowMB2Presssed = If(MB2State > 5 Or MB2State < -5, True, False)
                NowMB3Presssed = If(MB3State > 5 Or MB3State < -5, True, False)
                GlobalCtrlDown = If(CtrlState > 5 Or CtrlState < -5, True, False)

                NowF5Presssed = If(F5State > 5 Or F5State < -5, True, False)

                ' GlobalEnterDown is written only when Enter was up on the previous poll. A press
                ' sets it true, and while Enter stays held it is not rewritten. A consumer that
                ' clears it therefore sees no new press until Enter is released and pressed again.
                If Not PrevEnterState Then GlobalEnterDown = If(EnterStete > 5 Or EnterStete < -5, True, False)
                PrevEnterState = If(EnterStete > 5 Or EnterStete < -5, True, False)

                If F1State > 5 Or F1State < -5 Then

                    'Проверяем - активно ли наше окно

                    Dim hWnd As IntPtr = GetForegroundWindow()
                    Dim id = CType(0, IntPtr)

                    Dim propId = GetWindowThreadProcessId(hWnd, id)

                    If propId > 0 Then

                        Dim p = Process.GetProcessById(id)

                        Dim Str As String = CType(GetProcessPath(p, True), String)

                        ' Dropping ".vshost" lets the check also match under the Visual Studio
                        ' hosting process; the comparison ignores case.
                        If Str.Replace(".vshost", "").ToUpper = Application.ExecutablePath.ToUpper Then

                            ' A help form that is not visible is replaced by a fresh Hlp before it
                            ' is shown, so a closed form is never reused.
                            If Not MainFRM.Invoke(Function() HelpFRM.Visible) Then
                                MainFRM.Invoke(Sub() HelpFRM = New Hlp)
                                MainFRM.Invoke(Sub() HelpFRM.Show())
                                MainFRM.Invoke(Sub() HelpFRM.Visible = True)
                            End If

                            If MainFRM.Invoke(Function() HelpFRM.WindowState) = FormWindowState.Minimized Then MainFRM.Invoke(Sub() HelpFRM.WindowState = FormWindowState.Normal)

                            AppActivate(HelpFRM.Text)
                            ' Pausing this poll about a second keeps a held F1 from repeating this
                            ' block on every poll.
                            Threading.Thread.Sleep(999)

                        End If

                    End If

                End If

                If NowMB1Presssed Then
                    LastLongMB1Time = Now
                    NowMB1Presssed_Long = True
                Else
                    ' The long flags stay true for 250 ms after release. A button released at
                    ' 10.000 s still reads long on a poll at 10.200 s, but not at 10.300 s.
                    NowMB1Presssed_Long = (Now - LastLongMB1Time).TotalMilliseconds < 250
                End If

                If NowF5Presssed Then
                    LastLongF5Time = Now
                    NowF5Presssed_Long = True
                Else
                    NowF5Presssed_Long = (Now - LastLongF5Time).TotalMilliseconds < 250
                End If

            Catch ex As Exception

            End Try

        End Sub

    End Class

End Namespace
