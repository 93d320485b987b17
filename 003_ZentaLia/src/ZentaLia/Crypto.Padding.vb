Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

Namespace ZentaLia
''' <summary>
''' The forms of Crypto's binary methods that the server calls with the padding of the other end
''' (the PHP API reads zero-padded blocks).
''' </summary>
Friend Module CryptoPadding

    ''' <summary>
    ''' EncryptBinary4 with the padding given.
    ''' </summary>
    <Extension>
    Friend Function EncryptBinary4(Crp As Crypto, MyStr As String, Padding As PaddingMode) As Byte()
        Dim ms As New MemoryStream
        If MyStr.Length = 0 Then
            Return New Byte() {}
        End If
        Dim EncryptionAlgorithm_ As New RijndaelManaged With {.Padding = Padding}
        Dim cs As New CryptoStream(ms, EncryptionAlgorithm_.CreateEncryptor(Crp.Key, Crp.IV), CryptoStreamMode.Write)
        Dim w As New StreamWriter(cs)
        w.Write(MyStr)
        w.Close()
        cs.Close()
        ms.Flush()
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' DecryptBinary2 with the padding given.
    ''' </summary>
    <Extension>
    Friend Function DecryptBinary2(Crp As Crypto, Bufer As Byte(), Padding As PaddingMode) As Byte()
        If Bufer.Length = 0 Then Return New Byte() {}
        Try
            Crp.FindError = False
            Dim EncryptionAlgorithm_ As New RijndaelManaged With {.Padding = Padding}
            Dim mem As New MemoryStream
            Dim cs As New CryptoStream(mem, EncryptionAlgorithm_.CreateDecryptor(Crp.Key, Crp.IV), CryptoStreamMode.Write)
            cs.Write(Bufer, 0, Bufer.Length)
            cs.FlushFinalBlock()
            cs.Close()
            Return mem.ToArray
        Catch
            Crp.FindError = True
        End Try
        Return New Byte() {}
    End Function

End Module
End Namespace
