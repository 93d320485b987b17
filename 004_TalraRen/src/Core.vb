Imports System.Globalization
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The library's common helpers: the arguments of a command, request numbers, the protocol's
''' dates, decimal separators, address checks, and the error log.
''' </summary>
Friend Module Core

    ''' <summary>
    ''' The field separator of the service protocol.
    ''' </summary>
    Friend Const vbSOH As Char = ChrW(1)

    Friend Class ASCII
        Friend Const SOH As Char = ChrW(1)
    End Class

    ''' <summary>
    ''' Joins the two ends of a range in one command argument (the server splits it on "||").
    ''' </summary>
    Friend Const LimiterForAddCommads As String = "||"

    ''' <summary>
    ''' Answers above this are the GUID of a new object; True (-1) and False (0) are not.
    ''' </summary>
    Friend Const DefLimit As Long = 1000

    ''' <summary>
    ''' The server's settings the library reads, as the server sends them after the logon
    ''' (SET_PARAMS: the length of a contract number, the balance below which a client is blocked).
    ''' </summary>
    Friend Class ParamsInfo
        Friend ClientContractLen As Integer = 0
        Friend BlockMoneySize As Single = 0
    End Class

    Friend MyParams As New ParamsInfo

    ''' <summary>
    ''' The library keeps no log file of its own: errors go to the program's trace listeners.
    ''' </summary>
    Friend Sub ErrorToLog(ex As Exception)
        Trace.WriteLine(Now & " TalraRen: " & ex.ToString)
    End Sub

    ''' <summary>
    ''' Appends each argument and the field separator. An array (or a list of numbers given as
    ''' an array literal) adds its items one by one.
    ''' </summary>
    Friend Sub AddArgsToString(ByRef ArgsString As StringBuilder, ParamArray Args() As Object)
        For Each A In Args
            If TypeOf A Is Array Then
                AddArgsToString(ArgsString, CType(A, Array).Cast(Of Object).ToArray)
            Else
                ArgsString.Append(CStr(A) & vbSOH)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A string of Length characters drawn at random from Chars (numbers or strings, given one
    ''' by one or as one array).
    ''' </summary>
    Friend Function GetRandomString(Length As Integer, ParamArray Chars() As Object) As String
        Dim Items As Array = If(Chars.Length = 1 AndAlso TypeOf Chars(0) Is Array, CType(Chars(0), Array), Chars)
        Dim SB As New StringBuilder(Length)
        Dim Buf(3) As Byte
        Using Rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            For i = 1 To Length
                Rng.GetBytes(Buf)
                SB.Append(CStr(Items.GetValue(CInt(BitConverter.ToUInt32(Buf, 0) Mod CUInt(Items.Length)))))
            Next
        End Using
        Return SB.ToString
    End Function

    ''' <summary>
    ''' A date as the protocol sends it: seconds since Date.MinValue.
    ''' </summary>
    Friend Function DateToBinary(MyData As Date) As Long
        Return CLng((MyData - Date.MinValue).TotalSeconds)
    End Function

    Friend Function DateFromBinary(MyData As Long) As Date
        Try
            If MyData <> DateToBinary(Date.MaxValue) Then Return Date.MinValue.AddSeconds(MyData) Else Return Date.MaxValue
        Catch
        End Try
        Return Date.MinValue
    End Function

    Friend Function DateFromUNIXtime(Seconds As Long) As Date
        Return New Date(1970, 1, 1).AddSeconds(Seconds)
    End Function

    ''' <summary>
    ''' Base64 text as one character per byte.
    ''' </summary>
    Friend Function BASE64ToString(SourceText As String) As String
        Return New String(Convert.FromBase64String(SourceText).Select(Function(B) Chr(B)).ToArray)
    End Function

    Friend Function BASE64ToUTF8String(SourceText As String) As String
        Return Encoding.UTF8.GetString(Convert.FromBase64String(SourceText))
    End Function

    ''' <summary>
    ''' The decimal separator of the current culture, and the other one, which numbers from the
    ''' server may carry.
    ''' </summary>
    Friend ReadOnly Property GoodDecimalSeparator As String
        Get
            Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End Get
    End Property

    Friend ReadOnly Property BadDecimalSeparator As String
        Get
            Return If(GoodDecimalSeparator = ".", ",", ".")
        End Get
    End Property

    ''' <summary>
    ''' Whether IP is an IPv4 address written as four numbers. The library holds no client list:
    ''' an address another client holds is refused by the server.
    ''' </summary>
    Friend Function CheckIP(IP As String, Optional NoCheckUserCollision As Boolean = False) As Boolean
        If IsNothing(IP) Then Return False
        Dim Parts = IP.Trim.Split("."c)
        If Parts.Length <> 4 Then Return False
        For Each P In Parts
            Dim N As Integer
            If Not Integer.TryParse(P, NumberStyles.None, CultureInfo.InvariantCulture, N) OrElse N > 255 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Whether MAC is six hexadecimal bytes separated by ":" or "-".
    ''' </summary>
    Friend Function CheckMAC(MAC As String) As Boolean
        Return Not IsNothing(MAC) AndAlso RegularExpressions.Regex.IsMatch(MAC.Trim, "^[0-9A-Fa-f]{2}([:-][0-9A-Fa-f]{2}){5}$")
    End Function

    ''' <summary>
    ''' The address as a number in the order of its octets, so that addresses compare as numbers.
    ''' </summary>
    Friend Function ConvertIPtoLong(IP As String) As Long
        Dim Result As Long = 0
        For Each B In IPAddress.Parse(IP.Trim).GetAddressBytes
            Result = Result * 256 + B
        Next
        Return Result
    End Function

End Module
