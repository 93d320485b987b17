Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Partial Module Core

#Region "Types"
    ''' <summary>
    ''' A background job of GRPForm.
    ''' </summary>
    Friend Class GRP_BG_info
    End Class

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure POINTAPI
        Friend x As Integer
        Friend y As Integer
    End Structure

#End Region

#Region "Protocol"
    ''' <summary>
    ''' Separator of a command's fields.
    ''' </summary>
    Friend Const cComandDelimiter As Char = ChrW(1)
    ''' <summary>
    ''' End of one command; ServiceConnector ends each message with it anyway.
    ''' </summary>
    Friend Const cLineEndDelimiter As Char = ChrW(0)
#End Region

#Region "Helpers"
    Private Const StringsCount As Integer = 2000

    ''' <summary>
    ''' Fills the message table. Its texts are not part of this program, so every entry is a
    ''' placeholder that names its index, e.g. Strings(1280) = "Strings(1280)"; the file
    ''' dialogs' filters get their pattern (AddDialogFilters).
    ''' </summary>
    Friend Sub InitStrings()
        Dim S As New List(Of String)(StringsCount)
        For i As Integer = 0 To StringsCount - 1
            S.Add("Strings(" & i & ")")
        Next
        AddDialogFilters(S)
        Strings = S
    End Sub

    ''' <summary>
    ''' A string of Length characters, each drawn at random from Chars (numbers or strings).
    ''' </summary>
    Friend Function GetRandomString(Length As Integer, ParamArray Chars() As Object) As String
        Dim SB As New StringBuilder(Length)
        Dim Buf(3) As Byte
        Using Rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            For i = 1 To Length
                Rng.GetBytes(Buf)
                SB.Append(CStr(Chars(CInt(BitConverter.ToUInt32(Buf, 0) Mod CUInt(Chars.Length)))))
            Next
        End Using
        Return SB.ToString
    End Function

    Private ReadOnly TranslitTable As String() = {"a", "b", "v", "g", "d", "e", "zh", "z", "i", "y", "k", "l", "m", "n", "o", "p", "r", "s", "t", "u", "f", "kh", "ts", "ch", "sh", "shch", "", "y", "", "e", "yu", "ya"}

    ''' <summary>
    ''' Writes Cyrillic letters in Latin ones (e.g. "Щука" gives "Shchuka"); other characters stay.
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
    ''' Base64 of the text's bytes as GetByteArrayFromString gives them.
    ''' </summary>
    Friend Function GenerateBASE64_2(SourceText As String) As String
        Return Convert.ToBase64String(GetByteArrayFromString(SourceText))
    End Function

    ''' <summary>
    ''' Base64 of the MD5 of the text's UTF-16 bytes: the login and password hashes the agent
    ''' sends (002_MikroAgent's GenerateMD5 computes the same).
    ''' </summary>
    Friend Function GenerateMD5(SourceText As String) As String
        Using H As MD5 = MD5.Create()
            Return Convert.ToBase64String(H.ComputeHash(Encoding.Unicode.GetBytes(SourceText)))
        End Using
    End Function

    ''' <summary>
    ''' The MD5 of the text's UTF-8 bytes as lower-case hex, as a web page's md5() writes it.
    ''' </summary>
    Friend Function GenerateMD5_UTF8(SourceText As String) As String
        Using H As MD5 = MD5.Create()
            Return GetHEXstringFromByteArray(H.ComputeHash(Encoding.UTF8.GetBytes(SourceText))).ToLowerInvariant
        End Using
    End Function

    ''' <summary>
    ''' A MAC address (hex pairs split by ":", "-" or ".", or none) as a number; 0 when it is no
    ''' MAC address.
    ''' </summary>
    Friend Function MACtoLong(MAC As String) As Long
        Dim Hex = MAC.Replace(":", "").Replace("-", "").Replace(".", "").Trim
        Dim Res As Long
        If Hex.Length <> 12 OrElse Not Long.TryParse(Hex, Globalization.NumberStyles.HexNumber, Nothing, Res) Then Return 0
        Return Res
    End Function

    ''' <summary>
    ''' Turns on the control's protected DoubleBuffered, so large lists redraw without flicker.
    ''' </summary>
    Friend Sub EnableDoubleBuffer(Ctrl As Control)
        GetType(Control).GetProperty("DoubleBuffered", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Ctrl, True, Nothing)
    End Sub

    ''' <summary>
    ''' Two upper-case hex digits per byte.
    ''' </summary>
    Friend Function GetHEXstringFromByteArray(Bytes As Byte()) As String
        Dim SB As New StringBuilder(Bytes.Length * 2)
        For Each B In Bytes
            SB.Append(B.ToString("X2"))
        Next
        Return SB.ToString
    End Function
#End Region

End Module
