' Script-callable functions that a billing script engine uses to read subscriber and tariff data,
' open SSH, Telnet and FTP sessions, move files over FTP, and export or import user data. Most of
' them strip spaces and double quotes from the raw argument strings and return a value the engine
' can splice back into the script, often wrapped in double quotes. Subscriber queries find the
' user through FindUSRindex2 and fall back to "0", "-1", False or Date.MaxValue when nobody
' matches. Create functions register the new client in the engine's CreatedObjects list under a
' pointer from GetUniquePtr and return that pointer. The FTP transfer functions later find the
' client again with FindObjIndex, so a Create call must come before them.
Imports System.Net.Sockets
Imports Renci.SshNet
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Mail
Imports System.Collections.Generic
Imports OpenPop
Imports OpenPop.Pop3
Imports System.Text.RegularExpressions
Imports System.Text


Namespace ZentaLia
Partial Module ApiCore


    ''' <summary>
    ''' Returns the first argument unchanged when it is numeric; otherwise it evaluates the
    ''' argument, first with the engine's command processor and then with the script evaluator, and
    ''' falls back to the raw text when neither gives a result.
    ''' </summary>
    Friend Function API_ReturnValue(Params() As String, SE As ScriptEngine, CmdInd As Integer) As String

        Dim Par0 As String = Params(0)

        Dim isNum As Boolean = IsNumeric(Params(0))

        ' The two retries swap the decimal separator, so "2.5" and "2,5" both count as numbers
        ' whichever separator the current culture expects.
        If isNum = False Then isNum = IsNumeric(Params(0).Replace(",", "."))
        If isNum = False Then isNum = IsNumeric(Params(0).Replace(".", ","))

        If isNum = False Then
            Try

                Try
                    Dim IsError3 As Boolean = False
                    Dim ProccomResult3 As Object = Nothing
                    Try
                        ' The parentheses make the whole argument one expression for
                        ' ProcessCommand. An exception is only recorded, so the script evaluator
                        ' can still be tried.
                        ProccomResult3 = SE.ProcessCommand("(" & Par0 & ")", CmdInd, False) 'Выполняем команду 
                    Catch
                        IsError3 = True
                    End Try
                    ' A result of Nothing is treated like a failure and falls through to the next
                    ' evaluator.
                    If IsError3 = False AndAlso Not IsNothing(ProccomResult3) Then
                        Return CStr(ProccomResult3)
                    End If

                    ' The flag is cleared and then read back as MSscriptEval's failure signal. A
                    ' space is added after every "&" before evaluation.
                    IsError3 = False : ProccomResult3 = SE.MSscriptEval(Par0.Replace("&", "& "), IsError3)
                    If IsError3 = False Then Return CStr(ProccomResult3)
                Catch ex As Exception
                End Try

                ' Reached when both evaluators fail or throw. The caller gets its own argument
                ' back untouched.
                Return Params(0)
            Catch ex As Exception
                Return Params(0)
            End Try
        Else
            Return Par0
        End If

    End Function

    ''' <summary>
    ''' The length comes from the first argument, with Int truncating before CInt, so "5.9" gives
    ''' Int(5.9) = 5 characters drawn from MyParams.EtalonChars. A missing or non-numeric argument
    ''' yields an empty quoted string.
    ''' </summary>
    Friend Function API_GetRandomString(Params As String()) As String
        If Params.Length > 0 Then
            If IsNumeric(Params(0)) Then
                Return Chr(34) & GetRandomString(CInt(Int(Params(0))), MyParams.EtalonChars) & Chr(34)
            Else
                Return Chr(34) & Chr(34)
            End If
        Else
            Return Chr(34) & Chr(34)
        End If
    End Function

    ''' <summary>
    ''' Returns the user's StatusON as "True" or "False". An unknown user reads as "False", the same
    ''' as a user who is switched off.
    ''' </summary>
    Friend Function API_GetState(Params() As String) As String

        ' Spaces are trimmed before quotes, so ' "ab" ' becomes ab, but in '" ab"' the space
        ' inside the quotes survives as " ab".
        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            Return CStr(Usr.Billing.StatusON)
        Else
            Return CStr(False)
        End If

    End Function

    ''' <summary>
    ''' The personal fee is reported only while PersonalFeeAlgoritm is above zero. A user without an
    ''' algorithm and an unknown user both return 0, so callers cannot tell the two apart.
    ''' </summary>
    Friend Function API_GetPersonalFee(Params() As String) As Single

        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            If Usr.Billing.PersonalFeeAlgoritm > 0 Then
                Return Usr.Billing.PersonalFee
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns the raw algorithm code. 0 stands for both "no personal algorithm" and "no such
    ''' user".
    ''' </summary>
    Friend Function API_GetPersonalFeeAlgoritm(Params() As String) As Integer

        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            Return Usr.Billing.PersonalFeeAlgoritm
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Mirrors API_GetPersonalFee for credit: the value is converted to Single and returned only
    ''' while PersonalCreditAlgoritm is above zero.
    ''' </summary>
    Friend Function API_GetPersonalCredit(Params() As String) As Single

        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            If Usr.Billing.PersonalCreditAlgoritm > 0 Then
                Return CSng(Usr.Billing.PersonalCredit)
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns the credit algorithm code, or 0 when the user is unknown.
    ''' </summary>
    Friend Function API_GetPersonalCreditAlgoritm(Params() As String) As Integer

        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            Return Usr.Billing.PersonalCreditAlgoritm
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Returns ActiveState.DaysToStop3 in quotes. The quoted "-1" marks an unknown user.
    ''' </summary>
    Friend Function API_DaysToStop(Params() As String) As String

        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            Return Chr(34) & Usr.ActiveState.DaysToStop3 & Chr(34)
        Else
            Return Chr(34) & "-1" & Chr(34)
        End If


    End Function

    ''' <summary>
    ''' DaysToStop2 is turned into a string with CStr and then formatted by ReturnDate. An unknown
    ''' user gets Date.MaxValue, which reads as a stop date that never comes.
    ''' </summary>
    Friend Function API_DateToStop(Params() As String) As String

        Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
        If Not IsNothing(Usr) Then
            Return ReturnDate(CStr(Usr.ActiveState.DaysToStop2))
        Else
            Return ReturnDate(CStr(Date.MaxValue))
        End If


    End Function

    ''' <summary>
    ''' Looks the tariff up by name and returns its receive limit in quotes. A null or empty
    ''' argument list, or an unknown tariff, gives "-1".
    ''' </summary>
    Friend Function API_GetTarifLimitRx(Params() As String) As String

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then

                Dim Tar As Settings.TarifInfo = FindTarifIndex(Params(0).Trim(Chr(32)).Trim(Chr(34)), False, Nothing)
                If Not IsNothing(Tar) Then

                    ' Cnt starts at 0, so a tariff with limits switched off reports "0", which is
                    ' distinct from the "-1" for an unknown tariff.
                    Dim Cnt As Int64 = 0 : If Tar.LimitsOnOFF = True Then
                        If Tar.UseTimeBilling = True Then
                            ' DayOfWeek counts Sunday as 0, so Monday (1) maps to 0 and Sunday
                            ' maps to -1 and then to 6.
                            Dim DayInd As Integer = (Now.DayOfWeek - 1) : If DayInd < 0 Then DayInd = 6
                            ' The table is read by the current hour (0 to 23). A
                            ' zero entry means the hour has no setting of its own, so the
                            ' tariff-wide TopRx applies.
                            Cnt = CLng(Tar.TimeBilling.TopRx24h(Now.Hour)) : If Cnt = 0 Then Cnt = Tar.TopRx
                        Else
                            Cnt = Tar.TopRx
                        End If
                    End If

                    Return Chr(34) & Cnt & Chr(34)

                Else
                    Return Chr(34) & "-1" & Chr(34)
                End If

            Else
                Return Chr(34) & "-1" & Chr(34)
            End If
        Else
            Return Chr(34) & "-1" & Chr(34)
        End If

    End Function

    ''' <summary>
    ''' Transmit-side twin of API_GetTarifLimitRx, with the same "0" and "-1" results.
    ''' </summary>
    Friend Function API_GetTarifLimitTx(Params() As String) As String

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then

                Dim Tar As Settings.TarifInfo = FindTarifIndex(Params(0).Trim(Chr(32)).Trim(Chr(34)), False, Nothing)
                If Not IsNothing(Tar) Then

                    Dim Cnt As Int64 = 0 : If Tar.LimitsOnOFF = True Then
                        If Tar.UseTimeBilling = True Then
                            Dim DayInd As Integer = (Now.DayOfWeek - 1) : If DayInd < 0 Then DayInd = 6
                            ' The hour rule is the same as for Rx. A zero hourly
                            ' entry falls back to the tariff-wide TopTx.
                            Cnt = CLng(Tar.TimeBilling.TopTx24h(Now.Hour)) : If Cnt = 0 Then Cnt = Tar.TopTx
                        Else
                            Cnt = Tar.TopTx
                        End If
                    End If

                    Return Chr(34) & Cnt & Chr(34)

                Else
                    Return Chr(34) & "-1" & Chr(34)
                End If

            Else
                Return Chr(34) & "-1" & Chr(34)
            End If
        Else
            Return Chr(34) & "-1" & Chr(34)
        End If

    End Function

    ''' <summary>
    ''' Returns the user's current transmit speed from ActiveState.CurTx in quotes, or "-1" when
    ''' there is no argument or no such user.
    ''' </summary>
    Friend Function API_GetTxSpeed(Params() As String) As String

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then

                Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
                If Not IsNothing(Usr) Then
                    Return Chr(34) & Usr.ActiveState.CurTx & Chr(34)
                Else
                    Return Chr(34) & "-1" & Chr(34)
                End If

            Else
                Return Chr(34) & "-1" & Chr(34)
            End If
        Else
            Return Chr(34) & "-1" & Chr(34)
        End If

    End Function

    ''' <summary>
    ''' Returns the receive-side counterpart, read from ActiveState.CurRx.
    ''' </summary>
    Friend Function API_GetRxSpeed(Params() As String) As String

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then

                Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
                If Not IsNothing(Usr) Then
                    Return Chr(34) & Usr.ActiveState.CurRx & Chr(34)
                Else
                    Return Chr(34) & "-1" & Chr(34)
                End If

            Else
                Return Chr(34) & "-1" & Chr(34)
            End If
        Else
            Return Chr(34) & "-1" & Chr(34)
        End If

    End Function

    ''' <summary>
    ''' Needs host, numeric port, user and password. The limit check refuses a new session once 255
    ''' objects exist, because Count &gt; 254 is then true. Success returns the quoted pointer, and
    ''' any refusal returns the quoted "0".
    ''' </summary>
    Friend Function API_CreateSSHConnection(Params() As String, SE As ScriptEngine) As String
        If SE.CreatedObjects.Count > 254 Then Return Chr(34) & 0 & Chr(34)
        If Not IsNothing(Params) Then
            If Params.Length > 3 Then
                If IsNumeric(Params(1)) Then
                    ' The pointer is taken before connecting, so it is reserved even if the
                    ' connection later fails.
                    Dim NewPtr As Integer = SE.GetUniquePtr()
                    Params(1) = Params(1).Trim(Chr(32))
                    Params(2) = Params(2).Trim(Chr(32))
                    Params(3) = Params(3).Trim(Chr(32))

                    GetVal(Params(0))
                    GetVal(Params(1))
                    GetVal(Params(2))
                    GetVal(Params(3))

                    Dim ConnectionMethods As New List(Of AuthenticationMethod)
                    Dim PassAuthentication As New PasswordAuthenticationMethod(Params(2), Params(3))
                    ConnectionMethods.Add(PassAuthentication)
                    ' The user name goes both to ConnectionInfo and to the password method built
                    ' above, which is the only authentication method offered.
                    Dim ConInfo As New ConnectionInfo(Params(0), CInt(Params(1)), Params(2), ConnectionMethods.ToArray)
                    Dim SSHClient As New SshClient(ConInfo)
                    ' The client is added to CreatedObjects together with the user and password as
                    ' soon as Connect returns. It stays registered even when IsConnected is false
                    ' and "0" is returned.
                    SSHClient.Connect() : SE.CreatedObjects.Add(New ScriptEngine.CreatedObjectsInfo(NewPtr, ScriptEngine.PtrType.SSH, SSHClient, Params(2), Params(3)))
                    If SSHClient.IsConnected = True Then Return Chr(34) & NewPtr & Chr(34) Else Return Chr(34) & 0 & Chr(34)
                Else
                    Return Chr(34) & 0 & Chr(34)
                End If
            Else
                Return Chr(34) & 0 & Chr(34)
            End If
        Else
            Return Chr(34) & 0 & Chr(34)
        End If
    End Function

    ''' <summary>
    ''' Takes the same four arguments as the SSH variant. Here quotes are trimmed from the host, and
    ''' spaces and quotes from the others, before TelnetConnections is built.
    ''' </summary>
    Friend Function API_CreateTelnetConnection(Params() As String, SE As ScriptEngine) As String
        If SE.CreatedObjects.Count > 254 Then Return Chr(34) & 0 & Chr(34)
        If Not IsNothing(Params) Then
            If Params.Length > 3 Then
                If IsNumeric(Params(1)) Then
                    Dim NewPtr As Integer = SE.GetUniquePtr()

                    Params(0) = Params(0).Trim(Chr(34))
                    Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
                    Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))
                    Params(3) = Params(3).Trim(Chr(32)).Trim(Chr(34))

                    Dim TelnetClient As New TelnetConnections(Params(0), CInt(Params(1)), 15)
                    ' The session is registered before IsConnected is checked, so a failed
                    ' connection still holds a slot and a pointer.
                    SE.CreatedObjects.Add(New ScriptEngine.CreatedObjectsInfo(NewPtr, ScriptEngine.PtrType.Telnet, TelnetClient, Params(2), Params(3)))
                    If TelnetClient.IsConnected = True Then Return Chr(34) & NewPtr & Chr(34) Else Return Chr(34) & 0 & Chr(34)
                Else
                    Return Chr(34) & 0 & Chr(34)
                End If
            Else
                Return Chr(34) & 0 & Chr(34)
            End If
        Else
            Return Chr(34) & 0 & Chr(34)
        End If
    End Function

    ''' <summary>
    ''' Needs host, user and password, with no port argument. Success is judged by FTPclient leaving
    ''' ErrText empty after construction.
    ''' </summary>
    Friend Function API_CreateFTPConnection(Params() As String, SE As ScriptEngine) As String

        If SE.CreatedObjects.Count > 254 Then Return Chr(34) & 0 & Chr(34)
        If Not IsNothing(Params) Then
            If Params.Length > 2 Then
                Dim NewPtr As Integer = SE.GetUniquePtr()
                Params(0) = Params(0).Trim(Chr(34))
                Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
                Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))
                ' An empty password is replaced with "Anonymous" before the client is built.
                If Params(2).Length = 0 Then Params(2) = "Anonymous"

                Dim FTPCon As New FTPclient(Params(0), Params(1), Params(2))
                SE.CreatedObjects.Add(New ScriptEngine.CreatedObjectsInfo(NewPtr, ScriptEngine.PtrType.FTP, FTPCon, Params(1), Params(2)))
                If FTPCon.ErrText.Length = 0 Then Return Chr(34) & NewPtr & Chr(34) Else Return Chr(34) & 0 & Chr(34)

            Else
                Return Chr(34) & 0 & Chr(34)
            End If
        Else
            Return Chr(34) & 0 & Chr(34)
        End If
    End Function

    ''' <summary>
    ''' Arguments are the FTP pointer, a file name relative to ConfPath\Scripts\Files, and the
    ''' remote path. "True" comes back once the pointer is found in CreatedObjects; the upload
    ''' itself runs only for an FTP object with exactly three arguments.
    ''' </summary>
    Friend Function API_FTPUploadFile(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then
                    Params(0) = Params(0).Trim(Chr(32)).Trim(Chr(34))
                    Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
                    Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))

                    If IsNumeric(Params(0)) Then
                        Dim FindIndex As Integer = SE.FindObjIndex(CInt(Params(0)))
                        If FindIndex > -1 Then

                            If SE.CreatedObjects(FindIndex).PtrType = ScriptEngine.PtrType.FTP Then
                                If Params.Length = 3 Then

                                    Params(1) = Params(1).Trim(Chr(34))
                                    ' The loop is needed because one Replace pass leaves "..." as
                                    ' ".."; "a...b" becomes "a..b" and then "a.b", so the name
                                    ' ends with no ".." left in it.
                                    While InStr(Params(1), "..") > 0 : Params(1) = Params(1).Replace("..", ".") : End While
                                    Dim LocFileName As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(1))

                                    CType(SE.CreatedObjects(FindIndex).Obj, FTPclient).Upload(LocFileName.Trim(Chr(34)), Params(2), True)
                                End If
                            End If

                            ' Reached only when FindObjIndex found the pointer. An unknown pointer
                            ' or a non-numeric first argument falls through to "False".
                            Return CStr(True)

                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Any exception is logged and the call reports "False".
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return CStr(False)
    End Function

    ''' <summary>
    ''' Has the same argument layout and return rules as API_FTPUploadFile, but hands a whole local
    ''' folder to UploadDirectory.
    ''' </summary>
    Friend Function API_FTPUploadDirectory(Params() As String, SE As ScriptEngine) As String

        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then
                    Params(0) = Params(0).Trim(Chr(32)).Trim(Chr(34))
                    Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
                    Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))

                    If IsNumeric(Params(0)) Then
                        Dim FindIndex As Integer = SE.FindObjIndex(CInt(Params(0)))
                        If FindIndex > -1 Then

                            If SE.CreatedObjects(FindIndex).PtrType = ScriptEngine.PtrType.FTP Then
                                If Params.Length = 3 Then

                                    Params(1) = Params(1).Trim(Chr(34))
                                    While InStr(Params(1), "..") > 0 : Params(1) = Params(1).Replace("..", ".") : End While
                                    Dim LocFileName As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(1))

                                    CType(SE.CreatedObjects(FindIndex).Obj, FTPclient).UploadDirectory(LocFileName.Trim(Chr(34)), Params(2), False, True)
                                End If
                            End If

                            Return CStr(True)

                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return CStr(False)

    End Function

    ''' <summary>
    ''' Arguments are the pointer, the remote file and a local name under Scripts\Files. This
    ''' variant needs at least three arguments, and here the local name is the one whose dots are
    ''' collapsed.
    ''' </summary>
    Friend Function API_FTPDownloadFile(Params() As String, SE As ScriptEngine) As String

        Try
            If Not IsNothing(Params) Then
                If Params.Length > 2 Then
                    Params(0) = Params(0).Trim(Chr(32)).Trim(Chr(34))
                    Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
                    Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))

                    If IsNumeric(Params(0)) Then
                        Dim FindIndex As Integer = SE.FindObjIndex(CInt(Params(0)))
                        If FindIndex > -1 Then

                            If SE.CreatedObjects(FindIndex).PtrType = ScriptEngine.PtrType.FTP Then
                                If Params.Length = 3 Then
                                    Params(2) = Params(2).Trim(Chr(34))
                                    While InStr(Params(2), "..") > 0 : Params(2) = Params(2).Replace("..", ".") : End While
                                    Dim LocFileName As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(2))

                                    CType(SE.CreatedObjects(FindIndex).Obj, FTPclient).Download(Params(1), LocFileName.Trim(Chr(34)), True)
                                End If
                            End If

                            ' "True" means only that the pointer was found. The download runs only
                            ' for an FTP object with exactly three arguments.
                            Return CStr(True)

                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return CStr(False)

    End Function

    ''' <summary>
    ''' Arguments are the target file, a user, a tariff name, a group name, a column list, a
    ''' separator and an encoding. Only the first argument is required.
    ''' </summary>
    Friend Function API_MakeDataExport(Params As String()) As String

        Try
            If Params.Length = 0 Then Return CStr(False)
            Params(0) = Params(0).Trim(Chr(32)).Trim(Chr(34))
            ' Padding the array to seven entries leaves each missing optional argument as Nothing,
            ' which the lines below turn into "".
            ReDim Preserve Params(6)
            If IsNothing(Params(1)) Then Params(1) = "" Else Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(2)) Then Params(2) = "" Else Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(3)) Then Params(3) = "" Else Params(3) = Params(3).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(4)) Then Params(4) = "" Else Params(4) = Params(4).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(5)) Then Params(5) = "" Else Params(5) = Params(5).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(6)) Then Params(6) = "" Else Params(6) = Params(6).Trim(Chr(32)).Trim(Chr(34))

            ' UTF-8 without a byte-order mark is the default. The seventh argument may be a code
            ' page number such as 65001 or an encoding name, and an unknown one silently keeps
            ' UTF-8.
            Dim Compression As Text.Encoding = New Text.UTF8Encoding(False)
            Try
                If Params(6).Length > 0 Then
                    If IsNumeric(Params(6)) Then
                        Compression = Text.Encoding.GetEncoding(CInt(Params(6)))
                    Else
                        Compression = Text.Encoding.GetEncoding(Params(6))
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Tariff and group GUIDs share one list, so a user matches when either the tariff or
            ' the group matches, not only when both do.
            Dim Filters As New List(Of Int64)
            Dim TarFilter As Settings.TarifInfo = FindTarifIndex(Params(2), False, Nothing)
            If Not IsNothing(TarFilter) Then Filters.Add(TarFilter.GUID)
            Dim ClientGroupFilter As Settings.GroupInfo = FindGroupIndex(Params(3))
            If Not IsNothing(ClientGroupFilter) Then Filters.Add(ClientGroupFilter.GUID)
            Dim Usr1 As User = FindUSRindex2(Params(1), Nothing, False, -1, False)


            GetVal(Params(0))
            While InStr(Params(0), "..") > 0 : Params(0) = Params(0).Replace("..", ".") : End While
            Dim TargetFileName As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))
            Dim AddUsrs As New List(Of User)

            ' With no filter and no single user, every user is exported. With only a user given,
            ' the list starts empty and holds just that user.
            If Filters.Count = 0 And IsNothing(Usr1) Then
                SyncLock UsersArray
                    AddUsrs.AddRange(UsersArray)
                End SyncLock
            ElseIf Filters.Count > 0 Then
                Dim CopyUsr As New List(Of User)
                ' The snapshot is taken under the lock so filtering can run without holding
                ' UsersArray.
                SyncLock UsersArray
                    CopyUsr.AddRange(UsersArray)
                End SyncLock
                ' Walking backwards means matched users appear in the export in reverse of their
                ' order in UsersArray.
                For n As Integer = CopyUsr.Count - 1 To 0 Step -1
                    Dim Item = CopyUsr(n)
                    If Filters.IndexOf(Item.Billing.Tarif.GUID) > -1 Or Filters.IndexOf(Item.Billing.Group.GUID) > -1 Then
                        AddUsrs.Add(Item)
                    End If
                Next
                CopyUsr.Clear() : CopyUsr = Nothing
            End If

            ' The single named user is appended unless a user with the same ShortGUID is already
            ' listed. The GoTo jumps past the Add on a match.
            If Not IsNothing(Usr1) Then
                For Each itm In AddUsrs
                    If itm.Autorize.ShortGUID = Usr1.Autorize.ShortGUID Then
                        GoTo SkipAddUsr
                    End If
                Next
                AddUsrs.Add(Usr1)
SkipAddUsr:
            End If


            Dim ExportedColums As New List(Of Int64)
            ' An empty column argument falls back to MyParams.ColumnsToExport split on "*".
            ' Otherwise the list is split on commas, and non-numeric entries are dropped, so
            ' "1,x,3" gives columns 1 and 3.
            If Params(4).Length = 0 Then
                Dim columns As String() = MyParams.ColumnsToExport.Split(CChar("*"))
                For Each ColumnVal In columns
                    If IsNumeric(ColumnVal) Then
                        ExportedColums.Add(CLng(ColumnVal))
                    End If
                Next
            Else
                Dim columns As String() = Params(4).Split(CChar(","))
                For Each ColumnVal In columns
                    If IsNumeric(ColumnVal) Then
                        ExportedColums.Add(CLng(ColumnVal))
                    End If
                Next
            End If

            ' A separator given here overwrites the shared MyParams value, so later exports that
            ' pass none reuse it.
            If Params(5).Length > 0 Then MyParams.ExportDataSerarationChar = Params(5)
            ' WriteAllText replaces any existing file with the same name.
            File.WriteAllText(TargetFileName, ExportUsrData(AddUsrs.ToArray, ExportedColums, MyParams.ExportDataSerarationChar), Compression)

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return CStr(False)
        End Try
        ' True is returned once the file has been written.
        Return CStr(True)

    End Function

    ''' <summary>
    ''' Arguments are the source file, a column list, a separator, the create-rewrite flag, the
    ''' edit-rewrite flag and an encoding. Only the file name is required, and the padding rules and
    ''' "False" on exception are the same as for export.
    ''' </summary>
    Friend Function API_MakeDataImport(Params As String()) As String

        Try
            If Params.Length = 0 Then Return CStr(False)
            Params(0) = Params(0).Trim(Chr(32)).Trim(Chr(34))
            ReDim Preserve Params(6)
            If IsNothing(Params(1)) Then Params(1) = "" Else Params(1) = Params(1).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(2)) Then Params(2) = "" Else Params(2) = Params(2).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(3)) Then Params(3) = "" Else Params(3) = Params(3).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(4)) Then Params(4) = "" Else Params(4) = Params(4).Trim(Chr(32)).Trim(Chr(34))
            If IsNothing(Params(5)) Then Params(5) = "" Else Params(5) = Params(5).Trim(Chr(32)).Trim(Chr(34))

            Dim Compression As Text.Encoding = New Text.UTF8Encoding(False)
            Try
                ' The encoding follows the same rules as export: a number or name is accepted, and
                ' a bad value keeps UTF-8 without BOM.
                If Params(5).Length > 0 Then
                    If IsNumeric(Params(5)) Then
                        Compression = Text.Encoding.GetEncoding(CInt(Params(5)))
                    Else
                        Compression = Text.Encoding.GetEncoding(Params(5))
                    End If
                End If
            Catch ex As Exception
            End Try

            GetVal(Params(0))
            While InStr(Params(0), "..") > 0 : Params(0) = Params(0).Replace("..", ".") : End While
            Dim SourceFileName As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))

            Dim ImportedColums As New List(Of Int64)
            ' With no column list, ColumnsToExport is reused, so import and export share the same
            ' default column layout.
            If Params(1).Length = 0 Then
                Dim columns As String() = MyParams.ColumnsToExport.Split(CChar("*"))
                For Each ColumnVal In columns
                    If IsNumeric(ColumnVal) Then
                        ImportedColums.Add(CLng(ColumnVal))
                    End If
                Next
            Else
                Dim columns As String() = Params(1).Split(CChar(","))
                For Each ColumnVal In columns
                    If IsNumeric(ColumnVal) Then
                        ImportedColums.Add(CLng(ColumnVal))
                    End If
                Next
            End If

            ' As with export, a separator given here is stored in MyParams and persists for later
            ' imports.
            If Params(2).Length > 0 Then MyParams.ImportDataSerarationChar = Params(2)
            Dim CreateRewrite As Boolean = False
            Dim EditRewrite As Boolean = False
            ' TryParse accepts only "True" or "False", in any letter case. Anything else, such as
            ' "1" or "", leaves the flag False.
            Boolean.TryParse(Params(3), CreateRewrite)
            Boolean.TryParse(Params(4), EditRewrite)

            ImportUsrData(SourceFileName, ImportedColums, MyParams.ImportDataSerarationChar, CreateRewrite, EditRewrite, Compression)

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return CStr(False)
        End Try
        ' As with export, True is returned once the import has completed.
        Return CStr(True)

    End Function

    ''' <summary>
    ''' Returns the balance rounded to two places, away from zero, so 10.125 becomes "10.13". When
    ''' the engine's FromRemoveUserTrigger flag is set, the user is looked up with
    ''' FindRemovedUSRindex2 instead.
    ''' </summary>
    Friend Function API_GetMoney(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
                    If Not IsNothing(Usr) Then
                        Return Chr(34) & Math.Round(CDbl(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero) & Chr(34)
                    Else
                        Return Chr(34) & "0" & Chr(34)
                    End If
                Else
                    Dim TestUsr As User = FindRemovedUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), -1)
                    If Not IsNothing(TestUsr) Then
                        Return Chr(34) & Math.Round(CDbl(TestUsr.Billing.Money), 2, MidpointRounding.AwayFromZero) & Chr(34)
                    Else
                        Return Chr(34) & "0" & Chr(34)
                    End If
                End If
            Else
                Return Chr(34) & "0" & Chr(34)
            End If
        Else
            Return Chr(34) & "0" & Chr(34)
        End If
    End Function

    ''' <summary>
    ''' Uses the same lookup switch as API_GetMoney, but PrevMoney is returned without rounding. A
    ''' missing argument or unknown user gives a quoted "0".
    ''' </summary>
    Friend Function API_GetPrevMoney(Params() As String, SE As ScriptEngine) As String

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim Usr As User = FindUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), Nothing, False, -1, False)
                    If Not IsNothing(Usr) Then
                        Return Chr(34) & Usr.Billing.PrevMoney & Chr(34)
                    Else
                        Return Chr(34) & "0" & Chr(34)
                    End If
                Else
                    Dim TestUsr As User = FindRemovedUSRindex2(Params(0).Trim(Chr(32)).Trim(Chr(34)), -1)
                    If Not IsNothing(TestUsr) Then
                        Return Chr(34) & TestUsr.Billing.PrevMoney & Chr(34)
                    Else
                        Return Chr(34) & "0" & Chr(34)
                    End If
                End If
            Else
                Return Chr(34) & "0" & Chr(34)
            End If
        Else
            Return Chr(34) & "0" & Chr(34)
        End If

    End Function

End Module
End Namespace
