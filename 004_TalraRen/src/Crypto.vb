' Encrypts text to bytes and decrypts it back with Rijndael, using one Key and IV pair held on the
' instance: either the built-in pair or one given to the constructor. EncryptBinary4 writes text
' as UTF-8. DecryptBinary reads such bytes from a stream, and Decrypt takes ciphertext carried in
' a string. Both decrypt methods report failure through the shared FindError flag and return ""
' instead of throwing, so callers check the flag after each call.
#If DEBUG Then
Imports System.Diagnostics
#End If
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Security.Cryptography

Class Crypto

    ' The key material of the server's Crypto (006's, which 003 links), so that the fields the
    ' server sends encrypted (passwords, a cashier's name and contacts) read back.
    Friend Key() As Byte = {0, 0, 0, 0, _
     0, 0, 0, 0, 0, 0, _
     0, 0, 0, 0, 0, 0}
    Friend IV() As Byte = {&H8, &H5, &HB, &H3A, _
     &H1, &H4C, &HFE, &H3, &H42, &HAB, _
     &H22, &H11, &H9, &HCB, &H56, &H25}
    ''' <summary>
    ''' Cleared when a decrypt attempt starts and set when it fails; inputs returned early as empty
    ''' leave it unchanged.
    ''' </summary>
    Friend FindError As Boolean

    Sub New()


    End Sub

    Sub New(ByVal Key_() As Byte, ByVal IV_() As Byte)
        Key = Key_
        IV = IV_
    End Sub

    Friend Function EncryptBinary4(ByVal MyStr As String) As Byte()
        Dim msEncrypt As New MemoryStream
        If MyStr.Length = 0 Then
            Return New Byte() {}
        End If
        Dim RijndaelCipher As New RijndaelManaged()
        Dim CryptoStream__1 As New CryptoStream(msEncrypt, _
         RijndaelCipher.CreateEncryptor(Key, IV), _
         CryptoStreamMode.Write)
        Dim srEncrypt As New StreamWriter(CryptoStream__1)
        srEncrypt.Write(MyStr)
        ' Closing the writer flushes its text into the cipher stream and closes it, which writes
        ' the final padded block; ToArray still works on the closed MemoryStream.
        srEncrypt.Close()
        CryptoStream__1.Close()
        msEncrypt.Flush()
        Return msEncrypt.ToArray
    End Function


    <System.STAThreadAttribute()> _
      Friend Function Decrypt(ByVal txtCrypt As String, Optional ByVal ReplaceChars As Boolean = False) As String

        ' Input shorter than two characters returns "" before FindError is reset.
        If txtCrypt.Length < 2 Then
            Return ""
        End If

        Try

            FindError = False
            Dim RijndaelCipher As New RijndaelManaged()
            ' Each character maps back to one byte through windows-1251, so the string must carry
            ' the ciphertext in that code page.
            Dim encoder As System.Text.Encoding = System.Text.Encoding.GetEncoding("windows-1251")
            Dim bytIn() As Byte
            If ReplaceChars Then
                bytIn = encoder.GetBytes(txtCrypt.Replace("/*/", "||").Replace("/*\", "|"))
            Else
                bytIn = encoder.GetBytes(txtCrypt)
            End If

            Dim msIn As New MemoryStream(bytIn)
            Dim csDecryptStream As New System.Security.Cryptography.CryptoStream(msIn, RijndaelCipher.CreateDecryptor(Key, IV), CryptoStreamMode.Read)
            Dim Streamreader As New StreamReader(csDecryptStream)
            Dim txtDecrypt As String = ""

            txtDecrypt = Streamreader.ReadToEnd()
            ' Drops one trailing line end: "abc" & vbCrLf and "abc" & vbLf both give "abc".
            If txtDecrypt.EndsWith(vbLf) Then txtDecrypt = txtDecrypt.Substring(0, txtDecrypt.Length - If(txtDecrypt.EndsWith(vbCrLf), 2, 1))
            Streamreader.Close()
            csDecryptStream.Close()
            Return txtDecrypt

        Catch S As System.Exception
            ' The full read threw, so decryption restarts from the same bytes and returns only the
            ' first line of the plaintext.
            Try

                Dim RijndaelCipher As New RijndaelManaged()
                Dim encoder As System.Text.Encoding = System.Text.Encoding.GetEncoding("windows-1251")
                Dim bytIn() As Byte
                If ReplaceChars Then
                    bytIn = encoder.GetBytes(txtCrypt.Replace("/*/", "||").Replace("/*\", "|"))
                Else
                    bytIn = encoder.GetBytes(txtCrypt)
                End If

                Dim msIn As New MemoryStream(bytIn)
                Dim csDecryptStream As New System.Security.Cryptography.CryptoStream(msIn, RijndaelCipher.CreateDecryptor(Key, IV), CryptoStreamMode.Read)
                Dim Streamreader As New StreamReader(csDecryptStream)
                Dim txtDecrypt As String = ""

                txtDecrypt = Streamreader.ReadLine()
                Streamreader.Close()
                csDecryptStream.Close()
                Return txtDecrypt

            Catch P As System.Exception
                ' Both attempts failed, so the method falls through to return "".
                FindError = True
            End Try

        End Try

        Return ""

    End Function


    <System.STAThreadAttribute()> _
      Friend Function DecryptBinary(ByVal DecryptStream As MemoryStream, Optional ByVal Padding As Int32 = 2) As String

        ' Reading starts at the stream's current position, so a caller that has just written it
        ' must rewind it first; closing the reader also closes this stream.
        If DecryptStream.Length = 0 Then
            Return ""
        End If

        Try

            FindError = False
            Dim RijndaelCipher As New RijndaelManaged()
            RijndaelCipher.Padding = PaddingMode.PKCS7

            Dim csDecryptStream As New System.Security.Cryptography.CryptoStream(DecryptStream, RijndaelCipher.CreateDecryptor(Key, IV), CryptoStreamMode.Read)
            Dim Streamreader As New StreamReader(csDecryptStream)
            Dim txtDecrypt As String = ""

            txtDecrypt = Streamreader.ReadToEnd()
            Streamreader.Close()
            Return txtDecrypt

        Catch S As System.Exception
            FindError = True
        End Try

        Return ""

    End Function

End Class
