Imports System.Globalization

Namespace ZentaLia
Partial Friend Class ScriptEngine

    ''' <summary>
    ''' Evaluates an expression (AsStatement False) or runs one simple statement: VAR, an
    ''' assignment or a function call (AsStatement True). The value comes back in the form the
    ''' script functions use: text in double quotes, numbers and True/False as they are, an array
    ''' as the array itself. A failure sets IsEror, ErrorMesage, ErrorPosY (= CmdInd) and EndCMD
    ''' and gives Nothing.
    ''' </summary>
    Friend Function ProcessCommand(Command As String, CmdInd As Integer, AsStatement As Boolean) As Object
        Try
            If AsStatement Then
                Dim P As New ExprParser(Me, Command, CmdInd)
                P.RunStatement()
                Return """"""
            End If
            Return ToLiteral(Evaluate(Command, CmdInd))
        Catch ex As Exception
            SetError(ex.Message, CmdInd, Command)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Evaluates an expression of the script language. IsError is set when it does not
    ''' evaluate; the engine's own error state is left alone.
    ''' </summary>
    Friend Function MSscriptEval(Expression As String, ByRef IsError As Boolean) As Object
        Try
            Return ToLiteral(Evaluate(Expression, -1))
        Catch ex As Exception
            IsError = True
        End Try
        Return Nothing
    End Function

    Private Function Evaluate(Expression As String, CmdInd As Integer) As Object
        Return New ExprParser(Me, Expression, CmdInd).EvaluateAll()
    End Function

#Region "Values"
    ' Values inside the engine: String (without quotes), Double, Boolean, Nothing and arrays.
    ' The script functions take and give text: strings in double quotes, the rest as text.

    ''' <summary>
    ''' A value as it is handed to a script function.
    ''' </summary>
    Private Shared Function ToParam(V As Object) As String
        If IsNothing(V) OrElse TypeOf V Is String Then Return """" & CStr(V) & """"
        Return ToText(V)
    End Function

    ''' <summary>
    ''' A value in the form ProcessCommand gives it back.
    ''' </summary>
    Private Shared Function ToLiteral(V As Object) As Object
        If TypeOf V Is Array Then Return V
        Return ToParam(V)
    End Function

    ''' <summary>
    ''' The result of a script function as a value: text in double quotes is a string, True and
    ''' False are Booleans, a number is a Double, any other text stays a string.
    ''' </summary>
    Private Shared Function FromResult(R As Object) As Object
        If IsNothing(R) Then Return ""
        If TypeOf R Is Array OrElse TypeOf R Is Boolean Then Return R
        If TypeOf R IsNot String Then
            Dim D As Double
            If TryNumber(R, D) Then Return D
            Return R.ToString
        End If
        Dim S As String = CStr(R)
        If S.Length >= 2 AndAlso S.StartsWith("""") AndAlso S.EndsWith("""") Then Return S.Substring(1, S.Length - 2)
        If S = """" Then Return ""
        If String.Equals(S, "True", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(S, "False", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim N As Double
        If TryNumber(S, N) Then Return N
        Return S
    End Function

    Private Shared Function ToText(V As Object) As String
        If IsNothing(V) Then Return ""
        If TypeOf V Is String Then Return CStr(V)
        If TypeOf V Is Boolean Then Return If(CBool(V), "True", "False")
        If TypeOf V Is Array Then Throw New Exception("Type mismatch: an array is used as a value")
        Return CStr(V)
    End Function

    ''' <summary>
    ''' Numbers and number texts; a text may use "." or "," as its decimal separator.
    ''' </summary>
    Private Shared Function TryNumber(V As Object, ByRef D As Double) As Boolean
        If IsNothing(V) OrElse TypeOf V Is Array Then Return False
        If TypeOf V Is Double OrElse TypeOf V Is Single OrElse TypeOf V Is Integer OrElse TypeOf V Is Long OrElse
           TypeOf V Is Short OrElse TypeOf V Is Byte OrElse TypeOf V Is Decimal OrElse TypeOf V Is Boolean Then
            D = CDbl(V)
            Return True
        End If
        If TypeOf V IsNot String Then Return False
        Dim S As String = CStr(V).Trim
        If S.Length = 0 Then Return False
        If Double.TryParse(S, NumberStyles.Float, CultureInfo.CurrentCulture, D) Then Return True
        Return Double.TryParse(S.Replace(","c, "."c), NumberStyles.Float, CultureInfo.InvariantCulture, D)
    End Function

    Private Shared Function ToNumber(V As Object) As Double
        Dim D As Double
        If TryNumber(V, D) Then Return D
        Throw New Exception("Type mismatch: """ & ToText(V) & """ is not a number")
    End Function

    Private Shared Function ToBool(V As Object) As Boolean
        If IsNothing(V) Then Return False
        If TypeOf V Is Boolean Then Return CBool(V)
        If TypeOf V Is String Then
            Dim S As String = CStr(V).Trim.Trim(""""c)
            If S.Length = 0 Then Return False
            If String.Equals(S, "True", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(S, "False", StringComparison.OrdinalIgnoreCase) Then Return False
        End If
        Dim D As Double
        If TryNumber(V, D) Then Return D <> 0
        Throw New Exception("Type mismatch: """ & ToText(V) & """ is not True or False")
    End Function

    ''' <summary>
    ''' Numbers compare as numbers, anything else as text (case counts).
    ''' </summary>
    Private Shared Function CompareValues(A As Object, B As Object) As Integer
        Dim X, Y As Double
        If TryNumber(A, X) AndAlso TryNumber(B, Y) Then Return X.CompareTo(Y)
        Return String.CompareOrdinal(ToText(A), ToText(B))
    End Function

    Private Shared Function ToIndex(V As Object) As Integer
        Return CInt(ToNumber(V))
    End Function

    ''' <summary>
    ''' Stores into an array element; arrays of strings (as Split gives them) get the value as text.
    ''' </summary>
    Private Shared Sub SetElement(Arr As Object, Index As Integer, Value As Object)
        Dim A As Array = CType(Arr, Array)
        If A.GetType.GetElementType Is GetType(String) Then
            A.SetValue(ToText(Value), Index)
        Else
            A.SetValue(Value, Index)
        End If
    End Sub

    ''' <summary>
    ''' VAR NAME(n) makes n + 1 empty elements, VAR NAME() an empty array.
    ''' </summary>
    Private Shared Function NewArray(UpperBound As Integer) As Object()
        Dim A(UpperBound) As Object
        For i As Integer = 0 To UpperBound
            A(i) = ""
        Next
        Return A
    End Function
#End Region

#Region "Parser"
    Private Enum TokenKind
        Number
        Text
        Name
        Op
    End Enum

    Private Class Token
        Friend Kind As TokenKind
        Friend Value As String
        Friend Num As Double

        Public Sub New(Kind_ As TokenKind, Value_ As String)
            Kind = Kind_
            Value = Value_
        End Sub
    End Class

    ''' <summary>
    ''' Tokens: numbers ("." as the decimal point), texts in double quotes ("" inside stands for
    ''' one quote), names, and the operators + - * / \ ^ &amp; = &lt;&gt; &lt; &gt; &lt;= &gt;= ( ) , :
    ''' </summary>
    Private Shared Function Tokenize(Cmd As String) As List(Of Token)
        Dim Res As New List(Of Token)
        Dim i As Integer = 0
        Do While i < Cmd.Length
            Dim C As Char = Cmd(i)
            If Char.IsWhiteSpace(C) Then
                i += 1
            ElseIf C = """"c Then
                Dim SB As New System.Text.StringBuilder
                i += 1
                Do
                    If i >= Cmd.Length Then Throw New Exception("Unclosed text: " & Cmd)
                    If Cmd(i) = """"c Then
                        If i + 1 < Cmd.Length AndAlso Cmd(i + 1) = """"c Then
                            SB.Append(""""c) : i += 2 : Continue Do
                        End If
                        i += 1 : Exit Do
                    End If
                    SB.Append(Cmd(i)) : i += 1
                Loop
                Res.Add(New Token(TokenKind.Text, SB.ToString))
            ElseIf Char.IsDigit(C) OrElse (C = "."c AndAlso i + 1 < Cmd.Length AndAlso Char.IsDigit(Cmd(i + 1))) Then
                Dim St As Integer = i
                Do While i < Cmd.Length AndAlso (Char.IsDigit(Cmd(i)) OrElse Cmd(i) = "."c)
                    i += 1
                Loop
                Dim T As New Token(TokenKind.Number, Cmd.Substring(St, i - St))
                If Not Double.TryParse(T.Value, NumberStyles.Float, CultureInfo.InvariantCulture, T.Num) Then Throw New Exception("Bad number: " & T.Value)
                Res.Add(T)
            ElseIf Char.IsLetter(C) OrElse C = "_"c Then
                Dim St As Integer = i
                Do While i < Cmd.Length AndAlso IsNameChar(Cmd(i))
                    i += 1
                Loop
                Res.Add(New Token(TokenKind.Name, Cmd.Substring(St, i - St)))
            Else
                Dim Two As String = If(i + 1 < Cmd.Length, Cmd.Substring(i, 2), "")
                If Two = "<>" OrElse Two = "<=" OrElse Two = ">=" Then
                    Res.Add(New Token(TokenKind.Op, Two)) : i += 2
                ElseIf "+-*/\^&=<>(),:".IndexOf(C) > -1 Then
                    Res.Add(New Token(TokenKind.Op, C.ToString)) : i += 1
                Else
                    Throw New Exception("Unexpected character: " & C)
                End If
            End If
        Loop
        Return Res
    End Function

    ''' <summary>
    ''' Evaluates while it parses. Precedence from low to high: OR XOR; AND; NOT; comparisons;
    ''' &amp;; + -; MOD; \ DIV; * /; unary - +; ^.
    ''' </summary>
    Private Class ExprParser
        Private SE As ScriptEngine
        Private Tokens As List(Of Token)
        Private Pos As Integer = 0
        Private CmdInd As Integer

        Public Sub New(SE_ As ScriptEngine, Cmd As String, CmdInd_ As Integer)
            SE = SE_
            CmdInd = CmdInd_
            Tokens = Tokenize(Cmd)
        End Sub

        Friend Function EvaluateAll() As Object
            Dim V As Object = ParseOr()
            CheckEnd()
            Return V
        End Function

        ''' <summary>
        ''' VAR declarations, NAME = value, NAME(index) = value, or an expression (a function
        ''' call) whose value is dropped.
        ''' </summary>
        Friend Sub RunStatement()
            Dim T As Token = Peek()
            If IsWord(T, "VAR") Then
                Pos += 1
                DeclareVariables()
                Return
            End If
            If Not IsNothing(T) AndAlso T.Kind = TokenKind.Name AndAlso Not IsConstant(T.Value) Then
                If IsOp(Peek(1), "=") Then
                    Pos += 2
                    Dim V As Object = ParseOr()
                    CheckEnd()
                    SE.SetVariable(T.Value, V)
                    Return
                End If
                If IsOp(Peek(1), "(") Then
                    Dim Var As VariablesInfo = SE.FindVariable(T.Value)
                    If Not IsNothing(Var) AndAlso TypeOf Var.Value Is Array Then
                        Pos += 2
                        Dim Index As Integer = ToIndex(ParseOr())
                        Expect(")")
                        Expect("=")
                        Dim V As Object = ParseOr()
                        CheckEnd()
                        SetElement(Var.Value, Index, V)
                        Return
                    End If
                End If
            End If
            EvaluateAll()
        End Sub

        ''' <summary>
        ''' VAR NAME [= value], VAR NAME() , VAR NAME(n), several separated by commas.
        ''' </summary>
        Private Sub DeclareVariables()
            Do
                Dim T As Token = Peek()
                If IsNothing(T) OrElse T.Kind <> TokenKind.Name OrElse IsConstant(T.Value) Then Throw New Exception("Variable name expected after VAR")
                Pos += 1
                Dim Value As Object = ""
                Dim HasValue As Boolean = False
                If IsOp(Peek, "(") Then
                    Pos += 1
                    If IsOp(Peek, ")") Then
                        Value = New Object(-1) {}
                    Else
                        Value = NewArray(ToIndex(ParseOr()))
                    End If
                    Expect(")")
                    HasValue = True
                End If
                If IsOp(Peek, "=") Then
                    Pos += 1
                    Value = ParseOr()
                    HasValue = True
                End If
                SE.DeclareVariable(T.Value, Value, HasValue)
                If AtEnd() Then Exit Do
                Expect(",")
            Loop
        End Sub

        Private Function ParseOr() As Object
            Dim L As Object = ParseAnd()
            Do
                If IsWord(Peek, "OR") Then
                    Pos += 1
                    Dim R As Object = ParseAnd()
                    L = ToBool(L) Or ToBool(R)
                ElseIf IsWord(Peek, "XOR") Then
                    Pos += 1
                    Dim R As Object = ParseAnd()
                    L = ToBool(L) Xor ToBool(R)
                Else
                    Return L
                End If
            Loop
        End Function

        Private Function ParseAnd() As Object
            Dim L As Object = ParseNot()
            Do While IsWord(Peek, "AND")
                Pos += 1
                Dim R As Object = ParseNot()
                L = ToBool(L) And ToBool(R)
            Loop
            Return L
        End Function

        Private Function ParseNot() As Object
            If IsWord(Peek, "NOT") Then
                Pos += 1
                Return Not ToBool(ParseNot())
            End If
            Return ParseCompare()
        End Function

        Private Function ParseCompare() As Object
            Dim L As Object = ParseConcat()
            Do
                Dim T As Token = Peek()
                If IsNothing(T) OrElse T.Kind <> TokenKind.Op Then Return L
                Select Case T.Value
                    Case "=", "<>", "<", ">", "<=", ">="
                        Pos += 1
                        Dim C As Integer = CompareValues(L, ParseConcat())
                        Select Case T.Value
                            Case "=" : L = (C = 0)
                            Case "<>" : L = (C <> 0)
                            Case "<" : L = (C < 0)
                            Case ">" : L = (C > 0)
                            Case "<=" : L = (C <= 0)
                            Case ">=" : L = (C >= 0)
                        End Select
                    Case Else
                        Return L
                End Select
            Loop
        End Function

        Private Function ParseConcat() As Object
            Dim L As Object = ParseAdd()
            Do While IsOp(Peek, "&")
                Pos += 1
                Dim R As Object = ParseAdd()
                L = ToText(L) & ToText(R)
            Loop
            Return L
        End Function

        ''' <summary>
        ''' "+" adds two numbers (number texts too) and joins anything else.
        ''' </summary>
        Private Function ParseAdd() As Object
            Dim L As Object = ParseMod()
            Do
                If IsOp(Peek, "+") Then
                    Pos += 1
                    Dim R As Object = ParseMod()
                    Dim X, Y As Double
                    If TryNumber(L, X) AndAlso TryNumber(R, Y) Then L = X + Y Else L = ToText(L) & ToText(R)
                ElseIf IsOp(Peek, "-") Then
                    Pos += 1
                    Dim R As Object = ParseMod()
                    L = ToNumber(L) - ToNumber(R)
                Else
                    Return L
                End If
            Loop
        End Function

        Private Function ParseMod() As Object
            Dim L As Object = ParseIntDiv()
            Do While IsWord(Peek, "MOD")
                Pos += 1
                Dim R As Double = ToNumber(ParseIntDiv())
                If R = 0 Then Throw New DivideByZeroException()
                L = ToNumber(L) Mod R
            Loop
            Return L
        End Function

        Private Function ParseIntDiv() As Object
            Dim L As Object = ParseMul()
            Do While IsOp(Peek, "\") OrElse IsWord(Peek, "DIV")
                Pos += 1
                Dim R As Object = ParseMul()
                L = CDbl(CLng(ToNumber(L)) \ CLng(ToNumber(R)))
            Loop
            Return L
        End Function

        Private Function ParseMul() As Object
            Dim L As Object = ParseUnary()
            Do
                If IsOp(Peek, "*") Then
                    Pos += 1
                    L = ToNumber(L) * ToNumber(ParseUnary())
                ElseIf IsOp(Peek, "/") Then
                    Pos += 1
                    Dim R As Double = ToNumber(ParseUnary())
                    If R = 0 Then Throw New DivideByZeroException()
                    L = ToNumber(L) / R
                Else
                    Return L
                End If
            Loop
        End Function

        Private Function ParseUnary() As Object
            If IsOp(Peek, "-") Then
                Pos += 1
                Return -ToNumber(ParseUnary())
            End If
            If IsOp(Peek, "+") Then
                Pos += 1
                Return ToNumber(ParseUnary())
            End If
            Return ParsePower()
        End Function

        Private Function ParsePower() As Object
            Dim L As Object = ParsePrimary()
            Do While IsOp(Peek, "^")
                Pos += 1
                Dim Negative As Boolean = False
                If IsOp(Peek, "-") Then Pos += 1 : Negative = True
                Dim R As Double = ToNumber(ParsePrimary())
                L = ToNumber(L) ^ If(Negative, -R, R)
            Loop
            Return L
        End Function

        ''' <summary>
        ''' Numbers, texts, TRUE, FALSE, NOTHING, (expression), variables, array elements
        ''' NAME(index), and function calls NAME(arguments) or NAME without arguments.
        ''' </summary>
        Private Function ParsePrimary() As Object
            Dim T As Token = Peek()
            If IsNothing(T) Then Throw New Exception("Unexpected end of expression")
            Pos += 1
            Select Case T.Kind
                Case TokenKind.Number
                    Return T.Num
                Case TokenKind.Text
                    Return T.Value
                Case TokenKind.Op
                    If T.Value = "(" Then
                        Dim V As Object = ParseOr()
                        Expect(")")
                        Return V
                    End If
                    Throw New Exception("Unexpected """ & T.Value & """")
            End Select

            Select Case T.Value.ToUpper
                Case "TRUE" : Return True
                Case "FALSE" : Return False
                Case "NOTHING" : Return Nothing
            End Select

            Dim Var As VariablesInfo = SE.FindVariable(T.Value)
            If IsOp(Peek, "(") Then
                Pos += 1
                If Not IsNothing(Var) AndAlso TypeOf Var.Value Is Array Then
                    Dim Index As Integer = ToIndex(ParseOr())
                    Expect(")")
                    Return CType(Var.Value, Array).GetValue(Index)
                End If
                Return SE.CallFunction(T.Value, ParseArguments(), CmdInd)
            End If
            If Not IsNothing(Var) Then Return Var.Value
            If SE.IsFunction(T.Value) Then Return SE.CallFunction(T.Value, New String() {}, CmdInd)
            Throw New Exception("Unknown variable: " & T.Value)
        End Function

        ''' <summary>
        ''' The arguments of a function call, the "(" already read. An argument that is only the
        ''' name of an array variable goes as the name: the functions that fill or read arrays look
        ''' the variable up by it. Any other argument goes as its value.
        ''' </summary>
        Private Function ParseArguments() As String()
            Dim Res As New List(Of String)
            If IsOp(Peek, ")") Then
                Pos += 1
                Return Res.ToArray
            End If
            Do
                Dim T As Token = Peek()
                If Not IsNothing(T) AndAlso T.Kind = TokenKind.Name AndAlso (IsOp(Peek(1), ",") OrElse IsOp(Peek(1), ")")) AndAlso SE.PassByName(T.Value) Then
                    Res.Add(T.Value)
                    Pos += 1
                Else
                    Res.Add(ToParam(ParseOr()))
                End If
                If IsOp(Peek, ")") Then
                    Pos += 1
                    Exit Do
                End If
                Expect(",")
            Loop
            Return Res.ToArray
        End Function

        Private Function Peek(Optional Ahead As Integer = 0) As Token
            If Pos + Ahead < Tokens.Count Then Return Tokens(Pos + Ahead)
            Return Nothing
        End Function

        Private Function AtEnd() As Boolean
            Return Pos >= Tokens.Count
        End Function

        Private Sub CheckEnd()
            If Not AtEnd() Then Throw New Exception("Unexpected """ & Tokens(Pos).Value & """")
        End Sub

        Private Sub Expect(Op As String)
            If Not IsOp(Peek, Op) Then Throw New Exception("""" & Op & """ expected")
            Pos += 1
        End Sub

        Private Shared Function IsOp(T As Token, Op As String) As Boolean
            Return Not IsNothing(T) AndAlso T.Kind = TokenKind.Op AndAlso T.Value = Op
        End Function

        Private Shared Function IsWord(T As Token, Word As String) As Boolean
            Return Not IsNothing(T) AndAlso T.Kind = TokenKind.Name AndAlso String.Equals(T.Value, Word, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Private Shared Function IsConstant(Name As String) As Boolean
        Select Case Name.ToUpper
            Case "TRUE", "FALSE", "NOTHING" : Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Whether a lone name in a function's arguments goes as the name (see ParseArguments).
    ''' </summary>
    Private Function PassByName(Name As String) As Boolean
        If IsConstant(Name) Then Return False
        Dim Var As VariablesInfo = FindVariable(Name)
        Return Not IsNothing(Var) AndAlso TypeOf Var.Value Is Array
    End Function
#End Region

End Class
End Namespace
