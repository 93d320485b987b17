' Looks up entries in shared in-memory collections and runs the first-start setup. The two `_Core`
' functions are recursive binary searches: one over `DHCP_POOL2` by `IP_INT`, one over
' `MyParams.UsersGUIDs` by `Autorize.ShortGUID`. They return the match, and through `LastCenter`
' they also return a position next to it or where the key would fit. Templates and plugins are
' found by a linear scan on ID. `FirstStart.ShowDialog` either runs a silent Windows setup or runs
' a console wizard. The wizard collects database settings from `SILENT_INSTALL_DICT` or from
' prompts, loops until `TestDB` succeeds, creates the database, collects admin credentials and
' registers an admin cashier.
Imports System.Data.OleDb
Imports System.Security.Cryptography.X509Certificates
Imports MySqlConnector
Imports PasswordGenerator
Imports System.Security.Permissions
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports Renci.SshNet
Imports System.IO.Compression
Imports System.IO.Ports
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Net.Sockets
Imports EldaTor.Settings
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Serialization
Imports System.Data.SqlTypes
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports MikroTik
Imports EldaTor.CryptoControler
Imports System.ServiceModel.Channels


Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' Binary search of `DHCP_POOL2` between `StartPos` and `EndPos` inclusive. It assumes the pool
    ''' is sorted ascending by `IP_INT`. It returns the index or -1. On a hit, `LastCenter` becomes
    ''' index+1. On a miss, `LastCenter` becomes the position where `IP_INT` would fit.
    ''' </summary>
    Private Function FastFindIPindexInPool_Core(ByVal IP_INT As Integer, ByVal StartPos As Integer, ByVal EndPos As Integer, Optional ByRef LastCenter As Integer = -1) As Integer
        Dim Center As Integer = -1, Founded As Boolean = False
        Try
            ' While the window holds more than two slots, the code halves it. Each call tests both
            ' `Center` and `Center + 1`, so the recursive window may keep `Center` as its edge and
            ' still shrink. For example, (0,3) gives `Center` 1, then (1,3) or (0,1).
            If EndPos - StartPos > 1 Then
                Center = Math.Floor((EndPos + StartPos) / 2)
                ' A null slot at `Center` or `Center + 1` ends the search with -1. `LastCenter` is
                ' left unchanged, because the `Return` inside `Try` skips the position code at the
                ' end.
                If IsNothing(DHCP_POOL2(Center)) Then
                    Return -1
                Else
                    If DHCP_POOL2.Count > Center + 1 Then
                        If IsNothing(DHCP_POOL2(Center + 1)) Then Return -1
                    End If
                End If
                If DHCP_POOL2(Center).IP_INT = IP_INT Then
                    LastCenter = Center + 1
                    Return Center
                ElseIf DHCP_POOL2.Count > Center + 1 AndAlso DHCP_POOL2(Center + 1).IP_INT = IP_INT Then
                    LastCenter = Center + 2
                    Return Center + 1
                ElseIf DHCP_POOL2(Center).IP_INT < IP_INT Then 'search above
                    ' The recursive result is returned directly, so on a miss only the innermost
                    ' call computes `LastCenter`.
                    Return FastFindIPindexInPool_Core(IP_INT, Center, EndPos, LastCenter)
                Else 'search below
                    Return FastFindIPindexInPool_Core(IP_INT, StartPos, Center, LastCenter)
                End If
            Else
                ' A window of two or fewer slots is scanned linearly. The `Count` check skips
                ' indexes past the end of the list, so an `EndPos` beyond the list does not throw.
                For ai As Integer = StartPos To EndPos
                    If DHCP_POOL2.Count > ai Then
                        If DHCP_POOL2(ai).IP_INT = IP_INT Then
                            LastCenter = ai + 1
                            Return ai
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' The exception is logged and control falls through to the end. If `Center` was
            ' already set, the position code is skipped and `LastCenter` receives the midpoint.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' `Center` is still -1 here only after an unmatched linear scan. Example with pool values
        ' [10,20,30,40] and a search for 25: (0,3) moves to (1,3), then to (1,2). The scan misses,
        ' so `Center` = floor(1.5)+1 = 2, which is before 30. A search for 5 gives 0, and a search
        ' for 50 gives `Count` = 4.
        If Center < 0 Then
            Dim NullDate As Long = -99999999999999999L
            Dim MaxDate As Long = 99999999999999999L
            If DHCP_POOL2.Count > 0 Then
                NullDate = CType(DHCP_POOL2(0).IP_INT, Long)
                MaxDate = CType(DHCP_POOL2(DHCP_POOL2.Count - 1).IP_INT, Long)
                Center = Math.Floor((EndPos + StartPos) / 2)
                If IP_INT < NullDate Then
                    Center = 0
                ElseIf IP_INT > MaxDate Then
                    Center = DHCP_POOL2.Count
                Else
                    Center += 1
                End If
            Else
                Center = 0
            End If
        End If
        LastCenter = Center
        Return -1
    End Function
    ''' <summary>
    ''' Ишем User по  users ShortGUID (Быстрая версия)
    ''' </summary>
    ''' <param name="ShortGUID"></param>
    ''' <returns></returns>
    ''' <remarks>Надо всегда возвращать потом объект user или больше ничего, и ничего никуда не пишем таблицы значения ! Только возвращаем User </remarks>
    Friend Function FastFindUSRindexFromShortGUID(ByVal ShortGUID As Long, Optional ByRef LastCenter As Integer = -1)
        ' Returns `Nothing` without searching until `MyParams.Initialized` is set. The return type
        ' is not declared, so the function returns `Object`. The fast core is tried first over 0
        ' to `UsersArray.Count-1`. If it returns nothing, `FindUSRindexFromShortGUID` is called
        ' with the same `ShortGUID`. `LastCenter` keeps whatever value the core left in it.
        Try
            If MyParams.Initialized Then
                Dim TestRes As User = FastFindUSRindexFromShortGUID_Core(ShortGUID, 0, UsersArray.Count - 1, LastCenter)
                If Not IsNothing(TestRes) Then
                    Return TestRes
                Else
                    Return FindUSRindexFromShortGUID(ShortGUID, 0, Nothing, -1)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same halving scheme as the IP search, but over `MyParams.UsersGUIDs` sorted by
    ''' `Autorize.ShortGUID`. It returns the `User` itself, not an index. On a hit, `LastCenter` is
    ''' set to index+1.
    ''' </summary>
    Private Function FastFindUSRindexFromShortGUID_Core(ByVal ShortGUID As Long, ByVal StartPos As Integer, ByVal EndPos As Integer, Optional ByRef LastCenter As Integer = -1) As User
        Dim Center As Integer = -1, Founded As Boolean = False
        Try
            If EndPos - StartPos > 1 Then
                Center = Math.Floor((EndPos + StartPos) / 2)
                ' The caller derives `EndPos` from `UsersArray.Count`, so the midpoint is checked
                ' against `UsersGUIDs.Count`. An out-of-range midpoint returns `Nothing` instead
                ' of throwing.
                If Center < 0 Or Center >= MyParams.UsersGUIDs.Count Then Return Nothing
                If IsNothing(MyParams.UsersGUIDs(Center)) Then
                    Return Nothing
                Else
                    If MyParams.UsersGUIDs.Count > Center + 1 Then
                        If IsNothing(MyParams.UsersGUIDs(Center + 1)) Then Return Nothing
                    End If
                End If
                If MyParams.UsersGUIDs(Center).Autorize.ShortGUID = ShortGUID Then
                    LastCenter = Center + 1
                    Return MyParams.UsersGUIDs(Center)
                ElseIf MyParams.UsersGUIDs.Count > Center + 1 AndAlso MyParams.UsersGUIDs(Center + 1).Autorize.ShortGUID = ShortGUID Then
                    LastCenter = Center + 2
                    Return MyParams.UsersGUIDs(Center + 1)
                ElseIf MyParams.UsersGUIDs(Center).Autorize.ShortGUID < ShortGUID Then 'search above
                    Return FastFindUSRindexFromShortGUID_Core(ShortGUID, Center, EndPos, LastCenter)
                Else 'search below
                    Return FastFindUSRindexFromShortGUID_Core(ShortGUID, StartPos, Center, LastCenter)
                End If
            Else
                For ai As Integer = StartPos To EndPos
                    If MyParams.UsersGUIDs.Count > ai Then
                        If MyParams.UsersGUIDs(ai).Autorize.ShortGUID = ShortGUID Then
                            LastCenter = ai + 1
                            Return MyParams.UsersGUIDs(ai)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Same position logic as the IP search. Example with keys [5,9]: the window (0,1) is
        ' scanned directly and the midpoint is 0. A search for 3 gives 0, a search for 7 gives 1,
        ' and a search for 12 gives `Count` = 2. `NullDate` starts at 0 but is overwritten
        ' whenever the list is not empty.
        If Center < 0 Then
            Dim NullDate As Long = 0
            Dim MaxDate As Long = 99999999999999999L
            If MyParams.UsersGUIDs.Count > 0 Then
                NullDate = CType(MyParams.UsersGUIDs(0).Autorize.ShortGUID, Long)
                MaxDate = CType(MyParams.UsersGUIDs(MyParams.UsersGUIDs.Count - 1).Autorize.ShortGUID, Long)
                Center = Math.Floor((EndPos + StartPos) / 2)
                If ShortGUID < NullDate Then
                    Center = 0
                ElseIf ShortGUID > MaxDate Then
                    Center = MyParams.UsersGUIDs.Count
                Else
                    Center += 1
                End If
            Else
                Center = 0
            End If
        End If
        LastCenter = Center
        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the first template in `MyParams.Templates` whose `ID` matches. It returns `Nothing`
    ''' when none matches or when the scan throws, after logging the exception.
    ''' </summary>
    Friend Function FindTemplateByID(ByVal ID As Long) As User.PersonalInfo2.UserFilesInfo
        Try
            For ai As Integer = 0 To MyParams.Templates.Count - 1
                Dim TestRes As User.PersonalInfo2.UserFilesInfo = MyParams.Templates(ai)
                If TestRes.ID = ID Then
                    Return TestRes
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first plugin in `PluginsList` with the given `ID`, using the same scan and the
    ''' same `Nothing` result on a miss or an exception.
    ''' </summary>
    Friend Function FindPluginByID(ByVal ID As Long) As Plugin
        Try
            For ai As Integer = 0 To PluginsList.Count - 1
                Dim TestRes As Plugin = PluginsList(ai)
                If TestRes.ID = ID Then
                    Return TestRes
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


End Module
Class FirstStart
    ''' <summary>
    ''' Set to `True` only as the last step of the console wizard, once every earlier step has
    ''' finished without an exception. It stays `False` on the Windows path and after any logged
    ''' failure.
    ''' </summary>
    Friend GoAhad As Boolean = False
    Friend NeedToEnd As Boolean = False
    Public Sub New()

    End Sub
    Private Sub ShowDialogWin()
        Try  'Здесь инициализацию первого запуска
            ' On this path no prompts are shown, and the admin cashier is created with an empty
            ' name and an empty password.
            Dim ADMINNAME As String = "", ADMINPASS As String = ""
            AddArchive()
            Dim EndTarifs As New List(Of String)
            ' The cashier's tariff list holds `NullTarif`, `NullGroup` and the last entry of
            ' `MyParams.Tarifs`. If `Tarifs` is empty, the index throws, the outer handler logs
            ' it, and the rest of the setup is skipped.
            EndTarifs.AddRange({NullTarif.GUID, NullGroup.GUID, MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID})
            Dim NewAdmin2 As New CashierInfo(ADMINNAME, ADMINPASS, "True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||", EndTarifs, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
            If Not IsNothing(NewAdmin2) Then
                AddStandartTools(NewAdmin2)
                MyParams.CashiersList.Add(NewAdmin2)
                ' Runs after `Add`, so the new cashier is already in `CashiersList` when the
                ' export is made.
                NW.ExportCashiers2(New SQL("", False, False, False, True, False, False, False, True, False, 0))
            End If
            ' Only the en-US language changes `WEB_Language`; any other language keeps its current
            ' value.
            If GetCurrLanguage("") = "en-US" Then MyParams.WEB_Language = "eng"
            MyParams.WEB_FTP = False
            ChangeHTTPconf(81, MyParams.WEB_CapPort, "", False)
            ChangeHTTPconf(82, MyParams.WEB_CapPort2, "2", True)
            WriteWEBConfig(True)
            DumpMikroRemote(True, True, False)
            ' These flags are assigned before `SaveCFG_BG.GO()` is started.
            ThisIsFirstStart = True
            FirstStartEnded = True
            MyParams.WriteLogs = False
            MyParams.Initialized = True
            Dim TR As New SaveCFG_BG
            TR.GO()
            ' The service restart command is issued first, then `StopMikroBILL(False)` runs.
            Core_Unix.UnixShell("systemctl restart EldaTor", True, False)
            StopMikroBILL(False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub ShowDialog()

        Try
            ' Windows always takes the non-interactive path and returns; everything below runs
            ' only on other systems.
            If IsWin Then
                ShowDialogWin()
                Return
            End If
            ' `kk` counts retries and is shared by the database loop, the admin loop and the
            ' `web_path` step. Dictionary values are read only while `kk` is 0. For example, one
            ' failed connection test sets `kk` to 1, and from then on the admin login and password
            ' are prompted for as well.
            Dim kk As Integer = 0
            Do
                Console.ForegroundColor = BaseConsoleColor
                Dim FromDict As Boolean = False
                Try
                    ' Each field follows the same pattern: use the `SILENT_INSTALL_DICT` value on
                    ' the first pass, otherwise prompt with the current value as the default.
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("db_ip") Then
                                MyParams.MySQLSrv = SILENT_INSTALL_DICT("db_ip")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.WriteLine(Strings(1744))
                    MyParams.MySQLSrv = ReadInputWithDefault(MyParams.MySQLSrv, "> ")
                    Console.WriteLine("")
                End If
                ' `FromDict` is reset before each field, so a dictionary hit on one field does not
                ' suppress the prompt for the next.
                FromDict = False
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("db_port") Then
                                MyParams.MySQL_Port = SILENT_INSTALL_DICT("db_port")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.WriteLine(Strings(1745))
                    MyParams.MySQL_Port = ReadInputWithDefault(MyParams.MySQL_Port, "> ")
                    Console.WriteLine("")
                End If
                FromDict = False
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("db_name") Then
                                MyParams.MySQL_DB_Name = SILENT_INSTALL_DICT("db_name")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.WriteLine(Strings(1746))
                    MyParams.MySQL_DB_Name = ReadInputWithDefault(MyParams.MySQL_DB_Name, "> ")
                    Console.WriteLine("")
                End If
                FromDict = False
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("db_login") Then
                                MyParams.MySQL_Login = SILENT_INSTALL_DICT("db_login")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.WriteLine(Strings(1747))
                    MyParams.MySQL_Login = ReadInputWithDefault(MyParams.MySQL_Login, "> ")
                    Console.WriteLine("")
                End If
                FromDict = False
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("db_pass") Then
                                MyParams.MySQL_Pass = SILENT_INSTALL_DICT("db_pass")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.WriteLine(Strings(1748))
                    MyParams.MySQL_Pass = ReadInputWithDefault(MyParams.MySQL_Pass, "> ")
                    Console.WriteLine("")
                End If
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            ' On the first pass, `check_db` equal to 0 leaves the loop without
                            ' calling `TestDB`.
                            If SILENT_INSTALL_DICT.ContainsKey("check_db") Then
                                If SILENT_INSTALL_DICT("check_db") = 0 Then
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' A successful test ends the loop. Otherwise all five fields are prompted for
                ' again, with the last entered values offered as defaults.
                If TestDB() Then Exit Do
                kk += 1
            Loop
            ' "Admin" is offered as the default login. The password has no default.
            Dim ADMINNAME As String = "Admin", ADMINPASS As String = ""
            ' `CreateDB` runs only after the connection loop has been left, either by a passing
            ' test or by `check_db` = 0.
            CreateDB("", False, True, True, Nothing, False, False, False)
            Do
                Dim FromDict As Boolean = False
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("admin_login") Then
                                ADMINNAME = SILENT_INSTALL_DICT("admin_login")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.ForegroundColor = BaseConsoleColor
                    Console.WriteLine(Strings(1749))
                    ADMINNAME = ReadInputWithDefault(ADMINNAME, "> ")
                    Console.WriteLine("")
                End If
                ' An empty login is rejected. `kk` is raised, so the next pass prompts instead of
                ' rereading the dictionary.
                If ADMINNAME.Length = 0 Then
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(Strings(1578))
                    Console.WriteLine()
                    kk += 1
                    Continue Do
                End If
                ' The password is cleared on each pass, so a retry never offers the rejected
                ' password as the default.
                ADMINPASS = ""
                FromDict = False
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If kk = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("admin_pass") Then
                                ADMINPASS = SILENT_INSTALL_DICT("admin_pass")
                                FromDict = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If Not FromDict Then
                    Console.WriteLine(Strings(1750))
                    ADMINPASS = ReadInputWithDefault(ADMINPASS, "> ")
                    Console.WriteLine("")
                End If
                ' The password must have at least 3 characters and must not be "admin" in any
                ' letter case; "ab" and "ADMIN" are both rejected. A rejection restarts the whole
                ' loop, so the login is asked again with the previous login as the default.
                If ADMINPASS.Length < 3 Or ADMINPASS.ToLower = "admin" Then
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(Strings(1578))
                    kk += 1
                    Continue Do
                End If
                Exit Do
            Loop
            ' Builds the admin cashier the same way as the Windows path, but with the collected
            ' credentials.
            AddArchive()
            Dim EndTarifs As New List(Of String)
            EndTarifs.AddRange({NullTarif.GUID, NullGroup.GUID, MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID})
            Dim NewAdmin2 As New CashierInfo(ADMINNAME, ADMINPASS, "True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||True||", EndTarifs, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
            If Not IsNothing(NewAdmin2) Then
                AddStandartTools(NewAdmin2)
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        ' Unlike the other dictionary keys, `admin_allowed_ip` is not limited to
                        ' `kk` = 0, so it is applied even after retries.
                        If SILENT_INSTALL_DICT.ContainsKey("admin_allowed_ip") Then
                            NewAdmin2.AvailableFrom = SILENT_INSTALL_DICT("admin_allowed_ip")
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                MyParams.CashiersList.Add(NewAdmin2)
                NW.ExportCashiers2(New SQL("", False, False, False, True, False, False, False, True, False, 0))
            End If
            Try
                If Not IsNothing(SILENT_INSTALL_DICT) Then
                    ' `web_path` is applied only if no retry happened anywhere in the wizard.
                    If kk = 0 Then
                        If SILENT_INSTALL_DICT.ContainsKey("web_path") Then
                            MyParams.WEBFolder = SILENT_INSTALL_DICT("web_path")
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            FirstStartEnded = True
            ' The `openssl` package is installed through apt after `FirstStartEnded` is set. If
            ' this command throws, `GoAhad` stays `False`.
            Core_Unix.UnixShell("apt install -y openssl", True, False)
            GoAhad = True
        Catch ex2 As Exception
            ErrorToLog(ex2, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Constructs an `SQL` object and reports its `isConnected` state. On success it prints in
    ''' green and closes the connection. On failure it prints in red, followed by `NT.SQL_Status`.
    ''' The console colour is left changed; `ShowDialog` resets it at the start of its next pass. An
    ''' exception is logged and counts as a failed test.
    ''' </summary>
    Public Function TestDB() As Boolean
        Try
            Console.WriteLine(Strings(1751))
            Dim NT As New SQL("", False, True, False, False, False, False, False, True, False, 0)
            If NT.isConnected Then
                Console.ForegroundColor = ConsoleColor.DarkGreen
                Console.WriteLine(Strings(18) + Environment.NewLine)
                NT.ConnectionClose()
                Return True
            Else
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine(Strings(611) & NewLineConst & NewLineConst & NT.SQL_Status & Environment.NewLine)
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function

End Class
End Namespace
