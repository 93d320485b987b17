' Gathers shared helpers: culture-aware decimal separators, an in-memory log buffer fed by plain,
' full and error messages, a billing estimate of the next payment, and mouse-wheel scrolling of
' context menus. The log routines append timestamped "date || text" lines to MyParams.LogStack and
' swallow their own exceptions, so logging never throws to the caller. ErrorToLog, under a lock,
' queues each distinct error text once in LastSentErrors and ErrorsStack before writing the log
' line. The other routines here that catch exceptions pass them to ErrorToLog.
Imports System.Globalization
Imports System.Text
Imports ZedGraph

Partial Module Core

    ''' <summary>
    ''' Неправильная десятичная запятая для текущего язык
    ''' </summary>
    Friend ReadOnly Property BadDecimalSeparator() As String
        Get
            Dim nfi As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
            ' Returns whichever of "." and "," the current culture does not use; a culture using
            ' "," yields ".", and so does any separator other than ".".
            Return If(nfi.NumberDecimalSeparator = ".", ",", ".")
        End Get
    End Property

    ''' <summary>
    ''' Десятичная запятая для текущего языка
    ''' </summary>
    Friend ReadOnly Property GoodDecimalSeparator() As String
        Get
            Dim nfi As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
            Return nfi.NumberDecimalSeparator
        End Get
    End Property


    Friend Sub WriteToLog(Msg As String, Optional Important As Boolean = False)
        Try
            ' Nothing is logged before MyParams exists; Important bypasses a disabled WriteLogs
            ' but not the 99999-entry cap.
            If IsNothing(MyParams) Then Exit Sub
            If Not MyParams.WriteLogs And Not Important Then Exit Sub
            If MyParams.LogStack.Count >= 99999 Then Exit Sub
            MyParams.LogStack.Add(Date.Now & " || " & Msg)
        Catch
        End Try
    End Sub

    Friend Sub FullLog(Msg As String)
        Try
            If FULL_LOG Then
                ' With FULL_LOG on and MyParams initialized, entries go straight to the buffer
                ' even if WriteLogs is off; otherwise WriteToLog applies its null and WriteLogs
                ' checks.
                If MyParams.Initialized Then
                    If MyParams.LogStack.Count >= 99999 Then Exit Sub
                    MyParams.LogStack.Add(Date.Now & " || " & Msg)
                Else
                    WriteToLog(Msg)
                End If
            End If
        Catch
        End Try
    End Sub
    Friend Function GetColumnByDisplayIndex(LW As ListView, DisplayIndex As Integer, Optional ByRef Width As Integer = -1) As ColumnHeader
        Try
            ' Matches on DisplayIndex, the on-screen order, not the collection index; if no column
            ' matches, Width keeps the caller's value (default -1) and Nothing is returned.
            For I As Integer = 0 To LW.Columns.Count - 1
                If LW.Columns(I).DisplayIndex = DisplayIndex Then
                    Width = LW.Columns(I).Width
                    Return LW.Columns(I)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function


    Public Sub ShowBetaAlert()
        Try
            ' Shows the beta-translation notice in Russian and English.
            MsgBox("Внимание! Это технический BETA - перевод!" & vbCrLf &
                "При возникновении проблем с интерфейсом перейдите на русский, английский или украинсмкий язык." & vbCrLf &
                "Хотите исправить перевод? Напишите в Tetegram: @Qualatec" & vbCrLf & vbCrLf & "Attention! This is a technical BETA translation!" & vbCrLf &
                "If you have problems with the interface, switch to Russian, English or Ukrainian." & vbCrLf &
                "Want to correct the translation? Write to Tetegram: @Qualatec", MsgBoxStyle.Information)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub ErrorToLog(ex As Exception, Optional OtherText As String = "", Optional NoWebLog As Boolean = False, Optional ShowDebugWindow As Boolean = False, Optional EnableSTCErrorHandler As Boolean = False)
        Try
            Dim ErrCode As String = ""
            ' Takes the native Win32 code from the exception or its direct inner exception and
            ' prefixes "[Err №code] " to both the reported and logged text.
            Try
                Dim WinErr As ComponentModel.Win32Exception
                WinErr = TryCast(ex, System.ComponentModel.Win32Exception)
                If IsNothing(WinErr) Then WinErr = TryCast(ex.InnerException, System.ComponentModel.Win32Exception)
                If Not IsNothing(WinErr) Then
                    ErrCode = "[Err №" & CStr(WinErr.NativeErrorCode) & "] "
                End If
            Catch : End Try

            ' TMP_NoReport or NoWebLog skip the reporting queue but still reach the local log.
            If TMP_NoReport Or NoWebLog Then GoTo LogOnly
            SyncLock MyParams.LastSentErrors
                Dim ErrNo As Integer = -1
                ' The de-duplication key includes OtherText, so the same exception logged with
                ' different extra text counts as a new error.
                Dim RrStr As String = ErrCode & ex.Message & vbCrLf & ex.StackTrace & vbCrLf & OtherText
                ErrNo = MyParams.LastSentErrors.IndexOf(RrStr)
                ' A known text found past index 0 is moved to the front; any known text skips
                ' ErrorsStack, so each distinct text is queued once while new texts are appended
                ' at the end.
                If ErrNo > 0 Then
                    MyParams.LastSentErrors.RemoveAt(ErrNo)
                    MyParams.LastSentErrors.Insert(0, RrStr)
                End If
                If ErrNo > -1 Then GoTo LogOnly
                MyParams.LastSentErrors.Add(RrStr)

                MyParams.ErrorsStack.Add(RrStr)
            End SyncLock
LogOnly:
            ' The debug window appears even when WriteLogs is off, because it precedes that check.
            If ShowDebugWindow Then _MsgBox2(ex)
            If Not MyParams.WriteLogs Then Exit Sub
            Dim SB As New StringBuilder
            SB.Append(Date.Now & " || " & ErrCode & ex.Message)
            If OtherText.Length > 0 Then SB.Append(vbCrLf & OtherText)
            SB.Append(ex.StackTrace)
            MyParams.LogStack.Add(SB.ToString)
            SB.Length = 0
            SB = Nothing
        Catch
        End Try
    End Sub

    Friend Function GetRecomendedPaySize(Usr As User) As Decimal
        GetRecomendedPaySize = 0
        Try

            ' NextFee is the next fee date shifted by FeeDivSecs seconds; within three days of
            ' today the recommendation is the upcoming charge minus its services part.
            Dim NextFee As Date = GetNextFeeDate(Usr).AddSeconds(Usr.Billing.FeeDivSecs)
            Dim NextCashWServices As Decimal = 0
            With Usr
                .ActiveState.LoadServices3(Usr, False)
                Dim NextCash As Decimal = GetNextCash(Usr, NextCashWServices, False, True)
                NextCash -= NextCashWServices
                If (NextFee - Today).TotalDays <= 3 Then
                    GetRecomendedPaySize += NextCash
                Else
                    ' Otherwise it is the shortfall; e.g. Money 100, MyCredit 0,
                    ' CurPaySizeServices 150 gives -100+0+150-0-0.01 = 49.99.
                    GetRecomendedPaySize = System.Math.Round(-.Billing.Money + .Billing.MyCredit + .ActiveState.CurPaySizeServices - GetRecomendedPaySize - 0.01, 2, System.MidpointRounding.AwayFromZero)
                End If
            End With
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' The final rounding to cents also applies to the 0 left after an exception.
        GetRecomendedPaySize = System.Math.Round(GetRecomendedPaySize, 2, System.MidpointRounding.AwayFromZero)
    End Function

    Friend Property LastCP As Date
        Set(value As Date)
            _LastCP = value
        End Set
        Get
            Return _LastCP
        End Get
    End Property

    Friend Sub ScroolStripMenu(MenuObj As ContextMenuStrip, e As System.Windows.Forms.MouseEventArgs)
        Try
            ' NowScrolling blocks re-entry, since DoEvents may dispatch another wheel event while
            ' this one runs.
            If NowScrolling Then Exit Sub
            NowScrolling = True
            Application.DoEvents()
            If MenuObj.Items.Count > 0 Then
                Dim Cr As Point = Cursor.Position
                Dim PointMenu As Point
                ' Converts the cursor to menu-relative coordinates to find the hovered item.
                PointMenu = New Point(Cr.X - MenuObj.Left, Cr.Y - MenuObj.Top)

                Dim SelItm As ToolStripMenuItem
                SelItm = TryCast(MenuObj.GetItemAt(PointMenu), ToolStripMenuItem)
                If IsNothing(SelItm) Then

                Else
                    Dim Indx As Integer = MenuObj.Items.IndexOf(CType(SelItm, ToolStripItem))
                    ' Wheel up over an item past index 3 moves the cursor onto the first row and
                    ' sends three Up keys; e.g. Top 200 and item height 22 put the cursor at Y
                    ' 216.
                    If e.Delta > 0 Then
                        If Indx > 3 Then
                            Cursor.Position = New Point(Cr.X, CInt(MenuObj.Top + (MenuObj.Items(0).Height / 2) + 5))
                            MainFRM.LastScrollTime = Now

                            SendKeys.SendWait("{UP}{UP}{UP}")

                            MainFRM.LastScrollTime = Now
                        End If
                    ElseIf Indx > 0 And Indx < MenuObj.Items.Count - 4 Then
                        Cursor.Position = New Point(Cr.X, MenuObj.Top + MenuObj.Height - MenuObj.Items(0).Height + 5)
                        MainFRM.LastScrollTime = Now

                        SendKeys.SendWait("{DOWN}{DOWN}{DOWN}")
                        MainFRM.LastScrollTime = Now
                    End If
                    NowScrolling = False

                    ' PrevCP records the cursor only while LastCP still holds Date.MaxValue.
                    If LastCP = Date.MaxValue Then PrevCP = Cr
                    LastCP = Now
                End If
            End If
        Catch ex As Exception
            ' NoWebLog keeps scrolling errors out of the reporting queue.
            ErrorToLog(ex, , True)
        End Try
        ' Also resets the guard when no item is hovered or an exception occurred.
        NowScrolling = False
    End Sub

    ''' <summary>
    ''' Has an empty body, so calling it does nothing.
    ''' </summary>
    Public Sub EndSession()

    End Sub
End Module
