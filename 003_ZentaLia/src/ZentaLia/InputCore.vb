' Validates and normalises text from input fields, returning Good_Data_Color or Bad_Data_Color for
' the caller to show. The phone and number checks take the text ByRef and rewrite it before
' judging it. The IP check validates a dotted quad, optionally with a /prefix. It then rejects
' addresses held by another user or listed as a router server address.
Namespace ZentaLia
Partial Module InputCore

    ''' <summary>
    ''' Keeps digits, and keeps a plus only at index 0, because And binds tighter than Or: "+7 (900)
    ''' 1-2" becomes "+790012". The result is Good_Data_Color on every path, even after an
    ''' exception.
    ''' </summary>
    Friend Function CheckMobileTel(ByRef Tel As String) As Color
        Try
            Dim ResStr As New Text.StringBuilder
            For i As Integer = 0 To Tel.Length - 1
                Dim TelCode As Integer = Asc(Tel.Chars(i))
                If TelCode >= 48 And TelCode <= 57 Or TelCode = AscW("+") And i = 0 Then
                    ResStr.Append(Tel.Chars(i))
                End If
            Next
            If Tel <> ResStr.ToString Then Tel = ResStr.ToString
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Good_Data_Color
    End Function

    ''' <summary>
    ''' MaxVal -32000 and MinVal 32000 mean no bound, so with MaxVal 100 the text "150" is bad.
    ''' Values are compared as Single. An exception is logged and still yields Good_Data_Color.
    ''' </summary>
    Friend Function CheckInt(ByRef Num As String, Optional Positive As Boolean = False, Optional MaxVal As Single = -32000, Optional MinVal As Single = 32000) As Color
        Try
            ' The separator is fixed in the caller's string before IsNumeric, so the corrected
            ' text is kept even when the value is then rejected.
            If Num.Contains(BadDecimalSeparator) Then Num = Num.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNumeric(Num) Then Return Bad_Data_Color
            If (MaxVal > -32000 And CSng(Num) > MaxVal) Or (MinVal < 32000 And CSng(Num) < MinVal) Then Return Bad_Data_Color
            If Positive And CSng(Num) < 0 Then Return Bad_Data_Color
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Good_Data_Color
    End Function

    Friend Function CheckEtalon2(Text As String, Etalon() As String) As Boolean
        ' Empty or whitespace-only text passes. Otherwise each character, as a one-character
        ' string, must appear in Etalon.
        If Text.Trim.Length = 0 Then Return True
        For i = 0 To Text.Length - 1
            If Array.IndexOf(Etalon, Text.Chars(i).ToString) < 0 Then Return False
        Next
        Return True
    End Function


    Friend Function CheckIP(IPtext As String, Optional NoCheckUserCollision As Boolean = False, Optional TikInd As Integer = -1, Optional USRind As Integer = -1, Optional AcceptRange As Boolean = False, Optional IPind As Integer = -1, Optional AcceptZeroOctet As Boolean = False) As Color
        Try
            Dim BadIP As Boolean = True
            Dim IPT As String = IPtext.Trim

            If Not AcceptZeroOctet And Not AcceptRange Then
                If IPT.EndsWith(".0") Then Return Bad_Data_Color
            End If

            Dim IP() As String = IPT.Split(".")
            If IP.Length <> 4 Then Return Bad_Data_Color

            Dim fValidFTP As Boolean

            If AcceptRange Then
                Dim ipRA() As String = IPT.Split("/")
                If ipRA.Length > 2 Then Return Bad_Data_Color
                If ipRA.Length = 2 Then
                    ipRA = IP(3).Split("/")
                    If ipRA.Length <> 2 Then Return Bad_Data_Color
                    If Not IsNumeric(ipRA(1)) Then Return Bad_Data_Color
                    If CInt(ipRA(1)) < 0 Or CInt(ipRA(1)) > 32 Then Return Bad_Data_Color
                    fValidFTP = True

                    IP(3) = ipRA(0)
                End If
            End If
            ' BadIP stays True only when every part is numeric, not negative and at most 255. The
            ' first failing part sets it False, and the address is rejected.
            For Each st As String In IP
                If IsNumeric(st) Then
                    If Math.Round(CSng(st)) = CInt(st) Then
                        If Math.Abs(CSng(st)) = CInt(st) Then
                            If CSng(st) <= 255 Then
                                Continue For
                            End If
                        End If
                    End If
                End If
                BadIP = False
                Exit For
            Next

            If Not BadIP Then Return Bad_Data_Color

            ' Any user holding this address makes it bad unless USRind names that same user by
            ' ShortGUID. With IPind set, the address must also not sit in another slot of that
            ' user's IP_MAC list.
            If Not NoCheckUserCollision Then
                Dim users = FindUsersFromIP(IPT, TikInd, -1)
                For Each rUser In users
                    If USRind = -1 Then Return Bad_Data_Color
                    If rUser.Autorize.ShortGUID <> UsersArray(USRind).Autorize.ShortGUID Then Return Bad_Data_Color
                    If IPind > -1 Then
                        For i = 0 To rUser.Autorize.IP_MAC.Count - 1
                            If rUser.Autorize.IP_MAC(i).IP = IPT And IPind <> i Then Return Bad_Data_Color
                        Next
                    End If
                Next
                If TikInd > -1 Then
                    If MyParams.MTikObjects(TikInd).ServerIPList.IndexOf(IPT) > -1 Then Return Bad_Data_Color
                Else
                    If MyParams.MTikObjects.Count > 0 Then
                        If MyParams.MTikObjects(0).ServerIPList.IndexOf(IPT) > -1 Then Return Bad_Data_Color
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, , True)
            Return Bad_Data_Color
        End Try
        Return Good_Data_Color
    End Function

End Module
End Namespace
