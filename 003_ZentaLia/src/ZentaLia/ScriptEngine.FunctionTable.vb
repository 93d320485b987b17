Imports System.Reflection

Namespace ZentaLia
Partial Friend Class ScriptEngine

    ''' <summary>
    ''' The script functions: every API_ function of ApiCore under its name without the prefix
    ''' (names ignore case). Of two overloads the one with more parameters is taken.
    ''' </summary>
    Private Shared ReadOnly ScriptFunctions As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

    Shared Sub New()
        For Each M As MethodInfo In GetType(ApiCore).GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            If Not M.Name.StartsWith("API_", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim Name As String = M.Name.Substring(4).ToUpper
            Dim Prev As MethodInfo = Nothing
            If ScriptFunctions.TryGetValue(Name, Prev) AndAlso Prev.GetParameters.Length >= M.GetParameters.Length Then Continue For
            ScriptFunctions(Name) = M
        Next
        ' The editor shows these names as the billing words of the language.
        If IsNothing(BillWords) Then
            Dim Words As New List(Of String)(ScriptFunctions.Keys)
            Words.Sort(StringComparer.Ordinal)
            BillWords = Words.ToArray
        End If
    End Sub

    Private Function IsFunction(Name As String) As Boolean
        Return ScriptFunctions.ContainsKey(Name)
    End Function

    ''' <summary>
    ''' Calls the script function. Its parameters are filled by type: String() gets the arguments,
    ''' ScriptEngine this engine, a String the script's GUID, an Integer the index of the running
    ''' statement.
    ''' </summary>
    Private Function CallFunction(Name As String, Params As String(), CmdInd As Integer) As Object
        Dim M As MethodInfo = Nothing
        If Not ScriptFunctions.TryGetValue(Name, M) Then Throw New Exception("Unknown function: " & Name)
        Dim Pars() As ParameterInfo = M.GetParameters
        Dim Args(Pars.Length - 1) As Object
        For i As Integer = 0 To Pars.Length - 1
            Dim PT As Type = Pars(i).ParameterType
            If PT Is GetType(String()) Then
                Args(i) = Params
            ElseIf PT Is GetType(ScriptEngine) Then
                Args(i) = Me
            ElseIf PT Is GetType(String) Then
                Args(i) = CStr(GUID)
            ElseIf PT Is GetType(Integer) Then
                Args(i) = CmdInd
            ElseIf Pars(i).IsOptional Then
                Args(i) = Pars(i).DefaultValue
            End If
        Next
        Try
            Return FromResult(M.Invoke(Nothing, Args))
        Catch ex As TargetInvocationException
            If IsNothing(ex.InnerException) Then Throw
            Throw New Exception(Name & ": " & ex.InnerException.Message, ex.InnerException)
        End Try
    End Function

End Class
End Namespace
