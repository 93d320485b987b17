Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

' Functions of the server: the SQL and action queues, the action log, the web config writer, input
' checks of the windows and conversions.
Partial Module Core

#Region "Queues"
    ''' <summary>
    ''' Queues a statement for the SQL workers (SQL_BG2). Every statement goes to the main queue,
    ''' which is kept in the configuration until it has run; Priority puts it first. A receipt
    ''' and the payment's business log are written beside it.
    ''' </summary>
    Friend Sub AddToSQLStack(ByVal SQLtext As String, Optional ByVal InfinityStack As Boolean = False, Optional ByVal LogToBusiness As String = "-1", Optional ByVal LogPaymentType As Settings.PaymentTypeID = Settings.PaymentTypeID.BusinessRU, Optional ByVal ReceiptObj As ReceiptObjectInfo = Nothing, Optional ByVal Priority As Boolean = False)
        Try
            If IsNothing(SQLtext) Then Exit Sub
            If Not SQLtext.TrimEnd.EndsWith(";") Then SQLtext += ";"
            Dim R As New Settings.SQL_Delayed_RequestsInfo(SQLtext, False, InfinityStack, LogToBusiness, LogPaymentType, ReceiptObj, Priority)
            SyncLock MyParams.SQL_Delayed_Requests0
                If Priority Then
                    MyParams.SQL_Delayed_Requests0.Insert(0, R)
                Else
                    MyParams.SQL_Delayed_Requests0.Add(R)
                End If
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an action to the action log (table actionslog2) when the log is on and the
    ''' initiator is logged: who did it, on which client or object (Target), the object
    ''' touched (Obj, numeric) and the texts (Client, Comment2, Comment3).
    ''' </summary>
    Friend Sub WriteActionLog(Action As InitiatorAction, Initiator_type As InitiatorType, InitiatorGUID As Long, Optional Target As Long = 0, Optional Obj As Object = 0, Optional Client As String = "", Optional Comment2 As String = "", Optional Comment3 As String = "")
        Try
            If Not MyParams.ActionsLog Then Exit Sub
            If Initiator_type = InitiatorType.NoLog Then Exit Sub
            Dim ObjVal As Long = If(IsNumeric(Obj), CLng(Obj), 0)
            AddToSQLStack(String.Format("INSERT INTO `actionslog2` (`timeval`,`action`,`initiator_type`,`initiator`,`target`,`object`,`comment`,`comment2`,`comment3`) VALUES ({0},{1},{2},{3},{4},{5},'{6}','{7}','{8}');", DateToUNIXtime(Now), CInt(Action), CInt(Initiator_type), InitiatorGUID, Target, ObjVal, EscapeString(Client), EscapeString(Comment2), EscapeString(Comment3)), False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hands a router change to the router's object: ProcessDelayedActions sends its actions
    ''' to the router, first to last. A priority action goes ahead of the queued ones that are
    ''' not.
    ''' </summary>
    Friend Sub AddToActionStack(Action As DelayedAction2, MTikObj As MikroTikObjects)
        Try
            If IsNothing(Action) Or IsNothing(MTikObj) Then Exit Sub
            SyncLock MTikObj.DelayedActions2
                Dim At As Integer = If(Action.Priority, MTikObj.DelayedActions2.FindIndex(Function(A) Not A.Priority), -1)
                If At < 0 Then MTikObj.DelayedActions2.Add(Action) Else MTikObj.DelayedActions2.Insert(At, Action)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the web cabinet's configuration (WebConfig_Writer) on its own thread; with
    ''' WaitForEnd the caller waits up to a minute for it.
    ''' </summary>
    Friend Sub WriteWEBConfig(Optional WaitForEnd As Boolean = False)
        Try
            Dim Writer As New WebConfig_Writer
            Dim T As New Thread(AddressOf Writer.Go)
            T.IsBackground = True
            T.Name = "WriteWEBConfig"
            T.Start()
            If WaitForEnd Then T.Join(60000)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend NowWritingConfig As Boolean
    Friend Event_WriteWEBconf As New AutoResetEvent(True)
    ''' <summary>
    ''' Resolved host names of addresses, in IP order.
    ''' </summary>
    Friend ResolveCache As New List(Of HostItem)

#End Region

#Region "Input checks of the windows"
    ''' <summary>
    ''' True when the text is a whole number.
    ''' </summary>
    Friend Function CheckNumeric(Value As String) As Boolean
        If String.IsNullOrEmpty(Value) Then Return False
        Dim R As Long
        Return Long.TryParse(Value.Trim, R)
    End Function

    ''' <summary>
    ''' Turns on double buffering of a control (ListView and the like), which hides the property.
    ''' </summary>
    Friend Sub EnableDoubleBuffer(Ctrl As Control)
        Try
            GetType(Control).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Ctrl, True, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A new row for the list: one empty subitem for each further column.
    ''' </summary>
    Friend Function RetGoodItem(DstList As ListView) As ListViewItem
        Dim LWI As New ListViewItem("", 0)
        Try
            For i = 1 To DstList.Columns.Count - 1
                LWI.SubItems.Add(New ListViewItem.ListViewSubItem(LWI, ""))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return LWI
    End Function

    ''' <summary>
    ''' Removes a row's entry (its Tag: the index in the stored lists) from each stored list and
    ''' moves the later rows' Tags one up. A row without a Tag (added since the load) removes nothing.
    ''' </summary>
    Friend Sub RemoveStoredRow(Rows As List(Of ListViewItem), Row As ListViewItem, ParamArray Stored() As List(Of String))
        If Not TypeOf Row.Tag Is Integer Then Exit Sub
        Dim Index As Integer = Row.Tag
        For Each L In Stored
            L.RemoveAt(Index)
        Next
        For Each R In Rows
            If TypeOf R.Tag Is Integer AndAlso R.Tag > Index Then R.Tag -= 1
        Next
    End Sub

    ''' <summary>
    ''' Shows an error with its stack.
    ''' </summary>
    Friend Sub MsgBox3(ex As Exception)
        MsgBox(ex.Message & NewLineConst & NewLineConst & "Stack:" & NewLineConst & ex.StackTrace, MsgBoxStyle.Exclamation)
    End Sub
#End Region

#Region "Conversions"
    ''' <summary>
    ''' Appends each argument followed by the field separator of the protocol.
    ''' </summary>
    Friend Sub AddArgsToString(ByRef ArgsString As StringBuilder, ByVal ParamArray Args() As String)
        For i As Integer = 0 To Args.Length - 1
            ArgsString.Append(Args(i) & FieldsDivider)
        Next
    End Sub

    ''' <summary>
    ''' The address as the Int32 of its bytes in network order (as IPAddress keeps it); 0 when it
    ''' is no address.
    ''' </summary>
    Friend Function ConvertIPtoINT(IP As String) As Integer
        Try
            If IsNothing(IP) OrElse IP.Length < 7 Then Return 0
            Dim NewIP As IPAddress = Nothing
            If Not IPAddress.TryParse(IP, NewIP) Then Return 0
            Return BitConverter.ToInt32(NewIP.GetAddressBytes, 0)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    Friend Function ConvertIPtoUINT(IP As String) As UInteger
        Try
            If IsNothing(IP) OrElse IP.Length < 7 Then Return 0
            Dim NewIP As IPAddress = Nothing
            If Not IPAddress.TryParse(IP, NewIP) Then Return 0
            Return BitConverter.ToUInt32(NewIP.GetAddressBytes, 0)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' A number that orders addresses: a*16777216 + b*65536 + c*256 + d; a prefix length is
    ''' ignored; 0 for anything else.
    ''' </summary>
    Friend Function ConvertIPtoINT2(IP As String) As Long
        Try
            If IsNothing(IP) OrElse IP.Length = 0 Then Return 0
            Dim S As String() = IP.Split(".")
            If S.Length <> 4 Then Return 0
            S(3) = S(3).Split("/")(0)
            If IsNumeric(S(0)) And IsNumeric(S(1)) And IsNumeric(S(2)) And IsNumeric(S(3)) Then
                Return CLng(S(0)) * 16777216 + CLng(S(1)) * 65536 + CLng(S(2)) * 256 + CLng(S(3))
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Truncates toward zero to n decimals: TrimDigit(12.3456, 2) = 12.34.
    ''' </summary>
    Friend Function TrimDigit(ByVal a As Decimal, ByVal n As Integer) As Decimal
        Dim Mult As Decimal = CDec(Math.Pow(10.0#, n))
        Return Math.Truncate(a * Mult) / Mult
    End Function

    ''' <summary>
    ''' Reads the numbers a router object's comment or name carries after its bars: a client's
    ''' index in UsersArray and his short GUID (GetComment) as {index, short GUID}, a single number
    ''' (a tariff's GUID) as {number, 0}, or {-1, -1} when there is none.
    ''' "Ivanov|12|4839201 (EldaTor)" gives {12, 4839201}, "home|7" gives {7, 0}.
    ''' </summary>
    Friend Function GetStartIndex(Comment As String) As Long()
        Try
            If Not IsNothing(Comment) Then
                Dim i As Integer = InStrRev(Comment, "|")
                If i > 0 Then
                    ' Only the digits right after the bar count, so a suffix such as " (EldaTor)"
                    ' that follows them is left out.
                    Dim S As String = Mid(Comment, i + 1).TrimStart
                    Dim L As Integer = 0
                    If L < S.Length AndAlso S(L) = "-"c Then L += 1
                    While L < S.Length AndAlso Char.IsDigit(S(L))
                        L += 1
                    End While
                    Dim N As Long
                    Dim Ind As Long
                    Dim j As Integer = If(i > 1, InStrRev(Comment, "|", i - 1), 0)
                    If Long.TryParse(S.Substring(0, L), N) Then Return If(j > 0 AndAlso Long.TryParse(Mid(Comment, j + 1, i - j - 1), Ind), New Long() {Ind, N}, New Long() {N, 0})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return New Long() {-1, -1}
    End Function

    ''' <summary>
    ''' The comment a client's objects get on the routers: the client's name, with FullName also
    ''' the full name, and after "|" the client's index in UsersArray and after a second "|" his
    ''' short GUID, which GetStartIndex reads back to find the client.
    ''' </summary>
    Friend Function GetComment(Usr As User, Optional FullName As Boolean = False) As String
        Try
            Dim Name As String = Usr.Autorize.Client
            If FullName Then Name = (Name & " " & Usr.PersonalInfo.SecondName & " " & Usr.PersonalInfo.Name & " " & Usr.PersonalInfo.ThirdName).Trim
            Return Name.Replace("|", " ") & "|" & UsersArray.IndexOf(Usr) & "|" & Usr.Autorize.ShortGUID
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    Private ReadOnly TranslitTable As String() = {"a", "b", "v", "g", "d", "e", "zh", "z", "i", "y", "k", "l", "m", "n", "o", "p", "r", "s", "t", "u", "f", "kh", "ts", "ch", "sh", "shch", "", "y", "", "e", "yu", "ya"}

    ''' <summary>
    ''' Writes Cyrillic letters in Latin ones ("Щука" gives "Shchuka"); other characters stay.
    ''' </summary>
    Friend Function Translit(Source As String) As String
        If IsNothing(Source) Then Return ""
        Dim SB As New StringBuilder(Source.Length * 2)
        For Each C As Char In Source
            Dim Lower = Char.ToLowerInvariant(C)
            Dim L As String = Nothing
            If Lower >= "а"c And Lower <= "я"c Then
                L = TranslitTable(AscW(Lower) - AscW("а"c))
            ElseIf Lower = "ё"c Then
                L = "yo"
            End If
            If IsNothing(L) Then
                SB.Append(C)
            ElseIf L.Length > 0 And Char.IsUpper(C) Then
                SB.Append(Char.ToUpperInvariant(L(0))).Append(L.Substring(1))
            Else
                SB.Append(L)
            End If
        Next
        Return SB.ToString
    End Function

    ''' <summary>
    ''' A 64-bit hash of the text: the first 8 bytes of the MD5 of its UTF-8 bytes.
    ''' </summary>
    Friend Function GetInt64HashCode(ByVal strText As String) As ULong
        Try
            Using H As MD5 = MD5.Create()
                Return BitConverter.ToUInt64(H.ComputeHash(Encoding.UTF8.GetBytes(strText)), 0)
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Base64 of the text's bytes as GetByteArrayFromString gives them (one byte a character), the form
    ''' BASE64ToString reads back and the agent (002) and the remote console (006) use.
    ''' </summary>
    Friend Function GenerateBASE64_2(SourceText As String) As String
        Return Convert.ToBase64String(GetByteArrayFromString(SourceText))
    End Function

    ''' <summary>
    ''' Lowercase hex of the HMAC-SHA256 of the message under the key.
    ''' </summary>
    Friend Function GenerateSHA256String(Message As String, Key As String) As String
        Using H As New HMACSHA256(Encoding.UTF8.GetBytes(Key))
            Return BitConverter.ToString(H.ComputeHash(Encoding.UTF8.GetBytes(Message))).Replace("-", "").ToLowerInvariant
        End Using
    End Function

    ''' <summary>
    ''' Base64 of the MD5 of the text's UTF-16 bytes: the hash the agent computes (its
    ''' GenerateMD5).
    ''' </summary>
    Friend Function GenerateMD5(SourceText As String) As String
        Using H As MD5 = MD5.Create()
            Return Convert.ToBase64String(H.ComputeHash(Encoding.Unicode.GetBytes(SourceText)))
        End Using
    End Function

    ''' <summary>
    ''' Lowercase hex of the MD5 of the text's UTF-8 bytes.
    ''' </summary>
    Friend Function GenerateMD5_UTF8(SourceText As String) As String
        Using H As MD5 = MD5.Create()
            Return BitConverter.ToString(H.ComputeHash(Encoding.UTF8.GetBytes(SourceText))).Replace("-", "").ToLowerInvariant
        End Using
    End Function

    ''' <summary>
    ''' Reads text that arrived as UTF-8 bytes decoded as code page 1251; text the code page
    ''' cannot hold is returned as it is.
    ''' </summary>
    Friend Function Cp1251ToUTF8(ByVal s As String) As String
        Dim Cp1251 = Encoding.GetEncoding("windows-1251")
        Dim Temp As Byte() = Cp1251.GetBytes(s)
        If Cp1251.GetString(Temp) <> s Then Return s
        Return Encoding.UTF8.GetString(Temp)
    End Function

    ''' <summary>
    ''' The message of the month name (1 to 12); "" for any other number.
    ''' </summary>
    Friend Function GetMonthName(N As Integer) As String
        If N >= 1 And N <= 12 Then Return Strings(193 + N)
        Return ""
    End Function

    ''' <summary>
    ''' A sum with two decimals and the currency of the settings.
    ''' </summary>
    Friend Function GetFormatedMoney(Value As Decimal) As String
        Return Value.ToString("0.00") & " " & MyParams.CurrencyName
    End Function

    ''' <summary>
    ''' Colours 0 to 9 are fixed and distinct; any other index gets a random colour.
    ''' </summary>
    Friend Function GetRNDColor(i As Integer) As Color
        Select Case i
            Case 0 : Return Color.Red
            Case 1 : Return Color.Blue
            Case 2 : Return Color.Olive
            Case 3 : Return Color.Green
            Case 4 : Return Color.Aqua
            Case 5 : Return Color.DarkViolet
            Case 6 : Return Color.Orange
            Case 7 : Return Color.Brown
            Case 8 : Return Color.Magenta
            Case 9 : Return Color.Gray
        End Select
        Return Color.FromArgb(CInt(Rnd() * 255), CInt(Rnd() * 255), CInt(Rnd() * 255))
    End Function
#End Region

End Module
