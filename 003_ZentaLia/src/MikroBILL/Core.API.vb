' Built-in functions for a script engine. Each takes its arguments as a string array, strips one
' layer of quotes and expands markers with GetVal, then does the work. Text results come back
' wrapped in double quotes so the caller sees a string literal. Errors are logged with ErrorToLog
' and turn into an empty string or a fallback value; API_GetArraySize has no handler of its own.
' Two functions work on variables, looked up by name through GetVariable in the given
' ScriptEngine.
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Namespace ZentaLia
Partial Module ApiCore

    ''' <summary>
    ''' Needs four arguments. Argument 0 selects the connection and argument 1 the interface name,
    ''' matched without regard to case. Adds a new balance entry that reuses the GUID of an existing
    ''' entry with the same name.
    ''' </summary>
    Friend Function API_AddToInterfaceBallance(ByVal Params() As String) As Boolean
        Try
            If Params.Length < 4 Then Return False
            ' GetVal takes each element ByRef, so it rewrites the caller's array in place.
            GetVal(Params(0))
            GetVal(Params(1))
            GetVal(Params(2))
            GetVal(Params(3))
            ' A non-numeric amount falls back to 1. For example, ("x","eth1","abc","5") becomes
            ' amounts 1 and 5.
            If Not IsNumeric(Params(2)) Then Params(2) = 1
            If Not IsNumeric(Params(3)) Then Params(3) = 1

            Dim InterfaceNameUP As String = Params(1).ToUpper
            Dim ParamsIDX As Integer = FindIndexCore.FindTikIndex(Params(0), -1, True)
            If ParamsIDX > -1 And ParamsIDX < MyParams.ConnectParams.Count Then
                ' Walks the list backwards, so the last entry with a matching name supplies the
                ' GUID. Returning straight after Add means the loop never goes on over the list it
                ' has just grown.
                For i1 As Integer = MyParams.ConnectParams(ParamsIDX).InterfaceBallance.Count - 1 To 0 Step -1
                    If MyParams.ConnectParams(ParamsIDX).InterfaceBallance(i1).InterfaceNameUP = InterfaceNameUP Then
                        MyParams.ConnectParams(ParamsIDX).InterfaceBallance.Add(New InterfaceBallanceInfo(Params(1), CLng(Params(2)), CLng(Params(3)), 0, True, True, New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String(-1) {}, New Boolean() {}), False, MyParams.ConnectParams(ParamsIDX).InterfaceBallance(i1).GUID, "", 0, MyParams.ConnectParams(ParamsIDX)))
                        Return True
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    Friend Function API_Replace(Params() As String) As String
        Try
            If Params.Length < 3 Then Return False
            GetVal(Params(0))
            GetVal(Params(1))
            GetVal(Params(2))
            ' String.Replace throws on an empty search text; the Catch then yields "".
            Return ($"""{Params(0).Replace(Params(1), Params(2))}""")

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function
    Friend Function API_Weekday(Params() As String) As String
        Try
            If Params.Length < 1 Then Return False
            GetVal(Params(0))
            ' Gives the DayOfWeek number, from Sunday as "0" to Saturday as "6".
            Return ($"""{CInt(CDate(Params(0)).DayOfWeek)}""")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function
    Friend Function API_InStr(Params() As String) As String
        Try
            If Params.Length < 3 Then Return False
            GetVal(Params(0))
            GetVal(Params(1))
            GetVal(Params(2))
            ' Argument 0 is the 1-based start position. For example, ("1","hello","l") gives "3",
            ' and a search text that is not found gives "0".
            Return ($"""{InStr(CInt(Params(0)), Params(1), Params(2))}""")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    Friend Function API_Mid(Params() As String) As String
        Try
            If Params.Length < 2 Then Return False
            GetVal(Params(0))
            GetVal(Params(1))
            If Params.Length > 2 Then
                GetVal(Params(2))
                ' Mid is 1-based and the length is optional. For example, ("abcdef","2","3") gives
                ' "bcd", while a start below 1 throws and ends in "".
                Return ($"""{Mid(Params(0), CInt(Params(1)), CInt(Params(2)))}""")
            End If
            Return ($"""{Mid(Params(0), CInt(Params(1)))}""")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    Friend Function API_Len(Params() As String) As String
        Try
            If Params.Length < 1 Then Return False
            GetVal(Params(0))
            Return ($"""{Len(Params(0))}""")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    Friend Function API_ToUpper(Params() As String) As String
        Try
            If Params.Length < 1 Then Return False
            GetVal(Params(0))
            Return ($"""{Params(0).ToUpper}""")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    Friend Function API_ToLower(Params() As String) As String
        Try
            If Params.Length < 1 Then Return False
            GetVal(Params(0))
            Return ($"""{Params(0).ToLower}""")
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    Friend Function API_GetListOfFields(Params() As String, SE As ScriptEngine) As String
        Try
            If Params.Length < 0 Then Return False
            GetVal(Params(0))
            If Params.Length > 0 Then
                ' Trim removes only spaces around the variable name.
                Dim Var As VariablesInfo = GetVariable(Params(0).Trim(" "c), SE)
                If Not IsNothing(Var) Then
                    Dim List As New List(Of String)
                    For i As Integer = 0 To MyParams.FieldsList.Count - 1
                        List.Add(MyParams.FieldsList(i).FieldName)
                    Next
                    ' Replaces the variable's value with an array of every field name. The
                    ' function itself still returns "".
                    Var.Value = List.ToArray
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    Friend Function API_GetArraySize(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim Var As VariablesInfo = GetVariable(Params(0).Trim(" "c), SE)
                If Not IsNothing(Var) Then
                    If Not IsNothing(Var.Value) Then
                        If TypeOf (Var.Value) Is Array Then
                            ' Value is late-bound here, so Length is read from the runtime array.
                            Return $"""{Var.Value.length}"""
                        End If
                    End If
                End If
            End If
        End If
        ' A missing variable, a Nothing value or a value that is not an array all report a size of
        ' "0".
        Return """0"""
    End Function

    Friend Function API_ToUnixTime(Params() As String) As String
        Try
            GetVal(Params(0))
            Dim d As Date = CDate(Params(0))
            Return DateToUNIXtime(d)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' On failure the Integer 0 converts to the string "0".
        Return 0
    End Function

    Friend Function API_FromUnixTime(Params() As String) As String
        Try
            GetVal(Params(0))
            Return DateFromUNIXtime(CLng(Params(0)))
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' On failure BaseDate is converted to text the same way as a successful result.
        Return BaseDate
    End Function
    Friend Function API_Now(Params() As String) As String
        ' The implicit Date-to-String conversion uses the current culture's format.
        Return Now
    End Function
    Friend Function API_Today(Params() As String) As String
        ' The time is midnight, so the conversion prints only the date.
        Return Today
    End Function

    ''' <summary>
    ''' Removes at most one leading and one trailing quote, so a value of just one quote becomes
    ''' empty. Then #NLN# becomes a line feed and #NUL# is removed.
    ''' </summary>
    Friend Sub GetVal(ByRef Val As String)
        Try
            If Val.StartsWith("""") Then Val = Val.Substring(1)
            If Val.EndsWith("""") Then Val = Val.Substring(0, Val.Length - 1)
            Val = Val.Replace("#NLN#", vbLf).Replace("#NUL#", "")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
