' Encrypts and decrypts strings and byte arrays with RijndaelManaged in its default mode, using
' the Key and IV fields that every method shares and the two-argument constructor replaces. String
' ciphertext travels as windows-1251 text: Encrypt sends UTF-8 text plus a line break through a
' CryptoStream, maps each cipher byte to a character and can escape pipe characters, and Decrypt
' undoes both steps before decrypting. EncryptBinary2 and DecryptBinary2 work on raw bytes, while
' EncryptBinary4 output can be wrapped in a MemoryStream and read back as text by DecryptBinary.
' Decrypt methods report failure by returning an empty result and setting FindError.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Class Crypto

    ''' <summary>
    ''' Ключ шифрования
    ''' </summary>
    Friend Key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

    ''' <summary>
    ''' Начальный вектор
    ''' </summary>
    Friend IV() As Byte = {&H8, &H5, &HB, &H3A, &H1, &H4C, &HFE, &H3, &H42, &HAB, &H22, &H11, &H9, &HCB, &H56, &H25}
    ''' <summary>
    ''' Reset to False by each decrypt method once it gets past its length check, and set to True
    ''' when decryption throws, so it describes only the latest call.
    ''' </summary>
    Friend FindError As Boolean

    Sub New()
    End Sub

    ''' <summary>
    ''' The arrays are stored as given; a length Rijndael does not accept makes the later
    ''' CreateEncryptor or CreateDecryptor call throw.
    ''' </summary>
    Sub New(Key_ As Byte(), IV_ As Byte())
        Key = Key_
        IV = IV_
    End Sub

    ''' <summary>
    ''' Зашифровать строку
    ''' </summary>
    ''' <param name="txtEncrypt">Строка</param>
    ''' <param name="NoReplcaeChars">НЕ заменять управляющие символы во время шифрования?</param>
    ''' <returns></returns>
    Friend Function Encrypt(txtEncrypt As String, Optional NoReplcaeChars As Boolean = False) As String
        If txtEncrypt.Length = 0 Then Return ""
        Dim EncryptionAlgorithm_ As New RijndaelManaged
        Dim mms As New System.IO.MemoryStream
        Dim cs As New CryptoStream(mms, EncryptionAlgorithm_.CreateEncryptor(Key, IV), CryptoStreamMode.Write)
        Dim e As System.Text.Encoding = Text.Encoding.GetEncoding("windows-1251")
        ' UTF8Encoding(False) writes no byte order mark, so the ciphertext covers only the text
        ' and the line break added by WriteLine.
        Dim sw As New System.IO.StreamWriter(cs, New Text.UTF8Encoding(False))

        sw.WriteLine(txtEncrypt)
        sw.Flush()
        ' Closing the writer closes the CryptoStream and writes the final padded block; ToArray
        ' still works on the MemoryStream after it is closed with them.
        sw.Close()
        cs.Flush()
        cs.Close()
        Dim h As Byte() = mms.ToArray
        Dim f As String = e.GetString(h)
        If Not NoReplcaeChars Then
            f = f.Replace("||", "/*/").Replace("|", "/*\")
        End If
        Return f
    End Function

    ''' <summary>
    ''' Расшифровать строку
    ''' </summary>
    ''' <param name="txtCrypt">Зашифрованная строка</param>
    ''' <param name="NoReplaceChars">НЕ заменять управляющие символы во время дешифрации?</param>
    ''' <returns></returns>
    Friend Function Decrypt(txtCrypt As String, Optional NoReplaceChars As Boolean = False) As String
        ' Inputs shorter than two characters return "" without resetting FindError.
        If txtCrypt.Length < 2 Then
            Return ""
        End If
        Try
            FindError = False
            Dim EncryptionAlgorithm_ As New RijndaelManaged, _rijndaelDecrypt As ICryptoTransform, _buf As Byte()
            Dim e As System.Text.Encoding = Text.Encoding.GetEncoding("windows-1251")

            If NoReplaceChars Then
                _buf = e.GetBytes(txtCrypt)
            Else
                _buf = e.GetBytes(txtCrypt.Replace("/*/", "||").Replace("/*\", "|"))
            End If
            Dim mms As New MemoryStream(_buf)

            mms.Flush()
            _rijndaelDecrypt = EncryptionAlgorithm_.CreateDecryptor(Key, IV)
            Dim cs As New CryptoStream(mms, _rijndaelDecrypt, CryptoStreamMode.Read)
            Dim sr As New IO.StreamReader(cs, New System.Text.UTF8Encoding(False))
            Dim rezult As String = ""

            rezult = sr.ReadToEnd()
            ' Removes the single line break added by Encrypt, so "abc" + vbCrLf or "abc" + vbLf
            ' both give "abc".
            If rezult.EndsWith(vbLf) Then rezult = rezult.Substring(0, rezult.Length - If(rezult.EndsWith(vbCrLf), 2, 1))
            sr.Close()
            cs.Close()
            Return rezult
        Catch ex As Exception
            ' Second attempt with the same bytes, key and IV, but the reader uses StreamReader's
            ' default encoding detection and ReadLine keeps only the first line.
            Try
                Dim EncryptionAlgorithm_ As New RijndaelManaged(), _buf As Byte()
                Dim e As System.Text.Encoding = Text.Encoding.GetEncoding("windows-1251")

                If NoReplaceChars Then
                    _buf = e.GetBytes(txtCrypt)
                Else
                    _buf = e.GetBytes(txtCrypt.Replace("/*/", "||").Replace("/*\", "|"))
                End If


                Dim mms As New MemoryStream(_buf)
                Dim cs As New CryptoStream(mms, EncryptionAlgorithm_.CreateDecryptor(Key, IV), CryptoStreamMode.Read)
                Dim sr As New IO.StreamReader(cs)
                Dim rezult As String = ""

                rezult = sr.ReadLine()
                sr.Close()
                cs.Close()
                Return rezult
            Catch ex1 As Exception
                ' Both attempts failed, so the method falls through to return "".
                FindError = True
            End Try

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Зашифровать бинарные данные, пригодно для передачи по сети
    ''' </summary>
    ''' <param name="Bbuf"></param>
    ''' <returns></returns>
    Friend Function EncryptBinary2(Bbuf As Byte()) As Byte()
        Dim ms As New IO.MemoryStream
        If Bbuf.Length = 0 Then
            Return New Byte() {}
        End If
        Dim EncryptionAlgorithm_ As New RijndaelManaged
        Dim cs As New CryptoStream(ms, EncryptionAlgorithm_.CreateEncryptor(Key, IV), CryptoStreamMode.Write)
        ' Перекачиваем зашифрованные данные в byte()
        cs.Write(Bbuf, 0, Bbuf.Length)
        cs.Flush()
        cs.Close()
        ms.Flush()
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Расшифровать бинарные данные
    ''' </summary>
    ''' <param name="DecryptStream">Данные</param>
    ''' <param name="Padding">Тип Padding'а. Обычно 2 - PCKS7</param>
    ''' <returns></returns>
    Friend Function DecryptBinary(DecryptStream As MemoryStream, Optional Padding As Integer = 2) As String
        If DecryptStream.Length = 0 Then Return ""
        Try
            FindError = False
            Dim EncryptionAlgorithm_ As New RijndaelManaged, _rijndaelDecrypt As ICryptoTransform

            ' The integer is cast to PaddingMode, where 2 is PKCS7.
            EncryptionAlgorithm_.Padding = CType(Padding, PaddingMode)
            DecryptStream.Flush()

            _rijndaelDecrypt = EncryptionAlgorithm_.CreateDecryptor(Key, IV)

            ' Decryption reads from the stream's current position, so the caller must position it
            ' at the start of the ciphertext.
            Dim cs As New CryptoStream(DecryptStream, _rijndaelDecrypt, CryptoStreamMode.Read)
            cs.Flush()
            Dim sr As New IO.StreamReader(cs)
            Dim rezult As String = ""
            rezult = sr.ReadToEnd()
            sr.Close()
            Return rezult
        Catch
            FindError = True
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Inverse of EncryptBinary2: ciphertext is written through the decryptor into a memory stream,
    ''' and FlushFinalBlock checks and strips the PKCS7 padding, throwing on a bad final block,
    ''' which sets FindError and returns an empty array.
    ''' </summary>
    Friend Function DecryptBinary2(Bufer As Byte()) As Byte()
        If Bufer.Length = 0 Then Return New Byte() {}
        Try
            FindError = False
            Dim EncryptionAlgorithm_ As New RijndaelManaged, _rijndaelDecrypt As ICryptoTransform

            EncryptionAlgorithm_.Padding = PaddingMode.PKCS7
            Dim mem As New MemoryStream

            _rijndaelDecrypt = EncryptionAlgorithm_.CreateDecryptor(Key, IV)

            Dim cs As New CryptoStream(mem, _rijndaelDecrypt, CryptoStreamMode.Write)
            cs.Write(Bufer, 0, Bufer.Length)
            cs.FlushFinalBlock()
            cs.Flush()
            cs.Close()
            Return mem.ToArray


        Catch
            FindError = True
        End Try
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' Unlike Encrypt, the text is written with StreamWriter's default UTF-8 encoding and no
    ''' trailing line break, and the result stays as bytes instead of windows-1251 text.
    ''' </summary>
    Friend Function EncryptBinary4(MyStr As String) As Byte()
        Dim ms As New IO.MemoryStream
        If MyStr.Length = 0 Then
            Return New Byte() {}
        End If
        Dim EncryptionAlgorithm_ As New RijndaelManaged
        Dim cs As New CryptoStream(ms, EncryptionAlgorithm_.CreateEncryptor(Key, IV), CryptoStreamMode.Write)
        Dim w As New StreamWriter(cs)
        w.Write(MyStr)
        ' Closing the writer also closes the CryptoStream, which writes the final padded block
        ' before ToArray reads the buffer.
        w.Close()
        cs.Close()
        ms.Flush()
        Return ms.ToArray
    End Function


End Class
