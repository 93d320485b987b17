Imports System.Globalization
Imports System.IO
Imports System.Text

' Logging, the message tables, number and date formats and paths of the server.
Partial Module Core

#Region "Globals"
    ''' <summary>
    ''' The line end of this system, for logs, process output and texts built here.
    ''' </summary>
    Friend ReadOnly NewLineConst As String = Environment.NewLine
    ''' <summary>
    ''' Separator of the fields of one protocol command.
    ''' </summary>
    Friend Const FieldsDivider As Char = ChrW(1)
    ''' <summary>
    ''' This system's path separator as a string.
    ''' </summary>
    Friend ReadOnly PathDelemiter As String = Path.DirectorySeparatorChar
    ''' <summary>
    ''' The folder of the configuration, the logs and the backups; it ends with a separator.
    ''' </summary>
    Friend ConfPath As String = ""
    ''' <summary>
    ''' Format version of the configuration being read (SaveLoadCore).
    ''' </summary>
    Friend Ver As Integer
    Friend SLC2 As SaveLoadCore2
    Friend SLC3 As SaveLoadCore3
    Friend BG_Worker As BG_Class
    Friend MyGroupForm As GRPForm
    Friend Enc As New UTF8Encoding(False)
    ''' <summary>
    ''' Set when a part of the configuration could not be written; the saver then keeps the
    ''' previous file.
    ''' </summary>
    Friend SaveCFG_Error As Boolean
    ''' <summary>
    ''' Set when the database structure is to be checked and updated on the next connection.
    ''' </summary>
    Friend CheckDBVer As Boolean
    Friend LastDBactivity As Date
    ''' <summary>
    ''' Log everything, with a 100 MB log file.
    ''' </summary>
    Friend FULL_LOG As Boolean
    ''' <summary>
    ''' Set when error reports cannot be sent; errors are then only written to the log.
    ''' </summary>
    Friend TMP_NoReport As Boolean
#End Region

#Region "Message tables"
    Private Const StringsCount As Integer = 2000

    ''' <summary>
    ''' The user interface messages, by index.
    ''' </summary>
    Friend Property Strings As List(Of String) = StringsTable()
    ''' <summary>
    ''' The messages of the web cabinet, by index.
    ''' </summary>
    Friend Property Strings_WEB As List(Of String) = PlaceholderTable("Strings_WEB")

    ''' <summary>
    ''' Fills both message tables. Their texts are not part of this program, so every entry is a
    ''' placeholder that names its index, e.g. Strings(1280) = "Strings(1280)"; the file
    ''' dialogs' filters get their pattern (AddDialogFilters).
    ''' </summary>
    Friend Sub InitStrings()
        Strings = StringsTable()
        Strings_WEB = PlaceholderTable("Strings_WEB")
    End Sub

    ''' <summary>
    ''' The interface messages' placeholders, the file dialogs' filters among them in a dialog's
    ''' form (AddDialogFilters).
    ''' </summary>
    Private Function StringsTable() As List(Of String)
        Dim S As List(Of String) = PlaceholderTable("Strings")
        AddDialogFilters(S)
        Return S
    End Function

    Private Function PlaceholderTable(Name As String) As List(Of String)
        Dim S As New List(Of String)(StringsCount)
        For i As Integer = 0 To StringsCount - 1
            S.Add(Name & "(" & i & ")")
        Next
        Return S
    End Function
#End Region

#Region "Log"
    ''' <summary>
    ''' Queues a line for the log file (BG_Class.WriteLogs). While logging is off only Important
    ''' lines are kept.
    ''' </summary>
    Friend Sub WriteToLog(Msg As String, Optional Important As Boolean = False)
        Try
            If IsNothing(MyParams) Then Exit Sub
            If Not MyParams.WriteLogs And Not Important And Not FULL_LOG Then Exit Sub
            If IsNothing(MyParams.LogStack) Then Exit Sub
            SyncLock MyParams.LogStack
                If MyParams.LogStack.Count >= 99999 Then Exit Sub
                MyParams.LogStack.Add(Date.Now & " || " & Msg)
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the log only in FULL_LOG mode.
    ''' </summary>
    Friend Sub FullLog(Msg As String)
        If FULL_LOG Then WriteToLog(Msg, True)
    End Sub

    ''' <summary>
    ''' Errors already queued for the report, newest first.
    ''' </summary>
    Private ReadOnly LastSentErrors As New List(Of String)

    ''' <summary>
    ''' Writes the error to the log and queues it once for the error report (MyParams.ErrorsStack)
    ''' unless NoWebLog is set. ShowDebugWindow also shows it in a message box.
    ''' EnableSTCErrorHandler is taken in the callers' form and changes nothing here.
    ''' </summary>
    Friend Sub ErrorToLog(ex As Exception, Optional OtherText As String = "", Optional NoWebLog As Boolean = False, Optional ShowDebugWindow As Boolean = False, Optional EnableSTCErrorHandler As Boolean = False)
        Try
            If IsNothing(ex) Then Exit Sub
            If IsNothing(OtherText) Then OtherText = ""
            Dim ErrCode As String = ""
            Dim WinErr = TryCast(ex, ComponentModel.Win32Exception)
            If IsNothing(WinErr) Then WinErr = TryCast(ex.InnerException, ComponentModel.Win32Exception)
            If Not IsNothing(WinErr) Then ErrCode = "[Err №" & CStr(WinErr.NativeErrorCode) & "] "
            Dim ErrText As String = ErrCode & ex.Message & NewLineConst & ex.StackTrace & If(OtherText.Length > 0, NewLineConst & OtherText, "")
            If Not TMP_NoReport And Not NoWebLog Then
                SyncLock LastSentErrors
                    Dim ErrNo As Integer = LastSentErrors.IndexOf(ErrText)
                    If ErrNo > 0 Then
                        LastSentErrors.RemoveAt(ErrNo)
                        LastSentErrors.Insert(0, ErrText)
                    ElseIf ErrNo < 0 Then
                        LastSentErrors.Insert(0, ErrText)
                        If LastSentErrors.Count > 100 Then LastSentErrors.RemoveAt(LastSentErrors.Count - 1)
                        If Not IsNothing(MyParams) AndAlso Not IsNothing(MyParams.ErrorsStack) Then
                            SyncLock MyParams.ErrorsStack
                                MyParams.ErrorsStack.Add(ErrText)
                            End SyncLock
                        End If
                    End If
                End SyncLock
            End If
            WriteToLog(ErrText)
            If ShowDebugWindow Then MsgBox(ex.Message & If(OtherText.Length > 0, NewLineConst & OtherText, ""), MsgBoxStyle.Critical)
        Catch
        End Try
    End Sub
#End Region

#Region "Numbers and texts"
    ''' <summary>
    ''' The decimal separator that this culture does not use.
    ''' </summary>
    Friend ReadOnly Property BadDecimalSeparator() As String
        Get
            Return If(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = ".", ",", ".")
        End Get
    End Property

    ''' <summary>
    ''' The decimal separator of this culture.
    ''' </summary>
    Friend ReadOnly Property GoodDecimalSeparator() As String
        Get
            Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End Get
    End Property

    ''' <summary>
    ''' Escapes a value for a quoted MySQL string: a'b\ becomes a\'b\\.
    ''' </summary>
    Friend Function EscapeString(S As String) As String
        Try
            If IsNothing(S) Then Return ""
            Return S.Replace("\", "\\").Replace("'", "\'")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A string of Length characters, each drawn at random from Chars (strings or numbers, or
    ''' one array of them).
    ''' </summary>
    Friend Function GetRandomString(Length As Integer, ParamArray Chars() As Object) As String
        Dim Items As New List(Of Object)
        For Each C In Chars
            If TypeOf C Is Array AndAlso Not TypeOf C Is String Then
                For Each Item In DirectCast(C, Array)
                    Items.Add(Item)
                Next
            Else
                Items.Add(C)
            End If
        Next
        Dim SB As New StringBuilder(Length)
        Dim Buf(3) As Byte
        Using Rng As Security.Cryptography.RandomNumberGenerator = Security.Cryptography.RandomNumberGenerator.Create()
            For i = 1 To Length
                Rng.GetBytes(Buf)
                Dim Item As String = CStr(Items(CInt(BitConverter.ToUInt32(Buf, 0) Mod CUInt(Items.Count))))
                ' A number must not start with a zero, or it loses a digit.
                If i = 1 And Length > 1 And Item = "0" And Items.Count > 1 Then
                    i -= 1
                    Continue For
                End If
                SB.Append(Item)
            Next
        End Using
        Return SB.ToString
    End Function

    ''' <summary>
    ''' A RouterOS API word: the length prefix of its code page 1251 bytes (as the router reads
    ''' it) followed by the word, ready for MikroTik.Send2.
    ''' </summary>
    Friend Function ReturnWithLen(Word As String) As String
        Try
            Dim Enc1251 As Encoding = Encoding.GetEncoding(1251)
            Dim L As Integer = Enc1251.GetByteCount(Word)
            Dim Prefix As Byte()
            If L < &H80 Then
                Prefix = New Byte() {CByte(L)}
            ElseIf L < &H4000 Then
                Dim tmp = BitConverter.GetBytes(L Or &H8000)
                Prefix = New Byte() {tmp(1), tmp(0)}
            ElseIf L < &H200000 Then
                Dim tmp = BitConverter.GetBytes(L Or &HC00000)
                Prefix = New Byte() {tmp(2), tmp(1), tmp(0)}
            ElseIf L < &H10000000 Then
                Dim tmp = BitConverter.GetBytes(L Or &HE0000000)
                Prefix = New Byte() {tmp(3), tmp(2), tmp(1), tmp(0)}
            Else
                Dim tmp = BitConverter.GetBytes(L)
                Prefix = New Byte() {&HF0, tmp(3), tmp(2), tmp(1), tmp(0)}
            End If
            Return Enc1251.GetString(Prefix) & Word
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
#End Region

#Region "Dates"
    ''' <summary>
    ''' Seconds since 01.01.0001, as the configuration stores dates.
    ''' </summary>
    Friend Function DateToBinary(MyData As Date) As Int64
        Return CLng((MyData - Date.MinValue).TotalSeconds)
    End Function

    ''' <summary>
    ''' The inverse of DateToBinary; DateToBinary(Date.MaxValue) gives Date.MaxValue back, any
    ''' value out of range gives Date.MinValue.
    ''' </summary>
    Friend Function DateFromBinary(MyData As Int64) As DateTime
        Try
            If MyData <> 315537897600 Then Return Date.MinValue.AddSeconds(MyData) Else Return Date.MaxValue
        Catch
        End Try
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Seconds since 01.01.1970 (local time, as the tables store it); earlier dates give 0.
    ''' </summary>
    Friend Function DateToUNIXtime(MyData As Date) As Int64
        If MyData < #01/01/1970# Then Return 0
        Return CLng((MyData - #01/01/1970#).TotalSeconds)
    End Function

    ''' <summary>
    ''' Milliseconds since 01.01.1970.
    ''' </summary>
    Friend Function DateToUNIXtime2(MyData As Date) As Int64
        Return CLng((MyData - #01/01/1970#).TotalMilliseconds)
    End Function

    Friend Function DateFromUNIXtime(Seconds As Int64) As DateTime
        Return (New DateTime(1970, 1, 1, 0, 0, 0)).AddSeconds(Seconds)
    End Function

    Friend Function DateFromUNIXtime2(Milliseconds As Int64) As DateTime
        Return (New DateTime(1970, 1, 1, 0, 0, 0)).AddMilliseconds(Milliseconds)
    End Function
#End Region

#Region "Paths and system"
    ''' <summary>
    ''' Turns every separator of the other system into this system's.
    ''' </summary>
    Friend Function PreparePath(DstPath As String) As String
        Try
            Dim RightSlash As String = Path.DirectorySeparatorChar
            Return DstPath.Replace(If(RightSlash = "\", "/", "\"), RightSlash)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return DstPath
    End Function

    ''' <summary>
    ''' True on Windows.
    ''' </summary>
    Friend Function IsWin() As Boolean
        Return Environment.OSVersion.Platform = PlatformID.Win32NT
    End Function

    ''' <summary>
    ''' The folder of the running program, with a closing separator.
    ''' </summary>
    Friend Function GetProcessPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
    End Function
#End Region

End Module
