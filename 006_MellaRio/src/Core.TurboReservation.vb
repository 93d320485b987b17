' Module-level helpers for the UI and the service command queue. Several methods turn UI actions
' into Chr(1)-delimited text commands: removing router connections, turbo and reservation start
' and stop, and block-tariff removal. Each command either goes onto SVC_Connector.CMD_Stack or is
' appended to a list the caller passes in. Shared MyParams lists are read and rebuilt under
' SyncLock; UpdStatic merges per-connection data into UserManagerProfiles, and
' FillUserManagerProfiles later copies that list into a combo box. The remaining functions parse
' IP strings, month numbers, trailing comment indices, mis-decoded text and packed file records.
Imports System.Diagnostics.Eventing.Reader
Imports System.Data.Common
Imports MySqlConnector
Imports System.ServiceProcess
Imports System.Text
Partial Module Core

    ''' <summary>
    ''' Removes the selected connections from MyParams.ConnectParams and queues a REMOVE_MIKROTIK
    ''' command for each, once the user confirms. It then shrinks the virtual list view and refills
    ''' it.
    ''' </summary>
    Public Sub DeleteMikroTik(MF)

        Try
            ' Nothing changes if the user declines; only the final EndUpdate below still runs.
            If GetYesOrNo(Strings(193)) Then

                MF.TiksList.BeginUpdate()

                Dim REmovingUsers As New List(Of Settings.Connection)
                ' Selected indices are resolved to connection objects first and removed in a
                ' separate pass. The list is virtual, so its items must be read before
                ' ConnectParams shrinks underneath them.
                For i As Integer = MF.TiksList.SelectedIndices.Count - 1 To 0 Step -1

                    Dim LVi As ListViewItem = Nothing
                    LVi = MF.tikslist.items(MF.TiksList.SelectedIndices(i))

                    ' The item's Tag holds the connection GUID. Selections whose GUID no longer
                    ' maps to a connection are skipped rather than failing.
                    Dim GUID As Long = LVi.Tag

                    Dim CI As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(GUID)
                    If Not IsNothing(CI) Then
                        REmovingUsers.Add(CI)
                    End If
                Next

                SyncLock MyParams.ConnectParams
                    For j As Integer = 0 To REmovingUsers.Count - 1
                        MyParams.ConnectParams.Remove(REmovingUsers(j))
                        ' The service receives the removal as "REMOVE_MIKROTIK", Chr(1), then the
                        ' GUID. This happens inside the same lock that removes the local entry.
                        SVC_Connector.CMD_Stack.Add("REMOVE_MIKROTIK" & Chr(1) & REmovingUsers(j).GUID)
                    Next
                End SyncLock
                ' A virtual ListView takes its row count from VirtualListSize, so the count must
                ' match ConnectParams before the list is refilled.
                MF.TiksList.VirtualListSize = MyParams.ConnectParams.Count
                MF.TiksList.EndUpdate()
                FillTiks(MF, 0)

                REmovingUsers.Clear()
                REmovingUsers = Nothing

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        ' This second EndUpdate runs on every path, so the list is unfrozen even if an exception
        ' interrupted the block above.
        Try
            MF.TiksList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the combo box contents with a snapshot of MyParams.UserManagerProfiles, taken under
    ''' its lock. UpdStatic puts an empty entry first in that list.
    ''' </summary>
    Friend Sub FillUserManagerProfiles(ByVal Owners As ComboBox)
        Try
            Owners.Items.Clear()
            SyncLock MyParams.UserManagerProfiles
                For Each s As String In MyParams.UserManagerProfiles
                    Owners.Items.Add(s)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub FillNoBillSimpleQueues(ByVal Owners As ComboBox)
        Try
            Owners.Items.Clear()
            SyncLock MyParams.NoBillSimpleQueue
                For Each s As String In MyParams.NoBillSimpleQueue
                    Owners.Items.Add(s)
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the merged, duplicate-free UserManagerCustomers and UserManagerProfiles lists from
    ''' every connection in ConnectParams.
    ''' </summary>
    Public Sub UpdStatic()

        'User Managers Owners
        SyncLock MyParams.UserManagerCustomers
            Try
                MyParams.UserManagerCustomers.Clear()

                ' Connections and their entries are walked from last to first. A value shared by
                ' several connections is kept once, at the position of its first encounter in that
                ' reverse order.
                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    For j As Integer = MyParams.ConnectParams(i).UserManagerCustomers.Count - 1 To 0 Step -1
                        If MyParams.UserManagerCustomers.IndexOf(MyParams.ConnectParams(i).UserManagerCustomers(j)) < 0 Then
                            MyParams.UserManagerCustomers.Add(MyParams.ConnectParams(i).UserManagerCustomers(j))
                        End If
                    Next
                Next

            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try
        End SyncLock

        '-------------------

        'User Managers Profiles
        SyncLock MyParams.UserManagerProfiles
            Try
                MyParams.UserManagerProfiles.Clear()

                ' The empty string is always the first profile, so combo boxes filled from this
                ' list offer a blank choice.
                MyParams.UserManagerProfiles.Add("")

                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    For j As Integer = MyParams.ConnectParams(i).UserManagerProfiles.Count - 1 To 0 Step -1
                        If MyParams.UserManagerProfiles.IndexOf(MyParams.ConnectParams(i).UserManagerProfiles(j)) < 0 Then
                            MyParams.UserManagerProfiles.Add(MyParams.ConnectParams(i).UserManagerProfiles(j))
                        End If
                    Next
                Next

            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try
        End SyncLock

    End Sub

    ''' <summary>
    ''' Queues "REMOVE_FROM_BLOCK_TARIFF", Chr(1), then the user's ShortGUID. No local billing state
    ''' is changed here.
    ''' </summary>
    Friend Sub RemoveFromBlockTarif(Usr As User)
        SVC_Connector.CMD_Stack.Add("REMOVE_FROM_BLOCK_TARIFF" & Chr(1) & Usr.Autorize.ShortGUID)
    End Sub

    ''' <summary>
    ''' Builds START_RESERV with ReservingGUID, ShortGUID, ReservOpt and the binary start date,
    ''' separated by Chr(1). Returns True even when building the command throws.
    ''' </summary>
    Friend Function StartReservation(Usr As User, ReservOpt As Integer, StartDate As DateTime, Optional ReservingGUID As Long = 0, Optional RetServiceMessage As List(Of String) = Nothing) As Boolean
        Try
            Dim RESERV_CMD As String = "START_RESERV" & Chr(1) & ReservingGUID & Chr(1) & Usr.Autorize.ShortGUID & Chr(1) & ReservOpt & Chr(1) & DateToBinary(StartDate)

            ' When the caller supplies RetServiceMessage, the command is only collected there, so
            ' callers can batch several commands instead of queuing each one.
            If Not IsNothing(RetServiceMessage) Then
                RetServiceMessage.Add(RESERV_CMD)
            Else
                SVC_Connector.CMD_Stack.Add(RESERV_CMD)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds "START_TURBO", Chr(1), TurboGUID, Chr(1), ShortGUID. It is routed like
    ''' StartReservation and always returns True.
    ''' </summary>
    Friend Function StartTurbo(Usr As User, Optional uid As String = "*", Optional TurboGUID As Long = 0, Optional RetServiceMessage As List(Of String) = Nothing) As Boolean
        Try

            Dim TURBO_CMD As String = "START_TURBO" & Chr(1) & TurboGUID & Chr(1) & Usr.Autorize.ShortGUID

            If Not IsNothing(RetServiceMessage) Then
                RetServiceMessage.Add(TURBO_CMD)
            Else
                SVC_Connector.CMD_Stack.Add(TURBO_CMD)
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return True
    End Function

    Friend Function StopTurbo(Usr As User, Optional RetServiceMessage As List(Of String) = Nothing) As Boolean
        Try
            Dim TURBO_CMD As String = "STOP_TURBO" & Chr(1) & Usr.Autorize.ShortGUID

            If Not IsNothing(RetServiceMessage) Then
                RetServiceMessage.Add(TURBO_CMD)
            Else
                SVC_Connector.CMD_Stack.Add(TURBO_CMD)
            End If

            ' The local TurboGUID is cleared after the command is built. If reading Usr.Autorize
            ' throws, the field keeps its old value.
            Usr.Billing.TurboGUID = 0
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return True
    End Function

    Friend Function StopReservation(Usr As User, Optional RetServiceMessage As List(Of String) = Nothing) As Boolean
        Try
            Dim RESERV_CMD As String = "STOP_RESERV" & Chr(1) & Usr.Autorize.ShortGUID

            If Not IsNothing(RetServiceMessage) Then
                RetServiceMessage.Add(RESERV_CMD)
            Else
                SVC_Connector.CMD_Stack.Add(RESERV_CMD)
            End If

            ' The same rule applies as in StopTurbo: ReservingParentGUID is cleared only if the
            ' command was built without an exception.
            Usr.Billing.ReservingParentGUID = 0

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Month numbers 1 to 12 map to Strings(194) through Strings(205), that is index N+193. Any
    ''' other N returns an empty string.
    ''' </summary>
    Friend Function GetMonthName(N As Integer) As String
        Try
            Select Case N
                Case 1
                    Return Strings(194)
                Case 2
                    Return Strings(195)
                Case 3
                    Return Strings(196)
                Case 4
                    Return Strings(197)
                Case 5
                    Return Strings(198)
                Case 6
                    Return Strings(199)
                Case 7
                    Return Strings(200)
                Case 8
                    Return Strings(201)
                Case 9
                    Return Strings(202)
                Case 10
                    Return Strings(203)
                Case 11
                    Return Strings(204)
                Case 12
                    Return Strings(205)
            End Select
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    Friend Function ConvertIPtoINT(IP As String) As Integer

        Try
            If IP.Length < 7 Then Return 0
            Dim newIP As New System.Net.IPAddress(0)
            If Not System.Net.IPAddress.TryParse(IP, newIP) Then Return 0


            Return BitConverter.ToInt32(newIP.GetAddressBytes, 0)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0

    End Function

    Friend Function ConvertIPtoUINT(IP As String) As UInteger

        Try
            If IP.Length < 7 Then Return 0
            Dim newIP As New System.Net.IPAddress(0)
            If Not System.Net.IPAddress.TryParse(IP, newIP) Then Return 0


            Return BitConverter.ToUInt32(newIP.GetAddressBytes, 0)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Computes s0*IP_Octet_0 + s1*IP_Octet_1 + s2*256 + s3 without relying on byte order. Any text
    ''' that is not four numeric dot-separated parts gives 0.
    ''' </summary>
    Friend Function ConvertIPtoINT2(IP As String) As Long

        Try
            If IP.Length = 0 Then Return 0

            Dim ret As Long

            Dim s As String() = IP.Split(".")
            If s.Length = 4 Then
                If IsNumeric(s(0)) And IsNumeric(s(1)) And IsNumeric(s(2)) And IsNumeric(s(3)) Then
                    ' Octets are not range-checked, so an out-of-range part such as 300 simply
                    ' adds its full value at that weight.
                    ret = CLng(s(0)) * IP_Octet_0 + CLng(s(1)) * IP_Octet_1 + CLng(s(2)) * 256 + CLng(s(3).Split("/")(0))

                    Return ret
                Else
                    Return 0
                End If
            Else
                Return 0
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Returns the number after the last "|" in Comment; "abc|42" gives 42. A missing "|", an empty
    ''' tail or a non-numeric tail gives 0.
    ''' </summary>
    Friend Function GetStartIndex(Comment As String) As Long
        Try

            Dim i As Integer = InStrRev(Comment, "|")
            If i > 0 Then
                Dim s As String = Mid(Comment, i + 1)
                If IsNumeric(s) Then Return CLng(s)
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Reverses text whose UTF-8 bytes were decoded as windows-1251 by re-encoding to those bytes
    ''' and decoding them as UTF-8. For example, "Рї" becomes bytes D0 BF and then "п".
    ''' </summary>
    Friend Function Cp1251ToUTF8(ByVal s As String) As String
        Dim utf8 = System.Text.Encoding.GetEncoding("utf-8")
        Dim cp1251 = System.Text.Encoding.GetEncoding("windows-1251")

        Dim temp As Byte() = cp1251.GetBytes(s)
        Dim count As Integer = 0

        For i As Integer = 0 To temp.Length - 1
            ' Characters that windows-1251 cannot represent become byte 63 ('?'). Four or more in
            ' a row are taken as a sign the text was not mis-decoded, and the input is returned
            ' unchanged.
            If temp(i) = 63 Then
                count += 1
                If count >= 4 Then
                    Return s
                End If
            Else
                count = 0
            End If
        Next

        Dim res As String = utf8.GetString(temp)

        Return res
    End Function

    Friend Sub AddFilesToObj(ByVal Files As List(Of User.PersonalInfo2.UserFilesInfo), ByVal D As String, Optional ByVal LoadICO As Boolean = False)
        Dim t() As String = Split(D, "/|\")
        For Each s As String In t
            Dim val As String() = Split(s, "/*\")
            ' A record needs at least four fields and a numeric id; anything else is silently
            ' skipped. With four fields the fifth defaults to "0", and a non-numeric fifth field
            ' becomes -1.
            If val.Length >= 4 And IsNumeric(val(0)) Then
                ' The Try sits inside the loop, so one malformed record is logged and skipped
                ' while the remaining records are still added.
                Try
                    If val.Length < 5 Then
                        ReDim Preserve val(4)
                        val(4) = "0"
                    End If
                    If IsNumeric(val(1)) = False Then val(1) = DateToBinary(Now)
                    If IsNumeric(val(4)) = False Then val(4) = -1
                    Dim D2 = DateFromBinary(val(1))
                    ' A date that decodes as binary to a year before 2000 is reread as a Unix
                    ' timestamp, so both stored formats are accepted.
                    If D2.Year < 2000 Then D2 = DateFromUNIXtime(val(1))
                    ' Fields 3 and 2 are passed to the constructor in that order, the reverse of
                    ' their position in the record.
                    Files.Add(New User.PersonalInfo2.UserFilesInfo(CLng(val(0)), val(3), val(2), D2, CLng(val(4)), LoadICO))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If
        Next
    End Sub

End Module
